Imports Teigha.Geometry

''' <summary>
''' A circular curve solved from its begin, middle and end points: centre, radius, turn, delta,
''' lengths and directions, as a survey curve table reports them.
''' </summary>
Public Class ExtCurveX
    Implements IDisposable

    Public Property BegPnt As Point3d
    Public Property ArcMid As Point3d
    Public Property EndPnt As Point3d
    Public Property CenPnt As Point3d
    Public Property Radius As Double
    ''' <summary>True when the curve turns clockwise from begin to end</summary>
    Public Property ClkWis As Boolean
    ''' <summary>Included angle in degrees</summary>
    Public Property TotDeg As Double
    Public Property ArcLen As Double
    Public Property ChdDis As Double
    ''' <summary>Azimuth of the chord from begin to end, degrees</summary>
    Public Property ChdAzi As Double
    Public Property TanLen As Double
    Public Property MidOrd As Double
    ''' <summary>True when the three points define a curve (not in a line)</summary>
    Public Property CrvSol As Boolean
    ''' <summary>Azimuth from the centre to the begin point, degrees</summary>
    Public Property BegAzi As Double
    ''' <summary>Azimuth from the centre to the end point, degrees</summary>
    Public Property EndAzi As Double

    ''' <summary>How the curve is given: "" three points, "CR" chord and radius, "BC" bulge and chord</summary>
    Private SlvMod As String = ""
    Private SlvBul As Double = 0

    Public Sub New(CrvBeg As Point3d, CrvMid As Point3d, CrvEnd As Point3d)
        BegPnt = CrvBeg
        ArcMid = CrvMid
        EndPnt = CrvEnd
        SolvePoints()
    End Sub

    ''' <summary>
    ''' Curve from two values before its points are known: "CR" a chord and a radius (the shorter
    ''' arc, turning counter-clockwise from begin to end), "BC" a polyline bulge and a chord. Set
    ''' BegPnt and EndPnt and call SolvePoints to place it.
    ''' </summary>
    Public Sub New(ValTyp As String, OneVal As Double, TwoVal As Double)
        SlvMod = ValTyp.ToUpper
        Dim TotRad As Double = 0
        Select Case SlvMod
            Case "CR"
                ChdDis = OneVal
                Radius = TwoVal
                CrvSol = ChdDis > 0 AndAlso Radius >= ChdDis / 2
                If CrvSol Then TotRad = 2 * Math.Asin(Math.Min(1.0, ChdDis / (2 * Radius)))
            Case "BC"
                SlvBul = OneVal
                ChdDis = TwoVal
                ClkWis = SlvBul < 0
                CrvSol = SlvBul <> 0 AndAlso ChdDis > 0
                ' * The bulge is the tangent of a quarter of the included angle
                If CrvSol Then
                    TotRad = 4 * Math.Atan(Math.Abs(SlvBul))
                    Radius = ChdDis / (2 * Math.Sin(TotRad / 2))
                End If
        End Select
        If Not CrvSol Then Exit Sub
        TotDeg = TotRad * 180.0 / Math.PI
        ArcLen = Radius * TotRad
        TanLen = Radius * Math.Tan(TotRad / 2)
        MidOrd = Radius * (1 - Math.Cos(TotRad / 2))
    End Sub

    ''' <summary>Solve the curve values from the three points, in plan</summary>
    Public Sub SolvePoints()
        ' * A curve given by values gets its middle point from the chord: the mid ordinate off the
        ' * chord middle, right of the chord for a counter-clockwise turn
        If SlvMod = "CR" OrElse SlvMod = "BC" Then
            If Not CrvSol Then Exit Sub
            Dim SidAzi As Double = ExtMath.Azimuth(BegPnt, EndPnt) + If(ClkWis, 270.0, 90.0)
            Dim ChdMid As New Point3d((BegPnt.X + EndPnt.X) / 2, (BegPnt.Y + EndPnt.Y) / 2, (BegPnt.Z + EndPnt.Z) / 2)
            ArcMid = ExtMath.PntPolar(ChdMid, SidAzi, MidOrd)
        End If
        ChdDis = ExtMath.Distance(BegPnt, EndPnt, False)
        ChdAzi = ExtMath.Azimuth(BegPnt, EndPnt)
        ' * Circumcentre of the three points
        Dim AX As Double = BegPnt.X, AY As Double = BegPnt.Y
        Dim BX As Double = ArcMid.X, BY As Double = ArcMid.Y
        Dim CX As Double = EndPnt.X, CY As Double = EndPnt.Y
        Dim DetVal As Double = 2 * (AX * (BY - CY) + BX * (CY - AY) + CX * (AY - BY))
        CrvSol = Math.Abs(DetVal) > 0.000000001
        If Not CrvSol Then Exit Sub
        Dim SqA As Double = AX * AX + AY * AY, SqB As Double = BX * BX + BY * BY, SqC As Double = CX * CX + CY * CY
        CenPnt = New Point3d((SqA * (BY - CY) + SqB * (CY - AY) + SqC * (AY - BY)) / DetVal,
                             (SqA * (CX - BX) + SqB * (AX - CX) + SqC * (BX - AX)) / DetVal,
                             (BegPnt.Z + EndPnt.Z) / 2)
        Radius = ExtMath.Distance(CenPnt, BegPnt, False)
        ClkWis = DetVal < 0
        ' * Turn from the begin radial to the end radial in the direction of travel
        Dim BegAng As Double = Math.Atan2(AY - CenPnt.Y, AX - CenPnt.X)
        Dim EndAng As Double = Math.Atan2(CY - CenPnt.Y, CX - CenPnt.X)
        Dim TotRad As Double = If(ClkWis, BegAng - EndAng, EndAng - BegAng)
        If TotRad < 0 Then TotRad += 2 * Math.PI
        TotDeg = TotRad * 180.0 / Math.PI
        ArcLen = Radius * TotRad
        TanLen = Radius * Math.Tan(TotRad / 2)
        MidOrd = Radius * (1 - Math.Cos(TotRad / 2))
        BegAzi = ExtMath.Azimuth(CenPnt, BegPnt)
        EndAzi = ExtMath.Azimuth(CenPnt, EndPnt)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
