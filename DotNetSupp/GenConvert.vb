Option Explicit On

Imports System.Globalization
Imports System.Text

''' <summary>
''' Conversions: whole-number narrowing, byte-order swaps for big-endian files, and reading of
''' degree-minute-second angles and surveyor's bearings into decimal degrees.
''' </summary>
Public Module GenConvert

#Region "Whole numbers"

    ''' <summary>
    ''' Rounds to the nearest Int32, halves away from zero: 4499.9999 gives 4500, 2.5 gives 3.
    ''' Throws OverflowException outside the Int32 range.
    ''' </summary>
    Public Function CInt32(DblVal As Double) As Integer
        Return CInt(Math.Round(DblVal, MidpointRounding.AwayFromZero))
    End Function

    ''' <summary>
    ''' Narrows to an Int16 for 2-byte file fields. Throws OverflowException outside -32768 to
    ''' 32767.
    ''' </summary>
    Public Function CInt16(IntVal As Integer) As Short
        Return CShort(IntVal)
    End Function

#End Region

#Region "Byte order"

    ''' <summary>
    ''' Reverses the byte order of a Double read from a big-endian file.
    ''' </summary>
    Public Function EndianDouble(DblVal As Double) As Double
        Dim BytAry() As Byte = BitConverter.GetBytes(DblVal)
        Array.Reverse(BytAry)
        Return BitConverter.ToDouble(BytAry, 0)
    End Function

    ''' <summary>
    ''' Reverses the byte order of a Single read from a big-endian file.
    ''' </summary>
    Public Function EndianSingle(SngVal As Single) As Single
        Dim BytAry() As Byte = BitConverter.GetBytes(SngVal)
        Array.Reverse(BytAry)
        Return BitConverter.ToSingle(BytAry, 0)
    End Function

    ''' <summary>
    ''' Reverses the byte order of an Int32 read from a big-endian file.
    ''' </summary>
    Public Function EndianInt32(IntVal As Integer) As Integer
        Dim BytAry() As Byte = BitConverter.GetBytes(IntVal)
        Array.Reverse(BytAry)
        Return BitConverter.ToInt32(BytAry, 0)
    End Function

#End Region

#Region "Angles and bearings"

    ''' <summary>
    ''' Reads an angle into decimal degrees. Two forms are taken:
    ''' separate parts, as in 45°30'15", 45d30m15s, "45 30 15" or "45:30:15" (degrees, minutes,
    ''' seconds; the later parts may be left out); or one packed number DDD.MMSS, as typed at
    ''' an azimuth prompt, where 45.3015 is 45°30'15" and 45.30155 is 45°30'15.5".
    ''' A leading "-", or a hemisphere letter S or W before or after the number, makes the
    ''' result negative (N and E are positive). Unreadable text gives 0.
    ''' </summary>
    Public Function Dms2DD(DmsStr As String) As Double
        If String.IsNullOrWhiteSpace(DmsStr) Then Return 0.0
        Dim TmpStr As String = DmsStr.Trim.ToUpperInvariant
        ' In the letter form 45d30m15s the letters are unit marks, not hemispheres, so they are
        ' turned into the symbols first. The letter form needs the "d".
        If TmpStr.Contains("D") Then
            Dim MrkBld As New StringBuilder(TmpStr.Length)
            For ChrIdx As Integer = 0 To TmpStr.Length - 1
                Dim ChrVal As Char = TmpStr(ChrIdx)
                Dim AftNum As Boolean = ChrIdx > 0 AndAlso (Char.IsDigit(TmpStr(ChrIdx - 1)) OrElse TmpStr(ChrIdx - 1) = "."c)
                If AftNum AndAlso ChrVal = "D"c Then
                    MrkBld.Append("°"c)
                ElseIf AftNum AndAlso ChrVal = "M"c Then
                    MrkBld.Append("'"c)
                ElseIf AftNum AndAlso ChrVal = "S"c Then
                    MrkBld.Append(""""c)
                Else
                    MrkBld.Append(ChrVal)
                End If
            Next
            TmpStr = MrkBld.ToString
        End If
        Dim SgnVal As Double = 1.0
        ' Hemisphere letters at either end set the sign and are dropped.
        If TmpStr.StartsWith("S") OrElse TmpStr.StartsWith("W") OrElse TmpStr.EndsWith("S") OrElse TmpStr.EndsWith("W") Then SgnVal = -1.0
        TmpStr = TmpStr.Trim("N"c, "S"c, "E"c, "W"c, " "c)
        If TmpStr.StartsWith("-") Then
            SgnVal = -SgnVal
            TmpStr = TmpStr.Substring(1)
        ElseIf TmpStr.StartsWith("+") Then
            TmpStr = TmpStr.Substring(1)
        End If
        Dim NumLst As List(Of String) = NumberTokens(TmpStr)
        If NumLst.Count = 0 Then Return 0.0
        Dim HasMrk As Boolean = TmpStr.IndexOfAny("°º'"":′″ ".ToCharArray) >= 0
        Dim RetVal As Double
        If NumLst.Count = 1 AndAlso Not HasMrk Then
            RetVal = PackedDms(NumLst(0))
        Else
            RetVal = ReadNum(NumLst(0))
            If NumLst.Count > 1 Then RetVal += ReadNum(NumLst(1)) / 60.0
            If NumLst.Count > 2 Then RetVal += ReadNum(NumLst(2)) / 3600.0
        End If
        Return SgnVal * RetVal
    End Function

    ''' <summary>
    ''' Reads a surveyor's bearing, as FmtBearing writes it ("N 45°30'15" E", also without the
    ''' spaces or with packed DDD.MMSS between the letters), into an azimuth in degrees:
    ''' N..E gives the angle, S..E 180 minus it, S..W 180 plus it, N..W 360 minus it. Text that
    ''' is not framed by N/S and E/W is read as an azimuth angle (FmtDmsAng output) and brought
    ''' into [0, 360).
    ''' </summary>
    Public Function Brg2Az(BrgStr As String) As Double
        If String.IsNullOrWhiteSpace(BrgStr) Then Return 0.0
        Dim TmpStr As String = BrgStr.Trim.ToUpperInvariant
        Dim BegChr As Char = TmpStr(0)
        Dim EndChr As Char = TmpStr(TmpStr.Length - 1)
        If (BegChr = "N"c OrElse BegChr = "S"c) AndAlso (EndChr = "E"c OrElse EndChr = "W"c) AndAlso TmpStr.Length > 2 Then
            Dim AngVal As Double = Math.Abs(Dms2DD(TmpStr.Substring(1, TmpStr.Length - 2).Trim))
            Return QuadrantToAzimuth(BegChr, EndChr, AngVal)
        End If
        Return GenMath.AzimuthNormal(Dms2DD(TmpStr))
    End Function

    ''' <summary>
    ''' Reads a quadrant bearing typed as QDD.MMSS, where the first digit is the quadrant (1 NE,
    ''' 2 SE, 3 SW, 4 NW) and the rest is the packed angle: "245.3000" is S 45°30' E, azimuth
    ''' 134.5. Text starting with a letter is read as a written bearing (see Brg2Az). A missing
    ''' or unknown quadrant gives the angle as an azimuth.
    ''' </summary>
    Public Function BrgQua2Az(BrgStr As String) As Double
        If String.IsNullOrWhiteSpace(BrgStr) Then Return 0.0
        Dim TmpStr As String = BrgStr.Trim
        If Char.IsLetter(TmpStr(0)) Then Return Brg2Az(TmpStr)
        Dim DotIdx As Integer = TmpStr.IndexOf("."c)
        Dim IntStr As String = If(DotIdx < 0, TmpStr, TmpStr.Substring(0, DotIdx))
        Dim FrcStr As String = If(DotIdx < 0, "", TmpStr.Substring(DotIdx))
        If IntStr.Length < 2 OrElse Not Char.IsDigit(IntStr(0)) Then Return GenMath.AzimuthNormal(PackedDms(TmpStr))
        Dim QuaNum As Integer = AscW(IntStr(0)) - AscW("0"c)
        Dim AngVal As Double = PackedDms(IntStr.Substring(1) & FrcStr)
        Select Case QuaNum
            Case 1 : Return QuadrantToAzimuth("N"c, "E"c, AngVal)
            Case 2 : Return QuadrantToAzimuth("S"c, "E"c, AngVal)
            Case 3 : Return QuadrantToAzimuth("S"c, "W"c, AngVal)
            Case 4 : Return QuadrantToAzimuth("N"c, "W"c, AngVal)
        End Select
        Return GenMath.AzimuthNormal(PackedDms(TmpStr))
    End Function

    ''' <summary>
    ''' Azimuth from a quadrant and an angle off the north-south line.
    ''' </summary>
    Private Function QuadrantToAzimuth(NorSou As Char, EasWes As Char, AngVal As Double) As Double
        Dim AziVal As Double
        If NorSou = "N"c AndAlso EasWes = "E"c Then
            AziVal = AngVal
        ElseIf NorSou = "S"c AndAlso EasWes = "E"c Then
            AziVal = 180.0 - AngVal
        ElseIf NorSou = "S"c AndAlso EasWes = "W"c Then
            AziVal = 180.0 + AngVal
        Else
            AziVal = 360.0 - AngVal
        End If
        Return GenMath.AzimuthNormal(AziVal)
    End Function

    ''' <summary>
    ''' Reads DDD.MMSS[s...]: the digits after the point are minutes (two), seconds (two) and
    ''' decimals of seconds. The digits are read as text, so 45.3015 is not disturbed by binary
    ''' rounding.
    ''' </summary>
    Private Function PackedDms(NumStr As String) As Double
        Dim TmpStr As String = NumStr.Trim
        Dim DotIdx As Integer = TmpStr.IndexOf("."c)
        If DotIdx < 0 Then Return ReadNum(TmpStr)
        Dim DegVal As Double = ReadNum(TmpStr.Substring(0, DotIdx))
        Dim FrcStr As String = TmpStr.Substring(DotIdx + 1).PadRight(4, "0"c)
        Dim MinVal As Double = ReadNum(FrcStr.Substring(0, 2))
        Dim SecStr As String = FrcStr.Substring(2, 2)
        If FrcStr.Length > 4 Then SecStr &= "." & FrcStr.Substring(4)
        Dim SecVal As Double = ReadNum(SecStr)
        Return DegVal + MinVal / 60.0 + SecVal / 3600.0
    End Function

    ''' <summary>
    ''' The unsigned decimal numbers in the text, in order.
    ''' </summary>
    Private Function NumberTokens(InpStr As String) As List(Of String)
        Dim NumLst As New List(Of String)
        Dim NumBld As New StringBuilder
        For Each ChrVal As Char In InpStr
            If Char.IsDigit(ChrVal) OrElse (ChrVal = "."c AndAlso NumBld.ToString.IndexOf("."c) < 0) Then
                NumBld.Append(ChrVal)
            ElseIf NumBld.Length > 0 Then
                NumLst.Add(NumBld.ToString)
                NumBld.Clear()
            End If
        Next
        If NumBld.Length > 0 Then NumLst.Add(NumBld.ToString)
        NumLst.RemoveAll(Function(ChkStr) ChkStr = ".")
        Return NumLst
    End Function

    Private Function ReadNum(NumStr As String) As Double
        Dim RetVal As Double
        If Double.TryParse(NumStr, NumberStyles.Float, CultureInfo.InvariantCulture, RetVal) Then Return RetVal
        Return 0.0
    End Function

#End Region

End Module
