' Stand-in for the Word program, written for the TaltaZa project: not Word and not its COM
' interface. CreateObject("Word.Application") finds the class below by its ProgId when this
' assembly stands beside the host program. It keeps the documents it opens and, when made
' visible, copies each one to a file and prints the file's path.

Imports System.Runtime.InteropServices

Namespace Word

    <ProgId("Word.Application")>
    Public Class Application

        Public ReadOnly Property Documents As New Documents

        ''' <summary>Showing the program copies each opened document and prints where.</summary>
        Public Property Visible As Boolean
            Get
                Return IsVis
            End Get
            Set(value As Boolean)
                IsVis = value
                If value Then
                    For Each DocFil As String In Documents.Items
                        Dim OutFil As String = Excel.OutputFile("Document", Path.GetExtension(DocFil))
                        File.Copy(DocFil, OutFil, True)
                        Console.Out.WriteLine("Word: " & OutFil)
                    Next
                End If
            End Set
        End Property
        Private IsVis As Boolean

    End Class

    Public Class Documents

        Friend ReadOnly Items As New List(Of String)

        Public Sub Open(FileName As String)
            If Not File.Exists(FileName) Then Throw New FileNotFoundException("Word can't find the file.", FileName)
            Items.Add(FileName)
        End Sub

    End Class

End Namespace
