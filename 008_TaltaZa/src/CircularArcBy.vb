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

End Module
