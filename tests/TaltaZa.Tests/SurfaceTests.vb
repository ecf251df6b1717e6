Imports Bricscad.ApplicationServices
Imports Bricscad.StandIn
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

' Survey points (PNT), surfaces (SUR) and LiDAR (LID): the Delaunay TIN with break lines, its
' elevations and contours, surface, grid, LAS and point index files, and the point and surface
' dialogs run in the host.

Public Class SurfaceTests

    ''' <summary>A temporary file path with an extension</summary>
    Private Shared Function TmpFile(FilExt As String) As String
        ' The GUID in "N" format is 32 hex digits with no hyphens, so every call gives a fresh
        ' name in the temp folder; FilExt is appended as given, so "" yields a bare name (used as
        ' a folder below) and " R&D's.xml" puts spaces and markup characters into the name.
        Return Path.Combine(Path.GetTempPath, "surtest_" & Guid.NewGuid.ToString("N") & FilExt)
    End Function

    ''' <summary>Points of a 5 x 5 grid over 0..10 with a little fixed scatter, on the plane z = 2x + 3y + 1</summary>
    Private Shared Function PlanePoints() As List(Of Point3d)
        ' Rows and columns run 0 to 4 at step 2.5, so the grid spans 0..10 before scatter is
        ' added.
        Dim PntLst As New List(Of Point3d)
        For RowIdx As Integer = 0 To 4
            For ColIdx As Integer = 0 To 4
                ' Columns 0 and 4 get no X offset and rows 0 and 4 get no Y offset, so the hull
                ' stays exactly the 10 x 10 square; other offsets are in -0.4..0.4. For example,
                ' row 1, column 1 gives ((7 + 3) Mod 5 - 2) * 0.2 = -0.4 on both axes, which is
                ' the point (2.1, 2.1, 11.5).
                Dim OffX As Double = If(ColIdx Mod 4 = 0, 0, ((RowIdx * 7 + ColIdx * 3) Mod 5 - 2) * 0.2)
                Dim OffY As Double = If(RowIdx Mod 4 = 0, 0, ((RowIdx * 3 + ColIdx * 7) Mod 5 - 2) * 0.2)
                Dim PntX As Double = ColIdx * 2.5 + OffX, PntY As Double = RowIdx * 2.5 + OffY
                PntLst.Add(New Point3d(PntX, PntY, 2 * PntX + 3 * PntY + 1))
            Next
        Next
        Return PntLst
    End Function

    <Fact>
    Public Sub TriangulationIsDelaunayAndCoversTheHull()
        Dim PntLst As List(Of Point3d) = PlanePoints()
        ' * A repeated point in plan is skipped
        PntLst.Add(New Point3d(PntLst(6).X, PntLst(6).Y, 99))
        ' PntLst(6) is row 1, column 1, so the extra point repeats (2.1, 2.1) in plan with z 99,
        ' leaving 25 distinct points.
        Dim TriLst As List(Of Triangle) = Triangulation.Triangulate(PntLst, False)
        ' * 25 points, 16 of them on the square's sides: 2n - 2 - h triangles
        Assert.Equal(2 * 25 - 2 - 16, TriLst.Count)
        Dim AreSum As Double = 0
        For Each CurTri As Triangle In TriLst
            ' CrsVal is twice the signed area of the triangle. Requiring it to be positive makes
            ' every triangle anticlockwise and non-degenerate, and the halves must sum to the
            ' square's 100.
            Dim CrsVal As Double = (CurTri.PointB.X - CurTri.PointA.X) * (CurTri.PointC.Y - CurTri.PointA.Y) - (CurTri.PointB.Y - CurTri.PointA.Y) * (CurTri.PointC.X - CurTri.PointA.X)
            Assert.True(CrsVal > 0)
            AreSum += CrsVal / 2
            ' * No point lies inside a triangle's circumcircle
            Dim AxxVal As Double = CurTri.PointA.X, AyyVal As Double = CurTri.PointA.Y
            Dim BxxVal As Double = CurTri.PointB.X - AxxVal, ByyVal As Double = CurTri.PointB.Y - AyyVal
            Dim CxxVal As Double = CurTri.PointC.X - AxxVal, CyyVal As Double = CurTri.PointC.Y - AyyVal
            ' These are the circumcentre formulas in coordinates relative to A. DenVal is 2 *
            ' CrsVal, so it cannot be zero here, and CirRad is the distance from A to the centre.
            Dim DenVal As Double = 2 * (BxxVal * CyyVal - ByyVal * CxxVal)
            Dim CenX As Double = (CyyVal * (BxxVal * BxxVal + ByyVal * ByyVal) - ByyVal * (CxxVal * CxxVal + CyyVal * CyyVal)) / DenVal
            Dim CenY As Double = (BxxVal * (CxxVal * CxxVal + CyyVal * CyyVal) - CxxVal * (BxxVal * BxxVal + ByyVal * ByyVal)) / DenVal
            Dim CirRad As Double = Math.Sqrt(CenX * CenX + CenY * CenY)
            For Each ChkPnt As Point3d In PntLst
                ' The 1e-6 slack lets a triangle's own corners, and any point lying exactly on the
                ' circle, pass the check.
                Assert.True(Math.Sqrt((ChkPnt.X - AxxVal - CenX) ^ 2 + (ChkPnt.Y - AyyVal - CenY) ^ 2) >= CirRad - 0.000001)
            Next
        Next
        Assert.Equal(100.0, AreSum, 6)
        ' No corner has z 99, so the first point at a plan position is kept and the later repeat
        ' is dropped.
        Assert.DoesNotContain(TriLst, Function(CurTri) CurTri.PointA.Z = 99 OrElse CurTri.PointB.Z = 99 OrElse CurTri.PointC.Z = 99)
    End Sub

    <Fact>
    Public Sub SurfaceElevationAndTriangleUnderAPoint()
        Dim TinSur As New TinSurface
        TinSur.ShowPrompt(False)
        TinSur.SetPoints(PlanePoints())
        TinSur.Build(False)
        ' Every point lies on the plane, so interpolating inside any triangle must return the
        ' plane: 2 * 3.3 + 3 * 7.1 + 1 = 28.9.
        Assert.Equal(2 * 3.3 + 3 * 7.1 + 1, TinSur.ElevationAt(New Point3d(3.3, 7.1, 0)), 6)
        Assert.True(TinSur.TriangleAt(New Point3d(3.3, 7.1, 0)).Encloses(New Point3d(3.3, 7.1, 0), True))
        ' x = 10.5 lies past the hull's right side at x = 10, so the OffSur value comes back
        ' instead of an elevation.
        Assert.Equal(Surfaces.OffSur, TinSur.ElevationAt(New Point3d(10.5, 5, 0)))
        ' * The grid of the TIN gives the plane too, and no value off it
        Dim GrdSur As New GridSurface("G", New Extents3d(New Point3d(0, 0, 0), New Point3d(12, 12, 0)), 1.0)
        GrdSur.ApplyTriangulation(TinSur)
        ' (4.5, 2.25) is not a grid node, yet the value must still be 9 + 6.75 + 1 = 16.75.
        Assert.Equal(2 * 4.5 + 3 * 2.25 + 1, GrdSur.ElevationAt(New Point3d(4.5, 2.25, 0)), 6)
        ' Cells at x = 11.5 lie off the TIN, so they must hold a value of -32000 or below, not the
        ' plane's value.
        Assert.True(GrdSur.ElevationAt(New Point3d(11.5, 2, 0)) <= -32000)
    End Sub

    <Fact>
    Public Sub ContourCrossesTrianglesAndJoinsIntoOneLine()
        ' * On the plane z = x the level 5 is the line x = 5 across the whole surface
        Dim TinSur As New TinSurface
        TinSur.ShowPrompt(False)
        TinSur.SetPoints(PlanePoints.Select(Function(CurPnt) New Point3d(CurPnt.X, CurPnt.Y, CurPnt.X)).ToList)
        TinSur.Build(False)
        ' z equals x and runs from 0 to 10, so level 20 yields no line and level 5 yields exactly
        ' one joined polyline.
        Dim CntLst As List(Of List(Of Point3d)) = TinSur.Contours(New List(Of Double) From {5.0, 20.0}, Nothing)
        Assert.Single(CntLst)
        Assert.All(CntLst(0), Sub(CntPnt)
                                  Assert.Equal(5.0, CntPnt.X, 6)
                                  Assert.Equal(5.0, CntPnt.Z, 6)
                              End Sub)
        ' The ends are sorted because the line's direction is not fixed. They must fall on the
        ' square's bottom and top sides.
        Dim EndY As List(Of Double) = {CntLst(0).First.Y, CntLst(0).Last.Y}.OrderBy(Function(CurY) CurY).ToList
        Assert.Equal(0.0, EndY(0), 6)
        Assert.Equal(10.0, EndY(1), 6)
    End Sub

    <Fact>
    Public Sub BreakLineIsKeptAsTriangleEdges()
        ' * A flat rhombus: Delaunay joins the near corners B and D; the break line A-C runs low
        Dim PntLst As New List(Of Point3d) From {New Point3d(0, 0, 0), New Point3d(5, -1, 10), New Point3d(10, 0, 0), New Point3d(5, 1, 10)}
        Dim TinSur As New TinSurface
        TinSur.ShowPrompt(False)
        TinSur.SetPoints(PntLst)
        TinSur.Build(False)
        Assert.Equal(10.0, TinSur.ElevationAt(New Point3d(5, 0, 0)), 6)
        ' The break line is added to the list and Build is called again before any elevation is
        ' read.
        TinSur.BreakLines.Add(New List(Of Point3d) From {New Point3d(0, 0, 0), New Point3d(10, 0, 0)})
        TinSur.Build(False)
        Assert.Equal(0.0, TinSur.ElevationAt(New Point3d(5, 0, 0)), 6)
        ' Now (7.5,0) lies on A-C, whose ends are both at z 0. In the first build it lay in
        ' triangle B-C-D, halfway from B-D to C, which gives 5.
        Assert.Equal(0.0, TinSur.ElevationAt(New Point3d(7.5, 0, 0)), 6)
    End Sub

    <Fact>
    Public Sub SurfaceFileWrittenThenReadGivesTheSameTin()
        SpineRun.LoadTaltaZa()
        Dim TinSur As New TinSurface
        TinSur.ShowPrompt(False)
        TinSur.SetPoints(PlanePoints())
        TinSur.Build(False)
        For Each FilExt As String In {".ts", ".ttm", ".tn3", ".net"}
            ' * As SurFilExp and SurFilCvt write it: each corner once, the triangles and their edges
            Dim OutTin As TinFile = SurFormUtils.TinFileOf(TinSur.Triangles(0.0), "plane")
            OutTin.EchoOutput = False
            Dim TriLst As List(Of TinSupport.TinTriangle) = OutTin.Triangles
            Dim SurFil As String = TmpFile(FilExt)
            Assert.True(OutTin.Export(SurFil))
            Dim InpTin As New TinFile With {.EchoOutput = False}
            InpTin.Import(SurFil, False)
            ' 25 points come back, not three per triangle, so corners shared by several triangles
            ' are stored once.
            Assert.Equal(25, InpTin.PointCount)
            Assert.Equal(TriLst.Count, InpTin.Triangles.Count)
            If FilExt = ".net" OrElse FilExt = ".ttm" Then Assert.Equal(OutTin.Edges, InpTin.Edges)
            ' * Each triangle comes back with the same corners (to the file's precision; .net gives them anticlockwise from its edges)
            Dim OldPnt As List(Of Point3d) = OutTin.Points, NewPnt As List(Of Point3d) = InpTin.Points
            For TriNum As Integer = 0 To TriLst.Count - 1
                Dim OldTri As TinSupport.TinTriangle = TriLst(TriNum), NewTri As TinSupport.TinTriangle = InpTin.Triangles(TriNum)
                Dim OldCrn As Point3d() = {OldPnt(OldTri.Id1), OldPnt(OldTri.Id2), OldPnt(OldTri.Id3)}
                ' Corners are matched by membership within 0.001 rather than by position, because
                ' a format may give them in a different order.
                Assert.All({NewTri.Id1, NewTri.Id2, NewTri.Id3}, Sub(PntNum) Assert.Contains(OldCrn, Function(OldCor) NewPnt(PntNum).DistanceTo(OldCor) < 0.001))
            Next
            File.Delete(SurFil)
        Next
    End Sub

    <Fact>
    Public Sub LandXmlFileWithMarkupInItsNameAndDescriptionReadsBack()
        SpineRun.LoadTaltaZa()
        ' The description holds &, quotes and < >, all of which must be escaped in XML. One
        ' triangle uses only points 0, 1 and 5, yet all 25 points must be read back.
        Dim OutTin As New TinFile With {.EchoOutput = False, .Description = "Cut & ""Fill"" <A>", .Points = PlanePoints(),
                                        .Triangles = New List(Of TinSupport.TinTriangle) From {New TinSupport.TinTriangle With {.Id1 = 0, .Id2 = 1, .Id3 = 5}}}
        Dim SurFil As String = TmpFile(" R&D's.xml")
        Assert.True(OutTin.Export(SurFil))
        Dim InpTin As New TinFile With {.EchoOutput = False}
        InpTin.Import(SurFil, False)
        Assert.Equal(25, InpTin.PointCount)
        Assert.Single(InpTin.Triangles)
        File.Delete(SurFil)
    End Sub

    <Fact>
    Public Sub AdfSurfaceKeepsTheTrianglesOnTheirNodesPastAnExcludedOne()
        ' With an empty extension, the temp name becomes the folder that holds the .adf files.
        Dim AdfFol As String = TmpFile("")
        Directory.CreateDirectory(AdfFol)
        ' * Big-endian ArcInfo TIN: four nodes, the second above the header's range 0..100; triangles 1-2-3 and 1-3-4
        Dim AdfWrt = Sub(FilNam As String, ValAry As Object()) File.WriteAllBytes(Path.Combine(AdfFol, FilNam), ValAry.SelectMany(Function(CurVal) CType(BitConverter.GetBytes(CurVal), Byte()).Reverse).ToArray)
        AdfWrt("tdenv.adf", {4, 2, 0, 0, 0, 0, 0, 0.0F, 100.0F, 0, 0.0, 0.0, 10.0, 10.0, 0.0, 0.0, 0.0, 0.0})
        AdfWrt("tnxy.adf", {0.0, 0.0, 5.0, 5.0, 10.0, 0.0, 0.0, 10.0})
        AdfWrt("tnz.adf", {10.0F, 999.0F, 20.0F, 30.0F})
        ' Node numbers are 1-based. Triangle 1-2-3 uses the excluded node 2, so only 1-3-4 can
        ' survive.
        AdfWrt("tnod.adf", {1, 2, 3, 1, 3, 4})
        Dim InpTin As New TinFile With {.EchoOutput = False}
        InpTin.Import(Path.Combine(AdfFol, "tnxy.adf"), False)
        Assert.Equal(3, InpTin.PointCount)
        Dim AdfTri As TinSupport.TinTriangle = InpTin.Triangles.Single
        ' After node 2 is dropped, the points are renumbered, yet the kept triangle must still
        ' reach nodes 4, 3, 1 (z 30, 20, 10) in that order.
        Assert.Equal({30.0, 20.0, 10.0}, {AdfTri.Id1, AdfTri.Id2, AdfTri.Id3}.Select(Function(PntNum) InpTin.Points()(CInt(PntNum)).Z))
    End Sub

    <Fact>
    Public Sub LasFileWrittenThenReadPointByPoint()
        Dim LasFil As String = TmpFile(".las")
        Using LasWtr As New LidarWriter
            LasWtr.CommandEcho = False
            LasWtr.HasIntensity = True
            LasWtr.HasColor = True
            For PntIdx As Integer = 0 To 2
                ' Point i is at (500000.123 + i, 4100000.456 + 2i, 250.789 - i). The extents
                ' therefore give max X 500002.123 and min Z 248.789 from i = 2.
                LasWtr.SetPoint(500000.123 + PntIdx, 4100000.456 + PntIdx * 2, 250.789 - PntIdx)
                LasWtr.SetClass(2 + PntIdx)
                LasWtr.SetIntensity(CUShort(100 * PntIdx))
                LasWtr.SetColor(System.Drawing.Color.FromArgb(10 * PntIdx, 20, 30))
                LasWtr.AddPoint()
            Next
            Assert.True(LasWtr.SaveAs(LasFil))
        End Using
        Using LasRdr As New LidarReader
            Assert.True(LasRdr.Open(LasFil))
            Assert.Equal(3UI, LasRdr.PointCount)
            Assert.Equal(New Version(1, 2), LasRdr.Version)
            Assert.Equal(500002.123, LasRdr.Extents.MaxPoint.X, 3)
            Assert.Equal(248.789, LasRdr.Extents.MinPoint.Z, 3)
            ' Two reads leave the reader on the second record, i = 1: class 3, intensity 100,
            ' colour (10, 20, 30).
            LasRdr.GetPoint()
            LasRdr.GetPoint()
            Assert.Equal(500001.123, LasRdr.Easting, 3)
            Assert.Equal(4100002.456, LasRdr.Northing, 3)
            Assert.Equal(249.789, LasRdr.Elevation, 3)
            Assert.Equal(CByte(3), LasRdr.Classification)
            Assert.Equal(100US, LasRdr.Intensity)
            Assert.Equal(System.Drawing.Color.FromArgb(10, 20, 30).ToArgb, LasRdr.Color.ToArgb)
            ' Rewind returns to the first record, so GetRecord yields i = 0 with class 2.
            LasRdr.Rewind()
            Dim FstRec As CloudSupport.CloudPoint = LasRdr.GetRecord
            Assert.Equal(500000.123, FstRec.X, 3)
            Assert.Equal(CByte(2), FstRec.C)
        End Using
        ' * A copy keeps every point; compressed records are refused
        Dim CpyFil As String = TmpFile(".laz")
        LidarConverter.ProcessFile(LasFil, CpyFil)
        Using LasRdr As New LidarReader
            Assert.True(LasRdr.Open(CpyFil))
            Assert.Equal(New List(Of Integer) From {2, 3, 4}, LasRdr.AllPointClass)
        End Using
        Dim LasByt As Byte() = File.ReadAllBytes(CpyFil)
        ' In the LAS header, offset 104 holds the point data record format. Setting its top bit is
        ' the LAZ mark for compressed records, and Open must then return False.
        LasByt(104) = CByte(LasByt(104) Or &H80)
        File.WriteAllBytes(CpyFil, LasByt)
        Assert.False(New LidarReader().Open(CpyFil))
        File.Delete(LasFil)
        File.Delete(CpyFil)
    End Sub

    <Fact>
    Public Sub PointFilesParseIntoPoints()
        ' * An ESRI grid: cell centres with values, every second row and column at step 2
        Dim AscFil As String = TmpFile(".asc")
        ' The grid is 3 x 2 cells of size 10 from (100,200). The first file row is the top, so
        ' centres fall at y 215 and 205 and x 105, 115 and 125. The -9999 cell is dropped, which
        ' leaves 5 points.
        File.WriteAllText(AscFil, "ncols 3" & vbLf & "nrows 2" & vbLf & "xllcorner 100" & vbLf & "yllcorner 200" & vbLf &
                          "cellsize 10" & vbLf & "nodata_value -9999" & vbLf & "1 2 -9999" & vbLf & "4 5 6" & vbLf)
        Dim GrdFil As New GridFile
        GrdFil.Import(AscFil, False)
        Assert.Equal(5, GrdFil(1).Count)
        Assert.Contains(New Point3d(105, 215, 1), GrdFil(1))
        Assert.Contains(New Point3d(125, 205, 6), GrdFil(1))
        ' Step 2 keeps row 0 and columns 0 and 2. (125,215) is nodata, so only (105,215,1)
        ' remains.
        Assert.Equal(New List(Of Point3d) From {New Point3d(105, 215, 1)}, GrdFil(2))
        ' * XYZ text, comma or space separated, to LAS and back
        Dim XyzFil As String = TmpFile(".xyz"), LasFil As String = TmpFile(".las")
        ' The "#" line and "bad line" give no point, so only two points reach the LAS file. The
        ' second of them came from the comma-separated line.
        File.WriteAllText(XyzFil, "# x y z" & vbLf & "1.5 2.5 3.5" & vbLf & "4,5,6" & vbLf & "bad line" & vbLf)
        Using CldFil As New CloudFile
            CldFil.Convert(XyzFil, LasFil)
        End Using
        Using CldFil As New CloudFile
            CldFil.Import(LasFil, False)
            Assert.Equal(2UI, CldFil.HeaderCount)
            Assert.Equal(New Point3d(4, 5, 6), CldFil.Points(1))
        End Using
        ' * The mass point work file (class, X, Y, Z records) and the index cache
        Dim RecFil As String = TmpFile(".bin"), IdxFil As String = TmpFile(".tmp")
        Using IdxLst As New IndexedPointList
            ' There are two class 2 points and one class 5 point.
            IdxLst.Add(2, 10, 10, 1) : IdxLst.Add(2, 20, 15, 2) : IdxLst.Add(5, 10.5, 10, 9)
            IdxLst.Export(RecFil, "TB,XD,YD,ZD")
        End Using
        Using IdxLst As New IndexedPointList
            IdxLst.Import(RecFil, "TB,XD,YD,ZD")
            Assert.Equal(3, IdxLst.Count)
            IdxLst.Audit()
            IdxLst.FileSave(IdxFil)
        End Using
        Using IdxLst As New IndexedPointList
            IdxLst.FileLoad(IdxFil)
            IdxLst.PointType = 2
            ' The query is 0.011 from (10,10) in plan and about 0.49 from the class 5 point.
            Assert.Equal(New Point3d(10, 10, 1), IdxLst.PointNear(New Point3d(10.01, 10.005, 0)))
        End Using
        For Each TmpFil As String In {AscFil, XyzFil, LasFil, RecFil, IdxFil}
            File.Delete(TmpFil)
        Next
    End Sub

    ''' <summary>Loads TaltaZa, opens a drawing of the given object lines</summary>
    Private Shared Sub OpenDrawing(ObjLin As String)
        SpineRun.LoadTaltaZa()
        ' The name is fixed, so each call overwrites the drawing from the previous test.
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "surface_test.dwg")
        File.WriteAllText(DwgFil, "APPID name=DSMW_XDATA" & vbLf & ObjLin & vbLf)
        HostRun.Run("OPEN " & DwgFil)
    End Sub

    Private Shared Function ActDbs() As Database
        Return Application.DocumentManager.MdiActiveDocument.Database
    End Function

    <Fact>
    Public Sub ClustersKeepTheLowestNumberAtTheirMiddle()
        ' The points are 101 at (0,0,10), 102 at (0.6,0,12), 103 at (20,20,5) and A7 at
        ' (0.2,0,11). Only 103 is more than 1.0 from 101.
        OpenDrawing("BLOCK handle=50 name=PNT" & vbLf & "ATTDEF owner=50 tag=POINT prompt=Point text=1 position=0.5,0.5,0 height=1" & vbLf &
                    "INSERT handle=2A block=PNT position=0,0,10" & vbLf & "ATTRIB owner=2A tag=POINT text=101 position=0.5,0.5,10 height=1" & vbLf &
                    "INSERT handle=2B block=PNT position=0.6,0,12" & vbLf & "ATTRIB owner=2B tag=POINT text=102 position=1.1,0.5,12 height=1" & vbLf &
                    "INSERT handle=2C block=PNT position=20,20,5" & vbLf & "ATTRIB owner=2C tag=POINT text=103 position=20.5,20.5,5 height=1" & vbLf &
                    "INSERT handle=2D block=PNT position=0.2,0,11" & vbLf & "ATTRIB owner=2D tag=POINT text=A7 position=0.7,0.5,11 height=1")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The group is created and filled inside a transaction, which must be committed before
            ' the command runs.
            SupExtGroup.AddObjectIds(SupExtGroup.GroupAdd("G1", ""), Points.GetAll.Select(Function(SurPnt) SurPnt.ObjectId).ToList)
            ActTrn.Commit()
        End Using
        HostRun.Run("PntEdtClu" & vbLf & "@FndRad=1.0" & vbLf & "@PntLow=1" & vbLf & "@Accept")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = Points.GetAll
            ' * The named point A7 gets no row and is left as it is
            Assert.Equal({"101", "103", "A7"}, PntLst.Select(Function(SurPnt) SurPnt.Point).OrderBy(Function(PntNam) PntNam))
            ' 102 is removed and 101 moves to the middle of the pair: x = (0 + 0.6) / 2 = 0.3 and
            ' z = (10 + 12) / 2 = 11.
            Assert.True(PntLst(PointList.IndexOf(PntLst, "101")).Location.IsEqualTo(New Point3d(0.3, 0, 11)))
        End Using
    End Sub

End Class
