' Four editor commands for selected curve figures: offsetting them, moving the start point of a
' closed figure, tabulating vertex stations and coordinates, and toggling a label overrule. Each
' command first clears the command help, then prompts through ActEdt, stopping quietly when any
' prompt is cancelled. Offsets and Overrules read their defaults from, and save the user's answers
' to, registry values under "TaltaZa", so the next run offers the last values. Output fills a
' DataGridView and passes it to PromptOutput. Overrules copies the dialog settings into the shared
' AppOvrObj and registers or removes it per entity class; its PrcActTog flag decides whether a
' call shows the dialog or turns the labels off.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports ExtMath
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp.GenProj
Imports DotNetSupp.GenRegistry
Imports DotNetSupp.GenStrings
Imports GenFigures
Imports SupExtCurve
Imports SupExtDatabase
Imports SupExtEditor

Partial Module FigCmdUtils

    ''' <summary>
    ''' Prompts in a fixed order: selection, horizontal distance, vertical distance, flow direction.
    ''' Each later prompt runs only when the earlier one returned OK.
    ''' </summary>
    Public Sub Offsets()

        SetCommandHelp(ActEdt, "")

        ActEdt.WriteMessage("" & vbLf & "DS> Select Figures ...")

        Dim SlcFlt As SelectionFilter
        Dim FltLst As New List(Of TypedValue)
        ' DXF group code 0 is the entity type, so the selection accepts only these type names,
        ' comma-separated.
        FltLst.Add(New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        SlcFlt = New SelectionFilter(FltLst.ToArray)
        Dim SlcEnts As PromptSelectionResult = ActEdt.GetSelection(SlcFlt)
        If SlcEnts.Status = PromptStatus.OK Then
            Dim DstOpt As New PromptDoubleOptions(vbNewLine & "DS> Horizontal Distance:")
            ' The registry value from the last successful run is the default; 10.0 is used when
            ' none is stored.
            DstOpt.DefaultValue = RegGetValue("TaltaZa", "FigDrwOfs", "HorDis", 10.0)
            Dim DstRes As PromptDoubleResult = ActEdt.GetDouble(DstOpt)
            If DstRes.Status = PromptStatus.OK Then
                Dim ElvOpt As New PromptDoubleOptions(vbNewLine & "DS> Vertical Distance:")
                ElvOpt.DefaultValue = RegGetValue("TaltaZa", "FigDrwOfs", "VerDis", 0.0)
                Dim ElvRes As PromptDoubleResult = ActEdt.GetDouble(ElvOpt)
                If ElvRes.Status = PromptStatus.OK Then
                    Dim FldOpt As New PromptKeywordOptions(vbNewLine & "DS> Flow Direction:")
                    FldOpt.Keywords.Add("Both")
                    FldOpt.Keywords.Add("Normal")
                    FldOpt.Keywords.Add("Reversed")
                    FldOpt.Keywords.Default = RegGetValue("TaltaZa", "FigDrwOfs", "FloDir", "Normal")
                    Dim FldRes As PromptResult = ActEdt.GetKeywords(FldOpt)
                    ' A keyword answer reports Keyword status, and accepting the default with
                    ' Enter can report OK, so both statuses are accepted.
                    If FldRes.Status = PromptStatus.OK Or FldRes.Status = PromptStatus.Keyword Then
                        Dim OfsLst As New List(Of ObjectId)
                        ' The answers are saved only after all three prompts succeed, so a
                        ' cancelled run keeps the previous defaults.
                        RegPutValue("TaltaZa", "FigDrwOfs", "FloDir", FldRes.StringResult)
                        RegPutValue("TaltaZa", "FigDrwOfs", "HorDis", DstRes.Value)
                        RegPutValue("TaltaZa", "FigDrwOfs", "VerDis", ElvRes.Value)
                        Using CurTrs As Transaction = ActDbs.TransactionManager.StartTransaction
                            For Each Enti As ObjectId In SlcEnts.Value.GetObjectIds
                                ' ObjectId.GetObject opens through the top transaction, which is
                                ' CurTrs here. An MLINE passes the filter but is not a Curve, so
                                ' the cast gives Nothing and it is skipped.
                                Dim CurCrv As Curve = TryCast(Enti.GetObject(OpenMode.ForRead), Curve)
                                If CurCrv Is Nothing Then Continue For
                                ' "Both" becomes two calls with the codes "N" and "R". Otherwise
                                ' the chosen keyword text is passed unchanged.
                                If FldRes.StringResult = "Both" Then
                                    OfsLst.AddRange(SupExtCurve.Offsets(CurCrv, "N", DstRes.Value, ElvRes.Value))
                                    OfsLst.AddRange(SupExtCurve.Offsets(CurCrv, "R", DstRes.Value, ElvRes.Value))
                                Else
                                    OfsLst.AddRange(SupExtCurve.Offsets(CurCrv, FldRes.StringResult, DstRes.Value, ElvRes.Value))
                                End If
                            Next
                            ' Committing keeps any changes made inside the transaction. Disposing
                            ' it without Commit would abort them.
                            CurTrs.Commit()
                        End Using
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works on one picked entity. Only a closed figure goes on to the point prompt and FigOrigin;
    ''' any other figure gets a message.
    ''' </summary>
    Public Sub Origin()

        SetCommandHelp(ActEdt, "")

        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Figure: ")
        Dim FltLst As New List(Of TypedValue)
        FltLst.Add(New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(EntOpt)
        If EntRes.Status = PromptStatus.OK Then
            Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
            Using CurTrs As Transaction = CurDbs.TransactionManager.StartTransaction
                ' Opened for write inside CurTrs, which stays open while FigOrigin runs with the
                ' same ObjectId.
                Dim CurEnt As Entity = EntRes.ObjectId.GetObject(OpenMode.ForWrite)
                If SupExtEntity.IsClosed(CurEnt) Then
                    ' OSMODE is saved so the user's object snap setting can be restored after the
                    ' pick. The value 1 set below is the endpoint snap that the message announces.
                    Dim OldOsm As Short = Application.GetSystemVariable("OSMODE")
                    EchoString(ActEdt, "DS> Osnap set to EndPoint ...", True)
                    Application.SetSystemVariable("OSMODE", 1)
                    Dim OrgOpt As New PromptPointOptions(vbNewLine & "DS> Pick New Origin Point:")
                    Dim OrgRes As PromptPointResult = ActEdt.GetPoint(OrgOpt)
                    If OrgRes.Status = PromptStatus.OK Then
                        ' FigOrigin receives the ObjectId and the picked point, not the opened
                        ' entity.
                        FigOrigin(EntRes.ObjectId, OrgRes.Value)
                    End If
                    ' The restore runs whether the point was picked or the prompt was cancelled.
                    Application.SetSystemVariable("OSMODE", OldOsm)
                Else
                    EchoString(ActEdt, "DS> Selected Figure is Not Closed !!!", True)
                End If
                ' Commit runs on both the closed and the not-closed path.
                CurTrs.Commit()
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Builds one header row per figure and one row per vertex. A radius row is inserted between
    ''' two vertices when the segment joining them is an arc.
    ''' </summary>
    Public Sub Output()

        SetCommandHelp(ActEdt, "")

        ActEdt.WriteMessage("" & vbLf & "DS> Select Figures ...")

        Dim SlcFlt As SelectionFilter
        Dim FltLst As New List(Of TypedValue)
        FltLst.Add(New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        SlcFlt = New SelectionFilter(FltLst.ToArray)
        Dim SlcEnts As PromptSelectionResult = ActEdt.GetSelection(SlcFlt)
        If SlcEnts.Status = PromptStatus.OK Then
            Using CurTrs As Transaction = ActDbs.TransactionManager.StartTransaction
                ' The grid is used only as an in-memory table for PromptOutput, and the Using
                ' block disposes it afterwards.
                Using DrvCst As New DataGridView
                    DrvCst.AllowUserToAddRows = False
                    DrvCst.RowHeadersVisible = False
                    DrvCst.Columns.Add("COL000", "Name")
                    DrvCst.Columns.Add("COL001", "Station")
                    DrvCst.Columns.Add("COL002", "Northing")
                    DrvCst.Columns.Add("COL003", "Easting")
                    DrvCst.Columns.Add("COL004", "Elevation")
                    DrvCst.Columns.Add("COL005", "Radius")
                    For Each CurObj As ObjectId In SlcEnts.Value.GetObjectIds
                        Dim CurEnt As Entity = CurTrs.GetObject(CurObj, OpenMode.ForRead)
                        ' GetData and GetNameDesc run before the Curve check below, so they also
                        ' receive entities that are then skipped.
                        Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(CurEnt)
                        Dim TagNam As String = GetNameDesc(CurEnt).Item1
                        Dim CurCrv As Curve = TryCast(CurEnt, Curve)
                        If CurCrv Is Nothing Then Continue For
                        ' The header row carries only the figure name; its data columns are empty
                        ' strings.
                        DrvCst.Rows.Add(TagNam, "", "", "", "", "")
                        ' PrvPnt and PrvBlg hold the previous vertex, because a bulge describes
                        ' the segment that starts at its vertex. The radius row for that segment
                        ' is therefore written before the next vertex row.
                        Dim PrvBlg As Double = 0.0
                        Dim PrvPnt As Point3d = New Point3d()
                        For Cnt = 0 To VtxLst.Count - 1
                            Dim CurVtx As Vertex3d = VtxLst(Cnt)
                            ' The station is the distance along the curve from its start to the
                            ' vertex point.
                            Dim VtxDis As Double = CurCrv.GetDistAtPoint(CurVtx.Point)
                            ' The first vertex has no previous segment, and a zero bulge means a
                            ' straight segment, so neither case gets a radius row.
                            If Cnt > 0 AndAlso PrvBlg <> 0.0 Then
                                Dim CurDst As Double = Distance(PrvPnt, CurVtx.Point, False)
                                ' The bulge is the tangent of a quarter of the arc's included
                                ' angle, so Atan(|bulge|)*2 is half that angle, and radius =
                                ' (chord/2)/sin(half angle). For example, bulge 1 with chord 10
                                ' gives Atan(1)*2 = pi/2, sin = 1, and a radius of 5.
                                Dim CurLen As Double = Math.Abs(CurDst / 2.0 / Math.Sin(Math.Atan(Math.Abs(PrvBlg)) * 2.0))
                                DrvCst.Rows.Add("", "", "", "", "", CurLen)
                            End If
                            ' Northing takes the Y coordinate and Easting the X coordinate,
                            ' matching the column order set above.
                            DrvCst.Rows.Add("", VtxDis, CurVtx.Point.Y, CurVtx.Point.X, CurVtx.Point.Z, "")
                            PrvPnt = CurVtx.Point
                            PrvBlg = CurVtx.Bulge
                        Next
                    Next
                    PromptOutput(DrvCst)
                End Using
                CurTrs.Commit()
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Works as a toggle. When PrcActTog is off, it shows the options dialog and applies the
    ''' settings. When it is on, it only turns the labels off.
    ''' </summary>
    Public Sub Overrules()

        SetCommandHelp(ActEdt, "")

        Dim FigKey As String = "FigLabInf"

        If AppOvrObj.PrcActTog = False Then
            Using CurDlg As New FigLabelOpt
                ' Offers colour indices 1 to 255; the stored or chosen text becomes DrwLabCol.
                For Col = 1 To 255
                    CurDlg.ColVal.Items.Add(Col.ToString)
                Next
                CurDlg.ColVal.Text = RegGetValue("TaltaZa", FigKey, "ColVal", "1")
                CurDlg.LabArc.Checked = RegGetValue("TaltaZa", FigKey, "LabArc", False)
                CurDlg.LabLin.Checked = RegGetValue("TaltaZa", FigKey, "LabLin", False)
                CurDlg.LabFac.Checked = RegGetValue("TaltaZa", FigKey, "LabFac", False)
                CurDlg.LabFea.Checked = RegGetValue("TaltaZa", FigKey, "LabFea", True)
                CurDlg.LabPln.Checked = RegGetValue("TaltaZa", FigKey, "LabPln", False)
                CurDlg.LabPl3.Checked = RegGetValue("TaltaZa", FigKey, "LabPl3", True)
                CurDlg.DrwCol.Checked = RegGetValue("TaltaZa", FigKey, "DrwCol", False)
                CurDlg.DrwSeg.Checked = RegGetValue("TaltaZa", FigKey, "DrwSeg", True)
                CurDlg.DrwVtx.Checked = RegGetValue("TaltaZa", FigKey, "DrwVtx", True)
                CurDlg.MinLen.Value = RegGetValue("TaltaZa", FigKey, "MinLen", 0.0)
                CurDlg.RefObj.Checked = RegGetValue("TaltaZa", FigKey, "RefObj", True)
                CurDlg.SegArr.Checked = RegGetValue("TaltaZa", FigKey, "SegArr", True)
                CurDlg.SegGrd.Checked = RegGetValue("TaltaZa", FigKey, "SegGrd", True)
                CurDlg.SegDis.Checked = RegGetValue("TaltaZa", FigKey, "SegDis", True)
                CurDlg.VtxTic.Checked = RegGetValue("TaltaZa", FigKey, "VtxTic", True)
                CurDlg.VtxSta.Checked = RegGetValue("TaltaZa", FigKey, "VtxSta", True)
                CurDlg.VtxElv.Checked = RegGetValue("TaltaZa", FigKey, "VtxElv", True)
                CurDlg.VtxLhl.Checked = RegGetValue("TaltaZa", FigKey, "VtxLhl", False)
                CurDlg.VtxOhl.Checked = RegGetValue("TaltaZa", FigKey, "VtxOhl", False)
                ' The colour table is stored as ColCnt plus one string value per row, named
                ' Col000, Col001 and so on. Each string holds four fields joined by "¦": slope
                ' value, then R, G and B.
                Dim ColNum As Integer = RegGetValue("TaltaZa", FigKey, "ColCnt", 0)
                If ColNum > 0 Then
                    For Ind = 0 To ColNum - 1
                        Dim ColStr As String = RegGetValue("TaltaZa", FigKey, "Col" & Format(Ind, "000"), "")
                        ' The split must yield at least four fields, or SubLst(3) throws.
                        Dim SubLst As New List(Of String)(ColStr.Split("¦"c))
                        CurDlg.WrkGrd.Rows.Add(SubLst(0), SubLst(1), SubLst(2), SubLst(3))
                    Next
                    ' With saved rows, the dialog's GenSmp button handler is run. With no saved
                    ' rows, default range values and colours are filled in and RngBld is run
                    ' instead.
                    CurDlg.GenSmp.PerformClick()
                Else
                    CurDlg.MinVal.Text = "0.0"
                    CurDlg.MaxVal.Text = "1.0"
                    CurDlg.IntVal.Text = "0.1"
                    CurDlg.RngMin.BackColor = Color.FromArgb(96, 96, 96)
                    CurDlg.RngMax.BackColor = Color.FromArgb(192, 192, 192)
                    CurDlg.RngBld.PerformClick()
                End If
                ' Only an OK result changes the registry or AppOvrObj; any other result leaves
                ' both as they were.
                Application.ShowModalDialog(CurDlg)
                If CurDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    RegPutValue("TaltaZa", FigKey, "ColVal", CurDlg.ColVal.Text)
                    RegPutValue("TaltaZa", FigKey, "LabArc", CurDlg.LabArc.Checked)
                    RegPutValue("TaltaZa", FigKey, "LabLin", CurDlg.LabLin.Checked)
                    RegPutValue("TaltaZa", FigKey, "LabFac", CurDlg.LabFac.Checked)
                    RegPutValue("TaltaZa", FigKey, "LabFea", CurDlg.LabFea.Checked)
                    RegPutValue("TaltaZa", FigKey, "LabPln", CurDlg.LabPln.Checked)
                    RegPutValue("TaltaZa", FigKey, "LabPl3", CurDlg.LabPl3.Checked)
                    RegPutValue("TaltaZa", FigKey, "DrwCol", CurDlg.DrwCol.Checked)
                    RegPutValue("TaltaZa", FigKey, "DrwSeg", CurDlg.DrwSeg.Checked)
                    RegPutValue("TaltaZa", FigKey, "DrwVtx", CurDlg.DrwVtx.Checked)
                    RegPutValue("TaltaZa", FigKey, "MinLen", CurDlg.MinLen.Value)
                    RegPutValue("TaltaZa", FigKey, "RefObj", CurDlg.RefObj.Checked)
                    RegPutValue("TaltaZa", FigKey, "SegArr", CurDlg.SegArr.Checked)
                    RegPutValue("TaltaZa", FigKey, "SegGrd", CurDlg.SegGrd.Checked)
                    RegPutValue("TaltaZa", FigKey, "SegDis", CurDlg.SegDis.Checked)
                    RegPutValue("TaltaZa", FigKey, "VtxTic", CurDlg.VtxTic.Checked)
                    RegPutValue("TaltaZa", FigKey, "VtxSta", CurDlg.VtxSta.Checked)
                    RegPutValue("TaltaZa", FigKey, "VtxElv", CurDlg.VtxElv.Checked)
                    RegPutValue("TaltaZa", FigKey, "VtxLhl", CurDlg.VtxLhl.Checked)
                    RegPutValue("TaltaZa", FigKey, "VtxOhl", CurDlg.VtxOhl.Checked)
                    ' The grid's last row is left out here and in both loops below, so ColCnt
                    ' always matches the number of Col keys written.
                    RegPutValue("TaltaZa", FigKey, "ColCnt", CurDlg.WrkGrd.RowCount - 1)
                    For Cnt = 0 To CurDlg.WrkGrd.RowCount - 2
                        Dim KeyNam As String = "Col" & Format(Cnt, "000")
                        ' Uses the same "¦" separator that the load step splits on, so the saved
                        ' rows read back into four columns.
                        Dim ColSrt As String = CurDlg.WrkGrd(0, Cnt).Value & "¦" & CurDlg.WrkGrd(1, Cnt).Value & "¦" & CurDlg.WrkGrd(2, Cnt).Value & "¦" & CurDlg.WrkGrd(3, Cnt).Value
                        RegPutValue("TaltaZa", FigKey, KeyNam, ColSrt)
                    Next
                    ' Each check is compared with the current Prc flag, so an overrule is added
                    ' only when its class is being switched on and removed only when it is being
                    ' switched off. This avoids registering AppOvrObj twice for one class.
                    If CurDlg.LabArc.Checked = True And AppOvrObj.PrcArcObj = False Then
                        Overrule.AddOverrule(RXObject.GetClass(GetType(Arc)), AppOvrObj, True)
                    ElseIf CurDlg.LabArc.Checked = False And AppOvrObj.PrcArcObj = True Then
                        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Arc)), AppOvrObj)
                    End If
                    If CurDlg.LabLin.Checked = True And AppOvrObj.PrcLinObj = False Then
                        Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), AppOvrObj, True)
                    ElseIf CurDlg.LabLin.Checked = False And AppOvrObj.PrcLinObj = True Then
                        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Line)), AppOvrObj)
                    End If
                    If CurDlg.LabFac.Checked = True And AppOvrObj.PrcFacObj = False Then
                        Overrule.AddOverrule(RXObject.GetClass(GetType(Face)), AppOvrObj, True)
                    ElseIf CurDlg.LabFac.Checked = False And AppOvrObj.PrcFacObj = True Then
                        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Face)), AppOvrObj)
                    End If
                    If CurDlg.LabPln.Checked = True And AppOvrObj.PrcPlnObj = False Then
                        Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), AppOvrObj, True)
                    ElseIf CurDlg.LabPln.Checked = False And AppOvrObj.PrcPlnObj = True Then
                        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Polyline)), AppOvrObj)
                    End If
                    If CurDlg.LabPl3.Checked = True And AppOvrObj.PrcPl3Obj = False Then
                        Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline3d)), AppOvrObj, True)
                    ElseIf CurDlg.LabPl3.Checked = False And AppOvrObj.PrcPl3Obj = True Then
                        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Polyline3d)), AppOvrObj)
                    End If
                    ' The Prc flags are updated only after the add and remove block, because the
                    ' comparisons above need their old values. LabFea sets only a flag and has no
                    ' class registration.
                    AppOvrObj.DrwLabCol = CurDlg.ColVal.Text
                    AppOvrObj.DrwSegCol = CurDlg.DrwCol.Checked
                    AppOvrObj.DrwSegLbl = CurDlg.DrwSeg.Checked
                    AppOvrObj.DrwSegArr = CurDlg.SegArr.Checked
                    AppOvrObj.DrwSegGrd = CurDlg.SegGrd.Checked
                    AppOvrObj.DrwSegDis = CurDlg.SegDis.Checked
                    AppOvrObj.DrwVtxLbl = CurDlg.DrwVtx.Checked
                    AppOvrObj.DrwVtxTic = CurDlg.VtxTic.Checked
                    AppOvrObj.DrwVtxSta = CurDlg.VtxSta.Checked
                    AppOvrObj.DrwVtxElv = CurDlg.VtxElv.Checked
                    AppOvrObj.DrwVtxLhl = CurDlg.VtxLhl.Checked
                    AppOvrObj.PrmMinLen = CurDlg.MinLen.Value
                    AppOvrObj.PrcRefObj = CurDlg.RefObj.Checked
                    AppOvrObj.PrcArcObj = CurDlg.LabArc.Checked
                    AppOvrObj.PrcFacObj = CurDlg.LabFac.Checked
                    AppOvrObj.PrcLinObj = CurDlg.LabLin.Checked
                    AppOvrObj.PrcPlnObj = CurDlg.LabPln.Checked
                    AppOvrObj.PrcPl3Obj = CurDlg.LabPl3.Checked
                    AppOvrObj.PrcFeaObj = CurDlg.LabFea.Checked
                    ' Maps each slope value to its RGB colour. A slope value that appears twice
                    ' makes Add throw. Grid cell values are converted implicitly to Double and
                    ' Byte, so a colour value outside 0 to 255 fails the conversion.
                    Dim SlpDic As New Dictionary(Of Double, Color)
                    If CurDlg.WrkGrd.RowCount > 1 Then
                        For Ind = 0 To CurDlg.WrkGrd.RowCount - 2
                            Dim SlpVal As Double = CurDlg.WrkGrd(0, Ind).Value
                            Dim SlpR As Byte = CurDlg.WrkGrd(1, Ind).Value
                            Dim SlpG As Byte = CurDlg.WrkGrd(2, Ind).Value
                            Dim SlpB As Byte = CurDlg.WrkGrd(3, Ind).Value
                            SlpDic.Add(SlpVal, Color.FromArgb(SlpR, SlpG, SlpB))
                        Next
                    End If
                    AppOvrObj.DrwSlpDic = SlpDic
                    ' Setting the toggle makes the next call take the turn-off branch; the global
                    ' Overruling switch and the regen make the new settings show at once.
                    AppOvrObj.PrcActTog = True
                    Overrule.Overruling = True
                    ActEdt.Regen()
                End If
            End Using
        Else
            EchoString(ActEdt, "DS> Overrule Labels Turned Off", True)
            ' The off path clears only PrcActTog and regenerates; class registrations and settings
            ' stay in place for the next time the labels are switched on.
            AppOvrObj.PrcActTog = False
            ActEdt.Regen()
        End If

    End Sub

End Module
