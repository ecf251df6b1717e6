Imports System.Globalization

''' <summary>
''' Writes survey points to a file by its extension: KML placemarks (Easting as longitude,
''' Northing as latitude) for .kml, otherwise comma separated "point,northing,easting,elevation,
''' description" lines.
''' </summary>
Public Class PointFile

    Public Property SurveyPoints As New List(Of SurveyPoint)

    Public Sub Export(FilNam As String)
        Using PntWtr As New IO.StreamWriter(FilNam, False, System.Text.Encoding.UTF8)
            If IO.Path.GetExtension(FilNam).ToUpper = ".KML" Then
                PntWtr.WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
                PntWtr.WriteLine("<kml xmlns=""http://www.opengis.net/kml/2.2""><Document>")
                For Each SurPnt As SurveyPoint In SurveyPoints
                    PntWtr.WriteLine("<Placemark><name>" & Security.SecurityElement.Escape(SurPnt.Point) & "</name>" &
                        If(String.IsNullOrEmpty(SurPnt.RawDescription), "", "<description>" & Security.SecurityElement.Escape(SurPnt.RawDescription) & "</description>") &
                        "<Point><coordinates>" & String.Format(CultureInfo.InvariantCulture, "{0:0.########},{1:0.########},{2:0.###}", SurPnt.Easting, SurPnt.Northing, SurPnt.Elevation) &
                        "</coordinates></Point></Placemark>")
                Next
                PntWtr.WriteLine("</Document></kml>")
            Else
                For Each SurPnt As SurveyPoint In SurveyPoints
                    PntWtr.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0},{1:0.000},{2:0.000},{3:0.000},{4}", SurPnt.Point, SurPnt.Northing, SurPnt.Easting, SurPnt.Elevation, SurPnt.RawDescription))
                Next
            End If
        End Using
    End Sub

End Class
