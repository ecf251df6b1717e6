Option Explicit On

Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' String helpers: validity tests, number and date parsing, splitting, cleaning and list
''' upkeep. Numbers are read with the invariant culture first (a point as the decimal
''' separator), then with the user's culture.
''' </summary>
Public Module GenStrings

    ''' <summary>
    ''' Two strings kept together, for example a name and a description, or a text and its
    ''' replacement.
    ''' </summary>
    Public Structure StringPair
        Public Item1 As String
        Public Item2 As String

        Public Sub New(ValOne As String, ValTwo As String)
            Item1 = ValOne
            Item2 = ValTwo
        End Sub
    End Structure

    ''' <summary>
    ''' How Contains compares words: Full needs equal words, Part is met when a word holds the
    ''' key as a fragment. Both ignore case.
    ''' </summary>
    Public Enum EqualType
        Full = 0
        Part = 1
    End Enum

    ''' <summary>
    ''' Case styles for ToCase. The values match the numbers the grid actions pass (1 to 4);
    ''' None leaves the text as it is.
    ''' </summary>
    Public Enum CaseMethod
        None = 0
        Upper = 1
        Lower = 2
        Sentence = 3
        Title = 4
    End Enum

#Region "Validity"

    ''' <summary>
    ''' True when the string holds something other than white space.
    ''' </summary>
    <Extension>
    Public Function IsValid(InpStr As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(InpStr)
    End Function

    ''' <summary>
    ''' True when the string is Nothing, empty or only white space.
    ''' </summary>
    <Extension>
    Public Function IsInvalid(InpStr As String) As Boolean
        Return String.IsNullOrWhiteSpace(InpStr)
    End Function

#End Region

#Region "Conversions"

    ''' <summary>
    ''' Reads a number. "1234.5", "1,234.5" and " 12 " are read with the invariant culture;
    ''' text that fails there is tried with the user's culture ("1234,5" on a comma-decimal
    ''' system). Blank or unreadable text gives 0.
    ''' </summary>
    <Extension>
    Public Function ToDouble(InpStr As String) As Double
        Dim RetVal As Double = 0.0
        If TryReadDouble(InpStr, RetVal) Then Return RetVal
        Return 0.0
    End Function

    ''' <summary>
    ''' Reads one number from an image property item, starting at a byte offset of its value.
    ''' The property type decides the layout: 12 is an 8-byte Double (offsets 0, 8, 16 ...), 5
    ''' and 10 are rationals of two 4-byte integers, 11 is a 4-byte Single, 3 is a 2-byte and 4 a
    ''' 4-byte unsigned integer. An offset past the end gives 0.
    ''' </summary>
    ''' <remarks>
    ''' This overload sits here rather than in GenImage: callers write ToDouble(...) unqualified
    ''' for strings, and VB reports that as ambiguous if a second module also declares ToDouble.
    ''' </remarks>
    <Extension>
    Public Function ToDouble(PrpItm As PropertyItem, BytOff As Integer) As Double
        If PrpItm Is Nothing OrElse PrpItm.Value Is Nothing OrElse BytOff < 0 Then Return 0.0
        Dim BytAry() As Byte = PrpItm.Value
        Select Case PrpItm.Type
            Case 12
                If BytOff + 8 > BytAry.Length Then Return 0.0
                Return BitConverter.ToDouble(BytAry, BytOff)
            Case 11
                If BytOff + 4 > BytAry.Length Then Return 0.0
                Return BitConverter.ToSingle(BytAry, BytOff)
            Case 5
                If BytOff + 8 > BytAry.Length Then Return 0.0
                Dim NumVal As UInteger = BitConverter.ToUInt32(BytAry, BytOff)
                Dim DenVal As UInteger = BitConverter.ToUInt32(BytAry, BytOff + 4)
                If DenVal = 0 Then Return 0.0
                Return CDbl(NumVal) / CDbl(DenVal)
            Case 10
                If BytOff + 8 > BytAry.Length Then Return 0.0
                Dim NumVal As Integer = BitConverter.ToInt32(BytAry, BytOff)
                Dim DenVal As Integer = BitConverter.ToInt32(BytAry, BytOff + 4)
                If DenVal = 0 Then Return 0.0
                Return CDbl(NumVal) / CDbl(DenVal)
            Case 3
                If BytOff + 2 > BytAry.Length Then Return 0.0
                Return BitConverter.ToUInt16(BytAry, BytOff)
            Case 4
                If BytOff + 4 > BytAry.Length Then Return 0.0
                Return BitConverter.ToUInt32(BytAry, BytOff)
            Case 9
                If BytOff + 4 > BytAry.Length Then Return 0.0
                Return BitConverter.ToInt32(BytAry, BytOff)
            Case 8
                If BytOff + 2 > BytAry.Length Then Return 0.0
                Return BitConverter.ToInt16(BytAry, BytOff)
            Case Else
                If BytOff >= BytAry.Length Then Return 0.0
                Return BytAry(BytOff)
        End Select
    End Function

    ''' <summary>
    ''' Reads a whole number. Text with decimals is read as a number and rounded half away from
    ''' zero ("12.5" gives 13). Blank or unreadable text, or a value outside the Integer range,
    ''' gives 0.
    ''' </summary>
    <Extension>
    Public Function ToInteger(InpStr As String) As Integer
        If IsInvalid(InpStr) Then Return 0
        Dim RetVal As Integer
        If Integer.TryParse(InpStr.Trim, NumberStyles.Integer, CultureInfo.InvariantCulture, RetVal) Then Return RetVal
        Dim DblVal As Double
        If Not TryReadDouble(InpStr, DblVal) Then Return 0
        DblVal = Math.Round(DblVal, MidpointRounding.AwayFromZero)
        If DblVal > Integer.MaxValue OrElse DblVal < Integer.MinValue Then Return 0
        Return CInt(DblVal)
    End Function

    ''' <summary>
    ''' Reads a number as Single, with the same rules as ToDouble.
    ''' </summary>
    Public Function ToSingle(InpStr As String) As Single
        Return CSng(ToDouble(InpStr))
    End Function

    ''' <summary>
    ''' Reads a yes/no value. "True", "Yes", "Y", "T", "On" and any non-zero number give True
    ''' (case ignored); everything else gives False.
    ''' </summary>
    Public Function ToBoolean(InpStr As String) As Boolean
        If IsInvalid(InpStr) Then Return False
        Select Case InpStr.Trim.ToUpperInvariant
            Case "TRUE", "YES", "Y", "T", "ON"
                Return True
            Case "FALSE", "NO", "N", "F", "OFF"
                Return False
        End Select
        Dim DblVal As Double
        If TryReadDouble(InpStr, DblVal) Then Return DblVal <> 0.0
        Return False
    End Function

    ''' <summary>
    ''' Reads a date. Packed digits are read as "yyyyMMddHHmmss" (14 digits), "yyyyMMddHHmm" (12)
    ''' or "yyyyMMdd" (8), the forms written into binary headers and DBF files. Other text is read
    ''' as a date in the invariant culture, then in the user's culture. Unreadable text gives
    ''' Date.MinValue.
    ''' </summary>
    Public Function ToDate(InpStr As String) As Date
        If IsInvalid(InpStr) Then Return Date.MinValue
        Dim TmpStr As String = InpStr.Trim.TrimEnd(ControlChars.NullChar).Trim
        Dim RetDat As Date
        Dim FmtAry() As String = {"yyyyMMddHHmmss", "yyyyMMddHHmm", "yyyyMMdd"}
        If Date.TryParseExact(TmpStr, FmtAry, CultureInfo.InvariantCulture, DateTimeStyles.None, RetDat) Then Return RetDat
        If Date.TryParse(TmpStr, CultureInfo.InvariantCulture, DateTimeStyles.None, RetDat) Then Return RetDat
        If Date.TryParse(TmpStr, CultureInfo.CurrentCulture, DateTimeStyles.None, RetDat) Then Return RetDat
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Splits text on a separator into a list. Blank text gives an empty list.
    ''' </summary>
    Public Function ToList(InpStr As String, SepStr As String) As List(Of String)
        If InpStr Is Nothing OrElse InpStr.Length = 0 Then Return New List(Of String)
        If String.IsNullOrEmpty(SepStr) Then Return New List(Of String) From {InpStr}
        Return New List(Of String)(InpStr.Split(New String() {SepStr}, StringSplitOptions.None))
    End Function

    ''' <summary>
    ''' Shared number reader: invariant culture (point decimal, comma grouping), then the user's
    ''' culture.
    ''' </summary>
    Private Function TryReadDouble(InpStr As String, ByRef RetVal As Double) As Boolean
        RetVal = 0.0
        If IsInvalid(InpStr) Then Return False
        Dim TmpStr As String = InpStr.Trim
        Dim NumSty As NumberStyles = NumberStyles.Float Or NumberStyles.AllowThousands
        If Double.TryParse(TmpStr, NumSty, CultureInfo.InvariantCulture, RetVal) Then Return True
        If Double.TryParse(TmpStr, NumSty, CultureInfo.CurrentCulture, RetVal) Then Return True
        RetVal = 0.0
        Return False
    End Function

#End Region

#Region "Splitting and joining"

    ''' <summary>
    ''' Text before the first separator, or the whole text when the separator is absent. An
    ''' empty separator splits into words on anything that is not a letter, digit or underscore,
    ''' and returns the first word: "Upper Case" gives "Upper", "ROADS (03)" gives "ROADS".
    ''' </summary>
    Public Function SplitFirst(InpStr As String, SepStr As String) As String
        If InpStr Is Nothing Then Return ""
        If String.IsNullOrEmpty(SepStr) Then
            Dim WrdLst As List(Of String) = SplitWords(InpStr)
            If WrdLst.Count = 0 Then Return ""
            Return WrdLst(0)
        End If
        Dim SepIdx As Integer = InpStr.IndexOf(SepStr, StringComparison.Ordinal)
        If SepIdx < 0 Then Return InpStr
        Return InpStr.Substring(0, SepIdx)
    End Function

    ''' <summary>
    ''' Text after the last separator, or the whole text when the separator is absent: a path
    ''' with "\" gives the last folder or file name. An empty separator returns the last word
    ''' (see SplitFirst), so a type name "Teigha.DatabaseServices.Line" gives "Line".
    ''' </summary>
    <Extension>
    Public Function SplitLast(InpStr As String, SepStr As String) As String
        If InpStr Is Nothing Then Return ""
        If String.IsNullOrEmpty(SepStr) Then
            Dim WrdLst As List(Of String) = SplitWords(InpStr)
            If WrdLst.Count = 0 Then Return ""
            Return WrdLst(WrdLst.Count - 1)
        End If
        ' * A "\" separator splits paths, so "/" (as Mono writes them) counts too
        Dim SepIdx As Integer = If(SepStr = "\", InpStr.LastIndexOfAny({"\"c, "/"c}), InpStr.LastIndexOf(SepStr, StringComparison.Ordinal))
        If SepIdx < 0 Then Return InpStr
        Return InpStr.Substring(SepIdx + SepStr.Length)
    End Function

    ''' <summary>
    ''' Joins the items with a separator between them.
    ''' </summary>
    <Extension>
    Public Function Joined(StrLst As List(Of String), SepStr As String) As String
        If StrLst Is Nothing Then Return ""
        Return String.Join(SepStr, StrLst)
    End Function

    ''' <summary>
    ''' Text between the first opening mark and the closing mark after it: "ROADS (03)" with "("
    ''' and ")" gives "03". Missing marks give "".
    ''' </summary>
    Public Function Extract(InpStr As String, BegStr As String, EndStr As String) As String
        If IsInvalid(InpStr) OrElse String.IsNullOrEmpty(BegStr) OrElse String.IsNullOrEmpty(EndStr) Then Return ""
        Dim BegIdx As Integer = InpStr.IndexOf(BegStr, StringComparison.Ordinal)
        If BegIdx < 0 Then Return ""
        BegIdx += BegStr.Length
        Dim EndIdx As Integer = InpStr.IndexOf(EndStr, BegIdx, StringComparison.Ordinal)
        If EndIdx < 0 Then Return ""
        Return InpStr.Substring(BegIdx, EndIdx - BegIdx)
    End Function

    ''' <summary>
    ''' Puts a quote mark (or any wrapper text) before and after the text.
    ''' </summary>
    Public Function InQuotes(InpStr As String, QotStr As String) As String
        Return QotStr & InpStr & QotStr
    End Function

    ''' <summary>
    ''' True when the text starts and ends with the wrapper, and is longer than two wrappers:
    ''' "_ID_" is encased in "_", "_" and "ID_" are not.
    ''' </summary>
    Public Function EncasedIn(InpStr As String, WrpStr As String) As Boolean
        If InpStr Is Nothing OrElse String.IsNullOrEmpty(WrpStr) Then Return False
        If InpStr.Length <= WrpStr.Length * 2 Then Return False
        Return InpStr.StartsWith(WrpStr, StringComparison.Ordinal) AndAlso InpStr.EndsWith(WrpStr, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Right-aligns the text in a field of the given width, padding on the left with the first
    ''' character of PadStr (a space when empty). Longer text keeps its rightmost characters:
    ''' "7" in 3 gives "  7", "12345" in 3 gives "345".
    ''' </summary>
    Public Function RightChars(InpStr As String, ChrNum As Integer, PadStr As String) As String
        If InpStr Is Nothing Then InpStr = ""
        If ChrNum <= 0 Then Return ""
        Dim PadChr As Char = If(String.IsNullOrEmpty(PadStr), " "c, PadStr(0))
        If InpStr.Length >= ChrNum Then Return InpStr.Substring(InpStr.Length - ChrNum)
        Return InpStr.PadLeft(ChrNum, PadChr)
    End Function

    ''' <summary>
    ''' Adds the ending when the text does not already end with it: a folder gets its closing
    ''' "\" once.
    ''' </summary>
    Public Function ForceEnd(InpStr As String, EndStr As String) As String
        If InpStr Is Nothing Then InpStr = ""
        If String.IsNullOrEmpty(EndStr) OrElse InpStr.EndsWith(EndStr, StringComparison.Ordinal) Then Return InpStr
        Return InpStr & EndStr
    End Function

    ''' <summary>
    ''' Words of the text, split on every character that is not a letter, digit or underscore.
    ''' </summary>
    Private Function SplitWords(InpStr As String) As List(Of String)
        Dim WrdLst As New List(Of String)
        Dim WrdBld As New StringBuilder
        For Each ChrVal As Char In InpStr
            If Char.IsLetterOrDigit(ChrVal) OrElse ChrVal = "_"c Then
                WrdBld.Append(ChrVal)
            ElseIf WrdBld.Length > 0 Then
                WrdLst.Add(WrdBld.ToString)
                WrdBld.Clear()
            End If
        Next
        If WrdBld.Length > 0 Then WrdLst.Add(WrdBld.ToString)
        Return WrdLst
    End Function

#End Region

#Region "Cleaning"

    ''' <summary>
    ''' Turns tabs into spaces and collapses every run of spaces into one, so the text splits
    ''' cleanly on " ": "A  B" & vbTab & "C" gives "A B C". Ends are not trimmed.
    ''' </summary>
    Public Function StripDouble(InpStr As String) As String
        If InpStr Is Nothing Then Return ""
        Dim RetBld As New StringBuilder(InpStr.Length)
        Dim LstSpc As Boolean = False
        For Each ChrVal As Char In InpStr.Replace(vbTab, " ")
            If ChrVal = " "c Then
                If Not LstSpc Then RetBld.Append(ChrVal)
                LstSpc = True
            Else
                RetBld.Append(ChrVal)
                LstSpc = False
            End If
        Next
        Return RetBld.ToString
    End Function

    ''' <summary>
    ''' Removes all white space: "From Node" gives "FromNode".
    ''' </summary>
    Public Function StripSpaces(InpStr As String) As String
        If InpStr Is Nothing Then Return ""
        Dim RetBld As New StringBuilder(InpStr.Length)
        For Each ChrVal As Char In InpStr
            If Not Char.IsWhiteSpace(ChrVal) Then RetBld.Append(ChrVal)
        Next
        Return RetBld.ToString
    End Function

    ''' <summary>
    ''' Replaces every control character (nulls, tabs, line breaks and other codes below a
    ''' space, and DEL) with RepStr, which may be "". Used on raw text read from binary data,
    ''' such as image tags padded with nulls.
    ''' </summary>
    Public Function StripSpecial(InpStr As String, RepStr As String) As String
        If InpStr Is Nothing Then Return ""
        If RepStr Is Nothing Then RepStr = ""
        Dim RetBld As New StringBuilder(InpStr.Length)
        For Each ChrVal As Char In InpStr
            If Char.IsControl(ChrVal) Then
                RetBld.Append(RepStr)
            Else
                RetBld.Append(ChrVal)
            End If
        Next
        Return RetBld.ToString
    End Function

    ''' <summary>
    ''' Replaces every control character with a blank, so tab-separated text reads as
    ''' space-separated words.
    ''' </summary>
    Public Function BlankSpecial(InpStr As String) As String
        Return StripSpecial(InpStr, " ")
    End Function

    ''' <summary>
    ''' Removes any run of the given characters from the end of the text: with vbCrLf, every
    ''' trailing CR and LF goes.
    ''' </summary>
    Public Function StripEndingChars(InpStr As String, ChrSet As String) As String
        If InpStr Is Nothing Then Return ""
        If String.IsNullOrEmpty(ChrSet) Then Return InpStr
        Return InpStr.TrimEnd(ChrSet.ToCharArray)
    End Function

    ''' <summary>
    ''' Removes every occurrence of each of the given characters: with "&lt;&gt;/\:;=|,*?` ",
    ''' a name becomes safe for a file name.
    ''' </summary>
    Public Function RemoveChars(InpStr As String, ChrSet As String) As String
        If InpStr Is Nothing Then Return ""
        If String.IsNullOrEmpty(ChrSet) Then Return InpStr
        Dim RetBld As New StringBuilder(InpStr.Length)
        For Each ChrVal As Char In InpStr
            If ChrSet.IndexOf(ChrVal) < 0 Then RetBld.Append(ChrVal)
        Next
        Return RetBld.ToString
    End Function

    ''' <summary>
    ''' Keeps only the digits: "17N" gives "17".
    ''' </summary>
    Public Function Numbers(InpStr As String) As String
        If InpStr Is Nothing Then Return ""
        Dim RetBld As New StringBuilder(InpStr.Length)
        For Each ChrVal As Char In InpStr
            If Char.IsDigit(ChrVal) Then RetBld.Append(ChrVal)
        Next
        Return RetBld.ToString
    End Function

    ''' <summary>
    ''' Escapes text for HTML and KML: &amp;, &lt;, &gt; and quotes become entities, and
    ''' characters outside ASCII become numeric references.
    ''' </summary>
    Public Function MarkupScan(InpStr As String) As String
        If InpStr Is Nothing Then Return ""
        Return Net.WebUtility.HtmlEncode(InpStr)
    End Function

    ''' <summary>
    ''' Changes the case: Upper, Lower, Sentence (first letter of each sentence upper, the rest
    ''' lower) or Title (first letter of each word upper, the rest lower). None, or any other
    ''' number, returns the text unchanged.
    ''' </summary>
    Public Function ToCase(InpStr As String, CasMtd As CaseMethod) As String
        If InpStr Is Nothing Then Return ""
        Select Case CasMtd
            Case CaseMethod.Upper
                Return InpStr.ToUpper
            Case CaseMethod.Lower
                Return InpStr.ToLower
            Case CaseMethod.Sentence
                Dim RetBld As New StringBuilder(InpStr.Length)
                Dim NewSnt As Boolean = True
                For Each ChrVal As Char In InpStr.ToLower
                    If NewSnt AndAlso Char.IsLetter(ChrVal) Then
                        RetBld.Append(Char.ToUpper(ChrVal))
                        NewSnt = False
                    Else
                        RetBld.Append(ChrVal)
                    End If
                    If ChrVal = "."c OrElse ChrVal = "!"c OrElse ChrVal = "?"c Then NewSnt = True
                Next
                Return RetBld.ToString
            Case CaseMethod.Title
                Dim RetBld As New StringBuilder(InpStr.Length)
                Dim NewWrd As Boolean = True
                For Each ChrVal As Char In InpStr.ToLower
                    If Char.IsLetterOrDigit(ChrVal) Then
                        RetBld.Append(If(NewWrd, Char.ToUpper(ChrVal), ChrVal))
                        NewWrd = False
                    Else
                        RetBld.Append(ChrVal)
                        NewWrd = Not (ChrVal = "'"c)
                    End If
                Next
                Return RetBld.ToString
        End Select
        Return InpStr
    End Function

#End Region

#Region "Lists"

    ''' <summary>
    ''' True when a word of the first list matches a key of the second, case ignored. With
    ''' EqualType.Part a word matches when it holds the key: header words "BEARINGS (N)" match
    ''' the key "BEARING".
    ''' </summary>
    Public Function Contains(WrdLst As List(Of String), KeyLst As List(Of String), Optional EquTyp As EqualType = EqualType.Full) As Boolean
        If WrdLst Is Nothing OrElse KeyLst Is Nothing Then Return False
        For Each WrdStr As String In WrdLst
            If WrdStr Is Nothing Then Continue For
            For Each KeyStr As String In KeyLst
                If String.IsNullOrEmpty(KeyStr) Then Continue For
                If EquTyp = EqualType.Part Then
                    If WrdStr.IndexOf(KeyStr, StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
                ElseIf String.Equals(WrdStr, KeyStr, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when the list holds the string, case ignored when IgnCas.
    ''' </summary>
    <Extension>
    Public Function Contains(StrLst As List(Of String), FndStr As String, IgnCas As Boolean) As Boolean
        If StrLst Is Nothing Then Return False
        Return StrLst.Exists(Function(LstStr) String.Equals(LstStr, FndStr, If(IgnCas, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)))
    End Function

    ''' <summary>
    ''' Adds the item unless the list already holds it.
    ''' </summary>
    Public Sub CheckAdd(StrLst As List(Of String), AddStr As String)
        If StrLst Is Nothing Then Exit Sub
        If Not StrLst.Contains(AddStr) Then StrLst.Add(AddStr)
    End Sub

    ''' <summary>
    ''' Adds the text to a combo box's list unless it is already there.
    ''' </summary>
    ''' <remarks>
    ''' Kept here, beside CheckAdd for lists, rather than in GenForms: a second module declaring
    ''' CheckAdd would make unqualified CheckAdd(...) calls ambiguous.
    ''' </remarks>
    <Extension>
    Public Sub CheckAdd(CmbBox As ComboBox, AddStr As String)
        If CmbBox Is Nothing OrElse AddStr Is Nothing Then Exit Sub
        If Not CmbBox.Items.Contains(AddStr) Then CmbBox.Items.Add(AddStr)
    End Sub

    ''' <summary>
    ''' Removes every item equal to the given text.
    ''' </summary>
    Public Sub RemoveAll(StrLst As List(Of String), RemStr As String)
        If StrLst Is Nothing Then Exit Sub
        StrLst.RemoveAll(Function(ChkStr) String.Equals(ChkStr, RemStr, StringComparison.Ordinal))
    End Sub

    ''' <summary>
    ''' Removes every item that starts with the given text: "#12" goes with "#".
    ''' </summary>
    Public Sub RemoveStarts(StrLst As List(Of String), BegStr As String)
        If StrLst Is Nothing OrElse String.IsNullOrEmpty(BegStr) Then Exit Sub
        StrLst.RemoveAll(Function(ChkStr) ChkStr IsNot Nothing AndAlso ChkStr.StartsWith(BegStr, StringComparison.Ordinal))
    End Sub

    ''' <summary>
    ''' Replaces every item equal to OldStr with NewStr, in place.
    ''' </summary>
    Public Sub ReplaceAll(StrLst As List(Of String), OldStr As String, NewStr As String)
        If StrLst Is Nothing Then Exit Sub
        For ItmIdx As Integer = 0 To StrLst.Count - 1
            If String.Equals(StrLst(ItmIdx), OldStr, StringComparison.Ordinal) Then StrLst(ItmIdx) = NewStr
        Next
    End Sub

    ''' <summary>
    ''' A new list without repeated items, in first-seen order.
    ''' </summary>
    Public Function RemoveDups(StrLst As List(Of String)) As List(Of String)
        Dim RetLst As New List(Of String)
        If StrLst Is Nothing Then Return RetLst
        Dim SeeSet As New HashSet(Of String)(StringComparer.Ordinal)
        For Each ItmStr As String In StrLst
            If ItmStr Is Nothing Then Continue For
            If SeeSet.Add(ItmStr) Then RetLst.Add(ItmStr)
        Next
        Return RetLst
    End Function

    ''' <summary>
    ''' A new list of the items trimmed, without the ones left empty: splitting "A  B" on " "
    ''' and trimming gives {"A", "B"}.
    ''' </summary>
    Public Function Trimmed(StrLst As List(Of String)) As List(Of String)
        Dim RetLst As New List(Of String)
        If StrLst Is Nothing Then Return RetLst
        For Each ItmStr As String In StrLst
            If IsValid(ItmStr) Then RetLst.Add(ItmStr.Trim)
        Next
        Return RetLst
    End Function

    ''' <summary>
    ''' Sorts in natural order: runs of digits compare by value and the rest by text, case
    ''' ignored, so "2" comes before "10" and "A2" before "A10". Numbers come before letters.
    ''' </summary>
    <Extension>
    Public Sub SortNumericAlpha(StrLst As List(Of String))
        If StrLst Is Nothing Then Exit Sub
        StrLst.Sort(AddressOf CompareNatural)
    End Sub

    ''' <summary>
    ''' Writes the items to a text file, one per line, replacing the file.
    ''' </summary>
    Public Sub SaveFile(StrLst As List(Of String), FilNam As String)
        If StrLst Is Nothing Then StrLst = New List(Of String)
        IO.File.WriteAllLines(FilNam, StrLst)
    End Sub

    ''' <summary>
    ''' Natural comparison used by SortNumericAlpha.
    ''' </summary>
    Private Function CompareNatural(StrOne As String, StrTwo As String) As Integer
        If StrOne Is Nothing Then Return If(StrTwo Is Nothing, 0, -1)
        If StrTwo Is Nothing Then Return 1
        Dim PosOne As Integer = 0, PosTwo As Integer = 0
        While PosOne < StrOne.Length AndAlso PosTwo < StrTwo.Length
            Dim DigOne As Boolean = Char.IsDigit(StrOne(PosOne))
            Dim DigTwo As Boolean = Char.IsDigit(StrTwo(PosTwo))
            If DigOne AndAlso DigTwo Then
                Dim EndOne As Integer = PosOne, EndTwo As Integer = PosTwo
                While EndOne < StrOne.Length AndAlso Char.IsDigit(StrOne(EndOne)) : EndOne += 1 : End While
                While EndTwo < StrTwo.Length AndAlso Char.IsDigit(StrTwo(EndTwo)) : EndTwo += 1 : End While
                Dim NumOne As String = StrOne.Substring(PosOne, EndOne - PosOne).TrimStart("0"c)
                Dim NumTwo As String = StrTwo.Substring(PosTwo, EndTwo - PosTwo).TrimStart("0"c)
                If NumOne.Length <> NumTwo.Length Then Return NumOne.Length.CompareTo(NumTwo.Length)
                Dim NumCmp As Integer = String.CompareOrdinal(NumOne, NumTwo)
                If NumCmp <> 0 Then Return NumCmp
                ' Equal values: fewer leading zeros first, so "7" sorts before "007".
                Dim LenCmp As Integer = (EndOne - PosOne).CompareTo(EndTwo - PosTwo)
                If LenCmp <> 0 Then Return LenCmp
                PosOne = EndOne : PosTwo = EndTwo
            ElseIf DigOne <> DigTwo Then
                Return If(DigOne, -1, 1)
            Else
                Dim ChrCmp As Integer = Char.ToUpperInvariant(StrOne(PosOne)).CompareTo(Char.ToUpperInvariant(StrTwo(PosTwo)))
                If ChrCmp <> 0 Then Return ChrCmp
                PosOne += 1 : PosTwo += 1
            End If
        End While
        Dim RemCmp As Integer = (StrOne.Length - PosOne).CompareTo(StrTwo.Length - PosTwo)
        If RemCmp <> 0 Then Return RemCmp
        Return String.CompareOrdinal(StrOne, StrTwo)
    End Function

#End Region

End Module
