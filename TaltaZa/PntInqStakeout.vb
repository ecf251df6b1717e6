Imports System.Globalization
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Stakeout report from an occupied survey point sighting a backsight point: for each point of
''' the drawing, or of one point group, the angle right from the backsight, the azimuth and the
''' plan distance from the occupied point and the elevation difference to it.
''' </summary>
Public Class PntInqStakeout

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' * All points first, then the point groups
        PntSrc.Items.Add("All Points")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntSrc.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        PntSrc.SelectedIndex = 0
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim AllLst As List(Of SurveyPoint), PntLst As List(Of SurveyPoint)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AllLst = Points.GetAll
            PntLst = If(PntSrc.SelectedIndex > 0, Points.GetGroup(PntSrc.Text), AllLst)
            ActTrn.Commit()
        End Using
        ' * Occupied and backsight points by number
        Dim OccIdx As Integer = PointList.IndexOf(AllLst, OccPnt.Text.Trim)
        Dim BakIdx As Integer = PointList.IndexOf(AllLst, BakPnt.Text.Trim)
        If OccIdx < 0 OrElse BakIdx < 0 OrElse OccIdx = BakIdx Then
            EchoString(ActEdt, "DS> Occupied and Backsight Points Not Found !", True)
            Exit Sub
        End If
        Dim OccSvy As SurveyPoint = AllLst(OccIdx), BakSvy As SurveyPoint = AllLst(BakIdx)
        Dim BakAzi As Double = ExtMath.Azimuth(OccSvy.Location, BakSvy.Location)
        WrkGrd.Rows.Clear()
        For Each SurPnt As SurveyPoint In PntLst
            If SurPnt.Point = OccSvy.Point OrElse SurPnt.Point = BakSvy.Point Then Continue For
            Dim PntAzi As Double = ExtMath.Azimuth(OccSvy.Location, SurPnt.Location)
            ' * Turned clockwise from the backsight
            Dim AngRgt As Double = (PntAzi - BakAzi + 360.0) Mod 360.0
            WrkGrd.Rows.Add(SurPnt.Point, GenFormat.FmtDmsAng(AngRgt, 0), GenFormat.FmtDmsAng(PntAzi, 0),
                            ExtMath.Distance(OccSvy.Location, SurPnt.Location, False).ToString("0.000", CultureInfo.InvariantCulture),
                            (SurPnt.Elevation - OccSvy.Elevation).ToString("0.000", CultureInfo.InvariantCulture), SurPnt.RawDescription)
        Next
        WrkGrd.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        EchoString(ActEdt, "DS> Occupied " & OccSvy.Point & ", Backsight " & BakSvy.Point & " (" & GenFormat.FmtDmsAng(BakAzi, 0) & "): (" & WrkGrd.Rows.Count.ToString & ") Points", True)
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        GenDataGrid.SendToFile(WrkGrd)
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
