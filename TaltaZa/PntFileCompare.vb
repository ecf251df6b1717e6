Imports System.Globalization
Imports DotNetSupp
Imports DotNetSupp.GenRegistry

''' <summary>
''' Compare two point text files point by point (matched by point number): list the points that
''' moved in plan or in elevation by more than a tolerance, with their differences (second file
''' minus first), and the points only one of the files has.
''' </summary>
Public Class PntFileCompare

    ''' <summary>Used as the registry key for saved settings and as the help topic</summary>
    Private ObjKey As String = "PntFilCmp"

    ''' <summary>
    ''' Fills the format and delimiter lists and restores the last format, delimiter and tolerance,
    ''' or the default format, a comma and 0.010.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        FilFmt.Items.AddRange(PointFile.Formats)
        FilDel.Items.AddRange(PointFile.Delimiters)
        FilFmt.Text = RegGetValue("TaltaZa", ObjKey, "FilFmt", PointFile.DefaultFormat)
        FilDel.Text = RegGetValue("TaltaZa", ObjKey, "FilDel", "Comma")
        ' The tolerance is kept as text and is parsed only in Accept_Click.
        CmpTol.Text = RegGetValue("TaltaZa", ObjKey, "CmpTol", "0.010")
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FilFmt", FilFmt.Text)
        RegPutValue("TaltaZa", ObjKey, "FilDel", FilDel.Text)
        RegPutValue("TaltaZa", ObjKey, "CmpTol", CmpTol.Text)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    ''' <summary>Ask for a point file for a file name box</summary>
    Private Sub SelectFile(FilBox As TextBox)
        ' The dialog opens on the name already in the box, so a second pick starts beside the
        ' first.
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Point Files (*.txt;*.csv;*.pnt)|*.txt;*.csv;*.pnt|All Files (*.*)|*.*"
            OpnDlg.FileName = FilBox.Text
            OpnDlg.Title = "Compare Point Files"
            If OpnDlg.ShowDialog = DialogResult.OK Then FilBox.Text = OpnDlg.FileName
        End Using
    End Sub

    Private Sub OneSel_Click(sender As Object, e As EventArgs) Handles OneSel.Click
        SelectFile(FilOne)
    End Sub

    Private Sub TwoSel_Click(sender As Object, e As EventArgs) Handles TwoSel.Click
        SelectFile(FilTwo)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not IO.File.Exists(FilOne.Text) OrElse Not IO.File.Exists(FilTwo.Text) Then
            EchoString(ActEdt, "DS> Point File Not Found !", True)
            Exit Sub
        End If
        Dim TolVal As Double
        ' Parsed with the invariant culture, so a point is the decimal sign and "0,010" fails; a
        ' negative value is refused, while zero lists every point that differs at all.
        If Not Double.TryParse(CmpTol.Text, NumberStyles.Float, CultureInfo.InvariantCulture, TolVal) OrElse TolVal < 0 Then
            EchoString(ActEdt, "DS> Invalid Tolerance !", True)
            Exit Sub
        End If
        ' Both files are read in the same format and delimiter.
        Dim OneFil As New PointFile(FilFmt.Text, FilDel.Text), TwoFil As New PointFile(FilFmt.Text, FilDel.Text)
        OneFil.Import(FilOne.Text)
        TwoFil.Import(FilTwo.Text)
        ' Rows of an earlier comparison are cleared first, so the grid shows only this run.
        WrkGrd.Rows.Clear()
        ' * Points of the first file: moved beyond the tolerance, or missing in the second
        For Each OnePnt As SurveyPoint In OneFil.SurveyPoints
            ' Points are matched by point number only; a negative index means the second file has
            ' no such number.
            Dim TwoIdx As Integer = PointList.IndexOf(TwoFil.SurveyPoints, OnePnt.Point)
            If TwoIdx < 0 Then
                WrkGrd.Rows.Add(OnePnt.Point, "", "", "", "", "Only in First")
                Continue For
            End If
            Dim TwoPnt As SurveyPoint = TwoFil.SurveyPoints(TwoIdx)
            Dim PntDst As Double = ExtMath.Distance(OnePnt.Location, TwoPnt.Location, False)
            ' Second minus first: an elevation going from 100.000 to 100.025 gives +0.025.
            Dim DifElv As Double = TwoPnt.Elevation - OnePnt.Elevation
            ' Plan distance and elevation difference are each tested on their own and strictly:
            ' with tolerance 0.010, a difference of 0.010 is not listed and 0.011 is, so the
            ' +0.025 above marks the point Moved even when it did not move in plan.
            If PntDst > TolVal OrElse Math.Abs(DifElv) > TolVal Then
                WrkGrd.Rows.Add(OnePnt.Point, (TwoPnt.Northing - OnePnt.Northing).ToString("0.000", CultureInfo.InvariantCulture),
                                (TwoPnt.Easting - OnePnt.Easting).ToString("0.000", CultureInfo.InvariantCulture), DifElv.ToString("0.000", CultureInfo.InvariantCulture),
                                PntDst.ToString("0.000", CultureInfo.InvariantCulture), "Moved")
            End If
        Next
        ' * Points only the second file has
        For Each TwoPnt As SurveyPoint In TwoFil.SurveyPoints
            ' Numbers the first file has were handled in the loop above, so this loop only adds
            ' the numbers missing from the first file.
            If PointList.IndexOf(OneFil.SurveyPoints, TwoPnt.Point) < 0 Then WrkGrd.Rows.Add(TwoPnt.Point, "", "", "", "", "Only in Second")
        Next
        WrkGrd.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        ' The count is of grid rows, so points only in one file are counted along with moved ones.
        EchoString(ActEdt, "DS> (" & WrkGrd.Rows.Count.ToString & ") Points Differ Beyond " & TolVal.ToString("0.000", CultureInfo.InvariantCulture), True)
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        ' Writes out the rows the last comparison left in the grid.
        GenDataGrid.SendToFile(WrkGrd)
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
