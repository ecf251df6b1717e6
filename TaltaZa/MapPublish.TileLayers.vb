' Builds the tile-layer choices for a Leaflet map and turns a chosen layer key into a JavaScript
' L.tileLayer snippet with its zoom limits. It also keeps the form's allowed zoom range in step
' with the background and the ticked overlays. BuildAllLayers fills the lists whose entries
' GetTileLayer looks up by exact string. UpdateCheck intersects the ranges of those layers into
' the form fields MinZom and MaxZom, which UpdateRange then displays and applies, so UpdateCheck
' has to run before UpdateRange. LoadFile restores the block-to-image grid from a text file, and
' MultiFaces and MultiLines write projected geometry as KML, Leaflet or Google Maps markup
' depending on which output option is checked.
Imports System.IO
Imports System.Text
Imports System.Globalization

Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports DotNetSupp
Imports DotNetSupp.GenFormat
Imports DotNetSupp.GenFileSystem
Imports DotNetSupp.GenRegistry
Imports DotNetSupp.GenColor
Imports DotNetSupp.GenBoolean

Partial Public Class MapPublish
    Inherits System.Windows.Forms.Form

#Region "Leaflet Code"
    ''' <summary>
    ''' Each key added here must match a Case label in GetTileLayer character for character, because
    ''' the selected text is passed to it unchanged. "&lt;None&gt;" has no Case, so it yields an
    ''' empty URL with the default range of 1 to 19.
    ''' </summary>
    Private Sub BuildAllLayers() 'Build the list of possible layers
        Me.LeaBak.Items.Add("<None>")
        Me.LeaBak.Items.Add("Esri.NatGeoWorldMap")
        Me.LeaBak.Items.Add("Esri.WorldStreetMap")
        Me.LeaBak.Items.Add("Esri.WorldTopoMap")
        Me.LeaBak.Items.Add("Esri.WorldImagery")
        Me.LeaBak.Items.Add("OpenStreetMap.Color")
        Me.LeaBak.Items.Add("OpenStreetMap.Gray")
        Me.LeaBak.Items.Add("OpenStreetMap.Topo")
        Me.LeaBak.Items.Add("Stamen.Terrain")
        Me.LeaBak.Items.Add("Stamen.Toner")
        Me.LeaBak.Items.Add("Stamen.Watercolor")
        Me.LeaBak.Items.Add("Thunderforest.Landscape")
        Me.LeaBak.Items.Add("Thunderforest.Transport")

        ' Each overlay row holds three cells: the tick box in column 0, which UpdateCheck reads,
        ' the layer key in column 1, and a description. All rows start unticked.
        Me.LeaOvl.Rows.Add(New Object() {False, "OpenMapSurfer.AdminBounds", "Municipal boundaries such as city limits, county lines, etc."})
        Me.LeaOvl.Rows.Add(New Object() {False, "Stamen.TonerHybrid", "Road in black with road (and city) names with white outline"})
        Me.LeaOvl.Rows.Add(New Object() {False, "Stamen.TonerLabels", "Road (and city) names in black text with white outline"})
        Me.LeaOvl.Rows.Add(New Object() {False, "Stamen.TonerLines", "Roads in black with white outline"})
    End Sub

    ''' <summary>
    ''' Keys that match no Case, "&lt;None&gt;" among them, keep the empty URL and empty attribution
    ''' and the default range of 1 to 19.
    ''' </summary>
    Private Function GetTileLayer(KeyNam As String) As OverlayData
        Dim RetVal As OverlayData = Nothing
        Dim UrlTil As String = ""
        Dim TilAtt As String = ""
        ' These defaults apply to every case that sets no range of its own. For example,
        ' Esri.WorldImagery and both Thunderforest layers end up with 1 to 19.
        Dim ZomMin As Integer = 1
        Dim ZomMax As Integer = 19

        Select Case KeyNam
            Case "Esri.NatGeoWorldMap"
                ' {z}, {y} and {x} are Leaflet URL placeholders, and {s} below is the subdomain
                ' placeholder. The Esri services take the row {y} before the column {x}, while the
                ' other servers use {x} then {y}.
                UrlTil = "http://server.arcgisonline.com/ArcGIS/rest/services/NatGeo_World_Map/MapServer/tile/{z}/{y}/{x}"
                ' TilAtt is inserted verbatim after "attribution: " in the JavaScript, so it has
                ' to carry its own single quotes and HTML entities.
                TilAtt = "'Tiles &copy; Esri &mdash; National Geographic, Esri, DeLorme, NAVTEQ, UNEP-WCMC, USGS, NASA, ESA, METI, NRCAN, GEBCO, NOAA, iPC'"
                ZomMin = 1 : ZomMax = 16
            Case "Esri.WorldImagery"
                UrlTil = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Imagery/MapServer/tile/{z}/{y}/{x}"
                TilAtt = "'Tiles &copy; Esri &mdash; Source: Esri, i-cubed, USDA, USGS, AEX, GeoEye, Getmapping, Aerogrid, IGN, IGP, UPR-EGP, and the GIS User Community'"
            Case "Esri.WorldStreetMap"
                UrlTil = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Street_Map/MapServer/tile/{z}/{y}/{x}"
                TilAtt = "'Tiles &copy; Esri &mdash; Source: Esri, DeLorme, NAVTEQ, USGS, Intermap, iPC, NRCAN, Esri Japan, METI, Esri China (Hong Kong), Esri (Thailand), TomTom, 2012'"
            Case "Esri.WorldTopoMap"
                UrlTil = "http://server.arcgisonline.com/ArcGIS/rest/services/World_Topo_Map/MapServer/tile/{z}/{y}/{x}"
                TilAtt = "'Tiles &copy; Esri &mdash; Esri, DeLorme, NAVTEQ, TomTom, Intermap, iPC, USGS, FAO, NPS, NRCAN, GeoBase, Kadaster NL, Ordnance Survey, Esri Japan, METI, Esri China (Hong Kong), and the GIS User Community'"
            Case "OpenMapSurfer.AdminBounds"
                UrlTil = "http://openmapsurfer.uni-hd.de/tiles/adminb/x={x}&y={y}&z={z}"
                TilAtt = "'Imagery from <a href=""http://giscience.uni-hd.de/"">GIScience Research Group @ University of Heidelberg</a> &mdash; Map data &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>'"
                ZomMin = 0 : ZomMax = 19
            Case "OpenStreetMap.Color"
                UrlTil = "http://{s}.tile.openstreetmap.org/{z}/{x}/{y}.png"
                TilAtt = "'&copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a> contributors'"
            Case "OpenStreetMap.Gray"
                UrlTil = "http://{s}.tiles.wmflabs.org/bw-mapnik/{z}/{x}/{y}.png"
                TilAtt = "'&copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a> contributors'"
            Case "OpenStreetMap.Topo"
                UrlTil = "http://{s}.tile.opentopomap.org/{z}/{x}/{y}.png"
                TilAtt = "'&copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a> contributors'"
                ZomMin = 4 : ZomMax = 17
            Case "Stamen.Terrain"
                UrlTil = "http://{s}.tile.stamen.com/terrain/{z}/{x}/{y}.png"
                ' This literal closes the attribution quote and then adds a subdomains option. For
                ' the Stamen layers this text therefore also tells Leaflet which letters to put in
                ' {s}.
                TilAtt = "'Map tiles by <a href=""http://stamen.com"">Stamen Design</a>, <a href=""http://creativecommons.org/licenses/by/3.0"">CC BY 3.0</a> &mdash; Map data &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>', subdomains: '" & "abcd'"
                ZomMin = 4 : ZomMax = 18
            Case "Stamen.Toner"
                UrlTil = "http://{s}.tile.stamen.com/toner/{z}/{x}/{y}.png"
                TilAtt = "'Map tiles by <a href=""http://stamen.com"">Stamen Design</a>, <a href=""http://creativecommons.org/licenses/by/3.0"">CC BY 3.0</a> &mdash; Map data &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>', subdomains: '" & "abcd'"
                ZomMin = 0 : ZomMax = 20
            Case "Stamen.TonerHybrid"
                UrlTil = "http://{s}.tile.stamen.com/toner-hybrid/{z}/{x}/{y}.png"
                TilAtt = "'Map tiles by <a href=""http://stamen.com"">Stamen Design</a>, <a href=""http://creativecommons.org/licenses/by/3.0"">CC BY 3.0</a> &mdash; Map data &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>', subdomains: '" & "abcd'"
                ZomMin = 0 : ZomMax = 20
            Case "Stamen.TonerLines"
                UrlTil = "http://{s}.tile.stamen.com/toner-lines/{z}/{x}/{y}.png"
                TilAtt = "'Map tiles by <a href=""http://stamen.com"">Stamen Design</a>, <a href=""http://creativecommons.org/licenses/by/3.0"">CC BY 3.0</a> &mdash; Map data &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>', subdomains: '" & "abcd'"
                ZomMin = 0 : ZomMax = 20
            Case "Stamen.TonerLabels"
                UrlTil = "http://{s}.tile.stamen.com/toner-labels/{z}/{x}/{y}.png"
                TilAtt = "'Map tiles by <a href=""http://stamen.com"">Stamen Design</a>, <a href=""http://creativecommons.org/licenses/by/3.0"">CC BY 3.0</a> &mdash; Map data &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>', subdomains: '" & "abcd'"
                ZomMin = 0 : ZomMax = 20
            Case "Stamen.Watercolor"
                UrlTil = "http://{s}.tile.stamen.com/watercolor/{z}/{x}/{y}.png"
                TilAtt = "'Map tiles by <a href=""http://stamen.com"">Stamen Design</a>, <a href=""http://creativecommons.org/licenses/by/3.0"">CC BY 3.0</a> &mdash; Map data &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>', subdomains: '" & "abcd'"
                ZomMin = 1 : ZomMax = 16
            Case "Thunderforest.Landscape"
                UrlTil = "http://{s}.tile.thunderforest.com/landscape/{z}/{x}/{y}.png"
                TilAtt = "'&copy; <a href=""http://www.opencyclemap.org"">OpenCycleMap</a>, &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>'"
            Case "Thunderforest.Transport"
                UrlTil = "http://{s}.tile.thunderforest.com/transport/{z}/{x}/{y}.png"
                TilAtt = "'&copy; <a href=""http://www.opencyclemap.org"">OpenCycleMap</a>, &copy; <a href=""http://www.openstreetmap.org/copyright"">OpenStreetMap</a>'"
        End Select

        ' For OpenStreetMap.Topo the middle line reads "attribution: ..., minZoom: 4, maxZoom:
        ' 17". The snippet adds the layer to a variable named map, which must exist in the page it
        ' is inserted into.
        Dim UseOvl As String = ""
        UseOvl = UseOvl & StrDup(3, vbTab) & "L.tileLayer('" & UrlTil & "', {" & vbCrLf
        UseOvl = UseOvl & StrDup(4, vbTab) & "attribution: " & TilAtt & ", minZoom: " & ZomMin.ToString() & ", maxZoom: " & ZomMax.ToString() & vbCrLf
        UseOvl = UseOvl & StrDup(3, vbTab) & "}).addTo(map);"

        ' The returned OverlayData carries the same limits that were written into the snippet, so
        ' callers can combine ranges without parsing the text.
        RetVal.OvlStr = UseOvl
        RetVal.MinZom = ZomMin
        RetVal.MaxZom = ZomMax

        Return RetVal
    End Function

    ''' <summary>
    ''' Narrows the zoom range to what every active layer supports. It starts from the background
    ''' layer, then for each ticked overlay takes the larger minimum and the smaller maximum.
    ''' OpenStreetMap.Topo (4 to 17) with Stamen.TonerLines (0 to 20) ticked gives 4 to 17.
    ''' Stamen.Watercolor (1 to 16) with OpenMapSurfer.AdminBounds (0 to 19) gives 1 to 16.
    ''' </summary>
    Private Sub UpdateCheck() 'Update the range check
        Dim OvlDat As OverlayData = GetTileLayer(LeaBak.Text)
        MinZom = OvlDat.MinZom : MaxZom = OvlDat.MaxZom

        For CurRow As Integer = 0 To LeaOvl.RowCount - 1
            ' Unticked overlays leave the range as it is.
            If LeaOvl.Item(0, CurRow).Value = True Then
                OvlDat = GetTileLayer(LeaOvl.Item(1, CurRow).Value)
                MinZom = Math.Max(MinZom, OvlDat.MinZom)
                MaxZom = Math.Min(MaxZom, OvlDat.MaxZom)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The label shows the range as text, for example "4-17" after the Topo example in UpdateCheck.
    ''' </summary>
    Private Sub UpdateRange() 'Update the UI zooms
        RngLbl.Text = MinZom.ToString & "-" & MaxZom.ToString

        'Only when we are operating in normal mode do we do the following checks
        If IsInit = False Then
            ' Only the upper bound is enforced here. A value above MaxZom is pulled down to it,
            ' but a value below MinZom is left as entered. Both texts are parsed with CInt.
            If CInt(ZomIni.Text) > MaxZom Then ZomIni.Text = MaxZom.ToString
            If CInt(IndZom.Text) > MaxZom Then IndZom.Text = MaxZom.ToString
        End If
    End Sub
#End Region

#Region "Database Code"
    ''' <summary>
    ''' The file's first line must start with FilKey and the second holds the entry count. After
    ''' that comes one line per entry, with block name, image file, scale and colour separated by
    ''' "¦". It returns True only when the header matches. An empty name, a missing file or a wrong
    ''' header leaves the grid untouched and returns False.
    ''' </summary>
    Private Function LoadFile(FilNam As String) As Boolean
        Dim RetVal As Boolean = False

        If FilNam.Length > 0 AndAlso File.Exists(FilNam) = True Then
            Using TxtFil As StreamReader = New StreamReader(FilNam, Encoding.Default)
                Dim InpLin As String = TxtFil.ReadLine
                If InpLin.StartsWith(FilKey) = True Then
                    Dim EntNum As Integer = CInt(TxtFil.ReadLine)
                    ' The grid is cleared only after the header is confirmed. Rows.Add(EntNum)
                    ' creates all rows at once so the loop can fill them by index, and a count of
                    ' zero leaves an empty grid.
                    Me.KmlGrd.Rows.Clear() : If EntNum > 0 Then Me.KmlGrd.Rows.Add(EntNum) 'Read in all the entries
                    For HanIdx As Integer = 0 To EntNum - 1 'Read in all the items
                        Dim InpLin3 As String = TxtFil.ReadLine
                        ' Only the first four fields are used, so each line needs at least four,
                        ' and any extra fields are ignored.
                        Dim InpLst As List(Of String) = New List(Of String)(InpLin3.Split("¦"))
                        Me.KmlGrd.Item("BlkNam", HanIdx).Value = InpLst(0)
                        Me.KmlGrd.Item("ImgFil", HanIdx).Value = InpLst(1)
                        Me.KmlGrd.Item("ImgScl", HanIdx).Value = InpLst(2)
                        Me.KmlGrd.Item("ImgCol", HanIdx).Value = InpLst(3)
                    Next
                    RetVal = True
                End If

                TxtFil.Close()
            End Using
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Produces one KML Placemark that holds one polygon per face, all sharing one style. Each
    ''' face's points go through PrjObj.ToLatLon before they are written. When Leaflet or Google
    ''' Maps output is selected instead, nothing is appended and the result is an empty string.
    ''' </summary>
    Private Function MultiFaces(ByRef PrjObj As ProjectX, EntNam As String, UseCol As Color, FacLst As List(Of Face)) As String
        Dim UseStr As StringBuilder = New StringBuilder

        If Me.OutKml.Checked Then
            UseStr.AppendLine(StrDup(3, vbTab) & "<Placemark>")
            UseStr.AppendLine(StrDup(4, vbTab) & "<name>" & EntNam & "</name>")
            UseStr.AppendLine(StrDup(4, vbTab) & "<MultiGeometry>")

            For Each FacOne As Face In FacLst
                Dim PntOld As List(Of Point3d) = SupExtFace.Points(FacOne)
                Dim PntLst As List(Of Point3d) = PrjObj.ToLatLon(PntOld)
                UseStr.AppendLine(StrDup(5, vbTab) & "<Polygon>")
                ' In absolute mode KML treats the third coordinate as height above sea level
                ' rather than draping the polygon on the terrain.
                UseStr.AppendLine(StrDup(6, vbTab) & "<altitudeMode>absolute</altitudeMode>")
                UseStr.AppendLine(StrDup(6, vbTab) & "<outerBoundaryIs>")
                UseStr.AppendLine(StrDup(7, vbTab) & "<LinearRing>")
                UseStr.AppendLine(StrDup(8, vbTab) & "<coordinates>")
                For FacPnt As Integer = 0 To PntLst.Count - 1
                    ' X and Y use the invariant culture so the decimal separator is a period in
                    ' every locale. KML reads the three values in the order longitude, latitude,
                    ' altitude.
                    UseStr.AppendLine(StrDup(9, vbTab) & PntLst(FacPnt).X.ToString(CultureInfo.InvariantCulture) & "," & PntLst(FacPnt).Y.ToString(CultureInfo.InvariantCulture) & "," & FormatSig(PntLst(FacPnt).Z, 16))
                Next
                UseStr.AppendLine(StrDup(8, vbTab) & "</coordinates>")
                UseStr.AppendLine(StrDup(7, vbTab) & "</LinearRing>")
                UseStr.AppendLine(StrDup(6, vbTab) & "</outerBoundaryIs>")
                UseStr.AppendLine(StrDup(5, vbTab) & "</Polygon>")
            Next

            UseStr.AppendLine(StrDup(4, vbTab) & "</MultiGeometry>")
            UseStr.AppendLine(StrDup(4, vbTab) & "<Style>")
            UseStr.AppendLine(StrDup(5, vbTab) & "<PolyStyle>")
            ' KML colours are hex in alpha-blue-green-red order, hence the ABGR conversion here
            ' instead of the RGB strings used by the web outputs.
            UseStr.AppendLine(StrDup(6, vbTab) & "<color>" & ToEarthABGR(UseCol) & "</color>")
            ' The GeoEdg check box decides whether polygon edges are drawn, written as a numeric
            ' flag.
            UseStr.AppendLine(StrDup(6, vbTab) & "<outline>" & ToByte(GeoEdg.Checked) & "</outline>")
            UseStr.AppendLine(StrDup(5, vbTab) & "</PolyStyle>")
            UseStr.AppendLine(StrDup(4, vbTab) & "</Style>")
            UseStr.AppendLine(StrDup(3, vbTab) & "</Placemark>")
        ElseIf Me.OutLea.Checked = True Then
        ElseIf Me.OutGmp.Checked = True Then
        End If

        Return UseStr.ToString
    End Function

    ''' <summary>
    ''' Writes segments as lines in the selected format. KML gets a single Placemark with one
    ''' two-point LineString per segment under one LineStyle. Leaflet and Google Maps get a separate
    ''' polyline object per segment, each added to the map on its own.
    ''' </summary>
    Private Function MultiLines(ByRef PrjObj As ProjectX, EntNam As String, UseCol As Color, SegLst As List(Of Segment)) As String
        Dim UseStr As StringBuilder = New StringBuilder

        If Me.OutKml.Checked Then
            UseStr.AppendLine(StrDup(3, vbTab) & "<Placemark>")
            UseStr.AppendLine(StrDup(4, vbTab) & "<name>" & EntNam & "</name>")
            UseStr.AppendLine(StrDup(4, vbTab) & "<MultiGeometry>")

            For Each SegOne As Segment In SegLst
                ' Each segment becomes a two-point list so it can pass through the same list-based
                ' projection as faces.
                Dim OldPnt As List(Of Point3d) = New List(Of Point3d)({SegOne.BegPnt, SegOne.EndPnt})
                Dim NewPnt As List(Of Point3d) = PrjObj.ToLatLon(OldPnt)
                UseStr.AppendLine(StrDup(5, vbTab) & "<LineString>")
                UseStr.AppendLine(StrDup(6, vbTab) & "<coordinates>")
                For PntIdx As Integer = 0 To NewPnt.Count - 1
                    UseStr.AppendLine(StrDup(7, vbTab) & SupExtPoint3d.ToStringXY(NewPnt(PntIdx), ""))
                Next
                UseStr.AppendLine(StrDup(6, vbTab) & "</coordinates>")
                UseStr.AppendLine(StrDup(5, vbTab) & "</LineString>")
            Next

            UseStr.AppendLine(StrDup(4, vbTab) & "</MultiGeometry>")
            UseStr.AppendLine(StrDup(4, vbTab) & "<Style>")
            UseStr.AppendLine(StrDup(5, vbTab) & "<LineStyle>")
            UseStr.AppendLine(StrDup(6, vbTab) & "<color>" & ToEarthABGR(UseCol) & "</color>")
            ' The LinWid value is formatted with the invariant culture. The same number becomes
            ' the Leaflet weight and the Google Maps strokeWeight below.
            UseStr.AppendLine(StrDup(6, vbTab) & "<width>" & Me.LinWid.Value.ToString(CultureInfo.InvariantCulture) & "</width>")
            UseStr.AppendLine(StrDup(5, vbTab) & "</LineStyle>")
            UseStr.AppendLine(StrDup(4, vbTab) & "</Style>")
            UseStr.AppendLine(StrDup(3, vbTab) & "</Placemark>")
        ElseIf Me.OutLea.Checked = True Then
            'Write to the leaflet file
            For Each SegOne As Segment In SegLst
                Dim OldPnt As List(Of Point3d) = New List(Of Point3d)({SegOne.BegPnt, SegOne.EndPnt})
                Dim NewPnt As List(Of Point3d) = PrjObj.ToLatLon(OldPnt)
                UseStr.AppendLine(StrDup(3, vbTab) & "L.polyline([")
                For PntIdx As Integer = 0 To NewPnt.Count - 1
                    ' Leaflet expects [latitude, longitude], hence the YX order. A comma follows
                    ' every point except the last, so two points give "[a]," then "[b]", with no
                    ' trailing comma in the array.
                    UseStr.AppendLine(StrDup(4, vbTab) & "[" & SupExtPoint3d.ToStringYX(NewPnt(PntIdx)) & "]" & IIf(PntIdx < NewPnt.Count - 1, ",", ""))
                Next
                UseStr.AppendLine(StrDup(4, vbTab) & "],{")
                UseStr.AppendLine(StrDup(5, vbTab) & "color: '" & ToJavaRGB(UseCol) & "',")
                UseStr.AppendLine(StrDup(5, vbTab) & "weight: " & Me.LinWid.Value.ToString(CultureInfo.InvariantCulture) & ",")
                UseStr.AppendLine(StrDup(5, vbTab) & "opacity: 1.0")
                UseStr.AppendLine(StrDup(3, vbTab) & "}).addTo(map);")
            Next
        ElseIf Me.OutGmp.Checked = True Then
            For Each SegOne As Segment In SegLst
                Dim OldPnt As List(Of Point3d) = New List(Of Point3d)({SegOne.BegPnt, SegOne.EndPnt})
                Dim NewPnt As List(Of Point3d) = PrjObj.ToLatLon(OldPnt)
                ' PthObj is declared again for each segment, which JavaScript allows. Each
                ' polyline is attached with setMap before the next segment reassigns the variable.
                UseStr.AppendLine(StrDup(4, vbTab) & "var PthObj = new google.maps.Polyline({")
                UseStr.AppendLine(StrDup(5, vbTab) & "path: [")
                For PntIdx As Integer = 0 To NewPnt.Count - 1
                    ' google.maps.LatLng also takes latitude first, so the same YX string is used
                    ' as in the Leaflet branch.
                    UseStr.AppendLine(StrDup(6, vbTab) & "new google.maps.LatLng(" & SupExtPoint3d.ToStringYX(NewPnt(PntIdx)) & ")" & IIf(PntIdx < NewPnt.Count - 1, ",", ""))
                Next
                UseStr.AppendLine(StrDup(5, vbTab) & "],")
                UseStr.AppendLine(StrDup(5, vbTab) & "strokeColor: '" & ToHtmlRGB(UseCol) & "',")
                UseStr.AppendLine(StrDup(5, vbTab) & "strokeOpacity: 1.0,")
                UseStr.AppendLine(StrDup(5, vbTab) & "strokeWeight: " & Me.LinWid.Value.ToString(CultureInfo.InvariantCulture))
                UseStr.AppendLine(StrDup(4, vbTab) & "});")
                UseStr.AppendLine(StrDup(4, vbTab) & "PthObj.setMap(map);")
            Next
        End If

        Return UseStr.ToString
    End Function
#End Region
End Class
