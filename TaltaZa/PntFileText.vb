Imports DotNetSupp
Imports DotNetSupp.GenRegistry

''' <summary>
''' Work on a point text file as text: open it, edit its lines, check which lines read as points
''' of a column order and delimiter, and save it back.
''' </summary>
Public Class PntFileText

    ''' <summary>Used as the registry key for saved settings and as the help topic</summary>
    Private ObjKey As String = "PntFilTxt"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        FilFmt.Items.AddRange(PointFile.Formats)
        FilDel.Items.AddRange(PointFile.Delimiters)
        FilFmt.Text = RegGetValue("TaltaZa", ObjKey, "FilFmt", PointFile.DefaultFormat)
        FilDel.Text = RegGetValue("TaltaZa", ObjKey, "FilDel", "Comma")
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FilFmt", FilFmt.Text)
        RegPutValue("TaltaZa", ObjKey, "FilDel", FilDel.Text)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub FilSel_Click(sender As Object, e As EventArgs) Handles FilSel.Click
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Point Files (*.txt;*.csv;*.pnt)|*.txt;*.csv;*.pnt|All Files (*.*)|*.*"
            OpnDlg.FileName = FilNam.Text
            OpnDlg.Title = "Point Text File"
            If OpnDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            FilNam.Text = OpnDlg.FileName
            FilTxt.Text = IO.File.ReadAllText(OpnDlg.FileName)
        End Using
    End Sub

    Private Sub TxtChk_Click(sender As Object, e As EventArgs) Handles TxtChk.Click
        ' * Read the edited lines in the chosen format
        Dim PtsFil As New PointFile(FilFmt.Text, FilDel.Text)
        PtsFil.Read(FilTxt.Lines)
        EchoString(ActEdt, "DS> (" & PtsFil.SurveyPoints.Count.ToString & ") Points Read in Format " & PtsFil.ColumnOrder &
                   If(PtsFil.Skipped.Count > 0, ", Lines Not Read: " & String.Join(",", PtsFil.Skipped), ""), True)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not GenStrings.IsValid(FilNam.Text) Then
            EchoString(ActEdt, "DS> No Point File Opened !", True)
            Exit Sub
        End If
        IO.File.WriteAllText(FilNam.Text, FilTxt.Text)
        EchoString(ActEdt, "DS> Point File Saved [" & FilNam.Text & "]", True)
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
