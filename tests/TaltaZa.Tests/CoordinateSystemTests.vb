Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa
Imports WebServices

''' <summary>
''' The PRJ commands of AppCommand by their names, on a drawing in UTM zone 31 north (Paris
''' near 448000,5411000) and once without a system; the web services and the GPS receiver are
''' the stand-ins of stubs/WebServices.
''' </summary>
Public Class CoordinateSystemTests

    ''' <summary>Two survey points (101, 102) near the Eiffel tower and a block PNT</summary>
    Private Const PntDwg As String =
        "BLOCK handle=50 name=PNT" & vbLf & "CIRCLE owner=50 center=0,0,0 radius=0.5" & vbLf &
        "ATTDEF owner=50 tag=POINT prompt=Point text=1 position=0.5,0.5,0 height=1" & vbLf &
        "INSERT handle=2A block=PNT position=448250,5411950,0" & vbLf &
        "ATTRIB owner=2A tag=POINT text=101 position=448250.5,5411950.5,0 height=1" & vbLf &
        "INSERT handle=2B block=PNT position=448400,5412100,0" & vbLf &
        "ATTRIB owner=2B tag=POINT text=102 position=448400.5,5412100.5,0 height=1"

    ''' <summary>Opens a drawing with a system (UTM84-31N) or none and runs the script</summary>
    Private Shared Function RunSys(UseSys As Boolean, DwgTxt As String, Lines As String) As String
        ' The alternate system is set both in the registry and in AppSupport, so commands that
        ' read either one see LL84 with two decimals, whatever an earlier test stored.
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "PrjAltCrd", "AltSys", "LL84")
        AppSupport.AppAltSys = "LL84" : AppSupport.AppAltDec = 2
        ' With UseSys the drawing gets a HEADER line naming UTM84-31N, with INSUNITS 6 for metres;
        ' without it the drawing has no system, which the gated commands refuse.
        Return SpineRun.OpenRun(If(UseSys, "HEADER CGEOCS=UTM84-31N INSUNITS=6" & vbLf, "") & DwgTxt, Lines)
    End Function

    ''' <summary>
    ''' Files sit in the system temp folder under fixed names and are overwritten from run to run.
    ''' </summary>
    Private Shared Function TmpFile(FilNam As String) As String
        Return Path.Combine(Path.GetTempPath, FilNam)
    End Function

    Private Shared Function AllOf(Of T As Entity)() As List(Of T)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' Model space is found through its block id and read in its own order, so the tests
            ' can pick entities by index, First or Single.
            Dim MdlSpc As BlockTableRecord = SymbolUtilityServices.GetBlockModelSpaceId(CurDbs).GetObject(OpenMode.ForRead)
            Return MdlSpc.Cast(Of ObjectId).Select(Function(I) I.GetObject(OpenMode.ForRead)).OfType(Of T).ToList
        End Using
    End Function

    ''' <summary>A place data file for the web stand-in, its server and the addresses pointed at it</summary>
    Private Shared Function WebStart() As StubServer
        ' The first field of each line names the kind of record; the Paris records lie near the
        ' point EiffelView centres on, and the London ones lie far from it.
        Dim DatFil As String = TmpFile("taltaza_places.txt")
        File.WriteAllText(DatFil, "ADDRESS|5 Avenue Anatole France, Paris|48.8584|2.2945" & vbLf &
                          "PLACE|Paris Tower|L|48.8584|2.2945" & vbLf & "PLACE|London|P|51.5|-0.12" & vbLf &
                          "FEATURE|highway=residential|48.8580,2.2940 48.8590,2.2950 48.8600,2.2950" & vbLf &
                          "FEATURE|amenity=cafe|48.8585,2.2946" & vbLf & "FEATURE|amenity=bar|51.5,-0.12" & vbLf)
        ' Every service URL below is built on the server's BaseUrl, so the commands reach this
        ' server on whatever port it took.
        Dim WebSrv As StubServer = StubServer.Start(0, DatFil)
        ' The bracketed fields ([q], the box [w],[s],[e],[n] and the tile [z],[y],[x]) stay in the
        ' stored URL for the command to fill in.
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "PrjGeoCod", "SrvUrl", WebSrv.BaseUrl & "search?format=json&q=[q]")
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "PrjGnsQue", "SrvUrl", WebSrv.BaseUrl & "searchJSON?name_startsWith=[q]&west=[w]&south=[s]&east=[e]&north=[n]")
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "PrjOsmImp", "SrvUrl", WebSrv.BaseUrl & "api/0.6/map?bbox=[w],[s],[e],[n]")
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "PrjSlpTil", "SrvUrl", WebSrv.BaseUrl & "tile/[z]/[y]/[x].png")
        Return WebSrv
    End Function

    ''' <summary>
    ''' The address centres the view at latitude 48.8584, longitude 2.2945 on zoom 17; it runs ahead
    ''' of the grid, place, map import and tile commands so they work around the tower.
    ''' </summary>
    Private Const EiffelView As String = "PrjOsmVue" & vbLf & "https://www.openstreetmap.org/#map=17/48.8584/2.2945" & vbLf

    <Fact>
    Public Sub GatedCommandsNeedADrawingSystem()
        Dim CmdOut As String = RunSys(False, "", "PrjGeoInv" & vbLf & "PrjAltLbl" & vbLf & "PrjOsmImp" & vbLf)
        ' Splitting on the message gives one more piece than there are occurrences, so 3 means
        ' each of the three commands refused once.
        Assert.Equal(3, CmdOut.Split({"Current Drawing System Not Assigned!"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub PrjDwgSys()
        ' The first name is refused and the dialog stays open; the second is accepted, shown with
        ' its code 32631, and stored in CGEOCS.
        Dim CmdOut As String = RunSys(False, "", "PrjDwgSys" & vbLf & "@SysNam=NO-SUCH" & vbLf & "@BtnOky" & vbLf & "@SysNam=UTM84-31N" & vbLf & "@BtnOky" & vbLf)
        Assert.Contains("Unknown System: NO-SUCH", CmdOut)
        Assert.Contains("Drawing System: [UTM84-31N/32631]", CmdOut)
        Assert.Equal("UTM84-31N", Application.GetSystemVariable("CGEOCS"))
    End Sub

    <Fact>
    Public Sub PrjAltSys()
        ' OK stores the system in the registry and the decimals in AppSupport.
        Dim CmdOut As String = RunSys(True, "", "PrjAltSys" & vbLf & "@AltSys=UTM84-32N" & vbLf & "@AltDec=3" & vbLf & "@BtnOky" & vbLf)
        Assert.Contains("Alternate System: [UTM84-32N/32632]", CmdOut)
        Assert.Equal("UTM84-32N", DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "PrjAltCrd", "AltSys", ""))
        Assert.Equal(3, AppSupport.AppAltDec)
    End Sub

    <Fact>
    Public Sub PrjAltLbl()
        ' Each of the two picks places a label; the empty line ends the prompt.
        Dim CmdOut As String = RunSys(True, "", "PrjAltLbl" & vbLf & "448250,5411950" & vbLf & "448400,5412100" & vbLf & vbLf)
        Assert.Contains("(2) Labels Placed, LL84", CmdOut)
        ' * Degrees, minutes and seconds of the Eiffel tower, latitude over longitude
        Assert.Matches("^48°51'\d\d\.\d\d""N\\P2°17'\d\d\.\d\d""E$", AllOf(Of MText)()(0).Contents)
    End Sub

    <Fact>
    Public Sub PrjAltUdp()
        ' ALL selects both PNT inserts; each gets its LL84 values in DSMW_XDATA, with AltY as the
        ' latitude, near 48.86 here.
        Dim CmdOut As String = RunSys(True, PntDwg, "PrjAltUdp" & vbLf & "ALL" & vbLf & vbLf)
        Assert.Contains("(2) Points Updated, LL84", CmdOut)
        Dim XtdDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(SpineRun.Obj(Of BlockReference)("2A"), "DSMW_XDATA")
        Assert.InRange(Double.Parse(XtdDic("AltY"), Globalization.CultureInfo.InvariantCulture), 48.85, 48.87)
    End Sub

    <Fact>
    Public Sub PrjAltLst()
        Assert.Contains("(2) Points Listed, LL84", RunSys(True, PntDwg, "PrjAltLst" & vbLf))
    End Sub

    <Fact>
    Public Sub PrjAltGrd()
        ' Interval 0 is refused and the dialog stays open; 0.001 degrees then draws on LLGRID, and
        ' every polyline in the drawing must be on that layer.
        Dim CmdOut As String = RunSys(True, "", EiffelView & "PrjAltGrd" & vbLf & "@GrdInt=0" & vbLf & "@BtnDrw" & vbLf & "@GrdInt=0.001" & vbLf & "@LayNam=LLGRID" & vbLf & "@BtnDrw" & vbLf)
        Assert.Contains("Invalid Interval: 0", CmdOut)
        ' Only the message is checked, not the number of lines it reports.
        Assert.Matches("\((\d+)\) Grid Lines Drawn, LL84", CmdOut)
        Assert.True(AllOf(Of Polyline)().All(Function(P) P.Layer = "LLGRID"))
        Assert.NotEmpty(AllOf(Of Polyline)())
    End Sub

    <Fact>
    Public Sub PrjBlkPlc()
        ' Row 0 is in decimal degrees, and row 1 is in degrees, minutes and seconds with
        ' hemisphere letters; both are read.
        Dim CmdOut As String = RunSys(True, PntDwg, "PrjBlkPlc" & vbLf & "@BlkNam=PNT" & vbLf & "@CrdGrd[0,0]=48.8584" & vbLf & "@CrdGrd[0,1]=2.2945" & vbLf &
                                      "@CrdGrd[1,0]=48°51'30""N" & vbLf & "@CrdGrd[1,1]=2°17'40""E" & vbLf & "@BtnPlc" & vbLf)
        Assert.Contains("(2) PNT Blocks Placed", CmdOut)
        ' The two new blocks join the two inserts of PntDwg, which makes four.
        Assert.Equal(4, AllOf(Of BlockReference)().Count)
    End Sub

    <Fact>
    Public Sub PrjCnvLlc()
        ' With no drawing system, SysNam picks the projection; Grid turns latitude and longitude
        ' into northing and easting, and clearing CrdY makes the reverse conversion refuse.
        Dim CmdOut As String = RunSys(False, "", "PrjCnvLlc" & vbLf & "@SysNam=UTM84-31N" & vbLf & "@LatVal=48.8584" & vbLf & "@LonVal=2.2945" & vbLf & "@BtnGrd" & vbLf &
                                      "@CrdY=" & vbLf & "@BtnGeo" & vbLf)
        Assert.Matches("UTM84-31N Northing: 54119\d\d\.\d{4}, Easting: 4482\d\d\.\d{4}", CmdOut)
        Assert.Contains("Invalid Northing/Easting!", CmdOut)
    End Sub

    <Fact>
    Public Sub PrjCrdEnt()
        ' With source LL84, X takes the longitude and Y the latitude; the second Add, with X
        ' blank, is refused, so a single block stays.
        Dim CmdOut As String = RunSys(True, "", "PrjCrdEnt" & vbLf & "@SrcSys=LL84" & vbLf & "@CrdX=2.2945" & vbLf & "@CrdY=48.8584" & vbLf & "@PntDes=TOWER" & vbLf & "@BtnAdd" & vbLf &
                                      "@CrdX=" & vbLf & "@BtnAdd" & vbLf)
        Assert.Matches("Point 1 Added At 4482\d\d\.\d+,54119\d\d\.\d+,0", CmdOut)
        Assert.Contains("Invalid Coordinate: ", CmdOut)
        Assert.Single(AllOf(Of BlockReference)())
    End Sub

    <Fact>
    Public Sub PrjObjTrn()
        ' The line's ends are longitude and latitude in a drawing with no system; the transform
        ' uses the dialog's source and target, so the start Y becomes a northing.
        Dim CmdOut As String = RunSys(False, "LINE handle=2C start=2.2945,48.8584,0 end=2.3,48.86,0", "PrjObjTrn" & vbLf & "@SrcSys=LL84" & vbLf & "@TarSys=UTM84-31N" & vbLf & "@BtnTrn" & vbLf & "ALL" & vbLf & vbLf)
        Assert.Contains("(1) Objects Transformed, LL84 To UTM84-31N", CmdOut)
        Assert.InRange(SpineRun.Obj(Of Line)("2C").StartPoint.Y, 5411000.0, 5413000.0)
    End Sub

    <Fact>
    Public Sub AC()
        ' * Transparent inside a point prompt: a wrong entry sends nothing, the tower's longitude/latitude answers it
        Dim CmdOut As String = RunSys(True, "", "PrjGeoInv" & vbLf & "'AC" & vbLf & "2.29;48.85" & vbLf & "'AC" & vbLf & "2.2945,48.8584" & vbLf & "448250,5412950" & vbLf)
        ' A semicolon between the values is not read, so the first 'AC is refused and the point
        ' prompt asks again.
        Assert.Contains("Invalid Coordinates: 2.29;48.85", CmdOut)
        Assert.Matches("First Point: 448252\.\d+,5411954\.\d+,0", CmdOut)
        ' The grid distance runs from the converted first point to 448250,5412950.
        Assert.Contains("Grid Distance: 995.092", CmdOut)
    End Sub

    <Fact>
    Public Sub PrjGeoInv()
        Dim CmdOut As String = RunSys(True, "", "PrjGeoInv" & vbLf & "448250,5411950" & vbLf & "448250,5412950,100" & vbLf)
        ' * A grid kilometre north in plan (the second point 100 up), about 1000.4 m on the ellipsoid here; azimuth near grid north
        Assert.Matches("Geodetic Distance: 100\d\.\d{3} m, Grid Distance: 1000\.000, Forward Azimuth: (0|359)\.\d+, Back Azimuth: (179|180)\.\d+", CmdOut)
    End Sub

    <Fact>
    Public Sub PrjMrkCmd()
        ' The empty line after the second point takes the default text, which starts with the
        ' latitude; the last empty line ends the command.
        Dim CmdOut As String = RunSys(True, "", "PrjMrkCmd" & vbLf & "448250,5411950" & vbLf & "Tower" & vbLf & "448400,5412100" & vbLf & vbLf & vbLf)
        Assert.Contains("(2) Markers Placed", CmdOut)
        Dim MrkLst As List(Of GeoPositionMarker) = AllOf(Of GeoPositionMarker)()
        Assert.Equal("Tower", MrkLst(0).Text)
        Assert.StartsWith("48.859", MrkLst(1).Text)
    End Sub

    <Fact>
    Public Sub PrjGooMap()
        ' Paste takes a maps address; the first one carries @latitude,longitude,zoom and the
        ' second carries none, so it is refused.
        Dim CmdOut As String = RunSys(True, "", "PrjGooMap" & vbLf & "Paste" & vbLf & "https://www.google.com/maps/place/x/@48.8584,2.2945,17z" & vbLf &
                                      "PrjGooMap" & vbLf & "Paste" & vbLf & "https://www.google.com/maps" & vbLf)
        Assert.Matches("Point Placed At 4482\d\d\.\d+,54119\d\d\.\d+", CmdOut)
        Assert.Contains("No Coordinates In Address!", CmdOut)
        ' Only the first address places a point.
        Assert.Single(AllOf(Of DBPoint)())
    End Sub

    <Fact>
    Public Sub PrjOsmVue()
        Dim CmdOut As String = RunSys(True, "", EiffelView)
        Assert.Matches("View Centred At 4482\d\d\.\d+,54119\d\d\.\d+", CmdOut)
        Dim CurVue As ViewTableRecord = Application.DocumentManager.MdiActiveDocument.Editor.GetCurrentView
        ' On zoom 17 the view height falls between 150 and 300 drawing units, which are metres in
        ' this drawing.
        Assert.InRange(CurVue.Height, 150.0, 300.0)
    End Sub

    <Fact>
    Public Sub PrjGeoCod()
        ' Using disposes the server when the test ends.
        Using WebSrv As StubServer = WebStart()
            ' "anatole france" matches the ADDRESS record and "Nowhere Street" matches none; the
            ' empty line ends the prompt.
            Dim CmdOut As String = RunSys(True, "", "PrjGeoCod" & vbLf & "anatole france" & vbLf & "Nowhere Street" & vbLf & vbLf)
            Assert.Contains("Address Not Found: Nowhere Street", CmdOut)
            Assert.Contains("(1) Addresses Placed", CmdOut)
            Assert.Matches("Point Placed At 4482\d\d\.\d+,54119\d\d\.\d+", CmdOut)
        End Using
    End Sub

    <Fact>
    Public Sub PrjGnsQue()
        Using WebSrv As StubServer = WebStart()
            ' London neither starts with Paris nor lies near the view, so a single place is found
            ' and inserted as a marker with its name.
            Dim CmdOut As String = RunSys(True, "", EiffelView & "PrjGnsQue" & vbLf & "@PlcNam=Paris" & vbLf & "@BtnQry" & vbLf & "@BtnIns" & vbLf)
            Assert.Contains("(1) Places Found", CmdOut)
            Assert.Equal("Paris Tower", AllOf(Of GeoPositionMarker)().Single.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PrjOsmImp()
        Using WebSrv As StubServer = WebStart()
            ' The bar at 51.5,-0.12 lies far from the view and is not imported; the road and the
            ' cafe land on layers named from their key and value.
            Dim CmdOut As String = RunSys(True, "", EiffelView & "PrjOsmImp" & vbLf)
            Assert.Contains("(1) Polylines, (1) Points Imported", CmdOut)
            Assert.Equal("OSM-highway-residential", AllOf(Of Polyline)().Single.Layer)
            Assert.Equal("OSM-amenity-cafe", AllOf(Of DBPoint)().Single.Layer)
        End Using
    End Sub

    <Fact>
    Public Sub PrjSlpTil()
        Using WebSrv As StubServer = WebStart()
            ' 17 answers the zoom prompt; the tiles come from the server's tile URL and are placed
            ' as raster images.
            Dim CmdOut As String = RunSys(True, "", EiffelView & "PrjSlpTil" & vbLf & "17" & vbLf)
            Assert.Matches("\(\d\) Tiles Placed, Zoom 17", CmdOut)
            Assert.NotEmpty(AllOf(Of RasterImage)())
        End Using
    End Sub

    <Fact>
    Public Sub PrjGtfExpThenPrjGtfImp()
        Dim ZipFil As String = TmpFile("taltaza_gtfs.zip")
        ' A two-vertex polyline is added to PntDwg; ALL exports the two PNT inserts as stops and
        ' the polyline as a shape into the zip.
        Dim CmdOut As String = RunSys(True, PntDwg & vbLf & "LWPOLYLINE handle=2C v=448250,5411950 v=448400,5412100", "PrjGtfExp" & vbLf & ZipFil & vbLf & "ALL" & vbLf & vbLf)
        Assert.Contains("(2) Stops, (1) Shapes Exported", CmdOut)
        ' The second run opens a drawing without the points and imports the zip; the second import
        ' names a missing file and reports it.
        CmdOut = RunSys(True, "", "PrjGtfImp" & vbLf & ZipFil & vbLf & "PrjGtfImp" & vbLf & TmpFile("no_such_gtfs.zip") & vbLf)
        Assert.Contains("(2) Stops, (1) Shapes Imported", CmdOut)
        Assert.Contains("File Not Found", CmdOut)
        ' Vertex 1 of the shape comes back at easting 448400, the end of the exported polyline.
        Assert.Equal(448400.0, AllOf(Of Polyline)().Single.GetPoint3dAt(1).X, 2)
    End Sub

    <Fact>
    Public Sub PrjXmlFil()
        Dim XmlFil As String = TmpFile("taltaza_points.xml")
        ' * An alignment of a line and a quarter arc turning left
        Dim AliDwg As String = PntDwg & vbLf & "APPID name=DSMW_XDATA" & vbLf &
                               "LWPOLYLINE v=448250,5411950,0 v=448300,5411950,0.41421356 v=448350,5412000 x1001=DSMW_XDATA x1000=ALINAM¦MAIN x1000=BEGSTA¦100"
        ' The bulge 0.41421356 is tan(22.5°), a quarter of a 90° sweep, so the second segment is
        ' the quarter arc; the XData names the alignment MAIN with begin station 100.
        Dim CmdOut As String = RunSys(True, AliDwg, "PrjXmlFil" & vbLf & "@XmlFil=" & XmlFil & vbLf & "@XmlSys=LL84" & vbLf & "@BtnExp" & vbLf)
        Assert.Contains("(2) Points, (0) Surfaces, (1) Alignments Exported", CmdOut)
        ' EPSG 4326 is WGS 84 latitude and longitude, the code written for LL84.
        Assert.Contains("epsgCode=""4326""", File.ReadAllText(XmlFil))
        ' * Back into a drawing without points: the file's system is LL84
        CmdOut = RunSys(True, "", "PrjXmlFil" & vbLf & "@XmlFil=" & XmlFil & vbLf & "@XmlSys=" & vbLf & "@BtnImp" & vbLf)
        ' A blank XmlSys leaves the file's own system in force, reported as LL84.
        Assert.Contains("(2) Points, (0) Surfaces, (1) Alignments Imported, LL84", CmdOut)
        Assert.Equal(448250.0, AllOf(Of BlockReference)().First.Position.X, 3)
        Dim AliPly As Polyline = AllOf(Of Polyline)().Single
        Assert.Equal(448350.0, AliPly.GetPoint3dAt(2).X, 3)
        ' The arc comes back as the same bulge on segment 1, so the round trip keeps the curve.
        Assert.Equal(0.41421356, AliPly.GetBulgeAt(1), 4)
        Assert.Equal(100.0, Alignments.GetInfo("MAIN").BegSta)
    End Sub

    <Fact>
    Public Sub PrjExlPrc()
        Dim XlsFil As String = TmpFile("taltaza_coords.xlsx")
        Dim XlsSet As New DataSet, XlsTab As DataTable = XlsSet.Tables.Add("Coords")
        For Each ColNam As String In {"Name", "Lat", "Lon"}
            XlsTab.Columns.Add(ColNam)
        Next
        ' T2 has no latitude, so its row is skipped; T1 and T3 become points.
        XlsTab.Rows.Add("T1", "48.8584", "2.2945") : XlsTab.Rows.Add("T2", Nothing, "2.3") : XlsTab.Rows.Add("T3", "48.86", "2.30")
        DotNetSupp.GenDataTable.SaveXLSx(XlsSet, XlsFil, True)
        ' ColMap names sheet columns by header, Lon first and Lat second, with the third slot
        ' blank and Name last; a blank ShtNam leaves the sheet to the command.
        Dim CmdOut As String = RunSys(True, "", "PrjExlPrc" & vbLf & "@XlsFil=" & XlsFil & vbLf & "@ShtNam=" & vbLf & "@SrcSys=LL84" & vbLf & "@ColMap=Lon,Lat,,Name" & vbLf & "@BtnPrc" & vbLf)
        Assert.Contains("(2) Points Added, (1) Rows Skipped", CmdOut)
        Assert.Equal(2, AllOf(Of BlockReference)().Count)
    End Sub

    <Fact>
    Public Sub PrjExtOptThenPrjDwgHar()
        Dim DwgFol As String = TmpFile("taltaza_harvest")
        ' The folder is cleared first, so only this run's two drawings are harvested.
        If Directory.Exists(DwgFol) Then Directory.Delete(DwgFol, True)
        Directory.CreateDirectory(Path.Combine(DwgFol, "sub"))
        File.WriteAllText(Path.Combine(DwgFol, "a.dwg"), "HEADER CGEOCS=UTM84-31N" & vbLf)
        File.WriteAllText(Path.Combine(DwgFol, "sub", "b.dwg"), "LINE start=0,0,0 end=1,1,0" & vbLf)
        ' Yes takes in subfolders, so sub\b.dwg is found too.
        Dim CmdOut As String = RunSys(False, "", "PrjExtOpt" & vbLf & DwgFol & vbLf & "Yes" & vbLf)
        Assert.Contains("External Drawings: " & DwgFol & " (With Subfolders)", CmdOut)
        Dim CsvFil As String = TmpFile("taltaza_harvest.csv")
        File.Delete(CsvFil)
        ' BtnRun harvests the folder that PrjExtOpt stored, and @file answers the save dialog
        ' before BtnSav.
        CmdOut = RunSys(False, "", "PrjDwgHar" & vbLf & "@BtnRun" & vbLf & "@file=" & CsvFil & vbLf & "@BtnSav" & vbLf)
        Assert.Contains("(2) Drawings Harvested", CmdOut)
        Dim CsvLin As String() = File.ReadAllLines(CsvFil)
        Assert.StartsWith("""a.dwg"",""UTM84-31N"",""[UTM84-31N/32631]", CsvLin(1))
        Assert.StartsWith("""sub", CsvLin(2))
        Assert.Contains(""""",""""", CsvLin(2))
    End Sub

    <Fact>
    Public Sub PrjFndSys()
        ' The check is only that the command runs and prints no error.
        Dim CmdOut As String = RunSys(False, "", "PrjFndSys" & vbLf)
        Assert.DoesNotContain("Error", CmdOut)
        Assert.DoesNotContain("Unknown command", CmdOut)
    End Sub

    <Fact>
    Public Sub PrjCurTrk()
        ' PrjCurTrk opens a palette, and the pick inside PrjGeoInv moves the tracked position
        ' before the cancel.
        RunSys(True, "", "PrjCurTrk" & vbLf & "PrjGeoInv" & vbLf & "448250,5411950" & vbLf & "*CANCEL*" & vbLf)
        ' The palette is found through its GeoCrd control across all open forms; Single fails on
        ' none or on more than one.
        Dim PalFrm As List(Of System.Windows.Forms.Control) = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).SelectMany(Function(F) F.Controls.Find("GeoCrd", True)).ToList
        Assert.StartsWith("48.85", PalFrm.Single.Text)
        Assert.Contains("2.29", PalFrm.Single.Text)
        ' * It follows the cursor of a drawing opened next, one zone east
        SpineRun.OpenRun("HEADER CGEOCS=UTM84-32N INSUNITS=6", "PrjGeoInv" & vbLf & "448250,5411950" & vbLf & "*CANCEL*" & vbLf)
        ' The same grid coordinates in zone 32N lie 6° further east, the width of a UTM zone, so
        ' the longitude reads 8.29 instead of 2.29.
        Assert.Contains(", 8.29", PalFrm.Single.Text)
    End Sub

    <Fact>
    Public Sub PrjGpsTrk()
        Dim NmeFil As String = TmpFile("taltaza_gps.nmea")
        ' * A sentence with a wrong checksum, one without a fix, then the tower at 35 m
        File.WriteAllLines(NmeFil, {"$GPGGA,120000,4851.000,N,00217.000,E,1,08,1.0,10.0,M,,M,,*00",
                                    "$GPGGA,120001,,,,,0,00,,,M,,M,,", "$GPGGA,120002,4851.504,N,00217.670,E,1,08,1.0,35.0,M,46.9,M,,"})
        ' An NMEA position is ddmm.mmm, so 4851.504 gives 48 + 51.504/60 = 48.8584 N and 00217.670
        ' gives 2 + 17.670/60 = 2.2945 E; the mark at 35 shows the bad-checksum sentence and the
        ' fix-quality 0 sentence were not used.
        Using GpsRcv As GpsReceiver = GpsReceiver.Start(NmeFil)
            Dim CmdOut As String = RunSys(True, "", "PrjGpsTrk" & vbLf & "@PrtNam=127.0.0.1:" & GpsRcv.Port & vbLf & "@BtnCon" & vbLf & "@BtnMrk" & vbLf & "@BtnCon" & vbLf)
            Assert.Contains("GPS Connected: 127.0.0.1:", CmdOut)
            Assert.Matches("GPS Position Marked: 4482\d\d\.\d+,54119\d\d\.\d+,35", CmdOut)
            ' The fix's altitude of 35 m becomes the Z of the last GPS position kept in
            ' AppSupport.
            Assert.Equal(35.0, AppSupport.AppLstGps.Z)
            Assert.Single(AllOf(Of GeoPositionMarker)())
            ' * LGP answers a point prompt with the last fix
            Assert.Matches("First Point: 4482\d\d\.\d+,54119\d\d\.\d+,35", RunSys(True, "", "PrjGeoInv" & vbLf & "'LGP" & vbLf & "*CANCEL*" & vbLf))
        End Using
    End Sub

End Class
