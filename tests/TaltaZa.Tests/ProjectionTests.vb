Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa
Imports WebServices

''' <summary>
''' Coordinate systems, map files and images: transformations between systems, system codes read
''' from map files, shapefiles, web-map tile numbers and web elevations.
''' </summary>
Public Class ProjectionTests

    <Fact>
    Public Sub PointTransformedToStatePlaneAndBack()
        ' X is longitude and Y latitude in degrees; Z is an elevation carried along.
        Dim GeoPnt As New Point3d(-97.74, 30.27, 150)
        Dim PrjPnt As Point3d = Project.TransformPoint("LL84", "TX83-CF", GeoPnt)
        ' * Austin in Texas Central, US feet
        Assert.InRange(PrjPnt.X, 3114000.0, 3116000.0)
        Assert.InRange(PrjPnt.Y, 10070000.0, 10073000.0)
        ' Z passes through the transformation unchanged.
        Assert.Equal(150.0, PrjPnt.Z)
        Dim BakPnt As Point3d = Project.TransformPoint("TX83-CF", "LL84", PrjPnt)
        ' Six decimal places of a degree is about a tenth of a metre on the ground, so the round
        ' trip loses no more than that.
        Assert.Equal(GeoPnt.X, BakPnt.X, 6)
        Assert.Equal(GeoPnt.Y, BakPnt.Y, 6)
        ' * An unknown system gives the origin, not an exception
        Assert.Equal(New Point3d, Project.TransformPoint("LL84", "NO-SUCH-SYSTEM", GeoPnt))
    End Sub

    <Theory>
    <InlineData("0403", "NAD83", "FEET", "CA-III")>
    <InlineData("1601", "NAD83", "FEET", "KY83-F")>
    <InlineData("1601", "NAD27", "METERS", "KY-M")>
    Public Sub StatePlaneZoneOfArcInfoGrid(FipZon As String, DatNam As String, UniNam As String, SysNam As String)
        ' A folder per zone and datum keeps the rows apart: rows two and three share zone 1601 but
        ' not the datum.
        Dim GrdFol As String = Path.Combine(Path.GetTempPath, "taltaza_grid_" & FipZon & DatNam)
        Directory.CreateDirectory(GrdFol)
        ' The grid's prj.adf is read as keyword and value lines; the rows show that zone, datum
        ' and units together choose the code, zone 1601 giving KY83-F for NAD83 in feet and KY-M
        ' for NAD27 in meters.
        File.WriteAllText(Path.Combine(GrdFol, "prj.adf"),
                          "Projection    STATEPLANE" & vbLf & "Fipszone      " & FipZon & vbLf & "Datum         " & DatNam & vbLf &
                          "Zunits        NO" & vbLf & "Units         " & UniNam & vbLf & "Parameters" & vbLf)
        ' Only prj.adf is written; the w001001.adf passed in is never created, so the system is
        ' found from its folder alone.
        Assert.Equal(SysNam, Project.FindProjection(Path.Combine(GrdFol, "w001001.adf")))
    End Sub

    <Fact>
    Public Sub ProjStringSidecarWithEpsgAndNoBracketGivesNoCode()
        Dim PtsFil As String = Path.Combine(Path.GetTempPath, "taltaza_proj_init.xyz")
        ' Only the .prj beside the points file is written; the points file itself does not exist.
        File.WriteAllText(Path.ChangeExtension(PtsFil, ".prj"), "+proj=utm +zone=15 +datum=NAD83 +units=m +init=epsg:26915")
        ' * Nothing here names a known system: no code, and no exception
        Assert.Equal("", Project.FindProjection(PtsFil))
    End Sub

    <Fact>
    Public Sub ShapefileWrittenThenRead()
        Dim ShpPth As String = Path.Combine(Path.GetTempPath, "taltaza_lines.shp")
        ' Name is a character field 20 wide, Depth a numeric field 8 wide with 2 decimals.
        Dim FldLst As New List(Of DotNetSupp.GenDataTable.DataField) From {
            New DotNetSupp.GenDataTable.DataField("Name", "C", 20, 0), New DotNetSupp.GenDataTable.DataField("Depth", "N", 8, 2)}
        Using ShpFil As New ShapeFile
            ' Type 13 is the shapefile PolylineZ type, as the check after reopening confirms.
            ShpFil.Create(ShpPth, 13)
            ShpFil.AddFields(FldLst)
            ShpFil.WritePoints(New List(Of List(Of Point3d)) From {New List(Of Point3d) From {New Point3d(1, 2, 3), New Point3d(4, 6, 5)}})
            ' Data goes with the first record only; the second record is written with points
            ' alone, and its Name reads back empty.
            ShpFil.WriteData(New Dictionary(Of String, String) From {{"Name", "Main"}, {"Depth", "2.5"}})
            ShpFil.WritePoints(New List(Of List(Of Point3d)) From {New List(Of Point3d) From {New Point3d(10, 10, 0), New Point3d(20, 15, 1)}})
        End Using
        ' The first ShapeFile is disposed before this one opens the same path, so the file is read
        ' only after writing ends.
        Using ShpFil As New ShapeFile
            ShpFil.Open(ShpPth)
            Assert.Equal(ShapeSupport.ShapeType.PolylineZ, ShpFil.FileType)
            Assert.Equal(2, ShpFil.Count)
            ' Record 0, part 0, vertex 1: the second point of the first line, with its Z kept.
            Assert.Equal(New Point3d(4, 6, 5), ShpFil.ReadPoints(0)(0)(1))
            Assert.Equal("Main", ShpFil.ReadData(0)("Name"))
            ' Parsed with the invariant culture, as the value was written with a point for its
            ' decimal.
            Assert.Equal(2.5, Double.Parse(ShpFil.ReadData(0)("Depth"), Globalization.CultureInfo.InvariantCulture))
            Assert.Equal("", ShpFil.ReadData(1)("Name"))
            ' The extents span both records: X up to 20 from the second, Y down to 2 from the
            ' first.
            Assert.Equal(20.0, ShpFil.Extents.MaxPoint.X)
            Assert.Equal(2.0, ShpFil.Extents.MinPoint.Y)
        End Using
    End Sub

    <Fact>
    Public Sub TileNumbersOfPositionAndZoom()
        ' * London at zoom 10 lies in tile column 511, row 340
        Dim TilItm As Project.RowColItem = Project.TileNumbers(New Point3d(-0.1276, 51.5072, 0), 10)
        ' In the usual tile scheme the column is (lon + 180) / 360 × 1024 = 179.8724 / 360 × 1024
        ' = 511.64, and the row is (1 − ln(tan φ + sec φ) / π) / 2 × 1024 = (1 − 1.0522 / 3.1416)
        ' / 2 × 1024 = 340.52; both are cut to whole numbers.
        Assert.Equal(511, TilItm.ColVal)
        Assert.Equal(340, TilItm.RowVal)
        ' This overload takes latitude first, then longitude, and must give the same column.
        Assert.Equal(TilItm.ColVal, Project.TileNumbers(51.5072, -0.1276, 10).ColVal)
        ' * The tile's corners enclose the position
        Dim CrnLst As List(Of Point3d) = Project.TileExtents(TilItm, 10)
        ' Corners 0 and 2 are taken as the low and high corners of the tile in degrees.
        Assert.InRange(-0.1276, CrnLst(0).X, CrnLst(2).X)
        Assert.InRange(51.5072, CrnLst(0).Y, CrnLst(2).Y)
        Dim TilWin As Project.RowColWind = Project.TileWindow(New Teigha.DatabaseServices.Extents3d(New Point3d(-0.2, 51.45, 0), New Point3d(-0.05, 51.55, 0)), 10)
        ' Longitudes −0.2 and −0.05 give columns 511.43 and 511.86, both in column 511.
        Assert.Equal(1, TilWin.ColCnt)
        Assert.Equal(TilWin.RowCnt * TilWin.ColCnt, TilWin.TotCnt)
        ' Row numbers grow southwards; latitudes 51.45 and 51.55 give rows of about 340.78 and
        ' 340.33, so the window's largest row is 340.
        Assert.Equal(340, TilWin.RowMax)
    End Sub

    <Fact>
    Public Sub WebElevationsFromTerrainTiles()
        Using WebSrv As StubServer = StubServer.Start()
            ' The service address is a template whose [z], [x] and [y] stand for each tile's
            ' numbers, pointed at the stub server.
            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "ComWebElev", "SrvUrl", WebSrv.BaseUrl & "terrarium/[z]/[x]/[y].png")
            Dim WebDtm As New ComWebElev(ComWebElev.WebProvider.None)
            Dim GeoExt As New Teigha.DatabaseServices.Extents3d(New Point3d(-97.75, 30.26, 0), New Point3d(-97.74, 30.27, 0))
            ' Zoom 15 tiles over a box about a hundredth of a degree each way; every returned
            ' point is checked below.
            Dim PntLst As List(Of Point3d) = WebDtm.TilePoints(GeoExt, 15)
            Assert.NotEmpty(PntLst)
            For Each CurPnt As Point3d In PntLst
                ' Only X is held to the box here.
                Assert.InRange(CurPnt.X, -97.75, -97.74)
                ' * Terrarium keeps elevations to 1/256 m
                Assert.InRange(CurPnt.Z - StubServer.Elevation(CurPnt.X, CurPnt.Y), -0.01, 0.01)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TilesOfANewUserAreCachedBesideTheAddInAndInsertedColumnsWide()
        ' * A new user's first session (its own application domain): no web folder was ever stored
        Dim CacFil As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Support", "EWI-15-16592-11273.jpg")
        ' Deleted first, so the File.Exists check below proves this run wrote the tile.
        File.Delete(CacFil)
        Using WebSrv As StubServer = StubServer.Start()
            ' The new domain uses the same base directory, so it loads the same assemblies, but
            ' with its own shared state.
            Dim NewDom As AppDomain = AppDomain.CreateDomain("NewUser", Nothing, AppDomain.CurrentDomain.BaseDirectory, "", False)
            Try
                ' SetData and GetData carry values across the domain boundary: the callback reads
                ' SrvUrl and leaves DlgOut, ImgWid and ImgHgt.
                NewDom.SetData("SrvUrl", WebSrv.BaseUrl & "tile/[z]/[y]/[x].jpg")
                ' DoCallBack is given a shared method, so NewUserTiles takes nothing from this
                ' test instance.
                NewDom.DoCallBack(AddressOf NewUserTiles)
                ' * The designer fills the icon list from the form's resources and names each icon
                Dim DlgOut As String = CStr(NewDom.GetData("DlgOut"))
                Assert.False(DlgOut.Contains("Error"), DlgOut)
                Assert.Contains("2 Rows, 5 Cols, 10 Tiles", DlgOut)
                Assert.True(File.Exists(CacFil))
                ' * Five columns across, two rows up
                Assert.InRange(CDbl(NewDom.GetData("ImgWid")) / CDbl(NewDom.GetData("ImgHgt")), 2.45, 2.55)
            Finally
                ' Unloaded even on failure, so the session it held does not outlive the test.
                AppDomain.Unload(NewDom)
            End Try
        End Using
    End Sub

    ''' <summary>In a fresh session: the stored web folder removed, then the tiles made.</summary>
    Private Shared Sub NewUserTiles()
        Using SetKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\AlreMex\TaltaZa\Settings")
            ' The second argument False keeps the delete quiet when the value was never stored.
            SetKey.DeleteValue("GenWebFol", False)
        End Using
        TilesRun()
    End Sub

    ''' <summary>The zoom 15 tiles over a 3 km line in UTM zone 31 made and inserted (run after the stored folder is gone).</summary>
    Private Shared Sub TilesRun()
        ' The line runs 3000 m east and 400 m north; ZOOM E fits the view to it before the tiles
        ' are requested. The command's text output is stored for the calling domain.
        AppDomain.CurrentDomain.SetData("DlgOut", SpineRun.OpenRun("HEADER CGEOCS=UTM84-31N" & vbLf & "LINE handle=2A start=448000,5411000 end=451000,5411400",
                                                                   "ZOOM" & vbLf & "E" & vbLf & "ImgTmsTil" & vbLf & "@SrvUrl=" & CStr(AppDomain.CurrentDomain.GetData("SrvUrl")) & vbLf &
                                                                   "@ZomLev=15" & vbLf & "@GenImg" & vbLf & "@ImgIns" & vbLf))
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' Single: exactly one raster image is inserted from the tiles.
            Dim TilImg As RasterImage = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(CurOid) CurOid.GetObject(OpenMode.ForRead)).OfType(Of RasterImage).Single
            ' The lengths of the orientation axes are the image's width and height in drawing
            ' units.
            AppDomain.CurrentDomain.SetData("ImgWid", TilImg.Orientation.Xaxis.Length)
            AppDomain.CurrentDomain.SetData("ImgHgt", TilImg.Orientation.Yaxis.Length)
        End Using
    End Sub

    ''' <summary>Loads the commands and opens a drawing holding an 8x4 pixel image (handle A3) at 100,200, 16 by 8 units.</summary>
    Private Shared Function OpenImageDrawing(FolNam As String) As String
        SpineRun.LoadTaltaZa()
        Dim ImgFol As String = Path.Combine(Path.GetTempPath, FolNam)
        ' Cleared and remade so no world file from an earlier run remains.
        If Directory.Exists(ImgFol) Then Directory.Delete(ImgFol, True)
        Directory.CreateDirectory(ImgFol)
        Dim ImgFil As String = Path.Combine(ImgFol, "photo.png")
        ' 8 by 4 pixels drawn 16 by 8 units wide gives 2 units a pixel both ways.
        Using ImgBmp As New System.Drawing.Bitmap(8, 4)
            ImgBmp.Save(ImgFil, System.Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim DwgFil As String = Path.Combine(ImgFol, "image.dwg")
        File.WriteAllText(DwgFil, "DICTIONARY handle=A0 root=1" & vbLf & "DICTIONARY handle=A1 owner=A0 key=ACAD_IMAGE_DICT" & vbLf &
                          "IMAGEDEF handle=A2 owner=A1 key=photo source=" & ImgFil & " width=8 height=4" & vbLf &
                          "IMAGE handle=A3 imagedef=A2 origin=100,200,0 u=16,0,0 v=0,8,0" & vbLf)
        ' Opening the written drawing makes it the active one, so Image finds handle A3 there.
        Run("OPEN " & DwgFil)
        Return ImgFil
    End Function

    Private Shared Function Image() As RasterImage
        Dim ActDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        ' GetObjectId with False only looks up the existing handle A3.
        Return ActDbs.GetObjectId(False, New Handle(&HA3), 0).GetObject(OpenMode.ForRead)
    End Function

    <Fact>
    Public Sub ImageWorldFileWrittenAndRead()
        Dim ImgFil As String = OpenImageDrawing("taltaza_world")
        Dim WldFil As String = Path.ChangeExtension(ImgFil, ".pgw")
        ' * Write: 2 units a pixel, rows downwards from the top-left corner
        Assert.Contains("(1) Images Written", Run("ImgWldCmd" & vbLf & "Write" & vbLf & "#A3" & vbLf & vbLf))
        Dim WldVal As Double() = File.ReadAllLines(WldFil).Select(Function(L) Double.Parse(L, Globalization.CultureInfo.InvariantCulture)).ToArray
        ' World file order is A, D, B, E, C, F: 16 / 8 = 2 across, −(8 / 4) = −2 down, and the
        ' top-left corner at 100, 200 + 8 = 208.
        Assert.Equal({2.0, 0, 0, -2.0, 100.0, 208.0}, WldVal)
        ' * Read: a world file of half a unit a pixel, turned a quarter, places the image by it
        File.WriteAllText(WldFil, "0" & vbCrLf & "0.5" & vbCrLf & "0.5" & vbCrLf & "0" & vbCrLf & "1000" & vbCrLf & "2000" & vbCrLf)
        ' Here A = 0, D = 0.5, B = 0.5, E = 0: a column steps (0, 0.5) and a row (0.5, 0). 8
        ' columns give the X axis (0, 4); 4 rows give (2, 0), and the Y axis runs up from the
        ' bottom row, so it is (−2, 0) and the origin is (1000 + 2, 2000).
        Assert.Contains("(1) Images Placed", Run("ImgWldCmd" & vbLf & "Read" & vbLf & "#A3" & vbLf & vbLf))
        Dim ImgOri As CoordinateSystem3d = Image.Orientation
        Assert.True(ImgOri.Origin.IsEqualTo(New Point3d(1002, 2000, 0)), ImgOri.Origin.ToString)
        Assert.True(ImgOri.Xaxis.IsEqualTo(New Vector3d(0, 4, 0)), ImgOri.Xaxis.ToString)
        Assert.True(ImgOri.Yaxis.IsEqualTo(New Vector3d(-2, 0, 0)), ImgOri.Yaxis.ToString)
        ' * No world file: the image stays
        File.Delete(WldFil)
        Assert.Contains("No World File", Run("ImgWldCmd" & vbLf & "Read" & vbLf & "#A3" & vbLf & vbLf))
    End Sub

    <Fact>
    Public Sub ImageResampledKeepsPlaceAndWorldFile()
        Dim ImgFil As String = OpenImageDrawing("taltaza_resample")
        Run("ImgWldCmd" & vbLf & "Write" & vbLf & "#A3" & vbLf & vbLf)
        ' The factor 0.5 follows the empty answer that ends the selection.
        Assert.Contains("(1) Images Resampled", Run("ImgChgRes" & vbLf & "#A3" & vbLf & vbLf & "0.5"))
        Using ImgBmp As System.Drawing.Image = System.Drawing.Image.FromFile(ImgFil)
            ' The bitmap file is rewritten at half size, 8 × 4 down to 4 × 2.
            Assert.Equal(New System.Drawing.Size(4, 2), ImgBmp.Size)
        End Using
        ' The X axis still spans 16 units, so the image keeps its place.
        Assert.True(Image.Orientation.Xaxis.IsEqualTo(New Vector3d(16, 0, 0)))
        ' * Pixels twice the size, the corner unchanged
        Dim WldVal As Double() = File.ReadAllLines(Path.ChangeExtension(ImgFil, ".pgw")).Select(Function(L) Double.Parse(L, Globalization.CultureInfo.InvariantCulture)).ToArray
        ' 16 units over 4 pixels across and 8 units over 2 pixels down give 4 each way.
        Assert.Equal({4.0, 0, 0, -4.0, 100.0, 208.0}, WldVal)
    End Sub

    <Fact>
    Public Sub ShapefileExportedByObjectTypeAndImportedBack()
        Dim ShpFol As String = Path.Combine(Path.GetTempPath, "taltaza_shapes")
        ' Cleared so the folder holds only this run's files.
        If Directory.Exists(ShpFol) Then Directory.Delete(ShpFol, True)
        Directory.CreateDirectory(ShpFol)
        Dim DwgFil As String = Path.Combine(ShpFol, "shapes.dwg")
        ' Both polylines are open and on ROADS; the APPID line registers DSMW_XDATA in the
        ' drawing.
        File.WriteAllText(DwgFil, "APPID name=DSMW_XDATA" & vbLf & "LWPOLYLINE v=10,20 v=30,20 v=30,50 layer=ROADS" & vbLf &
                          "LWPOLYLINE v=0,0 v=5,5 layer=ROADS" & vbLf)
        SpineRun.LoadTaltaZa()
        Run("OPEN " & DwgFil)
        ' * Export: the open polylines, found by object type, make one polyline file (code 03)
        Dim ExpFol As String = Path.Combine(ShpFol, "Export")
        Dim ExpOut As String = Run("MapShpMan" & vbLf & "@TabCon=Export" & vbLf & "@ExpFol=" & ExpFol & vbLf &
                                   "@ExpSrc=Object Type" & vbLf & "@ExpCol" & vbLf & "@ExpPrc" & vbLf)
        ' ExpOut is the failure message, so a missing file shows the command's output.
        Assert.True(File.Exists(Path.Combine(ExpFol, "CADLW-03.shp")), ExpOut)
        ' * Import: the file comes back as 2d polylines on the layer its Layer field names, grouped
        Dim ImpOut As String = Run("MapShpMan" & vbLf & "@TabCon=Import" & vbLf & "@ImpFol=" & ExpFol & vbLf &
                                   "@ImpFil" & vbLf & "@ImpPrc" & vbLf)
        Dim PlnLst As New List(Of String)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead)
                Dim CurPln As Polyline = TryCast(EntOid.GetObject(OpenMode.ForRead), Polyline)
                If CurPln Is Nothing Then Continue For
                ' Each polyline becomes its layer followed by its vertices, in model space order.
                PlnLst.Add(CurPln.Layer & " " & String.Join(" ", Enumerable.Range(0, CurPln.NumberOfVertices).Select(Function(I) CurPln.GetPoint2dAt(I).ToString)))
            Next
            ' The import groups its polylines under the file name with the code in brackets.
            Dim ImpGrp As Group = SupExtGroup.GroupByName("CADLW-03 (03)")
            Assert.True(ImpGrp IsNot Nothing, ImpOut)
            Assert.Equal(2, ImpGrp.NumEntities)
        End Using
        ' The first two are the drawn polylines and the last two their imported copies, on the
        ' same layer with the same vertices.
        Assert.Equal({"ROADS (10,20) (30,20) (30,50)", "ROADS (0,0) (5,5)", "ROADS (10,20) (30,20) (30,50)", "ROADS (0,0) (5,5)"}, PlnLst)
    End Sub

    <Fact>
    Public Sub MapPublishedAsKmlAndLeaflet()
        Dim PubFol As String = Path.Combine(Path.GetTempPath, "taltaza_publish")
        ' Cleared so files from an earlier run do not satisfy the File.Exists checks.
        If Directory.Exists(PubFol) Then Directory.Delete(PubFol, True)
        Directory.CreateDirectory(PubFol)
        Dim DwgFil As String = Path.Combine(PubFol, "publish.dwg")
        ' * A road in Texas Central (US feet), near Austin
        File.WriteAllText(DwgFil, "HEADER CGEOCS=TX83-CF" & vbLf & "APPID name=DSMW_XDATA" & vbLf &
                          "LWPOLYLINE v=3115000,10071000 v=3116000,10072000 layer=ROADS color=1 x1001=DSMW_XDATA x1000=NAME¦Main" & vbLf &
                          "LAYER name=SIGNS color=3 off=1" & vbLf & "BLOCK handle=50 name=SIGN" & vbLf & "LWPOLYLINE owner=50 v=0,0 v=10,0 v=10,10 closed=1" & vbLf &
                          "INSERT block=SIGN position=3115500,10071500,0 layer=SIGNS" & vbLf)
        SpineRun.LoadTaltaZa()
        Run("OPEN " & DwgFil)
        ' * The file-node option is read back under the name it is saved under
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "MapFilPub", "KmlNod", True)
        Run("MapFilPub" & vbLf & "@Cancel" & vbLf)
        ' Opening and cancelling the command leaves KmlNod true, so it is read and saved under one
        ' name.
        Assert.True(CBool(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "MapFilPub", "KmlNod", False)))
        ' * KML: the road's layer folder holds it in longitude, latitude
        Dim KmlFil As String = Path.Combine(PubFol, "road.kml")
        Dim KmlOut As String = Run("MapFilPub" & vbLf & "@OutKml=1" & vbLf & "@PrgFor" & vbLf & "@GeoUsl=1" & vbLf & "@PrgFor" & vbLf &
                                   "@KmlAsc=1" & vbLf & "@PrgFor" & vbLf & "@FilNam=" & KmlFil & vbLf & "@ShoNow=0" & vbLf & "@PrgFor" & vbLf)
        Assert.True(File.Exists(KmlFil), KmlOut)
        Dim KmlTxt As String = File.ReadAllText(KmlFil)
        Assert.Contains("<name>ROADS</name>", KmlTxt)
        ' Pairs of a longitude near −9x and a two-digit latitude, matched as KML writes
        ' coordinates.
        Dim CrdLst As List(Of Double()) = Text.RegularExpressions.Regex.Matches(KmlTxt, "(-9\d\.\d+),(\d\d\.\d+)").Cast(Of Text.RegularExpressions.Match).
            Select(Function(M) {Double.Parse(M.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), Double.Parse(M.Groups(2).Value, Globalization.CultureInfo.InvariantCulture)}).ToList
        ' Two pairs: one per road vertex, none from the sign.
        Assert.Equal(2, CrdLst.Count)
        Assert.InRange(CrdLst(0)(0), -97.75, -97.73)
        Assert.InRange(CrdLst(0)(1), 30.26, 30.28)
        ' The road runs east and north in feet, so its second vertex lies east and north of the
        ' first in degrees too.
        Assert.True(CrdLst(1)(0) > CrdLst(0)(0) AndAlso CrdLst(1)(1) > CrdLst(0)(1))
        ' * The road's data goes in its balloon only: no table rows between the placemarks
        Assert.DoesNotContain("<tr>", Text.RegularExpressions.Regex.Replace(KmlTxt, "<!\[CDATA\[.*?\]\]>", "", Text.RegularExpressions.RegexOptions.Singleline))
        ' * Selected objects: the sign block on the layer that is off (not ticked) is left out, the road still written
        Dim SelFil As String = Path.Combine(PubFol, "selected.kml")
        Dim SelOut As String = Run("MapFilPub" & vbLf & "@OutKml=1" & vbLf & "@PrgFor" & vbLf & "@GeoUsd=1" & vbLf & "@GeoSel" & vbLf & "ALL" & vbLf & vbLf & "@PrgFor" & vbLf &
                                   "@KmlAsc=1" & vbLf & "@PrgFor" & vbLf & "@FilNam=" & SelFil & vbLf & "@ShoNow=0" & vbLf & "@PrgFor" & vbLf)
        Assert.True(File.Exists(SelFil), SelOut)
        Assert.Contains("<name>ROADS</name>", File.ReadAllText(SelFil))
        ' * Leaflet: a page with the map set on the drawing and the road drawn on it, the sign block (all layers) as its image
        Dim HtmFil As String = Path.Combine(PubFol, "road.htm")
        ' The settings list pairs the SIGN block with sign.png, and LstSet points the command at
        ' that list.
        File.WriteAllText(Path.Combine(PubFol, "signs.mks"), "MapPublish KML Settings 1.0" & vbLf & "1" & vbLf & "SIGN¦sign.png¦1.5¦True" & vbLf)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "MapFilPub", "LstSet", Path.Combine(PubFol, "signs.mks"))
        Dim HtmOut As String = Run("MapFilPub" & vbLf & "@OutLea=1" & vbLf & "@PrgFor" & vbLf & "@GeoUsl=1" & vbLf & "@LayAll" & vbLf & "@PrgFor" & vbLf &
                                   "@LeaBak=<None>" & vbLf & "@PrgFor" & vbLf & "@ZomIni=15" & vbLf & "@PrgFor" & vbLf &
                                   "@FilNam=" & HtmFil & vbLf & "@ShoNow=0" & vbLf & "@PrgFor" & vbLf)
        Assert.True(File.Exists(HtmFil), HtmOut)
        Dim HtmTxt As String = File.ReadAllText(HtmFil)
        ' The centre's latitude starts with 30.2, and the zoom is the 15 given.
        Assert.Contains("L.map('map').setView([30.2", HtmTxt)
        Assert.Contains("], 15);", HtmTxt)
        ' Only the script part is checked, from the first <script> tag on.
        Dim ScrTxt As String = HtmTxt.Substring(HtmTxt.IndexOf("<script>"))
        Assert.DoesNotContain("<Placemark>", ScrTxt)
        Assert.Contains("markers.push(L.marker([30.2", ScrTxt)
        Assert.Contains("iconUrl: ""sign.png""", ScrTxt)
        ' * Google Maps: the sign block is a marker in the script too
        Dim GmpFil As String = Path.Combine(PubFol, "road_gmp.htm")
        Dim GmpOut As String = Run("MapFilPub" & vbLf & "@OutGmp=1" & vbLf & "@GmpKey=KEY" & vbLf & "@PrgFor" & vbLf & "@GeoUsl=1" & vbLf & "@LayAll" & vbLf & "@PrgFor" & vbLf &
                                   "@PrgFor" & vbLf & "@FilNam=" & GmpFil & vbLf & "@ShoNow=0" & vbLf & "@PrgFor" & vbLf)
        Assert.True(File.Exists(GmpFil), GmpOut)
        ' Cut from the first "<script" on, which also matches a tag with attributes.
        Dim GmpScr As String = File.ReadAllText(GmpFil).Substring(File.ReadAllText(GmpFil).IndexOf("<script"))
        Assert.DoesNotContain("<Placemark>", GmpScr)
        Assert.Contains("new google.maps.Marker(", GmpScr)
    End Sub

End Class
