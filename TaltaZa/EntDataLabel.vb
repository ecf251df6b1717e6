' A form for building a text template of bracketed table field names and attaching it as extended
' data to new label objects in model space. Accept_Click places block inserts at objects that
' yield a single point, MText at the centroid of objects that yield more than two points, or
' multileaders from picked objects to picked points. Every new label goes through AppendXData,
' which records the source object's handle, the current table name and the template, and is then
' passed to AppCommand.ObjectUpdate. TblNam fills FldLst, whose picks FldAdd pastes into DatTpl.
' Form settings are saved to the registry on closing and restored on load.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Public Class EntDataLabel
    ''' <summary>
    ''' Name of the registered application that marks labels with a first xdata group; Centroids
    ''' mode also hands it to XdataDelete when DelOld is checked.
    ''' </summary>
    Private AppNam As String = "DSGM_OBJDATLAB"
    ''' <summary>
    ''' Key under "TaltaZa" for the registry settings, and the topic passed to ShowHelp.
    ''' </summary>
    Private ObjKey As String = "EntDatLab"

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Line breaks become MText paragraph codes before storage, so "A" CRLF "B" is stored as
        ' "A\PB".
        Dim UseTex As String = DatTpl.Text.Replace(vbCrLf, "\P")
        Select Case LabMth.Text
            Case "BlockInserts"
                ' BlockInserts mode needs a block name in LabBlk; otherwise only a message box is
                ' shown and the form stays open.
                If GenStrings.IsValid(LabBlk.Text) Then
                    FormHide(ActEdt, Me, False)
                    ActEdt.WriteMessage(vbLf & "DS> Select Nodal Objects ...")
                    ' DXF group code 0 limits the selection to the listed entity types.
                    Dim SelFil As New SelectionFilter({New TypedValue(0, "AECC_COGO_POINT,INSERT,MTEXT,POINT,TEXT")})
                    Dim SelSet As PromptSelectionResult = ActEdt.GetSelection(SelFil)
                    If SelSet.Status = PromptStatus.OK Then
                        ' The TextSize result is computed once and handed to AddInsert for every
                        ' insert made in this pass.
                        Dim BldSiz As Double = TextSize(ActEdt)
                        Dim ObjSet As New ObjectIdCollection(SelSet.Value.GetObjectIds())
                        Using DbTrx As Transaction = ActDbs.TransactionManager.StartTransaction
                            Dim MspRec As BlockTableRecord = ModelSpace(ActDbs(), OpenMode.ForWrite)
                            Dim BldRec As BlockTableRecord = BlockRecByName(ActDbs, LabBlk.Text, OpenMode.ForRead)
                            ' Both application names are registered before any xdata naming them
                            ' is assigned, since xdata for an unregistered application is
                            ' rejected.
                            RegAppAdd(ActDbs, AppNam)
                            RegAppAdd(ActDbs, "DSMW_UPDATE")
                            For Each OidObj As ObjectId In ObjSet
                                Dim AppEnt As Entity = OidObj.GetObject(OpenMode.ForRead)
                                Dim ObjPts As List(Of Point3d) = SupExtEntity.Points(AppEnt, New PointParms())
                                ' Only objects that yield exactly one point get a block; any other
                                ' count skips the object without a message.
                                If ObjPts.Count = 1 Then
                                    Dim AppRef As BlockReference = AddInsert(MspRec, BldRec, ObjPts(0), BldSiz, 0, Nothing)
                                    AppendXData(AppRef, OidObj, UseTex)
                                    ' In this mode each insert is passed to ObjectUpdate at once,
                                    ' inside the open transaction, unlike Centroids which batches
                                    ' after commit.
                                    AppCommand.ObjectUpdate(AppRef.ObjectId)
                                End If
                            Next
                            DbTrx.Commit()
                        End Using
                        Me.Close()
                    Else
                        ' A cancelled or failed selection brings the form back so the user can try
                        ' again.
                        FormShow(ActEdt, Me, False)
                    End If
                Else
                    MsgBox("No Block Definition Selected !!!")
                End If
            Case "Centroids"
                FormHide(ActEdt, Me, False)
                Dim SelObj As New List(Of ObjectId)
                ActEdt.WriteMessage(vbLf & "DS> Select Closed Objects ...")
                ' The wildcard accepts every entity type; unsuitable objects are skipped later by
                ' their point count.
                Dim SelFil As New SelectionFilter({New TypedValue(0, "*")})
                Dim SelSet As PromptSelectionResult = ActEdt.GetSelection(SelFil)
                If SelSet.Status = PromptStatus.OK Then
                    Dim ObjSet As New List(Of ObjectId)(SelSet.Value.GetObjectIds())
                    Using DbTrx As Transaction = ActDbs.TransactionManager.StartTransaction
                        Dim MspRec As BlockTableRecord = ModelSpace(ActDbs(), OpenMode.ForWrite)
                        RegAppAdd(ActDbs, AppNam)
                        RegAppAdd(ActDbs, "DSMW_UPDATE")
                        ' When DelOld is checked the working set becomes whatever list XdataDelete
                        ' returns for this application name.
                        If DelOld.Checked Then ObjSet = XdataDelete(ActEdt, AppNam, ObjSet)
                        For Each OidObj As ObjectId In ObjSet
                            Dim AppEnt As Entity = OidObj.GetObject(OpenMode.ForRead)
                            Dim ObjPts As List(Of Point3d) = SupExtEntity.Points(AppEnt, New PointParms())
                            ' At least three points are needed for a centroid; for example, a
                            ' two-point line is skipped.
                            If ObjPts.Count > 2 Then
                                Dim AppPnt As Point3d = SupExtPoint3d.Flattened(Centroid(ObjPts, SupExtPoint3d.CentroidMethod.AlwaysInside), 0)
                                ' The label starts as placeholder text "???", with the template
                                ' kept only in the xdata.
                                Dim AppOid As ObjectId = AddMtext(MspRec, AppPnt, 0, AttachmentPoint.MiddleCenter, "???")
                                Dim AppTxt As MText = AppOid.GetObject(OpenMode.ForWrite)
                                AppendXData(AppTxt, OidObj, UseTex)
                                ' Ids are gathered so that they can be handed to ObjectUpdate
                                ' together after the commit.
                                SelObj.Add(AppTxt.ObjectId)
                            End If
                        Next
                        EchoString(ActEdt, "DS> Committing Transaction ... ", False)
                        ' DoEvents lets the echoed message show before a possibly long commit.
                        DoEvents()
                        DbTrx.Commit()
                        EchoString(ActEdt, "DS> Committing Transaction ... Done.", True)
                        DoEvents()
                        AppCommand.ObjectUpdate(SelObj)
                    End Using
                    Me.Close()
                Else
                    FormShow(ActEdt, Me, False)
                End If
            Case "MultiLeader"
                FormHide(ActEdt, Me, False)
                Dim GonExt As Boolean = False
                ' Repeats pick-and-place until the entity prompt is cancelled or the point prompt
                ' does not return OK.
                Do Until GonExt
                    Dim PenObj As New PromptEntityOptions(vbCrLf & "DS> Select Object:")
                    Dim PenFil As New List(Of TypedValue)
                    PenFil.Add(New TypedValue(0, "*"))
                    Dim PenRes As PromptEntityResult = ActEdt.GetEntity(PenObj)
                    If PenRes.Status = PromptStatus.OK Then
                        Using DbTrx As Transaction = ActDbs.TransactionManager.StartTransaction
                            Dim MspRec As BlockTableRecord = ModelSpace(ActDbs(), OpenMode.ForWrite)
                            RegAppAdd(ActDbs, AppNam)
                            RegAppAdd(ActDbs, "DSMW_UPDATE")
                            Dim GetEnt As Entity = PenRes.ObjectId.GetObject(OpenMode.ForRead)
                            Dim LabPtO As New PromptPointOptions(vbCrLf & "DS> Annotation Point:")
                            ' The picked point serves as base point, so the point prompt drags a
                            ' rubber band from the object pick.
                            LabPtO.UseBasePoint = True : LabPtO.BasePoint = PenRes.PickedPoint
                            Dim LabPtR As PromptPointResult = ActEdt.GetPoint(LabPtO)
                            If LabPtR.Status = PromptStatus.OK Then
                                ' The object's pick point and the chosen annotation point are both
                                ' passed to AddMleader.
                                Dim AppOid As ObjectId = AddMleader(MspRec, PenRes.PickedPoint, LabPtR.Value, "???")
                                Dim AppMlr As MLeader = AppOid.GetObject(OpenMode.ForWrite)
                                AppendXData(AppMlr, PenRes.ObjectId, UseTex)
                                AppCommand.ObjectUpdate(AppMlr.ObjectId)
                            Else
                                ' Ending here still commits the transaction, keeping any labels
                                ' placed in earlier passes of the loop.
                                GonExt = True
                            End If
                            DbTrx.Commit()
                        End Using
                    ElseIf PenRes.Status = PromptStatus.Cancel Then
                        ' Only Cancel ends the loop; any other non-OK status, such as an empty
                        ' pick, prompts again.
                        GonExt = True
                    End If
                Loop
                ' GonExt is always True once the loop exits, so the form always closes here.
                If GonExt Then Me.Close()
        End Select
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub FldAdd_Click(sender As Object, e As EventArgs) Handles FldAdd.Click
        Dim NewFld As String = ""
        For Each sItm As String In FldLst.SelectedItems
            Dim tmpFld As String = "[" & sItm & "]"
            ' With "Name" and "Area" selected, a checked LstFld gives "Name: [Name]Area: [Area]"
            ' and an unchecked one gives " [Name] [Area]".
            NewFld &= IIf(LstFld.Checked, sItm & ": ", " ") & tmpFld
        Next
        ' A line break follows the new fields only when the template already has text; Paste
        ' inserts at the caret, replacing any selection.
        NewFld &= IIf(GenStrings.IsValid(DatTpl.Text), vbCrLf, "")
        DatTpl.Paste(NewFld)
    End Sub

    Private Sub LabMth_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LabMth.SelectedIndexChanged
        ' The block chooser is visible only in BlockInserts mode.
        LabBlk.Visible = IIf(LabMth.Text = "BlockInserts", True, False)
        If LabBlk.Visible Then
            Using ActTrx As Transaction = ActDbs.TransactionManager.StartTransaction
                ' The block list is reloaded each time the mode is chosen; when it is empty the
                ' previous items remain.
                Dim BldLst As List(Of String) = BlockList(ActDbs, False, True)
                If BldLst.Count > 0 Then
                    LabBlk.Items.Clear()
                    LabBlk.Items.AddRange(BldLst.ToArray)
                    LabBlk.Sorted = True
                End If
            End Using
        End If
    End Sub

    Private Sub LstSrt_CheckedChanged(sender As Object, e As EventArgs) Handles LstSrt.CheckedChanged
        FldLst.Sorted = LstSrt.Checked
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Each value is written under the same keys that MainForm_Load reads back.
        RegPutValue("TaltaZa", ObjKey, "SplCon", SplCon.Panel1.Width)
        RegPutValue("TaltaZa", ObjKey, "DatTpl", DatTpl.Text)
        RegPutValue("TaltaZa", ObjKey, "DelOld", DelOld.Checked)
        RegPutValue("TaltaZa", ObjKey, "LabMth", LabMth.Text)
        RegPutValue("TaltaZa", ObjKey, "LstFld", LstFld.Checked)
        RegPutValue("TaltaZa", ObjKey, "LstSrt", LstSrt.Checked)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)
        ' The title gets the "TaltaZa" prefix only when no debugger is attached.
        If Not System.Diagnostics.Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        SplCon.SplitterDistance = RegGetValue("TaltaZa", ObjKey, "SplCon", SplCon.Panel1.Width)
        DelOld.Checked = RegGetValue("TaltaZa", ObjKey, "DelOld", False)
        LabMth.Text = RegGetValue("TaltaZa", ObjKey, "LabMth", "Centroids")
        LstFld.Checked = RegGetValue("TaltaZa", ObjKey, "LstFld", True)
        LstSrt.Checked = RegGetValue("TaltaZa", ObjKey, "LstSrt", True)
        DatTpl.Text = RegGetValue("TaltaZa", ObjKey, "DatTpl", "")
        ' Trailing CRLFs are removed from the restored template, so FldAdd does not start with a
        ' blank line.
        DatTpl.Text = GenStrings.StripEndingChars(DatTpl.Text, vbCrLf)
        LabBlk.Visible = IIf(LabMth.Text = "BlockInserts", True, False)
        ' KeyPreview lets the form receive Escape in MainForm_KeyDown even while a child control
        ' has focus.
        KeyPreview = True
    End Sub

    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Using DbTrx As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Table names come from EntityData.TableList with a null object id; choosing the first
            ' one triggers TblNam_SelectedIndexChanged, which fills the field list.
            Dim TblLst As List(Of String) = EntityData.TableList(ObjectId.Null)
            TblNam.Items.AddRange(TblLst.ToArray())
            DbTrx.Commit()
        End Using
        If TblNam.Items.Count > 0 Then TblNam.Text = TblNam.Items(0)
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs)
        ShowHelp(ActEdt, ObjKey)
    End Sub

    Private Sub TblNam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TblNam.SelectedIndexChanged
        FldLst.Items.Clear()
        ' The start time lets the closing echo report how long the field lookup took.
        Dim IniTim As Date = Now
        EchoString(ActEdt, "DS> Determining All Fields ... ", False)
        DoEvents()
        Using DbTrx As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim TblFld As List(Of System.Data.DataColumn) = EntityData.FieldList(TblNam.Text)
            For Each DtaCol As System.Data.DataColumn In TblFld
                FldLst.Items.Add(DtaCol.ColumnName)
            Next
            DbTrx.Commit()
        End Using
        ' Elapsed time is echoed with four decimals, for example "0.1234 Seconds".
        EchoString(ActEdt, "DS> Determining All Fields ... " & Now.Subtract(IniTim).TotalSeconds.ToString("0.0000 Seconds"), True)
        DoEvents()
    End Sub

    Private Sub TbrNew_Click(sender As Object, e As EventArgs) Handles TbrNew.Click
        DatTpl.Clear()
    End Sub

    Private Sub TbrLod_Click(sender As Object, e As EventArgs) Handles TbrLod.Click
        Using NewOpn As New OpenFileDialog
            NewOpn.Filter = "Text Files (*.txt)|*.txt" : NewOpn.Title = "Select Text File"
            If NewOpn.ShowDialog = DialogResult.OK Then
                DatTpl.Text = IO.File.ReadAllText(NewOpn.FileName)
            End If
        End Using
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        Using NewSav As New SaveFileDialog
            NewSav.Filter = "Text Files (*.txt)|*.txt" : NewSav.Title = "Designate Text File"
            If NewSav.ShowDialog = DialogResult.OK Then
                IO.File.WriteAllText(NewSav.FileName, DatTpl.Text)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes two xdata groups: a marker under AppNam and an update record under DSMW_UPDATE
    ''' holding the source handle, the current TblNam text and the template. Each XData assignment
    ''' replaces only the group of the application it names, so both groups remain. Every label made
    ''' in one Accept gets the table selected at that moment.
    ''' </summary>
    Sub AppendXData(ByRef AppEnt As Entity, RefOid As ObjectId, UseTpl As String)
        Using NewBuf As New ResultBuffer()
            NewBuf.Add(New TypedValue(1001, AppNam))
            NewBuf.Add(New TypedValue(1000, "XDL"))
            AppEnt.XData = NewBuf
        End Using
        Using UpdBuf As New ResultBuffer()
            UpdBuf.Add(New TypedValue(1001, "DSMW_UPDATE"))
            UpdBuf.Add(New TypedValue(1000, "XDL"))
            ' Group code 1005 stores the source object's handle, which stays valid across drawing
            ' sessions where an ObjectId does not.
            UpdBuf.Add(New TypedValue(1005, RefOid.Handle))
            UpdBuf.Add(New TypedValue(1000, TblNam.Text))
            UpdBuf.Add(New TypedValue(1000, UseTpl))
            AppEnt.XData = UpdBuf
        End Using
    End Sub

End Class
