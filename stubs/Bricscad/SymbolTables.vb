' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: symbol tables, dictionaries, Xrecords,
' groups, layouts), written for the TaltaZa project from its callers. It is not BricsCAD's code.

Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Teigha.Colors

Namespace Teigha.DatabaseServices

    ''' <summary>A table of named records; For Each gives the ids of the records not erased.</summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)

        Friend RecLst As New List(Of ObjectId)

        ''' <summary>The id of the record with a name; a missing name throws eKeyNotFound.</summary>
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim RecIdn As ObjectId = Find(name)
                If RecIdn.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound)
                Return RecIdn
            End Get
        End Property

        Public Function Has(name As String) As Boolean
            Return Not Find(name).IsNull
        End Function

        Public Function Has(id As ObjectId) As Boolean
            Return RecLst.Contains(id) AndAlso Not id.IsErased
        End Function

        ''' <summary>Adds a record; the name must be new. A block named *U is anonymous: it is named *U1, *U2, ...</summary>
        Public Function Add(value As SymbolTableRecord) As ObjectId
            If Dbs Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            If String.IsNullOrEmpty(value.Name) Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidSymbolTableName")
            If TypeOf Me Is BlockTable AndAlso String.Equals(value.Name, "*U", StringComparison.OrdinalIgnoreCase) Then
                Dim AnoNum As Integer = 1
                Do While Has("*U" & AnoNum)
                    AnoNum += 1
                Loop
                value.RecNam = "*U" & AnoNum
            End If
            If Has(value.Name) Then Throw New Teigha.Runtime.Exception(ErrorStatus.DuplicateKey, "eDuplicateRecordName")
            Return AddRecord(value)
        End Function

        Friend Function AddRecord(RecVal As SymbolTableRecord) As ObjectId
            TouchMe()
            Dim RecIdn As ObjectId = Dbs.AddObject(RecVal, ObjectId)
            RecLst.Add(RecIdn)
            Return RecIdn
        End Function

        Friend Function Find(RecNam As String) As ObjectId
            If Dbs Is Nothing OrElse RecNam Is Nothing Then Return ObjectId.Null
            For Each RecIdn As ObjectId In RecLst
                Dim RecObj As DBObject = Nothing
                If Dbs.ObjTbl.TryGetValue(RecIdn.Hnd, RecObj) AndAlso Not RecObj.ErsFlg AndAlso
                    String.Equals(CType(RecObj, SymbolTableRecord).Name, RecNam, StringComparison.OrdinalIgnoreCase) Then Return RecIdn
            Next
            Return ObjectId.Null
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return RecLst.Where(Function(R) R.IsValid AndAlso Not R.IsErased).ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub AdoptChild(ChdIdn As ObjectId, ChdKey As String)
            RecLst.Add(ChdIdn)
        End Sub
    End Class

    Public NotInheritable Class BlockTable
        Inherits SymbolTable
    End Class

    Public NotInheritable Class LayerTable
        Inherits SymbolTable
    End Class

    Public NotInheritable Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public NotInheritable Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public NotInheritable Class RegAppTable
        Inherits SymbolTable
    End Class

    Public NotInheritable Class DimStyleTable
        Inherits SymbolTable
    End Class

    Public NotInheritable Class ViewTable
        Inherits SymbolTable
    End Class

    ''' <summary>A named record of a symbol table.</summary>
    Public MustInherit Class SymbolTableRecord
        Inherits DBObject

        Friend RecNam As String = ""

        Public Property Name As String
            Get
                Return RecNam
            End Get
            Set(value As String)
                TouchMe()
                RecNam = value
            End Set
        End Property

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            Wtr.Add("name", RecNam)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "name" Then RecNam = Val : Return True
            Return False
        End Function
    End Class

    ''' <summary>A block definition (model space, paper space or a named block): a list of entities.</summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable(Of ObjectId)

        Public Shared ReadOnly ModelSpace As String = "*Model_Space"
        Public Shared ReadOnly PaperSpace As String = "*Paper_Space"

        Friend EntLst As New List(Of ObjectId)
        Friend OrgPnt As Point3d
        Friend CmtTxt As String = ""
        ''' <summary>The dynamic properties the block declares, with their default values.</summary>
        Friend DynLst As New List(Of KeyValuePair(Of String, Object))

        ''' <summary>The draw order of the block's entities, kept in its extension dictionary (ACAD_SORTENTS).</summary>
        Public ReadOnly Property DrawOrderTableId As ObjectId
            Get
                If ExtensionDictionary.IsNull Then CreateExtensionDictionary()
                Dim ExtDic As DBDictionary = CType(ExtensionDictionary.GetObject(OpenMode.ForRead), DBDictionary)
                If Not ExtDic.Contains("ACAD_SORTENTS") Then ExtDic.SetAt("ACAD_SORTENTS", New DrawOrderTable With {.BlkRec = Me})
                Return ExtDic.GetAt("ACAD_SORTENTS")
            End Get
        End Property

        Public Property Origin As Point3d
            Get
                Return OrgPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                OrgPnt = value
            End Set
        End Property

        Public Property Comments As String
            Get
                Return CmtTxt
            End Get
            Set(value As String)
                TouchMe()
                CmtTxt = value
            End Set
        End Property

        Public ReadOnly Property IsLayout As Boolean
            Get
                Return RecNam.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) OrElse RecNam.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public ReadOnly Property IsAnonymous As Boolean
            Get
                Return RecNam.StartsWith("*") AndAlso Not IsLayout
            End Get
        End Property

        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                Return EntLst.Any(Function(E) E.IsValid AndAlso Not E.IsErased AndAlso TypeOf Dbs.ObjTbl(E.Hnd) Is AttributeDefinition)
            End Get
        End Property

        ''' <summary>Makes an entity resident in this block and returns its new id.</summary>
        Public Function AppendEntity(entity As Entity) As ObjectId
            If Dbs Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            TouchMe()
            Dim EntIdn As ObjectId = Dbs.AddObject(entity, ObjectId)
            EntLst.Add(EntIdn)
            Return EntIdn
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return EntLst.Where(Function(E) E.IsValid AndAlso Not E.IsErased).ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub AdoptChild(ChdIdn As ObjectId, ChdKey As String)
            ' Its extension dictionary names it as owner too, but is none of its entities.
            If TypeOf Dbs.ObjTbl(ChdIdn.Hnd) Is Entity Then EntLst.Add(ChdIdn)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            MyBase.WriteProps(Wtr)
            If Not OrgPnt.IsEqualTo(Point3d.Origin) Then Wtr.Add("origin", OrgPnt)
            If CmtTxt <> "" Then Wtr.Add("comments", CmtTxt)
            For Each DynPrp As KeyValuePair(Of String, Object) In DynLst
                Wtr.Add("dynprop", DynPrp.Key & "|" & Bricscad.StandIn.PropWriter.ValueText(DynPrp.Value))
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "origin" : OrgPnt = Bricscad.StandIn.PropWriter.ToPoint(Val)
                Case "comments" : CmtTxt = Val
                Case "dynprop" : DynLst.Add(Bricscad.StandIn.PropWriter.ToDynProp(Val))
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A layer.</summary>
    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Friend LayClr As Color = Color.FromColorIndex(ColorMethod.ByAci, 7)
        Friend LtpIdn As ObjectId
        Friend FrzFlg As Boolean, OffFlg As Boolean, LckFlg As Boolean
        Friend DscTxt As String = ""
        Friend LayTrn As New Teigha.Colors.Transparency(CByte(255))

        ''' <summary>Transparency of the layer (kept, not drawn); opaque by default.</summary>
        Public Property Transparency As Teigha.Colors.Transparency
            Get
                Return LayTrn
            End Get
            Set(value As Teigha.Colors.Transparency)
                TouchMe()
                LayTrn = value
            End Set
        End Property

        Public Property Color As Color
            Get
                Return LayClr
            End Get
            Set(value As Color)
                TouchMe()
                LayClr = value
            End Set
        End Property

        Public Property LinetypeObjectId As ObjectId
            Get
                If LtpIdn.IsNull AndAlso Dbs IsNot Nothing Then Return Dbs.TableEntry(Dbs.LtpTbl, "Continuous")
                Return LtpIdn
            End Get
            Set(value As ObjectId)
                TouchMe()
                LtpIdn = value
            End Set
        End Property

        Public Property IsFrozen As Boolean
            Get
                Return FrzFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                FrzFlg = value
            End Set
        End Property

        Public Property IsOff As Boolean
            Get
                Return OffFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                OffFlg = value
            End Set
        End Property

        Public Property IsLocked As Boolean
            Get
                Return LckFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                LckFlg = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return DscTxt
            End Get
            Set(value As String)
                TouchMe()
                DscTxt = value
            End Set
        End Property

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("color", LayClr.ToString)
            If Not LtpIdn.IsNull AndAlso LtpIdn.IsValid Then Wtr.Add("linetype", CType(Dbs.ObjTbl(LtpIdn.Hnd), SymbolTableRecord).Name)
            If FrzFlg Then Wtr.Add("frozen", "1")
            If OffFlg Then Wtr.Add("off", "1")
            If LckFlg Then Wtr.Add("locked", "1")
            If DscTxt <> "" Then Wtr.Add("description", DscTxt)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "color" : LayClr = Color.Parse(Val)
                Case "linetype" : Bricscad.StandIn.DrawingFile.Later(Sub() LtpIdn = Dbs.TableEntry(Dbs.LtpTbl, Val))
                Case "frozen" : FrzFlg = (Val = "1")
                Case "off" : OffFlg = (Val = "1")
                Case "locked" : LckFlg = (Val = "1")
                Case "description" : DscTxt = Val
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A linetype (name and description only).</summary>
    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord

        Friend CmtTxt As String = ""

        Public Property Comments As String
            Get
                Return CmtTxt
            End Get
            Set(value As String)
                TouchMe()
                CmtTxt = value
            End Set
        End Property

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            MyBase.WriteProps(Wtr)
            If CmtTxt <> "" Then Wtr.Add("comments", CmtTxt)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "comments" Then CmtTxt = Val : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

    ''' <summary>A text style (font file and fixed height).</summary>
    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord

        Public Property FileName As String = "txt"
        Public Property TextSize As Double
    End Class

    ''' <summary>A registered application name for XData.</summary>
    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    ''' <summary>A dimension style (name only).</summary>
    Public Class DimStyleTableRecord
        Inherits SymbolTableRecord

        ''' <summary>Dimension variables: plain holders (the stand-in draws no dimensions).</summary>
        Public Property Dimasz As Double = 0.18
        Public Property Dimcen As Double = 0.09
        Public Property Dimdec As Integer = 4
        Public Property Dimscale As Double = 1.0
        Public Property Dimsd1 As Boolean
        Public Property Dimsd2 As Boolean
        Public Property Dimse1 As Boolean
        Public Property Dimse2 As Boolean
        Public Property Dimtad As Integer
        Public Property Dimtih As Boolean = True
        Public Property Dimtmove As Integer
        Public Property Dimtoh As Boolean = True
    End Class

    ''' <summary>A named view (a plain holder).</summary>
    Public Class ViewTableRecord
        Inherits SymbolTableRecord

        Public Property CenterPoint As Point2d
        Public Property Height As Double = 100
        Public Property Width As Double = 100
        Public Property Target As Point3d
        Public Property ViewDirection As Vector3d = Vector3d.ZAxis
        ''' <summary>Rotation of the view about its direction, radians.</summary>
        Public Property ViewTwist As Double


        ''' <summary>Gives the view the world coordinate system as its UCS; the stand-in's views keep no UCS of their own.</summary>
        Public Sub SetUcsToWorld()
        End Sub
    End Class

    ''' <summary>An entry of a dictionary.</summary>
    Public Structure DBDictionaryEntry

        Public Sub New(key As String, value As ObjectId)
            Me.Key = key
            Me.Value = value
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property Value As ObjectId

        ''' <summary>Callers that walk a dictionary with System.Collections.DictionaryEntry get key and id.</summary>
        Public Shared Widening Operator CType(entry As DBDictionaryEntry) As DictionaryEntry
            Return New DictionaryEntry(entry.Key, entry.Value)
        End Operator
    End Structure

    ''' <summary>A dictionary of objects by name (keys ignore case, For Each in key order).</summary>
    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable(Of DBDictionaryEntry)

        Friend EntTbl As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(entryName As String) As ObjectId
            Get
                Return GetAt(entryName)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Live().Count
            End Get
        End Property

        Public Function Contains(entryName As String) As Boolean
            Dim EntIdn As ObjectId
            Return EntTbl.TryGetValue(entryName, EntIdn) AndAlso EntIdn.IsValid AndAlso Not EntIdn.IsErased
        End Function

        Public Function Contains(id As ObjectId) As Boolean
            Return EntTbl.ContainsValue(id) AndAlso Not id.IsErased
        End Function

        Public Function GetAt(entryName As String) As ObjectId
            If Not Contains(entryName) Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound)
            Return EntTbl(entryName)
        End Function

        ''' <summary>Stores an object under a key; an object not yet resident is added to the database.</summary>
        Public Function SetAt(searchKey As String, newValue As DBObject) As ObjectId
            If Dbs Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            TouchMe()
            Dim NewIdn As ObjectId
            If newValue.Dbs Is Nothing Then
                NewIdn = Dbs.AddObject(newValue, ObjectId)
            Else
                NewIdn = newValue.ObjectId
            End If
            EntTbl(searchKey) = NewIdn
            Return NewIdn
        End Function

        Public Function Remove(entryName As String) As ObjectId
            Dim EntIdn As ObjectId = GetAt(entryName)
            TouchMe()
            EntTbl.Remove(entryName)
            Return EntIdn
        End Function

        ''' <summary>Renames an entry; the new name must be free.</summary>
        Public Sub SetName(oldName As String, newName As String)
            Dim EntIdn As ObjectId = GetAt(oldName)
            If Contains(newName) Then Throw New Teigha.Runtime.Exception(ErrorStatus.DuplicateKey)
            TouchMe()
            EntTbl.Remove(oldName)
            EntTbl(newName) = EntIdn
        End Sub

        Public Sub Remove(id As ObjectId)
            Dim KeyVal As String = EntTbl.FirstOrDefault(Function(K) K.Value = id).Key
            If KeyVal Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound)
            TouchMe()
            EntTbl.Remove(KeyVal)
        End Sub

        Friend Function AddEntry(KeyVal As String, ObjVal As DBObject) As ObjectId
            Return SetAt(KeyVal, ObjVal)
        End Function

        Friend Function KeyOf(IdnVal As ObjectId) As String
            Return EntTbl.FirstOrDefault(Function(K) K.Value = IdnVal).Key
        End Function

        Private Function Live() As List(Of DBDictionaryEntry)
            Return EntTbl.Where(Function(K) K.Value.IsValid AndAlso Not K.Value.IsErased).
                OrderBy(Function(K) K.Key, StringComparer.OrdinalIgnoreCase).
                Select(Function(K) New DBDictionaryEntry(K.Key, K.Value)).ToList()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of DBDictionaryEntry) Implements IEnumerable(Of DBDictionaryEntry).GetEnumerator
            Return Live().GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub AdoptChild(ChdIdn As ObjectId, ChdKey As String)
            EntTbl(If(ChdKey, ChdIdn.Handle.ToString)) = ChdIdn
        End Sub
    End Class

    ''' <summary>A record of typed values kept in a dictionary.</summary>
    Public Class Xrecord
        Inherits DBObject

        Friend DatLst As New List(Of TypedValue)

        Public Property Data As ResultBuffer
            Get
                Return New ResultBuffer(DatLst.ToArray())
            End Get
            Set(value As ResultBuffer)
                TouchMe()
                DatLst = If(value Is Nothing, New List(Of TypedValue), value.AsArray().ToList())
            End Set
        End Property

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            For Each TypVal As TypedValue In DatLst
                Wtr.AddTyped("d", TypVal)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key.StartsWith("d") AndAlso Key.Length > 1 AndAlso Char.IsDigit(Key(1)) Then
                DatLst.Add(Bricscad.StandIn.PropWriter.ToTyped(CInt(Key.Substring(1)), Val))
                Return True
            End If
            Return False
        End Function
    End Class

    ''' <summary>A named set of entities kept in the group dictionary.</summary>
    Public Class Group
        Inherits DBObject

        Friend EntIds As New List(Of ObjectId)
        Friend DscTxt As String = ""
        Friend SelFlg As Boolean = True
        Friend AnoFlg As Boolean

        Public Sub New()
        End Sub

        Public Sub New(grpDesc As String, selectable As Boolean)
            DscTxt = grpDesc
            SelFlg = selectable
        End Sub

        ''' <summary>The key of the group in its dictionary.</summary>
        Public ReadOnly Property Name As String
            Get
                If Dbs Is Nothing OrElse OwnIdn.IsNull OrElse Not OwnIdn.IsValid Then Return ""
                Dim OwnDic As DBDictionary = TryCast(Dbs.ObjTbl(OwnIdn.Hnd), DBDictionary)
                If OwnDic Is Nothing Then Return ""
                Return If(OwnDic.KeyOf(ObjectId), "")
            End Get
        End Property

        Public Property Description As String
            Get
                Return DscTxt
            End Get
            Set(value As String)
                TouchMe()
                DscTxt = value
            End Set
        End Property

        Public Property Selectable As Boolean
            Get
                Return SelFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                SelFlg = value
            End Set
        End Property

        Public ReadOnly Property IsAnonymous As Boolean
            Get
                Return AnoFlg
            End Get
        End Property

        Public ReadOnly Property NumEntities As Integer
            Get
                Return GetAllEntityIds().Length
            End Get
        End Property

        Public Sub Append(id As ObjectId)
            TouchMe()
            If Not EntIds.Contains(id) Then EntIds.Add(id)
        End Sub

        Public Sub Append(ids As ObjectIdCollection)
            For Each EntIdn As ObjectId In ids
                Append(EntIdn)
            Next
        End Sub

        Public Sub Remove(id As ObjectId)
            TouchMe()
            EntIds.Remove(id)
        End Sub

        Public Sub Clear()
            TouchMe()
            EntIds.Clear()
        End Sub

        Public Function Has(entity As Entity) As Boolean
            Return EntIds.Contains(entity.ObjectId)
        End Function

        ''' <summary>The member entities that are not erased.</summary>
        Public Function GetAllEntityIds() As ObjectId()
            Return EntIds.Where(Function(E) E.IsValid AndAlso Not E.IsErased).ToArray()
        End Function

        Public Sub SetAnonymous()
            TouchMe()
            AnoFlg = True
        End Sub

        ''' <summary>No display: nothing to highlight.</summary>
        Public Sub SetHighlight(newVal As Boolean)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            If DscTxt <> "" Then Wtr.Add("description", DscTxt)
            If Not SelFlg Then Wtr.Add("selectable", "0")
            If AnoFlg Then Wtr.Add("anonymous", "1")
            For Each EntIdn As ObjectId In EntIds
                Wtr.Add("entity", EntIdn.Handle.ToString)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "description" : DscTxt = Val
                Case "selectable" : SelFlg = (Val <> "0")
                Case "anonymous" : AnoFlg = (Val = "1")
                Case "entity" : EntIds.Add(New ObjectId(Bricscad.StandIn.DrawingFile.Loading, Convert.ToInt64(Val, 16)))
                Case Else : Return False
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A layout (model or paper space tab): a name and its block.</summary>
    Public Class Layout
        Inherits DBObject

        Friend BlkRec As ObjectId

        Public Property LayoutName As String = ""

        Public ReadOnly Property BlockTableRecordId As ObjectId
            Get
                Return BlkRec
            End Get
        End Property

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            Wtr.Add("name", LayoutName)
            If Not BlkRec.IsNull Then Wtr.Add("block", BlkRec.Handle.ToString)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "name" : LayoutName = Val
                Case "block" : BlkRec = New ObjectId(Bricscad.StandIn.DrawingFile.Loading, Convert.ToInt64(Val, 16))
                Case Else : Return False
            End Select
            Return True
        End Function
    End Class

    ''' <summary>The layouts of the active drawing; the stand-in always works in "Model".</summary>
    Public Class LayoutManager
        Inherits RXObject

        Public Shared ReadOnly Property Current As LayoutManager
            Get
                Return New LayoutManager
            End Get
        End Property

        ''' <summary>
        ''' CurrentLayout here is only a plain property, and Current returns a new LayoutManager on
        ''' each read. Setting it therefore switches nothing, and the value is gone on the next
        ''' Current call. In the BricsCAD API, setting CurrentLayout makes that layout the active
        ''' one.
        ''' </summary>
        Public Property CurrentLayout As String = "Model"

        Public Function GetLayoutId(name As String) As ObjectId
            Dim ActDbs As Database = Bricscad.StandIn.Host.WorkingDatabase
            Dim LayDic As DBDictionary = CType(ActDbs.LayoutDictionaryId.GetObject(OpenMode.ForRead), DBDictionary)
            If Not LayDic.Contains(name) Then Return ObjectId.Null
            Return LayDic.GetAt(name)
        End Function
    End Class

    ''' <summary>The draw order of a block's entities: the block's own order with moved entities placed last (on top).</summary>
    Public Class DrawOrderTable
        Inherits DBObject

        Friend BlkRec As BlockTableRecord
        Friend SrtLst As List(Of ObjectId)

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            For Each EntIdn As ObjectId In If(SrtLst, New List(Of ObjectId))
                Wtr.Add("entity", EntIdn.Handle.ToString)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key <> "entity" Then Return False
            If SrtLst Is Nothing Then SrtLst = New List(Of ObjectId)
            SrtLst.Add(New ObjectId(Bricscad.StandIn.DrawingFile.Loading, Convert.ToInt64(Val, 16)))
            Return True
        End Function

        ''' <summary>Entities in the order they are drawn (last on top).</summary>
        Public Function GetFullDrawOrder(honorSortentsMask As Byte) As ObjectIdCollection
            ' * Read from a file: the block is the owner of the extension dictionary holding the table
            If BlkRec Is Nothing Then BlkRec = CType(Dbs.ObjTbl(Dbs.ObjTbl(OwnIdn.Hnd).OwnIdn.Hnd), BlockTableRecord)
            ' honorSortentsMask is ignored here, and the stored sort list is always applied,
            ' whereas the library takes the mask into account when building the order.
            Dim OrdLst As List(Of ObjectId) = If(SrtLst, New List(Of ObjectId))
            Dim NewLst As List(Of ObjectId) = OrdLst.Where(Function(I) BlkRec.EntLst.Contains(I)).ToList()
            NewLst.AddRange(BlkRec.EntLst.Where(Function(I) Not NewLst.Contains(I)))
            Return New ObjectIdCollection(NewLst.ToArray())
        End Function

        Public Sub MoveToTop(objectIds As ObjectIdCollection)
            TouchMe()
            Dim NewLst As List(Of ObjectId) = GetFullDrawOrder(0).Cast(Of ObjectId).Where(Function(I) Not objectIds.Contains(I)).ToList()
            NewLst.AddRange(objectIds.Cast(Of ObjectId))
            SrtLst = NewLst
        End Sub

        Public Sub MoveToBottom(objectIds As ObjectIdCollection)
            TouchMe()
            Dim NewLst As New List(Of ObjectId)(objectIds.Cast(Of ObjectId))
            NewLst.AddRange(GetFullDrawOrder(0).Cast(Of ObjectId).Where(Function(I) Not objectIds.Contains(I)))
            SrtLst = NewLst
        End Sub
    End Class

    ''' <summary>Ids of the standard symbol table records.</summary>
    Public NotInheritable Class SymbolUtilityServices

        Public Shared Function GetLinetypeContinuousId(database As Database) As ObjectId
            Return database.TableEntry(database.LinetypeTableId, "Continuous")
        End Function

        Public Shared Function GetBlockModelSpaceId(database As Database) As ObjectId
            Return database.TableEntry(database.BlockTableId, BlockTableRecord.ModelSpace)
        End Function
    End Class

End Namespace
