Imports System.Runtime.CompilerServices
Imports Teigha.Geometry
Imports Teigha.DatabaseServices

''' <summary>
''' Extents3d helpers: validity, size, centre, corners, containment and enlarging.
''' </summary>
Public Module SupExtExtents3d

    ' IsValid(Extents3d) is kept in SupExtPoint3d with the other IsValid overloads: one module per
    ' name keeps unqualified IsValid calls unambiguous.

    ''' <summary>Return the size along X</summary>
    <Extension>
    Public Function Width(CurExt As Extents3d) As Double
        Return CurExt.MaxPoint.X - CurExt.MinPoint.X
    End Function

    ''' <summary>Return the size along Y</summary>
    <Extension>
    Public Function Height(CurExt As Extents3d) As Double
        Return CurExt.MaxPoint.Y - CurExt.MinPoint.Y
    End Function

    ''' <summary>Return the size along Z</summary>
    <Extension>
    Public Function Thickness(CurExt As Extents3d) As Double
        Return CurExt.MaxPoint.Z - CurExt.MinPoint.Z
    End Function

    ''' <summary>Return the centre of the extents</summary>
    <Extension>
    Public Function Center(CurExt As Extents3d) As Point3d
        Return SupExtPoint3d.HalfWayTo(CurExt.MinPoint, CurExt.MaxPoint)
    End Function

    ''' <summary>Return True when a point lies inside the extents, in plan only when Use2d</summary>
    <Extension>
    Public Function Encloses(CurExt As Extents3d, ChkPnt As Point3d, Optional Use2d As Boolean = False) As Boolean
        If ChkPnt.X < CurExt.MinPoint.X OrElse ChkPnt.X > CurExt.MaxPoint.X Then Return False
        If ChkPnt.Y < CurExt.MinPoint.Y OrElse ChkPnt.Y > CurExt.MaxPoint.Y Then Return False
        If Not Use2d AndAlso (ChkPnt.Z < CurExt.MinPoint.Z OrElse ChkPnt.Z > CurExt.MaxPoint.Z) Then Return False
        Return True
    End Function

    ''' <summary>Return the extents grown by a distance on each side (a tolerance, a margin in drawing units)</summary>
    <Extension>
    Public Function ExpandBy(CurExt As Extents3d, ExpDst As Double) As Extents3d
        Dim ExpVec As New Vector3d(ExpDst, ExpDst, ExpDst)
        Return New Extents3d(CurExt.MinPoint - ExpVec, CurExt.MaxPoint + ExpVec)
    End Function

    ''' <summary>Lower-left corner, at the minimum Z when UseMin, else at Z 0</summary>
    Public Function LowerLeft(CurExt As Extents3d, UseMin As Boolean) As Point3d
        Return New Point3d(CurExt.MinPoint.X, CurExt.MinPoint.Y, If(UseMin, CurExt.MinPoint.Z, 0))
    End Function

    ''' <summary>Upper-left corner, at the minimum Z when UseMin, else at Z 0</summary>
    Public Function UpperLeft(CurExt As Extents3d, UseMin As Boolean) As Point3d
        Return New Point3d(CurExt.MinPoint.X, CurExt.MaxPoint.Y, If(UseMin, CurExt.MinPoint.Z, 0))
    End Function

    ''' <summary>Upper-right corner, at the minimum Z when UseMin, else at Z 0</summary>
    Public Function UpperRight(CurExt As Extents3d, UseMin As Boolean) As Point3d
        Return New Point3d(CurExt.MaxPoint.X, CurExt.MaxPoint.Y, If(UseMin, CurExt.MinPoint.Z, 0))
    End Function

    ''' <summary>Lower-right corner, at the minimum Z when UseMin, else at Z 0</summary>
    Public Function LowerRight(CurExt As Extents3d, UseMin As Boolean) As Point3d
        Return New Point3d(CurExt.MaxPoint.X, CurExt.MinPoint.Y, If(UseMin, CurExt.MinPoint.Z, 0))
    End Function

    ''' <summary>Return the corners in plan (Z 0), counter-clockwise from the lower left; IncClo repeats the first at the end</summary>
    <Extension>
    Public Function Points2D(CurExt As Extents3d, IncClo As Boolean) As List(Of Point3d)
        Dim MinPnt As Point3d = CurExt.MinPoint, MaxPnt As Point3d = CurExt.MaxPoint
        Dim CrnLst As New List(Of Point3d) From {New Point3d(MinPnt.X, MinPnt.Y, 0), New Point3d(MaxPnt.X, MinPnt.Y, 0),
                                                 New Point3d(MaxPnt.X, MaxPnt.Y, 0), New Point3d(MinPnt.X, MaxPnt.Y, 0)}
        If IncClo Then CrnLst.Add(CrnLst(0))
        Return CrnLst
    End Function

    ''' <summary>Return the corners at the minimum Z, counter-clockwise from the lower left, then the same at the maximum Z</summary>
    <Extension>
    Public Function Points3D(CurExt As Extents3d) As List(Of Point3d)
        Dim MinPnt As Point3d = CurExt.MinPoint, MaxPnt As Point3d = CurExt.MaxPoint
        Dim CrnLst As New List(Of Point3d)
        For Each CrnZva As Double In {MinPnt.Z, MaxPnt.Z}
            CrnLst.Add(New Point3d(MinPnt.X, MinPnt.Y, CrnZva)) : CrnLst.Add(New Point3d(MaxPnt.X, MinPnt.Y, CrnZva))
            CrnLst.Add(New Point3d(MaxPnt.X, MaxPnt.Y, CrnZva)) : CrnLst.Add(New Point3d(MinPnt.X, MaxPnt.Y, CrnZva))
        Next
        Return CrnLst
    End Function

    ''' <summary>Return True when two extents share any area (in plan when Use2d), touching counts</summary>
    Public Function Overlaps(OneExt As Extents3d, TwoExt As Extents3d, Use2d As Boolean) As Boolean
        If OneExt.MinPoint.X > TwoExt.MaxPoint.X OrElse TwoExt.MinPoint.X > OneExt.MaxPoint.X Then Return False
        If OneExt.MinPoint.Y > TwoExt.MaxPoint.Y OrElse TwoExt.MinPoint.Y > OneExt.MaxPoint.Y Then Return False
        If Use2d Then Return True
        Return Not (OneExt.MinPoint.Z > TwoExt.MaxPoint.Z OrElse TwoExt.MinPoint.Z > OneExt.MaxPoint.Z)
    End Function

    ''' <summary>Return the extents in plan (X and Y)</summary>
    <Extension>
    Public Function To2D(CurExt As Extents3d) As Extents2d
        Return New Extents2d(CurExt.MinPoint.X, CurExt.MinPoint.Y, CurExt.MaxPoint.X, CurExt.MaxPoint.Y)
    End Function

End Module
