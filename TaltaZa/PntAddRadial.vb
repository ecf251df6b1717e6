Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Sideshots: survey points by angle and distance from an occupied point. Each angle is turned
''' clockwise (angle right) from the direction to the backsight point, typed as degrees or as
''' packed DDD.MMSS; the distance is horizontal, and the vertical difference is added to the
''' occupied point's elevation. The points are numbered on from the first point number.
''' </summary>
Partial Public Class PntAddRadial

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AllPnt As List(Of SurveyPoint) = Points.GetAll
            Dim OccSrv As SurveyPoint = AllPnt.FirstOrDefault(Function(CurPnt) String.Equals(CurPnt.Point, OccPnt.Text.Trim, StringComparison.OrdinalIgnoreCase))
            Dim BakSrv As SurveyPoint = AllPnt.FirstOrDefault(Function(CurPnt) String.Equals(CurPnt.Point, BakPnt.Text.Trim, StringComparison.OrdinalIgnoreCase))
            ' * Both stations must exist; the dialog stays open otherwise
            If OccSrv Is Nothing OrElse BakSrv Is Nothing Then
                EchoString(ActEdt, "DS> Occupied or Backsight Point Not Found !!!", True)
                Exit Sub
            End If
            Dim PtsNum As Integer = GenStrings.ToInteger(BegNum.Text)
            If Points.GetNumbers.Contains(PtsNum) Then
                EchoString(ActEdt, "DS> Specified Starting Point Exists !!!", True)
                Exit Sub
            End If
            Dim BakAzi As Double = ExtMath.Azimuth(OccSrv.Location, BakSrv.Location)
            Dim SrvLst As New List(Of SurveyPoint)
            For Each CurRow As DataGridViewRow In RadGrd.Rows
                ' * Rows without a distance are skipped
                Dim DisStr As String = System.Convert.ToString(CurRow.Cells(ColDis.Index).Value)
                If CurRow.IsNewRow OrElse Not IsNumeric(DisStr) Then Continue For
                Dim AziDeg As Double = BakAzi + GenConvert.Dms2DD(System.Convert.ToString(CurRow.Cells(ColAng.Index).Value))
                Dim SrvPnt As New SurveyPoint
                SrvPnt.Point = PtsNum.ToString
                SrvPnt.Location = ExtMath.PntPolar(OccSrv.Location, AziDeg, CDbl(DisStr), OccSrv.Elevation + GenStrings.ToDouble(System.Convert.ToString(CurRow.Cells(ColVdf.Index).Value)))
                SrvPnt.RawDescription = System.Convert.ToString(CurRow.Cells(ColDes.Index).Value)
                SrvPnt.FullDescription = SrvPnt.RawDescription
                SrvLst.Add(SrvPnt)
                PtsNum += 1
            Next
            PntCnt = Points.Add(SrvLst, False, PntGrp.Text).Count
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & PntCnt & ") Radial Points Added.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            BegNum.Text = Points.GetNext.ToString
            PntGrp.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
    End Sub

#End Region ' AutoCAD Procedures

End Class
