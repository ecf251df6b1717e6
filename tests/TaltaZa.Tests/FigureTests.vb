Imports Bricscad.ApplicationServices
Imports Bricscad.StandIn
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

' The figure (FIG) vertex edits of FigCmdUtils: area slide, break, close, audit and join, run in the
' host with their prompts as AppCommand calls them.

Public Class FigureTests

    ''' <summary>Loads TaltaZa and these commands, opens a drawing of the given object lines and runs script lines.</summary>
    Friend Shared Function OpenRun(ObjLin As String, Lines As String) As String
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "figure_test.dwg")
        File.WriteAllText(DwgFil, "APPID name=DSMW_XDATA" & vbLf & ObjLin & vbLf)
        HostRun.Run("OPEN " & DwgFil)
        Return HostRun.Run(Lines)
    End Function

    ''' <summary>The vertices of the live figures in model space, in handle order, as GetData reads them.</summary>
    Private Shared Function Figures() As List(Of List(Of Point3d))
        Dim FigLst As New List(Of List(Of Point3d))
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead)
                If EntOid.IsErased Then Continue For
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                If TypeOf CurEnt Is Curve Then FigLst.Add(Vertex3dList.Points(GenFigures.GetData(CurEnt)))
            Next
        End Using
        Return FigLst
    End Function

    <Fact>
    Public Sub AreaSlideMovesPickedSideAlongItsRailsToTargetArea()
        ' * A 100 x 50 lot; the east side slides along the north and south sides to 6000
        Dim RunOut As String = OpenRun("LWPOLYLINE handle=2A v=0,0 v=100,0 v=100,50 v=0,50 closed=1",
                                       "FigAreSld" & vbLf & "100,25" & vbLf & "6000")
        Assert.Contains("DS> Current Area: 5,000.0000", RunOut)
        ' * The slide stops within 0.001 of the target
        Assert.Matches("DS> Final Area (5999\.999|6000\.000)\d \(0\.00% Variance\) in \d+ Iterations", RunOut)
        Dim FigPts As List(Of Point3d) = Figures()(0)
        Assert.Equal(New Point2d(0, 0), New Point2d(FigPts(0).X, FigPts(0).Y))
        Assert.Equal(120.0, FigPts(1).X, 2) : Assert.Equal(0.0, FigPts(1).Y, 6)
        Assert.Equal(120.0, FigPts(2).X, 2) : Assert.Equal(50.0, FigPts(2).Y, 6)
        ' * An open figure is refused
        RunOut = OpenRun("LWPOLYLINE handle=2A v=0,0 v=100,0 v=100,50", "FigAreSld" & vbLf & "100,25")
        Assert.Contains("DS> Selected Object Is Not Closed !!!", RunOut)
        ' * Text is refused at the pick
        Assert.Contains("DS> Selection Error !", OpenRun("TEXT handle=30 position=50,25 height=2 text=LotA", "FigAreSld" & vbLf & "50,25" & vbLf))
    End Sub

    <Fact>
    Public Sub BreakByDistanceElevationAndSurface()
        ' * Every 100 units along a 250 long figure: three pieces, the original gone
        OpenRun("LWPOLYLINE handle=2A v=0,0 v=250,0 x1001=DSMW_XDATA x1000=NAME¦EP",
                "FigBrkOpt" & vbLf & "ALL" & vbLf & vbLf & "Distance" & vbLf & "100")
        Dim FigLst As List(Of List(Of Point3d)) = Figures()
        Assert.Equal({0.0, 100.0, 200.0}, FigLst.Select(Function(F) F(0).X).OrderBy(Function(X) X).ToArray)
        Assert.Equal({100.0, 200.0, 250.0}, FigLst.Select(Function(F) F.Last.X).OrderBy(Function(X) X).ToArray)
        ' * A grade from 100 to 120 over 100 units crosses 105 a quarter along, the piece ends keeping their grade
        OpenRun("POLYLINE3D handle=2A v=0,0,100 v=100,0,120",
                "FigBrkOpt" & vbLf & "ALL" & vbLf & vbLf & "Elevation" & vbLf & "105")
        FigLst = Figures()
        Assert.Equal(2, FigLst.Count)
        Dim BrkPnt As Point3d = FigLst.First(Function(F) F(0).X = 0).Last
        Assert.True(BrkPnt.IsEqualTo(New Point3d(25, 0, 105)), BrkPnt.ToString)
        ' * Flat ground at 10: an edge dipping under it breaks in three, a later one falling toward it but staying above stays whole
        OpenRun("BLOCK handle=50 name=G comments=""" & AppSupport.AppSurBlk & """" & vbLf &
                "3DFACE owner=50 v=0,0,10 v=100,0,10 v=100,100,10 v=100,100,10" & vbLf & "3DFACE owner=50 v=0,0,10 v=100,100,10 v=0,100,10 v=0,100,10" & vbLf &
                "POLYLINE3D handle=2A v=10,80,12 v=40,80,8 v=70,80,12" & vbLf & "POLYLINE3D handle=2B v=10,50,14 v=40,50,11.5 v=70,60,11.5",
                "FigBrkOpt" & vbLf & "ALL" & vbLf & vbLf & "Surface" & vbLf & "G")
        Assert.Equal({3, 2, 3, 2}, Figures().Select(Function(F) F.Count).ToArray)
    End Sub

    <Fact>
    Public Sub BreakByDistanceAsksAgainForZeroDistance()
        ' * A zero distance is refused at the prompt; 100 then breaks the 250 long figure in three
        Dim RunOut As String = OpenRun("LWPOLYLINE handle=2A v=0,0 v=250,0",
                                       "FigBrkOpt" & vbLf & "ALL" & vbLf & vbLf & "Distance" & vbLf & "0" & vbLf & "100")
        Assert.Contains("Value must be nonzero.", RunOut)
        Assert.Equal(3, Figures().Count)
    End Sub

    <Fact>
    Public Sub CloseStandardDropsRepeatedEndAndBuildingAddsSquareCorner()
        ' * Standard: a figure ending on its start point becomes closed without the repeated vertex
        OpenRun("POLYLINE3D handle=2A v=0,0,5 v=10,0,5 v=10,5,5 v=0,0,5",
                "FigClsOpt" & vbLf & "ALL" & vbLf & vbLf & "Standard")
        Assert.Equal(3, Figures()(0).Count)
        ' * Building: three corners of a 10 x 5 building get their fourth, square to both end sides
        OpenRun("LWPOLYLINE handle=2A v=0,0 v=10,0 v=10,5",
                "FigClsOpt" & vbLf & "ALL" & vbLf & vbLf & "Building")
        Dim FigPts As List(Of Point3d) = Figures()(0)
        Assert.Equal(4, FigPts.Count)
        Assert.True(FigPts(3).IsEqualTo(New Point3d(0, 5, 0)), FigPts(3).ToString)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim FigPln As Polyline = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).First.GetObject(OpenMode.ForRead)
            Assert.True(FigPln.Closed)
            Assert.Equal(50.0, SupExtEntity.Area2D(FigPln), 6)
        End Using
    End Sub

    <Fact>
    Public Sub AuditFindsSelfIntersectionButNotSidesMeetingAtVerticesAndOpenFigureEndingOnItsStart()
        Dim RunOut As String = OpenRun("LWPOLYLINE handle=2A v=0,0 v=10,0 v=10,10 v=0,10 closed=1",
                                       "FigGeoAud" & vbLf & "ALL" & vbLf & vbLf & "Intersects")
        Assert.Contains("DS> No errors detected in selected geometry.", RunOut)
        ' * Not flagged as closed, its last vertex on its first
        RunOut = OpenRun("LWPOLYLINE handle=2A v=0,0 v=10,0 v=10,10 v=0,0",
                         "FigGeoAud" & vbLf & "ALL" & vbLf & vbLf & "Closing")
        Assert.Contains("DS> Use the GMCLEAR command to remove markers.", RunOut)
        ' * A bow-tie: its first and third sides cross
        RunOut = OpenRun("LWPOLYLINE handle=2A v=0,0 v=10,10 v=10,0 v=0,10",
                         "FigGeoAud" & vbLf & "ALL" & vbLf & vbLf & "Intersects")
        Assert.Contains("DS> Use the GMCLEAR command to remove markers.", RunOut)
    End Sub

    <Fact>
    Public Sub DrawBatchTracesNamedFiguresAroundPickedPoints()
        ' * A 20 x 10 outline cut by a line running past it: two 10 x 10 areas, numbered from 7
        Dim RunOut As String = OpenRun("LWPOLYLINE handle=2A v=0,0 v=20,0 v=20,10 v=0,10 closed=1" & vbLf & "LINE handle=2B start=10,-2 end=10,12",
                                       "FigDrwBat" & vbLf & "Picking" & vbLf & "0" & vbLf & "7" & vbLf & "5,5" & vbLf & "15,5" & vbLf & vbLf)
        Assert.Contains("DS> Range: 7-8", RunOut)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim NewFig = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(O) CType(O.GetObject(OpenMode.ForRead), Entity)).
                         Where(Function(E) GenFigures.GetNameDesc(E).Item1 <> "").ToDictionary(Function(E) GenFigures.GetNameDesc(E).Item1)
            Assert.Equal({"7", "8"}, NewFig.Keys.OrderBy(Function(K) K).ToArray)
            Assert.Equal(100.0, SupExtEntity.Area2D(NewFig("7")), 6)
            Assert.Equal(New Extents3d(New Point3d(10, 0, 0), New Point3d(20, 10, 0)), NewFig("8").GeometricExtents)
        End Using
    End Sub

    <Fact>
    Public Sub JoinSegmentsJoinsEndsWithinSeparation()
        ' * Two lines 0.14 apart end to end join at their average point, a fourth meets the start of
        ' * the first by its end; a third one far off stays apart
        OpenRun("LINE handle=2A start=0,0 end=10,0" & vbLf & "LINE handle=2B start=20,0 end=10.1,0.1" & vbLf &
                "LINE handle=2C start=50,50 end=60,50" & vbLf & "LINE handle=2D start=-10,5 end=-0.1,0.1",
                "FigSegJoi" & vbLf & "ALL" & vbLf & vbLf & "0.25" & vbLf & "Average" & vbLf & "No")
        Dim FigLst As List(Of List(Of Point3d)) = Figures()
        Assert.Equal(2, FigLst.Count)
        Dim JoiPts As List(Of Point3d) = FigLst.First(Function(F) F.Count = 4)
        Assert.True(JoiPts(1).IsEqualTo(New Point3d(10.05, 0.05, 0)), JoiPts(1).ToString)
        Assert.True(JoiPts(2).IsEqualTo(New Point3d(-0.05, 0.05, 0)), JoiPts(2).ToString)
        Assert.True(JoiPts(3).IsEqualTo(New Point3d(-10, 5, 0)), JoiPts(3).ToString)
    End Sub

End Class
