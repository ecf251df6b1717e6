' Writes Google Earth (KML) Placemark fragments for survey points, polygons and polylines into a
' StringBuilder owned by the caller, and derives fill colors from form options. Each Earth method
' appends one complete Placemark indented three tabs, so the caller writes the surrounding KML
' document around repeated calls. Styling and content come from shared form state rather than
' parameters: OvrCol overrides colors, ColAdj adjusts them, LinWid sets line width, KmlPrp turns
' on property tables, and GeoFno, GeoFal and GeoFda choose how DictionaryColor derives a fill.
Imports DotNetSupp
Imports Teigha.Geometry

Partial Public Class MapPublish
    Inherits System.Windows.Forms.Form

#Region "Google Earth Functions..."
    ''' <summary>
    ''' Returns Color.Empty when GeoFno is checked, when neither GeoFal nor GeoFda is checked, or
    ''' when GeoFda finds no usable entry; an empty result lets EarthAddPolygon write fill 0.
    ''' </summary>
    Private Function DictionaryColor(ByVal PrpDic As Dictionary(Of String, String), ByVal PrpKey As String,
          Optional ByVal PerFil As Single = 1.0) As System.Drawing.Color
        Dim RtnCol As System.Drawing.Color = System.Drawing.Color.Empty
        If Not GeoFno.Checked Then
            If GeoFal.Checked Then
                ' Color.Empty has R, G and B of zero, so this is black whose alpha scales with
                ' PerFil; for PerFil 0.5, CInt(127.5) rounds to even and gives alpha 128.
                RtnCol = System.Drawing.Color.FromArgb(CInt(255 * PerFil), RtnCol.R, RtnCol.G, RtnCol.B)
            ElseIf GeoFda.Checked Then
                If PrpDic.ContainsKey(PrpKey) Then
                    Dim RtnStr = PrpDic.Item(PrpKey)
                    Dim RtnLst As New List(Of String)(RtnStr.Split({","}, StringSplitOptions.None))
                    ' The entry must be exactly four comma-separated integers in alpha, red,
                    ' green, blue order, e.g. "128,255,0,0" gives half-transparent red; any other
                    ' count keeps Color.Empty, while a non-numeric part makes CInt throw and a
                    ' value outside 0 to 255 makes FromArgb throw.
                    If RtnLst.Count = 4 Then RtnCol = System.Drawing.Color.FromArgb(CInt(RtnLst.Item(0)),
                          CInt(RtnLst.Item(1)), CInt(RtnLst.Item(2)),
                          CInt(RtnLst.Item(3)))
                End If
            End If
        End If
        Return RtnCol
    End Function

    ''' <summary>
    ''' Writes one pin Placemark whose balloon is an HTML table inside CDATA: point name and grid
    ''' coordinates from SvyPnt, then the drawing's coordinate system and the geographic position,
    ''' then each extended property.
    ''' </summary>
    Private Sub EarthAddPoint(ByRef StrBld As System.Text.StringBuilder, ByVal SvyPnt As SurveyPoint,
            ByVal GeoPnt As Point3d, ByVal PrpDic As Dictionary(Of String, String))
        StrBld.AppendLine(StrDup(3, vbTab) & "<Placemark>")
        StrBld.AppendLine(StrDup(4, vbTab) & "<name>" & GenStrings.MarkupScan(SvyPnt.Point) & "</name>")
        StrBld.Append(StrDup(4, vbTab) & "<description><![CDATA[<table>")
        StrBld.Append("<tr><td align='right'>Point:</td><td><b>" & GenStrings.MarkupScan(SvyPnt.Point) & "</b></td></tr>")
        StrBld.Append("<tr><td align='right'>Northing:</td><td><b>" & SvyPnt.Location.Y.ToString & "</b></td></tr>")
        StrBld.Append("<tr><td align='right'>Easting:</td><td><b>" & SvyPnt.Location.X.ToString & "</b></td></tr>")
        StrBld.Append("<tr><td align='right'>Elevation:</td><td><b>" & SvyPnt.Location.Z.ToString & "</b></td></tr>")
        StrBld.Append("<tr><td align='right'>Description:</td><td><b>" & System.Net.WebUtility.HtmlEncode(SvyPnt.RawDescription) & "</b></td></tr>")
        StrBld.Append("<tr><td><hr></td><td><hr></td></tr>")
        StrBld.Append("<tr><td align='right'>System:</td><td><b>" & DwgCod & "</b></td></tr>")
        ' Only a strictly positive latitude is labelled N, so a point exactly on the equator reads
        ' S; the longitude row likewise labels zero as W. The degree sign becomes an HTML entity.
        StrBld.Append("<tr><td align='right'>Latitude:</td><td><b>" & GenFormat.FmtDmsAng(GeoPnt.Y, 2).Replace("°", "&#176;") _
            & IIf(GeoPnt.Y > 0.0, " N", " S") & "</b></td></tr>")
        StrBld.Append("<tr><td align='right'>Longitude:</td><td><b>" & GenFormat.FmtDmsAng(GeoPnt.X, 2).Replace("°", "&#176;") _
            & IIf(GeoPnt.X > 0.0, " E", " W") & "</b></td></tr>")
        StrBld.Append("<tr><td><hr></td><td><hr></td></tr>")
        For Each Prp As KeyValuePair(Of String, String) In SvyPnt.Extended
            ' Ampersands in property keys become hyphens, while values go through MarkupScan.
            StrBld.Append("<tr><td align='right'>" & Prp.Key.Replace("&", "-") & ":</td>" &
                "<td><b>" & GenStrings.MarkupScan(Prp.Value) & "</b></td></tr>")
        Next
        StrBld.Append("</table>]]></description>" & vbCrLf)
        StrBld.AppendLine(StrDup(4, vbTab) & "<styleUrl>")
        ' A styleUrl starting with # is resolved against a Style with that id in the same KML
        ' document.
        StrBld.AppendLine(StrDup(5, vbTab) & "#m_ylw-pushpin")
        StrBld.AppendLine(StrDup(4, vbTab) & "</styleUrl>")
        StrBld.AppendLine(StrDup(4, vbTab) & "<Point>")
        StrBld.AppendLine(StrDup(5, vbTab) & "<coordinates>")
        ' GeoPnt holds longitude in X and latitude in Y, as the table rows above read them,
        ' matching KML's longitude-first coordinate order.
        StrBld.AppendLine(StrDup(6, vbTab) & SupExtPoint3d.ToStringXY(GeoPnt, ""))
        StrBld.AppendLine(StrDup(5, vbTab) & "</coordinates>")
        StrBld.AppendLine(StrDup(4, vbTab) & "</Point>")
        StrBld.AppendLine(StrDup(3, vbTab) & "</Placemark>")
    End Sub

    Private Sub EarthAddPolygon(ByRef StrBld As System.Text.StringBuilder, ByVal GeoPts As List(Of Point3d),
            ByVal ColDat As GenColor.ColorPair, ByVal PrpDic As Dictionary(Of String, String))
        ' Only the outline color is overridden; the fill color in Item2 is kept.
        If Not OvrCol.IsEmpty Then ColDat = New GenColor.ColorPair(OvrCol, ColDat.Item2)
        StrBld.AppendLine(StrDup(3, vbTab) & "<Placemark>")
        If KmlPrp.Checked Then
            ' The dictionary must contain a "Name" key when KmlPrp is checked, or the indexer
            ' throws KeyNotFoundException; ampersands in values become plus signs.
            StrBld.AppendLine(StrDup(4, vbTab) & "<name>" & PrpDic("Name") & "</name>")
            StrBld.Append(StrDup(4, vbTab) & "<description><![CDATA[<table>")
            For Each Prp As KeyValuePair(Of String, String) In PrpDic
                StrBld.Append("<tr><td align='right' valign='top'>" & GenStrings.MarkupScan(Prp.Key) & ":</td>" &
                    "<td><b>" & Prp.Value.Replace("&", "+") & "</b></td></tr>")
            Next
            StrBld.AppendLine("</table>]]></description>")
        End If
        StrBld.AppendLine(StrDup(4, vbTab) & "<Polygon>")
        StrBld.AppendLine(StrDup(5, vbTab) & "<outerBoundaryIs>")
        StrBld.AppendLine(StrDup(6, vbTab) & "<LinearRing>")
        StrBld.AppendLine(StrDup(7, vbTab) & "<coordinates>")
        ' Points are written exactly as given, so a closed KML ring needs the caller's list to
        ' repeat its first point at the end.
        For Per = 0 To GeoPts.Count - 1
            StrBld.AppendLine(StrDup(8, vbTab) & SupExtPoint3d.ToStringXY(GeoPts(Per), ""))
        Next
        StrBld.AppendLine(StrDup(7, vbTab) & "</coordinates>")
        StrBld.AppendLine(StrDup(6, vbTab) & "</LinearRing>")
        StrBld.AppendLine(StrDup(5, vbTab) & "</outerBoundaryIs>")
        StrBld.AppendLine(StrDup(4, vbTab) & "</Polygon>")
        StrBld.AppendLine(StrDup(4, vbTab) & "<Style>")
        StrBld.AppendLine(StrDup(5, vbTab) & "<LineStyle>")
        ' Both outline and fill go through the same ColAdj adjustment before conversion to Google
        ' Earth's color string.
        StrBld.AppendLine(StrDup(6, vbTab) & "<color>" &
            GenColor.ToEarthABGR(GenColor.Adjust(ColDat.Item1, CSng(ColAdj.Value))) & "</color>")
        ' Invariant culture keeps a period as the decimal separator whatever the machine's locale.
        StrBld.AppendLine(StrDup(6, vbTab) & "<width>" & LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</width>")
        StrBld.AppendLine(StrDup(5, vbTab) & "</LineStyle>")
        StrBld.AppendLine(StrDup(5, vbTab) & "<PolyStyle>")
        StrBld.AppendLine(StrDup(6, vbTab) & "<color>" &
            GenColor.ToEarthABGR(GenColor.Adjust(ColDat.Item2, CSng(ColAdj.Value))) & "</color>")
        ' An empty fill color turns fill off, leaving only the outline visible.
        If ColDat.Item2.IsEmpty Then StrBld.AppendLine(StrDup(6, vbTab) & "<fill>0</fill>")
        StrBld.AppendLine(StrDup(5, vbTab) & "</PolyStyle>")
        StrBld.AppendLine(StrDup(4, vbTab) & "</Style>")
        StrBld.AppendLine(StrDup(3, vbTab) & "</Placemark>")
    End Sub

    Private Sub EarthAddPolyline(ByRef StrBld As System.Text.StringBuilder, ByVal GeoPts As List(Of Point3d),
            ByVal DrwCol As System.Drawing.Color, ByVal PrpDic As Dictionary(Of String, String))
        ' A non-empty override color replaces the line color entirely; otherwise DrwCol is used as
        ' passed.
        If Not OvrCol.IsEmpty Then DrwCol = OvrCol
        StrBld.AppendLine(StrDup(3, vbTab) & "<Placemark>")
        If KmlPrp.Checked Then
            StrBld.AppendLine(StrDup(4, vbTab) & "<name>" & PrpDic("Name") & "</name>")
            StrBld.AppendLine(StrDup(4, vbTab) & "<description><![CDATA[<table>")
            For Each Prp As KeyValuePair(Of String, String) In PrpDic
                StrBld.Append("<tr><td align='right' valign='top'>" & GenStrings.MarkupScan(Prp.Key) & ":</td>" &
                    "<td><b>" & Prp.Value.Replace("&", "+") & "</b></td></tr>")
            Next
            StrBld.AppendLine("</table>]]></description>")
        End If
        StrBld.AppendLine(StrDup(4, vbTab) & "<LineString>")
        StrBld.AppendLine(StrDup(5, vbTab) & "<coordinates>")
        ' Vertices are written in list order; a polyline is not closed, so no point is repeated.
        For Per = 0 To GeoPts.Count - 1
            StrBld.AppendLine(StrDup(6, vbTab) & SupExtPoint3d.ToStringXY(GeoPts(Per), ""))
        Next
        StrBld.AppendLine(StrDup(5, vbTab) & "</coordinates>")
        StrBld.AppendLine(StrDup(4, vbTab) & "</LineString>")
        StrBld.AppendLine(StrDup(4, vbTab) & "<Style>")
        StrBld.AppendLine(StrDup(5, vbTab) & "<LineStyle>")
        StrBld.AppendLine(StrDup(6, vbTab) & "<color>" &
            GenColor.ToEarthABGR(GenColor.Adjust(DrwCol, CSng(ColAdj.Value))) & "</color>")
        StrBld.AppendLine(StrDup(6, vbTab) & "<width>" & LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</width>")
        StrBld.AppendLine(StrDup(5, vbTab) & "</LineStyle>")
        StrBld.AppendLine(StrDup(4, vbTab) & "</Style>")
        StrBld.AppendLine(StrDup(3, vbTab) & "</Placemark>")
    End Sub
#End Region
End Class
