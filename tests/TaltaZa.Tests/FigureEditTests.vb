Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

' The figure (FIG) direction and midway edits of FigCmdUtils run in the host with their prompts, and
' the point transfer of SupExtTransform (defining points out, moved points back) that drape and
' figure commands rest on.

Public Class FigureEditTests

    Private Shared Function ActDbs() As Database
        Return Application.DocumentManager.MdiActiveDocument.Database
    End Function

    <Fact>
    Public Sub SetClockwiseReversesKeepingStartAndArcAndTurnsFlatFigureEastward()
        ' * A counter-clockwise square with an arc on its closing side, and a line running west
        Dim RunOut As String = FigureTests.OpenRun("LWPOLYLINE handle=2A v=0,0 v=10,0 v=10,10 v=0,10,0.5 closed=1" & vbLf &
                                       "LINE handle=2B start=20,0,0 end=5,0,0",
                                       "FigSetClk" & vbLf & "ALL" & vbLf & vbLf & "clockWise")
        Assert.Contains("DS> Processed (1) Closed Figures, (1) Open Figures.", RunOut)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim FigPln As Polyline = SpineRun.Obj(Of Polyline)("2A")
            Dim FigPts As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(FigPln))
            ' * Same start, the other way round, the closing arc now leaving the start
            Assert.Equal({New Point3d(0, 0, 0), New Point3d(0, 10, 0), New Point3d(10, 10, 0), New Point3d(10, 0, 0)}, FigPts.ToArray)
            Assert.True(FigPln.Closed)
            Assert.Equal(-0.5, FigPln.GetBulgeAt(0), 9)
            Assert.Equal(0.0, FigPln.GetBulgeAt(3), 9)
            Dim FigLin As Line = SpineRun.Obj(Of Line)("2B")
            Assert.Equal(New Point3d(5, 0, 0), FigLin.StartPoint)
        End Using
        ' * A figure already clockwise is left and not counted
        RunOut = FigureTests.OpenRun("LWPOLYLINE handle=2A v=0,0 v=0,10 v=10,10 v=10,0 closed=1",
                         "FigSetClk" & vbLf & "ALL" & vbLf & vbLf & "clockWise")
        Assert.Contains("DS> Processed (0) Closed Figures, (0) Open Figures.", RunOut)
    End Sub

    <Fact>
    Public Sub MidwaySamplingPairsStationsOfOppositeFigures()
        ' * Two 100 long lines 10 apart, the second drawn the other way: 4 divisions give 5 stations
        FigureTests.OpenRun("LINE handle=2A start=0,0,0 end=100,0,0" & vbLf & "LINE handle=2B start=100,10,0 end=0,10,0",
                "FigDrwMid" & vbLf & "ALL" & vbLf & vbLf & "Sampling" & vbLf & "4")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim MidPln As Polyline = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead).Cast(Of ObjectId).
                Select(Function(O) O.GetObject(OpenMode.ForRead)).OfType(Of Polyline).Single
            Dim MidPts As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(MidPln))
            Assert.Equal({0.0, 25.0, 50.0, 75.0, 100.0}, MidPts.Select(Function(P) Math.Round(P.X, 9)).ToArray)
            Assert.All(MidPts, Sub(P) Assert.Equal(5.0, P.Y, 9))
        End Using
        ' * A step that is not exact still gives every station: 3 divisions of 10 give 4, also on lines of 30 and 10
        For Each EndX As Integer In {10, 30}
            FigureTests.OpenRun("LINE handle=2A start=0,0,0 end=" & EndX & ",0,0" & vbLf & "LINE handle=2B start=0,10,0 end=10,10,0",
                    "FigDrwMid" & vbLf & "ALL" & vbLf & vbLf & "Sampling" & vbLf & "3")
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim MidPln As Polyline = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead).Cast(Of ObjectId).
                    Select(Function(O) O.GetObject(OpenMode.ForRead)).OfType(Of Polyline).Single
                Dim MidPts As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(MidPln))
                Assert.Equal(If(EndX = 10, {0.0, 3.333, 6.667, 10.0}, {0.0, 6.667, 13.333, 20.0}), MidPts.Select(Function(P) Math.Round(P.X, 3)).ToArray)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub RestoreArcsReplacesDenseArcRunByOneBulgeKeepingLastPoint()
        ' * Long sides into and out of eleven points on a half circle of radius 10 (spacing 3.13)
        Dim PlnLin As String = "LWPOLYLINE handle=2A v=-40,0"
        For AngIdx As Integer = 0 To 10
            Dim AngRad As Double = Math.PI * (1 - AngIdx / 10)
            PlnLin &= " v=" & (10 * Math.Cos(AngRad)).ToString("0.############", Globalization.CultureInfo.InvariantCulture) & "," &
                              (10 * Math.Sin(AngRad)).ToString("0.############", Globalization.CultureInfo.InvariantCulture)
        Next
        Dim RunOut As String = FigureTests.OpenRun(PlnLin & " v=40,0", "FigResArc" & vbLf & "ALL" & vbLf & vbLf)
        Assert.Contains("DS> Restored (1) Arcs on (1) Figures.", RunOut)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim FigPln As Polyline = SpineRun.Obj(Of Polyline)("2A")
            Dim FigPts As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(FigPln))
            Assert.Equal({-40.0, -10.0, 10.0, 40.0}, FigPts.Select(Function(P) Math.Round(P.X, 9)).ToArray)
            ' * The half circle runs clockwise from its first point to its last
            Assert.Equal(-1.0, FigPln.GetBulgeAt(1), 9)
            Assert.Equal(0.0, FigPln.GetBulgeAt(0), 9)
            Assert.Equal(1, FigPln.ColorIndex)
        End Using
    End Sub

    <Fact>
    Public Sub StatisticsReportGivesGapsAcrossAndSidesLeavingClosingSideOfOpenFigure()
        ' * Sides 10, 4, 7 (and 5 closing); across: 0-2 10.770, 1-3 8.062, 0-3 5.000 only when open
        Dim RunOut As String = FigureTests.OpenRun("LWPOLYLINE handle=2A v=0,0 v=10,0 v=10,4 v=3,4" & vbLf &
                                       "LWPOLYLINE handle=2B v=0,0 v=10,0 v=10,4 v=3,4 closed=1",
                                       "FigExtInf" & vbLf & "ALL" & vbLf & vbLf & "Report")
        Assert.Contains("FigNam,VtxCnt,ClkWis,BoxWid,BoxHgt,GapMin,GapMax,SegMin,SegMax,CtrPnt", RunOut)
        Assert.Contains(",4,False,10.000,4.000,5.000,10.770,4.000,10.000,", RunOut)
        Assert.Contains(",4,False,10.000,4.000,8.062,10.770,4.000,10.000,", RunOut)
    End Sub

    <Fact>
    Public Sub TransformPointsRescaleCircleAndRebuildMPolygonOnlyOnMatchingCount()
        FigureTests.OpenRun("CIRCLE handle=2A center=10,0,0 radius=5", "")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * Circle: centre and radius point scaled by 2 about the origin double the radius
            Dim CirOid As ObjectId = SpineRun.Obj(Of Circle)("2A").ObjectId
            Dim CirPts As List(Of Point3d) = SupExtTransform.GetPoints(CirOid)
            Assert.Equal(2, CirPts.Count)
            Assert.True(SupExtTransform.SetPoints(CirOid, CirPts.Select(Function(P) P.TransformBy(Matrix3d.Scaling(2, Point3d.Origin))).ToList, 2))
            Dim CirEnt As Circle = CirOid.GetObject(OpenMode.ForRead)
            Assert.Equal(New Point3d(20, 0, 0), CirEnt.Center)
            Assert.Equal(10.0, CirEnt.Radius, 9)
            ' * MPolygon of loops of 4 and 3 vertices: 7 points out, 7 moved points rebuild it, 6 do nothing
            Dim PolObj As New MPolygon
            PolObj.AddLoop(New List(Of BulgeVertex) From {New BulgeVertex(New Point2d(0, 0), 0), New BulgeVertex(New Point2d(4, 0), 0),
                                                          New BulgeVertex(New Point2d(4, 4), 0), New BulgeVertex(New Point2d(0, 4), 0)})
            PolObj.AddLoop(New List(Of BulgeVertex) From {New BulgeVertex(New Point2d(1, 1), 0), New BulgeVertex(New Point2d(2, 1), 0),
                                                          New BulgeVertex(New Point2d(1, 2), 0)})
            Dim PolOid As ObjectId = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite).AppendEntity(PolObj)
            ActTrn.AddNewlyCreatedDBObject(PolObj, True)
            Dim PolPts As List(Of Point3d) = SupExtTransform.GetPoints(PolOid)
            Assert.Equal(7, PolPts.Count)
            Dim MovPts As List(Of Point3d) = PolPts.Select(Function(P) P + New Vector3d(100, 0, 0)).ToList
            SupExtTransform.SetPoints(PolOid, MovPts.Take(6).ToList)
            Assert.Equal(0.0, SupExtTransform.GetPoints(PolOid)(0).X, 9)
            SupExtTransform.SetPoints(PolOid, MovPts)
            Assert.Equal(MovPts, SupExtTransform.GetPoints(PolOid))
            Dim NewPol As MPolygon = PolOid.GetObject(OpenMode.ForRead)
            Assert.Equal(2, NewPol.NumMPolygonLoops)
            Assert.Equal(7, NewPol.VertexCount)
        End Using
    End Sub

End Class
