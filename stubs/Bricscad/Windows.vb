' Stand-in for the BricsCAD .NET API (Bricscad.Windows: PaletteSet), written for the TaltaZa project
' from its callers. It is not BricsCAD's code: a palette set is a plain modeless form whose pages are
' tabs; script lines starting with @ act on it while it is shown (see Bricscad.StandIn.Dialogs).

Imports System.Drawing
Imports System.Windows.Forms

Namespace Bricscad.Windows

    <Flags>
    Public Enum PaletteSetStyles
        ShowPropertiesMenu = 2
        ShowAutoHideButton = 4
        ShowCloseButton = 8
        NameEditable = 16
        ShowTabForSingle = 64
        UsePaletteNameAsTitleForSingle = 128
        Snappable = 32768
    End Enum

    ''' <summary>A modeless window holding user controls.</summary>
    Public Class PaletteSet
        Implements IDisposable

        Private ReadOnly PalNam As String
        Private ReadOnly PagLst As New List(Of KeyValuePair(Of String, Control))
        Private PalFrm As Form

        ''' <summary>
        ''' toolId is ignored here, so nothing about the palette set (size, position, docking) is
        ''' saved or restored, while BricsCAD uses this Guid to keep that state between sessions.
        ''' </summary>
        Public Sub New(name As String, toolId As Guid)
            PalNam = name
        End Sub

        Public Sub New(name As String, cmd As String, toolId As Guid)
            PalNam = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return PalNam
            End Get
        End Property

        ''' <summary>
        ''' Style is only stored here and never changes the buttons or title of the form.
        ''' </summary>
        Public Property Style As PaletteSetStyles
        Public Property KeepFocus As Boolean
        Public Property MinimumSize As Size
        Public Property Size As Size = New Size(300, 400)

        ''' <summary>Adds a page (a user control).</summary>
        Public Function Add(name As String, control As Control) As Object
            PagLst.Add(New KeyValuePair(Of String, Control)(name, control))
            If PalFrm IsNot Nothing Then Build()
            Return control
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return PagLst.Count
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return PalFrm IsNot Nothing AndAlso PalFrm.Visible
            End Get
            Set(value As Boolean)
                If value Then
                    If PalFrm Is Nothing OrElse PalFrm.IsDisposed Then
                        PalFrm = New Form With {.Text = PalNam, .Name = PalNam, .Size = Size, .MinimumSize = MinimumSize, .ShowInTaskbar = False}
                        Build()
                    End If
                    PalFrm.Show()
                    Bricscad.StandIn.Dialogs.AddPalette(PalFrm)
                ElseIf PalFrm IsNot Nothing Then
                    PalFrm.Hide()
                    Bricscad.StandIn.Dialogs.RemovePalette(PalFrm)
                End If
            End Set
        End Property

        Private Sub Build()
            PalFrm.Controls.Clear()
            If PagLst.Count = 1 Then
                PagLst(0).Value.Dock = DockStyle.Fill
                PalFrm.Controls.Add(PagLst(0).Value)
            Else
                Dim TabCtl As New TabControl With {.Dock = DockStyle.Fill, .Name = "PaletteTabs"}
                For Each PagVal As KeyValuePair(Of String, Control) In PagLst
                    Dim TabPag As New TabPage(PagVal.Key)
                    PagVal.Value.Dock = DockStyle.Fill
                    TabPag.Controls.Add(PagVal.Value)
                    TabCtl.TabPages.Add(TabPag)
                Next
                PalFrm.Controls.Add(TabCtl)
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If PalFrm IsNot Nothing Then
                Bricscad.StandIn.Dialogs.RemovePalette(PalFrm)
                PalFrm.Dispose()
                PalFrm = Nothing
            End If
        End Sub
    End Class

End Namespace
