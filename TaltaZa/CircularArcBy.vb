Imports Teigha.Geometry

''' <summary>
''' Circular arcs built from survey data.
''' </summary>
Public Module CircularArcBy

    ''' <summary>
    ''' Return the arc from one point to another with a polyline bulge (tangent of a quarter of the
    ''' included angle), turning in the direction given.
    ''' </summary>
    Public Function ChordBulge(BegPnt As Point3d, EndPnt As Point3d, BulVal As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Dim ChdLen As Double = ExtMath.Distance(BegPnt, EndPnt, False)
        ' * The middle ordinate is half the chord times the bulge; a counter-clockwise arc bows to
        ' * the right of the chord direction
        Dim MidOrd As Double = Math.Abs(BulVal) * ChdLen / 2
        If ArcDir = ExtCircularArc.ArcDirection.ClockWise Then MidOrd = -MidOrd
        Dim DirX As Double = (EndPnt.X - BegPnt.X) / ChdLen
        Dim DirY As Double = (EndPnt.Y - BegPnt.Y) / ChdLen
        Dim MidPnt As New Point3d((BegPnt.X + EndPnt.X) / 2 + DirY * MidOrd, (BegPnt.Y + EndPnt.Y) / 2 - DirX * MidOrd, (BegPnt.Z + EndPnt.Z) / 2)
        Return New CircularArc3d(BegPnt, MidPnt, EndPnt)
    End Function

    ''' <summary>
    ''' Return the arc from one point to another with a given arc length (longer than the chord),
    ''' turning in the direction given. The included angle solves chord = 2·sin(Δ/2)·length/Δ.
    ''' </summary>
    Public Function ChordLength(BegPnt As Point3d, EndPnt As Point3d, ArcLen As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Dim ChdLen As Double = ExtMath.Distance(BegPnt, EndPnt, False)
        Dim RatVal As Double = ChdLen / ArcLen
        ' * sin(h)/h falls from 1 to 0 as the half angle h goes from 0 to π: bisect for the ratio
        Dim LowAng As Double = 0, HghAng As Double = Math.PI
        For IteIdx As Integer = 1 To 100
            Dim MidAng As Double = (LowAng + HghAng) / 2
            If Math.Sin(MidAng) / MidAng > RatVal Then LowAng = MidAng Else HghAng = MidAng
        Next
        Dim TotAng As Double = LowAng + HghAng
        Return ChordBulge(BegPnt, EndPnt, Math.Tan(TotAng / 4), ArcDir)
    End Function

    ' * Traverse curves: each starts at BegPnt, tangent to the course from BakPnt to BegPnt, and
    ' * turns left (counter-clockwise) or right; angles are decimal degrees.

    ''' <summary>Return the traverse curve with a polyline bulge and a chord length</summary>
    Public Function BulgeChord(BegPnt As Point3d, BakPnt As Point3d, BulVal As Double, ChdLen As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Dim DltRad As Double = 4 * Math.Atan(Math.Abs(BulVal))
        Return Tangential(BegPnt, BakPnt, ChdLen / (2 * Math.Sin(DltRad / 2)), DltRad, ArcDir)
    End Function

    ''' <summary>Return the traverse curve with a chord length and a delta</summary>
    Public Function ChordDelta(BegPnt As Point3d, BakPnt As Point3d, ChdLen As Double, DltDeg As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Dim DltRad As Double = DltDeg * Math.PI / 180
        Return Tangential(BegPnt, BakPnt, ChdLen / (2 * Math.Sin(DltRad / 2)), DltRad, ArcDir)
    End Function

    ''' <summary>Return the traverse curve with a chord length and a radius (the shorter of the two arcs)</summary>
    Public Function ChordRadius(BegPnt As Point3d, BakPnt As Point3d, ChdLen As Double, RadVal As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Return Tangential(BegPnt, BakPnt, RadVal, 2 * Math.Asin(ChdLen / (2 * RadVal)), ArcDir)
    End Function

    ''' <summary>Return the traverse curve with a delta and an arc length</summary>
    Public Function DeltaLength(BegPnt As Point3d, BakPnt As Point3d, DltDeg As Double, ArcLen As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Dim DltRad As Double = DltDeg * Math.PI / 180
        Return Tangential(BegPnt, BakPnt, ArcLen / DltRad, DltRad, ArcDir)
    End Function

    ''' <summary>Return the traverse curve with a delta and a radius</summary>
    Public Function DeltaRadius(BegPnt As Point3d, BakPnt As Point3d, DltDeg As Double, RadVal As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Return Tangential(BegPnt, BakPnt, RadVal, DltDeg * Math.PI / 180, ArcDir)
    End Function

    ''' <summary>Return the traverse curve with an arc length and a radius</summary>
    Public Function LengthRadius(BegPnt As Point3d, BakPnt As Point3d, ArcLen As Double, RadVal As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Return Tangential(BegPnt, BakPnt, RadVal, ArcLen / RadVal, ArcDir)
    End Function

    ''' <summary>Return the traverse curve with a radius and a tangent length</summary>
    Public Function RadiusTangent(BegPnt As Point3d, BakPnt As Point3d, RadVal As Double, TanLen As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Return Tangential(BegPnt, BakPnt, RadVal, 2 * Math.Atan(TanLen / RadVal), ArcDir)
    End Function

    ''' <summary>The arc of a radius and delta (radians) from BegPnt, tangent to the course BakPnt to BegPnt</summary>
    Private Function Tangential(BegPnt As Point3d, BakPnt As Point3d, RadVal As Double, DltRad As Double, ArcDir As ExtCircularArc.ArcDirection) As CircularArc3d
        Dim CrsLen As Double = ExtMath.Distance(BakPnt, BegPnt, False)
        Dim DirX As Double = (BegPnt.X - BakPnt.X) / CrsLen, DirY As Double = (BegPnt.Y - BakPnt.Y) / CrsLen
        ' * The centre lies square to the course, on the side the curve turns to
        Dim TrnSgn As Double = If(ArcDir = ExtCircularArc.ArcDirection.CounterClockWise, 1, -1)
        Dim CenX As Double = BegPnt.X - DirY * RadVal * TrnSgn, CenY As Double = BegPnt.Y + DirX * RadVal * TrnSgn
        Dim BegAng As Double = Math.Atan2(BegPnt.Y - CenY, BegPnt.X - CenX)
        Dim MidAng As Double = BegAng + TrnSgn * DltRad / 2, EndAng As Double = BegAng + TrnSgn * DltRad
        Return New CircularArc3d(BegPnt, New Point3d(CenX + RadVal * Math.Cos(MidAng), CenY + RadVal * Math.Sin(MidAng), BegPnt.Z),
                                 New Point3d(CenX + RadVal * Math.Cos(EndAng), CenY + RadVal * Math.Sin(EndAng), BegPnt.Z))
    End Function

End Module
