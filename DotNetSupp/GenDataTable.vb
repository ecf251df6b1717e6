Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml.Linq

''' <summary>
''' DataTable helpers: field type analysis (for typed tables and for DBF field definitions),
''' column names, and saving and loading data sets as zipped XML, plain XML and Excel
''' workbooks (.xlsx, written and read without Excel).
''' </summary>
Public Module GenDataTable

    ''' <summary>
    ''' A field definition in dBASE (DBF) terms, as shapefiles carry them: FldTyp "C" text, "N"
    ''' number, "F" floating number, "L" logical, "D" date; FldLen the field width in
    ''' characters; FldDec the decimals of a number.
    ''' </summary>
    Public Structure DataField
        ''' <summary>
        ''' FldNam is the column name after any RenDic replacement. FldDec stays 0 for every field
        ''' except those built by NumberField, where it is capped at 15.
        ''' </summary>
        Public FldNam As String
        Public FldTyp As String
        Public FldLen As Integer
        Public FldDec As Integer

        ''' <summary>
        ''' Stores the four values as given; the analysis functions below clamp widths to at least 1
        ''' and at most 254 or 20 before they call this.
        ''' </summary>
        Public Sub New(NamStr As String, TypStr As String, LenVal As Integer, DecVal As Integer)
            FldNam = NamStr
            FldTyp = TypStr
            FldLen = LenVal
            FldDec = DecVal
        End Sub
    End Structure

    ''' <summary>
    ''' Widest DBF text field.
    ''' </summary>
    Private Const MaxChrLen As Integer = 254

    ''' <summary>
    ''' Widest DBF numeric field.
    ''' </summary>
    Private Const MaxNumLen As Integer = 20

#Region "Field analysis"

    ''' <summary>
    ''' A copy of the table with each text column given the narrowest type its values allow:
    ''' Boolean (all True/False), Integer, Long, Double, Date, else String. Blank cells are
    ''' ignored for the choice and become DBNull. Numbers with leading zeros ("007") and with
    ''' thousands separators stay text, and so does a column named Handle, whose hexadecimal
    ''' handles only look like numbers. Columns that are not text keep their type.
    ''' </summary>
    Public Function FieldAnalyze(SrcTab As DataTable) As DataTable
        ' A Nothing source gives back an empty, unnamed table rather than Nothing, so callers can
        ' use the result without checking.
        Dim NewTab As New DataTable(If(SrcTab Is Nothing, "", SrcTab.TableName))
        If SrcTab Is Nothing Then Return NewTab
        ' One chosen type per source column, added in column order, so TypLst(ColIdx) matches
        ' SrcTab.Columns(ColIdx) in the row pass below.
        Dim TypLst As New List(Of Type)
        For Each SrcCol As DataColumn In SrcTab.Columns
            Dim NewTyp As Type = SrcCol.DataType
            ' Only String columns are analyzed. The Handle test ignores case, so "HANDLE" or
            ' "handle" also stays text.
            If NewTyp Is GetType(String) AndAlso Not String.Equals(SrcCol.ColumnName, "Handle", StringComparison.OrdinalIgnoreCase) Then
                Dim ValLst As New List(Of String)
                For Each SrcRow As DataRow In SrcTab.Rows
                    ' Reading a field of a deleted row throws in ADO.NET, so deleted rows are
                    ' skipped here and again in the copy loop.
                    If SrcRow.RowState = DataRowState.Deleted Then Continue For
                    If Not IsDBNull(SrcRow(SrcCol)) Then ValLst.Add(CStr(SrcRow(SrcCol)))
                Next
                ' DBNull cells were never added to ValLst, so only real text decides the type;
                ' blank strings are still in the list and InferType skips them.
                NewTyp = InferType(ValLst)
            End If
            ' Only the name, the chosen type and the caption carry over to the new column.
            Dim NewCol As DataColumn = NewTab.Columns.Add(SrcCol.ColumnName, NewTyp)
            NewCol.Caption = SrcCol.Caption
            TypLst.Add(NewTyp)
        Next
        For Each SrcRow As DataRow In SrcTab.Rows
            If SrcRow.RowState = DataRowState.Deleted Then Continue For
            Dim NewRow As DataRow = NewTab.NewRow
            For ColIdx As Integer = 0 To SrcTab.Columns.Count - 1
                Dim SrcVal As Object = SrcRow(ColIdx)
                ' A DBNull source cell is left unset, and the new row's field keeps its default
                ' null.
                If IsDBNull(SrcVal) Then Continue For
                ' The test uses the source column's type. A Handle column is String on both sides,
                ' so ConvertText returns its text unchanged. Example: "  12 " in a column inferred
                ' as Integer becomes 12, and "   " becomes DBNull.
                If SrcTab.Columns(ColIdx).DataType Is GetType(String) Then
                    NewRow(ColIdx) = ConvertText(CStr(SrcVal), TypLst(ColIdx))
                Else
                    NewRow(ColIdx) = SrcVal
                End If
            Next
            NewTab.Rows.Add(NewRow)
        Next
        Return NewTab
    End Function

    ''' <summary>
    ''' Field definitions from sample values per field name: "N" with the largest count of
    ''' decimals when every non-blank value is a number, else "C" as wide as the longest value.
    ''' Widths are at least 1 and at most 254 for text and 20 for numbers.
    ''' </summary>
    Public Function FieldAnalyze(ValDic As Dictionary(Of String, List(Of String))) As List(Of DataField)
        Dim RetLst As New List(Of DataField)
        If ValDic Is Nothing Then Return RetLst
        ' The result follows the dictionary's enumeration order, one field per key, even when the
        ' key's list is empty or Nothing.
        For Each KvpItm As KeyValuePair(Of String, List(Of String)) In ValDic
            RetLst.Add(FieldFromText(KvpItm.Key, KvpItm.Value))
        Next
        Return RetLst
    End Function

    ''' <summary>
    ''' Field definitions for writing a table to a DBF file. Each column's name is replaced
    ''' through RenDic when listed there. Booleans become "L" (width 1), dates "D" (width 8),
    ''' whole numbers "N" with no decimals, other numbers "N" with the decimals their values
    ''' need, and text "C" as wide as its longest value; with AnaStr, text columns holding only
    ''' numbers become "N" too.
    ''' </summary>
    Public Function FieldAnalyzeTable(SrcTab As DataTable, RenDic As Dictionary(Of String, String), AnaStr As Boolean) As List(Of DataField)
        Dim RetLst As New List(Of DataField)
        If SrcTab Is Nothing Then Return RetLst
        For Each SrcCol As DataColumn In SrcTab.Columns
            Dim FldNam As String = SrcCol.ColumnName
            ' The new name is used as given: it is not shortened or checked against the other
            ' field names.
            If RenDic IsNot Nothing AndAlso RenDic.ContainsKey(FldNam) Then FldNam = RenDic(FldNam)
            Dim ValLst As New List(Of Object)
            For Each SrcRow As DataRow In SrcTab.Rows
                If SrcRow.RowState = DataRowState.Deleted Then Continue For
                ' Nulls are left out, so a numeric column holding only nulls still gets width 1
                ' from the MaxLen start value.
                If Not IsDBNull(SrcRow(SrcCol)) Then ValLst.Add(SrcRow(SrcCol))
            Next
            Dim ColTyp As Type = SrcCol.DataType
            If ColTyp Is GetType(Boolean) Then
                RetLst.Add(New DataField(FldNam, "L", 1, 0))
            ElseIf ColTyp Is GetType(Date) Then
                RetLst.Add(New DataField(FldNam, "D", 8, 0))
            ElseIf IsWholeType(ColTyp) Then
                Dim MaxLen As Integer = 1
                For Each ObjVal As Object In ValLst
                    ' Each value is written as a whole number with its sign. Example: -12345 gives
                    ' "-12345", so its width is 6.
                    MaxLen = Math.Max(MaxLen, Convert.ToDecimal(ObjVal).ToString("0", CultureInfo.InvariantCulture).Length)
                Next
                ' The widest whole values fit: ULong.MaxValue has 20 digits, and Long.MinValue has
                ' 19 digits plus a sign, which is 20 characters.
                RetLst.Add(New DataField(FldNam, "N", Math.Min(MaxLen, MaxNumLen), 0))
            ElseIf ColTyp Is GetType(Double) OrElse ColTyp Is GetType(Single) OrElse ColTyp Is GetType(Decimal) Then
                Dim TxtLst As New List(Of String)
                For Each ObjVal As Object In ValLst
                    ' Double and Single use "R" so every significant digit reaches NumberField;
                    ' Decimal uses "G", which keeps its full scale. Very large or very small
                    ' doubles may come out with an exponent, and DecimalsOf then counts 6
                    ' decimals.
                    TxtLst.Add(CType(ObjVal, IFormattable).ToString(If(TypeOf ObjVal Is Decimal, "G", "R"), CultureInfo.InvariantCulture))
                Next
                RetLst.Add(NumberField(FldNam, TxtLst))
            Else
                Dim TxtLst As New List(Of String)
                For Each ObjVal As Object In ValLst
                    ' Any other type (String, Char, Guid and so on) is turned into invariant text
                    ' before its width is measured.
                    TxtLst.Add(Convert.ToString(ObjVal, CultureInfo.InvariantCulture))
                Next
                If AnaStr Then
                    ' FieldFromText makes the column "N" only when all its non-blank values pass
                    ' IsPlainNumber; otherwise it is measured as text, just like the non-AnaStr
                    ' branch.
                    RetLst.Add(FieldFromText(FldNam, TxtLst))
                Else
                    RetLst.Add(TextField(FldNam, TxtLst))
                End If
            End If
        Next
        Return RetLst
    End Function

    ''' <summary>
    ''' The column names, in list order.
    ''' </summary>
    Public Function Names(ColLst As List(Of DataColumn)) As List(Of String)
        ' A Nothing list gives an empty list, not Nothing.
        Dim RetLst As New List(Of String)
        If ColLst Is Nothing Then Return RetLst
        For Each DatCol As DataColumn In ColLst
            RetLst.Add(DatCol.ColumnName)
        Next
        Return RetLst
    End Function

    ''' <summary>
    ''' Values are trimmed and blanks dropped for the number test, but a text field is measured on
    ''' the original values, spaces included. Example: {" 12", "3.5", ""} tests "12" and "3.5" and
    ''' gives "N"; {"12", "abc "} gives "C" with width 4.
    ''' </summary>
    Private Function FieldFromText(FldNam As String, ValLst As List(Of String)) As DataField
        Dim TxtLst As New List(Of String)
        If ValLst IsNot Nothing Then
            For Each ValStr As String In ValLst
                If Not String.IsNullOrWhiteSpace(ValStr) Then TxtLst.Add(ValStr.Trim)
            Next
        End If
        ' The Count check is needed because TrueForAll is True on an empty list; without it, a
        ' field with only blank values would become "N".
        If TxtLst.Count > 0 AndAlso TxtLst.TrueForAll(AddressOf IsPlainNumber) Then Return NumberField(FldNam, TxtLst)
        ' A Nothing list is measured as empty, which gives a "C" field of width 1.
        Return TextField(FldNam, If(ValLst, New List(Of String)))
    End Function

    Private Function TextField(FldNam As String, ValLst As List(Of String)) As DataField
        ' Starting at 1 keeps an all-empty field from getting width 0. Example: a longest value of
        ' 300 characters is cut to width 254.
        Dim MaxLen As Integer = 1
        For Each ValStr As String In ValLst
            If ValStr IsNot Nothing Then MaxLen = Math.Max(MaxLen, ValStr.Length)
        Next
        Return New DataField(FldNam, "C", Math.Min(MaxLen, MaxChrLen), 0)
    End Function

    ''' <summary>
    ''' "N" field wide enough for every value written with the largest count of decimals.
    ''' </summary>
    Private Function NumberField(FldNam As String, TxtLst As List(Of String)) As DataField
        ' First pass: find the most decimals any value shows. The cap of 15 then bounds the "F"
        ' format used in the second pass.
        Dim DecNum As Integer = 0
        For Each TxtStr As String In TxtLst
            DecNum = Math.Max(DecNum, DecimalsOf(TxtStr))
        Next
        DecNum = Math.Min(DecNum, 15)
        Dim MaxLen As Integer = 1
        For Each TxtStr As String In TxtLst
            Dim DblVal As Double
            ' Second pass: each value is written with that many decimals and the longest result is
            ' the width. Example: {"3.25", "-120.5"} gives 2 decimals; "-120.50" is 7 characters,
            ' so the field is N, width 7, 2 decimals.
            If Double.TryParse(TxtStr, NumberStyles.Float, CultureInfo.InvariantCulture, DblVal) Then
                MaxLen = Math.Max(MaxLen, DblVal.ToString("F" & DecNum.ToString, CultureInfo.InvariantCulture).Length)
            End If
        Next
        ' Width is capped at 20, but FldDec is not lowered to match.
        Return New DataField(FldNam, "N", Math.Min(MaxLen, MaxNumLen), DecNum)
    End Function

    ''' <summary>
    ''' Decimals are counted from the text, so trailing zeros count: "1.50" gives 2, "12." gives 0
    ''' and "0.125" gives 3. Any exponent gives a fixed 6.
    ''' </summary>
    Private Function DecimalsOf(TxtStr As String) As Integer
        Dim TmpStr As String = TxtStr.Trim
        If TmpStr.IndexOfAny("eE".ToCharArray) >= 0 Then Return 6
        Dim DotIdx As Integer = TmpStr.IndexOf("."c)
        If DotIdx < 0 Then Return 0
        Return TmpStr.Length - DotIdx - 1
    End Function

    ''' <summary>
    ''' Decimal, Double and Single are left out on purpose; the callers test for them separately.
    ''' </summary>
    Private Function IsWholeType(ChkTyp As Type) As Boolean
        Return ChkTyp Is GetType(Byte) OrElse ChkTyp Is GetType(SByte) OrElse ChkTyp Is GetType(Short) OrElse
               ChkTyp Is GetType(UShort) OrElse ChkTyp Is GetType(Integer) OrElse ChkTyp Is GetType(UInteger) OrElse
               ChkTyp Is GetType(Long) OrElse ChkTyp Is GetType(ULong)
    End Function

    ''' <summary>
    ''' True for a plain decimal number in invariant form: an optional sign, digits, an
    ''' optional point and digits, an optional exponent. Leading zeros ("007"), grouping
    ''' commas, NaN and Infinity do not count.
    ''' </summary>
    Private Function IsPlainNumber(TxtStr As String) As Boolean
        If String.IsNullOrWhiteSpace(TxtStr) Then Return False
        Dim TmpStr As String = TxtStr.Trim
        ' TrimStart removes any run of signs, so "--5" passes the checks below on its body "5" but
        ' then fails TryParse.
        Dim BodStr As String = TmpStr.TrimStart("-"c, "+"c)
        ' The body must start with a digit or a point. This rejects "NaN", "Infinity", currency
        ' signs and a bare exponent.
        If BodStr.Length = 0 OrElse Not (Char.IsDigit(BodStr(0)) OrElse BodStr(0) = "."c) Then Return False
        ' A leading zero is allowed only alone or before the point. "0", "0.5" and "-0.5" pass;
        ' "007", "00.5" and "0x1F" fail.
        If BodStr.Length > 1 AndAlso BodStr(0) = "0"c AndAlso BodStr(1) <> "."c Then Return False
        If TmpStr.Contains(",") Then Return False
        Dim DblVal As Double
        ' NumberStyles.Float allows a sign, a decimal point and an exponent, so ".5" and "1.5E3"
        ' count as numbers. Grouping separators are not allowed.
        Return Double.TryParse(TmpStr, NumberStyles.Float, CultureInfo.InvariantCulture, DblVal)
    End Function

    ''' <summary>
    ''' The narrowest type for a set of text values (see FieldAnalyze).
    ''' </summary>
    Private Function InferType(ValLst As List(Of String)) As Type
        ' Each flag means every non-blank value seen so far fits that type; a value clears a flag,
        ' and it never comes back on.
        Dim AllBol As Boolean = True, AllInt As Boolean = True, AllLng As Boolean = True
        Dim AllDbl As Boolean = True, AllDat As Boolean = True, AnyVal As Boolean = False
        For Each ValStr As String In ValLst
            If String.IsNullOrWhiteSpace(ValStr) Then Continue For
            AnyVal = True
            Dim TmpStr As String = ValStr.Trim
            ' The case is ignored, so "TRUE" and "false" both count as Boolean.
            If AllBol AndAlso Not (String.Equals(TmpStr, "True", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(TmpStr, "False", StringComparison.OrdinalIgnoreCase)) Then AllBol = False
            Dim IsNum As Boolean = IsPlainNumber(TmpStr)
            If AllDbl AndAlso Not IsNum Then AllDbl = False
            Dim IntVal As Integer, LngVal As Long
            ' Integer and Long also need IsPlainNumber, so "007" fails even though
            ' Integer.TryParse would accept it. AllowLeadingSign rejects "1.0" and "1e3", which
            ' leaves such columns as Double. Example: {"3", "4000000000"} fails Integer on the
            ' second value, which is above 2147483647, and keeps Long.
            If AllInt AndAlso Not (IsNum AndAlso Integer.TryParse(TmpStr, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, IntVal)) Then AllInt = False
            If AllLng AndAlso Not (IsNum AndAlso Long.TryParse(TmpStr, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, LngVal)) Then AllLng = False
            If AllDat Then
                Dim DatVal As Date
                ' A date must not be a plain number, must contain "-", "/" or ":" after its first
                ' character (so a lone leading minus is not enough), and must parse in invariant
                ' culture.
                AllDat = Not IsNum AndAlso TmpStr.IndexOfAny("-/:".ToCharArray) > 0 AndAlso
                         Date.TryParse(TmpStr, CultureInfo.InvariantCulture, DateTimeStyles.None, DatVal)
            End If
            ' AllInt and AllLng also require IsPlainNumber, so they can only be True while AllDbl
            ' is. Once Boolean, Double and Date are all ruled out, the result is String and the
            ' loop can stop.
            If Not (AllBol OrElse AllDbl OrElse AllDat) Then Exit For
        Next
        ' A column with no non-blank values stays text rather than becoming Boolean by default.
        If Not AnyVal Then Return GetType(String)
        ' The order decides between types that all fit. Example: {"1", "2"} is Integer, and {"1",
        ' "2.5"} fails Integer and Long at "2.5" and becomes Double.
        If AllBol Then Return GetType(Boolean)
        If AllInt Then Return GetType(Integer)
        If AllLng Then Return GetType(Long)
        If AllDbl Then Return GetType(Double)
        If AllDat Then Return GetType(Date)
        Return GetType(String)
    End Function

    ''' <summary>
    ''' The parses here accept what InferType's tests accepted, so a value that chose the type
    ''' converts without throwing.
    ''' </summary>
    Private Function ConvertText(TxtStr As String, NewTyp As Type) As Object
        ' Blank text becomes DBNull for typed columns, but stays as it is in String columns.
        If String.IsNullOrWhiteSpace(TxtStr) AndAlso NewTyp IsNot GetType(String) Then Return DBNull.Value
        Dim TmpStr As String = TxtStr.Trim
        If NewTyp Is GetType(Boolean) Then Return Boolean.Parse(TmpStr)
        If NewTyp Is GetType(Integer) Then Return Integer.Parse(TmpStr, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture)
        If NewTyp Is GetType(Long) Then Return Long.Parse(TmpStr, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture)
        If NewTyp Is GetType(Double) Then Return Double.Parse(TmpStr, NumberStyles.Float, CultureInfo.InvariantCulture)
        If NewTyp Is GetType(Date) Then Return Date.Parse(TmpStr, CultureInfo.InvariantCulture)
        ' String values come back as given, untrimmed.
        Return TxtStr
    End Function

#End Region

#Region "Data files"

    ''' <summary>
    ''' Saves a data set as a "data set zip": a zip archive holding one XML file with the
    ''' schema, so column types come back on loading.
    ''' </summary>
    Public Sub SaveData(DatSet As DataSet, FilNam As String)
        ' The XML is built in memory first so it can be written as a single zip entry named after
        ' the data set.
        Using MemStm As New MemoryStream
            DatSet.WriteXml(MemStm, XmlWriteMode.WriteSchema)
            WriteZipEntry(FilNam, EntryName(DatSet.DataSetName), MemStm.ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' Saves one table the same way as a data set (see SaveData). The table needs a name.
    ''' </summary>
    Public Sub SaveData(DatTab As DataTable, FilNam As String)
        ' Writing a table's XML with its schema needs a table name. A name set here stays on the
        ' caller's table.
        If String.IsNullOrEmpty(DatTab.TableName) Then DatTab.TableName = "Table"
        Using MemStm As New MemoryStream
            DatTab.WriteXml(MemStm, XmlWriteMode.WriteSchema)
            WriteZipEntry(FilNam, EntryName(DatTab.TableName), MemStm.ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' Loads a table saved by SaveData (zipped XML; plain XML is read too) into the given
    ''' table, whose name must match the saved one. A missing file loads nothing.
    ''' </summary>
    Public Sub LoadData(DatTab As DataTable, FilNam As String)
        ' A missing file returns quietly; a damaged zip, a zip with no XML entry or unreadable XML
        ' throws.
        If Not File.Exists(FilNam) Then Exit Sub
        Using XmlStm As Stream = OpenDataXml(FilNam)
            DatTab.ReadXml(XmlStm)
        End Using
    End Sub

    ''' <summary>
    ''' Loads a data set saved by SaveData (zipped XML; plain XML is read too). A missing file
    ''' loads nothing.
    ''' </summary>
    Public Sub LoadData(DatSet As DataSet, FilNam As String)
        If Not File.Exists(FilNam) Then Exit Sub
        Using XmlStm As Stream = OpenDataXml(FilNam)
            ' ReadSchema builds tables and columns from the saved inline schema. A table that
            ' already exists in the data set with the same name makes the read throw.
            DatSet.ReadXml(XmlStm, XmlReadMode.ReadSchema)
        End Using
    End Sub

    ''' <summary>
    ''' Saves a data set as plain XML with its schema.
    ''' </summary>
    Public Sub SaveXML(DatSet As DataSet, FilNam As String)
        ' Written as plain, unzipped XML. LoadData still reads it, because OpenDataXml falls back
        ' to the raw file when it is not a zip.
        DatSet.WriteXml(FilNam, XmlWriteMode.WriteSchema)
    End Sub

    Private Function EntryName(BasNam As String) As String
        ' Every character that a file name can't hold becomes "_". A blank name gives "Data.xml".
        Dim TmpStr As String = If(String.IsNullOrWhiteSpace(BasNam), "Data", BasNam)
        For Each BadChr As Char In Path.GetInvalidFileNameChars
            TmpStr = TmpStr.Replace(BadChr, "_"c)
        Next
        Return TmpStr & ".xml"
    End Function

    Private Sub WriteZipEntry(FilNam As String, EntNam As String, BytAry() As Byte)
        ' Create mode does not open an existing file, so any old file is deleted first. That also
        ' means a failed write leaves no file.
        If File.Exists(FilNam) Then File.Delete(FilNam)
        Using ZipArc As ZipArchive = ZipFile.Open(FilNam, ZipArchiveMode.Create)
            Dim ZipEnt As ZipArchiveEntry = ZipArc.CreateEntry(EntNam, CompressionLevel.Optimal)
            Using EntStm As Stream = ZipEnt.Open
                EntStm.Write(BytAry, 0, BytAry.Length)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The XML of a data file in memory: the first .xml entry of a zip, or the file itself.
    ''' </summary>
    Private Function OpenDataXml(FilNam As String) As Stream
        ' The whole file is read into memory; its first bytes decide whether it is treated as a
        ' zip or as XML.
        Dim BytAry() As Byte = File.ReadAllBytes(FilNam)
        ' When the file starts with these two byte values and has at least four bytes, it is
        ' opened as a zip archive. Any other file is handed to the caller as XML.
        If BytAry.Length > 3 AndAlso BytAry(0) = &H50 AndAlso BytAry(1) = &H4B Then
            Using ZipArc As New ZipArchive(New MemoryStream(BytAry), ZipArchiveMode.Read)
                For Each ZipEnt As ZipArchiveEntry In ZipArc.Entries
                    ' Name is tested, not FullName, so an .xml entry inside a folder also counts.
                    ' The first such entry in archive order wins.
                    If ZipEnt.Name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                        ' The entry is copied to its own stream, which stays readable after the
                        ' archive is disposed. The caller disposes it through its Using block.
                        Dim OutStm As New MemoryStream
                        Using EntStm As Stream = ZipEnt.Open
                            EntStm.CopyTo(OutStm)
                        End Using
                        ' Rewind so the caller's ReadXml starts at the beginning.
                        OutStm.Position = 0
                        Return OutStm
                    End If
                Next
            End Using
            Throw New InvalidDataException("No XML data in " & FilNam)
        End If
        Return New MemoryStream(BytAry)
    End Function

#End Region

#Region "Excel workbooks"

    ''' <summary>
    ''' XlsMain is for workbook, sheet and style elements, and XlsRels for the r:id attribute.
    ''' PkgRels is for the .rels parts, and PkgType for [Content_Types].xml.
    ''' </summary>
    Private ReadOnly XlsMain As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
    Private ReadOnly XlsRels As XNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
    Private ReadOnly PkgRels As XNamespace = "http://schemas.openxmlformats.org/package/2006/relationships"
    Private ReadOnly PkgType As XNamespace = "http://schemas.openxmlformats.org/package/2006/content-types"

    ''' <summary>
    ''' Writes the data set as an Excel workbook (.xlsx), one sheet per table, named after the
    ''' table (cut to 31 characters, with characters Excel refuses replaced). UseHdr puts the
    ''' column names in a bold first row. Numbers and Booleans are written as such, dates as
    ''' Excel dates, everything else as text. Excel itself is not needed.
    ''' </summary>
    Public Sub SaveXLSx(DatSet As DataSet, FilNam As String, UseHdr As Boolean)
        ' As in WriteZipEntry, Create mode needs the file to be absent.
        If File.Exists(FilNam) Then File.Delete(FilNam)
        ' Names are settled before writing, so the content types, the relationships, the sheets
        ' list and the sheet parts all agree by index.
        Dim ShtNam As New List(Of String)
        For Each DatTab As DataTable In DatSet.Tables
            ShtNam.Add(SheetName(DatTab.TableName, ShtNam))
        Next
        ' An empty data set still gets one sheet; the sheet loop below gives it an empty table.
        If ShtNam.Count = 0 Then ShtNam.Add("Sheet1")
        Using ZipArc As ZipArchive = ZipFile.Open(FilNam, ZipArchiveMode.Create)
            ' The Default entries cover all .rels and .xml parts. The Overrides give the workbook,
            ' the styles part and, from the loop below, each sheet part their specific types.
            Dim TypXml As New XElement(PkgType + "Types",
                New XElement(PkgType + "Default", New XAttribute("Extension", "rels"), New XAttribute("ContentType", "application/vnd.openxmlformats-package.relationships+xml")),
                New XElement(PkgType + "Default", New XAttribute("Extension", "xml"), New XAttribute("ContentType", "application/xml")),
                New XElement(PkgType + "Override", New XAttribute("PartName", "/xl/workbook.xml"), New XAttribute("ContentType", "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml")),
                New XElement(PkgType + "Override", New XAttribute("PartName", "/xl/styles.xml"), New XAttribute("ContentType", "application/vnd.openxmlformats-officedocument.spreadsheetml.styles+xml")))
            For ShtIdx As Integer = 1 To ShtNam.Count
                TypXml.Add(New XElement(PkgType + "Override", New XAttribute("PartName", "/xl/worksheets/sheet" & ShtIdx & ".xml"),
                                        New XAttribute("ContentType", "application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml")))
            Next
            WriteXmlEntry(ZipArc, "[Content_Types].xml", TypXml)
            ' The package-level relationship leads from the package root to the workbook part.
            WriteXmlEntry(ZipArc, "_rels/.rels", New XElement(PkgRels + "Relationships",
                New XElement(PkgRels + "Relationship", New XAttribute("Id", "rId1"),
                             New XAttribute("Type", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"),
                             New XAttribute("Target", "xl/workbook.xml"))))
            Dim ShtXml As New XElement(XlsMain + "sheets")
            Dim RelXml As New XElement(PkgRels + "Relationships")
            For ShtIdx As Integer = 1 To ShtNam.Count
                ' For sheet n, the sheetId, the relationship id "rId" & n and the part sheetN.xml
                ' all share the same index.
                ShtXml.Add(New XElement(XlsMain + "sheet", New XAttribute("name", ShtNam(ShtIdx - 1)), New XAttribute("sheetId", ShtIdx), New XAttribute(XlsRels + "id", "rId" & ShtIdx)))
                RelXml.Add(New XElement(PkgRels + "Relationship", New XAttribute("Id", "rId" & ShtIdx),
                                        New XAttribute("Type", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"),
                                        New XAttribute("Target", "worksheets/sheet" & ShtIdx & ".xml")))
            Next
            ' The styles relationship takes the next free id, count + 1, so it never clashes with
            ' a sheet id. Example: three sheets use rId1 to rId3, and styles gets rId4.
            RelXml.Add(New XElement(PkgRels + "Relationship", New XAttribute("Id", "rId" & (ShtNam.Count + 1)),
                                    New XAttribute("Type", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/styles"),
                                    New XAttribute("Target", "styles.xml")))
            ' Declaring the "r" prefix makes the sheet id attributes come out as r:id rather than
            ' with a generated prefix.
            WriteXmlEntry(ZipArc, "xl/workbook.xml", New XElement(XlsMain + "workbook", New XAttribute(XNamespace.Xmlns + "r", XlsRels.NamespaceName), ShtXml))
            WriteXmlEntry(ZipArc, "xl/_rels/workbook.xml.rels", RelXml)
            WriteXmlEntry(ZipArc, "xl/styles.xml", StylesXml)
            For ShtIdx As Integer = 1 To ShtNam.Count
                ' Only the placeholder "Sheet1" from an empty data set reaches New DataTable;
                ' otherwise the indexes match the data set's tables one for one.
                Dim DatTab As DataTable = If(ShtIdx <= DatSet.Tables.Count, DatSet.Tables(ShtIdx - 1), New DataTable)
                WriteXmlEntry(ZipArc, "xl/worksheets/sheet" & ShtIdx & ".xml", SheetXml(DatTab, UseHdr))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Reads every sheet of an Excel workbook (.xlsx) into a table of the data set, named after
    ''' the sheet. The first row gives the column names (blank or repeated ones become "Column"
    ''' plus its number); every column is text, numbers in invariant form (a point as decimal
    ''' separator) and Booleans as True/False. Empty rows are skipped. Excel itself is not
    ''' needed.
    ''' </summary>
    Public Sub LoadXLSx(DatSet As DataSet, FilNam As String)
        Using ZipArc As ZipArchive = ZipFile.OpenRead(FilNam)
            Dim ShrLst As New List(Of String)
            ' Shared strings are read first, because sheet cells of type "s" refer to them by
            ' position.
            Dim ShrEnt As ZipArchiveEntry = FindEntry(ZipArc, "xl/sharedStrings.xml")
            If ShrEnt IsNot Nothing Then
                For Each SiElm As XElement In ReadXmlEntry(ShrEnt).Root.Elements(XlsMain + "si")
                    ' A rich-text item is split into runs; joining all its t elements gives back
                    ' the whole text.
                    ShrLst.Add(String.Concat(SiElm.Descendants(XlsMain + "t").Select(Function(TxtElm) TxtElm.Value)))
                Next
            End If
            Dim RelDic As New Dictionary(Of String, String)
            Dim RelEnt As ZipArchiveEntry = FindEntry(ZipArc, "xl/_rels/workbook.xml.rels")
            If RelEnt IsNot Nothing Then
                For Each RelElm As XElement In ReadXmlEntry(RelEnt).Root.Elements(PkgRels + "Relationship")
                    ' Relationships are keyed by Id. A repeated Id keeps the last target.
                    RelDic(CStr(RelElm.Attribute("Id"))) = CStr(RelElm.Attribute("Target"))
                Next
            End If
            Dim BokEnt As ZipArchiveEntry = FindEntry(ZipArc, "xl/workbook.xml")
            ' A missing workbook part throws. A workbook with no sheets element adds nothing.
            If BokEnt Is Nothing Then Throw New InvalidDataException("Not an Excel workbook: " & FilNam)
            Dim ShtsEl As XElement = ReadXmlEntry(BokEnt).Root.Element(XlsMain + "sheets")
            If ShtsEl Is Nothing Then Exit Sub
            For Each ShtElm As XElement In ShtsEl.Elements(XlsMain + "sheet")
                Dim RelId As String = CStr(ShtElm.Attribute(XlsRels + "id"))
                If RelId Is Nothing OrElse Not RelDic.ContainsKey(RelId) Then Continue For
                ' Targets may be relative to xl/ or absolute. Example: "worksheets/sheet1.xml" and
                ' "/xl/worksheets/sheet1.xml" both become "xl/worksheets/sheet1.xml".
                Dim TgtStr As String = RelDic(RelId).TrimStart("/"c)
                If Not TgtStr.StartsWith("xl/") Then TgtStr = "xl/" & TgtStr
                Dim ShtEnt As ZipArchiveEntry = FindEntry(ZipArc, TgtStr)
                If ShtEnt Is Nothing Then Continue For
                Dim TabNam As String = CStr(ShtElm.Attribute("name"))
                Dim UseNam As String = TabNam
                Dim SufNum As Integer = 1
                ' A table name already in the data set gets a number. Example: with "Data"
                ' present, the sheet becomes "Data2", then "Data3".
                While DatSet.Tables.Contains(UseNam)
                    SufNum += 1 : UseNam = TabNam & SufNum.ToString
                End While
                DatSet.Tables.Add(ReadSheet(ReadXmlEntry(ShtEnt), ShrLst, UseNam))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' SheetXml's "s" attributes index cellXfs: 0 is plain, 1 uses the bold font and 2 applies
    ''' number format 22. Reordering these xf entries changes how headers and dates look.
    ''' </summary>
    Private Function StylesXml() As XElement
        Return New XElement(XlsMain + "styleSheet",
            New XElement(XlsMain + "fonts", New XAttribute("count", 2),
                New XElement(XlsMain + "font", New XElement(XlsMain + "sz", New XAttribute("val", 11)), New XElement(XlsMain + "name", New XAttribute("val", "Calibri"))),
                New XElement(XlsMain + "font", New XElement(XlsMain + "b"), New XElement(XlsMain + "sz", New XAttribute("val", 11)), New XElement(XlsMain + "name", New XAttribute("val", "Calibri")))),
            New XElement(XlsMain + "fills", New XAttribute("count", 2),
                New XElement(XlsMain + "fill", New XElement(XlsMain + "patternFill", New XAttribute("patternType", "none"))),
                New XElement(XlsMain + "fill", New XElement(XlsMain + "patternFill", New XAttribute("patternType", "gray125")))),
            New XElement(XlsMain + "borders", New XAttribute("count", 1), New XElement(XlsMain + "border")),
            New XElement(XlsMain + "cellStyleXfs", New XAttribute("count", 1),
                New XElement(XlsMain + "xf", New XAttribute("numFmtId", 0), New XAttribute("fontId", 0), New XAttribute("fillId", 0), New XAttribute("borderId", 0))),
            New XElement(XlsMain + "cellXfs", New XAttribute("count", 3),
                New XElement(XlsMain + "xf", New XAttribute("numFmtId", 0), New XAttribute("fontId", 0), New XAttribute("fillId", 0), New XAttribute("borderId", 0), New XAttribute("xfId", 0)),
                New XElement(XlsMain + "xf", New XAttribute("numFmtId", 0), New XAttribute("fontId", 1), New XAttribute("fillId", 0), New XAttribute("borderId", 0), New XAttribute("xfId", 0), New XAttribute("applyFont", 1)),
                New XElement(XlsMain + "xf", New XAttribute("numFmtId", 22), New XAttribute("fontId", 0), New XAttribute("fillId", 0), New XAttribute("borderId", 0), New XAttribute("xfId", 0), New XAttribute("applyNumberFormat", 1))))
    End Function

    Private Function SheetXml(DatTab As DataTable, UseHdr As Boolean) As XElement
        Dim DatElm As New XElement(XlsMain + "sheetData")
        ' RowNum counts only the rows written. Deleted rows are skipped without using a number, so
        ' sheet rows stay contiguous.
        Dim RowNum As Integer = 0
        If UseHdr AndAlso DatTab.Columns.Count > 0 Then
            RowNum += 1
            Dim RowElm As New XElement(XlsMain + "row", New XAttribute("r", RowNum))
            For ColIdx As Integer = 0 To DatTab.Columns.Count - 1
                ' The header shows ColumnName, not Caption.
                Dim CelElm As XElement = TextCell(CellRef(RowNum, ColIdx + 1), DatTab.Columns(ColIdx).ColumnName)
                CelElm.Add(New XAttribute("s", 1))
                RowElm.Add(CelElm)
            Next
            DatElm.Add(RowElm)
        End If
        For Each DatRow As DataRow In DatTab.Rows
            If DatRow.RowState = DataRowState.Deleted Then Continue For
            RowNum += 1
            Dim RowElm As New XElement(XlsMain + "row", New XAttribute("r", RowNum))
            For ColIdx As Integer = 0 To DatTab.Columns.Count - 1
                Dim CelVal As Object = DatRow(ColIdx)
                ' Null cells are left out of the row entirely. The row element is still written
                ' even when it has no cells.
                If IsDBNull(CelVal) OrElse CelVal Is Nothing Then Continue For
                Dim RefStr As String = CellRef(RowNum, ColIdx + 1)
                If TypeOf CelVal Is Boolean Then
                    RowElm.Add(New XElement(XlsMain + "c", New XAttribute("r", RefStr), New XAttribute("t", "b"), New XElement(XlsMain + "v", If(CBool(CelVal), "1", "0"))))
                ElseIf TypeOf CelVal Is Date Then
                    ' Dates are written as OLE Automation serial numbers with style 2. Noon adds
                    ' 0.5 to the serial of the day's midnight.
                    RowElm.Add(New XElement(XlsMain + "c", New XAttribute("r", RefStr), New XAttribute("s", 2), New XElement(XlsMain + "v", CDate(CelVal).ToOADate.ToString("R", CultureInfo.InvariantCulture))))
                ElseIf IsWholeType(CelVal.GetType) OrElse TypeOf CelVal Is Double OrElse TypeOf CelVal Is Single OrElse TypeOf CelVal Is Decimal Then
                    ' A cell with no "t" attribute is read as a number, so the invariant text goes
                    ' straight into v. Decimal keeps its scale: 1.50 is written as "1.50".
                    Dim NumStr As String = CType(CelVal, IFormattable).ToString(If(TypeOf CelVal Is Decimal, "G", "R"), CultureInfo.InvariantCulture)
                    ' NaN and Infinity have no numeric form in a sheet, so they become text cells.
                    If TypeOf CelVal Is Double AndAlso (Double.IsNaN(CDbl(CelVal)) OrElse Double.IsInfinity(CDbl(CelVal))) Then
                        RowElm.Add(TextCell(RefStr, NumStr))
                    Else
                        RowElm.Add(New XElement(XlsMain + "c", New XAttribute("r", RefStr), New XElement(XlsMain + "v", NumStr)))
                    End If
                Else
                    ' Any other type, including Char and Guid, is written as invariant text.
                    RowElm.Add(TextCell(RefStr, Convert.ToString(CelVal, CultureInfo.InvariantCulture)))
                End If
            Next
            DatElm.Add(RowElm)
        Next
        Return New XElement(XlsMain + "worksheet", DatElm)
    End Function

    Private Function TextCell(RefStr As String, TxtStr As String) As XElement
        ' XML 1.0 cannot carry most control characters, so they are dropped.
        Dim ClnStr As String = New String(If(TxtStr, "").Where(Function(ChrVal) Not Char.IsControl(ChrVal) OrElse ChrVal = vbTab OrElse ChrVal = vbCr OrElse ChrVal = vbLf).ToArray)
        Dim TxtElm As New XElement(XlsMain + "t", ClnStr)
        ' xml:space="preserve" makes readers keep leading or trailing whitespace that would
        ' otherwise be dropped.
        If ClnStr.Length > 0 AndAlso (Char.IsWhiteSpace(ClnStr(0)) OrElse Char.IsWhiteSpace(ClnStr(ClnStr.Length - 1))) Then
            TxtElm.Add(New XAttribute(XNamespace.Xml + "space", "preserve"))
        End If
        ' Inline strings keep the text in the cell itself, so no shared strings part has to be
        ' written.
        Return New XElement(XlsMain + "c", New XAttribute("r", RefStr), New XAttribute("t", "inlineStr"), New XElement(XlsMain + "is", TxtElm))
    End Function

    Private Function ReadSheet(ShtDoc As XDocument, ShrLst As List(Of String), TabNam As String) As DataTable
        Dim DatTab As New DataTable(TabNam)
        ' Each row is a sparse map from 1-based column number to text, so gaps between cells cost
        ' nothing.
        Dim RowLst As New List(Of Dictionary(Of Integer, String))
        Dim DatElm As XElement = ShtDoc.Root.Element(XlsMain + "sheetData")
        If DatElm Is Nothing Then Return DatTab
        For Each RowElm As XElement In DatElm.Elements(XlsMain + "row")
            Dim CelDic As New Dictionary(Of Integer, String)
            Dim NxtCol As Integer = 1
            For Each CelElm As XElement In RowElm.Elements(XlsMain + "c")
                Dim RefStr As String = CStr(CelElm.Attribute("r"))
                ' The column number comes from the cell reference, read as the second item of
                ' GenExcelFunc.ExcelRowCol. A cell without a reference takes the column after the
                ' previous cell.
                Dim ColNum As Integer = If(String.IsNullOrEmpty(RefStr), NxtCol, GenExcelFunc.ExcelRowCol(RefStr).Item2)
                NxtCol = ColNum + 1
                Dim TypStr As String = CStr(CelElm.Attribute("t"))
                Dim ValElm As XElement = CelElm.Element(XlsMain + "v")
                Dim CelStr As String = Nothing
                Select Case TypStr
                    Case "s"
                        Dim ShrIdx As Integer
                        ' An index that is missing, not a number or out of range leaves the cell
                        ' out rather than throwing.
                        If ValElm IsNot Nothing AndAlso Integer.TryParse(ValElm.Value, ShrIdx) AndAlso ShrIdx >= 0 AndAlso ShrIdx < ShrLst.Count Then CelStr = ShrLst(ShrIdx)
                    Case "inlineStr"
                        Dim IsElm As XElement = CelElm.Element(XlsMain + "is")
                        If IsElm IsNot Nothing Then CelStr = String.Concat(IsElm.Descendants(XlsMain + "t").Select(Function(TxtElm) TxtElm.Value))
                    Case "b"
                        If ValElm IsNot Nothing Then CelStr = If(ValElm.Value.Trim = "1", "True", "False")
                    Case Else
                        ' Numbers keep their stored invariant text, and date cells arrive as
                        ' serial numbers, because style information is not read.
                        If ValElm IsNot Nothing Then CelStr = ValElm.Value
                End Select
                ' Cells with no value, such as styled empty ones, are not recorded, and a row left
                ' with no cells is skipped.
                If CelStr IsNot Nothing Then CelDic(ColNum) = CelStr
            Next
            If CelDic.Count > 0 Then RowLst.Add(CelDic)
        Next
        If RowLst.Count = 0 Then Return DatTab
        ' The widest row sets the column count, the header row included. Example: a header filling
        ' A to C and a data cell in E give five columns, the last two named Column4 and Column5.
        Dim MaxCol As Integer = RowLst.Max(Function(CelDic) CelDic.Keys.Max)
        For ColNum As Integer = 1 To MaxCol
            Dim ColNam As String = Nothing
            RowLst(0).TryGetValue(ColNum, ColNam)
            ' Blank or repeated headers get the column number. Example: a header row "Name",
            ' "Name" gives the columns "Name" and "Column2".
            If String.IsNullOrWhiteSpace(ColNam) OrElse DatTab.Columns.Contains(ColNam) Then ColNam = "Column" & ColNum.ToString
            DatTab.Columns.Add(ColNam, GetType(String))
        Next
        ' Row 0 is the header, so data starts at index 1. Map keys are 1-based and table columns
        ' are 0-based.
        For RowIdx As Integer = 1 To RowLst.Count - 1
            Dim NewRow As DataRow = DatTab.NewRow
            For Each KvpItm As KeyValuePair(Of Integer, String) In RowLst(RowIdx)
                NewRow(KvpItm.Key - 1) = KvpItm.Value
            Next
            DatTab.Rows.Add(NewRow)
        Next
        Return DatTab
    End Function

    Private Function CellRef(RowNum As Integer, ColNum As Integer) As String
        ' The row number is written in invariant culture so no culture-specific digits get into
        ' the reference.
        Return GenExcelFunc.ColumnLetter(ColNum) & RowNum.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function SheetName(TabNam As String, UsdLst As List(Of String)) As String
        ' Example: "Q1/Q2" becomes "Q1_Q2". Apostrophes are trimmed from both ends, and a name
        ' left empty becomes "Sheet".
        Dim TmpStr As String = If(String.IsNullOrWhiteSpace(TabNam), "Sheet", TabNam)
        For Each BadChr As Char In "[]:*?/\"
            TmpStr = TmpStr.Replace(BadChr, "_"c)
        Next
        TmpStr = TmpStr.Trim("'"c)
        If TmpStr.Length = 0 Then TmpStr = "Sheet"
        If TmpStr.Length > 31 Then TmpStr = TmpStr.Substring(0, 31)
        Dim UseNam As String = TmpStr
        Dim SufNum As Integer = 1
        ' The comparison ignores case, so "DATA" clashes with "Data". The base is cut so the name
        ' plus its suffix stays at 31 characters: a 31-character name becomes its first 28
        ' characters plus "(2)".
        While UsdLst.Exists(Function(UsdNam) String.Equals(UsdNam, UseNam, StringComparison.OrdinalIgnoreCase))
            SufNum += 1
            Dim SufStr As String = "(" & SufNum.ToString & ")"
            UseNam = TmpStr.Substring(0, Math.Min(TmpStr.Length, 31 - SufStr.Length)) & SufStr
        End While
        Return UseNam
    End Function

    Private Sub WriteXmlEntry(ZipArc As ZipArchive, EntNam As String, RotElm As XElement)
        Dim ZipEnt As ZipArchiveEntry = ZipArc.CreateEntry(EntNam, CompressionLevel.Optimal)
        Using EntStm As Stream = ZipEnt.Open
            ' The declaration names UTF-8 and the writer uses UTF-8 without a byte order mark.
            ' DisableFormatting keeps out indentation whitespace.
            Dim XmlDoc As New XDocument(New XDeclaration("1.0", "UTF-8", "yes"), RotElm)
            Using TxtWtr As New StreamWriter(EntStm, New UTF8Encoding(False))
                XmlDoc.Save(TxtWtr, SaveOptions.DisableFormatting)
            End Using
        End Using
    End Sub

    Private Function ReadXmlEntry(ZipEnt As ZipArchiveEntry) As XDocument
        Using EntStm As Stream = ZipEnt.Open
            ' The document is fully loaded before the entry stream closes, so it can be used after
            ' this returns.
            Return XDocument.Load(EntStm)
        End Using
    End Function

    Private Function FindEntry(ZipArc As ZipArchive, EntNam As String) As ZipArchiveEntry
        ' Full paths are compared ignoring case, and the first match wins. Every call scans the
        ' whole entry list.
        For Each ZipEnt As ZipArchiveEntry In ZipArc.Entries
            If String.Equals(ZipEnt.FullName, EntNam, StringComparison.OrdinalIgnoreCase) Then Return ZipEnt
        Next
        Return Nothing
    End Function

#End Region

End Module
