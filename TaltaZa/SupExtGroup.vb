Imports System.Runtime.CompilerServices
Imports Teigha.DatabaseServices

''' <summary>
''' Group helpers: lookup by name, membership and extents.
''' </summary>
Public Module SupExtGroup

    ''' <summary>Return the group of a name opened for read, Nothing when the drawing has none</summary>
    Public Function GroupByName(GrpNam As String) As Group
        Dim GrpDic As DBDictionary = SupExtDatabase.ActDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
        If Not GrpDic.Contains(GrpNam) Then Return Nothing
        Return GrpDic.GetAt(GrpNam).GetObject(OpenMode.ForRead)
    End Function

    ''' <summary>Add objects to a group</summary>
    Public Sub AddObjectIds(CurGrp As Group, OidLst As List(Of ObjectId))
        If Not CurGrp.IsWriteEnabled Then CurGrp.UpgradeOpen()
        CurGrp.Append(New ObjectIdCollection(OidLst.ToArray))
    End Sub

    ''' <summary>Erase every member of a group and empty it</summary>
    Public Sub RemoveAll(CurGrp As Group)
        If Not CurGrp.IsWriteEnabled Then CurGrp.UpgradeOpen()
        Dim OidLst As New List(Of ObjectId)(CurGrp.GetAllEntityIds)
        CurGrp.Clear()
        For Each EntOid As ObjectId In OidLst
            If Not EntOid.IsErased Then EntOid.GetObject(OpenMode.ForWrite).Erase()
        Next
    End Sub

    ''' <summary>Return the extents of a group's members</summary>
    <Extension>
    Public Function Extents(CurGrp As Group) As Extents3d
        Dim GrpExt As New Extents3d
        Dim HasExt As Boolean = False
        For Each EntOid As ObjectId In CurGrp.GetAllEntityIds
            Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
            If HasExt Then
                GrpExt.AddExtents(CurEnt.GeometricExtents)
            Else
                GrpExt = CurEnt.GeometricExtents
                HasExt = True
            End If
        Next
        Return GrpExt
    End Function

    ''' <summary>Add objects to a group</summary>
    Public Sub AddObjectIds(CurGrp As Group, OidArr As ObjectId())
        AddObjectIds(CurGrp, New List(Of ObjectId)(OidArr))
    End Sub

    ''' <summary>Return the names of the named groups matching a wildcard pattern ("" or "*" for all), case-insensitive</summary>
    Public Function GroupList(NamPat As String) As List(Of String)
        Dim GrpLst As New List(Of String)
        Dim GrpDic As DBDictionary = SupExtDatabase.ActDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
        If String.IsNullOrEmpty(NamPat) Then NamPat = "*"
        For Each GrpEnt As DBDictionaryEntry In GrpDic
            ' * Anonymous groups have no name to offer
            If GrpEnt.Key.StartsWith("*") Then Continue For
            If GrpEnt.Key.ToUpper Like NamPat.ToUpper Then GrpLst.Add(GrpEnt.Key)
        Next
        Return GrpLst
    End Function

    ''' <summary>Return the named group of a name opened for write, added to the drawing when it has none</summary>
    Public Function GroupAdd(GrpNam As String, GrpDes As String) As Group
        Dim GrpDic As DBDictionary = SupExtDatabase.ActDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
        If GrpDic.Contains(GrpNam) Then Return GrpDic.GetAt(GrpNam).GetObject(OpenMode.ForWrite)
        GrpDic.UpgradeOpen()
        Dim NewGrp As New Group(GrpDes, True)
        GrpDic.SetAt(GrpNam, NewGrp)
        SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(NewGrp, True)
        Return NewGrp
    End Function

    ''' <summary>Return a new anonymous group (key *A1, *A2, ...) opened for write</summary>
    Public Function GroupAddAnon(GrpDes As String) As Group
        Dim GrpDic As DBDictionary = SupExtDatabase.ActDbs.GroupDictionaryId.GetObject(OpenMode.ForWrite)
        Dim AnoIdx As Integer = 1
        Do While GrpDic.Contains("*A" & AnoIdx.ToString)
            AnoIdx += 1
        Loop
        Dim NewGrp As New Group(GrpDes, True)
        GrpDic.SetAt("*A" & AnoIdx.ToString, NewGrp)
        SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(NewGrp, True)
        NewGrp.SetAnonymous()
        Return NewGrp
    End Function

    ''' <summary>Return the named groups of a database by name</summary>
    Public Function GroupDictionary(CurDbs As Database) As Dictionary(Of String, ObjectId)
        Dim GrpOid As New Dictionary(Of String, ObjectId)
        Dim GrpDic As DBDictionary = CurDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
        For Each GrpEnt As DBDictionaryEntry In GrpDic
            If Not GrpEnt.Key.StartsWith("*") Then GrpOid.Add(GrpEnt.Key, GrpEnt.Value)
        Next
        Return GrpOid
    End Function

    ''' <summary>Return the names of the named groups an object belongs to</summary>
    Public Function GroupOwners(EntOid As ObjectId) As List(Of String)
        Dim GrpLst As New List(Of String)
        For Each GrpKvp As KeyValuePair(Of String, ObjectId) In GroupDictionary(EntOid.Database)
            Dim CurGrp As Group = GrpKvp.Value.GetObject(OpenMode.ForRead)
            If CurGrp.Has(EntOid.GetObject(OpenMode.ForRead)) Then GrpLst.Add(GrpKvp.Key)
        Next
        Return GrpLst
    End Function

    ''' <summary>Return the members of a group whose DXF name matches a pattern ("*" all, or a comma list like "LINE,LWPOLYLINE")</summary>
    Public Function ObjectIds(CurGrp As Group, DxfPat As String) As List(Of ObjectId)
        Dim OidLst As New List(Of ObjectId)
        If CurGrp Is Nothing Then Return OidLst
        Dim PatLst As String() = DxfPat.ToUpper.Split(","c)
        For Each EntOid As ObjectId In CurGrp.GetAllEntityIds
            Dim DxfNam As String = EntOid.ObjectClass.DxfName.ToUpper
            If PatLst.Any(Function(PatStr) DxfNam Like PatStr.Trim) Then OidLst.Add(EntOid)
        Next
        Return OidLst
    End Function

End Module
