Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Reads the points of a LAS file one after another: Open, then GetPoint (or GetRecord) for
''' each of PointCount points; Easting, Northing, Elevation, Classification, Intensity and Color
''' then describe the point just read. Rewind goes back to the first point.
''' </summary>
Public Class LidarReader
    Implements IDisposable

    Private LasZip As LASzip.Net.laszip
    Private XyzArr(2) As Double

    Public ReadOnly Property Easting As Double
    Public ReadOnly Property Northing As Double
    Public ReadOnly Property Elevation As Double
    Public ReadOnly Property Classification As Byte
    Public ReadOnly Property Intensity As UShort
    ''' <summary>The point's colour brought to 8 bits a channel (16-bit values are divided by 256)</summary>
    Public ReadOnly Property Color As System.Drawing.Color
    ''' <summary>Number of points in the file</summary>
    Public ReadOnly Property PointCount As UInteger
    ''' <summary>Bounds of the points as the header gives them</summary>
    Public ReadOnly Property Extents As Extents3d
    ''' <summary>LAS version of the file</summary>
    Public ReadOnly Property Version As Version
    ''' <summary>The file's creation (flight) date from its header, empty when it has none</summary>
    Public ReadOnly Property Flight As String = ""

    ''' <summary>Open a LAS file; False when it can't be read</summary>
    Public Function Open(FilNam As String) As Boolean
        Close()
        LasZip = New LASzip.Net.laszip
        Dim IsComp As Boolean
        If LasZip.open_reader(FilNam, IsComp) <> 0 Then
            LasZip = Nothing
            Return False
        End If
        With LasZip.header
            _PointCount = If(.number_of_point_records > 0UI, .number_of_point_records, CUInt(Math.Min(.extended_number_of_point_records, CULng(UInteger.MaxValue))))
            _Extents = New Extents3d(New Point3d(.min_x, .min_y, .min_z), New Point3d(.max_x, .max_y, .max_z))
            _Version = New Version(.version_major, .version_minor)
            _Flight = If(.file_creation_year > 0, New Date(.file_creation_year, 1, 1).AddDays(Math.Max(0, .file_creation_day - 1)).ToShortDateString, "")
        End With
        Return True
    End Function

    ''' <summary>Read the next point</summary>
    Public Sub GetPoint()
        If LasZip Is Nothing OrElse LasZip.read_point() <> 0 Then Exit Sub
        LasZip.get_coordinates(XyzArr)
        _Easting = XyzArr(0) : _Northing = XyzArr(1) : _Elevation = XyzArr(2)
        _Classification = LasZip.point.classification
        _Intensity = LasZip.point.intensity
        Dim RgbVal As UShort() = LasZip.point.rgb
        If RgbVal(0) > 255 OrElse RgbVal(1) > 255 OrElse RgbVal(2) > 255 Then
            _Color = System.Drawing.Color.FromArgb(RgbVal(0) \ 256, RgbVal(1) \ 256, RgbVal(2) \ 256)
        Else
            _Color = System.Drawing.Color.FromArgb(RgbVal(0), RgbVal(1), RgbVal(2))
        End If
    End Sub

    ''' <summary>Read the next point as a record</summary>
    Public Function GetRecord() As CloudSupport.CloudPoint
        GetPoint()
        Return New CloudSupport.CloudPoint With {.X = _Easting, .Y = _Northing, .Z = _Elevation, .C = _Classification,
            .I = _Intensity, .R = _Color.R, .G = _Color.G, .B = _Color.B}
    End Function

    ''' <summary>Go back to the first point</summary>
    Public Sub Rewind()
        If LasZip IsNot Nothing Then LasZip.seek_point(0)
    End Sub

    ''' <summary>The locations of all points, read from the first</summary>
    Public Function AllPointCoords() As List(Of Point3d)
        AllPointCoords = New List(Of Point3d)
        Rewind()
        For PntIdx As UInteger = 1 To _PointCount
            GetPoint()
            AllPointCoords.Add(New Point3d(_Easting, _Northing, _Elevation))
        Next
    End Function

    ''' <summary>The classes of all points, read from the first</summary>
    Public Function AllPointClass() As List(Of Integer)
        AllPointClass = New List(Of Integer)
        Rewind()
        For PntIdx As UInteger = 1 To _PointCount
            GetPoint()
            AllPointClass.Add(_Classification)
        Next
    End Function

    Public Sub Close()
        If LasZip IsNot Nothing Then LasZip.close_reader()
        LasZip = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub

End Class
