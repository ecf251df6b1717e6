Imports System.Globalization
Imports DotNetSupp
Imports DotNetSupp.GenRegistry

''' <summary>
''' Show the points of a point text file in a grid, read in a chosen column order and delimiter
''' (read again when either changes).
''' </summary>
Public Class PntFileView

    ''' <summary>Used as the registry key for saved settings and as the help topic</summary>
    Private ObjKey As String = "PntFilVue"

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
            OpnDlg.Title = "View Point File"
            If OpnDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            FilNam.Text = OpnDlg.FileName
        End Using
        ' ShowFile runs after the dialog is disposed, and only when a file was picked.
        ShowFile()
    End Sub

    ''' <summary>
    ''' One handler serves both boxes; with no existing file nothing is read, so choosing a format
    ''' before a file gives no not-found message.
    ''' </summary>
    Private Sub FilFmt_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FilFmt.SelectedIndexChanged, FilDel.SelectedIndexChanged
        If IO.File.Exists(FilNam.Text) Then ShowFile()
    End Sub

    ''' <summary>Fill the grid with the points of the file</summary>
    Private Sub ShowFile()
        ' ShowFile is also reached from the format boxes, and the file may have been deleted since
        ' it was picked.
        If Not IO.File.Exists(FilNam.Text) Then
            EchoString(ActEdt, "DS> Point File Not Found !", True)
            Exit Sub
        End If
        Dim PtsFil As New PointFile(FilFmt.Text, FilDel.Text)
        Dim SkpCnt As Integer = PtsFil.Import(FilNam.Text)
        ' The grid is cleared on each read, so reading again in a new format replaces the rows
        ' instead of adding to them.
        WrkGrd.Rows.Clear()
        For Each SurPnt As SurveyPoint In PtsFil.SurveyPoints
            WrkGrd.Rows.Add(SurPnt.Point, SurPnt.Northing.ToString("0.000", CultureInfo.InvariantCulture), SurPnt.Easting.ToString("0.000", CultureInfo.InvariantCulture),
                            SurPnt.Elevation.ToString("0.000", CultureInfo.InvariantCulture), SurPnt.RawDescription)
        Next
        WrkGrd.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        ' The range of point numbers is added only when the column order has a P column and points
        ' were read; otherwise it is left out, and skipped lines are added only when there are
        ' any.
        EchoString(ActEdt, "DS> (" & PtsFil.SurveyPoints.Count.ToString & ") Points Read in Format " & PtsFil.ColumnOrder &
                   If(PtsFil.ColumnOrder.Contains("P") AndAlso PtsFil.SurveyPoints.Count > 0, ": " & Points.RangeString(PtsFil.SurveyPoints.Select(Function(SurPnt) SurPnt.Point).ToList), "") &
                   If(SkpCnt > 0, ", (" & SkpCnt.ToString & ") Lines Skipped", ""), True)
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
