Option Explicit On

Imports System.Globalization

''' <summary>
''' Text forms of numbers and angles: format strings for a number of decimals, degrees-
''' minutes-seconds, surveyor's bearings, latitudes and longitudes, significant digits and
''' stations.
''' </summary>
Public Module GenFormat

    ''' <summary>
    ''' A .NET number format with the given decimals, grouped with commas when UseCom is set:
    ''' 3 gives "0.000", 3 with commas "#,##0.000", 0 gives "0". A negative count is taken as 0.
    ''' </summary>
    Public Function FormatStr(DecNum As Integer, UseCom As Boolean) As String
        If DecNum < 0 Then DecNum = 0
        Dim RetStr As String = If(UseCom, "#,##0", "0")
        If DecNum > 0 Then RetStr &= "." & New String("0"c, DecNum)
        Return RetStr
    End Function

    ''' <summary>
    ''' A number with the given count of significant digits, with a point as the decimal
    ''' separator whatever the user's culture, as KML and JavaScript need: 1234.56789 with 6
    ''' gives "1234.57".
    ''' </summary>
    Public Function FormatSig(DblVal As Double, SigNum As Integer) As String
        If SigNum < 1 Then SigNum = 1
        If SigNum > 17 Then SigNum = 17
        Return DblVal.ToString("G" & SigNum.ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Degrees as D°MM'SS" with the given decimals on the seconds: 45.504167 with 0 gives
    ''' 45°30'15", with 2 gives 45°30'15.00". The size of the angle is written without a sign
    ''' (callers add N/S, E/W or a direction word); seconds that round up to 60 carry into the
    ''' minutes and degrees.
    ''' </summary>
    Public Function FmtDmsAng(DegVal As Double, SecDec As Integer) As String
        If Double.IsNaN(DegVal) OrElse Double.IsInfinity(DegVal) Then Return DegVal.ToString(CultureInfo.InvariantCulture)
        If SecDec < 0 Then SecDec = 0
        If SecDec > 8 Then SecDec = 8
        ' The angle is counted in seconds and rounded once, so the carry is exact.
        Dim TotSec As Decimal = Math.Round(CDec(Math.Abs(DegVal)) * 3600D, SecDec, MidpointRounding.AwayFromZero)
        Dim DegNum As Decimal = Decimal.Floor(TotSec / 3600D)
        Dim RemSec As Decimal = TotSec - DegNum * 3600D
        Dim MinNum As Decimal = Decimal.Floor(RemSec / 60D)
        Dim SecNum As Decimal = RemSec - MinNum * 60D
        Dim SecFmt As String = "00" & If(SecDec > 0, "." & New String("0"c, SecDec), "")
        Return DegNum.ToString("0", CultureInfo.InvariantCulture) & "°" &
            MinNum.ToString("00", CultureInfo.InvariantCulture) & "'" &
            SecNum.ToString(SecFmt, CultureInfo.InvariantCulture) & """"
    End Function

    ''' <summary>
    ''' A surveyor's bearing from an azimuth in degrees: the angle off north or south toward
    ''' east or west, degrees in two digits. Azimuth 134.5 gives "S 45°30'00" E". BrgSty 0
    ''' writes the spaces after N/S and before E/W; any other style leaves them out
    ''' ("S45°30'00"E"). Azimuth 0 is "N 00°00'00" E" and 90 is "N 90°00'00" E".
    ''' </summary>
    Public Function FmtBearing(AziDeg As Double, SecDec As Integer, BrgSty As Integer) As String
        Dim AziVal As Double = GenMath.AzimuthNormal(AziDeg)
        Dim NorSou As String, EasWes As String, AngVal As Double
        If AziVal <= 90.0 Then
            NorSou = "N" : EasWes = "E" : AngVal = AziVal
        ElseIf AziVal <= 180.0 Then
            NorSou = "S" : EasWes = "E" : AngVal = 180.0 - AziVal
        ElseIf AziVal <= 270.0 Then
            NorSou = "S" : EasWes = "W" : AngVal = AziVal - 180.0
        Else
            NorSou = "N" : EasWes = "W" : AngVal = 360.0 - AziVal
        End If
        Dim AngStr As String = FmtDmsAng(AngVal, SecDec)
        If AngStr.IndexOf("°"c) = 1 Then AngStr = "0" & AngStr
        Dim SepStr As String = If(BrgSty = 0, " ", "")
        Return NorSou & SepStr & AngStr & SepStr & EasWes
    End Function

    ''' <summary>
    ''' A latitude as D°MM'SS" followed by " N" (zero and north) or " S": -33.5 gives
    ''' 33°30'00" S.
    ''' </summary>
    Public Function FmtLatitude(LatDeg As Double, SecDec As Integer) As String
        Return FmtDmsAng(LatDeg, SecDec) & If(LatDeg < 0.0, " S", " N")
    End Function

    ''' <summary>
    ''' A longitude as D°MM'SS" followed by " E" (zero and east) or " W": -81.25 gives
    ''' 81°15'00" W.
    ''' </summary>
    Public Function FmtLongitude(LonDeg As Double, SecDec As Integer) As String
        Return FmtDmsAng(LonDeg, SecDec) & If(LonDeg < 0.0, " W", " E")
    End Function

    ''' <summary>
    ''' A station in 100-unit stations: 1234.567 with 2 decimals gives "12+34.57", 50 gives
    ''' "0+50.00" and -50 "-0+50.00". The value is rounded first, so 99.999 with 2 gives
    ''' "1+00.00".
    ''' </summary>
    Public Function FmtStation(StaVal As Double, DecNum As Integer) As String
        If DecNum < 0 Then DecNum = 0
        If DecNum > 8 Then DecNum = 8
        Dim RndVal As Decimal = Math.Round(CDec(Math.Abs(StaVal)), DecNum, MidpointRounding.AwayFromZero)
        Dim MajNum As Decimal = Decimal.Floor(RndVal / 100D)
        Dim MinNum As Decimal = RndVal - MajNum * 100D
        Dim MinFmt As String = "00" & If(DecNum > 0, "." & New String("0"c, DecNum), "")
        Dim SgnStr As String = If(StaVal < 0.0 AndAlso RndVal <> 0D, "-", "")
        Return SgnStr & MajNum.ToString("0", CultureInfo.InvariantCulture) & "+" & MinNum.ToString(MinFmt, CultureInfo.InvariantCulture)
    End Function

End Module
