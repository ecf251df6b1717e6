' Builds networks of structures and pipes in the drawing and reads them back. Each network is a
' named group, each structure is a block insert and each pipe is a two-vertex multiline, and both
' carry tagged XData plus a keyed string set under DSMW_XDATA. NetworkCreate runs the 2D path:
' NetworkAdd makes the group, StructureAdd2D draws each structure, and then PipeAdd2D draws each
' pipe, because pipes store the handles of their end structures. PipeGetInfo and StructureGetInfo
' turn that stored data back into NetPipe and NetStructure values, which PipeAdd3D and
' StructureAdd3D turn into 3D bodies tagged with their 2D source. Remove3D erases those bodies by
' that back-reference, and most calls work through the shared ActDbs, ActTrn and ActSpc.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

Friend Module ComPipes

    ''' <summary>
    ''' Prefix that turns a network name into its group name; NetworkDictionary finds networks by it
    ''' against an upper-cased group name, so the prefix must stay upper case.
    ''' </summary>
    Const NetPre As String = "DSPN_"
    ''' <summary>
    ''' Type tags written as the first ASCII string after the app name in XData: PS2 and PP2 mark 2D
    ''' structures and pipes under DSMW_UPDATE, and PS3 and PP3 mark 3D bodies under PipThrSig.
    ''' </summary>
    Const Str2Ds As String = "PS2"
    Const Pip2Ds As String = "PP2"
    Const Str3Ds As String = "PS3"
    Const Pip3Ds As String = "PP3"

    ''' <summary>
    ''' Registered app name for XData on generated 3D bodies; Remove3D selects by it and reads the
    ''' item at index 2 as the handle of the 2D source.
    ''' </summary>
    Const PipThrSig As String = "DSMW_PIPE3D"

    ''' <summary>
    ''' Returns the group for the prefixed name and creates it, with an "Added &lt;time&gt;"
    ''' description, only when GroupList does not already contain it, so repeated calls with one
    ''' name reuse one group.
    ''' </summary>
    Function NetworkAdd(ByVal NetNam As String) As ObjectId
        Dim Network As Group
        If SupExtGroup.GroupList("").Contains(NetPre & NetNam) = False Then
            Network = SupExtGroup.GroupAdd(NetPre & NetNam, "Added " & Now.ToString)
        Else
            Network = SupExtGroup.GroupByName(NetPre & NetNam)
        End If
        Return Network.ObjectId
    End Function

    ''' <summary>
    ''' Draws the 2D form of a network and returns the group id: group, then layer, then all
    ''' structures, then all pipes. Structures must come first because each pipe looks up its BegStr
    ''' and EndStr in StrOidDic, so a pipe naming a structure missing from StrDic throws
    ''' KeyNotFoundException.
    ''' </summary>
    Function NetworkCreate(ByVal NetNam As String,
                           ByVal StrDic As Dictionary(Of String, NetStructure),
                           ByVal PipDic As Dictionary(Of String, NetPipe),
                           ByVal StrSty As ObjectId,
                           ByVal PipSty As ObjectId) As ObjectId

        Dim NetOid As ObjectId = NetworkAdd(NetNam)
        Dim Layer As ObjectId

        If StrDic.Count = 0 And PipDic.Count > 0 Then
            Dim BegLst As New Dictionary(Of Point2d, List(Of Double))
            For Each Itm As KeyValuePair(Of String, NetPipe) In PipDic
                Dim Pipe As NetPipe = Itm.Value
                If BegLst.ContainsKey(Pipe.BegPnt) = False Then
                    BegLst.Add(Pipe.BegPnt, New List(Of Double) From {Pipe.BegElv})
                Else
                    BegLst(Pipe.BegPnt).Add(Pipe.BegElv)
                End If
                If BegLst.ContainsKey(Pipe.EndPnt) = False Then
                    BegLst.Add(Pipe.EndPnt, New List(Of Double) From {Pipe.EndElv})
                Else
                    BegLst(Pipe.EndPnt).Add(Pipe.EndElv)
                End If
            Next
            Dim Struct As ObjectId = StructureNull()
            For Each Itm As KeyValuePair(Of Point2d, List(Of Double)) In BegLst
            Next
            Dim StrCnt As Integer = 0
        End If

        ' The layer takes the plain network name, without the group prefix, and every structure
        ' and pipe drawn below is moved onto it.
        Layer = LayerAdd(ActDbs, NetNam, -1)

        ' Maps structure name to insert id for resolving pipe ends; a duplicate StrNam makes Add
        ' throw ArgumentException.
        Dim StrOidDic As New Dictionary(Of String, ObjectId)
        Dim PipOidDic As New Dictionary(Of String, ObjectId)

        For Each StrItm As KeyValuePair(Of String, NetStructure) In StrDic
            Dim StrObj As NetStructure = StrItm.Value
            Dim StrOid As ObjectId = StructureAdd2D(NetOid, StrObj, StrSty)
            Dim Entity As Entity = StrOid.GetObject(OpenMode.ForWrite)
            Entity.LayerId = Layer
            StrObj.StrOid = Entity.ObjectId
            StrOidDic.Add(StrObj.StrNam, Entity.ObjectId)
        Next

        For Each PipItm As KeyValuePair(Of String, NetPipe) In PipDic
            Dim PipObj As NetPipe = PipItm.Value
            ' When GenStrings.IsValid rejects an end name, BegOid or EndOid keeps its earlier
            ' value, and PipeAdd2D still writes that id's handle into XData.
            If GenStrings.IsValid(PipObj.BegStr) = True Then PipObj.BegOid = StrOidDic(PipObj.BegStr)
            If GenStrings.IsValid(PipObj.EndStr) = True Then PipObj.EndOid = StrOidDic(PipObj.EndStr)
            Dim PipOid As ObjectId = PipeAdd2D(NetOid, PipObj, PipSty)
            ' Only pipes that came back with a valid id are recorded, so PipOidDic counts the
            ' pipes actually drawn.
            If PipOid.IsValid = True Then
                Dim Entity As Entity = PipOid.GetObject(OpenMode.ForWrite)
                Entity.LayerId = Layer
                PipObj.PipOid = Entity.ObjectId
                PipOidDic.Add(PipObj.PipNam, Entity.ObjectId)
            End If
        Next

        ' Only when both kinds were drawn are the structure inserts moved to the top of the active
        ' space's draw order, so they display over the pipe ends that meet them.
        If StrOidDic.Count > 0 AndAlso PipOidDic.Count > 0 Then
            Dim BlkRec As BlockTableRecord = ActSpc()
            Dim StrLst As List(Of ObjectId) = SupExtDictionary.ToList(StrOidDic)
            SupExtBlockRec.MoveToTop(BlkRec, StrLst)
        End If

        Return NetOid

    End Function

    ''' <summary>
    ''' Keys are the full group names with the DSPN_ prefix, so a caller holding a plain network
    ''' name must prepend NetPre to look it up.
    ''' </summary>
    Function NetworkDictionary() As Dictionary(Of String, ObjectId)
        Dim NetDic As New Dictionary(Of String, ObjectId)
        Dim GrpDic As DBDictionary = ActDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
        Dim GrpDB As DictionaryEntry
        For Each GrpDB In GrpDic
            Dim Grp As Group = GrpDB.Value.GetObject(OpenMode.ForRead)
            If Grp.Name.ToUpper.StartsWith(NetPre) = True Then
                NetDic.Add(Grp.Name, CType(GrpDB.Value, ObjectId))
            End If
        Next
        Return NetDic
    End Function

    ''' <summary>
    ''' Extents are the union of the geometric extents of every entity in the group; for an empty
    ''' group the Extents3d is returned without any AddExtents call.
    ''' </summary>
    Function NetworkExtents(ByVal NetOid As ObjectId) As Extents3d
        Dim Netwk As Group = NetOid.GetObject(OpenMode.ForRead)
        Dim ItmLst As List(Of ObjectId) = New List(Of ObjectId)(Netwk.GetAllEntityIds)
        Dim PipExt As Extents3d = New Extents3d
        For Each ItmOid As ObjectId In ItmLst
            Dim PipEnt As Entity = ItmOid.GetObject(OpenMode.ForRead)
            PipExt.AddExtents(PipEnt.GeometricExtents)
        Next
        Return PipExt
    End Function

    Function NetworkStyles(ParOpt As Integer) As Dictionary(Of String, ObjectId)
        Dim StyDic As New Dictionary(Of String, ObjectId)
        Return StyDic
    End Function

    ''' <summary>
    ''' Draws one pipe as a two-vertex model-space multiline scaled by PipSiz, tags it with both end
    ''' structure handles, stores its fields as strings and appends it to the network group. The
    ''' StyOid argument is replaced in both branches by the DSMW_PIPELINE style, which is created on
    ''' first use.
    ''' </summary>
    Function PipeAdd2D(ByVal NetOid As ObjectId,
                       ByVal PipDat As NetPipe,
                       StyOid As ObjectId) As ObjectId

        Dim Netwk As Group
        Dim BlkRec As BlockTableRecord
        Dim MlsDic As DBDictionary
        Dim Mline As Mline
        Dim XData As ResultBuffer
        Dim DicDat As Dictionary(Of String, String)

        Dim StyNam As String = "DSMW_PIPELINE"

        MlsDic = ActTrn.GetObject(ActDbs.MLStyleDictionaryId, OpenMode.ForRead)
        BlkRec = ModelSpace(ActDbs, OpenMode.ForWrite)

        ' First pipe in a drawing: the style is created, stored in the multiline style dictionary
        ' and handed to the transaction before its elements are added.
        If MlsDic.Contains(StyNam) = False Then

            ' The dictionary was opened for read, and adding an entry needs it open for write.
            MlsDic.UpgradeOpen()

            Dim MleSty As New MlineStyle
            With MleSty
                .Name = StyNam
                .Description = "Added " & Now()
                .EndAngle = 1.570795
                .StartAngle = 1.570795
                .StartInnerArcs = False
                .EndInnerArcs = False
                .StartSquareCap = True
                .EndSquareCap = True
                .StartRoundCap = False
                .EndRoundCap = False
                .Filled = False
            End With

            MlsDic.SetAt(StyNam, MleSty)
            ActTrn.AddNewlyCreatedDBObject(MleSty, True)

            Dim IdLtyCnt As ObjectId = SymbolUtilityServices.GetLinetypeContinuousId(ActDbs)

            ' Two continuous ByLayer lines at offsets +1 and -1; with Scale set to PipSiz each
            ' drawn line sits PipSiz from the centre, so PipSiz 0.3 gives a pipe 0.6 wide.
            Dim MleElm1 As MlineStyleElement
            MleElm1 = New MlineStyleElement(1.0, SupExtColor.ByLayerColor(), IdLtyCnt)
            MleSty.Elements.Add(MleElm1, True)
            Dim MleElm2 As New MlineStyleElement(-1.0, SupExtColor.ByLayerColor(), IdLtyCnt)
            MleSty.Elements.Add(MleElm2, True)

            StyOid = MleSty.ObjectId

        Else

            StyOid = MlsDic(StyNam)

        End If

        Mline = New Mline()
        Mline.SetDatabaseDefaults()
        Mline.Style = StyOid
        Mline.Scale = PipDat.PipSiz
        Mline.Normal = Vector3d.ZAxis
        ' Zero justification keeps the vertices on the centreline, so the centre of the pipe runs
        ' from BegPnt to EndPnt.
        Mline.Justification = MlineJustification.Zero
        Mline.AppendSegment(SupExtPoint2d.To3D(PipDat.BegPnt))
        Mline.AppendSegment(SupExtPoint2d.To3D(PipDat.EndPnt))
        Mline.IsClosed = False
        BlkRec.AppendEntity(Mline)
        ActTrn.AddNewlyCreatedDBObject(Mline, True)

        Dim DBs As Database
        DBs = ActDbs()
        ' An app name must be registered in the database before XData that uses it can be
        ' attached.
        RegAppAdd(DBs, "DSMW_UPDATE")

        ' XData layout that PipeGetInfo reads back: index 0 is the app name, 1 the PP2 tag, and 2
        ' and 3 the handles of the begin and end structures.
        XData = New ResultBuffer(
                New TypedValue(DxfCode.ExtendedDataRegAppName, "DSMW_UPDATE"),
                New TypedValue(DxfCode.ExtendedDataAsciiString, Pip2Ds),
                New TypedValue(DxfCode.ExtendedDataHandle, PipDat.BegOid.Handle),
                New TypedValue(DxfCode.ExtendedDataHandle, PipDat.EndOid.Handle))
        Mline.XData = XData

        ' Numeric fields such as BEGELV and ENDELV become strings through implicit conversion, and
        ' readers parse them back with CDbl, so both sides use the current culture's number
        ' format.
        DicDat = New Dictionary(Of String, String)
        DicDat.Add("NAME", PipDat.PipNam)
        DicDat.Add("DESC", PipDat.PipDes)
        DicDat.Add("BEGELV", PipDat.BegElv)
        DicDat.Add("ENDELV", PipDat.EndElv)
        DicDat.Add("PIPMAT", PipDat.PipMat)
        DicDat.Add("PIPTHK", PipDat.PipThk)
        DicDat.Add("TYPNAM", PipDat.TypNam)

        SupExtEntity.SetExtended(Mline, DicDat, "DSMW_XDATA")

        ' Appending to the group makes the multiline part of the network for NetworkExtents and
        ' any group-based lookup.
        Netwk = NetOid.GetObject(OpenMode.ForWrite)
        Netwk.Append(Mline.ObjectId)

        Return Mline.ObjectId

    End Function

    ''' <summary>
    ''' Builds a 3D body for a Cylinder pipe, either an extruded solid or a circle given thickness,
    ''' and tags it with the 2D pipe's handle. Any other TypNam, or a mode other than UseSol or
    ''' UseThk, returns the initial New ObjectId, which equals ObjectId.Null.
    ''' </summary>
    Function PipeAdd3D(ByVal PipObj As NetPipe,
                       ByVal DrwMod As Draw3dMode) As ObjectId

        Dim PipObl As Entity

        PipeAdd3D = New ObjectId

        PipObl = Nothing

        If PipObj.TypNam = "Cylinder" Then

            ' The elevations ride on the end points, and the circle's normal lies along the pipe
            ' axis, so the circle plane is square to the pipe. Radius PipSiz matches the 2D width,
            ' where each multiline line sits PipSiz from the centre.
            Dim BegPip As Point3d = SupExtPoint2d.To3D(PipObj.BegPnt, PipObj.BegElv)
            Dim EndPip As Point3d = SupExtPoint2d.To3D(PipObj.EndPnt, PipObj.EndElv)
            Dim Circle As New Circle
            Circle.Center = BegPip
            Circle.Radius = PipObj.PipSiz
            Circle.Normal = BegPip.GetVectorTo(EndPip)

            If DrwMod = Draw3dMode.UseSol Then

                Dim DBC As New DBObjectCollection
                DBC.Add(Circle)
                ' The single circle yields one region, which is extruded along its normal by
                ' ExtMath.Distance of the two ends with zero taper.
                Using REG As DBObjectCollection = Region.CreateFromCurves(DBC)
                    Dim SOL As New Solid3d
                    SOL.Extrude(REG(0), ExtMath.Distance(BegPip, EndPip, True), 0.0)
                    ActSpc.AppendEntity(SOL)
                    ActTrn.AddNewlyCreatedDBObject(SOL, True)
                    PipObl = SOL
                End Using

            ElseIf DrwMod = Draw3dMode.UseThk Then

                ' Thickness carries the circle along its normal by the pipe length. The
                ' displacement then shifts it along world Z by PipSiz - PipThk, so PipSiz 0.5 and
                ' PipThk 0.1 lift it 0.4.
                Circle.Thickness = ExtMath.Distance(BegPip, EndPip, True)
                ActSpc.AppendEntity(Circle)
                ActTrn.AddNewlyCreatedDBObject(Circle, True)

                Dim PipDsp As New Vector3d(0.0, 0.0, PipObj.PipSiz - PipObj.PipThk)
                Circle.TransformBy(Matrix3d.Displacement(PipDsp))

                PipObl = Circle

            End If

            ' Both modes attach the app name, the PP3 tag and the 2D pipe's handle at index 2, so
            ' PipObj.PipOid must already hold the multiline id, as NetworkCreate and PipeGetInfo
            ' set it.
            If PipObl IsNot Nothing Then

                Dim DBs As Database = ActDbs()
                RegAppAdd(DBs, PipThrSig)

                Dim XData As New ResultBuffer(
                New TypedValue(DxfCode.ExtendedDataRegAppName, PipThrSig),
                New TypedValue(DxfCode.ExtendedDataAsciiString, Pip3Ds),
                New TypedValue(DxfCode.ExtendedDataHandle, PipObj.PipOid.Handle))

                PipObl.XData = XData

            End If

        End If

        If PipObl Is Nothing Then Return PipeAdd3D

        Return PipObl.ObjectId

    End Function

    ''' <summary>
    ''' Rebuilds a NetPipe from a multiline drawn by PipeAdd2D. Fields are filled only when the
    ''' second DSMW_UPDATE item is the PP2 tag; otherwise the NetPipe comes back as newly
    ''' constructed. The multiline must carry DSMW_UPDATE XData with at least two items.
    ''' </summary>
    Function PipeGetInfo(ByVal MleObj As Mline) As NetPipe

        PipeGetInfo = New NetPipe()

        Dim XInf As Array = MleObj.GetXDataForApplication("DSMW_UPDATE").AsArray

        If CStr(CType(XInf(1), TypedValue).Value) = Pip2Ds Then

            PipeGetInfo.PipOid = MleObj.ObjectId
            PipeGetInfo.BegPnt = SupExtPoint3d.To2D(MleObj.VertexAt(0))
            PipeGetInfo.EndPnt = SupExtPoint3d.To2D(MleObj.VertexAt(1))
            ' The handles at indexes 2 and 3 are turned back into ids, and both must resolve to
            ' block references, because each is opened and cast to read its NAME attribute.
            PipeGetInfo.BegOid = SupExtObjectId.ObjMix2Oid(CType(XInf(2), TypedValue).Value.ToString)
            PipeGetInfo.EndOid = SupExtObjectId.ObjMix2Oid(CType(XInf(3), TypedValue).Value.ToString)

            Dim BegBrf As BlockReference = PipeGetInfo.BegOid.GetObject(OpenMode.ForRead)
            Dim BegDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(BegBrf)
            If BegDic.ContainsKey("NAME") = True Then PipeGetInfo.BegStr = BegDic.Item("NAME")

            Dim EndBrf As BlockReference = PipeGetInfo.EndOid.GetObject(OpenMode.ForRead)
            Dim EndDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(EndBrf)
            If EndDic.ContainsKey("NAME") = True Then PipeGetInfo.EndStr = EndDic.Item("NAME")

            ' Keys missing from DSMW_XDATA leave the NetPipe defaults, and the numeric values are
            ' parsed with CDbl.
            Dim DicDat As Dictionary(Of String, String) = SupExtEntity.GetExtended(MleObj, "DSMW_XDATA")
            If DicDat.ContainsKey("NAME") = True Then PipeGetInfo.PipNam = DicDat.Item("NAME")
            If DicDat.ContainsKey("DESC") = True Then PipeGetInfo.PipDes = DicDat.Item("DESC")
            If DicDat.ContainsKey("BEGELV") = True Then PipeGetInfo.BegElv = CDbl(DicDat.Item("BEGELV"))
            If DicDat.ContainsKey("ENDELV") = True Then PipeGetInfo.EndElv = CDbl(DicDat.Item("ENDELV"))
            If DicDat.ContainsKey("PIPMAT") = True Then PipeGetInfo.PipMat = DicDat.Item("PIPMAT")
            If DicDat.ContainsKey("PIPTHK") = True Then PipeGetInfo.PipThk = CDbl(DicDat.Item("PIPTHK"))
            If DicDat.ContainsKey("TYPNAM") = True Then PipeGetInfo.TypNam = DicDat.Item("TYPNAM")

            ' PipSiz is restored from the multiline scale only for Cylinder pipes; other types
            ' keep the default.
            If PipeGetInfo.TypNam = "Cylinder" Then
                PipeGetInfo.PipSiz = MleObj.Scale
            End If

        End If

    End Function

    Function PipesSelect(ByVal CurEdt As Editor) As List(Of ObjectId)

        PipesSelect = New List(Of ObjectId)

        Dim SelFil As List(Of TypedValue) = New List(Of TypedValue)
        ' A single Start value holds both DXF entity names, separated by a comma, and the filter
        ' accepts either one.
        SelFil.Add(New TypedValue(DxfCode.Start, "AECC_PIPE,AECC_GRAPH_PROFILE_NETWORK_PART"))
        Dim SelFlt As SelectionFilter = New SelectionFilter(SelFil.ToArray())

        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(SelFlt)

        If SelRes.Status = Bricscad.EditorInput.PromptStatus.OK Then

            Dim PipeObj As Entity
            Using Transact As Transaction = ActDbs.TransactionManager.StartTransaction()

                Dim PipeLst As ObjectId() = SelRes.Value.GetObjectIds()

                For Each PipeId As ObjectId In PipeLst
                    PipeObj = PipeId.GetObject(OpenMode.ForRead)
                Next

                Transact.Commit()

            End Using

        End If

        Return PipesSelect

    End Function

    ''' <summary>
    ''' Draws one structure as an insert of the StructRound block at RimLoc, scaled by StrDia and
    ''' rotated by StrAng. It tags the insert PS2, stores its fields as strings and appends it to
    ''' the network group.
    ''' </summary>
    Function StructureAdd2D(ByVal NetOid As ObjectId,
                            StrDat As NetStructure,
                            StyOid As ObjectId) As ObjectId

        Dim DicDat As Dictionary(Of String, String)
        Dim Netwk As Group
        Dim XData As ResultBuffer
        Dim StrBrf As BlockReference

        Dim StrFrm As List(Of String)
        Dim FrmNam As String = "StructRound"
        Dim FrmRec As BlockTableRecord = Nothing

        ' For the first structure in a drawing, StructRound is built from four definition strings
        ' through SupExtBlockRec.AddStrings after WipeoutFrames runs; later calls reuse the
        ' existing record opened for read.
        If BlockList(ActDbs, False, False).Contains(FrmNam) = False Then
            WipeoutFrames(ActEdt, False)
            Dim Struct As ObjectId = BlockAdd(ActDbs, FrmNam)
            FrmRec = Struct.GetObject(OpenMode.ForWrite)
            StrFrm = New List(Of String)
            StrFrm.Add("WO,CI,1.0,10.0")
            StrFrm.Add("LC,0,0.0,0.0,0.50")
            StrFrm.Add("LC,0,0.0,0.0,1.00")
            StrFrm.Add("TA,0,2.0,-0.5,NAME,1.0,BL")
            SupExtBlockRec.AddStrings(FrmRec, StrFrm)
        Else
            FrmRec = BlockRecByName(ActDbs, FrmNam, OpenMode.ForRead)
        End If

        Dim BlkRec As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)

        DicDat = New Dictionary(Of String, String)
        DicDat.Add("NAME", StrDat.StrNam)
        ' AddInsert receives the NAME value, and PipeGetInfo later reads a NAME attribute from
        ' this insert through SupExtBlockRef.GetAttributes to fill BegStr and EndStr.
        StrBrf = SupExtBlockRec.AddInsert(BlkRec, FrmRec, SupExtPoint2d.To3D(StrDat.RimLoc), StrDat.StrDia, StrDat.StrAng, DicDat)

        RegAppAdd(ActDbs, "DSMW_UPDATE")
        ' Unlike pipes, structures get only the app name and the PS2 tag here; their fields live
        ' in DSMW_XDATA below.
        XData = New ResultBuffer(
                    New TypedValue(DxfCode.ExtendedDataRegAppName, "DSMW_UPDATE"),
                    New TypedValue(DxfCode.ExtendedDataAsciiString, Str2Ds))
        StrBrf.XData = XData

        ' RIMELV is stored even though the insert position has a Z, because StructureGetInfo lets
        ' the stored value override that Z.
        Dim DicVal As New Dictionary(Of String, String)
        DicVal.Add("NAME", StrDat.StrNam)
        DicVal.Add("DESC", StrDat.StrDes)
        DicVal.Add("INVINN", StrDat.InvInn)
        DicVal.Add("INVOUT", StrDat.InvOut)
        DicVal.Add("STRMAT", StrDat.StrMat)
        DicVal.Add("STRTHK", StrDat.StrThk)
        DicVal.Add("RIMELV", StrDat.RimElv)
        DicVal.Add("SMPELV", StrDat.SmpElv)
        DicVal.Add("TYPNAM", StrDat.TypNam)

        SupExtEntity.SetExtended(StrBrf, DicVal, "DSMW_XDATA")

        Netwk = NetOid.GetObject(OpenMode.ForWrite)
        Netwk.Append(StrBrf.ObjectId)

        Return StrBrf.ObjectId

    End Function

    ''' <summary>
    ''' Builds a 3D body for a Cylinder structure that spans rim to sump elevation, either a solid
    ''' or a thick circle, and tags it PS3 with the 2D insert's handle. Other types or modes return
    ''' ObjectId.Null.
    ''' </summary>
    Function StructureAdd3D(ByVal StrObj As NetStructure,
                            ByVal DrwMod As Draw3dMode) As ObjectId

        Dim RimLoc As Point3d = New Point3d(StrObj.RimLoc.X, StrObj.RimLoc.Y, StrObj.RimElv)
        Dim SmpLoc As Point3d = New Point3d(StrObj.RimLoc.X, StrObj.RimLoc.Y, StrObj.SmpElv)

        StructureAdd3D = New ObjectId

        Dim StrObj3D As Entity = Nothing

        If StrObj.TypNam = "Cylinder" Then

            If DrwMod = Draw3dMode.UseSol Then

                Dim SOL As New Solid3d
                ' CreateFrustum builds a solid centred on the origin with height |RimElv -
                ' SmpElv|, so the displacement puts its centre at mid-depth. For example, rim 100
                ' and sump 96 give height 4 and centre Z 100 - 4*0.5 = 98.
                SOL.CreateFrustum(Math.Abs(RimLoc.Z - SmpLoc.Z), StrObj.StrDia, StrObj.StrDia, StrObj.StrDia)
                Dim StrDsp As New Vector3d(RimLoc.X, RimLoc.Y, StrObj.RimElv - ((StrObj.RimElv - StrObj.SmpElv) * 0.5))
                SOL.TransformBy(Matrix3d.Displacement(StrDsp))
                ActSpc.AppendEntity(SOL)
                ActTrn.AddNewlyCreatedDBObject(SOL, True)
                StrObj3D = SOL

            ElseIf DrwMod = Draw3dMode.UseThk Then

                Dim CIR As Circle
                ' The circle sits at rim elevation with thickness SmpElv - RimElv, so rim 100 and
                ' sump 96 give -4, which runs it back along its normal axis from rim to sump.
                CIR = SupExtBlockRec.AddCircle(ActSpc, RimLoc, StrObj.StrDia).GetObject(OpenMode.ForWrite)
                CIR.Thickness = -(RimLoc.Z - SmpLoc.Z)
                StrObj3D = CIR

            End If

        End If

        ' Same layout as PipeAdd3D: the app name, the PS3 tag, then the 2D structure's handle at
        ' index 2, so StrObj.StrOid must already hold the insert id.
        If StrObj3D IsNot Nothing Then

            Dim DBs As Database = ActDbs()
            RegAppAdd(DBs, PipThrSig)

            Dim XData As New ResultBuffer(
            New TypedValue(DxfCode.ExtendedDataRegAppName, PipThrSig),
            New TypedValue(DxfCode.ExtendedDataAsciiString, Str3Ds),
            New TypedValue(DxfCode.ExtendedDataHandle, StrObj.StrOid.Handle))

            StrObj3D.XData = XData

            Return StrObj3D.ObjectId

        End If

    End Function

    ''' <summary>
    ''' Rebuilds a NetStructure from an insert made by StructureAdd2D. Rotation is converted to
    ''' degrees, and the position gives RimLoc and an initial RimElv that RIMELV in DSMW_XDATA then
    ''' overrides. Size comes from the scale factors by type: X for Cylinder diameter, X and Y for
    ''' Rectangle length and width, and nothing for other types.
    ''' </summary>
    Function StructureGetInfo(ByVal BlkRef As BlockReference) As NetStructure

        StructureGetInfo = New NetStructure()

        StructureGetInfo.StrOid = BlkRef.ObjectId
        StructureGetInfo.StrAng = GenDouble.ToDegrees(BlkRef.Rotation)
        StructureGetInfo.RimLoc = SupExtPoint3d.To2D(BlkRef.Position)
        StructureGetInfo.RimElv = BlkRef.Position.Z

        Dim DicDat As Dictionary(Of String, String) = SupExtEntity.GetExtended(BlkRef, "DSMW_XDATA")
        If DicDat.ContainsKey("NAME") = True Then StructureGetInfo.StrNam = DicDat.Item("NAME")
        If DicDat.ContainsKey("DESC") = True Then StructureGetInfo.StrDes = DicDat.Item("DESC")
        If DicDat.ContainsKey("INVINN") = True Then StructureGetInfo.InvInn = CDbl(DicDat.Item("INVINN"))
        If DicDat.ContainsKey("INVOUT") = True Then StructureGetInfo.InvOut = CDbl(DicDat.Item("INVOUT"))
        If DicDat.ContainsKey("STRMAT") = True Then StructureGetInfo.StrMat = DicDat.Item("STRMAT")
        If DicDat.ContainsKey("STRTHK") = True Then StructureGetInfo.StrThk = CDbl(DicDat.Item("STRTHK"))
        If DicDat.ContainsKey("RIMELV") = True Then StructureGetInfo.RimElv = CDbl(DicDat.Item("RIMELV"))
        If DicDat.ContainsKey("SMPELV") = True Then StructureGetInfo.SmpElv = CDbl(DicDat.Item("SMPELV"))
        If DicDat.ContainsKey("TYPNAM") = True Then StructureGetInfo.TypNam = DicDat.Item("TYPNAM")

        If StructureGetInfo.TypNam = "Cylinder" Then
            StructureGetInfo.StrDia = BlkRef.ScaleFactors.X
        ElseIf StructureGetInfo.TypNam = "Rectangle" Then
            StructureGetInfo.StrLen = BlkRef.ScaleFactors.X
            StructureGetInfo.StrWid = BlkRef.ScaleFactors.Y
        End If

    End Function

    Function StructureDictionary() As Dictionary(Of String, ObjectId)
        Dim StrDic As New Dictionary(Of String, ObjectId)
        Return StrDic
    End Function

    Function StructureNull() As ObjectId
        Return ObjectId.Null
    End Function

    Function StructuresSelect(ByVal CurEdt As Editor) As List(Of ObjectId)
        Dim StrLst As New List(Of ObjectId)
        Return StrLst
    End Function


    ''' <summary>
    ''' Erases every 3D solid or circle carrying PipThrSig XData whose stored source handle resolves
    ''' to an id in RefLst, so passing 2D pipe and structure ids removes their 3D bodies.
    ''' </summary>
    Sub Remove3D(ByVal RefLst As List(Of ObjectId))

        Dim SelFil As List(Of TypedValue) = New List(Of TypedValue)
        SelFil.Add(New TypedValue(DxfCode.Start, "3DSOLID,CIRCLE"))
        ' An app-name entry in the filter keeps only entities that carry XData for it, so untagged
        ' solids and circles are never selected.
        SelFil.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, PipThrSig))
        Dim SelFlt As New SelectionFilter(SelFil.ToArray())

        Dim SelRes As PromptSelectionResult = ActEdt.SelectAll(SelFlt)

        If SelRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            For Each PipThr As ObjectId In SelRes.Value.GetObjectIds
                Dim ThirdObj As Entity = PipThr.GetObject(OpenMode.ForRead)
                Dim XArray As Array = ThirdObj.GetXDataForApplication(PipThrSig).AsArray
                If XArray.Length > 0 Then
                    ' The PP3 and PS3 layouts both put the source handle at index 2.
                    Dim DrwItm As Object = XArray(2).Value
                    Dim DrwOid As ObjectId = SupExtObjectId.ObjMix2Oid(DrwItm)
                    If RefLst.Contains(DrwOid) = True Then
                        ' The entity was opened for read and must be upgraded before Erase.
                        ThirdObj.UpgradeOpen()
                        ThirdObj.Erase()
                    End If
                End If
            Next
        End If

    End Sub

    Function SelectParts(ByVal CurEdt As Editor) As List(Of ObjectId)

        Dim PrtLst As New List(Of ObjectId)

        Return PrtLst

    End Function

End Module
