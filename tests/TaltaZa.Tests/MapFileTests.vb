Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' MapFilExp and MapFilImp: drawing objects written to GIS files and read back into the drawing.
''' </summary>
Public Class MapFileTests

    ''' <summary>A closed lot at elevation 100, a tree point and a sloped road, in Texas Central (US feet)</summary>
    Private Const MapDwg As String =
        "HEADER CGEOCS=TX83-CF" & vbLf &
        "LWPOLYLINE v=3115000,10071000 v=3116000,10071000 v=3116000,10072000 closed=1 elevation=100 layer=LOTS" & vbLf &
        "POINT position=3115500,10071500,12.5 layer=TREES" & vbLf &
        "LINE start=3115000,10071000,0 end=3115200,10071300,5 layer=ROADS" & vbLf

    Private Shared Function MapFol() As String
        MapFol = Path.Combine(Path.GetTempPath, "taltaza_mapfile")
        If Directory.Exists(MapFol) Then Directory.Delete(MapFol, True)
        Directory.CreateDirectory(MapFol)
        File.WriteAllText(Path.Combine(MapFol, "map.dwg"), MapDwg)
        SpineRun.LoadTaltaZa()
        HostRun.Run("OPEN " & Path.Combine(MapFol, "map.dwg"))
    End Function

    Private Shared Function ExportLines(FilTyp As String, FilNam As String) As String
        Return "MapFilExp" & vbLf & "@LayLst=LOTS" & vbLf & "@LayLst=TREES" & vbLf & "@LayLst=ROADS" & vbLf &
               "@FilTyp=" & FilTyp & vbLf & "@FilNam=" & FilNam & vbLf & "@Accept" & vbLf
    End Function

    <Fact>
    Public Sub MapExportedAsKmlAndImportedBack()
        Dim KmlFil As String = Path.Combine(MapFol(), "out.kml")
        Dim ExpOut As String = HostRun.Run(ExportLines("Google Earth (*.kml)", KmlFil))
        Assert.Contains("DS> 3 Objects Exported", ExpOut)
        ' * Longitude, latitude near Austin: the lot as a polygon whose ring closes on its first point
        Dim KmlTxt As String = File.ReadAllText(KmlFil)
        Assert.Matches("<Polygon>\s*<outerBoundaryIs>\s*<LinearRing>\s*<coordinates>(-97\.740\d+,30\.268\d+),100 .* \1,100</coordinates>", KmlTxt)
        Assert.Matches("<name>TREES</name>\s*<Point>\s*<coordinates>-97\.73\d+,30\.27\d+,12\.5</coordinates>", KmlTxt)
        Assert.Contains("<LineString>", KmlTxt)
        ' * Back in the drawing system on one layer: a closed polyline, a point, a 3D polyline
        Dim ImpOut As String = HostRun.Run("MapFilImp" & vbLf & "@FilNam=" & KmlFil & vbLf & "@LayNam=BACK" & vbLf & "@Accept" & vbLf)
        Assert.Contains("DS> 3 Objects Imported", ImpOut)
        Dim DmpOut As String = HostRun.Run("DUMP")
        Dim LotLin As String = Regex.Match(DmpOut, "LWPOLYLINE [^\n]*layer=BACK[^\n]*").Value
        Assert.Contains("closed=1 elevation=100", LotLin)
        Dim VtxLst As List(Of Double()) = Regex.Matches(LotLin, "v=([\d.]+),([\d.]+)").Cast(Of Match).
            Select(Function(M) {Double.Parse(M.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), Double.Parse(M.Groups(2).Value, Globalization.CultureInfo.InvariantCulture)}).ToList
        Assert.Equal(3, VtxLst.Count)
        Assert.InRange(VtxLst(2)(0), 3115999.9, 3116000.1)
        Assert.InRange(VtxLst(2)(1), 10071999.9, 10072000.1)
        Assert.Matches("POINT [^\n]*layer=BACK position=3115499\.9\d*,10071500\.0\d*,12\.5", DmpOut)
        Assert.Matches("POLYLINE3D [^\n]*layer=BACK v=[\d.]+,[\d.]+,0 v=3115199\.9\d*,10071300\.0\d*,5", DmpOut)
    End Sub

    <Fact>
    Public Sub ShapefileTakesOneShapeTypeInDrawingCoordinates()
        Dim ShpFil As String = Path.Combine(MapFol(), "mixed.shp")
        ' * Points and lines together make a line file: the point is left out, the lot is a closed line
        Dim ExpOut As String = HostRun.Run(ExportLines("ESRI Shapefile (*.shp)", ShpFil))
        Assert.Contains("DS> 2 Objects Exported", ExpOut)
        Assert.Contains("Texas", File.ReadAllText(Path.ChangeExtension(ShpFil, ".prj")), StringComparison.OrdinalIgnoreCase)
        Dim ImpOut As String = HostRun.Run("MapFilImp" & vbLf & "@FilNam=" & ShpFil & vbLf & "@Accept" & vbLf)
        Assert.Contains("DS> 2 Objects Imported", ImpOut)
        Dim DmpOut As String = HostRun.Run("DUMP")
        Assert.Contains("layer=mixed closed=1 elevation=100 v=3115000,10071000 v=3116000,10071000 v=3116000,10072000", DmpOut)
        Assert.Contains("layer=mixed v=3115000,10071000,0 v=3115200,10071300,5", DmpOut)
    End Sub

End Class
