Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Survey math on points: azimuths (degrees, clockwise from north), distances, polar points,
''' angles and grades.
''' </summary>
Public Module ExtMath

    ''' <summary>Return the azimuth from one point to another in degrees, clockwise from north (0 to 360)</summary>
    Public Function Azimuth(BegPnt As Point3d, EndPnt As Point3d) As Double
        ' * East over north gives the angle from north, turning clockwise
        Dim AziDeg As Double = Math.Atan2(EndPnt.X - BegPnt.X, EndPnt.Y - BegPnt.Y) * 180.0 / Math.PI
        If AziDeg < 0 Then AziDeg += 360.0
        Return AziDeg
    End Function

    ''' <summary>Return the azimuth measured from south: the azimuth turned by 180 degrees</summary>
    Public Function AzimuthSouth(AziDeg As Double) As Double
        Return (AziDeg + 180.0) Mod 360.0
    End Function

    ''' <summary>Return the math angle (radians, counter-clockwise from east) from one point to another</summary>
    Public Function AngleMath(BegPnt As Point3d, EndPnt As Point3d) As Double
        Dim AngRad As Double = Math.Atan2(EndPnt.Y - BegPnt.Y, EndPnt.X - BegPnt.X)
        If AngRad < 0 Then AngRad += 2 * Math.PI
        Return AngRad
    End Function

    ''' <summary>Return the angle at a vertex between the directions to two points, in degrees (0 to 180)</summary>
    Public Function AngleInt(VtxPnt As Point3d, OnePnt As Point3d, TwoPnt As Point3d) As Double
        Dim AngDif As Double = Math.Abs(Azimuth(VtxPnt, OnePnt) - Azimuth(VtxPnt, TwoPnt))
        If AngDif > 180.0 Then AngDif = 360.0 - AngDif
        Return AngDif
    End Function

    ''' <summary>Return the distance between two points, horizontal unless Use3d</summary>
    Public Function Distance(BegPnt As Point3d, EndPnt As Point3d, Use3d As Boolean) As Double
        Dim DifZ As Double = If(Use3d, EndPnt.Z - BegPnt.Z, 0)
        Return Math.Sqrt((EndPnt.X - BegPnt.X) ^ 2 + (EndPnt.Y - BegPnt.Y) ^ 2 + DifZ ^ 2)
    End Function

    ''' <summary>
    ''' Return the point at an azimuth (degrees) and horizontal distance from a base point. The Z is
    ''' the base point's unless an elevation other than Double.MinValue is given.
    ''' </summary>
    Public Function PntPolar(BasPnt As Point3d, AziDeg As Double, DstVal As Double, Optional ElvVal As Double = Double.MinValue) As Point3d
        Dim AziRad As Double = AziDeg * Math.PI / 180.0
        Dim NewZ As Double = If(ElvVal = Double.MinValue, BasPnt.Z, ElvVal)
        Return New Point3d(BasPnt.X + DstVal * Math.Sin(AziRad), BasPnt.Y + DstVal * Math.Cos(AziRad), NewZ)
    End Function

    ''' <summary>
    ''' Return the foot of the perpendicular from a point onto the line through two points, found in
    ''' plan, with its Z taken along the line; beyond the two points when the foot lies there
    ''' </summary>
    Public Function PntPerpendicular(BegPnt As Point3d, EndPnt As Point3d, OffPnt As Point3d) As Point3d
        Dim LinLen As Double = (EndPnt.X - BegPnt.X) ^ 2 + (EndPnt.Y - BegPnt.Y) ^ 2
        If LinLen = 0 Then Return BegPnt
        Dim LinPrm As Double = ((OffPnt.X - BegPnt.X) * (EndPnt.X - BegPnt.X) + (OffPnt.Y - BegPnt.Y) * (EndPnt.Y - BegPnt.Y)) / LinLen
        Return BegPnt + (EndPnt - BegPnt) * LinPrm
    End Function

    ''' <summary>Return the grade in percent from one point to another: rise over horizontal run</summary>
    Public Function GradePerc(BegPnt As Point3d, EndPnt As Point3d) As Double
        Dim HorDis As Double = Distance(BegPnt, EndPnt, False)
        If HorDis = 0 Then Return 0
        Return (EndPnt.Z - BegPnt.Z) / HorDis * 100.0
    End Function

    ''' <summary>Return True when two points lie within a tolerance, horizontally unless Use3d</summary>
    Public Function PntEqual(OnePnt As Point3d, TwoPnt As Point3d, Use3d As Boolean, TolVal As Double) As Boolean
        Return Distance(OnePnt, TwoPnt, Use3d) <= TolVal
    End Function

    ''' <summary>
    ''' Intersect the line through two points with the line through two others (both unbounded, in
    ''' plan) and give the point (Z from the first line). Return 0 when parallel, 1 when the point
    ''' lies inside both segments, 3 when it is an end of the first segment and on the second,
    ''' 4 when it is an end of the second segment and inside the first, 2 when it lies off either.
    ''' </summary>
    Public Function PntIntDirDir(OneBeg As Point3d, OneEnd As Point3d, TwoBeg As Point3d, TwoEnd As Point3d, ByRef IntPnt As Point3d) As Integer
        Dim OneX As Double = OneEnd.X - OneBeg.X, OneY As Double = OneEnd.Y - OneBeg.Y
        Dim TwoX As Double = TwoEnd.X - TwoBeg.X, TwoY As Double = TwoEnd.Y - TwoBeg.Y
        Dim DenVal As Double = OneX * TwoY - OneY * TwoX
        ' * Parallel (or degenerate) lines have no single crossing
        If Math.Abs(DenVal) < 0.000000000001 Then Return 0
        Dim OnePrm As Double = ((TwoBeg.X - OneBeg.X) * TwoY - (TwoBeg.Y - OneBeg.Y) * TwoX) / DenVal
        IntPnt = New Point3d(OneBeg.X + OnePrm * OneX, OneBeg.Y + OnePrm * OneY, OneBeg.Z + OnePrm * (OneEnd.Z - OneBeg.Z))
        Dim TwoPrm As Double = ((TwoBeg.X - OneBeg.X) * OneY - (TwoBeg.Y - OneBeg.Y) * OneX) / DenVal
        ' * Where the point lies on the segments (ends within a relative tolerance)
        Const TolPrm As Double = 0.000000001
        Dim OneEnd0 As Boolean = Math.Abs(OnePrm) <= TolPrm OrElse Math.Abs(OnePrm - 1) <= TolPrm
        Dim TwoEnd0 As Boolean = Math.Abs(TwoPrm) <= TolPrm OrElse Math.Abs(TwoPrm - 1) <= TolPrm
        Dim OneIns As Boolean = OnePrm > TolPrm AndAlso OnePrm < 1 - TolPrm
        Dim TwoIns As Boolean = TwoPrm > TolPrm AndAlso TwoPrm < 1 - TolPrm
        If OneIns AndAlso TwoIns Then Return 1
        If OneEnd0 AndAlso (TwoIns OrElse TwoEnd0) Then Return 3
        If TwoEnd0 AndAlso OneIns Then Return 4
        Return 2
    End Function

    ''' <summary>
    ''' Intersect the line through two points (unbounded, in plan) with a circle. Return the number of
    ''' crossings (0, 1 or 2); the first point is nearer the line's first point.
    ''' </summary>
    Public Function PntIntDirDis(LinBeg As Point3d, LinEnd As Point3d, CenPnt As Point3d, RadVal As Double, ByRef OneInt As Point3d, ByRef TwoInt As Point3d) As Integer
        Dim DirX As Double = LinEnd.X - LinBeg.X, DirY As Double = LinEnd.Y - LinBeg.Y
        Dim QuaA As Double = DirX * DirX + DirY * DirY
        If QuaA = 0 Then Return 0
        Dim OfsX As Double = LinBeg.X - CenPnt.X, OfsY As Double = LinBeg.Y - CenPnt.Y
        Dim QuaB As Double = 2 * (OfsX * DirX + OfsY * DirY)
        Dim QuaC As Double = OfsX * OfsX + OfsY * OfsY - RadVal * RadVal
        Dim DisVal As Double = QuaB * QuaB - 4 * QuaA * QuaC
        If DisVal < -0.000000001 * QuaA Then Return 0
        ' * A tangent line touches once, otherwise the two roots along the line
        Dim SqrVal As Double = Math.Sqrt(Math.Max(0, DisVal))
        Dim OnePrm As Double = (-QuaB - SqrVal) / (2 * QuaA)
        Dim TwoPrm As Double = (-QuaB + SqrVal) / (2 * QuaA)
        OneInt = New Point3d(LinBeg.X + OnePrm * DirX, LinBeg.Y + OnePrm * DirY, LinBeg.Z + OnePrm * (LinEnd.Z - LinBeg.Z))
        TwoInt = New Point3d(LinBeg.X + TwoPrm * DirX, LinBeg.Y + TwoPrm * DirY, LinBeg.Z + TwoPrm * (LinEnd.Z - LinBeg.Z))
        Return If(SqrVal = 0, 1, 2)
    End Function

    ''' <summary>
    ''' Return True when a point lies inside a polygon in plan: the polygon's extents are tested
    ''' first, then its sides; a point on a side counts as inside when UseEdg.
    ''' </summary>
    Public Function PntInPoly(ChkPnt As Point3d, PolExt As Teigha.DatabaseServices.Extents3d, PolLst As List(Of Point3d), UseEdg As Boolean) As Boolean
        If ChkPnt.X < PolExt.MinPoint.X OrElse ChkPnt.X > PolExt.MaxPoint.X OrElse ChkPnt.Y < PolExt.MinPoint.Y OrElse ChkPnt.Y > PolExt.MaxPoint.Y Then Return False
        Return SupExtPoint3d.Encloses(PolLst, ChkPnt, UseEdg)
    End Function

    ''' <summary>Return the point at a horizontal distance from BegPnt towards EndPnt, its elevation on the grade between them</summary>
    Public Function PntOnLine(BegPnt As Point3d, EndPnt As Point3d, DstVal As Double) As Point3d
        Dim HorDis As Double = Distance(BegPnt, EndPnt, False)
        If HorDis = 0 Then Return BegPnt
        Return BegPnt + BegPnt.GetVectorTo(EndPnt) * (DstVal / HorDis)
    End Function

    ''' <summary>
    ''' Intersect the line through OneRay and TwoRay with the plane through three points; IntPnt
    ''' gets the point. Return False (IntPnt unchanged) when the line runs along the plane.
    ''' </summary>
    Public Function RayPlaneIntersect(OneRay As Point3d, TwoRay As Point3d, OnePln As Point3d, TwoPln As Point3d, ThrPln As Point3d, ByRef IntPnt As Point3d) As Boolean
        Dim NrmVec As Vector3d = OnePln.GetVectorTo(TwoPln).CrossProduct(OnePln.GetVectorTo(ThrPln))
        Dim RayVec As Vector3d = OneRay.GetVectorTo(TwoRay)
        Dim DenVal As Double = NrmVec.DotProduct(RayVec)
        If Math.Abs(DenVal) < 0.000000000001 Then Return False
        Dim RayPrm As Double = NrmVec.DotProduct(OneRay.GetVectorTo(OnePln)) / DenVal
        IntPnt = OneRay + RayVec * RayPrm
        Return True
    End Function

End Module
