Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

''' <summary>The SUR commands of AppCommand that SurCmdUtils carries, through their real names.</summary>
Public Class SurfaceCommandTests

    ''' <summary>A surface block of 3D faces, each given as its three corners.</summary>
    Private Shared Function SurfaceBlock(BlkHnd As String, SurNam As String, ParamArray FacLst As String()) As String
        ' The comments field is set to AppSupport.AppSurBlk, and every face record below points
        ' back to the block through owner=BlkHnd, so the drawing text gets one surface block
        ' holding all the listed faces.
        Dim BlkTxt As String = "BLOCK handle=" & BlkHnd & " name=" & SurNam & " comments=""" & AppSupport.AppSurBlk & """" & vbLf
        For Each FacTxt As String In FacLst
            ' Each face string holds three space-separated corners, each in "x,y,z" form; extra
            ' corners are ignored, and fewer than three raise an IndexOutOfRangeException.
            Dim CrnLst As String() = FacTxt.Split(" "c)
            ' A 3DFACE always takes four vertices, so the third corner is written twice to make a
            ' triangle; "0,0,0 10,0,10 10,10,30" becomes v=0,0,0 v=10,0,10 v=10,10,30 v=10,10,30.
            BlkTxt &= "3DFACE owner=" & BlkHnd & " v=" & CrnLst(0) & " v=" & CrnLst(1) & " v=" & CrnLst(2) & " v=" & CrnLst(2) & vbLf
        Next
        Return BlkTxt
    End Function

    ''' <summary>The plane z = x + 2y over 10 x 10 as the surface P, in two triangles</summary>
    Private Shared ReadOnly PlnSur As String = SurfaceBlock("50", "P", "0,0,0 10,0,10 10,10,30", "0,0,0 10,10,30 0,10,20")

    ''' <summary>The triangles of a drawing surface</summary>
    Private Shared Function SurTri(SurNam As String) As List(Of Triangle)
        ' Surfaces.Triangles reads the database, so it needs an open transaction; the list is
        ' built before the Using ends and the transaction is disposed without a commit.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return Surfaces.Triangles(SurNam)
        End Using
    End Function

    ''' <summary>The elevation of a drawing surface under a point</summary>
    Private Shared Function SurElv(SurNam As String, PntX As Double, PntY As Double) As Double
        ' The query point is built at Z 0, and the asserts read the elevation as a function of X
        ' and Y alone.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return Surfaces.ElevAtPoint(New Point3d(PntX, PntY, 0), SurNam)
        End Using
    End Function

    ''' <summary>The entities of a type in model space</summary>
    Private Shared Function AllOf(Of T As Entity)() As List(Of T)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' TryCast yields Nothing for entities of other types, and the Where drops those;
            ' ToList builds the list before the transaction is disposed.
            Return SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(EntOid) TryCast(EntOid.GetObject(OpenMode.ForRead), T)).Where(Function(CurEnt) CurEnt IsNot Nothing).ToList
        End Using
    End Function

    Private Shared Function TmpFile(FilNam As String) As String
        ' Unlike the dialog tests' helper, this one leaves any earlier file in place; the commands
        ' echo only the file name, so asserts match names such as "surcmd_pts.xyz".
        Return Path.Combine(Path.GetTempPath, "surcmd_" & FilNam)
    End Function

    <Fact>
    Public Sub SurQuiMakTriangulatesPointsInsideATaggedBoundary()
        ' The APPID record registers DSMW_BOUNDTAG so the 3D polyline can carry it as x1001 xdata;
        ' that polyline, inset by 1 from the 0..10 square, is the tagged boundary.
        Dim DwgTxt As String = "APPID name=DSMW_BOUNDTAG" & vbLf & "POINT position=0,0,10" & vbLf & "POINT position=10,0,20" & vbLf &
            "POINT position=10,10,30" & vbLf & "POINT position=0,10,20" & vbLf & "POINT position=5,5,15" & vbLf &
            "POLYLINE3D v=1,1,11 v=9,1,19 v=9,9,27 v=1,9,19 closed=1 x1001=DSMW_BOUNDTAG"
        ' ALL selects everything, the empty answer ends the selection, and Q names the surface;
        ' four triangles fit the four boundary vertices around the one point inside, (5,5).
        Assert.Contains("DS> Surface Q: 4 Triangles", OpenRun(DwgTxt, "SurQuiMak" & vbLf & "ALL" & vbLf & vbLf & "Q"))
        ' Every corner with X between 1 and 9 shows that the points at X 0 and 10 outside the
        ' boundary were left out.
        Assert.All(SurTri("Q"), Sub(CurTri) Assert.All(CurTri.Points, Sub(CrnPnt) Assert.InRange(CrnPnt.X, 1.0, 9.0)))
    End Sub

    <Fact>
    Public Sub SurFilImpKeepsTheTrianglesOfASurfaceFile()
        ' * Four corners but one triangle: a triangulation would make two
        Dim TinFil As String = TmpFile("one.ts")
        ' GOCAD TSURF lists vertices as "VRTX id x y z" and triangles as "TRGL id id id"; vertex 4
        ' is in no triangle.
        File.WriteAllText(TinFil, "GOCAD TSURF 1" & vbLf & "VRTX 1 0 0 1" & vbLf & "VRTX 2 10 0 2" & vbLf & "VRTX 3 10 10 3" & vbLf & "VRTX 4 0 10 4" & vbLf & "TRGL 1 2 3" & vbLf & "END" & vbLf)
        Dim CmdOut As String = OpenRun("", "SurFilImp" & vbLf & "@file=" & TinFil & vbLf & "T1")
        ' The default name offered is the file name without its folder or extension, and the
        ' answer T1 replaces it.
        Assert.True(CmdOut.Contains("DS> Surface Name <surcmd_one>: T1" & vbLf & "DS> Surface T1: 1 Triangles"), CmdOut)
        ' (10,5) is the midpoint of the kept triangle's edge from (10,0,2) to (10,10,3), so 2 +
        ' 0.5 × 1 = 2.5.
        Assert.Equal(2.5, SurElv("T1", 10, 5), 6)
    End Sub

    <Fact>
    Public Sub SurExpPtsWritesEachCornerOnce()
        Dim XyzFil As String = TmpFile("pts.xyz")
        ' The two triangles of P share the corners (0,0) and (10,10), so six corner references
        ' give four points.
        Assert.Contains("DS> 4 Points Written To surcmd_pts.xyz", OpenRun(PlnSur, "SurExpPts" & vbLf & "P" & vbLf & "@file=" & XyzFil))
        ' Points are written as X, Y and Z with three decimals, separated by spaces.
        Assert.Contains("10.000 10.000 30.000", File.ReadAllLines(XyzFil))
    End Sub

    <Fact>
    Public Sub SurCnvMesSplitsQuadFacesIntoTwoTriangles()
        ' A1 has four distinct vertices and splits into two triangles; A2 repeats its last vertex
        ' and is already a triangle, three in all.
        Dim DwgTxt As String = "3DFACE handle=A1 v=0,0,1 v=10,0,2 v=10,10,3 v=0,10,4" & vbLf & "3DFACE handle=A2 v=10,0,2 v=20,0,3 v=10,10,3 v=10,10,3"
        Assert.Contains("DS> Surface M: 3 Triangles", OpenRun(DwgTxt, "SurCnvMes" & vbLf & "ALL" & vbLf & vbLf & "M"))
        ' (15,2.5) lies in A2, the plane z = 2 + 0.1 × (x − 10) + 0.1 × y through its corners, so
        ' 2 + 0.5 + 0.25 = 2.75.
        Assert.Equal(2.75, SurElv("M", 15, 2.5), 6)
    End Sub

    <Fact>
    Public Sub SurCnvTypTurnsASurfaceIntoAGridAndBack()
        ' Cells of 2.5 over 10 × 10 give 4 × 4 cells of two triangles each, 32 in all, on 5 × 5 =
        ' 25 nodes.
        Assert.Contains("DS> Surface P: 32 Triangles", OpenRun(PlnSur, "SurCnvTyp" & vbLf & "P" & vbLf & "Grid" & vbLf & "2.5"))
        ' (2.5,7.5) is a grid node, so it keeps the plane's value x + 2y = 17.5.
        Assert.Equal(2.5 + 2 * 7.5, SurElv("P", 2.5, 7.5), 6)
        ' * Back to a TIN: the 25 grid nodes triangulated again
        Assert.Contains("DS> Surface P: 32 Triangles", HostRun.Run("SurCnvTyp" & vbLf & "P" & vbLf & "Tin"))
    End Sub

    <Fact>
    Public Sub SurTinGrdWritesAGridFileAndRefusesAZeroCellSize()
        Dim AscFil As String = TmpFile("grd.asc")
        ' A zero cell size is refused with a message; HostRun.Run then goes on with the drawing
        ' OpenRun loaded.
        Assert.Contains("DS> Cell Size Must Be Positive!", OpenRun(PlnSur, "SurTinGrd" & vbLf & "P" & vbLf & "0"))
        ' A cell size of 5 over 0..10 gives nodes at 0, 5 and 10 in each direction, 3 × 3.
        Assert.Contains("DS> Grid 3 x 3 Written To surcmd_grd.asc", HostRun.Run("SurTinGrd" & vbLf & "P" & vbLf & "5" & vbLf & "@file=" & AscFil))
        ' * North row first: the nodes at y = 10, then 5, then 0; off the lower right triangle nothing
        Assert.Equal({"20 25 30", "10 15 20", "0 5 10"}, File.ReadAllLines(AscFil).Skip(6).ToArray)
    End Sub

    <Fact>
    Public Sub SurCnvSecPutsSectionVerticesBackOnTheirSampleLines()
        ' * Offsets -10, 0, 10 at view heights 10, 20, 10 above the datum, vertical scale 2
        Dim DwgTxt As String = "LINE handle=B1 start=0,0,0 end=20,0,0" & vbLf & "LINE handle=B2 start=0,30,0 end=20,30,0" & vbLf &
            "LWPOLYLINE handle=C1 v=90,110 v=100,120 v=110,110" & vbLf & "LWPOLYLINE handle=C2 v=90,210 v=100,220 v=110,210"
        ' Each section is given as its sample line, its section polyline, the view's datum point,
        ' the datum elevation and the vertical scale; the empty answer ends the list and S names
        ' the surface.
        Dim CmdOut As String = OpenRun(DwgTxt, "SurCnvSec" & vbLf & "#B1" & vbLf & "#C1" & vbLf & "100,100" & vbLf & "50" & vbLf & "2" & vbLf &
                                       "#B2" & vbLf & "#C2" & vbLf & "100,200" & vbLf & "60" & vbLf & "2" & vbLf & vbLf & "S")
        ' Two sections of three vertices each give six points.
        Assert.Contains("DS> 2 Sections, 6 Points", CmdOut)
        Dim CrnLst As List(Of Point3d) = SurTri("S").SelectMany(Function(CurTri) CurTri.Points).ToList
        ' C1's middle vertex sits 20 above the datum point at offset 0, so it lands at the middle
        ' of B1, (10,0), at 50 + 20 / 2 = 60.
        Assert.Contains(New Point3d(10, 0, 60), CrnLst)
        ' C2's last vertex is at offset 10, the end of B2 at (20,30), and 10 above its datum, so
        ' 60 + 10 / 2 = 65.
        Assert.Contains(New Point3d(20, 30, 65), CrnLst)
    End Sub

    <Fact>
    Public Sub SurDrwBndDrawsTheOutlineAsAClosed3dPolyline()
        Assert.Contains("DS> 1 Surface Boundaries Drawn", OpenRun(PlnSur, "SurDrwBnd" & vbLf & "P"))
        ' Assert.Single fails unless the command drew exactly one 3D polyline into model space.
        Dim BndPl3 As Polyline3d = Assert.Single(AllOf(Of Polyline3d))
        Assert.True(BndPl3.Closed)
        ' * Four corners: a closed outline's point list ends on its first point
        Assert.Equal(5, SupExtEntity.Points(BndPl3, New PointParms(-1.0#)).Count)
    End Sub

    <Fact>
    Public Sub SurConLabPutsTheElevationAlongEachContourCrossed()
        ' Two parallel 45° contours at elevations 5 and 10; TEXTSIZE sets the drawing's text
        ' height.
        Dim DwgTxt As String = "HEADER TEXTSIZE=2.5" & vbLf & "LWPOLYLINE handle=C1 v=0,0 v=50,50 elevation=5" & vbLf & "LWPOLYLINE handle=C2 v=0,10 v=50,60 elevation=10"
        ' The label line from (0,20) to (20,0), x + y = 20, crosses y = x at (10,10) and y = x +
        ' 10 at (5,15), giving two labels.
        Assert.Contains("DS> 2 Contour Labels Placed", OpenRun(DwgTxt, "SurConLab" & vbLf & "ALL" & vbLf & vbLf & "0,20" & vbLf & "20,0"))
        ' Ordering by alignment X puts the label at (5,15) first.
        Dim LabTxt As List(Of DBText) = AllOf(Of DBText).OrderBy(Function(CurTxt) CurTxt.AlignmentPoint.X).ToList
        Assert.Equal({"10", "5"}, LabTxt.Select(Function(CurTxt) CurTxt.TextString).ToArray)
        ' The alignment point's Z carries the contour's elevation, 10.
        Assert.Equal(New Point3d(5, 15, 10), LabTxt(0).AlignmentPoint)
        ' The label is turned to the 45° direction of the contour it sits on.
        Assert.Equal(Math.PI / 4, LabTxt(1).Rotation, 6)
    End Sub

    <Fact>
    Public Sub SurFacCmdFlipsTheSharedEdgeNearestThePick()
        ' * A flat half and a raised corner: across the other diagonal (8,8) lies on z = 10 - x
        Dim DwgTxt As String = SurfaceBlock("50", "R", "0,0,0 10,0,0 10,10,0", "0,0,0 10,10,0 0,10,10")
        ' The pick (6,4) is nearest the shared edge (0,0)-(10,10), the one flipped; the empty
        ' answer ends the picks.
        Assert.Contains("DS> Surface R: 2 Triangles", OpenRun(DwgTxt, "SurFacCmd" & vbLf & "R" & vbLf & "Flip" & vbLf & "6,4" & vbLf & vbLf))
        ' After the flip, (8,8) lies in the triangle (10,0,0), (10,10,0), (0,10,10), where z = 10
        ' − x = 2; before it, (8,8) lay on the flat diagonal at 0.
        Assert.Equal(2.0, SurElv("R", 8, 8), 6)
    End Sub

    <Fact>
    Public Sub SurFacCmdKeepsOuterAndNonConvexEdges()
        ' * The other diagonal of the two triangles, (10,0)-(0,10), passes beside their shared edge
        Dim DwgTxt As String = SurfaceBlock("50", "N", "0,0,0 10,0,0 3,3,0", "0,0,0 3,3,0 0,10,0")
        ' (3,1.5) is nearest the shared edge (0,0)-(3,3), but the four corners bend inward at
        ' (3,3); (5,0.5) is 0.5 from the outer edge (0,0)-(10,0), which only one triangle has.
        Dim CmdOut As String = OpenRun(DwgTxt, "SurFacCmd" & vbLf & "N" & vbLf & "Flip" & vbLf & "3,1.5" & vbLf & "5,0.5" & vbLf & vbLf)
        Assert.Contains("DS> Edge Can Not Be Flipped!", CmdOut)
        Assert.Contains("DS> Edge Has No Neighbor Triangle!", CmdOut)
        ' Neither pick changed the surface, so no surface line is printed.
        Assert.DoesNotContain("DS> Surface N:", CmdOut)
    End Sub

    <Fact>
    Public Sub SurPntEdtMovesTheNearestCornerInEveryTriangle()
        ' The pick (9.9,9.9) snaps to the nearest corner, (10,10), moving it from 30 to 40.
        Assert.Contains("DS> Point 10.000,10.000: 30.000 To 40.000", OpenRun(PlnSur, "SurPntEdt" & vbLf & "P" & vbLf & "9.9,9.9" & vbLf & "40" & vbLf & vbLf))
        ' (10,5) is the midpoint of the edge from (10,0,10) to (10,10,40), so 25.
        Assert.Equal(25.0, SurElv("P", 10, 5), 6)
        ' (5,5) is the midpoint of the shared diagonal from (0,0,0) to (10,10,40), so 20; this
        ' depends on the corner having moved in both triangles.
        Assert.Equal(20.0, SurElv("P", 5, 5), 6)
    End Sub

    <Fact>
    Public Sub SurOfsAvgAveragesTwoSurfacesWhereBothHaveElevations()
        ' * Folds whose creases cross at (5,5): z = min(x, y) over 10 x 10, z = max(0, x + y - 10) over 20 x 10
        Dim DwgTxt As String = SurfaceBlock("50", "P", "0,0,0 10,0,0 10,10,10", "0,0,0 10,10,10 0,10,0") &
            SurfaceBlock("60", "Q", "0,0,0 10,0,0 0,10,0", "10,0,0 10,10,10 0,10,0", "10,0,0 20,0,10 20,10,20", "10,0,0 20,10,20 10,10,10")
        ' Averaging P and Q keeps only the 10 × 10 square where both exist, cut into four
        ' triangles by the two creases.
        Assert.Contains("DS> Surface A: 4 Triangles", OpenRun(DwgTxt, "SurOfsAvg" & vbLf & "Average" & vbLf & "P" & vbLf & "Q" & vbLf & "A"))
        ' At (5,5), P = min(5,5) = 5 and Q = max(0,0) = 0, so (5 + 0) / 2 = 2.5.
        Assert.Equal(2.5, SurElv("A", 5, 5), 6)
        ' At (7.5,5), P = 5 and Q = 7.5 + 5 − 10 = 2.5.
        Assert.Equal((5 + 2.5) / 2, SurElv("A", 7.5, 5), 6)
    End Sub

    <Fact>
    Public Sub SurPndSplFindsWhereTheBowlOverflowsItsRim()
        ' * A bowl: rim 10 with a notch of 6 at (40,20), inner ring 5, low point 1 in the middle
        Dim XyzFil As String = TmpFile("pond.xyz")
        Dim XyzLst As New List(Of String)
        For PntX As Integer = 0 To 40 Step 10
            For PntY As Integer = 0 To 40 Step 10
                ' Nodes on the outer ring (x or y is 0 or 40) are rim at 10, with (40,20) at 6;
                ' the centre (20,20) is 1 and the other inner nodes are 5.
                Dim PntZ As Integer = If(PntX Mod 40 = 0 OrElse PntY Mod 40 = 0, If(PntX = 40 AndAlso PntY = 20, 6, 10), If(PntX = 20 AndAlso PntY = 20, 1, 5))
                XyzLst.Add(PntX & " " & PntY & " " & PntZ)
            Next
        Next
        File.WriteAllLines(XyzFil, XyzLst)
        ' SurFilImp triangulates the 25 points into the surface B.
        OpenRun("", "SurFilImp" & vbLf & "@file=" & XyzFil & vbLf & "B")
        ' From (19,19), water rises to the lowest rim point, the notch at 6, giving a depth of 6 −
        ' 1 = 5 over the low point.
        Assert.Contains("DS> Spill Point: 40.000,20.000,6.000, Pond Depth: 5.000", HostRun.Run("SurPndSpl" & vbLf & "B" & vbLf & "19,19"))
        ' The spill point is drawn as the single DBPoint.
        Assert.Equal(New Point3d(40, 20, 6), Assert.Single(AllOf(Of DBPoint)).Position)
        ' (50,50) lies outside the 0..40 surface.
        Assert.Contains("DS> Point Is Off The Surface!", HostRun.Run("SurPndSpl" & vbLf & "B" & vbLf & "50,50"))
    End Sub

    <Fact>
    Public Sub SurSolSplCutsASolidAtTheSurface()
        ' * A block 6 x 6 x 10 standing on 0 through the level surface at 5
        OpenRun(SurfaceBlock("50", "F", "0,0,5 10,0,5 10,10,5", "0,0,5 10,10,5 0,10,5") & "LWPOLYLINE handle=70 v=2,2 v=8,2 v=8,8 v=2,8 closed=1", "")
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' The handle &H70 is the LWPOLYLINE's handle=70, since drawing handles are
            ' hexadecimal.
            Dim BndPln As Polyline = SupExtDatabase.ActDbs.GetObjectId(False, New Handle(&H70), 0).GetObject(OpenMode.ForRead)
            Dim NewSol As New Solid3d
            ' The closed outline becomes a region and is extruded 10 up with no taper, a 6 × 6
            ' block from 0 to 10.
            NewSol.Extrude(Region.CreateFromCurves(New DBObjectCollection From {BndPln})(0), 10, 0)
            SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite).AppendEntity(NewSol)
            ' The solid must be added to the transaction and committed so it is there when
            ' SurSolSpl runs.
            ActTrn.AddNewlyCreatedDBObject(NewSol, True)
            ActTrn.Commit()
        End Using
        ' F names the surface, ALL selects the solid, and the empty answer ends the selection.
        Assert.Contains("DS> 1 Of 1 Solids Split", HostRun.Run("SurSolSpl" & vbLf & "F" & vbLf & "ALL" & vbLf & vbLf))
        Dim SolExt As List(Of Extents3d) = AllOf(Of Solid3d).Select(Function(CurSol) CurSol.GeometricExtents).OrderBy(Function(CurExt) CurExt.MinPoint.Z).ToList
        ' Sorted by lowest Z, the lower piece spans 0..5 and the upper 5..10.
        Assert.Equal({0.0, 5.0, 5.0, 10.0}, SolExt.SelectMany(Function(CurExt) {CurExt.MinPoint.Z, CurExt.MaxPoint.Z}).ToArray)
    End Sub

    <Fact>
    Public Sub SurTagBrkMakesAFigureABreakLineOfSurQuiMak()
        ' * A flat rhombus: Delaunay joins the near corners (5,-1) and (5,1) at 10; the break line runs low
        Dim DwgTxt As String = "POINT position=5,-1,10" & vbLf & "POINT position=5,1,10" & vbLf & "LINE handle=F1 start=0,0,0 end=10,0,0"
        ' The empty answer ends the selection after F1.
        Assert.Contains("DS> 1 Figures Tagged As Break Lines", OpenRun(DwgTxt, "SurTagBrk" & vbLf & "#F1" & vbLf & vbLf))
        ' The tagged line becomes a break line, so its vertices and edge enter the triangulation
        ' with the points.
        HostRun.Run("SurQuiMak" & vbLf & "ALL" & vbLf & vbLf & "K")
        ' The edge (0,0,0)-(10,0,0) is forced, so (5,0) is 0 instead of 10 on the Delaunay edge
        ' between (5,-1) and (5,1).
        Assert.Equal(0.0, SurElv("K", 5, 0), 6)
    End Sub

    <Fact>
    Public Sub SurTagBndReplacesABreakLineTag()
        OpenRun("LINE handle=F1 start=0,0,0 end=10,0,0", "SurTagBrk" & vbLf & "#F1" & vbLf & vbLf)
        ' The same line is retagged as a boundary in the drawing left by the first run.
        Assert.Contains("DS> 1 Figures Tagged As Boundaries", HostRun.Run("SurTagBnd" & vbLf & "#F1" & vbLf & vbLf))
        Dim FigLin As Line = Obj(Of Line)("F1")
        ' The boundary tag is present, and the next assert shows the break-line tag was removed
        ' rather than kept alongside it.
        Assert.NotNull(FigLin.GetXDataForApplication(AppSupport.AidBndTag))
        Assert.Null(FigLin.GetXDataForApplication(AppSupport.AidBrkTag))
    End Sub

End Class
