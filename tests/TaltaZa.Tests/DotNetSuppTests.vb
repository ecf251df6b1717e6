Option Explicit On

Imports System.Data
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports DotNetSupp

' Rules of the DotNetSupp support library that the plug-in's jobs rest on: reading numbers,
' angles and bearings from text, writing them back, rounding, binary fields, file names and
' the data files the dialogs save and load. One test per rule, grouped by module.

Public Class GenStringsTests

    <Fact>
    Public Sub ToDoubleReadsInvariantTextAndGivesZeroForJunk()
        ' "1,234.5" must read as 1234.5, so the comma is taken as a group separator and the point
        ' as the decimal mark, as in invariant text. Surrounding spaces are ignored. Empty or
        ' non-numeric text gives 0 instead of throwing, so callers cannot tell junk from a real
        ' zero.
        Assert.Equal(1234.5, "1,234.5".ToDouble)
        Assert.Equal(-0.25, " -0.25 ".ToDouble)
        Assert.Equal(0.0, GenStrings.ToDouble(""))
        Assert.Equal(0.0, GenStrings.ToDouble("abc"))
    End Sub

    <Fact>
    Public Sub ToIntegerRoundsHalfAwayFromZero()
        Assert.Equal(17, GenStrings.ToInteger("17"))
        ' Halves go away from zero: 12.5 gives 13 and -12.5 gives -13. Visual Basic's CInt would
        ' give 12 here, because it rounds halves to even.
        Assert.Equal(13, GenStrings.ToInteger("12.5"))
        Assert.Equal(-13, GenStrings.ToInteger("-12.5"))
        Assert.Equal(0, GenStrings.ToInteger("x"))
    End Sub

    <Fact>
    Public Sub SplitWithEmptySeparatorTakesWords()
        ' With an empty separator, both spaces and dots end a word. "ROADS (03)" therefore yields
        ' "ROADS", and the dotted type name yields its last segment.
        Assert.Equal("Upper", GenStrings.SplitFirst("Upper Case", ""))
        Assert.Equal("ROADS", GenStrings.SplitFirst("ROADS (03)", ""))
        Assert.Equal("BlockReference", GenStrings.SplitLast("Teigha.DatabaseServices.BlockReference", ""))
        Assert.Equal("Photos", GenStrings.SplitLast("C:\Job\Photos", "\"))
        ' A separator at the very end gives an empty last part, not the whole string.
        Assert.Equal("", GenStrings.SplitLast("Name:", ":"))
        Assert.Equal("Elevation", GenStrings.SplitFirst("Elevation:[ELEV]", ":"))
    End Sub

    <Fact>
    Public Sub StripDoubleAndTrimmedGiveCleanColumns()
        ' The input has runs of spaces and two tabs between "10.5" and "20". StripDouble must fold
        ' these to single spaces, or Split(" ") would leave "10.5" and "20" joined or produce
        ' empty columns. Trimmed then trims each entry.
        Dim InpStr As String = "J1  10.5" & vbTab & vbTab & "20   *"
        Dim ColLst As List(Of String) = GenStrings.Trimmed(New List(Of String)(GenStrings.StripDouble(InpStr).Split(" "c)))
        Assert.Equal(New String() {"J1", "10.5", "20", "*"}, ColLst.ToArray)
    End Sub

    <Fact>
    Public Sub SortNumericAlphaSortsNumbersByValue()
        ' Pure numbers come first, ordered by value (1, 2, 10 rather than 1, 10, 2). Text entries
        ' follow with case ignored. "a2" sorts before "A10" because the digit runs compare as 2
        ' against 10.
        Dim StrLst As New List(Of String) From {"10", "B2", "2", "A10", "a2", "1"}
        StrLst.SortNumericAlpha()
        Assert.Equal(New String() {"1", "2", "10", "a2", "A10", "B2"}, StrLst.ToArray)
    End Sub

    <Fact>
    Public Sub ExtractTakesTextBetweenMarks()
        ' Returns the text between the opening and closing marks. When the marks are absent the
        ' result is empty, not the input.
        Assert.Equal("03", GenStrings.Extract("ROADS (03)", "(", ")"))
        Assert.Equal("", GenStrings.Extract("ROADS", "(", ")"))
    End Sub

    <Fact>
    Public Sub ContainsPartMatchesWordFragmentsIgnoringCase()
        ' Part matching is a case-insensitive substring test, so "BEARING" is found inside
        ' "Bearings". Full matching needs the whole word, so it fails here.
        Dim WrdLst As New List(Of String) From {"Chord", "Bearings"}
        Assert.True(GenStrings.Contains(WrdLst, New List(Of String) From {"BEARING"}, GenStrings.EqualType.Part))
        Assert.False(GenStrings.Contains(WrdLst, New List(Of String) From {"BEARING"}, GenStrings.EqualType.Full))
    End Sub

    <Fact>
    Public Sub ToCaseFollowsTheGridActionNumbers()
        ' Title case also lowers the rest of each word, so "nORTH" becomes "North".
        Assert.Equal("Main Street North", GenStrings.ToCase("MAIN street nORTH", GenStrings.CaseMethod.Title))
        ' The enum is built from the bare number 3, as the grid actions pass it. Value 3 must stay
        ' sentence case: each sentence starts upper case and the rest is lowered.
        Assert.Equal("First one. Second one", GenStrings.ToCase("FIRST ONE. second ONE", CType(3, GenStrings.CaseMethod)))
    End Sub

    <Fact>
    Public Sub ToDateReadsPackedHeaderDates()
        ' Fourteen digits read as yyyyMMddHHmmss, and eight digits as a date at midnight. Anything
        ' unparseable returns Date.MinValue, which callers have to test for.
        Assert.Equal(New Date(2024, 3, 5, 14, 7, 9), GenStrings.ToDate("20240305140709"))
        Assert.Equal(New Date(2024, 3, 5), GenStrings.ToDate("20240305"))
        Assert.Equal(Date.MinValue, GenStrings.ToDate("no date"))
    End Sub

    <Fact>
    Public Sub RightCharsAlignsNumbersInAField()
        ' Short text is padded on the left to the field width. Longer text keeps its rightmost
        ' characters, so "12345" in three places gives "345".
        Assert.Equal("  7", GenStrings.RightChars("7", 3, " "))
        Assert.Equal("345", GenStrings.RightChars("12345", 3, " "))
    End Sub

End Class

Public Class GenDoubleTests

    <Fact>
    Public Sub RoundToRoundsWrittenDecimalsHalfAwayFromZero()
        ' 2.675 must round to 2.68, although the stored double lies just below 2.675 and a plain
        ' binary rounding would give 2.67. Negative digit counts round to tens or hundreds: 1234.5
        ' gives 1200. Any noise past the last digit is dropped.
        Assert.Equal(2.68, GenDouble.RoundTo(2.675, 2))
        Assert.Equal(-2.68, GenDouble.RoundTo(-2.675, 2))
        Assert.Equal(1200.0, GenDouble.RoundTo(1234.5, -2))
        Assert.Equal(100.0, GenDouble.RoundTo(100.0004, 3))
    End Sub

    <Fact>
    Public Sub RoundBySignedStepEnclosesTheRange()
        ' A positive step rounds up to the next multiple, and a negative step rounds down: 12.3
        ' gives 15 or 10, and -12.3 with -5 gives -15. Exact multiples such as 240 stay put. 0.25
        ' by 0.1 must equal 0.3 exactly, with no binary tail.
        Assert.Equal(15.0, GenDouble.RoundBy(12.3, 5))
        Assert.Equal(10.0, GenDouble.RoundBy(12.3, -5))
        Assert.Equal(240.0, GenDouble.RoundBy(240.0, 5))
        Assert.Equal(-15.0, GenDouble.RoundBy(-12.3, -5))
        Assert.Equal(0.3, GenDouble.RoundBy(0.25, 0.1))
    End Sub

    <Fact>
    Public Sub StatisticsOfAList()
        ' Sorted, the values are 1, 2, 4, 5. The count is even, so the median is (2+4)/2 = 3, and
        ' the average is 12/4 = 3.
        Dim DblLst As New List(Of Double) From {5, 1, 4, 2}
        Assert.Equal(3.0, GenDouble.Median(DblLst))
        Assert.Equal(1.0, GenDouble.Minimum(DblLst))
        Assert.Equal(3.0, GenDouble.Average(DblLst))
        ' The list keeps its order after Median, so Median must sort a copy.
        Assert.Equal(New Double() {5, 1, 4, 2}, DblLst.ToArray)
        ' An empty list gives 0 rather than an exception.
        Assert.Equal(0.0, GenDouble.Median(New List(Of Double)))
    End Sub

    <Fact>
    Public Sub BetweenTakesLimitsInEitherOrder()
        ' Both ends are inclusive, and the limits may come in either order.
        Assert.True(GenDouble.Between(15, 20, 10))
        Assert.True(GenDouble.Between(10, 10, 20))
        Assert.False(GenDouble.Between(9, 20, 10))
    End Sub

    <Fact>
    Public Sub DivideByZeroGivesZero()
        ' Dividing by zero gives 0, not Infinity or NaN. The second line checks the same method in
        ' extension form.
        Assert.Equal(0.0, GenDouble.DivideBy(5, 0))
        Assert.Equal(2.5, 5.0.DivideBy(2))
    End Sub

End Class

Public Class GenMathTests

    <Fact>
    Public Sub AzimuthAndMathAngleConvertBothWays()
        ' Azimuth is in degrees, clockwise from north. The math angle is in radians,
        ' counter-clockwise from east. So azimuth 0 is π/2, 90 is 0 and 270 is π.
        Assert.Equal(Math.PI / 2, GenMath.Azimuth2Math(0), 12)
        Assert.Equal(0.0, GenMath.Azimuth2Math(90), 12)
        Assert.Equal(Math.PI, GenMath.Azimuth2Math(270), 12)
        Assert.Equal(0.0, GenMath.Math2Azimuth(Math.PI / 2), 12)
        Assert.Equal(270.0, GenMath.Math2Azimuth(Math.PI), 12)
        ' 359.9 checks that the round trip does not come back as a negative azimuth.
        For Each AziDeg As Double In {0.0, 12.5, 135.0, 359.9}
            Assert.Equal(AziDeg, GenMath.Math2Azimuth(GenMath.Azimuth2Math(AziDeg)), 9)
        Next
    End Sub

    <Fact>
    Public Sub AzimuthNormalKeepsZeroToThreeSixty()
        ' Results fall in [0, 360), so 360 itself maps to 0.
        Assert.Equal(90.0, GenMath.AzimuthNormal(450))
        Assert.Equal(330.0, GenMath.AzimuthNormal(-30))
        Assert.Equal(0.0, GenMath.AzimuthNormal(360))
    End Sub

    <Fact>
    Public Sub RationalEstimateFindsSmallFractions()
        Dim NumVal As Integer, DenVal As Integer
        ' 0.75 comes back in lowest terms as 3/4, and values above one work too: 12.5 is 25/2.
        GenMath.RationalEstimate(0.75, NumVal, DenVal)
        Assert.Equal(3, NumVal) : Assert.Equal(4, DenVal)
        GenMath.RationalEstimate(12.5, NumVal, DenVal)
        Assert.Equal(25, NumVal) : Assert.Equal(2, DenVal)
        ' An irrational value must still give a denominator within one million whose quotient
        ' matches π to eight decimals.
        GenMath.RationalEstimate(Math.PI, NumVal, DenVal)
        Assert.InRange(DenVal, 1, 1000000)
        Assert.Equal(Math.PI, NumVal / DenVal, 8)
    End Sub

End Class

Public Class GenConvertTests

    <Fact>
    Public Sub Dms2DDReadsPackedAndMarkedAngles()
        ' In the packed form DDD.MMSS, 45.3015 is 45 + 30/60 + 15/3600 = 45.5041666…. The same
        ' angle must read identically with degree, minute and second marks or with d, m and s
        ' letters. Space-separated parts work as well: "45 30" is 45.5.
        Assert.Equal(45.504166666666667, GenConvert.Dms2DD("45.3015"), 12)
        Assert.Equal(45.504166666666667, GenConvert.Dms2DD("45°30'15"""), 12)
        Assert.Equal(45.5, GenConvert.Dms2DD("45 30"), 12)
        ' An S or W hemisphere letter, before or after the angle, makes the result negative.
        Assert.Equal(-33.5, GenConvert.Dms2DD("33°30'00"" S"), 12)
        Assert.Equal(-81.25, GenConvert.Dms2DD("W81°15'"), 12)
        Assert.Equal(45.504166666666667, GenConvert.Dms2DD("45d30m15s"), 12)
    End Sub

    <Fact>
    Public Sub Brg2AzReadsBearingsInAllQuadrants()
        ' The quadrant decides the azimuth. N θ E gives θ, and S θ E gives 180−θ = 134.5. S θ W
        ' gives 180+θ = 225.5, and N θ W gives 360−θ = 314.5. Spaces are optional, and an angle
        ' without letters passes through as an azimuth.
        Assert.Equal(45.5, GenConvert.Brg2Az("N 45°30'00"" E"), 9)
        Assert.Equal(134.5, GenConvert.Brg2Az("S 45°30'00"" E"), 9)
        Assert.Equal(225.5, GenConvert.Brg2Az("S45°30'00""W"), 9)
        Assert.Equal(314.5, GenConvert.Brg2Az("N 45°30'00"" W"), 9)
        Assert.Equal(200.25, GenConvert.Brg2Az("200°15'00"""), 9)
    End Sub

    <Fact>
    Public Sub BearingTextRoundTripsThroughFmtBearing()
        ' The list includes each cardinal direction, where the quadrant letters are at their
        ' boundaries. Both formatted forms must read back within six decimals.
        For Each AziDeg As Double In {0.0, 10.25, 90.0, 134.5, 180.0, 225.75, 270.0, 314.5}
            Assert.Equal(AziDeg, GenConvert.Brg2Az(GenFormat.FmtBearing(AziDeg, 2, 0)), 6)
            Assert.Equal(AziDeg, GenConvert.Brg2Az(GenFormat.FmtDmsAng(AziDeg, 2)), 6)
        Next
    End Sub

    <Fact>
    Public Sub BrgQua2AzReadsQuadrantDigit()
        ' The leading digit names the quadrant: 1 NE, 2 SE, 3 SW and 4 NW. The rest is a packed
        ' angle, so 45.3000 is 45.5 before the quadrant rule is applied.
        Assert.Equal(45.5, GenConvert.BrgQua2Az("145.3000"), 9)
        Assert.Equal(134.5, GenConvert.BrgQua2Az("245.3000"), 9)
        Assert.Equal(225.5, GenConvert.BrgQua2Az("345.3000"), 9)
        Assert.Equal(314.5, GenConvert.BrgQua2Az("445.3000"), 9)
    End Sub

    <Fact>
    Public Sub CInt32RoundsHalfAwayFromZero()
        ' Halves round away from zero. Values just under a whole number round to it, as 4499.9999
        ' gives 4500.
        Assert.Equal(4500, GenConvert.CInt32(4499.9999))
        Assert.Equal(3, GenConvert.CInt32(2.5))
        Assert.Equal(-3, GenConvert.CInt32(-2.5))
    End Sub

End Class

Public Class GenFormatTests

    <Fact>
    Public Sub FmtDmsAngCarriesRoundedSeconds()
        ' Minutes and seconds take two digits each. For 45.99999, the seconds come to 59.964 and
        ' round to 60, which must carry into the degrees to give 46°00'00". A negative angle loses
        ' its sign; hemisphere letters are added by the latitude and longitude formatters.
        Assert.Equal("45°30'15""", GenFormat.FmtDmsAng(45.504166666666667, 0))
        Assert.Equal("45°30'15.00""", GenFormat.FmtDmsAng(45.504166666666667, 2))
        Assert.Equal("46°00'00""", GenFormat.FmtDmsAng(45.99999, 0))
        Assert.Equal("33°30'00""", GenFormat.FmtDmsAng(-33.5, 0))
    End Sub

    <Fact>
    Public Sub FmtBearingNamesTheQuadrant()
        ' The arguments are azimuth, second decimals and style. Degrees are padded to two digits,
        ' so 185 gives "S 05°…W". Style 1 drops the spaces around the quadrant letters.
        Assert.Equal("N 45°30'00"" E", GenFormat.FmtBearing(45.5, 0, 0))
        Assert.Equal("S 45°30'00"" E", GenFormat.FmtBearing(134.5, 0, 0))
        Assert.Equal("S 05°00'00"" W", GenFormat.FmtBearing(185, 0, 0))
        Assert.Equal("N45°30'00""W", GenFormat.FmtBearing(314.5, 0, 1))
    End Sub

    <Fact>
    Public Sub LatitudeAndLongitudeCarryTheHemisphere()
        ' Negative latitude gives S and negative longitude gives W. Zero latitude counts as N.
        ' Degrees here are not padded.
        Assert.Equal("33°30'00"" S", GenFormat.FmtLatitude(-33.5, 0))
        Assert.Equal("81°15'00"" W", GenFormat.FmtLongitude(-81.25, 0))
        Assert.Equal("0°00'00"" N", GenFormat.FmtLatitude(0, 0))
    End Sub

    <Fact>
    Public Sub FormatStrBuildsNumberFormats()
        ' The decimal count sets the zeros after the point, and True adds digit grouping. The last
        ' assert formats with the invariant culture so the expected separators do not depend on
        ' the machine.
        Assert.Equal("0.000", GenFormat.FormatStr(3, False))
        Assert.Equal("#,##0.00", GenFormat.FormatStr(2, True))
        Assert.Equal("0", GenFormat.FormatStr(0, False))
        Assert.Equal("1,234.57", 1234.567.ToString(GenFormat.FormatStr(2, True), Globalization.CultureInfo.InvariantCulture))
    End Sub

    <Fact>
    Public Sub FmtStationWritesHundredUnitStations()
        ' Hundreds go before the plus sign and the remainder follows with two whole digits:
        ' 1234.567 gives 12+34.57. Rounding must happen before the split, so 99.999 gives 1+00.00
        ' and not 0+100.00. A negative station keeps its minus sign in front.
        Assert.Equal("12+34.57", GenFormat.FmtStation(1234.567, 2))
        Assert.Equal("0+50.00", GenFormat.FmtStation(50, 2))
        Assert.Equal("-0+50.00", GenFormat.FmtStation(-50, 2))
        Assert.Equal("1+00.00", GenFormat.FmtStation(99.999, 2))
    End Sub

    <Fact>
    Public Sub FormatSigUsesAPointWhateverTheCulture()
        ' Six significant digits leave two decimals for 1234.56789. The decimal mark is a point
        ' whatever the current culture.
        Assert.Equal("1234.57", GenFormat.FormatSig(1234.56789, 6))
    End Sub

End Class

Public Class GenBinaryTests

    <Fact>
    Public Sub LittleEndianFieldsReadBackWithBinaryReader()
        Using MemStm As New MemoryStream
            ' The last argument, leaveOpen True, keeps the stream usable after the writer is
            ' disposed, so the same bytes can be read back.
            Using BinWtr As New BinaryWriter(MemStm, Encoding.ASCII, True)
                ' Order code 1 writes little-endian, matching what BinaryReader expects.
                GenBinary.WriteByte(BinWtr, 7, 1)
                GenBinary.WriteInt16(BinWtr, -1234S, 1)
                GenBinary.WriteInt32(BinWtr, 123456789, 1)
                GenBinary.WriteSingle(BinWtr, 1.5F, 1)
                GenBinary.WriteDouble(BinWtr, 1234567.125, 1)
                ' Strings are written as fixed-width fields. "AB" in width 4 is padded with two
                ' null characters, which the last read checks.
                GenBinary.WriteString(BinWtr, "tin02", 5, False)
                GenBinary.WriteString(BinWtr, "AB", 4, False)
            End Using
            ' The field widths add to 1+2+4+4+8+5+4 = 28 bytes. A stray length prefix or
            ' terminator would change this total.
            Assert.Equal(1 + 2 + 4 + 4 + 8 + 5 + 4, CInt(MemStm.Length))
            MemStm.Position = 0
            Using BinRdr As New BinaryReader(MemStm, Encoding.ASCII)
                Assert.Equal(CByte(7), BinRdr.ReadByte)
                Assert.Equal(-1234S, BinRdr.ReadInt16)
                Assert.Equal(123456789, BinRdr.ReadInt32)
                Assert.Equal(1.5F, BinRdr.ReadSingle)
                Assert.Equal(1234567.125, BinRdr.ReadDouble)
                Assert.Equal("tin02", New String(BinRdr.ReadChars(5)))
                Assert.Equal("AB" & ControlChars.NullChar & ControlChars.NullChar, New String(BinRdr.ReadChars(4)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BigEndianFieldsReadBackThroughEndianSwaps()
        Using MemStm As New MemoryStream
            Using BinWtr As New BinaryWriter(MemStm, Encoding.ASCII, True)
                ' Order code 2 writes big-endian. BinaryReader reads little-endian, so each value
                ' must pass through the matching swap helper to come back intact.
                GenBinary.WriteInt32(BinWtr, 123456789, 2)
                GenBinary.WriteSingle(BinWtr, -2.25F, 2)
                GenBinary.WriteDouble(BinWtr, 4567.875, 2)
            End Using
            Dim BytAry() As Byte = MemStm.ToArray
            ' Pinning the raw bytes of the first field means the check does not rest only on the
            ' writers and swap helpers agreeing with each other.
            Assert.Equal(New Byte() {&H7, &H5B, &HCD, &H15}, BytAry.Take(4).ToArray)
            MemStm.Position = 0
            Using BinRdr As New BinaryReader(MemStm)
                Assert.Equal(123456789, GenConvert.EndianInt32(BinRdr.ReadInt32))
                Assert.Equal(-2.25F, GenConvert.EndianSingle(BinRdr.ReadSingle))
                Assert.Equal(4567.875, GenConvert.EndianDouble(BinRdr.ReadDouble))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GeoKeyBytesReadAsUnsignedShorts()
        ' Bytes are paired low byte first and read as unsigned: (1,0) gives 1, (0,12) gives 3072
        ' and (255,255) gives 65535 rather than -1. The odd trailing byte 9 is dropped.
        Assert.Equal(New Integer() {1, 3072, 65535}, GenByteArray.ToIntList(New Byte() {1, 0, 0, 12, 255, 255, 9}).ToArray)
    End Sub

End Class

Public Class GenSystemTests

    <Fact>
    Public Sub ExtFiltersAndExtContainsReadFilterEntries()
        Dim FltLst As New List(Of String) From {"LAS Point Cloud (*.las)", "Tagged Image (*.tif;*.tiff)"}
        ' Each "Description (*.ext;…)" entry becomes a "Description|patterns" pair. A leading "All
        ' Supported Files" entry joins every pattern.
        Assert.Equal("All Supported Files|*.las;*.tif;*.tiff|LAS Point Cloud (*.las)|*.las|Tagged Image (*.tif;*.tiff)|*.tif;*.tiff", GenSystem.ExtFilters(FltLst))
        ' Extension lookup ignores case and works with or without the leading dot.
        Assert.True(GenSystem.ExtContains(FltLst, ".LAS"))
        Assert.True(GenSystem.ExtContains(FltLst, "tiff"))
        Assert.False(GenSystem.ExtContains(FltLst, ".laz"))
    End Sub

    <Fact>
    Public Sub FileNameAppendedKeepsFolderAndSwapsExtension()
        ' The suffix goes before the extension. The dot in the folder "a.b" is not taken for an
        ' extension. An empty new extension keeps the old one.
        Assert.Equal("C:\a.b\site (Grounded).laz", GenSystem.FileNameAppended("C:\a.b\site.las", " (Grounded)", ".laz"))
        Assert.Equal("C:\a\site (3 Steps).laz", GenSystem.FileNameAppended("C:\a\site.laz", " (3 Steps)", ""))
    End Sub

    <Fact>
    Public Sub RelativeLinksRoundTrip()
        ' A base ending in a file name uses that file's folder, and a base ending in "\" is itself
        ' the folder. A target on another drive comes back absolute.
        Assert.Equal("Photos\a.jpg", GenSystem.GetRelativePath("C:\Job\site.dwg", "C:\Job\Photos\a.jpg"))
        Assert.Equal("..\Photos\a.jpg", GenSystem.GetRelativePath("C:\Job\Dwg\", "C:\Job\Photos\a.jpg"))
        Assert.Equal("D:\x.jpg", GenSystem.GetRelativePath("C:\Job\site.dwg", "D:\x.jpg"))
        ' Reversal resolves "..\" against the folder of the base file. It must also accept
        ' forward-slash paths.
        Assert.Equal("C:\Job\Photos\a.jpg", GenSystem.GetRelativeRev("C:\Job\Dwg\site.dwg", "..\Photos\a.jpg"))
        Assert.Equal("/srv/job/img/a.jpg", GenSystem.GetRelativeRev("/srv/job/dwg/site.dwg", "../img/a.jpg"))
        Assert.True(GenSystem.IsRelativeName("Photos\a.jpg"))
        Assert.False(GenSystem.IsRelativeName("C:\Photos\a.jpg"))
    End Sub

    <Fact>
    Public Sub SwapWithExchangesValues()
        Dim ValOne As Double = 1, ValTwo As Double = 2
        ' Both arguments are passed by reference, so the caller's variables are exchanged.
        GenSystem.SwapWith(ValOne, ValTwo)
        Assert.Equal(2.0, ValOne) : Assert.Equal(1.0, ValTwo)
    End Sub

End Class

Public Class GenDateTimeTests

    <Fact>
    Public Sub DateTimeKeysAreDigitsAndNeverRepeat()
        ' Two hundred rapid calls must all differ, even when several fall within one millisecond.
        ' Every key must be seventeen digits.
        Dim KeyLst As New List(Of String)
        For KeyIdx As Integer = 1 To 200
            KeyLst.Add(GenDateTime.DateTimeKey(Nothing))
        Next
        Assert.Equal(KeyLst.Count, KeyLst.Distinct.Count)
        Assert.All(KeyLst, Sub(KeyStr) Assert.Matches("^\d{17}$", KeyStr))
        ' The form is yyyyMMddHHmmssfff. A given date with no milliseconds ends in 000.
        Assert.Equal("20240305140709000", GenDateTime.DateTimeKey(New Date(2024, 3, 5, 14, 7, 9)))
    End Sub

    <Fact>
    Public Sub GuidKeyGivesFolderAndIfcForms()
        ' True gives 32 lower-case hexadecimal digits with no hyphens. False gives a 22-character
        ' compressed form whose first character is 0–3, drawn from digits, letters, "_" and "$".
        Assert.Matches("^[0-9a-f]{32}$", GenDateTime.GuidKey(True))
        Assert.Matches("^[0-3][0-9A-Za-z_$]{21}$", GenDateTime.GuidKey(False))
    End Sub

End Class

Public Class GenExcelFuncTests

    <Fact>
    Public Sub ColumnLettersAndCellReferences()
        ' The column number may be passed as an integer or as text. 27 is "AA", and 703 is "AAA",
        ' because 26 one-letter and 676 two-letter columns come first.
        Assert.Equal("A", GenExcelFunc.ColumnLetter(1))
        Assert.Equal("Z", GenExcelFunc.ColumnLetter("26"))
        Assert.Equal("AA", GenExcelFunc.ColumnLetter(27))
        Assert.Equal("AAA", GenExcelFunc.ColumnLetter(703))
        ' Item1 is the row and Item2 the column. "AB" is 1×26 + 2 = 28.
        Dim CelPir As GenInteger.IntegerPair = GenExcelFunc.ExcelRowCol("AB99")
        Assert.Equal(99, CelPir.Item1) : Assert.Equal(28, CelPir.Item2)
    End Sub

End Class

Public Class GenDataTableTests

    <Fact>
    Public Sub FieldAnalyzeTypesTextColumnsButKeepsHandlesAndCodes()
        Dim SrcTab As New DataTable("XD")
        For Each ColNam As String In {"Handle", "Count", "Depth", "Zip", "Flag", "Name"}
            SrcTab.Columns.Add(ColNam, GetType(String))
        Next
        ' "1FF" is not a number and "00501" would lose its leading zeros, so those columns stay
        ' strings. The other columns hold only integers, decimals or booleans.
        SrcTab.Rows.Add("100", "3", "1.5", "00501", "True", "A")
        SrcTab.Rows.Add("1FF", "4", "", "10001", "false", "B")
        ' FieldAnalyze returns a new table with converted columns. Mixed-case "True" and "false"
        ' are both accepted as Boolean.
        Dim NewTab As DataTable = GenDataTable.FieldAnalyze(SrcTab)
        Assert.Equal(GetType(String), NewTab.Columns("Handle").DataType)
        Assert.Equal(GetType(Integer), NewTab.Columns("Count").DataType)
        Assert.Equal(GetType(Double), NewTab.Columns("Depth").DataType)
        Assert.Equal(GetType(String), NewTab.Columns("Zip").DataType)
        Assert.Equal(GetType(Boolean), NewTab.Columns("Flag").DataType)
        Assert.Equal(1.5, NewTab.Rows(0)("Depth"))
        ' An empty cell in a Double column becomes DBNull rather than 0.
        Assert.True(IsDBNull(NewTab.Rows(1)("Depth")))
    End Sub

    <Fact>
    Public Sub FieldAnalyzeGivesDbfFields()
        Dim ValDic As New Dictionary(Of String, List(Of String)) From {
            {"ELEV", New List(Of String) From {"12.5", "100.25", "-3"}},
            {"NAME", New List(Of String) From {"Curb", "Sidewalk"}}}
        ' The numeric field takes the most decimal places seen, 2 from "100.25", and that value's
        ' six characters as its length. The text field takes the longest value, "Sidewalk", for
        ' eight characters.
        Dim FldLst As List(Of GenDataTable.DataField) = GenDataTable.FieldAnalyze(ValDic)
        Assert.Equal("N", FldLst(0).FldTyp) : Assert.Equal(2, FldLst(0).FldDec) : Assert.Equal(6, FldLst(0).FldLen)
        Assert.Equal("C", FldLst(1).FldTyp) : Assert.Equal(8, FldLst(1).FldLen)
    End Sub

    <Fact>
    Public Sub WorkbookRoundTripsWithoutExcel()
        Dim FilNam As String = Path.Combine(Path.GetTempPath, "DotNetSuppTest_" & Guid.NewGuid.ToString("N") & ".xlsx")
        Try
            Using DatSet As New DataSet
                Dim DatTab As DataTable = DatSet.Tables.Add("Points")
                DatTab.Columns.Add("Name", GetType(String))
                DatTab.Columns.Add("Elev", GetType(Double))
                DatTab.Columns.Add("Used", GetType(Boolean))
                ' The first name holds XML-special characters and the second a leading space; both
                ' must survive the save and load.
                DatTab.Rows.Add("P<1> & ""2""", 12.5, True)
                DatTab.Rows.Add(" lead", 1234567.125, False)
                ' The workbook is written directly, with no spreadsheet program needed.
                GenDataTable.SaveXLSx(DatSet, FilNam, True)
            End Using
            Using DatSet As New DataSet
                GenDataTable.LoadXLSx(DatSet, FilNam)
                Dim DatTab As DataTable = DatSet.Tables("Points")
                Assert.Equal(New String() {"Name", "Elev", "Used"}, DatTab.Columns.Cast(Of DataColumn).Select(Function(DatCol) DatCol.ColumnName).ToArray)
                Assert.Equal(2, DatTab.Rows.Count)
                Assert.Equal("P<1> & ""2""", DatTab.Rows(0)("Name"))
                ' Loaded cells come back as strings, so 12.5 reads as "12.5" and True as "True".
                ' Column order and the sheet's table name are preserved.
                Assert.Equal("12.5", DatTab.Rows(0)("Elev"))
                Assert.Equal("True", DatTab.Rows(0)("Used"))
                Assert.Equal(" lead", DatTab.Rows(1)("Name"))
                Assert.Equal("1234567.125", DatTab.Rows(1)("Elev"))
            End Using
        Finally
            If File.Exists(FilNam) Then File.Delete(FilNam)
        End Try
    End Sub

    <Fact>
    Public Sub DataZipRoundTripsATable()
        Dim FilNam As String = Path.Combine(Path.GetTempPath, "DotNetSuppTest_" & Guid.NewGuid.ToString("N") & ".smi")
        Try
            Dim OutTab As New DataTable("SET-SMI")
            OutTab.Columns.Add("Fil", GetType(String))
            OutTab.Columns.Add("Drw", GetType(Boolean))
            OutTab.Rows.Add("roads.shp", True)
            GenDataTable.SaveData(OutTab, FilNam)
            Dim InpTab As New DataTable("SET-SMI")
            ' LoadData builds the columns itself. "Drw" must come back as a Boolean, not the text
            ' "True", for the equality to hold.
            GenDataTable.LoadData(InpTab, FilNam)
            Assert.Equal(1, InpTab.Rows.Count)
            Assert.Equal("roads.shp", InpTab.Rows(0)("Fil"))
            Assert.Equal(True, InpTab.Rows(0)("Drw"))
        Finally
            If File.Exists(FilNam) Then File.Delete(FilNam)
        End Try
    End Sub

End Class

Public Class SupGenDictionaryTests

    <Fact>
    Public Sub IniSectionRoundTripsAndKeepsOtherSections()
        Dim FilNam As String = Path.Combine(Path.GetTempPath, "DotNetSuppTest_" & Guid.NewGuid.ToString("N") & ".ini")
        Try
            ' A separate section is written first so the check can prove it survives untouched.
            File.WriteAllLines(FilNam, {"[Other]", "Key=Keep"})
            Dim OutDic As New Dictionary(Of String, String) From {{"SrvKey", "osm"}, {"LatMin", "40.5"}}
            ' Only the named section is written. Reading it back must give exactly the two saved
            ' keys.
            OutDic.WriteIniFile(FilNam, "TMS Config 9.0")
            Dim InpDic As New Dictionary(Of String, String)
            InpDic.ReadIniFile(FilNam, "TMS Config 9.0")
            Assert.Equal("osm", InpDic("SrvKey"))
            Assert.Equal("40.5", InpDic("LatMin"))
            Assert.Equal(2, InpDic.Count)
            Dim OthDic As New Dictionary(Of String, String)
            OthDic.ReadIniFile(FilNam, "Other")
            Assert.Equal("Keep", OthDic("Key"))
        Finally
            If File.Exists(FilNam) Then File.Delete(FilNam)
        End Try
    End Sub

    <Fact>
    Public Sub SortAndRenameKeepOrderRules()
        Dim DicObj As New Dictionary(Of String, String) From {{"b", "2"}, {"A", "1"}, {"c", "3"}}
        ' Entries are reordered by key.
        SupGenDictionary.Sort(DicObj)
        Assert.Equal(New String() {"A", "b", "c"}, DicObj.Keys.ToArray)
        ' Renaming keeps the entry in its place with its value unchanged.
        SupGenDictionary.Rename(DicObj, "b", "B2")
        Assert.Equal(New String() {"A", "B2", "c"}, DicObj.Keys.ToArray)
        Assert.Equal("2", DicObj("B2"))
    End Sub

End Class

Public Class GenColorTests

    <Fact>
    Public Sub ColourTextForms()
        Dim ColVal As Color = Color.FromArgb(255, 255, 128, 0)
        ' The value is orange. The ABGR form is lower case with alpha first and red last; the HTML
        ' form is upper-case RGB.
        Assert.Equal("ff0080ff", GenColor.ToEarthABGR(ColVal))
        Assert.Equal("#FF8000", GenColor.ToHtmlRGB(ColVal))
        Assert.Equal("rgb(255, 128, 0)", GenColor.ToJavaRGB(ColVal))
        ' Each channel is multiplied and capped at 255: 128×2 = 256 becomes 255, and 0 stays 0.
        Dim AdjCol As Color = GenColor.Adjust(ColVal, 2.0F)
        Assert.Equal(255, CInt(AdjCol.R)) : Assert.Equal(255, CInt(AdjCol.G)) : Assert.Equal(0, CInt(AdjCol.B))
        ' Reversal gives 255 minus each colour channel and keeps alpha: 255, 128, 0 becomes 0,
        ' 127, 255.
        Assert.Equal(Color.FromArgb(255, 0, 127, 255).ToArgb, GenColor.Reversed(ColVal).ToArgb)
    End Sub

End Class
