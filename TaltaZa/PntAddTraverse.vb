Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A traverse: survey points along legs of direction and distance from a start point, each leg
''' starting at the point the last one made. Directions are bearings ("N45.3000E", or azimuths)
''' or angles right turned clockwise from the leg behind (the first from the backsight point),
''' typed as degrees or packed DDD.MMSS. Distances are horizontal; the vertical difference is
''' added to the elevation of the leg's start.
''' </summary>
Partial Public Class PntAddTraverse

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "PntAddTrv"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim UseAng As Boolean = (TrvTyp.SelectedIndex = 1)
        Dim PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AllPnt As List(Of SurveyPoint) = Points.GetAll
            Dim BegSrv As SurveyPoint = AllPnt.FirstOrDefault(Function(CurPnt) String.Equals(CurPnt.Point, BegPnt.Text.Trim, StringComparison.OrdinalIgnoreCase))
            Dim BakSrv As SurveyPoint = AllPnt.FirstOrDefault(Function(CurPnt) String.Equals(CurPnt.Point, BakPnt.Text.Trim, StringComparison.OrdinalIgnoreCase))
            ' * A start point, and a backsight for angles; the dialog stays open otherwise
            If BegSrv Is Nothing OrElse (UseAng AndAlso BakSrv Is Nothing) Then
                EchoString(ActEdt, "DS> Start or Backsight Point Not Found !!!", True)
                Exit Sub
            End If
            Dim PtsNum As Integer = GenStrings.ToInteger(BegNum.Text)
            If Points.GetNumbers.Contains(PtsNum) Then
                EchoString(ActEdt, "DS> Specified Starting Point Exists !!!", True)
                Exit Sub
            End If
            Dim CurLoc As Point3d = BegSrv.Location
            Dim BakLoc As Point3d = If(BakSrv Is Nothing, CurLoc, BakSrv.Location)
            Dim SrvLst As New List(Of SurveyPoint)
            For Each CurRow As DataGridViewRow In TrvGrd.Rows
                ' * Rows without a distance are skipped
                Dim DisStr As String = System.Convert.ToString(CurRow.Cells(ColDis.Index).Value)
                If CurRow.IsNewRow OrElse Not IsNumeric(DisStr) Then Continue For
                Dim DirStr As String = System.Convert.ToString(CurRow.Cells(ColDir.Index).Value)
                Dim AziDeg As Double
                If UseAng Then
                    AziDeg = GenMath.AzimuthNormal(ExtMath.Azimuth(CurLoc, BakLoc) + GenConvert.Dms2DD(DirStr))
                Else
                    AziDeg = GenConvert.Brg2Az(DirStr)
                End If
                Dim NewLoc As Point3d = ExtMath.PntPolar(CurLoc, AziDeg, CDbl(DisStr), CurLoc.Z + GenStrings.ToDouble(System.Convert.ToString(CurRow.Cells(ColVdf.Index).Value)))
                Dim SrvPnt As New SurveyPoint
                SrvPnt.Point = PtsNum.ToString
                SrvPnt.Location = NewLoc
                SrvPnt.RawDescription = System.Convert.ToString(CurRow.Cells(ColDes.Index).Value)
                SrvPnt.FullDescription = SrvPnt.RawDescription
                SrvLst.Add(SrvPnt)
                PtsNum += 1
                ' * The next leg looks back along this one
                BakLoc = CurLoc
                CurLoc = NewLoc
            Next
            PntCnt = Points.Add(SrvLst, False, PntGrp.Text).Count
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & PntCnt & ") Traverse Points Added.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TrvTyp", TrvTyp.SelectedIndex)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        TrvTyp.Items.AddRange({"Bearings", "Angles Right"})
        TrvTyp.SelectedIndex = CInt(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TrvTyp", 0))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            BegNum.Text = Points.GetNext.ToString
            PntGrp.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
    End Sub

#End Region ' AutoCAD Procedures

End Class
