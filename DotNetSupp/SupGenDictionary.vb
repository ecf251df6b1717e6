Option Explicit On

Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' Helpers for string dictionaries: guarded add and set, key lists, ordering, renaming,
''' swapping, and reading and writing INI sections and two-column CSV files.
''' </summary>
''' <remarks>
''' Order-dependent helpers (Sort, Rename) rebuild the dictionary, which keeps entries in the
''' order they were added when nothing has been removed.
''' </remarks>
Public Module SupGenDictionary

    ''' <summary>
    ''' Adds the entry only when the key is new; an existing value is kept.
    ''' </summary>
    Public Sub TryAddValue(DicObj As Dictionary(Of String, String), KeyStr As String, ValStr As String)
        If DicObj Is Nothing OrElse KeyStr Is Nothing Then Exit Sub
        If Not DicObj.ContainsKey(KeyStr) Then DicObj.Add(KeyStr, ValStr)
    End Sub

    ''' <summary>
    ''' Sets the value, adding the key when it is new.
    ''' </summary>
    Public Sub TrySetValue(DicObj As Dictionary(Of String, String), KeyStr As String, ValStr As String)
        If DicObj Is Nothing OrElse KeyStr Is Nothing Then Exit Sub
        DicObj(KeyStr) = ValStr
    End Sub

    ''' <summary>
    ''' The value of the key, or the default when the key is missing.
    ''' </summary>
    Public Function TryGetValue(DicObj As Dictionary(Of String, String), KeyStr As String, DefStr As String) As String
        If DicObj Is Nothing OrElse KeyStr Is Nothing Then Return DefStr
        Dim RetStr As String = Nothing
        If DicObj.TryGetValue(KeyStr, RetStr) Then Return RetStr
        Return DefStr
    End Function

    ''' <summary>
    ''' The keys as an array, in dictionary order, ready for a list control's AddRange.
    ''' </summary>
    Public Function KeyArray(Of TKey, TVal)(DicObj As Dictionary(Of TKey, TVal)) As TKey()
        If DicObj Is Nothing Then Return New TKey() {}
        Return DicObj.Keys.ToArray
    End Function

    ''' <summary>
    ''' Puts the entries in key order, case ignored, in place.
    ''' </summary>
    Public Sub Sort(Of TVal)(DicObj As Dictionary(Of String, TVal))
        If DicObj Is Nothing OrElse DicObj.Count < 2 Then Exit Sub
        Dim SrtLst As List(Of KeyValuePair(Of String, TVal)) = DicObj.OrderBy(Function(KvpItm) KvpItm.Key, StringComparer.OrdinalIgnoreCase).ToList
        DicObj.Clear()
        For Each KvpItm As KeyValuePair(Of String, TVal) In SrtLst
            DicObj.Add(KvpItm.Key, KvpItm.Value)
        Next
    End Sub

    ''' <summary>
    ''' A new dictionary with keys and values exchanged. When two keys share a value, the first
    ''' one is kept; Nothing values are skipped.
    ''' </summary>
    Public Function Swapped(DicObj As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim RetDic As New Dictionary(Of String, String)
        If DicObj Is Nothing Then Return RetDic
        For Each KvpItm As KeyValuePair(Of String, String) In DicObj
            If KvpItm.Value Is Nothing Then Continue For
            If Not RetDic.ContainsKey(KvpItm.Value) Then RetDic.Add(KvpItm.Value, KvpItm.Key)
        Next
        Return RetDic
    End Function

    ''' <summary>
    ''' Gives an entry a new key, keeping its value and its place among the entries. Nothing
    ''' happens when the old key is missing or the new key is already taken.
    ''' </summary>
    Public Sub Rename(DicObj As Dictionary(Of String, String), OldKey As String, NewKey As String)
        If DicObj Is Nothing OrElse OldKey Is Nothing OrElse NewKey Is Nothing Then Exit Sub
        If Not DicObj.ContainsKey(OldKey) OrElse DicObj.ContainsKey(NewKey) Then Exit Sub
        Dim TmpLst As New List(Of KeyValuePair(Of String, String))(DicObj)
        DicObj.Clear()
        For Each KvpItm As KeyValuePair(Of String, String) In TmpLst
            DicObj.Add(If(KvpItm.Key = OldKey, NewKey, KvpItm.Key), KvpItm.Value)
        Next
    End Sub

    ''' <summary>
    ''' Adds the "key=value" lines of one [section] of an INI file, section name case ignored.
    ''' Keys already in the dictionary are overwritten. Blank lines and lines starting with ";"
    ''' or "#" are skipped. A missing file or section adds nothing.
    ''' </summary>
    <Extension>
    Public Sub ReadIniFile(DicObj As Dictionary(Of String, String), FilNam As String, SecNam As String)
        If DicObj Is Nothing OrElse Not File.Exists(FilNam) Then Exit Sub
        Dim InsSec As Boolean = False
        For Each LinStr As String In File.ReadAllLines(FilNam)
            Dim TrmLin As String = LinStr.Trim
            If TrmLin.Length = 0 OrElse TrmLin.StartsWith(";") OrElse TrmLin.StartsWith("#") Then Continue For
            If TrmLin.StartsWith("[") AndAlso TrmLin.EndsWith("]") Then
                InsSec = String.Equals(TrmLin.Substring(1, TrmLin.Length - 2).Trim, SecNam, StringComparison.OrdinalIgnoreCase)
                Continue For
            End If
            If Not InsSec Then Continue For
            Dim EqlIdx As Integer = TrmLin.IndexOf("="c)
            If EqlIdx <= 0 Then Continue For
            DicObj(TrmLin.Substring(0, EqlIdx).Trim) = TrmLin.Substring(EqlIdx + 1).Trim
        Next
    End Sub

    ''' <summary>
    ''' Writes the entries as "key=value" lines under [section] in an INI file. An existing
    ''' section of that name is replaced; other sections of the file are kept.
    ''' </summary>
    <Extension>
    Public Sub WriteIniFile(DicObj As Dictionary(Of String, String), FilNam As String, SecNam As String)
        Dim OutLst As New List(Of String)
        If File.Exists(FilNam) Then
            Dim InsSec As Boolean = False
            For Each LinStr As String In File.ReadAllLines(FilNam)
                Dim TrmLin As String = LinStr.Trim
                If TrmLin.StartsWith("[") AndAlso TrmLin.EndsWith("]") Then
                    InsSec = String.Equals(TrmLin.Substring(1, TrmLin.Length - 2).Trim, SecNam, StringComparison.OrdinalIgnoreCase)
                End If
                If Not InsSec Then OutLst.Add(LinStr)
            Next
            While OutLst.Count > 0 AndAlso OutLst(OutLst.Count - 1).Trim.Length = 0
                OutLst.RemoveAt(OutLst.Count - 1)
            End While
            If OutLst.Count > 0 Then OutLst.Add("")
        End If
        OutLst.Add("[" & SecNam & "]")
        If DicObj IsNot Nothing Then
            For Each KvpItm As KeyValuePair(Of String, String) In DicObj
                OutLst.Add(KvpItm.Key & "=" & If(KvpItm.Value, "").Replace(vbCr, " ").Replace(vbLf, " "))
            Next
        End If
        File.WriteAllLines(FilNam, OutLst, Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Adds "key,value" lines of a CSV file: the first field is the key and the second the
    ''' value; quoted fields may hold commas. HasHdr skips a first header line. Keys already
    ''' present keep their value. A missing file adds nothing.
    ''' </summary>
    Public Sub ReadCsvFile(DicObj As Dictionary(Of String, String), FilNam As String, HasHdr As Boolean)
        If DicObj Is Nothing OrElse Not File.Exists(FilNam) Then Exit Sub
        Dim FstLin As Boolean = True
        For Each LinStr As String In File.ReadAllLines(FilNam)
            If FstLin Then
                FstLin = False
                If HasHdr Then Continue For
            End If
            If LinStr.Trim.Length = 0 Then Continue For
            Dim FldLst As List(Of String) = CsvFields(LinStr)
            If FldLst.Count = 0 OrElse FldLst(0).Length = 0 Then Continue For
            Dim ValStr As String = If(FldLst.Count > 1, FldLst(1), "")
            If Not DicObj.ContainsKey(FldLst(0)) Then DicObj.Add(FldLst(0), ValStr)
        Next
    End Sub

    ''' <summary>
    ''' Splits one CSV line into trimmed fields. Double quotes group a field and "" inside them
    ''' is a quote mark.
    ''' </summary>
    Private Function CsvFields(LinStr As String) As List(Of String)
        Dim FldLst As New List(Of String)
        Dim FldBld As New StringBuilder
        Dim InsQot As Boolean = False
        Dim ChrIdx As Integer = 0
        While ChrIdx < LinStr.Length
            Dim ChrVal As Char = LinStr(ChrIdx)
            If InsQot Then
                If ChrVal = """"c Then
                    If ChrIdx + 1 < LinStr.Length AndAlso LinStr(ChrIdx + 1) = """"c Then
                        FldBld.Append(""""c) : ChrIdx += 1
                    Else
                        InsQot = False
                    End If
                Else
                    FldBld.Append(ChrVal)
                End If
            ElseIf ChrVal = """"c Then
                InsQot = True
            ElseIf ChrVal = ","c Then
                FldLst.Add(FldBld.ToString.Trim) : FldBld.Clear()
            Else
                FldBld.Append(ChrVal)
            End If
            ChrIdx += 1
        End While
        FldLst.Add(FldBld.ToString.Trim)
        Return FldLst
    End Function

End Module
