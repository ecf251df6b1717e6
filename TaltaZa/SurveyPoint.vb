Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A survey point: number, location, descriptions and extended fields, read from and written to
''' a point symbol block reference (ObjectId).
''' </summary>
Public Class SurveyPoint

    Public Property Point As String = ""
    Public Property Location As Point3d
    Public Property RawDescription As String = ""
    Public Property FullDescription As String = ""
    Public Property Extended As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Property ObjectId As ObjectId = ObjectId.Null

    ''' <summary>Y of the location</summary>
    Public Property Northing As Double
        Get
            Return Location.Y
        End Get
        Set(value As Double)
            Location = New Point3d(Location.X, value, Location.Z)
        End Set
    End Property

    ''' <summary>X of the location</summary>
    Public Property Easting As Double
        Get
            Return Location.X
        End Get
        Set(value As Double)
            Location = New Point3d(value, Location.Y, Location.Z)
        End Set
    End Property

    ''' <summary>Z of the location</summary>
    Public Property Elevation As Double
        Get
            Return Location.Z
        End Get
        Set(value As Double)
            Location = New Point3d(Location.X, Location.Y, value)
        End Set
    End Property

End Class
