Option Explicit On

''' <summary>
''' Angle conventions. A math angle is in radians, counterclockwise from east (the CAD
''' convention for rotations). An azimuth is in degrees, clockwise from north, in [0, 360).
''' </summary>
Public Module GenMath

    ''' <summary>
    ''' Converts an azimuth in degrees to a math angle in radians, in [0, 2π): azimuth 0 (north)
    ''' gives π/2, azimuth 90 (east) gives 0.
    ''' </summary>
    Public Function Azimuth2Math(AziDeg As Double) As Double
        Dim AngRad As Double = Deg2Rad(90.0 - AziDeg)
        Dim TwoPie As Double = 2.0 * Math.PI
        AngRad = AngRad - TwoPie * Math.Floor(AngRad / TwoPie)
        If AngRad >= TwoPie Then AngRad -= TwoPie
        Return AngRad
    End Function

    ''' <summary>
    ''' Converts a math angle in radians to an azimuth in degrees, in [0, 360): π/2 (north)
    ''' gives 0, 0 (east) gives 90, π (west) gives 270.
    ''' </summary>
    Public Function Math2Azimuth(AngRad As Double) As Double
        Return AzimuthNormal(90.0 - Rad2Deg(AngRad))
    End Function

    ''' <summary>
    ''' Brings an azimuth into [0, 360): 450 gives 90, -30 gives 330, 360 gives 0.
    ''' </summary>
    Public Function AzimuthNormal(AziDeg As Double) As Double
        If Double.IsNaN(AziDeg) OrElse Double.IsInfinity(AziDeg) Then Return AziDeg
        Dim RetVal As Double = AziDeg - 360.0 * Math.Floor(AziDeg / 360.0)
        If RetVal >= 360.0 Then RetVal -= 360.0
        If RetVal < 0.0 Then RetVal += 360.0
        Return RetVal
    End Function

    ''' <summary>
    ''' Converts degrees to radians.
    ''' </summary>
    Public Function Deg2Rad(DegVal As Double) As Double
        Return DegVal * Math.PI / 180.0
    End Function

    ''' <summary>
    ''' Converts radians to degrees.
    ''' </summary>
    Public Function Rad2Deg(RadVal As Double) As Double
        Return RadVal * 180.0 / Math.PI
    End Function

    ''' <summary>
    ''' Finds a fraction NumVal / DenVal close to the value, as image tags store numbers (EXIF
    ''' rationals). Continued fractions are followed while both parts fit in an Integer and the
    ''' denominator stays within 1,000,000, or until the fraction is within 1e-9 of the value:
    ''' 0.75 gives 3/4 and 12.5 gives 25/2. Zero gives 0/1. A value too large for an Integer
    ''' numerator, or NaN, gives 0/0, which callers read as "not stored".
    ''' </summary>
    Public Sub RationalEstimate(DblVal As Double, ByRef NumVal As Integer, ByRef DenVal As Integer)
        NumVal = 0 : DenVal = 0
        If Double.IsNaN(DblVal) OrElse Double.IsInfinity(DblVal) Then Exit Sub
        If Math.Abs(DblVal) > Integer.MaxValue Then Exit Sub
        If DblVal = 0.0 Then DenVal = 1 : Exit Sub
        Dim SgnVal As Integer = Math.Sign(DblVal)
        Dim AbsVal As Double = Math.Abs(DblVal)
        ' Convergents h(n) / k(n) of the continued fraction of AbsVal.
        Dim NumPrv As Double = 1, NumCur As Double = Math.Floor(AbsVal)
        Dim DenPrv As Double = 0, DenCur As Double = 1
        Dim RemVal As Double = AbsVal - Math.Floor(AbsVal)
        Const MaxDen As Double = 1000000.0
        While RemVal > 0.000000000001 AndAlso Math.Abs(AbsVal - NumCur / DenCur) > 0.000000001
            Dim InvVal As Double = 1.0 / RemVal
            Dim TrmVal As Double = Math.Floor(InvVal)
            Dim NumNxt As Double = TrmVal * NumCur + NumPrv
            Dim DenNxt As Double = TrmVal * DenCur + DenPrv
            If DenNxt > MaxDen OrElse NumNxt > Integer.MaxValue Then Exit While
            NumPrv = NumCur : NumCur = NumNxt
            DenPrv = DenCur : DenCur = DenNxt
            RemVal = InvVal - TrmVal
        End While
        If NumCur > Integer.MaxValue Then Exit Sub
        NumVal = SgnVal * CInt(NumCur)
        DenVal = CInt(DenCur)
    End Sub

End Module
