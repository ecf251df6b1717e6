Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' TaltaZa Point Commands Utility Module: converting objects to and from survey points, and
''' linework drawn through points.
''' </summary>
Partial Public Module PntCmdUtils

#Region "Convert"

    ''' <summary>Ask whether the objects converted to points are erased (No first)</summary>
    Private Function AskErase(RegKey As String) As Boolean
        ' Only the exact keyword Yes counts as consent, so any other result from AskKeyword leaves
        ' the originals in place.
        Return AskKeyword("Erase Originals", {"No", "Yes"}, RegKey) = "Yes"
    End Function

    ''' <summary>Explode survey points into their basic entities, the attributes into texts</summary>
    Public Sub ConvertExplode()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Every change below happens in this one transaction. Each early Exit Sub leaves the Using
        ' block without Commit, and disposing an uncommitted transaction discards its changes.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = Points.SelectPoints("DS> Select Points to Explode ...")
            If PntLst.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Points Selected !", True)
                Exit Sub
            End If
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Dim EntCnt As Integer = 0
            For Each SurPnt As SurveyPoint In PntLst
                Dim BlkRef As BlockReference = SurPnt.ObjectId.GetObject(OpenMode.ForWrite)
                Dim EntCol As New DBObjectCollection
                ' Explode returns new entities that are not yet in the drawing: the block
                ' definition's geometry placed as the reference places it. The values shown in the
                ' reference's attributes are turned into texts by the loop further down.
                BlkRef.Explode(EntCol)
                For Each NewEnt As Entity In EntCol
                    ' An exploded entity must be appended to model space and then registered with
                    ' the transaction, in that order. Without both steps it never reaches the
                    ' drawing.
                    MdlSpc.AppendEntity(NewEnt)
                    ActTrn.AddNewlyCreatedDBObject(NewEnt, True)
                    EntCnt += 1
                Next
                ' * The attributes become plain texts where they stand
                For Each AtrOid As ObjectId In BlkRef.AttributeCollection
                    ' Each attribute keeps its own position, height and rotation, so the text
                    ' copies them rather than anything from the block reference.
                    Dim CurAtr As AttributeReference = AtrOid.GetObject(OpenMode.ForRead)
                    ' Hidden attributes and those whose text IsInvalid rejects produce no text and
                    ' are not counted.
                    If CurAtr.Invisible OrElse GenStrings.IsInvalid(CurAtr.TextString) Then Continue For
                    Dim NewTxt As New DBText
                    ' The database defaults are applied first, so the values copied next override
                    ' them rather than being overwritten by them.
                    NewTxt.SetDatabaseDefaults()
                    NewTxt.TextString = CurAtr.TextString
                    NewTxt.Position = CurAtr.Position
                    NewTxt.Height = CurAtr.Height
                    NewTxt.Rotation = CurAtr.Rotation
                    ' The text takes the point's layer, not the attribute's, so the pieces of one
                    ' point stay on one layer.
                    NewTxt.Layer = BlkRef.Layer
                    MdlSpc.AppendEntity(NewTxt)
                    ActTrn.AddNewlyCreatedDBObject(NewTxt, True)
                    EntCnt += 1
                Next
                ' The source point is deleted only after its pieces and texts have been added to
                ' model space.
                Points.Delete(SurPnt.ObjectId)
            Next
            ActTrn.Commit()
            ' The count covers both the exploded pieces and the texts made from attributes. For
            ' example, 2 points, each giving 3 pieces and 2 visible attributes, report 10 objects.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Exploded " & PntLst.Count & " Points into " & EntCnt & " Objects", True)
        End Using

    End Sub

    ''' <summary>Put survey points on layers named by a prefix and the first word of their descriptions</summary>
    Public Sub ConvertLayers()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = Points.SelectPoints("DS> Select Points ...")
            If PntLst.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Points Selected !", True)
                Exit Sub
            End If
            Dim PfxOpt As New PromptStringOptions(vbCrLf & "DS> Layer Prefix:")
            ' The last prefix used is offered as the default, or PNT_ when none has been saved.
            PfxOpt.DefaultValue = CStr(GenRegistry.RegGetValue("TaltaZa", "PntCnvLay", "LayPfx", "PNT_"))
            PfxOpt.UseDefaultValue = True
            Dim PfxRes As PromptResult = SupExtEditor.ActEdt.GetString(PfxOpt)
            If PfxRes.Status <> PromptStatus.OK Then Exit Sub
            ' The prefix is saved as soon as the prompt succeeds, before any point is changed.
            GenRegistry.RegPutValue("TaltaZa", "PntCnvLay", "LayPfx", PfxRes.StringResult)

            Dim LayLst As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each SurPnt As SurveyPoint In PntLst
                ' * Points without a description go to the prefix's NODESC layer
                Dim DesWrd As String = SurPnt.RawDescription.Trim.Split(" "c)(0).ToUpper
                Dim LayNam As String = PfxRes.StringResult & If(DesWrd = "", "NODESC", DesWrd)
                ' Characters from this set are replaced by underscores. For example, a code A/B
                ' with prefix PNT_ becomes PNT_A_B. The prefix passes through the same
                ' replacement.
                For Each BadChr As Char In "<>/\"":;?*|,=`"
                    LayNam = LayNam.Replace(BadChr, "_"c)
                Next
                ' LayerAdd runs once per point, so points with the same code pass the same layer
                ' name to it repeatedly.
                SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, LayNam, -1)
                ' This set is used only for the closing report. It compares case-insensitively, so
                ' names differing only in case count once.
                LayLst.Add(LayNam)
                Dim BlkRef As BlockReference = SurPnt.ObjectId.GetObject(OpenMode.ForWrite)
                BlkRef.Layer = LayNam
                ' Attribute references carry their own layers, so they are moved along with the
                ' block. Without this the labels would stay on the old layer.
                For Each AtrOid As ObjectId In BlkRef.AttributeCollection
                    CType(AtrOid.GetObject(OpenMode.ForWrite), AttributeReference).Layer = LayNam
                Next
            Next
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & PntLst.Count & " Points on " & LayLst.Count & " Layers: " &
                                    String.Join(",", LayLst.OrderBy(Function(LayNam) LayNam)), True)
        End Using

    End Sub

    ''' <summary>Add survey points at the arrow ends of leaders, described by their texts</summary>
    Public Sub ConvertLeaders()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Leaders ...")
        ' The filter restricts selection to classic leaders and multileaders by their DXF type
        ' names. The loop below therefore meets only Leader or MLeader objects.
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "LEADER,MULTILEADER")})
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        ' A cancelled or empty selection ends the command before any transaction is opened.
        If SelRes.Status <> PromptStatus.OK Then Exit Sub

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim LocLst As New List(Of Point3d), DesLst As New List(Of String), OidLst As New List(Of ObjectId)
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                If TypeOf CurEnt Is Leader Then
                    ' A leader without vertices has no arrow end, so it is skipped and contributes
                    ' nothing to any of the three lists.
                    If CType(CurEnt, Leader).NumVertices = 0 Then Continue For
                    LocLst.Add(CType(CurEnt, Leader).VertexAt(0))
                Else
                    LocLst.Add(CType(CurEnt, MLeader).GetFirstVertex(0))
                End If
                ' * The first line of the leader's text describes the point
                DesLst.Add(SupExtEntity.GetText(CurEnt, False).Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault)
                ' The location, description and id lists grow together, so index i refers to the
                ' same leader in all three.
                OidLst.Add(EntOid)
            Next
            ' This is reached only when every selected leader was skipped for having no vertices.
            If LocLst.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Leaders Selected !", True)
                Exit Sub
            End If
            ' A leader with no non-empty text line yields Nothing from FirstOrDefault; it is
            ' passed on as an empty description. When AddNew returns no points, the command ends
            ' before erasing or committing.
            If AddNew(LocLst, "", False, DesLst.Select(Function(DesStr) If(DesStr, "")).ToList).Count = 0 Then Exit Sub
            ' Only leaders that produced a location are in OidLst, so skipped leaders are never
            ' erased.
            If AskErase("CnvLeaEra") Then SupExtDatabase.ObjectErase(SupExtDatabase.ActDbs, OidLst)
            ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>Add survey points at nodes (DBPoints)</summary>
    Public Sub ConvertNodes()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Nodes ...")
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "POINT")})
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim OidLst As List(Of ObjectId) = SelRes.Value.GetObjectIds.ToList
            ' The POINT filter guarantees every selected object is a DBPoint, so the cast here
            ' does not need a type test.
            Dim LocLst As List(Of Point3d) = OidLst.Select(Function(EntOid) CType(EntOid.GetObject(OpenMode.ForRead), DBPoint).Position).ToList
            ' AddNew receives the node positions in selection order. If it returns nothing, the
            ' nodes are left untouched and nothing is committed.
            If AddNew(LocLst, "NOD", False).Count = 0 Then Exit Sub
            If AskErase("CnvNodEra") Then SupExtDatabase.ObjectErase(SupExtDatabase.ActDbs, OidLst)
            ActTrn.Commit()
        End Using

    End Sub

#End Region

#Region "Draw"

    ''' <summary>Draw linework through points given by a number list with ranges (Points.RangeString style)</summary>
    Public Sub DrawLinear()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim RngOpt As New PromptStringOptions(vbCrLf & "DS> Point Numbers (e.g. 1-5,7):")
        RngOpt.DefaultValue = CStr(GenRegistry.RegGetValue("TaltaZa", "PntDrwLin", "PntRng", ""))
        ' The saved range is offered as the default only when it passes IsValid.
        RngOpt.UseDefaultValue = GenStrings.IsValid(RngOpt.DefaultValue)
        Dim RngRes As PromptResult = SupExtEditor.ActEdt.GetString(RngOpt)
        If RngRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(RngRes.StringResult) Then Exit Sub
        ' The range is saved before any point is looked up, so a range that finds nothing is still
        ' remembered.
        GenRegistry.RegPutValue("TaltaZa", "PntDrwLin", "PntRng", RngRes.StringResult)

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntDic As New Dictionary(Of String, SurveyPoint)(StringComparer.OrdinalIgnoreCase)
            For Each SurPnt As SurveyPoint In Points.GetAll
                ' Lookup is by number, ignoring case. When two points share a number, the first
                ' one returned by GetAll is used.
                If Not PntDic.ContainsKey(SurPnt.Point) Then PntDic.Add(SurPnt.Point, SurPnt)
            Next
            Dim LocLst As New List(Of Point3d), MisLst As New List(Of String), UseLst As New List(Of String)
            ' The line follows the order of the names that RangeNames returns, not the order of
            ' the points in the drawing. A name listed twice is visited twice.
            For Each PntNam As String In RangeNames(RngRes.StringResult)
                If PntDic.ContainsKey(PntNam) Then
                    LocLst.Add(PntDic(PntNam).Location)
                    UseLst.Add(PntNam)
                Else
                    MisLst.Add(PntNam)
                End If
            Next
            ' Missing numbers are reported, but the line is still drawn through the points that
            ' were found.
            If MisLst.Count > 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points Not Found: " & Points.RangeString(MisLst), True)
            If LocLst.Count < 2 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> At Least Two Points Needed !", True)
                Exit Sub
            End If
            ' An empty keyword ends the command without drawing.
            Dim DrwTyp As String = AskKeyword("Draw As", {"Polyline", "3dpoly"}, "DrwTyp")
            If DrwTyp = "" Then Exit Sub
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            ' A 3D polyline keeps each point's own elevation. A lightweight polyline is flat, with
            ' a single elevation for the whole outline.
            If DrwTyp = "3dpoly" Then
                SupExtBlockRec.Add3dPolyline(MdlSpc, LocLst)
            Else
                SupExtBlockRec.AddLwPolyline(MdlSpc, LocLst, Nothing)
            End If
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Drew Linework Through " & LocLst.Count & " Points: " & Points.RangeString(UseLst), True)
        End Using

    End Sub

    ''' <summary>Draw the shrink-wrapped outline around points: no outline edge longer than a limit</summary>
    Public Sub Shrink()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = Points.SelectPoints("DS> Select Points to Wrap ...")
            ' Fewer than three points cannot enclose an area, so no outline is attempted.
            If PntLst.Count < 3 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> At Least Three Points Needed !", True)
                Exit Sub
            End If
            ' A NaN result from AskDistance is treated as a cancel. The first default is 50.
            Dim EdgMax As Double = AskDistance("Maximum Edge Length", "WrpEdg", 50.0)
            If Double.IsNaN(EdgMax) Then Exit Sub
            ' WrapPoints returns a list of vertex lists, one per outline, so a single selection
            ' can yield several separate outlines.
            Dim PlyLst As List(Of List(Of Point3d)) = ComSupport.WrapPoints(PntLst.Select(Function(SurPnt) SurPnt.Location).ToList, EdgMax)
            If PlyLst.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Outline Within the Edge Length !", True)
                Exit Sub
            End If
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            For Each PlyPnt As List(Of Point3d) In PlyLst
                ' Each outline is closed, so its last vertex joins back to its first without
                ' repeating it.
                SupExtBlockRec.AddLwPolyline(MdlSpc, PlyPnt, Nothing).Closed = True
            Next
            ActTrn.Commit()
            ' The vertex total is the sum over all outlines. For example, outlines of 5 and 4
            ' vertices report 2 outlines and 9 vertices.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Wrapped " & PntLst.Count & " Points: " & PlyLst.Count & " Outline(s), " &
                                    PlyLst.Sum(Function(PlyPnt) PlyPnt.Count) & " Vertices", True)
        End Using

    End Sub

#End Region

End Module
