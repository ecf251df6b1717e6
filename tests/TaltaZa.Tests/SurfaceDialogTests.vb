Imports System.Globalization
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

' The surface dialogs of AppCommand by their command names: TIN and grid surfaces made, rebuilt,
' combined, contoured, coloured, reported, written and read as files, graded, padded, annotated
' and filled to a datum, and the LiDAR class-editing palette.

Public Class SurfaceDialogTests

    ''' <summary>PLN: the plane z = 10 + x / 2 over 0..20 (two faces, handles 51, 52)</summary>
    Private Const PlnSur As String =
        "BLOCK handle=50 name=PLN comments=""TaltaZa Surface Geometry Block""" & vbLf &
        "3DFACE handle=51 owner=50 v=0,0,10 v=20,0,20 v=20,20,20 v=20,20,20" & vbLf &
        "3DFACE handle=52 owner=50 v=0,0,10 v=20,20,20 v=0,20,10 v=0,20,10"

    ''' <summary>PYR: a pyramid over 0..20, corners at 10, apex (10,10) at 20, inserted (handle 6A)</summary>
    Private Const PyrSur As String =
        "BLOCK handle=60 name=PYR comments=""TaltaZa Surface Geometry Block""" & vbLf &
        "3DFACE owner=60 v=0,0,10 v=20,0,10 v=10,10,20 v=10,10,20" & vbLf &
        "3DFACE owner=60 v=20,0,10 v=20,20,10 v=10,10,20 v=10,10,20" & vbLf &
        "3DFACE owner=60 v=20,20,10 v=0,20,10 v=10,10,20 v=10,10,20" & vbLf &
        "3DFACE owner=60 v=0,20,10 v=0,0,10 v=10,10,20 v=10,10,20" & vbLf &
        "INSERT handle=6A block=PYR position=0,0,0"

    Private Shared Function Lf(ParamArray LinLst As String()) As String
        ' Joins lines with LF and no trailing LF; an empty string gives an empty answer, which
        ' ends a selection.
        Return String.Join(vbLf, LinLst)
    End Function

    Private Shared Function TmpFile(FilNam As String) As String
        Dim TmpPth As String = Path.Combine(Path.GetTempPath, "surdlg_" & FilNam)
        ' Deleting an earlier file means asserts see only this run's output, and "none.asc" is
        ' surely missing.
        If File.Exists(TmpPth) Then File.Delete(TmpPth)
        Return TmpPth
    End Function

    ''' <summary>The entities of model space on a layer</summary>
    Private Shared Function OnLayer(Of T As Entity)(LayNam As String) As List(Of T)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Layers match by exact, case-sensitive name.
            Return SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead).Cast(Of ObjectId).
                Select(Function(EntOid) TryCast(EntOid.GetObject(OpenMode.ForRead), T)).Where(Function(CurEnt) CurEnt IsNot Nothing AndAlso CurEnt.Layer = LayNam).ToList
        End Using
    End Function

    Private Shared Function ElevAt(SurNam As String, PntX As Double, PntY As Double) As Double
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return Surfaces.ElevAtPoint(New Point3d(PntX, PntY, 0), SurNam)
        End Using
    End Function

    Private Shared Function SurNames() As List(Of String)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' The keys of GetNameDict are the surface names in the drawing.
            Return Surfaces.GetNameDict.Keys.ToList
        End Using
    End Function

    ''' <summary>A 3 x 3 grid file, cells 10 apart centred on 0..20, of the plane z = 10 + x / 2</summary>
    Private Shared Function PlaneGrid(FilNam As String) As String
        Dim GrdFil As String = TmpFile(FilNam)
        ' These six header lines are the ASCII grid header that the Skip(6) calls elsewhere drop;
        ' centres 0, 10 and 20 give 10 + x / 2 = 10, 15 and 20 in each row, and rows match because
        ' the plane does not vary with y.
        File.WriteAllText(GrdFil, Lf("ncols 3", "nrows 3", "xllcenter 0", "yllcenter 0", "cellsize 10", "nodata_value -32767",
                                     "10 15 20", "10 15 20", "10 15 20"))
        Return GrdFil
    End Function

    <Fact>
    Public Sub SurTinMakBuildsTheSurfaceWithItsBreakLine()
        Dim DwgTxt As String = Lf("POINT handle=A1 position=0,0,10", "POINT handle=A2 position=20,0,12", "POINT handle=A3 position=20,20,16",
                                  "POINT handle=A4 position=0,20,14", "POLYLINE3D handle=A6 v=5,2,10.5 v=15,18,14")
        ' The first Accept with an empty name is refused; then EG is named, ALL selects, the empty
        ' answer ends the selection and Accept builds.
        Dim CmdOut As String = SpineRun.OpenRun(DwgTxt, Lf("SurTinMak", "@SurNam=", "@Accept", "@SurNam=EG", "@SelObj", "ALL", "", "@Accept"))
        Assert.Contains("DS> Surface Name Missing!", CmdOut)
        ' The four points and the 3D polyline count separately; the polyline is the one break
        ' line.
        Assert.Contains("DS> Method: Delaunay, (4) Points, (1) Break Lines", CmdOut)
        ' * The break line's vertices are surface points
        Assert.Equal(10.5, ElevAt("EG", 5, 2), 6)
        Assert.Equal(14.0, ElevAt("EG", 15, 18), 6)
    End Sub

    <Fact>
    Public Sub SurTinRecAddsAPointToASurface()
        ' * The point beyond lies in the circle of the triangle on (0,0)-(20,0), whose side stays
        SpineRun.OpenRun(Lf(PyrSur, "POINT handle=A1 position=10,5,30", "POINT handle=A2 position=10,-5,10"), Lf("SurTinRec", "@SurNam=PYR", "@SelObj", "#A1 #A2", "", "@Accept"))
        ' (10,5) is now the new point at 30.
        Assert.Equal(30.0, ElevAt("PYR", 10, 5), 6)
        ' The apex stays at 20.
        Assert.Equal(20.0, ElevAt("PYR", 10, 10), 6)
        ' If the side (0,0)-(20,0) had been replaced by triangles to (10,-5), (10,0) would lie
        ' halfway to (10,5,30), at 20; it stays at 10.
        Assert.Equal(10.0, ElevAt("PYR", 10, 0), 6)
    End Sub

    <Fact>
    Public Sub SurManDiaRenamesThenDeletesASurface()
        ' PYR is renamed TOPO, SurDel then deletes the renamed surface, and Cancel closes the
        ' dialog.
        Dim CmdOut As String = SpineRun.OpenRun(Lf(PyrSur, PlnSur), Lf("SurManDia", "@SurLst=PYR", "@NewNam=TOPO", "@SurRen", "@SurDel", "@Cancel"))
        Assert.Contains("DS> Surface [PYR] Renamed [TOPO]", CmdOut)
        Assert.Contains("DS> Surface [TOPO] Deleted", CmdOut)
        Assert.Equal({"PLN"}, SurNames())
        ' The insertion 6A went with the surface, so looking up its handle throws.
        Assert.Throws(Of Teigha.Runtime.Exception)(Function() SpineRun.Obj(Of BlockReference)("6A"))
    End Sub

    <Fact>
    Public Sub SurConGenDrawsMajorAndMinorContours()
        ' An interval of 0 is refused; with 2 and a major multiple of 2, majors fall every 4.
        Dim CmdOut As String = SpineRun.OpenRun(PyrSur, Lf("SurConGen", "@SurNam=PYR", "@ConInt=0", "@Accept", "@ConInt=2", "@MajMul=2", "@Accept"))
        Assert.Contains("DS> Interval Must Be Greater Than Zero!", CmdOut)
        ' Between the base at 10 and the apex at 20, the contours are at 12, 14, 16 and 18; the
        ' levels 10 and 20 give none.
        Assert.Contains("DS> Surface [PYR] (4) Contours at 2", CmdOut)
        Dim MajLst As List(Of Polyline) = OnLayer(Of Polyline)("PYR-CON-MAJ")
        ' 12 and 16 are the multiples of 4.
        Assert.Equal({12.0, 16.0}, MajLst.Select(Function(CurPln) CurPln.Elevation).OrderBy(Function(ElvVal) ElvVal))
        Assert.All(MajLst, Sub(CurPln) Assert.True(CurPln.Closed))
        ' * The contour at 16 is the square 4 from the apex
        Assert.Equal(64.0, MajLst.First(Function(CurPln) CurPln.Elevation = 16).Area, 6)
        ' 14 and 18 go on the minor layer.
        Assert.Equal({14.0, 18.0}, OnLayer(Of Polyline)("PYR-CON-MIN").Select(Function(CurPln) CurPln.Elevation).OrderBy(Function(ElvVal) ElvVal))
    End Sub

    <Fact>
    Public Sub SurGrdMakSamplesASurfaceIntoAGridFile()
        Dim GrdFil As String = TmpFile("mak.asc")
        ' A cell size of 10 over 0..20 gives 3 × 3 nodes.
        Dim CmdOut As String = SpineRun.OpenRun(PlnSur, Lf("SurGrdMak", "@SurNam=PLN", "@CelSiz=10", "@GrdFil=" & GrdFil, "@Accept"))
        Assert.Contains("DS> Grid (3 x 3) Written [surdlg_mak.asc]", CmdOut)
        Assert.Equal({"10 15 20", "10 15 20", "10 15 20"}, File.ReadAllLines(GrdFil).Skip(6))
    End Sub

    <Fact>
    Public Sub SurGrdEdtRaisesTheNodesInsideABoundary()
        Dim GrdFil As String = PlaneGrid("edt.asc")
        ' The boundary from 5 to 25 contains the nodes at x 10 and 20 and y 10 and 20, four in
        ' all, each raised by 2.
        Dim CmdOut As String = SpineRun.OpenRun("LWPOLYLINE handle=B1 v=5,5 v=25,5 v=25,25 v=5,25 closed=1",
                                                Lf("SurGrdEdt", "@GrdFil=" & GrdFil, "@SelBnd", "#B1", "@EdtMth=Raise/Lower", "@ElvVal=2", "@Accept"))
        Assert.Contains("DS> Grid (4) Nodes Edited", CmdOut)
        ' Rows run north first, so the y = 20 and y = 10 rows become 17 and 22 at x 10 and 20, and
        ' the y = 0 row is unchanged.
        Assert.Equal({"10 17 22", "10 17 22", "10 15 20"}, File.ReadAllLines(GrdFil).Skip(6))
    End Sub

    <Fact>
    Public Sub SurGrdRecResamplesAGridFile()
        Dim InpFil As String = PlaneGrid("rec.asc"), OutFil As String = TmpFile("rec5.asc")
        ' The missing input file is reported; after a real input file is given, the same Accept
        ' writes the output with the other fields kept.
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurGrdRec", "@InpFil=" & TmpFile("none.asc"), "@CelSiz=5", "@OutFil=" & OutFil, "@Accept",
                                                   "@InpFil=" & InpFil, "@Accept"))
        Assert.Contains("DS> File Not Found [", CmdOut)
        Assert.Contains("DS> Grid (3 x 3) to (5 x 5) Written [surdlg_rec5.asc]", CmdOut)
        ' Cells of 5 over 0..20 give five columns, linear in x: 10, 12.5, 15, 17.5, 20.
        Assert.All(File.ReadAllLines(OutFil).Skip(6), Sub(RowTxt) Assert.Equal("10 12.5 15 17.5 20", RowTxt))
    End Sub

    <Fact>
    Public Sub SurColRngColoursTheFacesByElevation()
        Dim CmdOut As String = SpineRun.OpenRun(PlnSur, Lf("SurColRng", "@SurNam=PLN", "@RngTyp=Elevation", "@RngCnt=2", "@Accept"))
        ' The face means are (10 + 20 + 20) / 3 = 16.667 for 51 and (10 + 20 + 10) / 3 = 13.333
        ' for 52; two ranges split at 15.
        Assert.Contains("DS> 13.333 to 15.000: Color 5, (1) Faces", CmdOut)
        Assert.Contains("DS> 15.000 to 16.667: Color 4, (1) Faces", CmdOut)
        Assert.Equal(4, SpineRun.Obj(Of Face)("51").ColorIndex)
        Assert.Equal(5, SpineRun.Obj(Of Face)("52").ColorIndex)
    End Sub

    <Fact>
    Public Sub SurDatRepReportsAreasAndSlopes()
        Dim CmdOut As String = SpineRun.OpenRun(PyrSur, Lf("SurDatRep", "@SurNam=PYR", "@Accept"))
        Assert.Contains("DS> Triangles: 4", CmdOut)
        Assert.Contains("DS> Points: 5", CmdOut)
        Assert.Contains("DS> Elevations: 10.000 to 20.000", CmdOut)
        Assert.Contains("DS> Plan Area: 400.000", CmdOut)
        ' Each face has a base of 20 and a slant height of √(10² + 10²) = 14.142, so 4 × 20 ×
        ' 14.142 / 2 = 565.685.
        Assert.Contains("DS> Surface Area: 565.685", CmdOut)
        ' Every face rises 10 over a plan run of 10, which is 100%.
        Assert.Contains("DS> Slope (%): Minimum 100.00, Average 100.00, Maximum 100.00", CmdOut)
    End Sub

    <Fact>
    Public Sub SurDisBlkHidesTheSurfaceOnALayer()
        Dim CmdOut As String = SpineRun.OpenRun(PyrSur, Lf("SurDisBlk", "@SurNam=PYR", "@ShoBlk=0", "@LayNam=SURF", "@Accept"))
        ' The one insertion of PYR, 6A, is hidden and moved to SURF.
        Assert.Contains("DS> Surface [PYR] (1) Insertions Hidden on Layer [SURF]", CmdOut)
        Assert.False(SpineRun.Obj(Of BlockReference)("6A").Visible)
        Assert.Equal("SURF", SpineRun.Obj(Of BlockReference)("6A").Layer)
    End Sub

    <Fact>
    Public Sub SurFilCvtWritesACloudAsASurfaceFile()
        Dim XyzFil As String = TmpFile("cvt.xyz"), XmlFil As String = TmpFile("cvt.xml")
        File.WriteAllText(XyzFil, Lf("0 0 10", "20 0 20", "20 20 20", "0 20 10", "10 10 15"))
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurFilCvt", "@InpFil=" & XyzFil, "@OutFil=" & XmlFil, "@Accept"))
        ' Four corners and the centre point give four triangles.
        Assert.Contains("DS> (4) Triangles [surdlg_cvt.xyz] Written [surdlg_cvt.xml]", CmdOut)
        Dim TinFil As New TinFile
        TinFil.EchoOutput = False
        ' TinFile reads back the written XML quietly to count what it holds.
        TinFil.Import(XmlFil, False)
        Assert.Equal(5, TinFil.PointCount)
        Assert.Equal(4, TinFil.Triangles.Count)
    End Sub

    <Fact>
    Public Sub SurFilExpWritesTheSurfacePoints()
        Dim XyzFil As String = TmpFile("exp.xyz")
        Dim CmdOut As String = SpineRun.OpenRun(PlnSur, Lf("SurFilExp", "@SurNam=PLN", "@OutFil=" & TmpFile("exp.foo"), "@Accept",
                                                         "@OutFil=" & XyzFil, "@Accept"))
        ' An unknown extension is refused, and the next OutFil is then accepted.
        Assert.Contains("DS> File Type Not Supported [.foo]", CmdOut)
        Assert.Contains("DS> Surface [PLN] (2) Triangles Written [surdlg_exp.xyz]", CmdOut)
        ' Sorting first means the written order of the four shared corners does not matter.
        Assert.Equal({"0.000 0.000 10.000", "0.000 20.000 10.000", "20.000 0.000 20.000", "20.000 20.000 20.000"}, File.ReadAllLines(XyzFil).OrderBy(Function(LinTxt) LinTxt))
    End Sub

    <Fact>
    Public Sub SurFilRevShowsAGridFilesData()
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurFilRev", "@SrcFil=" & PlaneGrid("rev.asc"), "@SrcRev", "@Cancel"))
        Assert.Contains("DS> Type: Grid", CmdOut)
        Assert.Contains("DS> Columns: 3, Rows: 3", CmdOut)
        ' Centres start at 0 with cells of 10, so the grid's corner lies half a cell lower, at −5.
        Assert.Contains("DS> Minimum: -5.000,-5.000", CmdOut)
        Assert.Contains("DS> Elevations: 10.000 to 20.000", CmdOut)
    End Sub

    <Fact>
    Public Sub SurGrdPthRunsDownTheSlope()
        ' From (15.5,10), z = 10 + 15.5 / 2 = 17.75; steps of 1 go in −x, 15 of them to (0.5,10),
        ' 16 vertices; the next step would leave the surface; (30,30) lies off the surface, and
        ' the empty answer ends.
        Dim CmdOut As String = SpineRun.OpenRun(PlnSur, Lf("SurGrdPth", "@SurNam=PLN", "@StpLen=1", "@Accept", "15.5,10", "30,30", ""))
        Assert.Contains("DS> Path (16) Vertices, Length 15.000, Elevation 17.750 to 10.250", CmdOut)
        Assert.Contains("DS> No Path from Point (Off Surface or Level)!", CmdOut)
        Dim PthPly As Polyline3d = OnLayer(Of Polyline3d)("SUR-PTH").Single
        Assert.Equal(New Point3d(0.5, 10, 10.25), PthPly.EndPoint)
    End Sub

    <Fact>
    Public Sub SurGrdVecPointsDownhill()
        Dim CmdOut As String = SpineRun.OpenRun(PlnSur, Lf("SurGrdVec", "@SurNam=PLN", "@VecLen=2", "@Accept"))
        Assert.Contains("DS> Surface [PLN] (2) Grade Vectors, Slope 50.00% to 50.00%", CmdOut)
        For Each VecLin As Line In OnLayer(Of Line)("SUR-VEC")
            ' On z = 10 + x / 2, downhill is −x with 50% slope: 2 across, 1 down.
            Assert.Equal(New Vector3d(-2, 0, -1), VecLin.EndPoint - VecLin.StartPoint)
        Next
    End Sub

    <Fact>
    Public Sub SurMulPrcTakesTheHigherOfTwoSurfaces()
        Dim CmdOut As String = SpineRun.OpenRun(Lf(PyrSur, PlnSur), Lf("SurMulPrc", "@OneNam=PLN", "@TwoNam=PYR", "@PrcMth=Maximum", "@NewNam=TOP", "@Accept"))
        ' The union holds the 4 plane corners, the apex and the 2 points where the plane crosses
        ' the pyramid's edges.
        Assert.Contains("DS> [PLN] and [PYR] Maximum: (7) Points", CmdOut)
        ' At the apex the pyramid is 20 and the plane 15.
        Assert.Equal(20.0, ElevAt("TOP", 10, 10), 6)
        ' At (20,0) the plane is 20 and the pyramid 10.
        Assert.Equal(20.0, ElevAt("TOP", 20, 0), 6)
        Assert.Equal(10.0, ElevAt("TOP", 0, 0), 6)
        ' * Inside the faces, on either side of where the plane rises above the pyramid's face
        Assert.Equal(17.5, ElevAt("TOP", 15, 5), 6)
        ' At (5,3) the plane gives 12.5, and the pyramid's south face, z = 10 + y, gives 13.
        Assert.Equal(13.0, ElevAt("TOP", 5, 3), 6)
    End Sub

    <Fact>
    Public Sub TinLookupLeftOfOrBelowTheSurfaceIsOffIt()
        ' * Such points once overflowed the cell key (SurMulPrc and SurPadDes look them up)
        Dim TinSur As New TinSurface
        TinSur.SetTriangles(New List(Of Triangle) From {New Triangle(New Point3d(0, 0, 1), New Point3d(10, 0, 1), New Point3d(0, 10, 1))})
        ' Points left of or below the one triangle return Surfaces.OffSur.
        Assert.Equal(Surfaces.OffSur, TinSur.ElevationAt(New Point3d(-5, 2, 0)))
        Assert.Equal(Surfaces.OffSur, TinSur.ElevationAt(New Point3d(2, -5, 0)))
        Assert.Equal(1.0, TinSur.ElevationAt(New Point3d(2, 2, 0)))
    End Sub

    <Fact>
    Public Sub SurMulPrcMergeKeepsTheSecondSurfaceWhole()
        ' * A pad designed on flat ground, merged back onto it: the pad's triangle sides stay break
        ' * lines, so the merged surface holds the pad's fill and no more
        Dim DwgTxt As String = Lf("BLOCK handle=70 name=EG comments=""TaltaZa Surface Geometry Block""",
                                  "3DFACE owner=70 v=0,0,10 v=100,0,10 v=100,100,10 v=100,100,10",
                                  "3DFACE owner=70 v=0,0,10 v=100,100,10 v=0,100,10 v=0,100,10",
                                  "LWPOLYLINE handle=B1 v=40,40 v=60,40 v=60,60 v=40,60 closed=1")
        ' The script chains two commands: a 20 × 20 pad at 12 with a fill slope of 2, then a merge
        ' of PAD over EG into MRG.
        SpineRun.OpenRun(DwgTxt, Lf("SurPadDes", "@SurNam=EG", "@SelPad", "#B1", "@PadElv=12", "@FilSlp=2", "@NewNam=PAD", "@Accept",
                                    "SurMulPrc", "@OneNam=EG", "@TwoNam=PAD", "@PrcMth=Merge (Second Over First)", "@NewNam=MRG", "@Accept"))
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim CutVol As Double, FilVol As Double, AreVal As Double
            ' Cut, fill and area come back through the last three arguments.
            SurVolumes.Calculate(Surfaces.Triangles("EG"), Surfaces.Triangles("MRG"), 0, Nothing, CutVol, FilVol, AreVal)
            ' 800 under the pad, 4 × 20 × (2 × 4 / 2) = 320 in the sides and 4 × (4 × 4 × 2 / 3) =
            ' 42.667 in the corners, 1162.667 in all.
            Assert.Equal(1162.667, FilVol, 3)
        End Using
    End Sub

    <Fact>
    Public Sub SurPadDesDaylightsAPadAndReportsTheFill()
        Dim DwgTxt As String = Lf("BLOCK handle=70 name=EG comments=""TaltaZa Surface Geometry Block""",
                                  "3DFACE owner=70 v=0,0,10 v=100,0,10 v=100,100,10 v=100,100,10",
                                  "3DFACE owner=70 v=0,0,10 v=100,100,10 v=0,100,10 v=0,100,10",
                                  "LWPOLYLINE handle=B1 v=30,45 v=70,45 v=70,55 v=30,55 closed=1")
        ' The first Accept has no pad outline and is refused.
        Dim CmdOut As String = SpineRun.OpenRun(DwgTxt, Lf("SurPadDes", "@SurNam=EG", "@Accept", "@SelPad", "#B1", "@PadElv=12", "@FilSlp=2", "@NewNam=PAD", "@Accept"))
        Assert.Contains("DS> No Pad Outline Selected!", CmdOut)
        ' * 2 high on the 40 x 10 pad, the sides out 4 square to them: 2 x 400 + 2 x 4 / 2 x 100 + 4 x 4 x 4 x 2 / 3
        Assert.Contains("DS> Pad [PAD] at 12.000: Cut: 0.000, Fill: 1242.667, Area: 864.000", CmdOut)
        ' Area 864 is the pad grown by 4 on each side, 48 × 18.
        Assert.Equal(12.0, ElevAt("PAD", 50, 50), 6)
        ' An end parameter of 4 fits a closed daylight line with four corners.
        Assert.Equal(4, OnLayer(Of Polyline3d)("PAD-DAY").Single.EndParam, 6)
    End Sub

    <Fact>
    Public Sub SurPltAllDrawsFacesOutlinesAndContours()
        Dim CmdOut As String = SpineRun.OpenRun(PyrSur, Lf("SurPltAll", "@DrwTin=1", "@DrwBnd=1", "@DrwCon=1", "@ConInt=5", "@Accept"))
        ' An interval of 5 between 10 and 20 gives only the contour at 15.
        Assert.Contains("DS> Surface [PYR] (4) Faces, (1) Boundaries, (1) Contours", CmdOut)
        Assert.Equal(4, OnLayer(Of Face)("PYR-TIN").Count)
        Assert.Equal(15.0, OnLayer(Of Polyline)("PYR-CON-MIN").Single.Elevation)
        ' The outline runs along the pyramid's base at 10.
        Assert.Equal(10.0, OnLayer(Of Polyline3d)("PYR-BND").Single.StartPoint.Z, 6)
    End Sub

    <Fact>
    Public Sub SurShpRedMakesASurfaceFromContourLines()
        Dim ShpPth As String = TmpFile("con.shp")
        Using ShpFil As New ShapeFile
            ' Shape type 3 is the polyline type.
            ShpFil.Create(ShpPth, 3)
            ShpFil.AddFields(New List(Of DotNetSupp.GenDataTable.DataField) From {New DotNetSupp.GenDataTable.DataField("ELEV", "N", 8, 2)})
            ShpFil.WritePoints(New List(Of List(Of Point3d)) From {New List(Of Point3d) From {New Point3d(0, 0, 0), New Point3d(10, 0, 0)}})
            ' Each WritePoints is followed by its data record, pairing the line with its ELEV.
            ShpFil.WriteData(New Dictionary(Of String, String) From {{"ELEV", "10"}})
            ShpFil.WritePoints(New List(Of List(Of Point3d)) From {New List(Of Point3d) From {New Point3d(0, 10, 0), New Point3d(10, 10, 0)}})
            ShpFil.WriteData(New Dictionary(Of String, String) From {{"ELEV", "20"}})
        End Using
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurShpRed", "@ShpFil=" & ShpPth, "@ElvFld=ELEV", "@SurNam=CON", "@Accept"))
        Assert.Contains("DS> Shapefile [surdlg_con.shp] (0) Points, (2) Break Lines", CmdOut)
        ' The vertices have Z 0, so elevations come from ELEV; (5,5) lies midway between 10 and
        ' 20.
        Assert.Equal(15.0, ElevAt("CON", 5, 5), 6)
    End Sub

    <Fact>
    Public Sub SurSolMakFillsASurfaceDownToADatum()
        Dim CmdOut As String = SpineRun.OpenRun(PyrSur, Lf("SurSolMak", "@SurNam=PYR", "@DatElv=5", "@Accept"))
        ' * A box 20 x 20 x 5 and a pyramid 10 high on it
        Assert.Contains("DS> Surface [PYR] to Datum 5.000: (4) Solids, Volume 3333.333", CmdOut)
        Dim SolLst As List(Of Solid3d) = OnLayer(Of Solid3d)("PYR-SOL")
        Assert.Equal(4, SolLst.Count)
        ' Each face makes one solid from the datum at 5 up to the apex at 20.
        Assert.All(SolLst, Sub(CurSol)
                               Assert.Equal(5.0, CurSol.GeometricExtents.MinPoint.Z)
                               Assert.Equal(20.0, CurSol.GeometricExtents.MaxPoint.Z)
                           End Sub)
    End Sub

    <Fact>
    Public Sub SurSptAnnLabelsTheSurfaceElevation()
        MapDefault.SurSptFmt = "0.00"
        ' (5,10) is 10 + 5 / 2 = 12.5, (50,50) lies off the surface, and the empty answer ends.
        Dim CmdOut As String = SpineRun.OpenRun(PlnSur, Lf("SurSptAnn", "@SurNam=PLN", "@TxtHgt=1", "@Accept", "5,10", "50,50", ""))
        Assert.Contains("DS> Spot Elevation: 12.50", CmdOut)
        Assert.Contains("DS> Point Off Surface!", CmdOut)
        Dim SptTxt As DBText = OnLayer(Of DBText)("SUR-SPT").Single
        Assert.Equal("12.50", SptTxt.TextString)
        ' The text sits at the surface elevation.
        Assert.Equal(12.5, SptTxt.Position.Z)
    End Sub

    <Fact>
    Public Sub SurLidEdtReclassesTheWindowAndWritesTheFile()
        Dim LasFil As String = TmpFile("edt.las")
        Using LasWtr As New LidarWriter
            LasWtr.CommandEcho = False
            For PntIdx As Integer = 0 To 3
                LasWtr.SetPoint(PntIdx * 10, 0, 100)
                ' The first point is class 1 and the rest are class 2.
                LasWtr.SetClass(If(PntIdx = 0, 1, 2))
                LasWtr.AddPoint()
            Next
            Assert.True(LasWtr.SaveAs(LasFil))
        End Using
        ' The window holds x 0, 10 and 20; the class filter 2 keeps the points at 10 and 20 for
        ' reclassing to 6.
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurLidEdt", "@LasFil=" & LasFil, "@SelWin", "-1,-1", "25,1", "@ClsLst=2 Ground (2)",
                                                   "@NewCls=6", "@SetCls", "@SavFil"))
        Assert.Contains("DS> (3) LiDAR Points in Window", CmdOut)
        Assert.Contains("DS> (2) Points Set to Class 6 (Building)", CmdOut)
        Assert.Contains("DS> (4) Points Written [surdlg_edt.las]", CmdOut)
        Assert.Equal(3, OnLayer(Of DBPoint)("LID-EDT").Count)
        Using LasRdr As New LidarReader
            Assert.True(LasRdr.Open(LasFil))
            ' The file keeps point order: x 0 stays 1, x 10 and 20 become 6, and x 30, outside the
            ' window, stays 2.
            Assert.Equal({1, 6, 6, 2}, LasRdr.AllPointClass)
        End Using
    End Sub

End Class
