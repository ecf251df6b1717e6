' Stand-in for the BricsCAD .NET API (Bricscad.ApplicationServices: Application, documents, events),
' written for the TaltaZa project from its callers. It is not BricsCAD's code: the stand-in host
' (Bricscad.StandIn.Host) drives these objects from a script.

Imports System.Windows.Forms
Imports Bricscad.EditorInput
Imports Bricscad.StandIn
Imports Teigha.DatabaseServices

Namespace Bricscad.ApplicationServices

    Public Class SystemVariableChangedEventArgs
        Inherits EventArgs

        Public Sub New(name As String, changed As Boolean)
            Me.Name = name
            Me.Changed = changed
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Changed As Boolean
    End Class

    Public Delegate Sub SystemVariableChangedEventHandler(sender As Object, e As SystemVariableChangedEventArgs)

    Public Class CommandEventArgs
        Inherits EventArgs

        Public Sub New(globalCommandName As String)
            Me.GlobalCommandName = globalCommandName
        End Sub

        ''' <summary>The command name in upper case.</summary>
        Public ReadOnly Property GlobalCommandName As String
    End Class

    Public Delegate Sub CommandEventHandler(sender As Object, e As CommandEventArgs)

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs

        Public Sub New(document As Document)
            Me.Document = document
        End Sub

        Public ReadOnly Property Document As Document
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(sender As Object, e As DocumentCollectionEventArgs)

    ''' <summary>The host application: documents, system variables, dialogs, quit events.</summary>
    Public NotInheritable Class Application

        Private Sub New()
        End Sub

        Private Shared ReadOnly DocMgr As New DocumentCollection

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return DocMgr
            End Get
        End Property

        ''' <summary>The host version; inside the range TaltaZa supports.</summary>
        Public Shared ReadOnly Property Version As Version
            Get
                Return New Version(24, 2, 6, 0)
            End Get
        End Property

        ''' <summary>Late-bound COM application object (only MenuGroups).</summary>
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                Return ComApplication.Instance
            End Get
        End Property

        Public Shared Event SystemVariableChanged As SystemVariableChangedEventHandler
        Public Shared Event BeginQuit As EventHandler
        Public Shared Event QuitWillStart As EventHandler

        Public Shared Function GetSystemVariable(name As String) As Object
            Return SysVars.GetVar(name)
        End Function

        Public Shared Sub SetSystemVariable(name As String, value As Object)
            Dim ChgFlg As Boolean = SysVars.SetVar(name, value)
            RaiseEvent SystemVariableChanged(Nothing, New SystemVariableChangedEventArgs(name.ToUpperInvariant, ChgFlg))
        End Sub

        ''' <summary>Shows a form modally; script lines starting with @ drive it (see Bricscad.StandIn.Dialogs).</summary>
        Public Shared Function ShowModalDialog(formToShow As Form) As DialogResult
            Return Dialogs.ShowModal(Nothing, formToShow)
        End Function

        Public Shared Function ShowModalDialog(owner As IWin32Window, formToShow As Form) As DialogResult
            Return Dialogs.ShowModal(owner, formToShow)
        End Function

        Public Shared Function ShowModalDialog(owner As IWin32Window, formToShow As Form, persistSizeAndPosition As Boolean) As DialogResult
            Return Dialogs.ShowModal(owner, formToShow)
        End Function

        ''' <summary>Shows a form modeless: the command goes on, and @ lines at the prompt act on the form as on a palette.</summary>
        Public Shared Sub ShowModelessDialog(formToShow As Form)
            Dialogs.ShowModeless(formToShow)
        End Sub

        ''' <summary>Whether the text window is shown; the stand-in's command line is its only text screen.</summary>
        Public Shared Property DisplayTextScreen As Boolean

        ''' <summary>Prints the message (no window).</summary>
        Public Shared Sub ShowAlertDialog(message As String)
            Host.PrintLine("** " & message)
        End Sub

        ''' <summary>No display to update.</summary>
        Public Shared Sub UpdateScreen()
        End Sub

        Friend Shared Sub RaiseQuit()
            RaiseEvent BeginQuit(Nothing, EventArgs.Empty)
            RaiseEvent QuitWillStart(Nothing, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>The open documents (the stand-in keeps one active at a time).</summary>
    Public NotInheritable Class DocumentCollection
        Implements IEnumerable(Of Document)

        Private ReadOnly DocLst As New List(Of Document)
        Private ActDoc As Document

        Friend Sub New()
        End Sub

        Public Event DocumentCreated As DocumentCollectionEventHandler
        Public Event DocumentToBeDestroyed As DocumentCollectionEventHandler

        Public ReadOnly Property MdiActiveDocument As Document
            Get
                Return ActDoc
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return DocLst.Count
            End Get
        End Property

        Friend Function Add(NewDoc As Document) As Document
            DocLst.Add(NewDoc)
            ActDoc = NewDoc
            RaiseEvent DocumentCreated(Me, New DocumentCollectionEventArgs(NewDoc))
            Return NewDoc
        End Function

        Friend Sub Close(OldDoc As Document)
            RaiseEvent DocumentToBeDestroyed(Me, New DocumentCollectionEventArgs(OldDoc))
            DocLst.Remove(OldDoc)
            If ActDoc Is OldDoc Then ActDoc = DocLst.LastOrDefault()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Document) Implements IEnumerable(Of Document).GetEnumerator
            Return DocLst.ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A lock of a document (nothing to lock in the stand-in).</summary>
    Public NotInheritable Class DocumentLock
        Inherits Teigha.Runtime.DisposableWrapper
    End Class

    ''' <summary>An open drawing with its editor and command events.</summary>
    Public NotInheritable Class Document
        Inherits Teigha.Runtime.DisposableWrapper

        Private ReadOnly DocDbs As Database
        Private ReadOnly DocEdt As Editor

        Friend Sub New(DocDbs As Database, DocNam As String)
            Me.DocDbs = DocDbs
            Name = DocNam
            DocEdt = New Editor(Me)
        End Sub

        Public ReadOnly Property Database As Database
            Get
                Return DocDbs
            End Get
        End Property

        Public ReadOnly Property Editor As Editor
            Get
                Return DocEdt
            End Get
        End Property

        ''' <summary>The drawing's file name (Drawing1.dwg for a new one).</summary>
        Public Property Name As String

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return DocDbs.TransactionManager
            End Get
        End Property

        Public Event CommandWillStart As CommandEventHandler
        Public Event CommandEnded As CommandEventHandler
        Public Event ViewChanged As EventHandler

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function

        ''' <summary>Queues the text to run after the current command, as if typed (a space is Enter).</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Host.QueueTyped(command)
        End Sub

        Friend Sub RaiseWillStart(CmdNam As String)
            RaiseEvent CommandWillStart(Me, New CommandEventArgs(CmdNam))
        End Sub

        Friend Sub RaiseEnded(CmdNam As String)
            RaiseEvent CommandEnded(Me, New CommandEventArgs(CmdNam))
        End Sub

        Friend Sub RaiseViewChanged()
            RaiseEvent ViewChanged(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace Bricscad.StandIn

    ''' <summary>The late-bound COM application object: only what TaltaZa touches (MenuGroups).</summary>
    Public Class ComApplication
        Friend Shared ReadOnly Instance As New ComApplication

        Public ReadOnly Property MenuGroups As New ComMenuGroups
    End Class

    ''' <summary>Loaded menu groups; Load records a group named after the file.</summary>
    Public Class ComMenuGroups
        Implements IEnumerable

        Private ReadOnly GrpLst As New List(Of ComMenuGroup)

        ''' <summary>A menu file that does not exist is refused, as the CAD program does.</summary>
        Public Function Load(menuFileName As String) As ComMenuGroup
            If Not IO.File.Exists(menuFileName) Then Throw New System.Runtime.InteropServices.COMException("Menu file not found: " & menuFileName)
            Dim NewGrp As New ComMenuGroup With {.Name = IO.Path.GetFileNameWithoutExtension(menuFileName)}
            GrpLst.Add(NewGrp)
            Return NewGrp
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return GrpLst.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GrpLst.GetEnumerator()
        End Function
    End Class

    Public Class ComMenuGroup
        Public Property Name As String
    End Class

End Namespace
