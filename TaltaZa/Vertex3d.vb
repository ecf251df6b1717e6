Imports Teigha.Geometry

''' <summary>
''' A figure vertex: its point and the bulge of the segment that starts at it.
''' </summary>
Public Class Vertex3d

    Public Property Point As Point3d
    Public Property Bulge As Double

    Public Sub New(Optional VtxPnt As Point3d = Nothing, Optional VtxBul As Double = 0)
        Point = VtxPnt
        Bulge = VtxBul
    End Sub

End Class
