Imports System.Globalization
Imports System.Xml
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' A map file: ESRI shapefile (header bounds, record count from the .shx index), GPX (waypoints
''' and track and route points) or KML (coordinates). Count is the number of features; Import without
''' HdrOnl reads the features too, and Export writes them.
''' </summary>
Public Class MapFile

    ''' <summary>
    ''' Import sets this from the .shp header bounds, or from every point found in a GPX or KML
    ''' file; when a GPX or KML file yields no points it keeps its earlier value.
    ''' </summary>
    Public Property Extents As Extents3d
    ''' <summary>
    ''' For a shapefile this comes from the .shx size; for GPX and KML it counts wpt, trk, rte and
    ''' Placemark elements. Import adds to it with += rather than resetting it, and the callers
    ''' shown build a new MapFile for each read.
    ''' </summary>
    Public Property Count As UInteger
    ''' <summary>The features Import reads (unless header only) or Export writes; GPX and KML in longitude, latitude</summary>
    Public Property Features As New List(Of Feature)

    ''' <summary>A feature: its name, kind (shape type code 1 point, 3 line, 5 polygon) and parts (lines or rings)</summary>
    Public Class Feature
        Public Property Name As String = ""
        ''' <summary>
        ''' A new Feature is a line unless a reader sets another kind.
        ''' </summary>
        Public Property Kind As Integer = 3
        Public Property Parts As New List(Of List(Of Point3d))
    End Class

    ''' <summary>Read a map file's feature count and bounds</summary>
    Public Sub Import(FilNam As String, HdrOnl As Boolean)
        ' The extension is compared in upper case, so ".shp" and ".SHP" both match. Any other
        ' extension leaves the object unchanged.
        Select Case IO.Path.GetExtension(FilNam).ToUpper
            Case ".SHP"
                Using ShpBin As New IO.BinaryReader(IO.File.OpenRead(FilNam))
                    ' * Bounding box of the main header at byte 36: Xmin, Ymin, Xmax, Ymax, Zmin, Zmax
                    ShpBin.BaseStream.Seek(36, IO.SeekOrigin.Begin)
                    ' BinaryReader reads little-endian doubles, and the shapefile main header
                    ' stores its bounds that way. The six reads follow the byte-36 order, so
                    ' swapping any two of them mixes up the axes.
                    Dim MinX As Double = ShpBin.ReadDouble, MinY As Double = ShpBin.ReadDouble
                    Dim MaxX As Double = ShpBin.ReadDouble, MaxY As Double = ShpBin.ReadDouble
                    Dim MinZ As Double = ShpBin.ReadDouble, MaxZ As Double = ShpBin.ReadDouble
                    Extents = New Extents3d(New Point3d(MinX, MinY, MinZ), New Point3d(MaxX, MaxY, MaxZ))
                End Using
                ' * The index holds a 100 byte header and 8 bytes per record
                Dim ShxFil As String = IO.Path.ChangeExtension(FilNam, ".shx")
                ' Integer division drops a partial record. For example, a 300 byte index gives
                ' (300 - 100) \ 8 = 25 records. Without a .shx file, Count stays as it was.
                If IO.File.Exists(ShxFil) Then Count = CUInt((New IO.FileInfo(ShxFil).Length - 100) \ 8)
                If Not HdrOnl Then
                    Using ShpFil As New ShapeFile
                        ShpFil.Open(FilNam)
                        ' * Point, polyline or polygon, whatever the Z or M variant
                        Dim ShpKnd As Integer = ShpFil.FileCode Mod 10
                        ' This loop runs over the reader's own record count, not over the Count
                        ' taken from the .shx size.
                        For RecIdx As Integer = 0 To ShpFil.Count - 1
                            Dim NewFea As New Feature With {.Kind = ShpKnd}
                            ' A point record holds one position, so it is wrapped as a one-point
                            ' part. The other kinds bring their parts from ReadPoints.
                            If ShpKnd = 1 Then
                                NewFea.Parts.Add(New List(Of Point3d) From {ShpFil.ReadPoint(RecIdx)})
                            Else
                                NewFea.Parts = ShpFil.ReadPoints(RecIdx)
                            End If
                            Features.Add(NewFea)
                        Next
                    End Using
                End If
            Case ".GPX", ".KML"
                Dim MapDoc As New XmlDocument
                ' With no resolver, Load does not fetch external DTDs or entities that the
                ' document refers to.
                MapDoc.XmlResolver = Nothing
                MapDoc.Load(FilNam)
                Dim PntLst As New List(Of Point3d)
                ' "*" returns every element in document order, in any namespace. Matching on
                ' LocalName lets prefixed and default-namespace files behave alike.
                For Each MapNod As XmlNode In MapDoc.GetElementsByTagName("*")
                    Select Case MapNod.LocalName
                        Case "wpt", "trkpt", "rtept"
                            ' Only waypoints count as features here. Track and route points only
                            ' widen the bounds.
                            If MapNod.LocalName = "wpt" Then Count += 1UI
                            ' X holds longitude and Y holds latitude. A point without a lon or lat
                            ' attribute throws here, because Attributes returns Nothing for it.
                            PntLst.Add(New Point3d(Double.Parse(MapNod.Attributes("lon").Value, CultureInfo.InvariantCulture),
                                                   Double.Parse(MapNod.Attributes("lat").Value, CultureInfo.InvariantCulture), 0))
                        Case "trk", "rte", "Placemark"
                            Count += 1UI
                        Case "coordinates"
                            ' Tuples are separated by any whitespace and their values by commas.
                            ' For example, "10.5,45.2,100 10.6,45.3" gives (10.5, 45.2, 100) and
                            ' (10.6, 45.3, 0).
                            For Each CrdTxt As String In MapNod.InnerText.Split(New Char() {" "c, ControlChars.Lf, ControlChars.Cr, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                                Dim CrdVal() As String = CrdTxt.Split(","c)
                                PntLst.Add(New Point3d(Double.Parse(CrdVal(0), CultureInfo.InvariantCulture),
                                                       Double.Parse(CrdVal(1), CultureInfo.InvariantCulture),
                                                       If(CrdVal.Length > 2, Double.Parse(CrdVal(2), CultureInfo.InvariantCulture), 0)))
                            Next
                    End Select
                Next
                ' The bounds cover every parsed point, including track points that belong to no
                ' counted feature.
                If PntLst.Count > 0 Then Extents = SupExtPoint3d.Extents(PntLst)
                ' The features need a second walk over the same loaded document. HdrOnl skips that
                ' walk, and the dialog uses it just to show the count.
                If Not HdrOnl Then ReadFeatures(MapDoc)
        End Select
    End Sub

    ''' <summary>
    ''' The features of a GPX (waypoints; track segments and routes as lines) or KML document
    ''' (placemark points, line strings and polygons, outer ring first)
    ''' </summary>
    Private Sub ReadFeatures(MapDoc As XmlDocument)
        ' Features are added in document order, so export writes them in the order the file listed
        ' them.
        For Each MapNod As XmlNode In MapDoc.GetElementsByTagName("*")
            Select Case MapNod.LocalName
                Case "wpt"
                    Dim NewFea As New Feature With {.Kind = 1, .Name = ChildText(MapNod, "name")}
                    NewFea.Parts.Add(New List(Of Point3d) From {GpxPoint(MapNod)})
                    Features.Add(NewFea)
                ' Each track segment becomes its own line named after its parent trk. A trk with
                ' two trkseg therefore adds two features, while Count counted it once.
                Case "trkseg", "rte"
                    Dim NewFea As New Feature With {.Kind = 3, .Name = ChildText(If(MapNod.LocalName = "rte", MapNod, MapNod.ParentNode), "name")}
                    NewFea.Parts.Add(New List(Of Point3d))
                    For Each PntNod As XmlNode In MapNod.ChildNodes
                        ' Only direct children are read, so points nested deeper in a segment or
                        ' route are not picked up.
                        If PntNod.LocalName = "trkpt" OrElse PntNod.LocalName = "rtept" Then NewFea.Parts(0).Add(GpxPoint(PntNod))
                    Next
                    Features.Add(NewFea)
                ' Each geometry inside a MultiGeometry becomes a separate feature, and all of them
                ' take the enclosing Placemark's name.
                Case "Point", "LineString", "Polygon"
                    ' * The placemark above names the feature
                    Dim PlcNod As XmlNode = MapNod.ParentNode
                    ' The walk climbs through any MultiGeometry to the Placemark. With no
                    ' Placemark above it, the walk passes the document node and ends at Nothing,
                    ' so the name stays empty.
                    Do While PlcNod IsNot Nothing AndAlso PlcNod.LocalName <> "Placemark"
                        PlcNod = PlcNod.ParentNode
                    Loop
                    Dim NewFea As New Feature With {.Kind = If(MapNod.LocalName = "Point", 1, If(MapNod.LocalName = "Polygon", 5, 3)),
                                                    .Name = If(PlcNod Is Nothing, "", ChildText(PlcNod, "name"))}
                    ' Every descendant coordinates element adds one part in document order. A
                    ' Polygon whose outer boundary comes before its inner ones therefore lists the
                    ' outer ring first.
                    For Each CrdNod As XmlNode In CType(MapNod, XmlElement).GetElementsByTagName("*")
                        If CrdNod.LocalName = "coordinates" Then NewFea.Parts.Add(KmlPoints(CrdNod.InnerText))
                    Next
                    ' A geometry with no coordinates element is dropped. Empty coordinates text
                    ' still adds an empty part.
                    If NewFea.Parts.Count > 0 Then Features.Add(NewFea)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Returns the trimmed text of the first direct child with that local name, or "" when there is
    ''' none. Deeper descendants are not searched.
    ''' </summary>
    Private Shared Function ChildText(MapNod As XmlNode, ChdNam As String) As String
        For Each ChdNod As XmlNode In MapNod.ChildNodes
            If ChdNod.LocalName = ChdNam Then Return ChdNod.InnerText.Trim
        Next
        Return ""
    End Function

    Private Shared Function GpxPoint(PntNod As XmlNode) As Point3d
        ' A missing ele gives a height of 0.
        Dim EleTxt As String = ChildText(PntNod, "ele")
        Return New Point3d(Double.Parse(PntNod.Attributes("lon").Value, CultureInfo.InvariantCulture),
                           Double.Parse(PntNod.Attributes("lat").Value, CultureInfo.InvariantCulture),
                           If(EleTxt = "", 0, Double.Parse(EleTxt, CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Parses coordinates the same way Import does for the bounds. A tuple with a single value
    ''' throws, because CrdVal(1) does not exist.
    ''' </summary>
    Private Shared Function KmlPoints(CrdTxt As String) As List(Of Point3d)
        KmlPoints = New List(Of Point3d)
        For Each TupTxt As String In CrdTxt.Split(New Char() {" "c, ControlChars.Lf, ControlChars.Cr, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim CrdVal() As String = TupTxt.Split(","c)
            KmlPoints.Add(New Point3d(Double.Parse(CrdVal(0), CultureInfo.InvariantCulture),
                                      Double.Parse(CrdVal(1), CultureInfo.InvariantCulture),
                                      If(CrdVal.Length > 2, Double.Parse(CrdVal(2), CultureInfo.InvariantCulture), 0)))
        Next
    End Function

    ''' <summary>
    ''' Write the features as a shapefile (one shape type: points when all features are points,
    ''' polygons when all are polygons, else lines, leaving points out; the feature name in a
    ''' NAME field; a .prj when PrjWkt is given), a GPX file (waypoints, then tracks) or a KML
    ''' file (placemarks). Return the number of features written.
    ''' </summary>
    Public Function Export(FilNam As String, PrjWkt As String) As Integer
        Select Case IO.Path.GetExtension(FilNam).ToUpper
            Case ".SHP"
                ' The shape type defaults to lines and is narrowed only when every feature agrees.
                ' With an empty Features list both All checks are true, so 5 wins.
                Dim ShpKnd As Integer = 3
                If Features.All(Function(CurFea) CurFea.Kind = 1) Then ShpKnd = 1
                If Features.All(Function(CurFea) CurFea.Kind = 5) Then ShpKnd = 5
                Using ShpFil As New ShapeFile
                    ' Adding 10 gives 11, 13 or 15, the Z shape type codes, so point heights are
                    ' kept.
                    ShpFil.Create(FilNam, ShpKnd + 10)
                    ShpFil.AddFields(New List(Of GenDataTable.DataField) From {New GenDataTable.DataField("NAME", "C", 64, 0)})
                    For Each CurFea As Feature In Features
                        If ShpKnd = 1 Then
                            ' A point shape takes only the first point of the first part.
                            ShpFil.WritePoint(CurFea.Parts(0)(0))
                        ElseIf CurFea.Kind = 1 Then
                            ' In a line or polygon file, point features are left out and are not
                            ' counted in the result.
                            Continue For
                        ElseIf ShpKnd = 3 AndAlso CurFea.Kind = 5 Then
                            ' * Polygon rings as closed lines
                            ShpFil.WritePoints(CurFea.Parts.Select(Function(PrtPts) PrtPts.Concat({PrtPts(0)}).ToList).ToList)
                        Else
                            ShpFil.WritePoints(CurFea.Parts)
                        End If
                        ' One data record follows each shape written, so skipped point features
                        ' have neither a shape nor a record.
                        ShpFil.WriteData(New Dictionary(Of String, String) From {{"NAME", CurFea.Name}})
                        ' Export is the function's own result variable, so the count goes up only
                        ' for features actually written.
                        Export += 1
                    Next
                End Using
                ' The .prj file sits beside the .shp file with the same base name.
                If Not String.IsNullOrEmpty(PrjWkt) Then IO.File.WriteAllText(IO.Path.ChangeExtension(FilNam, ".prj"), PrjWkt)
            Case ".GPX"
                Using XmlOut As XmlWriter = XmlWriter.Create(FilNam, New XmlWriterSettings With {.Indent = True})
                    ' Elements written later without a namespace stay in this default namespace.
                    XmlOut.WriteStartElement("gpx", "http://www.topografix.com/GPX/1/1")
                    XmlOut.WriteAttributeString("version", "1.1")
                    XmlOut.WriteAttributeString("creator", "TaltaZa")
                    ' * Waypoints come before tracks in a GPX file
                    For Each CurFea As Feature In Features.Where(Function(WptFea) WptFea.Kind = 1)
                        GpxWrite(XmlOut, "wpt", CurFea.Parts(0)(0), CurFea.Name)
                        Export += 1
                    Next
                    ' Every feature that is not a point becomes a track, and each of its parts
                    ' becomes a trkseg. A polygon ring of 4 points is written as 5 trkpt, because
                    ' its first point is repeated.
                    For Each CurFea As Feature In Features.Where(Function(TrkFea) TrkFea.Kind <> 1)
                        XmlOut.WriteStartElement("trk")
                        XmlOut.WriteElementString("name", CurFea.Name)
                        For Each PrtPts As List(Of Point3d) In CurFea.Parts
                            XmlOut.WriteStartElement("trkseg")
                            For Each CurPnt As Point3d In If(CurFea.Kind = 5, PrtPts.Concat({PrtPts(0)}), PrtPts)
                                ' Passing Nothing for the name writes trkpt without a name
                                ' element.
                                GpxWrite(XmlOut, "trkpt", CurPnt, Nothing)
                            Next
                            XmlOut.WriteEndElement()
                        Next
                        XmlOut.WriteEndElement()
                        Export += 1
                    Next
                    XmlOut.WriteEndElement()
                End Using
            Case ".KML"
                Using XmlOut As XmlWriter = XmlWriter.Create(FilNam, New XmlWriterSettings With {.Indent = True})
                    XmlOut.WriteStartElement("kml", "http://www.opengis.net/kml/2.2")
                    XmlOut.WriteStartElement("Document")
                    For Each CurFea As Feature In Features
                        XmlOut.WriteStartElement("Placemark")
                        XmlOut.WriteElementString("name", CurFea.Name)
                        ' A feature with several parts is wrapped in MultiGeometry. A polygon with
                        ' two rings is therefore written as two Polygons, each with only an outer
                        ' boundary.
                        If CurFea.Parts.Count > 1 Then XmlOut.WriteStartElement("MultiGeometry")
                        For Each PrtPts As List(Of Point3d) In CurFea.Parts
                            Select Case CurFea.Kind
                                Case 1
                                    XmlOut.WriteStartElement("Point")
                                    XmlOut.WriteElementString("coordinates", KmlText(PrtPts))
                                Case 5
                                    ' * A ring's last point repeats its first
                                    XmlOut.WriteStartElement("Polygon")
                                    XmlOut.WriteStartElement("outerBoundaryIs")
                                    XmlOut.WriteStartElement("LinearRing")
                                    XmlOut.WriteElementString("coordinates", KmlText(PrtPts.Concat({PrtPts(0)}).ToList))
                                    ' These two calls close LinearRing and outerBoundaryIs. The
                                    ' Polygon element itself is closed after the Select.
                                    XmlOut.WriteEndElement() : XmlOut.WriteEndElement()
                                Case Else
                                    XmlOut.WriteStartElement("LineString")
                                    XmlOut.WriteElementString("coordinates", KmlText(PrtPts))
                            End Select
                            XmlOut.WriteEndElement()
                        Next
                        ' The same Parts.Count test opens and closes MultiGeometry, so the start
                        ' and end elements stay balanced.
                        If CurFea.Parts.Count > 1 Then XmlOut.WriteEndElement()
                        XmlOut.WriteEndElement()
                        Export += 1
                    Next
                    ' These two calls close Document first, then kml, which is the reverse of the
                    ' order they were opened in.
                    XmlOut.WriteEndElement()
                    XmlOut.WriteEndElement()
                End Using
        End Select
    End Function

    Private Shared Sub GpxWrite(XmlOut As XmlWriter, EleNam As String, CurPnt As Point3d, PntNam As String)
        XmlOut.WriteStartElement(EleNam)
        ' Latitude is Y and longitude is X, matching how Import builds points. The "R" format
        ' gives text that parses back to the same double.
        XmlOut.WriteAttributeString("lat", CurPnt.Y.ToString("R", CultureInfo.InvariantCulture))
        XmlOut.WriteAttributeString("lon", CurPnt.X.ToString("R", CultureInfo.InvariantCulture))
        ' ele is always written, with 0 when the point has no height.
        XmlOut.WriteElementString("ele", CurPnt.Z.ToString("R", CultureInfo.InvariantCulture))
        If PntNam IsNot Nothing Then XmlOut.WriteElementString("name", PntNam)
        XmlOut.WriteEndElement()
    End Sub

    Private Shared Function KmlText(PntLst As List(Of Point3d)) As String
        ' Each point becomes "x,y,z" and the points are joined by spaces. For example, (10.5,
        ' 45.2, 0) gives "10.5,45.2,0", the same layout that KmlPoints reads back.
        Return String.Join(" ", PntLst.Select(Function(CurPnt) CurPnt.X.ToString("R", CultureInfo.InvariantCulture) & "," &
                                                              CurPnt.Y.ToString("R", CultureInfo.InvariantCulture) & "," &
                                                              CurPnt.Z.ToString("R", CultureInfo.InvariantCulture)))
    End Function

End Class
