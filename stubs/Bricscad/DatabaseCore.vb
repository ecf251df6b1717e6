' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: database, ids, transactions, objects),
' written for the TaltaZa project from its callers. It is not BricsCAD's code: a plain in-memory
' object table keyed by handle, with transactions that roll back what they changed.

Imports System.Reflection
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum DwgVersion
        AC1015 = 23
        AC1018 = 25
        AC1021 = 27
        AC1024 = 29
        AC1027 = 31
        AC1032 = 33
        Current = 33
        Newest = 33
    End Enum

    Public Enum FileOpenMode
        OpenForReadAndAllShare = 3
        OpenForReadAndReadShare = 1
        OpenForReadAndWriteNoShare = 2
        OpenTryForReadShare = 4
    End Enum

    ''' <summary>The persistent number of an object in its drawing; shown as hexadecimal text.</summary>
    Public Structure Handle

        Private ReadOnly HndVal As Long

        Public Sub New(value As Long)
            HndVal = value
        End Sub

        Public ReadOnly Property Value As Long
            Get
                Return HndVal
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return HndVal.ToString("X")
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Handle AndAlso CType(obj, Handle).HndVal = HndVal
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return HndVal.GetHashCode()
        End Function

        Public Shared Operator =(a As Handle, b As Handle) As Boolean
            Return a.HndVal = b.HndVal
        End Operator

        Public Shared Operator <>(a As Handle, b As Handle) As Boolean
            Return a.HndVal <> b.HndVal
        End Operator
    End Structure

    ''' <summary>Identifies an object of an open database for the session.</summary>
    Public Structure ObjectId
        Implements IComparable(Of ObjectId)

        Friend ReadOnly Dbs As Database
        Friend ReadOnly Hnd As Long

        Friend Sub New(Dbs As Database, Hnd As Long)
            Me.Dbs = Dbs
            Me.Hnd = Hnd
        End Sub

        ''' <summary>An id from its raw value; the stand-in's raw value is the handle in the working drawing.</summary>
        Public Sub New(oldId As IntPtr)
            ' The raw value is read as a handle in the working drawing in this stub, whereas the
            ' real constructor takes the native pointer of an existing object id, so a pointer
            ' taken from a real id does not name the same object here.
            Me.Dbs = Bricscad.StandIn.Host.WorkingDatabase
            Me.Hnd = oldId.ToInt64()
        End Sub

        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Dbs Is Nothing OrElse Hnd = 0
            End Get
        End Property

        ''' <summary>True when the id names an object of its database (erased objects included).</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Not IsNull AndAlso Dbs.ObjTbl.ContainsKey(Hnd)
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                If IsNull Then Return False
                Dim ObjVal As DBObject = Nothing
                Return Dbs.ObjTbl.TryGetValue(Hnd, ObjVal) AndAlso ObjVal.ErsFlg
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(Hnd)
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Dbs
            End Get
        End Property

        ''' <summary>Run-time class of the object (Name AcDbLine, DxfName LINE).</summary>
        Public ReadOnly Property ObjectClass As RXClass
            Get
                Dim ObjVal As DBObject = Nothing
                If IsNull OrElse Not Dbs.ObjTbl.TryGetValue(Hnd, ObjVal) Then Return Nothing
                Return RXClass.OfType(ObjVal.GetType)
            End Get
        End Property

        Public Function GetObject(mode As OpenMode) As DBObject
            Return GetObject(mode, False, False)
        End Function

        Public Function GetObject(mode As OpenMode, openErased As Boolean) As DBObject
            Return GetObject(mode, openErased, False)
        End Function

        Public Function GetObject(mode As OpenMode, openErased As Boolean, forceOpenOnLockedLayer As Boolean) As DBObject
            ' In this stub forceOpenOnLockedLayer is ignored and layer locks are never checked. In
            ' the real API, opening an entity on a locked layer for write fails unless this
            ' argument is True.
            If IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullObjectId)
            Return Dbs.OpenObject(Me, mode, openErased)
        End Function

        Public Overloads Function Equals(other As ObjectId) As Boolean
            Return other.Hnd = Hnd AndAlso (Hnd = 0 OrElse other.Dbs Is Dbs)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso Equals(CType(obj, ObjectId))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Hnd.GetHashCode()
        End Function

        Public Function CompareTo(other As ObjectId) As Integer Implements IComparable(Of ObjectId).CompareTo
            Return Hnd.CompareTo(other.Hnd)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & Hnd.ToString("X") & ")"
        End Function

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a.Equals(b)
        End Operator
    End Structure

    ''' <summary>A list of object ids.</summary>
    Public Class ObjectIdCollection
        Inherits DisposableWrapper
        Implements IEnumerable(Of ObjectId)

        Private ReadOnly IdnLst As New List(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(values As ObjectId())
            IdnLst.AddRange(values)
        End Sub

        Default Public Property Item(index As Integer) As ObjectId
            Get
                Return IdnLst(index)
            End Get
            Set(value As ObjectId)
                IdnLst(index) = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return IdnLst.Count
            End Get
        End Property

        Public Function Add(value As ObjectId) As Integer
            IdnLst.Add(value)
            Return IdnLst.Count - 1
        End Function

        Public Sub Remove(value As ObjectId)
            IdnLst.Remove(value)
        End Sub

        Public Sub RemoveAt(index As Integer)
            IdnLst.RemoveAt(index)
        End Sub

        Public Function Contains(value As ObjectId) As Boolean
            Return IdnLst.Contains(value)
        End Function

        Public Function IndexOf(value As ObjectId) As Integer
            Return IdnLst.IndexOf(value)
        End Function

        Public Sub Clear()
            IdnLst.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return IdnLst.GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return IdnLst.GetEnumerator()
        End Function
    End Class

    ''' <summary>A list of (usually not database-resident) objects, as Explode and GetSplitCurves return.</summary>
    Public Class DBObjectCollection
        Inherits RXObject
        Implements IEnumerable(Of DBObject)

        Private ReadOnly ObjLst As New List(Of DBObject)

        Default Public Property Item(index As Integer) As DBObject
            Get
                Return ObjLst(index)
            End Get
            Set(value As DBObject)
                ObjLst(index) = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return ObjLst.Count
            End Get
        End Property

        Public Function Add(value As DBObject) As Integer
            ObjLst.Add(value)
            Return ObjLst.Count - 1
        End Function

        Public Sub Remove(value As DBObject)
            ObjLst.Remove(value)
        End Sub

        Public Function Contains(value As DBObject) As Boolean
            Return ObjLst.Contains(value)
        End Function

        Public Sub Clear()
            ObjLst.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DBObject) Implements IEnumerable(Of DBObject).GetEnumerator
            Return ObjLst.GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ObjLst.GetEnumerator()
        End Function
    End Class

    ''' <summary>Arguments of object events.</summary>
    Public Class ObjectEventArgs
        Inherits EventArgs

        Public Sub New(dbObject As DBObject)
            Me.DBObject = dbObject
        End Sub

        Public ReadOnly Property DBObject As DBObject
    End Class

    Public Delegate Sub ObjectEventHandler(sender As Object, e As ObjectEventArgs)

    ''' <summary>A drawing: an object table keyed by handle, symbol tables, dictionaries and header variables.</summary>
    Public Class Database
        Inherits RXObject

        Friend ReadOnly ObjTbl As New Dictionary(Of Long, DBObject)
        Friend NxtHnd As Long = 1
        ''' <summary>Header variables (drawing-scoped system variables), typed as <see cref="Bricscad.StandIn.SysVars"/> says.</summary>
        Friend ReadOnly HdrVar As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend BlkTbl As ObjectId, LayTbl As ObjectId, LtpTbl As ObjectId, StyTbl As ObjectId
        Friend RegTbl As ObjectId, DimTbl As ObjectId, VueTbl As ObjectId, NamDic As ObjectId
        Private ReadOnly TrnMgr As TransactionManager

        ''' <summary>Creates a database; with buildDefaultDrawing the standard tables and records exist.</summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            TrnMgr = New TransactionManager(Me)
            Bricscad.StandIn.SysVars.InitHeader(HdrVar)
            If buildDefaultDrawing Then EnsureDefaults()
        End Sub

        ''' <summary>Raised when an object is opened for write.</summary>
        Public Event ObjectOpenedForModify As ObjectEventHandler

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return TrnMgr
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return BlkTbl
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return LayTbl
            End Get
        End Property

        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return LtpTbl
            End Get
        End Property

        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return StyTbl
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return RegTbl
            End Get
        End Property

        Public ReadOnly Property DimStyleTableId As ObjectId
            Get
                Return DimTbl
            End Get
        End Property

        Public ReadOnly Property ViewTableId As ObjectId
            Get
                Return VueTbl
            End Get
        End Property

        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return NamDic
            End Get
        End Property

        Public ReadOnly Property GroupDictionaryId As ObjectId
            Get
                Return NamedEntry("ACAD_GROUP")
            End Get
        End Property

        Public ReadOnly Property LayoutDictionaryId As ObjectId
            Get
                Return NamedEntry("ACAD_LAYOUT")
            End Get
        End Property

        Public ReadOnly Property MLStyleDictionaryId As ObjectId
            Get
                Return NamedEntry("ACAD_MLINESTYLE")
            End Get
        End Property

        ''' <summary>The current multiline style: the CMLSTYLE entry of the style dictionary, or a null id.</summary>
        Public Property CmlstyleID As ObjectId
            Get
                Dim DicIdn As ObjectId = MLStyleDictionaryId
                If DicIdn.IsNull Then Return ObjectId.Null
                Dim StyDic As DBDictionary = CType(DicIdn.GetObject(OpenMode.ForRead), DBDictionary)
                Dim StyNam As String = CStr(Bricscad.ApplicationServices.Application.GetSystemVariable("CMLSTYLE"))
                Return If(StyDic.Contains(StyNam), StyDic.GetAt(StyNam), ObjectId.Null)
            End Get
            Set(value As ObjectId)
                Dim StyDic As DBDictionary = CType(MLStyleDictionaryId.GetObject(OpenMode.ForRead), DBDictionary)
                Bricscad.ApplicationServices.Application.SetSystemVariable("CMLSTYLE", StyDic.KeyOf(value))
            End Set
        End Property

        ''' <summary>The layer filters and layer groups of the drawing (kept, not saved in the drawing file).</summary>
        Public Property LayerFilters As New Teigha.LayerManager.LayerFilterTree

        ''' <summary>The drawing's geolocation object; a drawing without one (and without CGEOCS) throws.</summary>
        Public ReadOnly Property GeoDataObject As ObjectId
            Get
                For Each ObjVal As DBObject In ObjTbl.Values
                    If TypeOf ObjVal Is GeoLocationData AndAlso Not ObjVal.ErsFlg Then Return ObjVal.ObjectId
                Next
                ' A drawing read with CGEOCS set has its geolocation object (the drawing file keeps only the variable).
                If CStr(HdrVar("CGEOCS")) <> "" Then Return New GeoLocationData With {.BlockTableRecordId = CurrentSpaceId}.PostToDb()
                Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase, "The drawing has no geolocation data")
            End Get
        End Property

        ''' <summary>The model space block (the stand-in has no paper space editing).</summary>
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Return TableEntry(BlkTbl, BlockTableRecord.ModelSpace)
            End Get
        End Property

        ''' <summary>Current layer.</summary>
        Public Property Clayer As ObjectId
            Get
                Dim LayIdn As ObjectId = TableEntry(LayTbl, CStr(HdrVar("CLAYER")))
                If LayIdn.IsNull Then LayIdn = TableEntry(LayTbl, "0")
                Return LayIdn
            End Get
            Set(value As ObjectId)
                HdrVar("CLAYER") = CType(value.GetObject(OpenMode.ForRead), LayerTableRecord).Name
            End Set
        End Property

        ''' <summary>Current text style.</summary>
        Public Property Textstyle As ObjectId
            Get
                Dim StyIdn As ObjectId = TableEntry(StyTbl, CStr(HdrVar("TEXTSTYLE")))
                If StyIdn.IsNull Then StyIdn = TableEntry(StyTbl, "Standard")
                Return StyIdn
            End Get
            Set(value As ObjectId)
                HdrVar("TEXTSTYLE") = CType(value.GetObject(OpenMode.ForRead), TextStyleTableRecord).Name
            End Set
        End Property

        Public Property Textsize As Double
            Get
                Return CDbl(HdrVar("TEXTSIZE"))
            End Get
            Set(value As Double)
                HdrVar("TEXTSIZE") = value
            End Set
        End Property

        ''' <summary>Current colour (CECOLOR: BYLAYER, BYBLOCK or a colour index).</summary>
        Public ReadOnly Property Cecolor As Teigha.Colors.Color
            Get
                Dim ClrTxt As String = CStr(HdrVar("CECOLOR")).Trim.ToUpperInvariant
                If ClrTxt = "BYBLOCK" Then Return Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByBlock, 0)
                Dim ClrIdx As Short
                If Short.TryParse(ClrTxt, ClrIdx) Then Return Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, ClrIdx)
                Return Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256)
            End Get
        End Property

        Public Property Insbase As Point3d
            Get
                Return CType(HdrVar("INSBASE"), Point3d)
            End Get
            Set(value As Point3d)
                HdrVar("INSBASE") = value
            End Set
        End Property

        Public Property Luprec As Integer
            Get
                Return CInt(HdrVar("LUPREC"))
            End Get
            Set(value As Integer)
                HdrVar("LUPREC") = CShort(value)
            End Set
        End Property

        Public Property Lunits As Integer
            Get
                Return CInt(HdrVar("LUNITS"))
            End Get
            Set(value As Integer)
                HdrVar("LUNITS") = CShort(value)
            End Set
        End Property

        Public Property Dimscale As Double
            Get
                Return CDbl(HdrVar("DIMSCALE"))
            End Get
            Set(value As Double)
                HdrVar("DIMSCALE") = value
            End Set
        End Property

        ''' <summary>The file the database was read from or last saved to.</summary>
        Public ReadOnly Property Filename As String
            Get
                Return FilNam
            End Get
        End Property
        Friend FilNam As String = ""

        ''' <summary>The id of the object with a handle; with createIfNotFound False a missing handle throws.</summary>
        Public Function GetObjectId(createIfNotFound As Boolean, objHandle As Handle, identifier As Integer) As ObjectId
            If ObjTbl.ContainsKey(objHandle.Value) Then Return New ObjectId(Me, objHandle.Value)
            If createIfNotFound Then Return New ObjectId(Me, objHandle.Value)
            Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "eUnknownHandle")
        End Function

        ''' <summary>The handle the next new object gets.</summary>
        Public ReadOnly Property Handseed As Handle
            Get
                Return New Handle(NxtHnd)
            End Get
        End Property

        Public Function TryGetObjectId(handle As Handle, ByRef id As ObjectId) As Boolean
            If ObjTbl.ContainsKey(handle.Value) Then
                id = New ObjectId(Me, handle.Value)
                Return True
            End If
            id = ObjectId.Null
            Return False
        End Function

        ''' <summary>Removes from the collection every id that something in the drawing still uses, so
        ''' the ids left can be erased.</summary>
        Public Sub Purge(ids As ObjectIdCollection)
            ' Only the references that UsedReferences collects count as use here: layers and
            ' linetypes of entities, blocks of references, layer linetypes, a few fixed names and
            ' apps with XData. Text styles and dimension styles are therefore always left in the
            ' collection by this stub, while the real Purge keeps those the drawing refers to.
            Dim UsdSet As HashSet(Of Long) = UsedReferences()
            For Idx As Integer = ids.Count - 1 To 0 Step -1
                If UsdSet.Contains(ids(Idx).Hnd) Then ids.RemoveAt(Idx)
            Next
        End Sub

        ''' <summary>Replaces this database's contents with a stand-in drawing file.</summary>
        Public Sub ReadDwgFile(fileName As String, mode As FileOpenMode, allowCPConversion As Boolean, password As String)
            Bricscad.StandIn.DrawingFile.Load(Me, fileName)
        End Sub

        Public Sub ReadDwgFile(fileName As String, shareOption As System.IO.FileShare, allowCPConversion As Boolean, password As String)
            Bricscad.StandIn.DrawingFile.Load(Me, fileName)
        End Sub

        ''' <summary>Writes the database as a stand-in drawing file.</summary>
        Public Sub SaveAs(fileName As String, version As DwgVersion)
            Bricscad.StandIn.DrawingFile.Save(Me, fileName)
            FilNam = fileName
        End Sub

        ''' <summary>Writes the database as a stand-in drawing file (the stand-in has one file format for DWG and DXF).</summary>
        Public Sub DxfOut(fileName As String, precision As Integer, dwgVersion As DwgVersion)
            Bricscad.StandIn.DrawingFile.Save(Me, fileName)
        End Sub

        ''' <summary>Lower-left corner of model space's extents, as UpdateExt left it.</summary>
        Public Property Extmin As Point3d = New Point3d(1.0E+20, 1.0E+20, 1.0E+20)

        ''' <summary>Upper-right corner of model space's extents, as UpdateExt left it.</summary>
        Public Property Extmax As Point3d = New Point3d(-1.0E+20, -1.0E+20, -1.0E+20)

        ''' <summary>Current linetype (CELTYPE).</summary>
        Public Property Celtype As ObjectId
            Get
                Dim LtpIdn As ObjectId = TableEntry(LtpTbl, CStr(HdrVar("CELTYPE")))
                If LtpIdn.IsNull Then LtpIdn = TableEntry(LtpTbl, "ByLayer")
                Return LtpIdn
            End Get
            Set(value As ObjectId)
                HdrVar("CELTYPE") = CType(ObjTbl(value.Hnd), SymbolTableRecord).Name
            End Set
        End Property

        ''' <summary>
        ''' Loads the linetypes of a .lin file whose names match ltypeName (wildcards allowed): each
        ''' "*NAME,description" line of the file gives a linetype and its description. An exact name
        ''' the drawing has already throws eDuplicateRecordName; a wildcard skips those.
        ''' </summary>
        Public Sub LoadLineTypeFile(ltypeName As String, fileName As String)
            If Not System.IO.File.Exists(fileName) Then Throw New Teigha.Runtime.Exception(ErrorStatus.FileNotFound, "File not found: " & fileName)
            Dim IsWild As Boolean = ltypeName.IndexOfAny({"*"c, "?"c, "#"c, ","c}) >= 0
            Dim TblVal As LinetypeTable = CType(ObjTbl(LtpTbl.Hnd), LinetypeTable)
            For Each LinTxt As String In System.IO.File.ReadAllLines(fileName)
                If Not LinTxt.StartsWith("*") Then Continue For
                Dim ComPos As Integer = LinTxt.IndexOf(","c)
                Dim LtpNam As String = If(ComPos < 0, LinTxt.Substring(1), LinTxt.Substring(1, ComPos - 1)).Trim
                If LtpNam = "" OrElse Not Bricscad.EditorInput.SelectionFilter.WildMatch(LtpNam, ltypeName) Then Continue For
                If TblVal.Has(LtpNam) Then
                    If IsWild Then Continue For
                    Throw New Teigha.Runtime.Exception(ErrorStatus.DuplicateKey, "eDuplicateRecordName")
                End If
                ' Only the name and description come from the header line in this stub, and the
                ' dash pattern on the line after it is never read. The real method also loads the
                ' linetype's pattern definition.
                TblVal.AddRecord(New LinetypeTableRecord With {.Name = LtpNam, .Comments = If(ComPos < 0, "", LinTxt.Substring(ComPos + 1).Trim)})
            Next
        End Sub

        ''' <summary>The current dimension style (DIMSTYLE).</summary>
        Public Property Dimstyle As ObjectId
            Get
                Return TableEntry(DimTbl, CStr(HdrVar("DIMSTYLE")))
            End Get
            Set(value As ObjectId)
                HdrVar("DIMSTYLE") = CType(ObjTbl(value.Hnd), SymbolTableRecord).Name
            End Set
        End Property

        ''' <summary>
        ''' Copies the model space of another database into a new block definition of this one, based at
        ''' the other's INSBASE; a definition of that name that exists already is kept as it is.
        ''' </summary>
        Public Function Insert(blockName As String, dataBase As Database, preserveSourceDatabase As Boolean) As ObjectId
            Dim BlkIdn As ObjectId = TableEntry(BlkTbl, blockName)
            If Not BlkIdn.IsNull Then Return BlkIdn
            Dim BlkRec As New BlockTableRecord With {.Name = blockName, .Origin = CType(dataBase.HdrVar("INSBASE"), Point3d)}
            BlkRec.DynLst.AddRange(CType(dataBase.ObjTbl(dataBase.CurrentSpaceId.Hnd), BlockTableRecord).DynLst)
            BlkIdn = CType(ObjTbl(BlkTbl.Hnd), BlockTable).AddRecord(BlkRec)
            For Each SrcEnt As Entity In dataBase.ModelEntities()
                Dim CpyEnt As Entity = CType(SrcEnt.Clone(), Entity)
                If SrcEnt.FldObj IsNot Nothing Then CpyEnt.FldObj = New Field(SrcEnt.FldObj.FldCod, True) With {.OwnObj = CpyEnt}
                BlkRec.AppendEntity(CpyEnt)
            Next
            Return BlkIdn
        End Function

        ''' <summary>Computes Extmin/Extmax from the model space entities.</summary>
        Public Sub UpdateExt(findExtentsFromScratch As Boolean)
            ' In this stub findExtentsFromScratch is ignored and the extents are always recomputed
            ' from every non-erased model space entity. When there are none, Extmin and Extmax
            ' keep their earlier values.
            Dim ExtVal As New Extents3d
            For Each EntVal As Entity In ModelEntities()
                ExtVal.AddExtents(EntVal.ComputeExtents())
            Next
            If ExtVal.IsEmpty Then Exit Sub
            Extmin = ExtVal.MinPoint
            Extmax = ExtVal.MaxPoint
        End Sub

        ' ------------------------------------------------------------------ stand-in internals

        ''' <summary>Handles that something refers to: layers, linetypes, styles and blocks in use, apps with xdata.</summary>
        Friend Function UsedReferences() As HashSet(Of Long)
            Dim UsdSet As New HashSet(Of Long)
            Dim AppNam As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each ObjVal As DBObject In ObjTbl.Values
                If ObjVal.ErsFlg Then Continue For
                For Each TypVal As TypedValue In ObjVal.XdaLst
                    If TypVal.TypeCode = 1001 Then AppNam.Add(CStr(TypVal.Value))
                Next
                Dim EntVal As Entity = TryCast(ObjVal, Entity)
                If EntVal IsNot Nothing Then
                    UsdSet.Add(TableEntry(LayTbl, EntVal.LayNam).Hnd)
                    UsdSet.Add(TableEntry(LtpTbl, EntVal.LtpNam).Hnd)
                End If
                Dim BlkRef As BlockReference = TryCast(ObjVal, BlockReference)
                If BlkRef IsNot Nothing Then UsdSet.Add(BlkRef.BlkIdn.Hnd)
            Next
            For Each LayIdn As ObjectId In CType(ObjTbl(LayTbl.Hnd), SymbolTable).RecLst
                Dim LayRec As LayerTableRecord = TryCast(ObjTbl(LayIdn.Hnd), LayerTableRecord)
                If LayRec IsNot Nothing AndAlso Not LayRec.ErsFlg Then UsdSet.Add(LayRec.LinetypeObjectId.Hnd)
            Next
            For Each LtpNam As String In {"ByBlock", "ByLayer", "Continuous", CStr(HdrVar("CELTYPE"))}
                UsdSet.Add(TableEntry(LtpTbl, LtpNam).Hnd)
            Next
            UsdSet.Add(TableEntry(LayTbl, "0").Hnd)
            UsdSet.Add(TableEntry(LayTbl, CStr(HdrVar("CLAYER"))).Hnd)
            For Each NamVal As String In AppNam
                UsdSet.Add(TableEntry(RegTbl, NamVal).Hnd)
            Next
            UsdSet.Add(TableEntry(RegTbl, "ACAD").Hnd)
            Return UsdSet
        End Function

        ''' <summary>Creates the tables, records and dictionaries a drawing always has, where missing.</summary>
        Friend Sub EnsureDefaults()
            If NamDic.IsNull Then NamDic = AddObject(New DBDictionary, ObjectId.Null)
            If BlkTbl.IsNull Then BlkTbl = AddObject(New BlockTable, ObjectId.Null)
            If LayTbl.IsNull Then LayTbl = AddObject(New LayerTable, ObjectId.Null)
            If LtpTbl.IsNull Then LtpTbl = AddObject(New LinetypeTable, ObjectId.Null)
            If StyTbl.IsNull Then StyTbl = AddObject(New TextStyleTable, ObjectId.Null)
            If RegTbl.IsNull Then RegTbl = AddObject(New RegAppTable, ObjectId.Null)
            If DimTbl.IsNull Then DimTbl = AddObject(New DimStyleTable, ObjectId.Null)
            If VueTbl.IsNull Then VueTbl = AddObject(New ViewTable, ObjectId.Null)
            For Each LtpNam As String In {"ByBlock", "ByLayer", "Continuous"}
                EnsureRecord(LtpTbl, LtpNam, Function() New LinetypeTableRecord With {.Name = LtpNam})
            Next
            EnsureRecord(LayTbl, "0", Function() New LayerTableRecord With {.Name = "0"})
            EnsureRecord(StyTbl, "Standard", Function() New TextStyleTableRecord With {.Name = "Standard"})
            EnsureRecord(RegTbl, "ACAD", Function() New RegAppTableRecord With {.Name = "ACAD"})
            EnsureRecord(DimTbl, "Standard", Function() New DimStyleTableRecord With {.Name = "Standard"})
            EnsureRecord(BlkTbl, BlockTableRecord.ModelSpace, Function() New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace})
            EnsureRecord(BlkTbl, BlockTableRecord.PaperSpace, Function() New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
            Dim NodDic As DBDictionary = CType(ObjTbl(NamDic.Hnd), DBDictionary)
            For Each DicNam As String In {"ACAD_GROUP", "ACAD_LAYOUT", "ACAD_MLINESTYLE"}
                If Not NodDic.Contains(DicNam) Then NodDic.AddEntry(DicNam, New DBDictionary)
            Next
            Dim LayDic As DBDictionary = CType(ObjTbl(NodDic.GetAt("ACAD_LAYOUT").Hnd), DBDictionary)
            If Not LayDic.Contains("Model") Then LayDic.AddEntry("Model", New Layout With {.LayoutName = "Model", .BlkRec = CurrentSpaceId})
            If Not LayDic.Contains("Layout1") Then LayDic.AddEntry("Layout1", New Layout With {.LayoutName = "Layout1", .BlkRec = TableEntry(BlkTbl, BlockTableRecord.PaperSpace)})
        End Sub

        Private Sub EnsureRecord(TblIdn As ObjectId, RecNam As String, NewRec As Func(Of SymbolTableRecord))
            If TableEntry(TblIdn, RecNam).IsNull Then CType(ObjTbl(TblIdn.Hnd), SymbolTable).AddRecord(NewRec())
        End Sub

        ''' <summary>The id of a named record of a table, or Null.</summary>
        Friend Function TableEntry(TblIdn As ObjectId, RecNam As String) As ObjectId
            If TblIdn.IsNull OrElse RecNam Is Nothing Then Return ObjectId.Null
            Return CType(ObjTbl(TblIdn.Hnd), SymbolTable).Find(RecNam)
        End Function

        Private Function NamedEntry(DicKey As String) As ObjectId
            If NamDic.IsNull Then Return ObjectId.Null
            Dim NodDic As DBDictionary = CType(ObjTbl(NamDic.Hnd), DBDictionary)
            If Not NodDic.Contains(DicKey) Then Return ObjectId.Null
            Return NodDic.GetAt(DicKey)
        End Function

        ''' <summary>Makes an object resident: gives it a handle (or the one asked for) and an owner;
        ''' an object added inside a transaction goes away again when that transaction is rolled back.</summary>
        Friend Function AddObject(ObjVal As DBObject, OwnIdn As ObjectId, Optional HndAsk As Long = 0) As ObjectId
            If ObjVal.Dbs IsNot Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "eAlreadyInDb")
            Dim HndNew As Long = If(HndAsk > 0, HndAsk, NxtHnd)
            If ObjTbl.ContainsKey(HndNew) Then Throw New Teigha.Runtime.Exception(ErrorStatus.DuplicateKey, "eHandleInUse")
            If HndNew >= NxtHnd Then NxtHnd = HndNew + 1
            ObjVal.Dbs = Me
            ObjVal.HndVal = HndNew
            ObjVal.OwnIdn = OwnIdn
            ObjTbl(HndNew) = ObjVal
            Dim TopTrn As Transaction = TrnMgr.TopTransaction
            If TopTrn IsNot Nothing Then
                TopTrn.UndoAct.Add(Sub()
                                       ObjTbl.Remove(HndNew)
                                       ObjVal.Dbs = Nothing
                                       ObjVal.HndVal = 0
                                   End Sub)
            End If
            ObjVal.OnAdded()
            Return New ObjectId(Me, HndNew)
        End Function

        ''' <summary>Opens an object: checks erased, records its state for roll-back, raises ObjectOpenedForModify.</summary>
        Friend Function OpenObject(IdnVal As ObjectId, Mode As OpenMode, OpnErs As Boolean) As DBObject
            Dim ObjVal As DBObject = Nothing
            If Not ObjTbl.TryGetValue(IdnVal.Hnd, ObjVal) Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullObjectId, "eUnknownHandle")
            If ObjVal.ErsFlg AndAlso Not OpnErs Then Throw New Teigha.Runtime.Exception(ErrorStatus.WasErased)
            Touch(ObjVal)
            If Mode = OpenMode.ForWrite Then
                ObjVal.OpnWrt = True
                RaiseEvent ObjectOpenedForModify(Me, New ObjectEventArgs(ObjVal))
            End If
            Return ObjVal
        End Function

        ''' <summary>Records an object's state in the top transaction, once per transaction.</summary>
        Friend Sub Touch(ObjVal As DBObject)
            Dim TopTrn As Transaction = TrnMgr.TopTransaction
            If TopTrn IsNot Nothing AndAlso Not TopTrn.SnpTbl.ContainsKey(ObjVal) Then TopTrn.SnpTbl(ObjVal) = ObjVal.TakeSnapshot()
        End Sub

        Friend Sub RaiseModify(ObjVal As DBObject)
            RaiseEvent ObjectOpenedForModify(Me, New ObjectEventArgs(ObjVal))
        End Sub

        ''' <summary>All objects, in handle order.</summary>
        Friend Function AllObjects() As List(Of DBObject)
            Return ObjTbl.OrderBy(Function(Kvp) Kvp.Key).Select(Function(Kvp) Kvp.Value).ToList()
        End Function

        ''' <summary>The entities of model space that are not erased.</summary>
        Friend Function ModelEntities() As List(Of Entity)
            Dim MdlIdn As ObjectId = CurrentSpaceId
            Dim EntLst As New List(Of Entity)
            If MdlIdn.IsNull Then Return EntLst
            For Each EntIdn As ObjectId In CType(ObjTbl(MdlIdn.Hnd), BlockTableRecord).EntLst
                Dim ObjVal As DBObject = Nothing
                If ObjTbl.TryGetValue(EntIdn.Hnd, ObjVal) AndAlso Not ObjVal.ErsFlg Then EntLst.Add(CType(ObjVal, Entity))
            Next
            Return EntLst
        End Function

        ''' <summary>Empties the database (before reading a file into it).</summary>
        Friend Sub Clear()
            ObjTbl.Clear()
            NxtHnd = 1
            BlkTbl = Nothing : LayTbl = Nothing : LtpTbl = Nothing : StyTbl = Nothing
            RegTbl = Nothing : DimTbl = Nothing : VueTbl = Nothing : NamDic = Nothing
            HdrVar.Clear()
            Bricscad.StandIn.SysVars.InitHeader(HdrVar)
        End Sub
    End Class

    ''' <summary>Starts transactions; the newest active one is the top transaction.</summary>
    Public Class TransactionManager
        Inherits RXObject

        Friend ReadOnly Dbs As Database
        Friend ReadOnly TrnStk As New List(Of Transaction)

        Friend Sub New(Dbs As Database)
            Me.Dbs = Dbs
        End Sub

        Public Function StartTransaction() As Transaction
            Dim NewTrn As New Transaction(Me)
            TrnStk.Add(NewTrn)
            Return NewTrn
        End Function

        Public ReadOnly Property TopTransaction As Transaction
            Get
                If TrnStk.Count = 0 Then Return Nothing
                Return TrnStk(TrnStk.Count - 1)
            End Get
        End Property

        Public ReadOnly Property NumberOfActiveTransactions As Integer
            Get
                Return TrnStk.Count
            End Get
        End Property
    End Class

    ''' <summary>A transaction: objects opened through it are recorded; Commit keeps the changes,
    ''' Abort (or Dispose without Commit) restores the recorded states and removes new objects.</summary>
    Public Class Transaction
        Inherits RXObject
        Implements IDisposable

        Private ReadOnly TrnMgr As TransactionManager
        Friend ReadOnly SnpTbl As New Dictionary(Of DBObject, DBObject)
        Friend ReadOnly UndoAct As New List(Of Action)
        Private IsDone As Boolean

        Friend Sub New(TrnMgr As TransactionManager)
            Me.TrnMgr = TrnMgr
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return TrnMgr
            End Get
        End Property

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            Return GetObject(id, mode, openErased, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean, forceOpenOnLockedLayer As Boolean) As DBObject
            ' This stub checks only that the transaction has not ended and that the id is not
            ' null. A transaction lower in the stack can still open objects, and those objects are
            ' recorded in the top transaction by Touch, not in this one.
            If IsDone Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "eNoActiveTransactions")
            If id.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullObjectId)
            Return id.Dbs.OpenObject(id, mode, openErased)
        End Function

        ''' <summary>Tells the transaction of an object made resident in it (AppendEntity, SetAt, Add).</summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            ' This stub only checks that the object is already resident and ignores the add
            ' argument. Roll-back of new objects comes from AddObject's undo action instead. In
            ' the real API this call is what ties a new object to the transaction, and with add
            ' False it does not.
            If obj Is Nothing OrElse obj.Dbs Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
        End Sub

        Public Sub Commit()
            If IsDone Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "eNoActiveTransactions")
            IsDone = True
            ' The transaction need not be the top one here: any transaction on the stack can be
            ' committed and passes its records to the one just below it. In the real API,
            ' committing a transaction that is not the top one fails.
            Dim StkIdx As Integer = TrnMgr.TrnStk.IndexOf(Me)
            TrnMgr.TrnStk.Remove(Me)
            ' A nested transaction hands its records to the one outside it.
            If StkIdx > 0 Then
                Dim OutTrn As Transaction = TrnMgr.TrnStk(StkIdx - 1)
                For Each Kvp As KeyValuePair(Of DBObject, DBObject) In SnpTbl
                    If Not OutTrn.SnpTbl.ContainsKey(Kvp.Key) Then OutTrn.SnpTbl(Kvp.Key) = Kvp.Value
                Next
                OutTrn.UndoAct.AddRange(UndoAct)
            End If
            SnpTbl.Clear()
            UndoAct.Clear()
        End Sub

        Public Sub Abort()
            If IsDone Then Exit Sub
            IsDone = True
            ' Transactions started inside this one end with it.
            Dim StkIdx As Integer = TrnMgr.TrnStk.IndexOf(Me)
            If StkIdx >= 0 Then
                For InrIdx As Integer = TrnMgr.TrnStk.Count - 1 To StkIdx + 1 Step -1
                    TrnMgr.TrnStk(InrIdx).Abort()
                Next
                TrnMgr.TrnStk.Remove(Me)
            End If
            For ActIdx As Integer = UndoAct.Count - 1 To 0 Step -1
                UndoAct(ActIdx)()
            Next
            For Each Kvp As KeyValuePair(Of DBObject, DBObject) In SnpTbl
                Kvp.Key.RestoreSnapshot(Kvp.Value)
            Next
            SnpTbl.Clear()
            UndoAct.Clear()
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            If Not IsDone Then Abort()
            MyBase.Dispose()
        End Sub
    End Class

    ''' <summary>Base of every database object: handle, owner, erase flag, XData, extension dictionary.</summary>
    Public Enum AnnotativeStates
        NotApplicable = 0
        [True] = 1
        [False] = 2
    End Enum

    Public MustInherit Class DBObject
        Inherits RXObject
        Implements IDisposable

        Friend Dbs As Database
        Friend HndVal As Long
        Friend OwnIdn As ObjectId
        Friend ErsFlg As Boolean
        Friend OpnWrt As Boolean
        ''' <summary>XData as stored: per application a 1001 entry followed by its values.</summary>
        Friend XdaLst As New List(Of TypedValue)
        Friend ExtDic As ObjectId

        Public ReadOnly Property ObjectId As ObjectId
            Get
                If Dbs Is Nothing Then Return ObjectId.Null
                Return New ObjectId(Dbs, HndVal)
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(HndVal)
            End Get
        End Property

        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return OwnIdn
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Dbs
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return ErsFlg
            End Get
        End Property

        Public ReadOnly Property IsNewObject As Boolean
            Get
                Return Dbs Is Nothing
            End Get
        End Property

        ''' <summary>Whether the object is annotative (a plain holder: the stand-in has no annotation scales).</summary>
        Public Property Annotative As AnnotativeStates = AnnotativeStates.NotApplicable

        Public ReadOnly Property IsWriteEnabled As Boolean
            Get
                Return OpnWrt OrElse Dbs Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsReadEnabled As Boolean
            Get
                ' This stub gives a fixed True. In the real class the value reflects whether the
                ' object is currently open for read.
                Return True
            End Get
        End Property

        ''' <summary>The field set on the object (SetField), Nothing when none.</summary>
        Friend FldObj As Field

        ''' <summary>True when a field was set on the object.</summary>
        Public ReadOnly Property HasFields As Boolean
            Get
                Return FldObj IsNot Nothing
            End Get
        End Property

        ''' <summary>Sets a field on the object (adding it to the object's database) and evaluates it.</summary>
        Public Function SetField(field As Field) As ObjectId
            TouchMe()
            FldObj = field
            field.OwnObj = Me
            If Dbs IsNot Nothing AndAlso field.Dbs Is Nothing Then Dbs.AddObject(field, ObjectId)
            field.Evaluate()
            Return field.ObjectId
        End Function

        ''' <summary>The field of the object; KeyNotFound when it has none.</summary>
        Public Function GetField() As ObjectId
            If FldObj Is Nothing OrElse Dbs Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound)
            If FldObj.Dbs Is Nothing Then Dbs.AddObject(FldObj, ObjectId)
            Return FldObj.ObjectId
        End Function

        Public ReadOnly Property ExtensionDictionary As ObjectId
            Get
                Return ExtDic
            End Get
        End Property

        ''' <summary>All XData (every application), or Nothing when there is none. Setting it replaces
        ''' the data of the applications the buffer names; an application given with no values is removed.</summary>
        Public Property XData As ResultBuffer
            Get
                If XdaSeen.Count = 0 Then Return Nothing
                Return New ResultBuffer(XdaSeen.ToArray())
            End Get
            Set(value As ResultBuffer)
                If value Is Nothing Then Exit Property
                TouchMe()
                Dim AppNam As String = Nothing
                Dim NewDat As New List(Of KeyValuePair(Of String, List(Of TypedValue)))
                For Each TypVal As TypedValue In value
                    If TypVal.TypeCode = 1001 Then
                        AppNam = CStr(TypVal.Value)
                        NewDat.Add(New KeyValuePair(Of String, List(Of TypedValue))(AppNam, New List(Of TypedValue)))
                    ElseIf AppNam Is Nothing Then
                        Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "XData must start with a 1001 application name")
                    ElseIf TypVal.TypeCode = 1005 AndAlso TypeOf TypVal.Value Is Handle Then
                        ' * A handle is kept as its hex text, as the database gives it back (and a drawing file reads it)
                        NewDat(NewDat.Count - 1).Value.Add(New TypedValue(1005, TypVal.Value.ToString))
                    Else
                        NewDat(NewDat.Count - 1).Value.Add(TypVal)
                    End If
                Next
                Dim RegDbs As Database = If(Dbs, Bricscad.StandIn.Host.WorkingDatabase)
                For Each AppDat As KeyValuePair(Of String, List(Of TypedValue)) In NewDat
                    If RegDbs IsNot Nothing AndAlso RegDbs.TableEntry(RegDbs.RegTbl, AppDat.Key).IsNull Then
                        Throw New Teigha.Runtime.Exception(ErrorStatus.RegappIdNotFound)
                    End If
                    RemoveXData(AppDat.Key)
                    If AppDat.Value.Count > 0 Then
                        XdaLst.Add(New TypedValue(1001, AppDat.Key))
                        XdaLst.AddRange(AppDat.Value)
                    End If
                Next
            End Set
        End Property

        ''' <summary>XData as the API shows it: what is stored, and for an entity its hyperlinks (see Entity).</summary>
        Friend Overridable ReadOnly Property XdaSeen As List(Of TypedValue)
            Get
                Return XdaLst
            End Get
        End Property

        ''' <summary>The XData of one application (1001 name first), or Nothing.</summary>
        Public Function GetXDataForApplication(applicationName As String) As ResultBuffer
            Dim AppDat As List(Of TypedValue) = XDataOf(applicationName)
            If AppDat Is Nothing Then Return Nothing
            Return New ResultBuffer(AppDat.ToArray())
        End Function

        Friend Function XDataOf(AppNam As String) As List(Of TypedValue)
            Dim ResLst As List(Of TypedValue) = Nothing
            For Each TypVal As TypedValue In XdaSeen
                If TypVal.TypeCode = 1001 Then
                    If ResLst IsNot Nothing Then Exit For
                    If String.Equals(CStr(TypVal.Value), AppNam, StringComparison.OrdinalIgnoreCase) Then ResLst = New List(Of TypedValue) From {TypVal}
                ElseIf ResLst IsNot Nothing Then
                    ResLst.Add(TypVal)
                End If
            Next
            Return ResLst
        End Function

        Private Sub RemoveXData(AppNam As String)
            Dim BegIdx As Integer = -1
            For Idx As Integer = 0 To XdaLst.Count - 1
                If XdaLst(Idx).TypeCode = 1001 Then
                    If BegIdx >= 0 Then
                        XdaLst.RemoveRange(BegIdx, Idx - BegIdx)
                        Exit Sub
                    End If
                    If String.Equals(CStr(XdaLst(Idx).Value), AppNam, StringComparison.OrdinalIgnoreCase) Then BegIdx = Idx
                End If
            Next
            If BegIdx >= 0 Then XdaLst.RemoveRange(BegIdx, XdaLst.Count - BegIdx)
        End Sub

        Public Sub [Erase]()
            [Erase](True)
        End Sub

        Public Sub [Erase](erasing As Boolean)
            If Dbs Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            If erasing AndAlso ErsFlg Then Throw New Teigha.Runtime.Exception(ErrorStatus.WasErased)
            TouchMe()
            ErsFlg = erasing
            ' * A block reference's attributes go (and come back) with it
            Dim BlkRef As BlockReference = TryCast(Me, BlockReference)
            If BlkRef Is Nothing Then Return
            For Each AttIdn As ObjectId In BlkRef.AttLst
                Dim AttObj As DBObject = Nothing
                If Dbs.ObjTbl.TryGetValue(AttIdn.Hnd, AttObj) AndAlso AttObj.ErsFlg <> erasing Then AttObj.Erase(erasing)
            Next
        End Sub

        Public Sub UpgradeOpen()
            OpnWrt = True
            If Dbs IsNot Nothing Then Dbs.RaiseModify(Me)
        End Sub

        Public Sub DowngradeOpen()
            OpnWrt = False
        End Sub

        Public Sub CreateExtensionDictionary()
            If Not ExtDic.IsNull Then Exit Sub
            If Dbs Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            TouchMe()
            ExtDic = Dbs.AddObject(New DBDictionary, ObjectId)
        End Sub

        ''' <summary>Exchanges the identity of two objects; with swapXdata / swapExtDicts those stay with the ids.</summary>
        Public Sub SwapIdWith(otherId As ObjectId, swapXdata As Boolean, swapExtDicts As Boolean)
            If Dbs Is Nothing OrElse Not otherId.IsValid Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
            Dim OthObj As DBObject = Dbs.ObjTbl(otherId.Hnd)
            TouchMe()
            Dbs.Touch(OthObj)
            Dim MyHnd As Long = HndVal, OthHnd As Long = OthObj.HndVal
            Dim TblRef As Dictionary(Of Long, DBObject) = Dbs.ObjTbl
            Dim MeObj As DBObject = Me
            TblRef(MyHnd) = OthObj : TblRef(OthHnd) = Me
            OthObj.HndVal = MyHnd : HndVal = OthHnd
            Dim TmpOwn As ObjectId = OwnIdn : OwnIdn = OthObj.OwnIdn : OthObj.OwnIdn = TmpOwn
            If swapXdata Then
                Dim TmpXda As List(Of TypedValue) = XdaLst : XdaLst = OthObj.XdaLst : OthObj.XdaLst = TmpXda
            End If
            If swapExtDicts Then
                Dim TmpDic As ObjectId = ExtDic : ExtDic = OthObj.ExtDic : OthObj.ExtDic = TmpDic
            End If
            Dim TopTrn As Transaction = Dbs.TransactionManager.TopTransaction
            If TopTrn IsNot Nothing Then TopTrn.UndoAct.Add(Sub()
                                                                 TblRef(MyHnd) = MeObj
                                                                 TblRef(OthHnd) = OthObj
                                                             End Sub)
        End Sub

        ''' <summary>A copy that is not in any database.</summary>
        Public Overridable Function Clone() As Object
            Dim CpyObj As DBObject = TakeSnapshot()
            CpyObj.Dbs = Nothing
            CpyObj.HndVal = 0
            CpyObj.OwnIdn = ObjectId.Null
            CpyObj.ErsFlg = False
            CpyObj.ExtDic = ObjectId.Null
            Return CpyObj
        End Function

        ''' <summary>
        ''' The body is empty in this stub, so disposing an object neither closes it nor releases
        ''' anything. The object stays in the table and can be opened again. In the real API,
        ''' Dispose releases the wrapper's native object.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ' ------------------------------------------------------------------ stand-in internals

        ''' <summary>Records the state for roll-back before a change made without an explicit open.</summary>
        Friend Sub TouchMe()
            If Dbs IsNot Nothing Then Dbs.Touch(Me)
        End Sub

        ''' <summary>Called when the object has become resident.</summary>
        Friend Overridable Sub OnAdded()
        End Sub

        ''' <summary>A copy of the object's fields; lists and dictionaries are copied, not shared.</summary>
        Friend Function TakeSnapshot() As DBObject
            Dim CpyObj As DBObject = CType(MemberwiseClone(), DBObject)
            For Each FldInf As FieldInfo In AllFields(Me.GetType())
                Dim FldVal As Object = FldInf.GetValue(CpyObj)
                If FldVal Is Nothing Then Continue For
                Dim FldTyp As Type = FldVal.GetType
                If FldTyp.IsGenericType Then
                    Dim GenDef As Type = FldTyp.GetGenericTypeDefinition
                    If GenDef Is GetType(List(Of )) OrElse GenDef Is GetType(HashSet(Of )) Then
                        FldInf.SetValue(CpyObj, Activator.CreateInstance(FldTyp, FldVal))
                    ElseIf GenDef Is GetType(Dictionary(Of ,)) Then
                        Dim CmpVal As Object = FldTyp.GetProperty("Comparer").GetValue(FldVal)
                        Dim NewDic As Object = Activator.CreateInstance(FldTyp, CmpVal)
                        Dim AddMth As MethodInfo = FldTyp.GetMethod("Add")
                        For Each Ent As Object In CType(FldVal, IEnumerable)
                            AddMth.Invoke(NewDic, {Ent.GetType.GetProperty("Key").GetValue(Ent), Ent.GetType.GetProperty("Value").GetValue(Ent)})
                        Next
                        FldInf.SetValue(CpyObj, NewDic)
                    End If
                End If
            Next
            Return CpyObj
        End Function

        ''' <summary>Puts back the fields of a snapshot.</summary>
        Friend Sub RestoreSnapshot(SnpObj As DBObject)
            For Each FldInf As FieldInfo In AllFields(Me.GetType())
                FldInf.SetValue(Me, FldInf.GetValue(SnpObj))
            Next
        End Sub

        Private Shared ReadOnly FldCch As New Dictionary(Of Type, List(Of FieldInfo))

        Private Shared Function AllFields(ObjTyp As Type) As List(Of FieldInfo)
            SyncLock FldCch
                Dim FldLst As List(Of FieldInfo) = Nothing
                If FldCch.TryGetValue(ObjTyp, FldLst) Then Return FldLst
                FldLst = New List(Of FieldInfo)
                Dim CurTyp As Type = ObjTyp
                Do While CurTyp IsNot Nothing AndAlso CurTyp IsNot GetType(Object)
                    FldLst.AddRange(CurTyp.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly))
                    CurTyp = CurTyp.BaseType
                Loop
                FldCch(ObjTyp) = FldLst
                Return FldLst
            End SyncLock
        End Function

        ''' <summary>Writes the properties of the object for the drawing file and DUMP.</summary>
        Friend Overridable Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
        End Sub

        ''' <summary>Reads one property from the drawing file; False when the key is not the object's.</summary>
        Friend Overridable Function ReadProp(Key As String, Val As String) As Boolean
            Return False
        End Function

        ''' <summary>Takes a child object read from a file whose owner is this object.</summary>
        Friend Overridable Sub AdoptChild(ChdIdn As ObjectId, ChdKey As String)
        End Sub
    End Class

    ''' <summary>Services of the host application: only its registry root.</summary>
    Public Class HostApplicationServices

        Private Shared ReadOnly CurVal As New HostApplicationServices

        Public Shared ReadOnly Property Current As HostApplicationServices
            Get
                Return CurVal
            End Get
        End Property

        ''' <summary>HKCU key of the product, e.g. Software\Bricsys\BricsCAD\V24x64\en_US.</summary>
        Public ReadOnly Property UserRegistryProductRootKey As String
            Get
                ' The architecture suffix and the en_US locale are fixed text in this stub, and
                ' only the major version varies. The real property gives the key of the installed
                ' product and its language.
                Return "Software\Bricsys\BricsCAD\V" & Bricscad.ApplicationServices.Application.Version.Major.ToString(Globalization.CultureInfo.InvariantCulture) & "x64\en_US"
            End Get
        End Property
    End Class

End Namespace
