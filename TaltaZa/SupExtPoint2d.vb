Imports Teigha.Geometry

''' <summary>
''' Point2d helpers.
''' </summary>
Public Module SupExtPoint2d

    ''' <summary>Return the 2D point as a Point3d at an elevation</summary>
    Public Function To3D(CurPnt As Point2d, Optional ElvVal As Double = 0) As Point3d
        Return New Point3d(CurPnt.X, CurPnt.Y, ElvVal)
    End Function

End Module
