Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Database helpers: the active database and transaction, model space, registered applications,
''' blocks, linetypes, layers, xrecords and erasing.
''' </summary>
Public Module SupExtDatabase

    ''' <summary>Return the database of the active document</summary>
    Public Function ActDbs() As Database
        Return Application.DocumentManager.MdiActiveDocument.Database
    End Function

    ''' <summary>Return the top transaction of the active database</summary>
    Public Function ActTrn() As Transaction
        Return ActDbs.TransactionManager.TopTransaction
    End Function

    ''' <summary>Return the model space block table record of a database</summary>
    Public Function ModelSpace(CurDbs As Database, OpnMod As OpenMode) As BlockTableRecord
        Dim BlkTbl As BlockTable = CurDbs.BlockTableId.GetObject(OpenMode.ForRead)
        Return BlkTbl(BlockTableRecord.ModelSpace).GetObject(OpnMod)
    End Function

    ''' <summary>Register an application name so XData can be stored under it</summary>
    Public Sub RegAppAdd(CurDbs As Database, AppNam As String)
        Using CurTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim RegTbl As RegAppTable = CurTrn.GetObject(CurDbs.RegAppTableId, OpenMode.ForRead)
            ' * Add the name only once
            If Not RegTbl.Has(AppNam) Then
                RegTbl.UpgradeOpen()
                Dim RegRec As New RegAppTableRecord
                RegRec.Name = AppNam
                RegTbl.Add(RegRec)
                CurTrn.AddNewlyCreatedDBObject(RegRec, True)
            End If
            CurTrn.Commit()
        End Using
    End Sub

    ''' <summary>Add a layer with a colour index (-1 keeps the default) or return the existing one</summary>
    <Runtime.CompilerServices.Extension>
    Public Function LayerAdd(CurDbs As Database, LayNam As String, ColIdx As Integer) As ObjectId
        Dim LayTbl As LayerTable = CurDbs.LayerTableId.GetObject(OpenMode.ForRead)
        If LayTbl.Has(LayNam) Then Return LayTbl(LayNam)
        LayTbl.UpgradeOpen()
        Dim LayRec As New LayerTableRecord
        LayRec.Name = LayNam
        If ColIdx >= 0 Then LayRec.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(ColIdx))
        LayerAdd = LayTbl.Add(LayRec)
        CurDbs.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(LayRec, True)
    End Function

    ''' <summary>Add a block definition, or return the existing one of that name</summary>
    Public Function BlockAdd(CurDbs As Database, BlkNam As String) As ObjectId
        Dim BlkTbl As BlockTable = CurDbs.BlockTableId.GetObject(OpenMode.ForRead)
        If BlkTbl.Has(BlkNam) Then Return BlkTbl(BlkNam)
        BlkTbl.UpgradeOpen()
        Dim BlkRec As New BlockTableRecord
        BlkRec.Name = BlkNam
        BlockAdd = BlkTbl.Add(BlkRec)
        CurDbs.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(BlkRec, True)
    End Function

    ''' <summary>Return a block definition by name, Nothing when the drawing has none</summary>
    Public Function BlockRecByName(CurDbs As Database, BlkNam As String, OpnMod As OpenMode) As BlockTableRecord
        Dim BlkTbl As BlockTable = CurDbs.BlockTableId.GetObject(OpenMode.ForRead)
        If Not BlkTbl.Has(BlkNam) Then Return Nothing
        Return BlkTbl(BlkNam).GetObject(OpnMod)
    End Function

    ''' <summary>
    ''' Return block names and their comments. Anonymous blocks and layouts are left out unless
    ''' asked for.
    ''' </summary>
    Public Function BlockCommentDict(CurDbs As Database, IncAno As Boolean, IncLay As Boolean) As Dictionary(Of String, String)
        Dim ComDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim BlkTbl As BlockTable = CurDbs.BlockTableId.GetObject(OpenMode.ForRead)
        For Each BlkOid As ObjectId In BlkTbl
            Dim BlkRec As BlockTableRecord = BlkOid.GetObject(OpenMode.ForRead)
            If BlkRec.IsAnonymous AndAlso Not IncAno Then Continue For
            If BlkRec.IsLayout AndAlso Not IncLay Then Continue For
            ComDic(BlkRec.Name) = BlkRec.Comments
        Next
        Return ComDic
    End Function

    ''' <summary>Return linetype names and their descriptions, ByLayer/ByBlock only when asked for</summary>
    Public Function LtypeCommentDict(CurDbs As Database, IncByx As Boolean) As Dictionary(Of String, String)
        Dim ComDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim LinTbl As LinetypeTable = CurDbs.LinetypeTableId.GetObject(OpenMode.ForRead)
        For Each LinOid As ObjectId In LinTbl
            Dim LinRec As LinetypeTableRecord = LinOid.GetObject(OpenMode.ForRead)
            If Not IncByx AndAlso (LinRec.Name.ToUpper = "BYLAYER" OrElse LinRec.Name.ToUpper = "BYBLOCK") Then Continue For
            ComDic(LinRec.Name) = LinRec.Comments
        Next
        Return ComDic
    End Function

    ''' <summary>Erase one object</summary>
    Public Sub ObjectErase(CurDbs As Database, ObjOid As ObjectId)
        If ObjOid.IsNull OrElse ObjOid.IsErased Then Exit Sub
        Dim CurObj As DBObject = ObjOid.GetObject(OpenMode.ForWrite)
        CurObj.Erase()
    End Sub

    ''' <summary>Erase a list of objects</summary>
    Public Sub ObjectErase(CurDbs As Database, OidLst As List(Of ObjectId))
        For Each ObjOid As ObjectId In OidLst
            ObjectErase(CurDbs, ObjOid)
        Next
    End Sub

    ''' <summary>
    ''' Return the data of an xrecord kept in the named-object dictionary under DicNam/KeyNam, or
    ''' Nothing when there is none.
    ''' </summary>
    Public Function XRecordGet(CurDbs As Database, DicNam As String, KeyNam As String) As ResultBuffer
        XRecordGet = Nothing
        Using CurTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim NodDic As DBDictionary = CurTrn.GetObject(CurDbs.NamedObjectsDictionaryId, OpenMode.ForRead)
            If NodDic.Contains(DicNam) Then
                Dim AppDic As DBDictionary = TryCast(CurTrn.GetObject(NodDic.GetAt(DicNam), OpenMode.ForRead), DBDictionary)
                If AppDic IsNot Nothing AndAlso AppDic.Contains(KeyNam) Then
                    Dim CurXrc As Xrecord = TryCast(CurTrn.GetObject(AppDic.GetAt(KeyNam), OpenMode.ForRead), Xrecord)
                    If CurXrc IsNot Nothing Then XRecordGet = CurXrc.Data
                End If
            End If
            CurTrn.Commit()
        End Using
    End Function

    ''' <summary>Return the layers of a database by name</summary>
    Public Function LayerDictionary(CurDbs As Database) As Dictionary(Of String, ObjectId)
        Dim LayDic As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)
        Dim LayTbl As LayerTable = CurDbs.LayerTableId.GetObject(OpenMode.ForRead)
        For Each LayOid As ObjectId In LayTbl
            Dim LayRec As LayerTableRecord = LayOid.GetObject(OpenMode.ForRead)
            LayDic(LayRec.Name) = LayOid
        Next
        Return LayDic
    End Function

    ''' <summary>
    ''' Return the names of the block definitions, layouts left out; anonymous blocks only when
    ''' asked for, and with AtrOnl only blocks that define attributes.
    ''' </summary>
    Public Function BlockList(CurDbs As Database, IncAno As Boolean, AtrOnl As Boolean) As List(Of String)
        Dim BlkLst As New List(Of String)
        Dim BlkTbl As BlockTable = CurDbs.BlockTableId.GetObject(OpenMode.ForRead)
        For Each BlkOid As ObjectId In BlkTbl
            Dim BlkRec As BlockTableRecord = BlkOid.GetObject(OpenMode.ForRead)
            If BlkRec.IsLayout Then Continue For
            If BlkRec.IsAnonymous AndAlso Not IncAno Then Continue For
            If AtrOnl AndAlso Not BlkRec.HasAttributeDefinitions Then Continue For
            BlkLst.Add(BlkRec.Name)
        Next
        Return BlkLst
    End Function

    ''' <summary>Return a linetype of a name, added to the drawing when it has none</summary>
    Public Function LtypeAdd(CurDbs As Database, LtpNam As String) As ObjectId
        Dim LtpTbl As LinetypeTable = CurDbs.LinetypeTableId.GetObject(OpenMode.ForRead)
        If LtpTbl.Has(LtpNam) Then Return LtpTbl(LtpNam)
        LtpTbl.UpgradeOpen()
        Dim LtpRec As New LinetypeTableRecord
        LtpRec.Name = LtpNam
        LtpRec.Comments = LtpNam & " __ __ __ __"
        LtypeAdd = LtpTbl.Add(LtpRec)
        CurDbs.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(LtpRec, True)
    End Function

    ''' <summary>Erase objects given as an array</summary>
    Public Sub ObjectErase(CurDbs As Database, OidArr As ObjectId())
        For Each ObjOid As ObjectId In OidArr
            ObjectErase(CurDbs, ObjOid)
        Next
    End Sub

    ''' <summary>Purge the block definitions that hold nothing and are inserted nowhere</summary>
    Public Sub BlockAudit(CurDbs As Database)
        Dim BlkTbl As BlockTable = CurDbs.BlockTableId.GetObject(OpenMode.ForRead)
        ' * The definitions some block reference uses, in any block
        Dim RefSet As New HashSet(Of ObjectId)
        For Each BlkOid As ObjectId In BlkTbl
            For Each EntOid As ObjectId In CType(BlkOid.GetObject(OpenMode.ForRead), BlockTableRecord)
                Dim BlkRef As BlockReference = TryCast(EntOid.GetObject(OpenMode.ForRead), BlockReference)
                If BlkRef IsNot Nothing Then RefSet.Add(BlkRef.BlockTableRecord)
            Next
        Next
        For Each BlkOid As ObjectId In BlkTbl
            Dim BlkRec As BlockTableRecord = BlkOid.GetObject(OpenMode.ForRead)
            If BlkRec.IsLayout OrElse RefSet.Contains(BlkOid) Then Continue For
            If BlkRec.Cast(Of ObjectId).Any Then Continue For
            BlkRec.UpgradeOpen()
            BlkRec.Erase()
        Next
    End Sub

    ''' <summary>Set the drawing's extents from its model space entities, so a saved drawing opens on them</summary>
    Public Sub ZoomExtents(CurDbs As Database)
        CurDbs.UpdateExt(True)
    End Sub

    ''' <summary>Return the names of the dimension styles of the active drawing, or of every open drawing when bAllDbs</summary>
    Public Function DimStyleList(bAllDbs As Boolean) As List(Of String)
        Dim DimLst As New List(Of String)
        Dim DbsLst As New List(Of Database) From {ActDbs()}
        If bAllDbs Then DbsLst = Application.DocumentManager.Cast(Of Document).Select(Function(CurDoc) CurDoc.Database).ToList
        For Each CurDbs As Database In DbsLst
            Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
                Dim DimTbl As DimStyleTable = CurDbs.DimStyleTableId.GetObject(OpenMode.ForRead)
                For Each DimOid As ObjectId In DimTbl
                    Dim DimNam As String = CType(DimOid.GetObject(OpenMode.ForRead), DimStyleTableRecord).Name
                    If Not DimLst.Contains(DimNam) Then DimLst.Add(DimNam)
                Next
                ActTrn.Commit()
            End Using
        Next
        Return DimLst
    End Function

    ''' <summary>Return the id of the object made last (highest handle), Null in an empty drawing</summary>
    Public Function LastObjectId(CurDbs As Database) As ObjectId
        Dim CurOid As ObjectId = ObjectId.Null
        For HndVal As Long = CurDbs.Handseed.Value - 1 To 1 Step -1
            If CurDbs.TryGetObjectId(New Handle(HndVal), CurOid) Then Return CurOid
        Next
        Return ObjectId.Null
    End Function

    ''' <summary>
    ''' Return the ids of the objects made after an object (see LastObjectId) that are not erased,
    ''' in the order made; with a DXF name ("ACAD_TABLE") only objects of that kind
    ''' </summary>
    Public Function NewObjectIds(CurDbs As Database, PreOid As ObjectId, DxfNam As String) As List(Of ObjectId)
        Dim NewLst As New List(Of ObjectId)
        Dim BegHnd As Long = If(PreOid.IsNull, 1, PreOid.Handle.Value + 1)
        For HndVal As Long = BegHnd To CurDbs.Handseed.Value - 1
            Dim CurOid As ObjectId
            If Not CurDbs.TryGetObjectId(New Handle(HndVal), CurOid) OrElse CurOid.IsErased Then Continue For
            If GenStrings.IsValid(DxfNam) AndAlso Not String.Equals(CurOid.ObjectClass.DxfName, DxfNam, StringComparison.OrdinalIgnoreCase) Then Continue For
            NewLst.Add(CurOid)
        Next
        Return NewLst
    End Function

    ''' <summary>Return the names of the drawing's named views</summary>
    Public Function ViewList(CurDbs As Database) As List(Of String)
        Dim VueLst As New List(Of String)
        Dim VueTbl As ViewTable = CurDbs.ViewTableId.GetObject(OpenMode.ForRead)
        For Each VueOid As ObjectId In VueTbl
            VueLst.Add(CType(VueOid.GetObject(OpenMode.ForRead), ViewTableRecord).Name)
        Next
        Return VueLst
    End Function

    ''' <summary>Return each layer's name with whether it is shown (neither off nor frozen), sorted by name when SrtNam</summary>
    Public Function LayerVisDictionary(CurDbs As Database, SrtNam As Boolean) As Dictionary(Of String, Boolean)
        Dim LayDic As New Dictionary(Of String, Boolean)
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim LayTbl As LayerTable = ActTrn.GetObject(CurDbs.LayerTableId, OpenMode.ForRead)
            For Each LayOid As ObjectId In LayTbl
                Dim LayRec As LayerTableRecord = ActTrn.GetObject(LayOid, OpenMode.ForRead)
                LayDic(LayRec.Name) = Not (LayRec.IsOff Or LayRec.IsFrozen)
            Next
            ActTrn.Commit()
        End Using
        If SrtNam Then Return LayDic.OrderBy(Function(K) K.Key, StringComparer.OrdinalIgnoreCase).ToDictionary(Function(K) K.Key, Function(K) K.Value)
        Return LayDic
    End Function

    ''' <summary>Remove an application name from the registered applications (kept while something still uses it)</summary>
    Public Sub RegAppDel(CurDbs As Database, AppNam As String)
        Using CurTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim RegTbl As RegAppTable = CurTrn.GetObject(CurDbs.RegAppTableId, OpenMode.ForRead)
            If RegTbl.Has(AppNam) Then
                Dim RegOid As ObjectId = RegTbl(AppNam)
                Dim IdsCol As New ObjectIdCollection({RegOid})
                ' * Purge leaves the ids of names that are in use out
                CurDbs.Purge(IdsCol)
                If IdsCol.Contains(RegOid) Then CurTrn.GetObject(RegOid, OpenMode.ForWrite).Erase()
            End If
            CurTrn.Commit()
        End Using
    End Sub

End Module
