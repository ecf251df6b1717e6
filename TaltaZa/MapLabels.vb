' Adds map annotations to the active drawing: coordinate blocks, curve and line segment labels,
' direct-distance and slope labels, aligned offset dimensions, leaders, figure area labels, and
' numbered line/curve tags with their tables. Each public Sub prompts through SupExtEditor.ActEdt
' and works in a transaction on SupExtDatabase.ActDbs. Commands that insert label blocks go on
' only when SupExtBlockRec.LoadFromPath returns True for the block they use. The private Add*
' helpers create the entities inside the caller's top transaction, so they work only while a
' transaction is open. They mark what they create with "DSMW_UPDATE" XData holding an update code
' (FU1, CL1, DD1, SL1, CT1/LT1, FL1) and sometimes a linked handle; several commands then pass the
' new ids to AppCommand.ObjectUpdate after committing, and tag numbering is shared through
' LastTagValue.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Stateless command module: apart from the AttTag constant, every value lives in locals, so each
''' command reads its settings afresh from MapDefault, system variables and the drawing.
''' </summary>
Public Module MapLabels

    ''' <summary>
    ''' Tag attribute name used to read and write tag numbers on LabTagBlk inserts; it must stay
    ''' upper-case because AddTagLab compares it against aRef.Tag.ToUpper.
    ''' </summary>
    Private Const AttTag As String = "TAGATT"                ' Tag Attribute

    ''' <summary>
    ''' Inserts LabCrdBlk at each picked point until the user presses Enter or cancels, then sends
    ''' all the new references to AppCommand.ObjectUpdate in one call.
    ''' </summary>
    Public Sub CoordBlock()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Add a Coordinate Point Block
        If SupExtBlockRec.LoadFromPath(path:=MapDefault.GenDatFol, blkNam:="LabCrdBlk") Then
            ' Collects the ids of every reference committed in this run so the update step after
            ' the loop handles them together instead of once per pick.
            Dim RefOids As New List(Of ObjectId)
            ' Each pass inserts one block in its own transaction, so a cancel on a later pick does
            ' not undo blocks already placed.
            Do

                ' Select Point
                Dim ppo As New PromptPointOptions(message:=vbCrLf & "DS> Coordinate Point:")
                ' AllowNone lets an empty Enter end the loop: any status other than OK falls
                ' through to Exit Do.
                ppo.AllowNone = True
                Dim ppr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)

                ' Process PickSet
                If ppr.Status = PromptStatus.OK Then

                    ' Start transaction (in new code block for using statement object disposal)...
                    Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                        ' Initialize
                        Dim mSpa As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)  ' Get ModelSpace
                        ' The block table and definition are opened only for reading; the
                        ' definition is walked below for its attribute definitions.
                        Dim bTbl As BlockTable = SupExtDatabase.ActDbs.BlockTableId.GetObject(mode:=OpenMode.ForRead)
                        Dim bTrc As BlockTableRecord = bTbl.Item(name:="LabCrdBlk").GetObject(mode:=OpenMode.ForRead, openErased:=False)
                        ' Inserted at the picked point, then scaled uniformly by the drawing's
                        ' TEXTSIZE so the block is sized in text units; with TEXTSIZE 2.5 all
                        ' three scale factors are 2.5.
                        Dim bRef As New BlockReference(position:=ppr.Value, blockId:=bTbl.Item(name:="LabCrdBlk"))
                        bRef.SetDatabaseDefaults()
                        bRef.ScaleFactors = New Scale3d(SupExtDatabase.ActDbs.Textsize, SupExtDatabase.ActDbs.Textsize, SupExtDatabase.ActDbs.Textsize)
                        ' The reference must be database-resident before its attribute references
                        ' can be appended and before its ObjectId is valid for the field update
                        ' and XData below.
                        mSpa.AppendEntity(bRef)
                        tr.AddNewlyCreatedDBObject(bRef, True)

                        'Process All Attributes For Block (Create References)...
                        If bTrc.HasAttributeDefinitions Then
                            ' One AttributeReference is made per AttributeDefinition in the
                            ' definition; other entities in the block are skipped by the TypeOf
                            ' test.
                            For Each Oid As ObjectId In bTrc
                                Dim ent As Entity = tr.GetObject(Oid, OpenMode.ForWrite)
                                If TypeOf ent Is AttributeDefinition Then
                                    Dim aDef As AttributeDefinition = ent
                                    Using aRef As New AttributeReference
                                        aRef.SetDatabaseDefaults()
                                        ' Taking the reference's BlockTransform places the
                                        ' attribute with the same position, rotation and scale as
                                        ' the inserted block.
                                        aRef.SetAttributeFromBlock(aDef, bRef.BlockTransform)
                                        bRef.AttributeCollection.AppendAttribute(aRef)
                                        tr.AddNewlyCreatedDBObject(aRef, True)
                                        If aDef.HasFields Then
                                            ' Only attributes whose definition carries fields get
                                            ' the field refresh, and it needs bRef.ObjectId, which
                                            ' exists only after AppendEntity.
                                            SupExtAttributeRef.FieldUpdate(aRef, bRef.ObjectId)
                                        End If
                                    End Using
                                End If
                            Next
                        End If

                        ' Register application AppName "DSMW_UPDATE" XData
                        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")

                        ' Attach XData
                        Dim rb As New ResultBuffer
                        ' XData layout: group 1001 names the registered application (registered
                        ' just above), group 1000 holds the update code FU1 that tags this block
                        ' for later updates.
                        rb.Add(New TypedValue(1001, "DSMW_UPDATE"))
                        rb.Add(New TypedValue(1000, "FU1"))
                        ' Assigning XData for an application replaces any earlier data this entity
                        ' held for "DSMW_UPDATE".
                        bRef.XData = rb

                        ' Write new Entity
                        RefOids.Add(bRef.ObjectId)

                        ' End Using Transaction
                        tr.Commit()
                    End Using

                Else
                    ' Leaving the loop here still reaches the update call below, so blocks placed
                    ' before the cancel are updated.
                    Exit Do
                End If
            Loop
            ' Skipped when no point was placed, so the update is never called with an empty list.
            If RefOids.Count > 0 Then AppCommand.ObjectUpdate(RefOids)
        End If

    End Sub

    ''' <summary>
    ''' Labels one curve segment per pick: it derives the start, end and a label point on the arc
    ''' from object snaps, then inserts LabCrvBlk through AddCrvSeg, repeating until a pick fails.
    ''' </summary>
    Public Sub CrvLabOne()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' 1 Pick:

        ' Add a Curve Segment Tag Label
        If SupExtBlockRec.LoadFromPath(path:=MapDefault.GenDatFol, blkNam:="LabCrvBlk") Then
            ' Each curve is labelled in its own transaction and updated right away, so labels
            ' already placed survive a later cancel.
            Do

                ' Select Curve
                Dim peo As New PromptEntityOptions(message:=vbLf & "DS> Select Curve Segment:")
                ' Shown when the user picks something the prompt rejects.
                peo.SetRejectMessage(message:=vbLf & "DS> Selection Error !")
                ' Any non-OK status, including cancel or an empty pick, ends the loop on the next
                ' line.
                Dim per As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(peo)

                ' Loop, Add Next
                If per.Status <> PromptStatus.OK Then Exit Do

                ' Initialize
                Dim CrvOid As ObjectId = ObjectId.Null
                ' Start of the curve is not snapped; it is rebuilt below by mirroring the end
                ' point about the arc midpoint.
                Dim BegPnt As Point3d = Point3d.Origin
                Dim EndPnt As Point3d
                Dim MidPnt As Point3d

                ' Do getosnaps ...
                Dim pikPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, per.PickedPoint, osnSuf:="_nea", bKillPick:=True)
                ' Center snap from the point on the curve supplies the arc center used for every
                ' angle and radius below.
                Dim cenPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, pikPnt, osnSuf:="_cen", bKillPick:=True)
                ' Midpoint and end snaps are both taken from the on-curve point, so the end found
                ' is the one the snap resolves from that point.
                MidPnt = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, pikPnt, osnSuf:="_mid", bKillPick:=True)
                EndPnt = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, pikPnt, osnSuf:="_end", bKillPick:=True)

                ' Get curve angles
                Dim CrvDlt As Double = ExtMath.AngleInt(cenPnt, MidPnt, EndPnt)
                ' Adding 360 keeps the azimuth positive after CrvDlt is subtracted; a midpoint
                ' azimuth of 10 becomes 370, and 370 − 30 gives 340, the same direction as −20.
                Dim BegAzi As Double = ExtMath.Azimuth(cenPnt, MidPnt) + 360
                ' Computed with the same +360 offset but not used below; the start point rests
                ' only on the midpoint azimuth and CrvDlt.
                Dim EndAzi As Double = ExtMath.Azimuth(cenPnt, EndPnt) + 360

                ' Clockwise?
                If SupExtPoint3d.Clockwise(New List(Of Point3d)({MidPnt, EndPnt, cenPnt})) Then
                    ' The start lies CrvDlt on the far side of the midpoint from the end, at the
                    ' arc radius (center to midpoint), which mirrors the end point about the
                    ' midpoint along the arc.
                    BegPnt = ExtMath.PntPolar(cenPnt, BegAzi - CrvDlt, ExtMath.Distance(cenPnt, MidPnt, False), Double.MinValue)

                Else
                    ' Counter-clockwise case: the angle is stepped the other way so the start
                    ' still lands opposite the end.
                    BegPnt = ExtMath.PntPolar(cenPnt, BegAzi + CrvDlt, ExtMath.Distance(cenPnt, MidPnt, False), Double.MinValue)

                End If

                ' Process Transaction
                Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    ' AddCrvSeg uses the top transaction, so it must be called inside this Using
                    ' block; the picked on-curve point becomes the label position.
                    CrvOid = AddCrvSeg(SupExtDatabase.ActDbs.Textsize, BegPnt, EndPnt, pikPnt)
                    ' Committing before ObjectUpdate makes the new reference part of the drawing
                    ' when the update step reads it.
                    tr.Commit()
                End Using

                ' Update
                AppCommand.ObjectUpdate(SupExtObjectId.ToList(CrvOid))

            Loop

        End If

    End Sub

    ''' <summary>
    ''' Labels a curve from three picks (start, end, label point) with endpoint/midpoint snapping,
    ''' repeating until a prompt is cancelled, and then puts OSMODE back.
    ''' </summary>
    Public Sub CrvLabPik()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' 3 Picks:
        ' Start, End, Label

        ' Add a Curve Segment Tag Label
        If SupExtBlockRec.LoadFromPath(path:=MapDefault.GenDatFol, blkNam:="LabCrvBlk") Then
            ' The user's OSMODE is saved first so it can be restored after the loop.
            Dim RsvOsm As Short = Application.GetSystemVariable("OSMODE")
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap set to EndPoint, MidPoint ...", True)
            ' OSMODE 3 is endpoint (1) plus midpoint (2), matching the message echoed just before.
            Application.SetSystemVariable(name:="OSMODE", value:=3)
            ' Every Exit Do inside leaves the loop and reaches the OSMODE restore below.
            Do

                ' Get Label Start
                Dim ppo As New PromptPointOptions(message:=vbCrLf & "DS> Starting Point:")
                ' Start point: a cancel here ends the command.
                Dim ppr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
                ' Each of the three prompts ends the loop on anything but OK, so a partly entered
                ' label creates nothing.
                If ppr.Status <> PromptStatus.OK Then Exit Do

                ' Get Label End
                ppo = New PromptPointOptions(message:=vbCrLf & "DS> Ending Point:")
                ' End point, taken with the same snap setting as the start.
                Dim prr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
                If prr.Status <> PromptStatus.OK Then Exit Do

                ' Get Label Lab
                ppo = New PromptPointOptions(message:=vbCrLf & "DS> Label Point (On Curve):")
                ' The label point is passed to AddCrvSeg as-is; the prompt asks for it on the
                ' curve but nothing here checks that.
                Dim crr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
                If crr.Status <> PromptStatus.OK Then Exit Do

                ' Initialize
                Dim CrvOid As ObjectId = ObjectId.Null

                ' Process Transaction
                Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    ' Start and end are passed in pick order, and AddCrvSeg derives the angle and
                    ' distance of the dynamic block from them.
                    CrvOid = AddCrvSeg(SupExtDatabase.ActDbs.Textsize, ppr.Value, prr.Value, crr.Value)
                    tr.Commit()
                End Using

                ' Update
                AppCommand.ObjectUpdate(SupExtObjectId.ToList(CrvOid))

            Loop
            ' Restores the snap mode saved before the loop.
            Application.SetSystemVariable(name:="OSMODE", value:=RsvOsm)

        End If

    End Sub

    ''' <summary>
    ''' Puts an aligned dimension on every segment of each selected linear figure, using a
    ''' "MapFigDis" style that it creates on first use.
    ''' </summary>
    Public Sub DimFigureDist()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Process
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

        ' Define Selection Filter
        Dim sFil As SelectionFilter
        ' The filter limits the selection to the curve types whose vertices SupExtEntity.Points is
        ' asked to read below.
        Dim BlkFil As New List(Of TypedValue)
        ' DxfCode.Start (group 0) is the entity type; the comma-separated list accepts any of
        ' these types.
        BlkFil.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        sFil = New SelectionFilter(BlkFil.ToArray)

        ' Get selection
        Dim AllSel As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFil)
        ' A cancelled or empty selection skips everything, including the style creation.
        If AllSel.Status = PromptStatus.OK Then

            ' Start transaction (in new code block for using statement object disposal)
            Using Tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                ' Initialize
                Dim DimOid As ObjectId = SupExtDatabase.ActDbs.TextStyleTableId

                ' Get DimStyles
                Dim UseScl As Double = Application.GetSystemVariable("DIMSCALE")
                ' Opened for reading and upgraded only when the style has to be added.
                Dim dTbl As DimStyleTable = Tr.GetObject(SupExtDatabase.ActDbs.DimStyleTableId, OpenMode.ForRead)
                ' The style is built once per drawing; later runs reuse it as it stands, even if
                ' DIMSCALE has changed since.
                If Not dTbl.Has(name:="MapFigDis") Then
                    ' No arrows (Dimasz 0), no center mark, one decimal place, both dimension-line
                    ' halves and both extension lines suppressed, text above the line (Dimtad 1)
                    ' and free to move (Dimtmove 2), so only the distance text shows.
                    Using ObjRec As New DimStyleTableRecord
                        ObjRec.Name = "MapFigDis"
                        ObjRec.Dimasz = 0.0
                        ObjRec.Dimcen = 0.0
                        ObjRec.Dimdec = 1
                        ObjRec.Dimsd1 = True
                        ObjRec.Dimsd2 = True
                        ObjRec.Dimse1 = True
                        ObjRec.Dimse2 = True
                        ObjRec.Dimtad = 1
                        ObjRec.Dimtmove = 2
                        ' The style's scale is copied from DIMSCALE when the style is created.
                        ObjRec.Dimscale = UseScl
                        ObjRec.Dimtih = False
                        ObjRec.Dimtoh = False
                        ' The table has to be open for write to take a new record.
                        dTbl.UpgradeOpen()
                        dTbl.Add(ObjRec)
                        Tr.AddNewlyCreatedDBObject(ObjRec, True)
                    End Using
                End If

                ' Checked again so the new or existing style's id goes into DimOid in one place.
                If dTbl.Has("MapFigDis") Then
                    Dim dStyl As DimStyleTableRecord = Tr.GetObject(dTbl.Item("MapFigDis"), OpenMode.ForRead)
                    DimOid = dStyl.ObjectId
                End If

                ' Open current space
                Dim sSpace As BlockTableRecord = Tr.GetObject(SupExtDatabase.ActDbs.CurrentSpaceId, OpenMode.ForWrite)

                ' Loop PickSet
                For Each objOid As ObjectId In AllSel.Value.GetObjectIds

                    ' Read Entity
                    Dim BldEnt As Entity = objOid.GetObject(OpenMode.ForRead)

                    ' Get noded figure vertices
                    Dim FigLst As List(Of Point3d) = SupExtEntity.Points(BldEnt, New PointParms(MaxDist:=-1))
                    ' The winding flag is computed but not used by the dimension loop below.
                    Dim Clockwise As Boolean = SupExtPoint3d.Clockwise(FigLst)

                    ' Draw a dim line between every vertex in the build list
                    If FigLst.Count > 1 Then
                        ' n vertices give n − 1 dimensions, one per consecutive pair; a
                        ' four-vertex figure gets three, and a figure with fewer than two points
                        ' gets none.
                        For a As Integer = 0 To FigLst.Count - 2
                            Using dimDia As New AlignedDimension
                                dimDia.SetDatabaseDefaults(SupExtDatabase.ActDbs)
                                dimDia.XLine1Point = FigLst(a + 0)
                                dimDia.XLine2Point = FigLst(a + 1)
                                ' The dimension line goes through the segment midpoint, so it lies
                                ' on the segment with zero offset.
                                dimDia.DimLinePoint = SupExtPoint3d.HalfWayTo(FigLst(a + 0), FigLst(a + 1))
                                ' Applies the MapFigDis style found or created above.
                                dimDia.DimensionStyle = DimOid
                                sSpace.AppendEntity(dimDia)
                                Tr.AddNewlyCreatedDBObject(dimDia, True)
                            End Using
                        Next
                    End If
                Next

                ' Save new objects to DWG
                Tr.Commit()
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Draws aligned dimensions from each vertex of selected figures to the perpendicular foot on
    ''' each segment of a picked target object, skipping offsets whose line crosses the figure.
    ''' </summary>
    Public Sub DimPerpOffsets()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Create New Dimension Style For Offsets

        ' Check For Dimension Style "MapPerOfs"
        Dim dList As List(Of String) = SupExtDatabase.DimStyleList(bAllDbs:=False)
        ' The "MapPerOfs" style is created once; the lookup later in this method assumes it
        ' exists, which this block makes sure of.
        If Not dList.Contains("MapPerOfs") Then

            ' Initialize Transaction
            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                ' Get the dimension table
                Dim dTbl As DimStyleTable
                ' Opened for write at once because this branch always adds a record.
                dTbl = tr.GetObject(SupExtDatabase.ActDbs.DimStyleTableId, OpenMode.ForWrite)

                ' Create a our new dimension style
                Using newDimStyle As New DimStyleTableRecord
                    newDimStyle.Name = "MapPerOfs"
                    newDimStyle.Dimcen = 0.0
                    newDimStyle.Dimdec = 1
                    newDimStyle.Dimse1 = True
                    newDimStyle.Dimse2 = True
                    newDimStyle.Dimtmove = 2
                    ' Unlike the other styles here, this one keeps default arrowheads and
                    ' dimension lines; it only drops the center mark and extension lines.
                    newDimStyle.Dimscale = Application.GetSystemVariable("DIMSCALE")
                    newDimStyle.Dimtih = False
                    newDimStyle.Dimtoh = False

                    ' Add the new symbol table record and the transaction
                    dTbl.Add(newDimStyle)
                    tr.AddNewlyCreatedDBObject(newDimStyle, True)
                End Using

                ' Commit the changes
                tr.Commit()
            End Using

        End If

        ' Get Object to project to
        Dim proObj As PromptEntityOptions = New PromptEntityOptions(vbLf & "DS> Select Target Object:")
        ' Shown when the picked object is rejected by the prompt.
        proObj.SetRejectMessage(vbLf & "DS> Selection Error !")
        ' The target is picked before the figures, and its vertices define the segments every
        ' offset is projected onto.
        Dim perRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(proObj)

        ' Process selection
        If perRes.Status = PromptStatus.OK Then

            ' Initialize Transaction
            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                ' Initialize
                Dim mSpa As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

                ' Read target Entity
                Dim BldEnt As Entity = perRes.ObjectId.GetObject(OpenMode.ForRead)

                ' Get noded figure vertices
                Dim PutLst As List(Of Point3d) = SupExtEntity.Points(BldEnt, New PointParms(MaxDist:=-1))
                ' At least two vertices are needed to form a segment; otherwise the method reports
                ' that it cannot project and still commits the empty transaction.
                If PutLst.Count > 1 Then

                    ' The figures are chosen only after a usable target, so a bad target never
                    ' reaches this prompt.
                    SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Objects to Project ...")

                    ' Define Selection Filter
                    Dim BlkFil As New List(Of TypedValue)
                    BlkFil.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
                    Dim sFil As New SelectionFilter(BlkFil.ToArray)

                    ' Set Selection
                    Dim AllSel As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFil)

                    ' Loop Selected Objects (Figures)
                    If AllSel.Status = PromptStatus.OK Then
                        ' Every figure is processed against every target segment, so the work
                        ' grows as figures × target segments × figure vertices.
                        For Each objOid As ObjectId In AllSel.Value.GetObjectIds

                            ' Read figure Entity
                            Dim FigEnt As Entity = objOid.GetObject(OpenMode.ForRead)

                            ' Get noded figure vertices
                            Dim FigLst As List(Of Point3d) = SupExtEntity.Points(FigEnt, New PointParms(MaxDist:=-1))

                            ' Loop Through Each Vertex
                            For PutNdx As Integer = 0 To PutLst.Count - 2
                                ' Consecutive vertex pairs of the target form its segments; a
                                ' target with three vertices gives two segments.
                                Dim PutPnt As Point3d = PutLst(PutNdx + 0)
                                ' The next vertex closes the current target segment, so the loop
                                ' bound of Count − 2 stops at the last pair.
                                Dim NxtPnt As Point3d = PutLst(PutNdx + 1)

                                ' For each target segment, project offset from all figure vertices...
                                For Each FigPnt As Point3d In FigLst
                                    ' ProPnt is the point ExtMath.PntPerpendicular gives for the
                                    ' figure vertex on the line through the target segment, and it
                                    ' becomes the far end of the offset dimension.
                                    Dim ProPnt As Point3d = ExtMath.PntPerpendicular(PutPnt, NxtPnt, FigPnt)

                                    ' Skip the offset if the perpendicular crosses the figure itself
                                    Dim CrsFlg As Boolean = False
                                    ' With two or fewer vertices the figure has at most one
                                    ' segment and the crossing test is skipped.
                                    If FigLst.Count > 2 Then
                                        ' The offset line from the vertex to its foot is tested
                                        ' against each figure segment and rejected on the first
                                        ' one where PntIntDirDir returns 1.
                                        For a As Integer = 0 To FigLst.Count - 2
                                            ' Only the return value is used; Nothing is passed for
                                            ' the intersection point output.
                                            If ExtMath.PntIntDirDir(FigPnt, ProPnt, FigLst(a + 0), FigLst(a + 1), Nothing) = 1 Then
                                                CrsFlg = True
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    ' Continue...
                                    If Not CrsFlg Then

                                        ' Add Dimension to ModelSpace
                                        Dim dTbl As DimStyleTable = Tr.GetObject(SupExtDatabase.ActDbs.DimStyleTableId, OpenMode.ForRead)
                                        ' Built from the vertex and its foot with the dimension
                                        ' line at their midpoint, so it runs along the offset
                                        ' itself; the style passed here is replaced just below.
                                        Using DimAli As New AlignedDimension(FigPnt, ProPnt,
                                                                             SupExtPoint3d.HalfWayTo(FigPnt, ProPnt),
                                                                             "", SupExtDatabase.ActDbs.Dimstyle)
                                            ' Database defaults are applied after construction and
                                            ' before the MapPerOfs style is set, so the style
                                            ' assignment below wins.
                                            DimAli.SetDatabaseDefaults()

                                            ' Select DimStyle
                                            Dim dPro As DimStyleTableRecord = Tr.GetObject(dTbl.Item("MapPerOfs"), OpenMode.ForRead)
                                            ' Assigns the MapPerOfs style id looked up on the line
                                            ' above.
                                            DimAli.DimensionStyle = dPro.ObjectId
                                            mSpa.AppendEntity(DimAli)
                                            Tr.AddNewlyCreatedDBObject(DimAli, True)
                                        End Using
                                    End If
                                Next
                            Next
                        Next
                    End If

                Else
                    ' Reached when the target gives fewer than two vertices, for example a single
                    ' point.
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Can't Project To Nodal Objects !!!", True)
                End If

                ' Attempt Commit
                Tr.Commit()
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Labels one straight segment per pick with the direct-distance block, deriving both ends from
    ''' object snaps, until a pick fails.
    ''' </summary>
    Public Sub DirDisOne()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Add a Direct Distance Segment Tag Label
        If SupExtBlockRec.LoadFromPath(path:=MapDefault.GenDatFol, blkNam:=MapDefault.LblLinBlk) Then
            ' Each segment gets its own transaction and update, so earlier labels stay if a later
            ' pick is cancelled.
            Do

                ' Select Linear
                Dim peo As New PromptEntityOptions(message:=vbLf & "DS> Select Linear Segment:")
                peo.SetRejectMessage(message:=vbLf & "DS> Selection Error !")
                ' An empty Enter gives a non-OK status and ends the loop.
                peo.AllowNone = True
                Dim per As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(peo)

                ' Loop, Add Next
                If per.Status <> PromptStatus.OK Then Exit Do

                ' Initialize
                Dim CrvOid As ObjectId = ObjectId.Null
                ' The start is not snapped; it is computed from the end and midpoint.
                Dim BegPnt As Point3d
                Dim EndPnt As Point3d

                ' Do getosnaps ...
                Dim pikPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, per.PickedPoint, osnSuf:="_nea", bKillPick:=True)
                ' Midpoint and end are both snapped from the on-segment point, so they belong to
                ' the segment under the pick.
                Dim MidPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, pikPnt, osnSuf:="_mid", bKillPick:=True)
                ' The end is whichever endpoint the snap resolves from the picked point, which
                ' fixes the direction of the label.
                EndPnt = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, pikPnt, osnSuf:="_end", bKillPick:=True)

                ' Get Label Direction
                BegPnt = ExtMath.PntPolar(EndPnt, ExtMath.Azimuth(EndPnt, MidPnt), ExtMath.Distance(EndPnt, MidPnt, False) * 2, Double.MinValue)

                ' Process Transaction
                Using Tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    ' AddLinSeg must run inside this transaction; MapDefault.LblTxtOri decides
                    ' whether attribute text is reoriented.
                    CrvOid = AddLinSeg(SupExtDatabase.ActDbs.Textsize, BegPnt, EndPnt, MapDefault.LblTxtOri)
                    Tr.Commit()
                End Using

                ' Update
                AppCommand.ObjectUpdate(SupExtObjectId.ToList(CrvOid))

            Loop

        End If

    End Sub

    ''' <summary>
    ''' Labels straight segments from two picked points with node/endpoint snapping, repeating until
    ''' a prompt fails, then restores OSMODE.
    ''' </summary>
    Public Sub DirDisTwo()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Add a Direct Distance Segment Tag Label
        If SupExtBlockRec.LoadFromPath(path:=MapDefault.GenDatFol, blkNam:=MapDefault.LblLinBlk) Then
            ' The current OSMODE is saved so it can be restored after the loop.
            Dim RsvOsm As Short = Application.GetSystemVariable("OSMODE")
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap set to Node, EndPoint ...", True)
            ' OSMODE 9 is endpoint (1) plus node (8), as the echoed message says.
            Application.SetSystemVariable(name:="OSMODE", value:=9)
            Do

                ' Get Label Start
                Dim ppo As New PromptPointOptions(message:=vbCrLf & "DS> Starting Point:")
                ' AllowNone lets Enter end the command at the start prompt.
                ppo.AllowNone = True
                Dim ppr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
                If ppr.Status <> PromptStatus.OK Then Exit Do

                ' Get Label End
                ppo = New PromptPointOptions(message:=vbCrLf & "DS> Ending Point:")
                ppo.AllowNone = True
                Dim prr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
                If prr.Status <> PromptStatus.OK Then Exit Do

                ' Initialize
                Dim CrvOid As ObjectId = ObjectId.Null

                ' Process Transaction
                Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    ' The picked points are passed in pick order, so the first pick is where the
                    ' label runs from.
                    CrvOid = AddLinSeg(SupExtDatabase.ActDbs.Textsize, ppr.Value, prr.Value, MapDefault.LblTxtOri)
                    tr.Commit()
                End Using

                ' Update
                AppCommand.ObjectUpdate(SupExtObjectId.ToList(CrvOid))

            Loop
            ' Reached after every Exit Do in the loop, so the saved snap mode is put back.
            Application.SetSystemVariable(name:="OSMODE", value:=RsvOsm)

        End If

    End Sub

    ''' <summary>
    ''' Draws a two-point leader with an MText annotation, snapping the first point by the mode
    ''' UpdCod selects, and tags the leader with UpdCod in XData.
    ''' </summary>
    Public Sub LeaderTools(UpdCod As String)

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        ' For any UpdCod other than LC1 or LS1 these stay empty and 0, so snapping is off and the
        ' message shows no mode name.
        Dim OsnStr As String = ""
        Dim OsnVal As Integer = 0

        ' Configure Osnap
        If UpdCod = "LC1" Then
            ' LC1 snaps the start to endpoints (OSMODE 1).
            OsnStr = "EndPoint"
            OsnVal = 1
        ElseIf UpdCod = "LS1" Then
            OsnStr = "Nearest"
            ' LS1 snaps the start to the nearest point on an object (OSMODE 512).
            OsnVal = 512
        End If
        ' Saved before any change so the restore at the end of the method puts it back whether or
        ' not points were picked.
        Dim RsvOsm As Integer = Application.GetSystemVariable("OSMODE")
        ' The snap applies only to the start point; it is set to 0 before the second prompt.
        Application.SetSystemVariable("OSMODE", OsnVal)

        ' Report Osnap
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap set to " & OsnStr & " (Starting Point only) ...", True)

        ' Point one
        Dim ppo As PromptPointOptions = New PromptPointOptions(vbCrLf & "DS> Leader Start Point:")
        ' A cancel here skips the leader but still reaches the OSMODE restore.
        Dim ppr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
        ' Both points must return OK before anything is created.
        If ppr.Status = PromptStatus.OK Then

            ' Point two
            Application.SetSystemVariable("OSMODE", 0)
            ppo = New PromptPointOptions(vbCrLf & "DS> Leader End Point:")
            ' Using the start as base point draws a rubber-band line from it while the end is
            ' picked.
            ppo.BasePoint = ppr.Value
            ppo.UseBasePoint = True
            Dim prr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
            If prr.Status = PromptStatus.OK Then

                ' Create the Entities and add them to model space
                Dim leadOid As ObjectId = ObjectId.Null
                ' MText and leader are created in one transaction, so a failure commits neither.
                Using Tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim MSpa As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                    ' The MText is created first because the leader's Annotation needs its
                    ' ObjectId, which exists only after it is appended.
                    Dim MTxt As MText = New MText
                    MTxt.SetDatabaseDefaults()
                    ' Starts with the text "???"; the text is meant to be edited after the leader
                    ' is placed.
                    MTxt.Contents = "???"
                    ' Text goes to the right of the end when the leader runs rightward, otherwise
                    ' to its left (azimuth 90 or 270 degrees, half a text height off). It is attached
                    ' at its middle so it lines up with the end point.
                    If prr.Value.X > ppr.Value.X Then
                        MTxt.Attachment = AttachmentPoint.MiddleLeft
                        MTxt.Location = ExtMath.PntPolar(prr.Value, 90.0, MTxt.TextHeight * 0.5, Double.MinValue)
                    Else
                        MTxt.Attachment = AttachmentPoint.MiddleRight
                        MTxt.Location = ExtMath.PntPolar(prr.Value, 270.0, MTxt.TextHeight * 0.5, Double.MinValue)
                    End If
                    ' Width 0 lets the MText grow to fit its text instead of wrapping.
                    MTxt.Width = 0.0
                    MSpa.AppendEntity(MTxt)
                    Tr.AddNewlyCreatedDBObject(MTxt, True)

                    ' Create a leader object
                    Dim MLeader As Leader = New Leader
                    MLeader.SetDatabaseDefaults()
                    MLeader.Dimscale = SupExtDatabase.ActDbs.Dimscale
                    ' Vertices run from the start to the end pick; HasArrowHead puts the arrow at
                    ' the start.
                    MLeader.AppendVertex(ppr.Value)
                    MLeader.AppendVertex(prr.Value)
                    MLeader.HasArrowHead = True
                    MSpa.AppendEntity(MLeader)
                    Tr.AddNewlyCreatedDBObject(MLeader, True)
                    ' Linking the annotation requires both objects to be in the database, which is
                    ' why this comes after both AppendEntity calls.
                    MLeader.Annotation = MTxt.ObjectId
                    ' Recomputes the leader geometry now that the annotation is attached.
                    MLeader.EvaluateLeader()
                    leadOid = MLeader.ObjectId

                    ' Register application AppName "DSMW_UPDATE" XData
                    SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")

                    ' Attach XData
                    Dim rbDat As New ResultBuffer
                    rbDat.Add(New TypedValue(1001, "DSMW_UPDATE"))
                    ' The update code is the UpdCod argument, so LC1 and LS1 leaders can be told
                    ' apart later.
                    rbDat.Add(New TypedValue(1000, UpdCod))
                    MLeader.XData = rbDat
                    Tr.Commit()
                End Using

                ' Update
                AppCommand.ObjectUpdate(SupExtObjectId.ToList(leadOid))
            End If
        End If

        ' Reset osmode and exit
        Application.SetSystemVariable("OSMODE", RsvOsm)

    End Sub

    ''' <summary>
    ''' Manages numbered tags for the line or curve table: TblTyp "C" picks curves and any other
    ''' value picks lines, and the chosen keyword option adds, checks, edits, finds, renumbers,
    ''' swaps tags, or creates or updates the table.
    ''' </summary>
    Public Sub LineCurveTable(TblTyp As String)

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Registry sub-key under which the last chosen option is remembered between runs.
        Dim AppNam As String = "AppSegTbl"
        ' Tags use LabTagBlk, so nothing runs unless it loads.
        If SupExtBlockRec.LoadFromPath(path:=MapDefault.GenDatFol, blkNam:="LabTagBlk") Then
            ' Highest tag number already used for this prefix; Add starts numbering from it plus
            ' one.
            Dim TagVal As Integer = LastTagValue(TblTyp)
            ' Display name used in messages.
            Dim TypNam As String = IIf(TblTyp = "C", "Curve", "Line")

            ' Show Options
            Dim pko As New PromptKeywordOptions(message:=vbCrLf & "DS> Option ")
            pko.Keywords.Add("Add")
            pko.Keywords.Add("Check")
            pko.Keywords.Add("Edit")
            pko.Keywords.Add("Find")
            pko.Keywords.Add("Next")
            pko.Keywords.Add("Pack")
            pko.Keywords.Add("Swap")
            pko.Keywords.Add("Table")
            pko.Keywords.Add("Update")
            ' The default keyword comes from the registry, falling back to Add, so Enter repeats
            ' the last option used.
            pko.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", AppNam, "PrcOpt", "Add")
            ' With AllowNone, Enter gives an OK status and the default keyword as StringResult,
            ' which passes the status test below.
            pko.AllowNone = True
            Dim pkr As PromptResult = SupExtEditor.ActEdt.GetKeywords(pko)
            ' Keyword or OK (Enter for the default) both go on; a cancel ends the command.
            If pkr.Status = PromptStatus.OK Or pkr.Status = PromptStatus.Keyword Then
                ' Stores the choice so it becomes the default next time.
                DotNetSupp.GenRegistry.RegPutValue("TaltaZa", AppNam, "PrcOpt", pkr.StringResult)

                ' The choice is matched by its exact spelling, as added to the keyword list above.
                Select Case pkr.StringResult

                    ' Add tags to segments...
                    Case "Add"
                        ' Set when the user overrides the number; after one more tag is placed the
                        ' loop ends.
                        Dim bOvr As Boolean = False
                        ' Each pass raises TagVal by one before prompting, so the prompt shows the
                        ' number the next tag will get, e.g. C13 after C12.
                        Do

                            ' Increment Label
                            TagVal += 1

                            ' Select segment...
                            Dim peo As New PromptEntityOptions(message:=vbLf & "DS> Tag (" & TblTyp & TagVal.ToString & ") Select Segment:")
                            ' Shown when the pick is rejected by the prompt.
                            peo.SetRejectMessage(message:=vbLf & "DS> Selection Error !")
                            ' Typing Override returns Keyword status, handled in the ElseIf branch
                            ' below.
                            peo.Keywords.Add("Override")
                            peo.AllowNone = True
                            Dim per As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(peo)

                            ' A picked entity is labelled if its type fits the table; a keyword
                            ' opens the override prompt; anything else ends the loop.
                            If per.Status = PromptStatus.OK Then

                                ' Initialize Segment Types
                                Dim SegTyp As String = ""
                                Dim SegBrn As Double = 0.0
                                Dim bOk As Boolean = False

                                ' Do getosnaps ...
                                Dim pikPnt As Point3d = per.PickedPoint
                                ' The nearest-point snap puts the pick exactly on the segment.
                                Dim labPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, pikPnt, osnSuf:="_nea", bKillPick:=True)
                                ' The tag is inserted at the segment midpoint, not at the pick.
                                Dim midPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, labPnt, osnSuf:="_mid", bKillPick:=True)

                                ' Select figure
                                Dim SegOid As ObjectId = per.ObjectId
                                Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                    ' Matching is by the runtime class name; any class not listed
                                    ' leaves bOk False and SegTyp empty, giving an Invalid Segment
                                    ' message.
                                    Select Case SegOid.ObjectClass.Name
                                        Case "AcDbArc"
                                            ' Add Tag and break
                                            If TblTyp = "C" Then
                                                Dim arcObj As Arc = SegOid.GetObject(OpenMode.ForRead)
                                                ' For an arc the bearing is that of the chord from
                                                ' its start to its end point.
                                                SegBrn = ExtMath.AngleMath(arcObj.StartPoint, arcObj.EndPoint)
                                                bOk = True
                                            End If
                                            SegTyp = "Arc"
                                        Case "AcDbLine"
                                            If TblTyp = "L" Then
                                                Dim lin As Line = SegOid.GetObject(OpenMode.ForRead)
                                                SegBrn = ExtMath.AngleMath(lin.StartPoint, lin.EndPoint)
                                                bOk = True
                                            End If
                                            SegTyp = "Line"
                                        Case "AcDbPolyline"
                                            ' Read full polyline info
                                            Dim PolObj As Polyline = SegOid.GetObject(OpenMode.ForRead)
                                            ' All polyline vertices are read so the segment under
                                            ' the pick can be found by index.
                                            Dim SegLst As List(Of Point3d) = SupExtCurve.Points(PolObj, New PointParms(MaxDist:=-1))

                                            ' Get segment directly beneath pick point
                                            Dim VerEnd As Double = SupExtCurve.Segment(PolObj, pikPnt)
                                            ' SupExtCurve.Segment returns a fractional value whose
                                            ' floor and ceiling are the vertex indices around the
                                            ' pick; 2.4 selects vertices 2 and 3.
                                            Dim begPnt As Point3d = SegLst(CInt(Math.Floor(VerEnd)))
                                            ' The ceiling of the same value gives the segment's
                                            ' end vertex.
                                            Dim endPnt As Point3d = SegLst(CInt(Math.Ceiling(VerEnd)))
                                            ' The bulge is stored on the segment's start vertex,
                                            ' so a nonzero value here marks an arc segment.
                                            Dim cgBulg As Double = PolObj.GetBulgeAt(CInt(Math.Floor(VerEnd)))
                                            ' Curve tables accept only bulged segments and line
                                            ' tables only straight ones; anything else is reported
                                            ' as invalid.
                                            If TblTyp = "C" And Not cgBulg.Equals(0.0) Then
                                                bOk = True
                                            ElseIf TblTyp = "L" And cgBulg.Equals(0.0) Then
                                                bOk = True
                                            End If
                                            ' Sets the type shown in the invalid-segment message.
                                            SegTyp = IIf(cgBulg = 0.0, "Line", "Curve")
                                            SegBrn = ExtMath.AngleMath(begPnt, endPnt)
                                    End Select

                                    ' Continue...
                                    If bOk Then
                                        ' Bearings above 90° and up to 270° (in radians) are
                                        ' turned half a circle so the tag text does not read
                                        ' upside down; 2.0 rad becomes about 5.14 rad.
                                        If SegBrn > Math.PI / 2 AndAlso SegBrn <= Math.PI * 1.5 Then SegBrn += Math.PI
                                        ' Tag text is prefix plus number (e.g. "C13"), the update
                                        ' code is prefix plus "T1", and the picked segment's
                                        ' handle is stored with the tag.
                                        AddTagLab(SupExtDatabase.ActDbs.Textsize, midPnt, SegBrn, TblTyp & TagVal.ToString, TblTyp & "T1", per.ObjectId)
                                    Else
                                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Invalid Segment (" & SegTyp & ") for " & TypNam & " Table !!!", True)
                                    End If
                                    tr.Commit()
                                End Using
                                ' After an override only one tag is placed with the chosen number,
                                ' then the loop ends.
                                If bOvr Then Exit Do

                                ' Override Tag Value
                            ElseIf per.Status = PromptStatus.Keyword Then
                                ' The prompt defaults to the number the current pass would have
                                ' used.
                                Dim pio As New PromptIntegerOptions(message:=vbCrLf & "DS> Override Number:")
                                pio.DefaultValue = TagVal
                                pio.AllowZero = False
                                pio.AllowNegative = False
                                Dim pir As PromptIntegerResult = SupExtEditor.ActEdt.GetInteger(pio)
                                If pir.Status = PromptStatus.OK Then
                                    ' One less than the entered value is stored because the next
                                    ' pass adds one before prompting; entering 20 makes the next
                                    ' tag C20 or L20.
                                    TagVal = pir.Value - 1
                                    ' Ends the Add loop after the next tag.
                                    bOvr = True
                                End If

                            Else
                                ' Cancel or Enter with no pick ends the Add loop.
                                Exit Do

                            End If
                        Loop

                    Case "Check"
                        ' Initialize
                        Dim dErr As Boolean = False

                        ' Define Selection Filter
                        Dim BlkFil As New List(Of TypedValue)
                        ' Only block inserts named LabTagBlk are selected; the XData layout read
                        ' below is the one AddTagLab writes.
                        BlkFil.Add(New TypedValue(CInt(DxfCode.Start), "INSERT"))
                        ' DxfCode.BlockName (group 2) limits the selection to this block by name.
                        BlkFil.Add(New TypedValue(CInt(DxfCode.BlockName), "LabTagBlk"))
                        Dim sFil As New SelectionFilter(BlkFil.ToArray)

                        ' Get selection
                        Dim AllSel As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFil)
                        If AllSel.Status = PromptStatus.OK Then

                            ' Start transaction (in new code block for using statement object disposal)
                            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                ' Initialize
                                Dim TagLab As New List(Of String)

                                ' Loop through each Label
                                For Each LabOid As ObjectId In AllSel.Value.GetObjectIds

                                    ' Get LabBRef
                                    Dim LabBRef As BlockReference = LabOid.GetObject(OpenMode.ForRead)

                                    ' Get Attributes per label
                                    Dim LabAtt As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(LabBRef)
                                    ' Inserts without the tag attribute are skipped entirely,
                                    ' including the handle check.
                                    If LabAtt.ContainsKey(AttTag) Then

                                        ' Get label tag value
                                        Dim LabTxt As String = LabAtt(AttTag)
                                        ' Only tags with this table's prefix are checked for
                                        ' duplicates, but the handle check below runs for tags of
                                        ' either prefix.
                                        If LabTxt.StartsWith(TblTyp) Then

                                            ' Check for duplicate numbers
                                            If Not TagLab.Contains(LabTxt) Then
                                                ' The first occurrence of a tag text is recorded;
                                                ' any later insert with the same text is reported
                                                ' and marked.
                                                TagLab.Add(LabTxt)
                                            Else
                                                ' Each repeat is echoed with its coordinates and
                                                ' marked on screen, and the run counts as having
                                                ' errors.
                                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Duplicate Tag [" & LabTxt & "] Found " & SupExtPoint3d.ToStringXYZ(LabBRef.Position, ""), True)
                                                SupExtEditor.GrMarker(LabBRef.Position, 1)
                                                dErr = True
                                            End If

                                        End If

                                        ' Get block XData for "DSMW_UPDATE" appname
                                        Dim XData As Array = LabBRef.GetXDataForApplication("DSMW_UPDATE").AsArray

                                        ' Read update code and linked object handle
                                        Dim UpdNam As String = CType(XData(1), TypedValue).Value.ToString
                                        ' XData index 1 is the update code and index 2 the linked
                                        ' object's handle, matching the order AddTagLab writes
                                        ' them in.
                                        Dim ObjOid As String = CType(XData(2), TypedValue).Value.ToString
                                        ' The stored handle is turned back into an ObjectId; an
                                        ' invalid result skips the relink check.
                                        Dim ObjAddr As ObjectId = SupExtObjectId.ObjMix2Oid(ObjOid)
                                        ' The location check runs only when the stored link
                                        ' resolves.
                                        If ObjAddr.IsValid Then

                                            ' Check XY location
                                            Try

                                                ' Continue...
                                                Dim objO As Double = 0.1
                                                ' A 0.2 by 0.2 window centred on the tag's insertion
                                                ' point; a tag at (500,300) searches from
                                                ' (499.9,299.9) to (500.1,300.1).
                                                Dim ptMin As Point3d = New Point3d(LabBRef.Position.X - objO, LabBRef.Position.Y - objO, LabBRef.Position.Z)
                                                Dim ptMax As Point3d = New Point3d(LabBRef.Position.X + objO, LabBRef.Position.Y + objO, LabBRef.Position.Z)
                                                Dim xPoint As Extents3d = New Extents3d(ptMin, ptMax)
                                                Dim aList As New List(Of TypedValue)
                                                aList.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,LWPOLYLINE"))
                                                Dim aFilter As New SelectionFilter(aList.ToArray)
                                                ' A crossing window finds arcs, lines and
                                                ' lightweight polylines that touch the small box
                                                ' around the tag.
                                                Dim xPsel As PromptSelectionResult = SupExtEditor.ActEdt.SelectCrossingWindow(xPoint.MinPoint, xPoint.MaxPoint, aFilter)
                                                If xPsel.Status = PromptStatus.OK Then

                                                    ' Check label object location...
                                                    Dim SelLst As New List(Of ObjectId)(xPsel.Value.GetObjectIds)
                                                    ' The tag is relinked only when exactly one object
                                                    ' lies under it; none or several leave the stored
                                                    ' handle as it is.
                                                    If SelLst.Count = 1 Then
                                                        Dim SelOid As ObjectId = SelLst(0)
                                                        ' When the object under the tag differs from the
                                                        ' stored one, the XData is rewritten to point at it.
                                                        If Not ObjAddr.Equals(SelOid) Then

                                                            ' Update xData
                                                            Dim rbDat As New ResultBuffer
                                                            rbDat.Add(New TypedValue(1001, "DSMW_UPDATE"))
                                                            rbDat.Add(New TypedValue(1000, UpdNam))
                                                            ' The update code is kept as read and only the
                                                            ' handle (group 1005) changes.
                                                            rbDat.Add(New TypedValue(1005, SelOid.Handle))
                                                            LabBRef.UpgradeOpen()
                                                            LabBRef.XData = rbDat
                                                            SupExtEditor.ActEdt.WriteMessage(vbCrLf & "DS> Label [" & LabTxt & "] Handle Updated To [" & SelOid.Handle.ToString & "]")
                                                            ' A relink also counts as an error, so "No Tag
                                                            ' Errors" appears only when there were neither
                                                            ' duplicates nor relinks.
                                                            dErr = True
                                                        End If
                                                    End If
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        End If
                                    End If
                                Next

                                ' Attempt commit
                                tr.Commit()
                            End Using
                        End If

                        ' Report
                        If Not dErr Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Tag Errors Found in Drawing.", True)

                    Case "Edit"
                        Dim peo As New PromptEntityOptions(message:=vbLf & "DS> Select Tag:")
                        peo.SetRejectMessage(message:=vbLf & "DS> Selection Error !")
                        peo.AddAllowedClass(GetType(BlockReference), True)
                        Dim per As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(peo)
                        If per.Status = PromptStatus.OK Then
                            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                Dim TagOid As ObjectId = per.ObjectId
                                Dim BRef As BlockReference = TagOid.GetObject(OpenMode.ForRead)
                                Dim BAtt As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(BRef)
                                ' Blocks without the tag attribute are ignored, but the
                                ' transaction still commits.
                                If BAtt.ContainsKey(AttTag) Then
                                    Dim OldVal As String = BAtt(AttTag)
                                    ' InputBox shows the current value; cancelling it returns an
                                    ' empty string.
                                    Dim NewVal As String = InputBox("Enter the desired tag value:", "TaltaZa", OldVal)
                                    ' The new value is written only if it passes
                                    ' DotNetSupp.GenStrings.IsValid and differs from the old one.
                                    If DotNetSupp.GenStrings.IsValid(NewVal) And NewVal <> OldVal Then
                                        BAtt(AttTag) = NewVal
                                        SupExtBlockRef.SetAttributes(BRef, BAtt)
                                    End If
                                End If
                                tr.Commit()
                            End Using
                        End If

                    Case "Find"
                        ' Define Selection Filter
                        Dim BlkFil As New List(Of TypedValue)
                        BlkFil.Add(New TypedValue(CInt(DxfCode.Start), "INSERT"))
                        BlkFil.Add(New TypedValue(CInt(DxfCode.BlockName), "LabTagBlk"))
                        Dim sFil As New SelectionFilter(BlkFil.ToArray)

                        ' Get selection
                        Dim AllSel As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFil)
                        If AllSel.Status = PromptStatus.OK Then
                            Dim pso As New PromptStringOptions(message:=vbCrLf & "DS> Find TAG Value:")
                            Dim psr As PromptResult = SupExtEditor.ActEdt.GetString(pso)
                            If psr.Status = PromptStatus.OK Then

                                ' Start transaction (in new code block for using statement object disposal)
                                Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                    For Each LabOid As ObjectId In AllSel.Value.GetObjectIds

                                        ' Get LabBRef
                                        Dim LabBRef As BlockReference = LabOid.GetObject(OpenMode.ForRead)
                                        Dim LabAtt As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(LabBRef)
                                        If LabAtt.ContainsKey(AttTag) Then
                                            ' Case-insensitive match, so typing "c12" finds "C12".
                                            If LabAtt(AttTag).ToUpper = psr.StringResult.ToUpper Then
                                                ' Centres the view on the tag while keeping the
                                                ' current VIEWSIZE, so the zoom height stays the
                                                ' same.
                                                SupExtEditor.ZoomCenter(SupExtEditor.ActEdt, LabBRef.Position, Application.GetSystemVariable("VIEWSIZE"))
                                                SupExtEditor.GrMarker(LabBRef.Position, 1)
                                                ' Only the first match in selection order is shown.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End Using
                            End If
                        End If

                    Case "Next"
                        ' Echoes what LastTagValue returns, the highest number currently used with
                        ' this prefix.
                        TagVal = LastTagValue(TblTyp)
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Next Tag: " & TagVal.ToString, True)

                    Case "Pack"
                        ' Define Selection Filter
                        Dim lFilter As New List(Of TypedValue)

                        ' Add TAG filters
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Select Tags to Pack ...", True)
                        lFilter.Add(New TypedValue(CInt(DxfCode.Start), "INSERT"))
                        lFilter.Add(New TypedValue(CInt(DxfCode.BlockName), "LabTagBlk"))
                        Dim sFilter As New SelectionFilter(lFilter.ToArray)

                        ' Get selection
                        Dim pss As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFilter)
                        If pss.Status = PromptStatus.OK Then

                            With SupExtEditor.ActEdt
                                Dim pio As New PromptIntegerOptions(message:=vbCrLf & "DS> Starting Number:")
                                ' Starts at 1 unless the user enters another positive number.
                                pio.DefaultValue = 1
                                pio.AllowZero = False
                                pio.AllowNegative = False
                                Dim pir As PromptIntegerResult = .GetInteger(pio)
                                If pir.Status = PromptStatus.OK Then
                                    ' Running number given to matching tags in the order the
                                    ' selection returns them.
                                    Dim LabVal As Integer = pir.Value
                                    ' Start transaction (in new code block for using statement object disposal)
                                    Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                        ' Renumbering follows the selection order, so selecting
                                        ' tags in the desired sequence controls the numbers.
                                        For Each Oid As ObjectId In pss.Value.GetObjectIds
                                            Dim Bref1 As BlockReference = tr.GetObject(Oid, OpenMode.ForRead)
                                            Dim Attr1 As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(Bref1)
                                            If Attr1.ContainsKey(AttTag) Then
                                                Dim LabTxt As String = Attr1(AttTag)
                                                ' Tags of the other table are left alone and do not
                                                ' use up a number.
                                                If LabTxt.StartsWith(TblTyp) Then
                                                    Attr1(AttTag) = TblTyp & LabVal.ToString
                                                    SupExtBlockRef.SetAttributes(Bref1, Attr1)
                                                    ' Increases only after a tag is rewritten, so
                                                    ' numbers stay consecutive; starting at 1 with three
                                                    ' matching tags gives 1, 2 and 3.
                                                    LabVal += 1
                                                End If
                                            End If
                                        Next
                                        tr.Commit()
                                    End Using
                                End If
                                ' Refreshes TagVal from the drawing after renumbering, even when
                                ' the start prompt was cancelled.
                                TagVal = LastTagValue(TblTyp)
                            End With
                        End If

                    Case "Swap"
                        Dim lFilter As New List(Of TypedValue)
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Select Two Tags to Swaap ...", True)
                        lFilter.Add(New TypedValue(CInt(DxfCode.Start), "INSERT"))
                        lFilter.Add(New TypedValue(CInt(DxfCode.BlockName), "LabTagBlk"))
                        Dim sFilter As New SelectionFilter(lFilter.ToArray)
                        Dim pss As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFilter)
                        If pss.Status = PromptStatus.OK Then
                            Dim BidLst As New List(Of ObjectId)(pss.Value.GetObjectIds)
                            ' Exactly two tags must be selected; any other count does nothing.
                            If BidLst.Count = 2 Then
                                Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                    ' Extract tags from 2 BREFs (for write) and swap them
                                    Dim Bref1 As BlockReference = tr.GetObject(BidLst(0), OpenMode.ForWrite)
                                    Dim Attr1 As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(Bref1)
                                    Dim Bref2 As BlockReference = tr.GetObject(BidLst(1), OpenMode.ForWrite)
                                    Dim Attr2 As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(Bref2)
                                    ' Both inserts must carry the tag attribute; otherwise nothing
                                    ' is swapped, though the transaction commits.
                                    If Attr1.ContainsKey(AttTag) AndAlso Attr2.ContainsKey(AttTag) Then
                                        Dim Ary1 As String = Attr1(AttTag)
                                        Dim Ary2 As String = Attr2(AttTag)
                                        Attr1(AttTag) = Ary2
                                        Attr2(AttTag) = Ary1
                                        SupExtBlockRef.SetAttributes(Bref1, Attr1)
                                        SupExtBlockRef.SetAttributes(Bref2, Attr2)
                                    End If
                                    tr.Commit()
                                End Using
                            End If
                        End If

                    Case "Table"
                        Dim bExs As Boolean = False
                        Dim lFilter As New List(Of TypedValue)
                        ' ACAD_TABLE with "DSMW_UPDATE" XData are the tables this command created
                        ' earlier.
                        lFilter.Add(New TypedValue(CInt(DxfCode.Start), "ACAD_TABLE"))
                        ' Filtering on the registered application name keeps only tables that
                        ' carry this program's XData.
                        lFilter.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "DSMW_UPDATE"))
                        Dim sFilter As New SelectionFilter(lFilter.ToArray)
                        ' SelectAll searches the whole drawing without prompting.
                        Dim pss As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(sFilter)
                        If pss.Status = PromptStatus.OK Then

                            ' Start new Transaction
                            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                For Each Oid As ObjectId In pss.Value.GetObjectIds()

                                    ' Extract AppName Data
                                    Dim AppIco() As Int16 = Nothing
                                    Dim AppDat() As Object = Nothing
                                    Dim AppEnt As Entity = Oid.GetObject(OpenMode.ForRead)
                                    ' Only tables whose second XData value equals prefix + "T1"
                                    ' count as this table; the first match stops the search.
                                    If SupExtEntity.XdataGet(AppEnt, "DSMW_UPDATE", AppIco, AppDat) Then

                                        ' Check for number...
                                        If AppDat(1) = TblTyp & "T1" Then

                                            ' Set error
                                            bExs = True
                                            ' One table per type is allowed, so finding one blocks
                                            ' creation.
                                            Exit For
                                        End If
                                    End If
                                Next
                            End Using

                        End If

                        ' Create Table
                        If Not bExs Then
                            ' Gives LabCrvTbl for curves and LabLinTbl for lines.
                            Dim lUse As String = "Lab" & IIf(TblTyp = "C", "Crv", "Lin") & "Tbl"
                            ' The table comes from a block definition loaded from the same data
                            ' folder as the labels.
                            If SupExtBlockRec.LoadFromPath(path:=MapDefault.GenDatFol, blkNam:=lUse) Then
                                Dim pno As New PromptPointOptions(message:=vbCrLf & "DS> Table Insertion (Upper Left):")
                                Dim pnr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(pno)

                                ' Add Object To Table
                                If pnr.Status = PromptStatus.OK Then
                                    Dim TblOid As ObjectId = ObjectId.Null
                                    Using Tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                        ' Create the Block reference and add it to model space
                                        Dim UseScl As Double = SupExtDatabase.ActDbs.Textsize
                                        Dim mSpa As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite) ' Get ModelSpace
                                        ' Opened for write so the definition can be erased after
                                        ' exploding.
                                        Dim bTbl As BlockTable = SupExtDatabase.ActDbs.BlockTableId.GetObject(mode:=OpenMode.ForWrite)
                                        Dim bTrc As BlockTableRecord = bTbl.Item(name:=lUse).GetObject(mode:=OpenMode.ForWrite, openErased:=False)
                                        Dim bRef As New BlockReference(position:=pnr.Value, blockId:=bTbl.Item(name:=lUse))
                                        bRef.SetDatabaseDefaults()
                                        ' Scaled by the TEXTSIZE read into UseScl, as the labels
                                        ' are.
                                        bRef.ScaleFactors = New Scale3d(UseScl, UseScl, UseScl)
                                        ' The last object id before the insert marks where the
                                        ' objects created by the explode begin.
                                        Dim PreOid As ObjectId = SupExtDatabase.LastObjectId(SupExtDatabase.ActDbs)
                                        mSpa.AppendEntity(bRef)
                                        Tr.AddNewlyCreatedDBObject(bRef, True)
                                        ' Exploding copies the block's contents (the table) into
                                        ' model space as separate objects.
                                        bRef.ExplodeToOwnerSpace()
                                        ' The reference is erased so only the exploded contents
                                        ' remain.
                                        bRef.Erase()

                                        'Clean up the original definition
                                        Dim objIds As New ObjectIdCollection
                                        objIds.Add(bTrc.ObjectId)

                                        ' Purge removes the ids that can be purged from the collection;
                                        ' if the definition is still listed afterwards, erase it.
                                        SupExtDatabase.ActDbs.Purge(objIds)
                                        If objIds.Count = 1 Then
                                            bTrc.Erase()
                                        End If

                                        ' Get added object collection...
                                        Dim NewOids As List(Of ObjectId) = SupExtDatabase.NewObjectIds(SupExtDatabase.ActDbs, PreOid, Nothing)
                                        ' Only when the explode produced exactly one new object is
                                        ' it treated as the table and tagged; otherwise the table
                                        ' gets no XData and the Update option will not find it.
                                        If NewOids.Count = 1 Then
                                            TblOid = NewOids(0)
                                            ' Opened as a Table; the cast assumes the block holds
                                            ' one table and nothing else.
                                            Dim TblObj As Table = TblOid.GetObject(OpenMode.ForWrite)
                                            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
                                            Dim rbBfr As New ResultBuffer
                                            rbBfr.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "DSMW_UPDATE"))
                                            ' Writes prefix + "T1" in the same position the Table
                                            ' and Update options read back.
                                            rbBfr.Add(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), TblTyp & "T1"))
                                            TblObj.XData = rbBfr
                                        End If
                                        Tr.Commit()
                                    End Using

                                    ' Update
                                    If TblOid.IsValid Then AppCommand.ObjectUpdate(SupExtObjectId.ToList(TblOid))

                                End If
                            End If
                        Else
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Table Already Exists!", True)
                        End If

                    Case "Update"
                        ' Initialize
                        Dim bExs As Boolean = False

                        ' Define Selection Filter
                        Dim lFilter As New List(Of TypedValue)
                        ' Same filter as the Table option, so Update finds only tables tagged by
                        ' this code.
                        lFilter.Add(New TypedValue(CInt(DxfCode.Start), "ACAD_TABLE"))
                        lFilter.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "DSMW_UPDATE"))
                        Dim sFilter As New SelectionFilter(lFilter.ToArray)

                        ' Select all "ACAD_TABLE" entities with XDATA "DSMW_UPDATE" regapp data
                        Dim pss As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(sFilter)
                        ' With no tagged tables in the drawing, bExs stays False and Table Not
                        ' Found is reported.
                        If pss.Status = PromptStatus.OK Then

                            ' Start transaction (in new code block for using statement object disposal)
                            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                ' Loop AllSel object collection
                                For Each OBid As ObjectId In pss.Value.GetObjectIds
                                    Dim AppIco() As Int16 = Nothing
                                    Dim AppDat() As Object = Nothing
                                    ' Opened for write although only its XData is read here.
                                    Dim BldEnt As Entity = OBid.GetObject(OpenMode.ForWrite)

                                    ' Extract AppName Data
                                    If SupExtEntity.XdataGet(BldEnt, "DSMW_UPDATE", AppIco, AppDat) Then
                                        ' Check for number...
                                        If AppDat(1) = TblTyp & "T1" Then
                                            ' Updates only the first table matching this prefix.
                                            AppCommand.ObjectUpdate(OBid)
                                            bExs = True
                                            Exit For
                                        End If
                                    End If
                                Next
                                tr.Commit()
                            End Using
                        End If


                        ' Report
                        Dim TblNam As String = IIf(TblTyp = "C", "Curve", "Line")
                        ' Reports by type name whether a matching table was found and updated.
                        If bExs Then
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> [" & TblNam & "] Table Updated!", True)
                        Else
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> [" & TblNam & "] Table Not Found!", True)
                        End If

                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Labels every segment of the selected figures: straight segments get direct-distance labels
    ''' or L tags and arcs get curve labels or C tags depending on length, each shared segment is
    ''' labelled once, and closed figures also get an area label.
    ''' </summary>
    Public Sub Objects()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Check Blocks
        If SupExtBlockRec.LoadFromPath(MapDefault.GenDatFol, "LabCrvBlk") Then
            ' All three label blocks must load, because any segment may need a curve label, a line
            ' label or a tag.
            If SupExtBlockRec.LoadFromPath(MapDefault.GenDatFol, MapDefault.LblLinBlk) Then
                ' LabTagBlk is needed for segments too short for a full label.
                If SupExtBlockRec.LoadFromPath(MapDefault.GenDatFol, "LabTagBlk") Then

                    ' Get Scales
                    Dim AddLst As New List(Of Point3d)
                    ' Next numbers continue from the highest tags already in the drawing, kept
                    ' separately for C and L.
                    Dim TagCrv As Integer = LastTagValue(tblTyp:="C")
                    Dim TagLin As Integer = LastTagValue(tblTyp:="L")
                    Dim lTopTxt As Boolean = MapDefault.LblTxtOri
                    ' Size passed to the tag and area label helpers.
                    Dim TxtsiZ As Double = SupExtDatabase.ActDbs.Textsize

                    ' Define Selection Filter
                    Dim OutLst As New List(Of ObjectId)
                    ' Receives only the ids of full labels from AddLinSeg and AddCrvSeg; tags and
                    ' area labels are not added to it.
                    Dim BlkFil As New List(Of TypedValue)
                    BlkFil.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
                    Dim sFil As New SelectionFilter(BlkFil.ToArray)

                    ' Get selection
                    Dim AllSel As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFil)
                    ' A cancelled selection creates nothing, and the update after it gets an empty
                    ' list.
                    If AllSel.Status = PromptStatus.OK Then
                        ' Start transaction (in new code block for using statement object disposal)
                        Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                            ' All figures share AddLst, so a segment shared by two figures is
                            ' labelled by the first one only.
                            For Each AlcOid As ObjectId In AllSel.Value.GetObjectIds

                                ' Build Vertex list... get vertices
                                Dim ShpEnt As Entity = AlcOid.GetObject(OpenMode.ForRead)
                                ' GenFigures.GetData returns vertices with bulges; each vertex's
                                ' bulge describes the segment that starts at it.
                                Dim BldLst As List(Of Vertex3d) = GenFigures.GetData(ShpEnt)
                                ' For closed figures the first vertex is appended again so the
                                ' closing segment is labelled too.
                                If SupExtEntity.IsClosed(ShpEnt) Then BldLst.Add(BldLst(0))

                                ' Loop object vertices...
                                For a As Integer = 0 To BldLst.Count - 2
                                    ' Bulge is tan(θ/4) of the segment's arc, θ being the included
                                    ' angle; 0 means straight.
                                    Dim BulFac As Double = BldLst(a).Bulge
                                    Dim BegPnt As Point3d = BldLst(a + 0).Point
                                    Dim EndPnt As Point3d = BldLst(a + 1).Point
                                    ' Straight segment branch; the else branch handles arcs.
                                    If BldLst(a).Bulge = 0 Then
                                        ' The rounded midpoint identifies the segment for
                                        ' de-duplication.
                                        Dim MedPnt As Point3d = SupExtPoint3d.HalfWayTo(BegPnt, EndPnt)
                                        ' Rounding to 2 decimals lets a segment shared by adjacent
                                        ' figures match even with tiny coordinate differences;
                                        ' edge (0,0)–(10,0) yields (5,0) in both figures.
                                        If Not AddLst.Contains(SupExtPoint3d.Rounded(MedPnt, 2)) Then

                                            ' Check segment length...
                                            If ExtMath.Distance(BegPnt, EndPnt, False) >= CDbl(MapDefault.LblLinMin) Then
                                                ' Segments at least MapDefault.LblLinMin long get a
                                                ' full direct-distance label.
                                                OutLst.Add(AddLinSeg(SupExtDatabase.ActDbs.Textsize, BegPnt, EndPnt, MapDefault.LblTxtOri))
                                            Else
                                                ' Shorter segments get the next L number; a drawing
                                                ' holding up to L7 makes this one L8.
                                                TagLin += 1
                                                ' The tag's rotation is the segment's angle and its
                                                ' XData links it to the figure, with code LT1.
                                                AddTagLab(TxtsiZ, MedPnt, ExtMath.AngleMath(BegPnt, EndPnt), "L" & TagLin.ToString, "LT1", AlcOid)
                                            End If
                                            ' Recorded only after labelling, so the same segment
                                            ' met again is skipped.
                                            AddLst.Add(SupExtPoint3d.Rounded(MedPnt, 2))
                                        End If

                                    Else
                                        ' Chord direction in degrees, as the +90 and +270 offsets
                                        ' below use it.
                                        Dim ZerAzi As Double = ExtMath.Azimuth(BegPnt, EndPnt)
                                        Dim ZerDis As Double = ExtMath.Distance(BegPnt, EndPnt, False)
                                        Dim MedPnt As Point3d = SupExtPoint3d.HalfWayTo(BegPnt, EndPnt)
                                        ' Included angle θ = 4·atan(|bulge|); a bulge of 1 gives
                                        ' π, a half circle.
                                        Dim CrvSng As Double = Math.Atan(Math.Abs(BulFac)) * 4
                                        ' Radius = (chord/2) / sin(θ/2); for chord 10 and bulge 1
                                        ' the radius is 5 / sin(π/2) = 5.
                                        Dim CrvRad As Double = Math.Abs(ZerDis * 0.5 / Math.Sin(Math.Atan(Math.Abs(BulFac)) * 2))
                                        ' Arc length = θ·R; the half circle above is π·5 ≈ 15.71.
                                        Dim CrvLen As Double = CrvSng * CrvRad
                                        ' Sagitta, the distance from chord midpoint to arc
                                        ' midpoint: R·(1 − cos(θ/2)), which is 5 for the half
                                        ' circle.
                                        Dim CrvSag As Double = CrvRad * (1 - Math.Cos(CrvSng / 2))
                                        ' Positive bulges curve to one side of the chord and
                                        ' negative ones to the other, so the sagitta is applied at
                                        ' +90° or +270° from the chord direction.
                                        Dim Dirctn As Double = IIf(BulFac > 0, ZerAzi + 90, ZerAzi + 270)
                                        ' Arc midpoint, used both as the dedup key and as the
                                        ' label or tag position.
                                        Dim CrsPnt As Point3d = ExtMath.PntPolar(MedPnt, Dirctn, CrvSag, Double.MinValue)
                                        ' Arcs use their own midpoint as the key, so they never
                                        ' collide with a straight segment on the same chord.
                                        If Not AddLst.Contains(SupExtPoint3d.Rounded(CrsPnt, 2)) Then
                                            ' Arcs at least MapDefault.LblCrvMin long get a full
                                            ' curve label; shorter ones get a C tag.
                                            If CrvLen >= CDbl(MapDefault.LblCrvMin) Then
                                                OutLst.Add(AddCrvSeg(SupExtDatabase.ActDbs.Textsize, BegPnt, EndPnt, CrsPnt))
                                            Else
                                                ' C and L tags count separately.
                                                TagCrv += 1
                                                AddTagLab(TxtsiZ, CrsPnt, ExtMath.AngleMath(BegPnt, EndPnt), "C" & TagCrv.ToString, "CT1", AlcOid)
                                            End If
                                            ' The arc midpoint is recorded so an arc shared by
                                            ' adjacent figures is labelled once.
                                            AddLst.Add(SupExtPoint3d.Rounded(CrsPnt, 2))
                                        End If

                                    End If
                                Next

                                ' Calculate Area
                                If SupExtEntity.IsClosed(ShpEnt) Then
                                    ' Closed figures get their area label at the centroid of their
                                    ' points, computed with the Standard method.
                                    Dim ShpPnt As Point3d = SupExtPoint3d.Centroid(SupExtEntity.Points(ShpEnt, New PointParms), SupExtPoint3d.CentroidMethod.Standard)
                                    ' MapDefault.LblAreTpl supplies the template that AddFigLab
                                    ' turns into a field.
                                    AddFigLab(SupExtDatabase.ActDbs.Textsize, ShpPnt, AlcOid, MapDefault.LblAreTpl)
                                End If
                            Next

                            ' Attempt Commit
                            tr.Commit()
                        End Using
                    End If

                    ' Update display new added objects.
                    AppCommand.ObjectUpdate(OutLst)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds area labels at the centroid of each closed figure in the selection; open figures are
    ''' passed over without a label.
    ''' </summary>
    Public Sub PlnLabAdd()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Define Selection Filter
        Dim BlkFil As New List(Of TypedValue)
        BlkFil.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Dim sFil As SelectionFilter = New SelectionFilter(BlkFil.ToArray)

        ' Get selection
        Dim AllSel As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFil)
        If AllSel.Status = PromptStatus.OK Then

            ' Start transaction (in new code block for using statement object disposal)
            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                ' Initialize
                Dim bErr As Boolean = False

                ' Loop objects...
                For Each AlcOid As ObjectId In AllSel.Value.GetObjectIds

                    ' Label closed figures at their centroid
                    Dim ShpEnt As Entity = AlcOid.GetObject(OpenMode.ForRead)
                    ' Only closed figures are labelled, because the centroid and area field need a
                    ' closed boundary.
                    If SupExtEntity.IsClosed(ShpEnt) Then
                        ' Centroid of the figure's points, as in Objects.
                        Dim ShpPnt As Point3d = SupExtPoint3d.Centroid(SupExtEntity.Points(ShpEnt, New PointParms), SupExtPoint3d.CentroidMethod.Standard)
                        AddFigLab(SupExtDatabase.ActDbs.Textsize, ShpPnt, AlcOid, MapDefault.LblAreTpl)
                    End If
                    ' The entity is disposed whether or not it was labelled; AddFigLab opens the
                    ' figure on its own to write its XData.
                    ShpEnt.Dispose()
                Next

                ' Print possible errors
                If bErr Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> One or more figures were not closed (and not labeled) !!!", True)

                ' Attempt Commit
                tr.Commit()
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Adds slope labels as aligned dimensions with template text, for all straight segments of
    ''' selected figures, for pairs of picked points, or for picked segments.
    ''' </summary>
    Public Sub SlopeLabel()

        ' Initialize
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Dimension linear figures
        Dim pko As PromptKeywordOptions = New PromptKeywordOptions(message:=vbCrLf & "DS> Label ")
        pko.Keywords.Add("All")
        pko.Keywords.Add("Points")
        pko.Keywords.Add("Segments")
        ' Last option is read from the registry, with Segments as default.
        pko.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppLabSlp", "PrcOpt", "Segments")
        pko.AllowNone = True
        Dim pkr As PromptResult = SupExtEditor.ActEdt.GetKeywords(pko)

        ' Process selection
        If pkr.Status = PromptStatus.OK Or pkr.Status = PromptStatus.Keyword Then
            ' Saves the choice for next time.
            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppLabSlp", "PrcOpt", pkr.StringResult)
            ' Compared upper-cased, so the keyword's capitalisation does not matter.
            Select Case pkr.StringResult.ToUpper
                Case "ALL"

                    ' Define Selection Filter
                    Dim BlkFil As New List(Of TypedValue)
                    ' Same curve types as the other figure commands.
                    BlkFil.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
                    Dim sFil As New SelectionFilter(BlkFil.ToArray)

                    ' Get selection
                    Dim AllSel As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sFil)
                    If AllSel.Status = PromptStatus.OK Then

                        ' Start transaction (in new code block for using statement object disposal)
                        Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                            ' Loop AllSel object collection
                            For Each FigOid As ObjectId In AllSel.Value.GetObjectIds
                                Dim FigEnt As Entity = FigOid.GetObject(OpenMode.ForRead)
                                ' Vertices with bulges, as in Objects.
                                Dim FigLst As List(Of Vertex3d) = GenFigures.GetData(FigEnt)
                                ' Closed figures get their closing segment by repeating the first
                                ' vertex.
                                If SupExtEntity.IsClosed(FigEnt) Then FigLst.Add(FigLst(0))
                                ' n vertices give n − 1 segments after the closing vertex is
                                ' added.
                                For Ndx As Integer = 0 To FigLst.Count - 2
                                    Dim BlgFac As Double = FigLst(Ndx).Bulge
                                    Dim BegPnt As Point3d = FigLst(Ndx + 0).Point
                                    Dim EndPnt As Point3d = FigLst(Ndx + 1).Point
                                    ' Only straight segments (bulge 0) get a slope label; arcs are
                                    ' skipped.
                                    If FigLst(Ndx).Bulge = 0.0 Then AddSlpLab(BegPnt, EndPnt, MapDefault.LblSlpTpl)
                                Next
                            Next

                            ' Attempt commit
                            tr.Commit()
                        End Using

                    End If

                Case "POINTS"

                    ' Set osnaps
                    Dim VorEst As Short = Application.GetSystemVariable("OSMODE")
                    ' OSMODE 521 is endpoint (1), node (8) and nearest (512), matching this
                    ' message.
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap set to Node, Nearest, EndPoint ...", True)
                    ' Set only for the Points option; the other options leave the user's snaps as
                    ' they are.
                    Application.SetSystemVariable("OSMODE", 521)

                    ' Loop point labels
                    Do
                        ' Prompt for coordinate...
                        Dim ppo As PromptPointOptions = New PromptPointOptions(vbCrLf & "DS> Starting Point:")
                        ' Enter ends the point loop, which then restores OSMODE.
                        ppo.AllowNone = True
                        Dim ppr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
                        If ppr.Status <> PromptStatus.OK Then Exit Do

                        ' Get Label End
                        ppo = New PromptPointOptions(message:=vbCrLf & "DS> Ending Point:")
                        ppo.AllowNone = True
                        Dim prr As PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppo)
                        If prr.Status <> PromptStatus.OK Then Exit Do

                        ' Start transaction (in new code block for using statement object disposal)
                        Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                            ' Add SlpLab
                            AddSlpLab(ppr.Value, prr.Value, MapDefault.LblSlpTpl)

                            ' Save new objects to DWG
                            tr.Commit()
                        End Using
                    Loop
                    ' Restores the saved snap mode after the point loop ends.
                    Application.SetSystemVariable("OSMODE", VorEst)

                Case "SEGMENTS"

                    ' Select segments to label
                    Do
                        ' Prompt for segment...
                        Dim peo As PromptEntityOptions = New PromptEntityOptions(vbLf & "DS> Select Segment:")
                        peo.SetRejectMessage(vbLf & "DS> Selection Error !")
                        Dim per As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(peo)
                        If per.Status <> PromptStatus.OK Then
                            Exit Do
                        Else
                            Dim DwgOid As ObjectId = ObjectId.Null

                            ' Get segment points
                            Dim pikPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, per.PickedPoint, osnSuf:="_nea", bKillPick:=True)
                            Dim MidPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, pikPnt, osnSuf:="_mid", bKillPick:=True)
                            Dim EndPnt As Point3d = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, pikPnt, osnSuf:="_end", bKillPick:=True)
                            ' The start is the end reflected through the midpoint: twice the
                            ' end-to-mid distance along that azimuth. With end (0,0) and mid (5,5)
                            ' the start is (10,10).
                            Dim BegPnt As Point3d = ExtMath.PntPolar(EndPnt, ExtMath.Azimuth(EndPnt, MidPnt), ExtMath.Distance(EndPnt, MidPnt, False) * 2, Double.MinValue)

                            ' Start transaction (in new code block for using statement object disposal)
                            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                ' Add SlpLab
                                AddSlpLab(BegPnt, EndPnt, MapDefault.LblSlpTpl)

                                ' Save new objects to DWG
                                tr.Commit()
                            End Using
                        End If
                    Loop

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Inserts LabCrvBlk for a curve and returns its id; needs an open top transaction, and the
    ''' caller commits it.
    ''' </summary>
    Private Function AddCrvSeg(UseScl As Double, BegPnt As Point3d, EndPnt As Point3d, LabPnt As Point3d) As ObjectId

        ' Create the Block reference and add it to model space
        Dim Tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.TopTransaction
        ' Model space is opened for write through the helper so the reference can be appended.
        Dim mSpa As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite) ' Get ModelSpace
        Dim bTbl As BlockTable = SupExtDatabase.ActDbs.BlockTableId.GetObject(mode:=OpenMode.ForRead)
        Dim bTrc As BlockTableRecord = bTbl.Item(name:="LabCrvBlk").GetObject(mode:=OpenMode.ForRead, openErased:=False)
        ' Inserted at the start point, since a dynamic block measures its Angle, Distance and
        ' label offsets from there.
        Dim bRef As New BlockReference(BegPnt, bTbl.Item(name:="LabCrvBlk"))
        ' A plain block has no parameters, so it is moved to the label point instead.
        If Not bRef.IsDynamicBlock Then bRef.Position = LabPnt

        ' Finish adding all standard properties
        bRef.SetDatabaseDefaults()

        ' Scale and add to ModelSpace
        bRef.ScaleFactors = New Scale3d(SupExtDatabase.ActDbs.Textsize, SupExtDatabase.ActDbs.Textsize, SupExtDatabase.ActDbs.Textsize)
        ' The reference must be appended before its dynamic properties are set.
        mSpa.AppendEntity(bRef)
        Tr.AddNewlyCreatedDBObject(bRef, True)

        ' Process Dynamic
        If bRef.IsDynamicBlock Then

            ' Push dynamic prperties ...
            Dim dPro As New Dictionary(Of String, String)
            ' Angle and distance from start to end drive the dynamic block's geometry.
            dPro.Add(key:="Angle", value:=ExtMath.AngleMath(BegPnt, EndPnt).ToString)
            dPro.Add(key:="Distance", value:=ExtMath.Distance(BegPnt, EndPnt, False).ToString)
            ' Label offsets are relative to the start; start (100,200) and label (103,204) give 3
            ' and 4.
            dPro.Add(key:="LabPnt X", value:=(LabPnt.X - BegPnt.X).ToString)
            dPro.Add(key:="LabPnt Y", value:=(LabPnt.Y - BegPnt.Y).ToString)

            ' SupExtBlockRef.SetProperties receives the values as strings keyed by property name.
            SupExtBlockRef.SetProperties(bRef, dPro)

            ' Register application AppName "DSMW_UPDATE" XData
            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")

            ' Attach XData
            Dim rb As New ResultBuffer
            rb.Add(New TypedValue(1001, "DSMW_UPDATE"))
            ' The CL1 code is written only for dynamic inserts; plain ones get no XData.
            rb.Add(New TypedValue(1000, "CL1"))
            ' Upgraded because the reference may be open only for read after being added.
            bRef.UpgradeOpen()
            bRef.XData = rb
        End If

        ' Return objectid
        Return bRef.ObjectId

    End Function

    ''' <summary>
    ''' Inserts the direct-distance label block for a straight segment and returns its id; dynamic
    ''' blocks get parameters, plain blocks get template-filled TOPLINE and BOTLINE attributes.
    ''' Needs an open top transaction.
    ''' </summary>
    Private Function AddLinSeg(UseScl As Double, BegPnt As Point3d, EndPnt As Point3d, AttOri As Boolean) As ObjectId

        ' Create the Block reference and add it to model space
        Dim Tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.TopTransaction
        Dim mSpa As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite) ' Get ModelSpace
        Dim bTbl As BlockTable = SupExtDatabase.ActDbs.BlockTableId.GetObject(mode:=OpenMode.ForRead)
        Dim bTrc As BlockTableRecord = bTbl.Item(name:=MapDefault.LblLinBlk).GetObject(mode:=OpenMode.ForRead, openErased:=False)
        ' Created at the start; plain blocks are moved to the midpoint below.
        Dim bRef As New BlockReference(BegPnt, bTbl.Item(name:=MapDefault.LblLinBlk))
        ' Defaults are applied before position and rotation are set, so the values set next are
        ' the ones kept.
        bRef.SetDatabaseDefaults()

        ' Set entity scale & rotation
        If Not bRef.IsDynamicBlock Then
            ' A plain block sits at the segment midpoint, rotated along the segment.
            bRef.Position = SupExtPoint3d.HalfWayTo(BegPnt, EndPnt)
            ' Rotation is set before the attributes are made, so they inherit it through
            ' BlockTransform.
            bRef.Rotation = ExtMath.AngleMath(BegPnt, EndPnt)
        End If
        ' Scale by TEXTSIZE, again before the attributes are created.
        bRef.ScaleFactors = New Scale3d(SupExtDatabase.ActDbs.Textsize, SupExtDatabase.ActDbs.Textsize, SupExtDatabase.ActDbs.Textsize)
        mSpa.AppendEntity(bRef)
        Tr.AddNewlyCreatedDBObject(bRef, True)

        'Process All Attributes For Block (Create References)...
        If bTrc.HasAttributeDefinitions Then
            ' One attribute reference per attribute definition, as in CoordBlock.
            For Each Oid As ObjectId In bTrc
                Dim ent As Entity = Tr.GetObject(Oid, OpenMode.ForWrite)
                If TypeOf ent Is AttributeDefinition Then
                    Dim aDef As AttributeDefinition = ent
                    Using aRef As New AttributeReference
                        aRef.SetDatabaseDefaults()
                        ' Attributes take the reference's full transform, so position, rotation
                        ' and scale must already be set.
                        aRef.SetAttributeFromBlock(aDef, bRef.BlockTransform)
                        bRef.AttributeCollection.AppendAttribute(aRef)
                        Tr.AddNewlyCreatedDBObject(aRef, True)
                        If aDef.HasFields Then
                            SupExtAttributeRef.FieldUpdate(aRef, bRef.ObjectId)
                        End If
                    End Using
                End If
            Next
        End If

        ' Continue ...
        If bRef.IsDynamicBlock Then
            ' A dynamic block is placed at the start, because its Angle and Distance are measured
            ' from there.
            bRef.Position = BegPnt
            Dim dPro As New Dictionary(Of String, String)
            dPro.Add(key:="Angle", value:=ExtMath.AngleMath(BegPnt, EndPnt).ToString)
            dPro.Add(key:="Distance", value:=ExtMath.Distance(BegPnt, EndPnt, False).ToString)
            ' The Visibility property takes its state from MapDefault.LblLinVis.
            dPro.Add(key:="Visibility", value:=MapDefault.LblLinVis)
            SupExtBlockRef.SetProperties(bRef, dPro)

        Else
            ' Add label attributes...
            Dim atPro As New Dictionary(Of String, String)
            Dim bTop As String = MapDefault.LblLinTop
            Dim bBot As String = MapDefault.LblLinBot
            ' Top and bottom text come from templates evaluated on the segment's end points.
            atPro.Add(key:="TOPLINE", value:=MapCommon.LinTplEval(BegPnt, EndPnt, bTop))
            atPro.Add(key:="BOTLINE", value:=MapCommon.LinTplEval(BegPnt, EndPnt, bBot))
            SupExtBlockRef.SetAttributes(bRef, atPro)

            ' Check for orientation code
            If AttOri = True Then SupExtBlockRef.AttrOrient(bRef)
        End If

        ' Register application AppName "DSMW_UPDATE" XData
        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")

        ' Attach XData
        Dim rbDat As New ResultBuffer
        rbDat.Add(New TypedValue(1001, "DSMW_UPDATE"))
        ' Every label made here carries the DD1 code, dynamic or not.
        rbDat.Add(New TypedValue(1000, "DD1"))
        bRef.UpgradeOpen()
        bRef.XData = rbDat

        ' The caller collects this id for the update step.
        Return bRef.ObjectId

    End Function

    ''' <summary>
    ''' Puts an MText holding a field with the figure's area or length at InsPnt and cross-links
    ''' label and figure through XData handles.
    ''' </summary>
    Private Sub AddFigLab(UseSiz As Double, InsPnt As Point3d, ObjOid As ObjectId, TplStr As String)

        ' Modify Tags
        Dim AppTxt As String = TplStr
        ' Field object reference to the figure by id; the tokens below append .Area or .Length and
        ' a format to it.
        Dim ObjTxt As String = "%<\AcObjProp Object(%<\_ObjId " & SupExtObjectId.AsString(ObjOid) & ">%)"
        ' Precision tokens 0 through 8 are expanded; other digits stay in the text as written.
        For a As Integer = 0 To 8
            ' [AC,n] becomes an Area field formatted as decimal units with n decimal places;
            ' "[AC,2]" gives two places.
            AppTxt = AppTxt.Replace("[AC," & a.ToString & "]", ObjTxt & ".Area \f " & DotNetSupp.GenStrings.InQuotes("%lu2%pr" & a.ToString, """") & ">%")
            ' [AA,n] is the same area field with a %ct8 factor added to its format string.
            AppTxt = AppTxt.Replace("[AA," & a.ToString & "]", ObjTxt & ".Area \f " & DotNetSupp.GenStrings.InQuotes("%lu2%pr" & a.ToString & "%ct8[2.295684113865932e-005]", """") & ">%")
            ' [PC,n] gives the figure's Length with n decimal places.
            AppTxt = AppTxt.Replace("[PC," & a.ToString & "]", ObjTxt & ".Length \f " & DotNetSupp.GenStrings.InQuotes("%lu2%pr" & a.ToString, """") & ">%")
        Next

        ' Start adding block
        Dim Tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.TopTransaction
        ' Model space is opened for write so the label can be added.
        Dim mSpa As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

        ' Make attribute record
        Using AppAtt As New MText
            ' Defaults first, so the attachment, height and location set next are kept.
            AppAtt.SetDatabaseDefaults()
            ' Centred on InsPnt, so the label sits on the centroid it was given.
            AppAtt.Attachment = AttachmentPoint.MiddleCenter
            AppAtt.TextHeight = UseSiz
            ' Location is the point the caller passed, the figure's centroid in Objects and
            ' PlnLabAdd.
            AppAtt.Location = InsPnt

            ' Append to ModelSpace and attach the field
            mSpa.AppendEntity(AppAtt)
            ' The MText must be in the database before a field can be attached to it.
            Tr.AddNewlyCreatedDBObject(AppAtt, True)
            ' Built from the expanded template; any tokens left over remain as plain text in the
            ' field's code.
            Dim fDat As Field = New Field(AppTxt, True)
            ' Evaluated before it is attached so the text shows the current value at once.
            fDat.Evaluate()
            ' The field becomes the MText's content, so the text follows the figure when fields
            ' update.
            AppAtt.SetField(fDat)
            Tr.AddNewlyCreatedDBObject(fDat, True)

            ' Register application AppName "DSMW_UPDATE" XData (On Label Line)...
            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
            Using rbBfr As New ResultBuffer
                ' Label XData: the application name, the FU1 code, then the figure's handle.
                rbBfr.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "DSMW_UPDATE"))
                rbBfr.Add(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "FU1"))
                ' Group 1005 keeps the figure's handle so the label can find its figure later.
                rbBfr.Add(New TypedValue(CInt(DxfCode.ExtendedDataHandle), ObjOid.Handle))
                AppAtt.XData = rbBfr
            End Using

            ' Add XREF to Object...
            Using BldEnt As Entity = ObjOid.GetObject(OpenMode.ForWrite)
                ' The figure gets the reverse link: FL1 and the label's handle.
                Using rbBfr As New ResultBuffer
                    rbBfr.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "DSMW_UPDATE"))
                    ' FL1 marks the figure as labelled, which tells it apart from the label's FU1.
                    rbBfr.Add(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), "FL1"))
                    ' The label's handle is read after it was added to the transaction, so it is
                    ' valid here.
                    rbBfr.Add(New TypedValue(CInt(DxfCode.ExtendedDataHandle), AppAtt.ObjectId.Handle))
                    ' Setting XData for "DSMW_UPDATE" replaces any earlier link the figure held,
                    ' so a figure keeps the link to its latest label only.
                    BldEnt.XData = rbBfr
                End Using
            End Using
        End Using
        mSpa.Dispose()

    End Sub

    ''' <summary>
    ''' Adds a slope label as an aligned dimension between two points, with text from the template,
    ''' and returns its id; needs an open top transaction.
    ''' </summary>
    Private Function AddSlpLab(BegPnt As Point3d, EndPnt As Point3d, LabTpl As String) As ObjectId

        ' Initialize
        Dim DimOid As ObjectId = ObjectId.Null
        ' The Textstyle value is replaced in both branches below by the MapSlpLab style id.
        Dim TxtOid As ObjectId = SupExtDatabase.ActDbs.Textstyle
        Dim LabPnt As Point3d = SupExtPoint3d.HalfWayTo(BegPnt, EndPnt)

        ' Create New Dimension Style For slopes
        Dim tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.TopTransaction

        ' Get the dimension table
        Dim dtl As DimStyleTable = tr.GetObject(SupExtDatabase.ActDbs.DimStyleTableId, OpenMode.ForRead)
        ' The MapSlpLab style is created on first use in the drawing and reused afterwards.
        If Not dtl.Has(name:="MapSlpLab") Then

            ' Create a our new dimension style
            Using ObjRec As New DimStyleTableRecord
                ObjRec.Name = "MapSlpLab"
                ObjRec.Dimasz = 0.0
                ObjRec.Dimcen = 0.0
                ' Both dimension-line halves, both extension lines and the arrowheads are turned
                ' off, so only the text shows.
                ObjRec.Dimsd1 = True
                ObjRec.Dimsd2 = True
                ' Extension lines are suppressed on both sides.
                ObjRec.Dimse1 = True
                ObjRec.Dimse2 = True
                ObjRec.Dimtmove = 2
                ' Scale is taken from DIMSCALE only when the style is created.
                ObjRec.Dimscale = Application.GetSystemVariable("DIMSCALE")
                ObjRec.Dimtih = False
                ObjRec.Dimtoh = False
                dtl.UpgradeOpen()
                dtl.Add(ObjRec)
                tr.AddNewlyCreatedDBObject(ObjRec, True)
                ' The new style's id is ready only after it is added to the table and the
                ' transaction.
                TxtOid = ObjRec.ObjectId
            End Using
        Else
            ' Reuses the existing style without changing its settings.
            Dim ObjRec As DimStyleTableRecord = tr.GetObject(dtl.Item("MapSlpLab"), OpenMode.ForRead)
            TxtOid = ObjRec.ObjectId
        End If

        ' Create the Entities and add them to model space
        Dim bTbl As BlockTable = tr.GetObject(SupExtDatabase.ActDbs.BlockTableId, OpenMode.ForRead)
        ' Appended to model space even if another space is current.
        Dim bTrc As BlockTableRecord = bTbl.Item(name:=BlockTableRecord.ModelSpace).GetObject(OpenMode.ForWrite)
        Using DimAli As New AlignedDimension
            DimAli.SetDatabaseDefaults()
            DimAli.XLine1Point = New Point3d(BegPnt.X, BegPnt.Y, BegPnt.Z)
            DimAli.XLine2Point = New Point3d(EndPnt.X, EndPnt.Y, EndPnt.Z)
            ' The dimension line and text pass through the midpoint of the two points, so the
            ' label lies on the segment.
            DimAli.DimLinePoint = New Point3d(LabPnt.X, LabPnt.Y, LabPnt.Z)
            ' Text sits at the midpoint itself.
            DimAli.TextPosition = New Point3d(LabPnt.X, LabPnt.Y, LabPnt.Z)
            DimAli.Elevation = LabPnt.Z
            DimAli.DimensionStyle = TxtOid
            ' The text is replaced by the template evaluated on the two points, so the measured
            ' distance is not shown unless the template asks for it.
            DimAli.DimensionText = MapCommon.SlpTplEval(BegPnt, EndPnt, LabTpl)
            bTrc.AppendEntity(DimAli)
            tr.AddNewlyCreatedDBObject(DimAli, True)
            DimOid = DimAli.ObjectId

            ' Register application AppName "DSMW_UPDATE" XData
            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
            Dim rb As New ResultBuffer
            rb.Add(New TypedValue(1001, "DSMW_UPDATE"))
            ' SL1 marks slope labels for later updates.
            rb.Add(New TypedValue(1000, "SL1"))
            DimAli.UpgradeOpen()
            DimAli.XData = rb
        End Using

        ' Return object ID
        Return DimOid

    End Function

    ''' <summary>
    ''' Inserts a LabTagBlk tag at InsPnt with the given rotation, writes TxtStr into its tag
    ''' attribute and links it to ObjOid through XData; needs an open top transaction.
    ''' </summary>
    Private Function AddTagLab(UseScl As Double, InsPnt As Point3d, RotAng As Double, TxtStr As String, TagStr As String, ObjOid As ObjectId) As ObjectId

        ' Create the Block reference and add it to model space
        Dim Tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.TopTransaction
        Dim mSpa As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite) ' Get ModelSpace
        Dim bTbl As BlockTable = SupExtDatabase.ActDbs.BlockTableId.GetObject(mode:=OpenMode.ForRead)
        Dim bTrc As BlockTableRecord = bTbl.Item(name:="LabTagBlk").GetObject(mode:=OpenMode.ForRead, openErased:=False)
        ' Inserted at the midpoint or arc midpoint the caller gives.
        Dim bRef As New BlockReference(position:=InsPnt, blockId:=bTbl.Item(name:="LabTagBlk"))
        bRef.SetDatabaseDefaults()
        ' Rotation comes from the caller; LineCurveTable has already turned it so the text reads
        ' upright.
        bRef.Rotation = RotAng
        ' Scaled by TEXTSIZE before the attributes are made so they inherit the scale.
        bRef.ScaleFactors = New Scale3d(SupExtDatabase.ActDbs.Textsize, SupExtDatabase.ActDbs.Textsize, SupExtDatabase.ActDbs.Textsize)
        mSpa.AppendEntity(bRef)
        Tr.AddNewlyCreatedDBObject(bRef, True)

        'Process All Attributes For Block (Create References)...
        If bTrc.HasAttributeDefinitions Then

            ' One attribute reference per attribute definition in the tag block.
            For Each Oid As ObjectId In bTrc

                Dim ent As Entity = Tr.GetObject(Oid, OpenMode.ForWrite)
                If TypeOf ent Is AttributeDefinition Then

                    ' Process attribute template
                    Dim aDef As AttributeDefinition = ent
                    Using aRef As New AttributeReference
                        aRef.SetDatabaseDefaults()
                        ' The reference's transform carries the rotation and scale to each
                        ' attribute.
                        aRef.SetAttributeFromBlock(aDef, bRef.BlockTransform)
                        bRef.AttributeCollection.AppendAttribute(aRef)
                        ' Only the attribute whose tag matches AttTag, upper-cased, gets the text;
                        ' any others keep their defaults.
                        If aRef.Tag.ToUpper = AttTag Then aRef.TextString = TxtStr
                        Tr.AddNewlyCreatedDBObject(aRef, True)
                    End Using
                End If
            Next
        End If

        ' Register application AppName "DSMW_UPDATE" XData
        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")

        ' Attach XData
        Dim rbDat As New ResultBuffer
        rbDat.Add(New TypedValue(1001, "DSMW_UPDATE"))
        ' The update code, e.g. "CT1" or "LT1", is stored before the handle; the Check option
        ' reads them at indexes 1 and 2.
        rbDat.Add(New TypedValue(1000, TagStr))
        ' Group 1005 stores the labelled segment's handle, which Check compares with what lies
        ' under the tag.
        rbDat.Add(New TypedValue(1005, ObjOid.Handle))
        bRef.UpgradeOpen()
        bRef.XData = rbDat

        ' Return object ID
        Return bRef.ObjectId

    End Function

    ''' <summary>
    ''' Returns the highest number among LabTagBlk tags whose text starts with TblTyp, or 0 when
    ''' there are none.
    ''' </summary>
    Private Function LastTagValue(ByRef TblTyp As String) As Integer

        ' Define Selection Filter
        Dim lFilter As New List(Of TypedValue)
        ' Starts at 0 so the first tag placed in a drawing without tags gets number 1.
        Dim LabVal As Integer = 0

        ' Add TAG filters
        lFilter.Add(New TypedValue(CInt(DxfCode.Start), "INSERT"))
        ' Only inserts named LabTagBlk are read, across the whole drawing.
        lFilter.Add(New TypedValue(CInt(DxfCode.BlockName), "LabTagBlk"))
        Dim sFilter As New SelectionFilter(lFilter.ToArray)

        ' Set selection
        Dim pss As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(sFilter)
        ' With no tags in the drawing the selection fails and 0 is returned.
        If pss.Status = PromptStatus.OK Then

            ' Loop AllSel object collection
            Using tr As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                ' Every matching insert is read; the highest valid number wins, whatever the
                ' selection order.
                For Each Oid As ObjectId In pss.Value.GetObjectIds

                    ' Get Atts per label
                    Dim Bref1 As BlockReference = Oid.GetObject(OpenMode.ForRead)
                    Dim Attr1 As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(Bref1)
                    If Attr1.ContainsKey(AttTag) Then

                        ' Get label tag value
                        Dim LabTxt As String = Attr1(AttTag)
                        Dim TagNum As Integer
                        If LabTxt.StartsWith(TblTyp) AndAlso Integer.TryParse(LabTxt.Substring(1), TagNum) Then
                            ' The text after the one-letter prefix counts only when it is a whole
                            ' number. "C12" yields 12; "CX" is passed over.
                            LabVal = Math.Max(LabVal, TagNum)
                        End If
                    End If
                Next
            End Using
        End If
        ' Add, Next and Objects build on this value; Add and Objects add one before using it.
        Return LabVal

    End Function

End Module
