' Builds the text for one named entity drawn as several polylines, in whichever of three map
' formats the form's option buttons select: a KML placemark, Leaflet script or Google Maps script.
' Each polyline is sampled into points, converted to latitude and longitude through the project
' object, and then written with the given colour and the width taken from the LinWid control. The
' finished fragment is returned as a string for the caller to place inside a larger output
' document.
Imports System.Text

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

Partial Public Class MapPublish
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns an empty string when no format option is checked. An empty PlnLst still gives an
    ''' empty Placemark for KML, but nothing for the two script formats.
    ''' </summary>
    Private Function MultiPoly(ByRef PrjObj As ProjectX,
                               ByVal EntNam As String,
                               ByVal UseCol As Drawing.Color,
                               ByVal PlnLst As List(Of Polyline)) As String

        Dim Resp As New StringBuilder
        Dim PtsLst As List(Of Point3d)
        Dim LatLst As List(Of Point3d)

        ' In KML, one Placemark wraps every line, so all of them share a single name and style.
        If OutKml.Checked Then
            Resp.AppendLine(StrDup(3, vbTab) + "<Placemark>")
            Resp.AppendLine(StrDup(4, vbTab) + "<name>" + EntNam + "</name>")
            Resp.AppendLine(StrDup(4, vbTab) + "<MultiGeometry>")

            For Each Pln As Polyline In PlnLst
                PtsLst = SupExtCurve.Points(Pln, New PointParms())
                LatLst = PrjObj.ToLatLon(PtsLst)
                Resp.AppendLine(StrDup(5, vbTab) + "<LineString>")
                Resp.AppendLine(StrDup(6, vbTab) + "<coordinates>")
                For Num = 0 To LatLst.Count - 1
                    ' Each KML coordinate is written X before Y, while the Leaflet and Google
                    ' branches below write Y before X.
                    Resp.AppendLine(StrDup(7, vbTab) + SupExtPoint3d.ToStringXY(LatLst(Num), ""))
                Next Num
                Resp.AppendLine(StrDup(6, vbTab) + "</coordinates>")
                Resp.AppendLine(StrDup(5, vbTab) + "</LineString>")
            Next Pln

            Resp.AppendLine(StrDup(4, vbTab) + "</MultiGeometry>")
            Resp.AppendLine(StrDup(4, vbTab) + "<Style>")
            Resp.AppendLine(StrDup(5, vbTab) + "<LineStyle>")
            Resp.AppendLine(StrDup(6, vbTab) + "<color>" + GenColor.ToEarthABGR(UseCol) + "</color>")
            ' Formatting with the invariant culture keeps the decimal separator a dot in every
            ' locale, so a width of 1.5 never becomes "1,5".
            Resp.AppendLine(StrDup(6, vbTab) + "<width>" + LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) + "</width>")
            Resp.AppendLine(StrDup(5, vbTab) + "</LineStyle>")
            Resp.AppendLine(StrDup(4, vbTab) + "</Style>")
            Resp.AppendLine(StrDup(3, vbTab) + "</Placemark>")
        ElseIf OutLea.Checked Then
            ' Leaflet and Google give each polyline its own separate object, and every object
            ' repeats the same colour and width.
            For Each Pln As Polyline In PlnLst
                PtsLst = SupExtCurve.Points(Pln, New PointParms())
                LatLst = PrjObj.ToLatLon(PtsLst)
                Resp.AppendLine(StrDup(3, vbTab) + "L.polyline([")
                For Num = 0 To LatLst.Count - 1
                    ' A comma follows every point except the last. For example, three points give
                    ' commas after the first two only.
                    Resp.AppendLine(StrDup(4, vbTab) + "[" + SupExtPoint3d.ToStringYX(LatLst(Num)) + "]" +
                                    IIf(Num < LatLst.Count - 1, ",", ""))
                Next Num
                Resp.AppendLine(StrDup(4, vbTab) + "],{")
                Resp.AppendLine(StrDup(5, vbTab) + "color: '" + GenColor.ToJavaRGB(UseCol) + "',")
                Resp.AppendLine(StrDup(5, vbTab) + "weight: " + LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) + ",")
                Resp.AppendLine(StrDup(5, vbTab) + "opacity: 1.0")
                Resp.AppendLine(StrDup(3, vbTab) + "}).addTo(map);")
            Next Pln
        ElseIf OutGmp.Checked Then
            For Each Pln As Polyline In PlnLst
                PtsLst = SupExtCurve.Points(Pln, New PointParms())
                LatLst = PrjObj.ToLatLon(PtsLst)
                ' PthObj is declared again on each pass, but setMap runs before the next
                ' declaration, so every line still reaches the map.
                Resp.AppendLine(StrDup(4, vbTab) + "var PthObj = new google.maps.Polyline({")
                Resp.AppendLine(StrDup(5, vbTab) + "path: [")
                For Num = 0 To LatLst.Count - 1
                    Resp.AppendLine(StrDup(6, vbTab) + "new google.maps.LatLng(" + SupExtPoint3d.ToStringYX(LatLst(Num)) + ")" +
                                     IIf(Num < LatLst.Count - 1, ",", ""))
                Next Num
                Resp.AppendLine(StrDup(5, vbTab) + "],")
                Resp.AppendLine(StrDup(5, vbTab) + "strokeColor: '" + GenColor.ToHtmlRGB(UseCol) + "',")
                Resp.AppendLine(StrDup(5, vbTab) + "strokeOpacity: 1.0,")
                Resp.AppendLine(StrDup(5, vbTab) + "strokeWeight: " + LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                Resp.AppendLine(StrDup(4, vbTab) + "});")
                Resp.AppendLine(StrDup(4, vbTab) + "PthObj.setMap(map);")
            Next Pln
        End If
        MultiPoly = Resp.ToString()
    End Function
    ''' <summary>
    ''' Pairs an overlay string with a minimum and a maximum zoom integer.
    ''' </summary>
    Private Structure OverlayData
        Public OvlStr As String
        Public MinZom As Integer
        Public MaxZom As Integer
    End Structure

End Class
