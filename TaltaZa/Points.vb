Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Survey points in the drawing: model-space block references that carry a point-name attribute
''' (a tag listed in MapDefault.PntAttNam). The description comes from a PntAttDes tag, the
''' elevation is the insertion Z (shown in a PntAttElv tag), the extended fields are the
''' DSMW_XDATA fields.
''' </summary>
Public Module Points

    ''' <summary>Tags used while the settings name none</summary>
    Private Const DefAttNam As String = "POINT,PNTNO,PNTNUM"
    Private Const DefAttDes As String = "DESC,DESCRIPTION"
    Private Const DefAttElv As String = "ELEV,ELEVATION"

    ''' <summary>Split a comma separated tag setting, falling back to the default tags</summary>
    Private Function TagList(SetVal As String, DefVal As String) As List(Of String)
        Dim TagStr As String = If(GenStrings.IsValid(SetVal), SetVal, DefVal)
        Return TagStr.Split(","c).Select(Function(TagNam) TagNam.Trim.ToUpper).Where(Function(TagNam) TagNam <> "").ToList
    End Function

    ''' <summary>Return the survey point a block reference holds, Nothing when it is no point symbol</summary>
    Public Function Block2Survey(BlkRef As BlockReference) As SurveyPoint
        Dim AttDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(BlkRef)
        Dim NamTag As String = TagList(MapDefault.Current.PntAttNam, DefAttNam).FirstOrDefault(Function(TagNam) AttDic.ContainsKey(TagNam))
        If NamTag Is Nothing Then Return Nothing
        Dim SurPnt As New SurveyPoint
        SurPnt.ObjectId = BlkRef.ObjectId
        SurPnt.Point = AttDic(NamTag)
        SurPnt.Location = BlkRef.Position
        Dim DesTag As String = TagList(MapDefault.Current.PntAttDes, DefAttDes).FirstOrDefault(Function(TagNam) AttDic.ContainsKey(TagNam))
        If DesTag IsNot Nothing Then
            SurPnt.RawDescription = AttDic(DesTag)
            SurPnt.FullDescription = AttDic(DesTag)
        End If
        SurPnt.Extended = SupExtEntity.GetExtended(BlkRef, "DSMW_XDATA")
        Return SurPnt
    End Function

    ''' <summary>Return every survey point of model space</summary>
    Public Function GetAll() As List(Of SurveyPoint)
        GetAll = New List(Of SurveyPoint)
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
        For Each EntOid As ObjectId In MdlSpc
            Dim BlkRef As BlockReference = TryCast(EntOid.GetObject(OpenMode.ForRead), BlockReference)
            If BlkRef Is Nothing Then Continue For
            Dim SurPnt As SurveyPoint = Block2Survey(BlkRef)
            If SurPnt IsNot Nothing Then GetAll.Add(SurPnt)
        Next
    End Function

    ''' <summary>Return the survey points of a group</summary>
    Public Function GetGroup(GrpNam As String) As List(Of SurveyPoint)
        GetGroup = New List(Of SurveyPoint)
        Dim GrpDic As DBDictionary = SupExtDatabase.ActDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
        If GenStrings.IsInvalid(GrpNam) OrElse Not GrpDic.Contains(GrpNam) Then Exit Function
        Dim CurGrp As Group = GrpDic.GetAt(GrpNam).GetObject(OpenMode.ForRead)
        For Each EntOid As ObjectId In CurGrp.GetAllEntityIds
            Dim BlkRef As BlockReference = TryCast(EntOid.GetObject(OpenMode.ForRead), BlockReference)
            If BlkRef Is Nothing Then Continue For
            Dim SurPnt As SurveyPoint = Block2Survey(BlkRef)
            If SurPnt IsNot Nothing Then GetGroup.Add(SurPnt)
        Next
    End Function

    ''' <summary>Ask for a selection and return the survey points in it</summary>
    Public Function SelectPoints(PmtStr As String) As List(Of SurveyPoint)
        SelectPoints = New List(Of SurveyPoint)
        If GenStrings.IsValid(PmtStr) Then SupExtEditor.ActEdt.WriteMessage(vbLf & PmtStr)
        Dim SelFlt As New SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, AppSupport.AppPntSel)})
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Function
        For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
            Dim SurPnt As SurveyPoint = Block2Survey(EntOid.GetObject(OpenMode.ForRead))
            If SurPnt IsNot Nothing Then SelectPoints.Add(SurPnt)
        Next
    End Function

    ''' <summary>Return how many survey points use each point symbol</summary>
    Public Function GetSymbols() As Dictionary(Of String, Integer)
        Dim SymDic As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For Each SurPnt As SurveyPoint In GetAll()
            Dim BlkRef As BlockReference = SurPnt.ObjectId.GetObject(OpenMode.ForRead)
            If SymDic.ContainsKey(BlkRef.Name) Then
                SymDic(BlkRef.Name) += 1
            Else
                SymDic.Add(BlkRef.Name, 1)
            End If
        Next
        Return SymDic
    End Function

    ''' <summary>Write a survey point back to its block: position, name, description, elevation text and extended fields</summary>
    Public Sub Update(SurPnt As SurveyPoint)
        Dim BlkRef As BlockReference = SurPnt.ObjectId.GetObject(OpenMode.ForWrite)
        ' * Moving the reference moves its attributes with it
        If Not BlkRef.Position.IsEqualTo(SurPnt.Location) Then BlkRef.TransformBy(Matrix3d.Displacement(BlkRef.Position.GetVectorTo(SurPnt.Location)))
        Dim AttDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(BlkRef)
        For Each TagNam As String In TagList(MapDefault.Current.PntAttNam, DefAttNam)
            If AttDic.ContainsKey(TagNam) Then AttDic(TagNam) = SurPnt.Point
        Next
        For Each TagNam As String In TagList(MapDefault.Current.PntAttDes, DefAttDes)
            If AttDic.ContainsKey(TagNam) Then AttDic(TagNam) = SurPnt.RawDescription
        Next
        For Each TagNam As String In TagList(MapDefault.Current.PntAttElv, DefAttElv)
            If AttDic.ContainsKey(TagNam) Then AttDic(TagNam) = SurPnt.Elevation.ToString("F" & AppSupport.AppPntDec.ToString)
        Next
        SupExtBlockRef.SetAttributes(BlkRef, AttDic)
        SupExtEntity.SetExtended(BlkRef, SurPnt.Extended, "DSMW_XDATA")
    End Sub

    ''' <summary>Scale point symbols to a size (the text height), attributes with them about the insertion point</summary>
    Public Sub SetScale(PntLst As List(Of SurveyPoint), SymScl As Double)
        If SymScl <= 0 Then Exit Sub
        For Each SurPnt As SurveyPoint In PntLst
            Dim BlkRef As BlockReference = SurPnt.ObjectId.GetObject(OpenMode.ForWrite)
            Dim OldScl As Double = BlkRef.ScaleFactors.X
            If OldScl = 0 OrElse OldScl = SymScl Then Continue For
            Dim SclMtx As Matrix3d = Matrix3d.Scaling(SymScl / OldScl, BlkRef.Position)
            BlkRef.ScaleFactors = New Scale3d(SymScl)
            For Each AtrOid As ObjectId In BlkRef.AttributeCollection
                Dim CurAtr As AttributeReference = AtrOid.GetObject(OpenMode.ForWrite)
                CurAtr.Position = CurAtr.Position.TransformBy(SclMtx)
                CurAtr.AlignmentPoint = CurAtr.AlignmentPoint.TransformBy(SclMtx)
                CurAtr.Height = CurAtr.Height * SymScl / OldScl
            Next
        Next
    End Sub

    ''' <summary>A picked location and whether the pick succeeded</summary>
    Public Structure PickPoint
        Public PntLoc As Point3d
        Public ValPik As Boolean
    End Structure

    ''' <summary>
    ''' Ask for a location: a picked or typed point, or the number of a survey point (its symbol's
    ''' location). A base point other than the origin draws the rubber band from it.
    ''' </summary>
    Public Function SelectPoint(PmtStr As String, Optional BasPnt As Point3d = Nothing) As PickPoint
        Dim PntOpt As New PromptPointOptions(vbLf & PmtStr & " ")
        PntOpt.AllowArbitraryInput = True
        If SupExtPoint3d.IsValid(BasPnt) Then
            PntOpt.UseBasePoint = True
            PntOpt.BasePoint = BasPnt
        End If
        Do
            Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PntOpt)
            If PntRes.Status = PromptStatus.OK Then
                SelectPoint.PntLoc = PntRes.Value
                SelectPoint.ValPik = True
                Exit Function
            ElseIf PntRes.Status = PromptStatus.Keyword Then
                ' * Typed text names a survey point
                Dim PntNam As String = PntRes.StringResult.Trim
                Dim SurPnt As SurveyPoint = GetAll.FirstOrDefault(Function(CurPnt) String.Equals(CurPnt.Point, PntNam, StringComparison.OrdinalIgnoreCase))
                If SurPnt IsNot Nothing Then
                    SelectPoint.PntLoc = SurPnt.Location
                    SelectPoint.ValPik = True
                    Exit Function
                End If
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point " & PntNam & " Not Found !", True)
            Else
                Exit Function
            End If
        Loop
    End Function

    ''' <summary>Block of the point symbol used while the settings name none</summary>
    Private Const DefSymNam As String = "TaltaZa Point"

    ''' <summary>
    ''' Return the point symbol block of the drawing, defined when missing: a small circle with the
    ''' point, description and elevation attributes (the first tag of each setting).
    ''' </summary>
    Private Function SymbolBlock() As BlockTableRecord
        Dim SymNam As String = If(GenStrings.IsValid(MapDefault.PntSymNam), MapDefault.PntSymNam, DefSymNam)
        Dim SymBtr As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, SymNam, OpenMode.ForRead)
        If SymBtr IsNot Nothing Then Return SymBtr
        SymBtr = SupExtDatabase.BlockAdd(SupExtDatabase.ActDbs, SymNam).GetObject(OpenMode.ForWrite)
        SupExtBlockRec.AddCircle(SymBtr, Point3d.Origin, 0.25)
        Dim AtrOff As Double = 0.5
        For Each TagNam As String In {TagList(MapDefault.Current.PntAttNam, DefAttNam)(0), TagList(MapDefault.Current.PntAttElv, DefAttElv)(0), TagList(MapDefault.Current.PntAttDes, DefAttDes)(0)}
            Dim AttDef As New AttributeDefinition
            AttDef.Position = New Point3d(0.5, AtrOff, 0)
            AttDef.Tag = TagNam
            AttDef.Prompt = TagNam
            AttDef.Height = 0.5
            SymBtr.AppendEntity(AttDef)
            SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(AttDef, True)
            AtrOff -= 0.75
        Next
        Return SymBtr
    End Function

    ''' <summary>
    ''' Add survey points to model space as point symbols scaled to the text size, with their
    ''' extended fields, into the group GrpNam when one is named (made when missing). With ChkNum
    ''' a point whose number the drawing already has is not added. Returns the new blocks.
    ''' </summary>
    Public Function Add(PntLst As List(Of SurveyPoint), ChkNum As Boolean, GrpNam As String) As List(Of ObjectId)
        Add = New List(Of ObjectId)
        Dim OldNum As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If ChkNum Then
            For Each OldPnt As SurveyPoint In GetAll()
                OldNum.Add(OldPnt.Point)
            Next
        End If
        Dim SymBtr As BlockTableRecord = SymbolBlock()
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
        Dim SymScl As Double = SupExtEditor.TextSize(SupExtEditor.ActEdt)
        For Each SurPnt As SurveyPoint In PntLst
            If ChkNum AndAlso OldNum.Contains(SurPnt.Point) Then Continue For
            Dim AtrDic As New Dictionary(Of String, String)
            For Each TagNam As String In TagList(MapDefault.Current.PntAttNam, DefAttNam)
                AtrDic(TagNam) = SurPnt.Point
            Next
            For Each TagNam As String In TagList(MapDefault.Current.PntAttDes, DefAttDes)
                AtrDic(TagNam) = SurPnt.RawDescription
            Next
            For Each TagNam As String In TagList(MapDefault.Current.PntAttElv, DefAttElv)
                AtrDic(TagNam) = SurPnt.Elevation.ToString("F" & AppSupport.AppPntDec.ToString)
            Next
            Dim NewBrf As BlockReference = SupExtBlockRec.AddInsert(MdlSpc, SymBtr, SurPnt.Location, If(SymScl > 0, SymScl, 1.0), 0.0, AtrDic)
            If SurPnt.Extended IsNot Nothing AndAlso SurPnt.Extended.Count > 0 Then SupExtEntity.SetExtended(NewBrf, SurPnt.Extended, "DSMW_XDATA")
            SurPnt.ObjectId = NewBrf.ObjectId
            OldNum.Add(SurPnt.Point)
            Add.Add(NewBrf.ObjectId)
        Next
        If GenStrings.IsValid(GrpNam) AndAlso Add.Count > 0 Then SupExtGroup.AddObjectIds(SupExtGroup.GroupAdd(GrpNam, "Point Group"), Add)
    End Function

    ''' <summary>Erase a survey point block with its attributes</summary>
    Public Sub Delete(PntOid As ObjectId)
        SupExtDatabase.ObjectErase(SupExtDatabase.ActDbs, PntOid)
    End Sub

    ''' <summary>The whole point numbers of the drawing's survey points</summary>
    Public Function GetNumbers() As List(Of Integer)
        GetNumbers = New List(Of Integer)
        For Each SurPnt As SurveyPoint In GetAll()
            Dim PntNum As Integer
            If Integer.TryParse(SurPnt.Point, PntNum) Then GetNumbers.Add(PntNum)
        Next
    End Function

    ''' <summary>The next free point number: one above the highest whole number (1 in a drawing without points)</summary>
    Public Function GetNext() As Integer
        Dim NumLst As List(Of Integer) = GetNumbers()
        Return If(NumLst.Count = 0, 1, NumLst.Max + 1)
    End Function

    ''' <summary>The names of the groups that hold survey points</summary>
    Public Function GroupNames() As List(Of String)
        GroupNames = New List(Of String)
        For Each GrpNam As String In SupExtGroup.GroupList("*")
            If GetGroup(GrpNam).Count > 0 Then GroupNames.Add(GrpNam)
        Next
        GroupNames.Sort(StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Ask for survey points and put them in the group "TempPointGroup" (emptied first); False
    ''' when none were chosen.
    ''' </summary>
    Public Function GroupMakeTemp() As Boolean
        Dim PntLst As List(Of SurveyPoint) = SelectPoints("DS> Select Points for TempPointGroup ...")
        If PntLst.Count = 0 Then Return False
        Dim TmpGrp As Group = SupExtGroup.GroupAdd("TempPointGroup", "Temporary Point Group")
        TmpGrp.Clear()
        SupExtGroup.AddObjectIds(TmpGrp, PntLst.Select(Function(SurPnt) SurPnt.ObjectId).ToList)
        Return True
    End Function

    ''' <summary>Return the survey points of model space lying inside extents (in plan)</summary>
    Public Function GetCrossing(ExtVal As Extents3d) As List(Of SurveyPoint)
        Return GetAll().Where(Function(SurPnt) SurPnt.Location.X >= ExtVal.MinPoint.X AndAlso SurPnt.Location.X <= ExtVal.MaxPoint.X AndAlso
                                               SurPnt.Location.Y >= ExtVal.MinPoint.Y AndAlso SurPnt.Location.Y <= ExtVal.MaxPoint.Y).ToList
    End Function

    ''' <summary>
    ''' Return point numbers as ranges, e.g. "1-3,7,10-11" for 1, 2, 3, 7, 10, 11 (sorted; names
    ''' that are no whole numbers follow, separated by commas).
    ''' </summary>
    Public Function RangeString(PntNam As List(Of String)) As String
        Dim NumLst As New List(Of Long), TxtLst As New List(Of String)
        For Each CurNam As String In PntNam
            Dim CurNum As Long
            If Long.TryParse(CurNam, CurNum) Then NumLst.Add(CurNum) Else TxtLst.Add(CurNam)
        Next
        NumLst = NumLst.Distinct.OrderBy(Function(N) N).ToList
        Dim RngLst As New List(Of String)
        Dim BegIdx As Integer = 0
        For NumIdx As Integer = 0 To NumLst.Count - 1
            ' * A range ends where the next number does not follow on
            If NumIdx = NumLst.Count - 1 OrElse NumLst(NumIdx + 1) <> NumLst(NumIdx) + 1 Then
                RngLst.Add(If(NumIdx = BegIdx, NumLst(NumIdx).ToString, NumLst(BegIdx) & "-" & NumLst(NumIdx)))
                BegIdx = NumIdx + 1
            End If
        Next
        RngLst.AddRange(TxtLst)
        Return String.Join(",", RngLst)
    End Function

    ''' <summary>Return numbers as ranges, e.g. "1-3,7" for 1, 2, 3, 7 (see the text version)</summary>
    Public Function RangeString(NumLst As List(Of Integer)) As String
        Return RangeString(NumLst.Select(Function(CurNum) CurNum.ToString).ToList)
    End Function

End Module
