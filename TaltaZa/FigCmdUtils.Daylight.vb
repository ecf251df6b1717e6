' Runs two drawing commands against the active document: Daylight, which pushes an open figure out
' to a selected surface at cut or fill slopes, and DeleteLabels, which erases labels tied to
' chosen figures. Daylight keeps its five settings under one registry subkey. It loops on a prompt
' that either changes and saves a setting or takes a figure, and one figure pick ends the loop.
' For each point along the figure it tilts a segment by a slope percentage, intersects it with the
' surface, draws a 3D polyline through the results and can group vertex projection lines.
' DeleteLabels gathers the chosen figures' ids and points, then scans every entity carrying
' DSMW_UPDATE extended data and erases, in one transaction, those that refer to a figure by
' handle, field text or insertion position.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports BrxMgd = Teigha.Runtime

Imports DotNetSupp

Imports LibDwyer
Imports LibPolygon
Imports LibTiffNet

Imports Teigha.Colors


Partial Module FigCmdUtils
#Region "Daylight"

    ''' <summary>
    ''' Each figure pick runs one pass inside a single transaction, and the transaction is committed
    ''' even when surface selection fails or the figure is closed.
    ''' </summary>
    Public Sub Daylight()

        ' Clears transient graphics and command help left by earlier commands before the first
        ' prompt.
        SupExtEditor.DrawClear(SupExtEditor.ActEdt)
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        'Declarations
        Dim PrvCutSlp As Double
        ' The Prv* values hold the current settings, read from the registry and written back as
        ' soon as a keyword changes one, so they carry over to later runs.
        Dim PrvFilSlp As Double
        Dim PrvDenVal As Double
        Dim PrvOvrDir As String
        Dim PrvPrjLin As String

        Dim brkdne As Boolean = False
        ' The one registry subkey that every Daylight setting is read from and written to.
        Dim SubKey As String = "FigDrwDay"

        Dim PtsObjId As ObjectId = ObjectId.Null

        'Get Values
        PrvCutSlp = GenRegistry.RegGetValue("TaltaZa", SubKey, "CutSlp", 25.0)
        ' Defaults apply when nothing is stored: 25 percent cut and fill slopes, densify off (0),
        ' no direction override and projection lines on.
        PrvFilSlp = GenRegistry.RegGetValue("TaltaZa", SubKey, "FilSlp", 25.0)
        PrvDenVal = GenRegistry.RegGetValue("TaltaZa", SubKey, "DenVal", 0.0)
        PrvOvrDir = GenRegistry.RegGetValue("TaltaZa", SubKey, "OvrDir", "None")
        PrvPrjLin = GenRegistry.RegGetValue("TaltaZa", SubKey, "PrjLin", "Yes")

        'Get Options Loop
        While brkdne = False
            'Get User Option
            SupExtEditor.EchoString(
                SupExtEditor.ActEdt,
                String.Format(
                        "DS> Cut:{0}, Fill:{1}, Densify:{2}, Override:{3}, Projections:{4}",
                        PrvCutSlp.ToString("0.0000"),
                        PrvFilSlp.ToString("0.0000"),
                        PrvDenVal.ToString("0.00"),
                        PrvOvrDir,
                        PrvPrjLin), True)

            ' A keyword ends up in StringResult with Keyword status, a picked entity gives OK, and
            ' Enter gives None.
            Dim PntOpt As New Bricscad.EditorInput.PromptEntityOptions("" & vbCrLf & "DS> Open Figure:")
            PntOpt.Keywords.Add("Cut")
            PntOpt.Keywords.Add("Fill")
            PntOpt.Keywords.Add("Densify")
            PntOpt.Keywords.Add("Override")
            PntOpt.Keywords.Add("Projections")

            ' With Enter allowed, a None result matches none of the branches below, so the loop
            ' just prompts again.
            PntOpt.AllowNone = True

            'Filter
            Dim TypVal As List(Of TypedValue) = New List(Of TypedValue)
            ' This filter list is built but never handed to the entity prompt; the prompt
            ' restricts the pick by class instead.
            TypVal.Add(
                    New TypedValue(CInt(DxfCode.Start),
                        "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))

            ' The reject message is set before AddAllowedClass because the editor API needs a
            ' reject message to exist before any allowed class is added.
            PntOpt.SetRejectMessage("" & vbCrLf & "DS> Select a curve.")
            ' False accepts any class derived from Curve, not only Curve itself.
            PntOpt.AddAllowedClass(GetType(Curve), False)

            Dim PntRes As Bricscad.EditorInput.PromptEntityResult = SupExtEditor.ActEdt.GetEntity(PntOpt)

            ' Only this branch and the Cancel branch set brkdne, so the loop ends after one figure
            ' pass or on cancel.
            If PntRes.Status = PromptStatus.OK Then

                'Open Transaction
                Using LocTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    'Open BlockTable
                    Dim BlkTblRec As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

                    ' The surface is chosen after the figure, and its name (SurNam) is what every
                    ' elevation lookup and intersection below uses.
                    Dim SurSel As Surfaces.SurfaceInfo = Surfaces.EditorSelect

                    If SurSel.ValRes = True Then

                        'Open Figure
                        Dim OrgCrv As Curve = PntRes.ObjectId.GetObject(OpenMode.ForWrite)

                        'Clone the Figure
                        Using CloCrv As Curve = OrgCrv.Clone
                            'Check Figure Open
                            If CloCrv.Closed = False Then
                                'Get Vertex Points
                                Dim DenPts As List(Of Point3d)
                                ' The vertex points are kept apart from the densified list because
                                ' later only segments that begin exactly on a vertex get a
                                ' projection line.
                                Dim VerPts As List(Of Point3d) = SupExtCurve.Points(CloCrv, New PointParms())

                                'Density
                                DenPts = New List(Of Point3d)
                                ' A densify value of exactly 0 means vertices only; any other
                                ' value is passed to Densified as the target spacing.
                                If PrvDenVal = 0.0 Then

                                    DenPts.AddRange(VerPts.ToArray)
                                Else
                                    DenPts = SupExtCurve.Densified(CloCrv, PrvDenVal)
                                End If

                                'Get Picked Point
                                Dim PntOpt01 As New Bricscad.EditorInput.PromptPointOptions("" & vbCrLf & "DS> Pick Side:")

                                ' The picked side point sets both the side of the figure that the
                                ' work goes to and the cutoff length.
                                Dim PntRes01 As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(PntOpt01)

                                If PntRes01.Status = PromptStatus.OK Then
                                    ' The start time is taken here so the final message can report
                                    ' how many seconds the build took.
                                    Dim strPrc As Date = Now
                                    Dim dblDst, dblOff As Double

                                    'Get Offset Distance
                                    SupExtCurve.PointDistOffset(CloCrv, PntRes01.Value, dblDst, dblOff)

                                    'Get Side of Selected Figure 
                                    Dim strSid As String = IIf(dblOff < 0.0, "Left", "Right")

                                    ' The side label comes from the sign of the offset: negative
                                    ' gives Left, and zero or positive gives Right.
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> [" & strSid & "] Building ... ", False)

                                    'Get Bisector Cut off Length (face and edge deep)
                                    Dim cutOffLen As Double = ExtMath.Distance(DenPts(0), PntRes01.Value, False)

                                    ' Collects ids of the projection lines drawn later so that
                                    ' they can be grouped together at the end.
                                    Dim gndLin As New List(Of ObjectId)
                                    ' The cutoff length is the distance from the first point to
                                    ' the picked point, for example 5 when the first point is
                                    ' (0,0) and the pick is (3,4). It is used both as the segment
                                    ' length and as the run for the slope rise. The side flag is
                                    ' True only for a strictly positive offset.
                                    Dim bisLin As List(Of Segment) = SupExtPoint3d.Bisectors(DenPts, cutOffLen, dblOff > 0.0)

                                    'Project Points
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> [" & strSid & "] Building, Projecting ... ", False)
                                    Dim prjLin As New List(Of Segment)
                                    For Each bisSeg As Segment In bisLin

                                        'Initialize
                                        Dim begPnt As Point3d = bisSeg.BegPnt
                                        Dim endPnt As Point3d = bisSeg.EndPnt
                                        Dim slpPnt As Point3d
                                        Dim prjPnt As Point3d

                                        ' The new end elevation starts from the segment end's own
                                        ' Z and is then raised or lowered by the slope.
                                        Dim d As Double = endPnt.Z

                                        Dim srcElv, endElv As Double

                                        'Determine Cut/Fill Direction for Deadend
                                        If PrvOvrDir = "None" Then
                                            ' With no override, the surface elevation under the
                                            ' segment start decides between cut and fill for each
                                            ' segment on its own.
                                            srcElv = Surfaces.ElevAtPoint(bisSeg.BegPnt, SurSel.SurNam)
                                            ' Only an elevation above -9999 triggers the shift;
                                            ' otherwise d stays at the end's original Z.
                                            If srcElv > -9999 Then
                                                ' When the surface lies above the figure point the
                                                ' end is raised (cut); when it is equal or below,
                                                ' the end is lowered (fill).
                                                If srcElv > bisSeg.BegPnt.Z Then
                                                    ' The slope is a percentage of the run, so a cutoff
                                                    ' length of 10 with a 25 percent cut slope raises
                                                    ' the end by 10 × 0.25 = 2.5.
                                                    d += cutOffLen * (PrvCutSlp / 100)
                                                Else
                                                    d -= cutOffLen * (PrvFilSlp / 100)
                                                End If
                                            End If
                                        ElseIf PrvOvrDir = "Up" Then
                                            ' Up and Down skip the surface test and apply the cut
                                            ' rise or the fill drop to every segment.
                                            d += cutOffLen * (PrvCutSlp / 100)
                                        ElseIf PrvOvrDir = "Down" Then
                                            d -= cutOffLen * (PrvFilSlp / 100)
                                        End If

                                        'Set End Point Elevation
                                        SupExtPoint3d.SetElevAbsolute(endPnt, d)

                                        'Project Endpoint to Surface
                                        prjPnt = Surfaces.Intersection(SurSel.SurNam, begPnt, endPnt)

                                        If prjPnt.Equals(slpPnt) = False Then
                                            ' The segment end is moved to the surface
                                            ' intersection, so the polyline below follows ground
                                            ' contact points.
                                            bisSeg.EndPnt = prjPnt
                                        End If

                                        ' Every segment goes into the list in bisector order,
                                        ' whether or not its end was replaced.
                                        prjLin.Add(bisSeg)

                                    Next

                                    'Edge Condition
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> [" & strSid & "] Building, Projecting, Edging ... ", False)
                                    Dim fndPts As New List(Of Point3d)
                                    For Each Seg As Segment In prjLin

                                        ' The vertex check uses exact Point3d equality, so
                                        ' segments that start on densified points in between get
                                        ' no line.
                                        If PrvPrjLin = "Yes" And VerPts.Contains(Seg.BegPnt) Then

                                            ' Each projection line runs from the figure vertex to
                                            ' its surface end point in model space.
                                            Dim LinId As ObjectId = SupExtBlockRec.AddLine(BlkTblRec, Seg.BegPnt, Seg.EndPnt)

                                            gndLin.Add(LinId)

                                        End If

                                        'Add't Points
                                        fndPts.Add(Seg.EndPnt)

                                    Next

                                    'Create Polyline
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> [" & strSid & "] Building, Projecting, Edging, Drawing ... ", False)
                                    ' The points arrive here in order along the figure and form
                                    ' an open 3D polyline.
                                    Using PolLin As New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(fndPts), False)
                                        'Appends the entity to the database.
                                        PolLin.SetDatabaseDefaults()
                                        ' The new polyline takes on the source figure's entity
                                        ' properties such as layer and color.
                                        PolLin.SetPropertiesFrom(CloCrv)
                                        BlkTblRec.AppendEntity(PolLin)
                                        ' The polyline is appended to model space before the
                                        ' transaction is told about it, as a new object must first
                                        ' have an owner.
                                        LocTrans.AddNewlyCreatedDBObject(PolLin, True)
                                        'Figure All Points ObjectId
                                        PtsObjId = PolLin.ObjectId
                                    End Using

                                    'Group General Resulting Figures
                                    If PrvPrjLin = "Yes" AndAlso gndLin.Count > 0 Then

                                        ' A key made from the current date and time names the new
                                        ' group in the group dictionary.
                                        Dim DctKey As String = GenDateTime.DateTimeKey(Nothing)

                                        Dim BlkRefGrpDct As DBDictionary = SupExtDatabase.ActDbs.GroupDictionaryId.GetObject(OpenMode.ForWrite)
                                        Dim pEdbGrp As Group = New Group("Added: " & Format(Now, ""), True)

                                        ' The group is put into the dictionary and the transaction
                                        ' before members are appended, since a group has to be in
                                        ' the database to accept entities.
                                        BlkRefGrpDct.SetAt(DctKey, pEdbGrp)
                                        LocTrans.AddNewlyCreatedDBObject(pEdbGrp, True)

                                        Dim btrBlkRefIdCol As ObjectIdCollection = SupExtObjectId.ToCollection(gndLin)

                                        pEdbGrp.Append(btrBlkRefIdCol)

                                    End If

                                    ' Reports total elapsed time since the side point was picked,
                                    ' to four decimals.
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> [" & strSid & "] Building, Projecting, Edging, Drawing ... " & Now.Subtract(strPrc).TotalSeconds.ToString("0.0000 Seconds"), True)

                                    'Kick Out
                                    GenSystem.DoEvents()
                                End If
                            Else
                                ' Closed figures are only reported; nothing is drawn for them.
                                SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Selected Figure Closed !!!", True)
                            End If
                        End Using

                    Else
                        SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Error Selecting Surface !!!", True)
                    End If

                    'Close Her Up
                    LocTrans.Commit()

                End Using

                ' After any figure pick, whatever its outcome, the command ends instead of
                ' prompting again.
                brkdne = True

            ElseIf PntRes.Status = PromptStatus.Keyword Then

                Select Case PntRes.StringResult
                    Case "Cut"
                        ' GetSlope updates the value it is passed, and the registry is written
                        ' only when it reports success.
                        If ComSupport.GetSlope(SupExtEditor.ActEdt, "Cut Value", PrvCutSlp) = True Then
                            GenRegistry.RegPutValue("TaltaZa", SubKey, "CutSlp", PrvCutSlp)
                        End If
                    Case "Fill"
                        If ComSupport.GetSlope(SupExtEditor.ActEdt, "Fill Value", PrvFilSlp) = True Then
                            GenRegistry.RegPutValue("TaltaZa", SubKey, "FilSlp", PrvFilSlp)
                        End If
                    Case "Densify"
                        Dim dblOpt As New Bricscad.EditorInput.PromptDoubleOptions("" & vbCrLf & "DS> Densify Target:")
                        ' Zero is allowed because 0 is the value that turns densifying off; any
                        ' status other than OK keeps the old value.
                        dblOpt.AllowZero = True
                        dblOpt.AllowNone = True
                        dblOpt.DefaultValue = PrvDenVal

                        Dim dblRes As Bricscad.EditorInput.PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(dblOpt)

                        If dblRes.Status = PromptStatus.OK Then
                            PrvDenVal = dblRes.Value
                            GenRegistry.RegPutValue("TaltaZa", SubKey, "DenVal", PrvDenVal)
                        End If
                    Case "Override"
                        Dim strOpt As New Bricscad.EditorInput.PromptKeywordOptions("" & vbCrLf & "DS> Override:")
                        strOpt.Keywords.Add("Up")
                        strOpt.Keywords.Add("Down")
                        strOpt.Keywords.Add("None")
                        ' The current override is the default keyword, so the prompt shows what is
                        ' in effect.
                        strOpt.Keywords.Default = PrvOvrDir
                        strOpt.AllowNone = True

                        Dim strRes As Bricscad.EditorInput.PromptResult = SupExtEditor.ActEdt.GetKeywords(strOpt)

                        ' Either OK or Keyword status is taken; any other result leaves the
                        ' direction unchanged.
                        If strRes.Status = PromptStatus.OK Or strRes.Status = PromptStatus.Keyword Then
                            PrvOvrDir = strRes.StringResult
                            GenRegistry.RegPutValue("TaltaZa", SubKey, "OvrDir", PrvOvrDir)
                        End If
                    Case "Projections"
                        ' Projections has no prompt of its own: each use flips Yes and No and
                        ' saves the result at once.
                        PrvPrjLin = IIf(PrvPrjLin = "Yes", "No", "Yes")
                        GenRegistry.RegPutValue("TaltaZa", SubKey, "PrjLin", PrvPrjLin)
                End Select

            ElseIf PntRes.Status = PromptStatus.Cancel Then

                ' Cancel is the only way to leave the loop without picking a figure.
                brkdne = True

            End If

        End While

    End Sub

#End Region

#Region "Delete General Segment Labels"

    ''' <summary>
    ''' Erases labels linked to the selected figures. A label is linked in one of three ways: a
    ''' handle in its DSMW_UPDATE data, a figure id inside an MText field, or a block insertion
    ''' point that equals a figure point.
    ''' </summary>
    Public Sub DeleteLabels()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        'Selection Filter 
        Dim SelFltLst As New List(Of TypedValue)
        SelFltLst.Add(
            New TypedValue(CInt(DxfCode.Start),
                    "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))

        'Select Objects
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
        ' The type filter on DXF entity names limits the selection to curve-like figures.
        Dim PlnSelSet As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter(SelFltLst.ToArray))

        'Check OK
        If PlnSelSet.Status = PromptStatus.OK Then

            Dim SelFltSegLab As New List(Of TypedValue)
            ' Every entity in the drawing that carries DSMW_UPDATE extended data is a candidate
            ' label, whatever figures were picked.
            SelFltSegLab.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "DSMW_UPDATE"))
            Dim SelFltObj As New SelectionFilter(SelFltSegLab.ToArray)
            'Select Objects
            Dim PntSelSet As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(New SelectionFilter(SelFltSegLab.ToArray))

            'Check OK
            If PntSelSet.Value IsNot Nothing Then

                Dim GenLabPnt As New List(Of ObjectId)
                Dim LabAryPlns As New List(Of ObjectId)
                Dim InsPntAry As New List(Of Point3d)

                'Open Transaction
                Using LocTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                    'Get Array of Planners - Insertion Points
                    For Each ObjId As ObjectId In PlnSelSet.Value.GetObjectIds

                        'Get CAD Object
                        Dim CirEnt As Entity = ObjId.GetObject(OpenMode.ForRead)

                        'Get Coordinate Points
                        Dim CirPts As List(Of Point3d) = SupExtTransform.GetPoints(CirEnt.ObjectId)

                        'Add to Point Array
                        For Each InsPnt As Point3d In CirPts
                            ' All coordinate points of every selected figure are pooled, and the
                            ' pool is later matched against block reference positions.
                            SupExtPoint3d.CheckAdd(InsPntAry, InsPnt)
                        Next

                        'Add to Planner ObjectId Array
                        LabAryPlns.Add(ObjId)
                    Next

                    'Array to Hold Array Details
                    For Each ObjId As ObjectId In PntSelSet.Value.GetObjectIds

                        'Initialize
                        Dim AryUpd As Boolean = False

                        'Get the Dictionary
                        Dim CadEnt As Entity = ObjId.GetObject(OpenMode.ForWrite)

                        'Check Validity
                        If CadEnt.XData Is Nothing = False Then

                            'Loop 
                            For Each Val As TypedValue In CadEnt.GetXDataForApplication("DSMW_UPDATE").AsArray
                                ' Only handle entries in the extended data are checked, and each
                                ' one is turned into an ObjectId to compare with the selected
                                ' figures.
                                If Val.TypeCode = DxfCode.ExtendedDataHandle Then
                                    Dim OwnObjId As ObjectId = SupExtObjectId.ObjMix2Oid(Val.Value)
                                    'Is this Label associated to a Planner?
                                    If LabAryPlns.Contains(OwnObjId) Then
                                        'Add to Delete List
                                        SupExtObjectId.CheckAdd(GenLabPnt, ObjId)
                                        'Check for Work
                                        AryUpd = True
                                    End If
                                End If
                            Next

                            'Continue
                            If AryUpd = False Then
                                'Convert to Text
                                If TypeOf CadEnt Is MText Then
                                    'Convert to Specific Type
                                    Dim MtxEnt As MText = CadEnt
                                    'Get String Items 
                                    Dim FldStrLst As List(Of String) = SupExtText.FieldStrings(MtxEnt)
                                    'Loop
                                    For Each FldStr As String In FldStrLst
                                        'Loop
                                        For Each LabPnt As ObjectId In LabAryPlns
                                            ' An MText label counts as linked when any of its
                                            ' field strings contains the text form of a selected
                                            ' figure's id; only labels without a handle match
                                            ' reach this test.
                                            If FldStr.Contains(SupExtObjectId.AsString(LabPnt)) Then
                                                'Add to Delete List
                                                SupExtObjectId.CheckAdd(GenLabPnt, MtxEnt.ObjectId)
                                                'Exit
                                                Exit For
                                            End If
                                        Next
                                    Next
                                Else
                                    'Block
                                    If TypeOf CadEnt Is BlockReference Then
                                        'Convert to Specific Type
                                        Dim BlkRef As BlockReference = CadEnt
                                        'Is this label associated to a Planner?
                                        If InsPntAry.Contains(BlkRef.Position) Then
                                            'Add to Delete List
                                            SupExtObjectId.CheckAdd(GenLabPnt, ObjId)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Next

                    'Erase
                    SupExtDatabase.ObjectErase(SupExtDatabase.ActDbs, GenLabPnt)

                    'Save Database
                    LocTrans.Commit()

                End Using
            Else
                'Notify Labels are missing
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No General Segment Labels Found !!!", True)

            End If

        End If

    End Sub
#End Region

End Module
