Imports DotNetSupp
Imports DotNetSupp.GenRegistry

''' <summary>
''' Convert a point text file from one column order and delimiter into another, written to a new
''' point file. Lines that do not read as points in the first format are left out.
''' </summary>
Public Class PntFileConvert

    ''' <summary>Used as the registry key for saved settings and as the help topic</summary>
    Private ObjKey As String = "PntFilCnv"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        InpFmt.Items.AddRange(PointFile.Formats)
        OutFmt.Items.AddRange(PointFile.Formats)
        InpDel.Items.AddRange(PointFile.Delimiters)
        OutDel.Items.AddRange(PointFile.Delimiters)
        ' The two format boxes share the Formats list but each keeps its own saved value, so the
        ' same file can be rewritten with only the delimiter changed.
        InpFmt.Text = RegGetValue("TaltaZa", ObjKey, "InpFmt", PointFile.DefaultFormat)
        InpDel.Text = RegGetValue("TaltaZa", ObjKey, "InpDel", "Comma")
        OutFmt.Text = RegGetValue("TaltaZa", ObjKey, "OutFmt", PointFile.DefaultFormat)
        OutDel.Text = RegGetValue("TaltaZa", ObjKey, "OutDel", "Comma")
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "InpFmt", InpFmt.Text)
        RegPutValue("TaltaZa", ObjKey, "InpDel", InpDel.Text)
        RegPutValue("TaltaZa", ObjKey, "OutFmt", OutFmt.Text)
        RegPutValue("TaltaZa", ObjKey, "OutDel", OutDel.Text)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub FilSel_Click(sender As Object, e As EventArgs) Handles FilSel.Click
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Point Files (*.txt;*.csv;*.pnt)|*.txt;*.csv;*.pnt|All Files (*.*)|*.*"
            OpnDlg.FileName = FilNam.Text
            OpnDlg.Title = "Convert Point File"
            If OpnDlg.ShowDialog = DialogResult.OK Then FilNam.Text = OpnDlg.FileName
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not IO.File.Exists(FilNam.Text) Then
            EchoString(ActEdt, "DS> Point File Not Found !", True)
            Exit Sub
        End If
        Dim InpFil As New PointFile(InpFmt.Text, InpDel.Text)
        ' The count Import returns is reported as skipped lines, lines that did not read as points
        ' in the input format.
        Dim SkpCnt As Integer = InpFil.Import(FilNam.Text)
        ' With no points read, the form stops before asking for a file name and shows the input
        ' format, which is most likely the wrong choice.
        If InpFil.SurveyPoints.Count = 0 Then
            EchoString(ActEdt, "DS> No Points Read in Format " & InpFil.ColumnOrder & " !", True)
            Exit Sub
        End If
        ' * The same points in the second format
        Dim OutFil As New PointFile(OutFmt.Text, OutDel.Text)
        ' The points are handed over as read; only OutFil's column order and delimiter differ, so
        ' Export writes them in the second format.
        OutFil.SurveyPoints = InpFil.SurveyPoints
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Point Files (*.txt)|*.txt|Comma Separated Values (*.csv)|*.csv|All Files (*.*)|*.*"
            SavDlg.Title = "Converted Point File"
            ' Cancelling the save keeps the form open; Accept reads the input file again next
            ' time.
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            OutFil.Export(SavDlg.FileName)
            ' The skipped count is added only when lines were skipped.
            EchoString(ActEdt, "DS> (" & OutFil.SurveyPoints.Count.ToString & ") Points Converted from " & InpFil.ColumnOrder & " to " & OutFil.ColumnOrder & " [" & SavDlg.FileName & "]" &
                       If(SkpCnt > 0, ", (" & SkpCnt.ToString & ") Lines Skipped", ""), True)
        End Using
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
