' Creates annotation objects in the AutoCAD drawing and links each one through extended data to a
' source entity, a data table name and a text template. Picking a table in TblNam fills FldLst
' with that table's column names, and FldAdd inserts bracketed field names into the DatTpl
' template. Accept_Click acts on the LabMth choice: it places a block insert at single-point
' objects, an MText at the centroid of objects with more than two points, or multileaders in a
' repeated prompt loop. Every new object is tagged by AppendXData and passed to
' AppCommand.ObjectUpdate. Form settings are read from the registry on Load and written back on
' FormClosing.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports DotNetSupp

Public Class EntDataLabel
    ''' <summary>
    ''' AppendXData writes XData under this application name, so every Accept branch registers it
    ''' with RegAppAdd inside its transaction before any object is tagged.
    ''' </summary>
    Dim AppNam As String = "DSGM_OBJDATLAB"
    ''' <summary>
    ''' Registry subkey for the saved form settings, and also the topic passed to ShowHelp.
    ''' </summary>
    Dim ObjKey As String = "EntDatLab"
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Turns each CRLF pair into "\P", the MText paragraph break, so the stored template keeps
        ' its line structure; a lone LF is left as it is.
        Dim DatTplStr As String = DatTpl.Text.Replace(vbCrLf, "\P")
        ' Only these three LabMth texts do anything; any other text leaves the form open and the
        ' drawing unchanged.
        Select Case LabMth.Text
            Case "BlockInserts"
                ' A block name must be present; otherwise only a message is shown and the form
                ' stays open.
                If GenStrings.IsValid(LabBlk.Text) Then
                    ' The form is hidden so the user can select in the drawing; every non-OK
                    ' selection shows it again.
                    SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
                    SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Nodal Objects ...")
                    Dim TypLst As New List(Of TypedValue)
                    TypLst.Add(New TypedValue(DxfCode.Start, "AECC_COGO_POINT,INSERT,MTEXT,POINT,TEXT"))
                    Dim SelFil As New SelectionFilter(TypLst.ToArray)
                    Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFil)
                    If SelRes.Status = PromptStatus.OK Then
                        Dim SclSiz As Double = SupExtEditor.TextSize(SupExtEditor.ActEdt)
                        Dim SelIds As New ObjectIdCollection(SelRes.Value.GetObjectIds)
                        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                            Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                            Dim BlkRcd As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, LabBlk.Text, OpenMode.ForRead)
                            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs(), AppNam)
                            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs(), "DSMW_UPDATE")
                            For Each RefOid As ObjectId In SelIds
                                ' Only objects that yield exactly one point get an insert, and the
                                ' others are skipped without a message.
                                Dim PtsLst As List(Of Point3d) = SupExtEntity.Points(RefOid.GetObject(OpenMode.ForRead), New PointParms)
                                If PtsLst.Count = 1 Then
                                    ' The insert is scaled by the value returned by TextSize and
                                    ' placed at rotation 0.0.
                                    Dim AppBrf As BlockReference = SupExtBlockRec.AddInsert(ModSpc, BlkRcd, PtsLst(0), SclSiz, 0.0, Nothing)
                                    AppendXData(AppBrf, RefOid, DatTplStr)
                                    ' Here the update runs for each insert before the commit,
                                    ' whereas the Centroids branch updates after committing.
                                    AppCommand.ObjectUpdate(AppBrf.ObjectId)
                                End If
                            Next
                            ' One commit covers all inserts, so if an exception leaves the
                            ' transaction uncommitted, none of them are kept.
                            ActTrn.Commit()
                        End Using
                        Me.Close()
                    Else
                        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
                    End If
                Else
                    MsgBox("No Block Definition Selected !!!")
                End If
            Case "Centroids"
                SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
                Dim AppLst As New List(Of ObjectId)
                SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Closed Objects ...")
                Dim TypLst As New List(Of TypedValue)
                ' "*" accepts every entity type, and nothing here checks that an object is closed;
                ' the point count below is the only filter.
                TypLst.Add(New TypedValue(DxfCode.Start, "*"))
                Dim SelFil As New SelectionFilter(TypLst.ToArray)
                Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFil)
                If SelRes.Status = PromptStatus.OK Then
                    Dim RefLst As New List(Of ObjectId)(SelRes.Value.GetObjectIds)
                    Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                        Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs(), AppNam)
                        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs(), "DSMW_UPDATE")
                        If DelOld.Checked Then
                            ' The list returned by XdataDelete replaces the selection, so the loop
                            ' below works only on the ids it returns.
                            RefLst = SupExtEditor.XdataDelete(SupExtEditor.ActEdt, AppNam, RefLst)
                        End If
                        For Each RefOid As ObjectId In RefLst
                            Dim PtsLst As List(Of Point3d) = SupExtEntity.Points(RefOid.GetObject(OpenMode.ForRead), New PointParms)
                            ' At least three points are needed. For example, a two-point line is
                            ' skipped, while a triangle gets a label.
                            If PtsLst.Count > 2 Then
                                ' The centroid uses the AlwaysInside method and is flattened with
                                ' 0.0 before it becomes the MText location.
                                Dim MidPnt3d As Point3d = SupExtPoint3d.Flattened(SupExtPoint3d.Centroid(PtsLst, SupExtPoint3d.CentroidMethod.AlwaysInside), 0.0)
                                Dim NewOid As ObjectId = SupExtBlockRec.AddMtext(ModSpc, MidPnt3d, 0.0, AttachmentPoint.MiddleCenter, "???")
                                Dim AppMtx As MText = NewOid.GetObject(OpenMode.ForWrite)
                                AppendXData(AppMtx, RefOid, DatTplStr)
                                ' The ids are collected so that one ObjectUpdate call can handle
                                ' them all after the commit.
                                AppLst.Add(AppMtx.ObjectId)
                            End If
                        Next
                        ' The echo and DoEvents let the command line show progress before a commit
                        ' that may take a while.
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Committing Transaction ... ", False)
                        GenSystem.DoEvents()
                        ActTrn.Commit()
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Committing Transaction ... Done.", True)
                        GenSystem.DoEvents()
                        AppCommand.ObjectUpdate(AppLst)
                    End Using
                    Me.Close()
                Else
                    SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
                End If
            Case "MultiLeader"
                SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
                Dim QuitLoop As Boolean = False
                ' The loop repeats until Cancel at the object prompt or a non-OK result at the
                ' point prompt; other object-prompt statuses just prompt again.
                Do Until QuitLoop
                    Dim PromptOBJ As New PromptEntityOptions(vbCrLf & "DS> Select Object:")
                    Dim TypLst As New List(Of TypedValue)
                    TypLst.Add(New TypedValue(DxfCode.Start, "*"))
                    Dim PromptRES As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(PromptOBJ)
                    If PromptRES.Status = PromptStatus.OK Then
                        ' Each leader has its own transaction and commit, so leaders already
                        ' placed stay in the drawing when the user later cancels.
                        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                            Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs(), AppNam)
                            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs(), "DSMW_UPDATE")
                            Dim RefOid As ObjectId = PromptRES.ObjectId
                            Dim RefEnt As Entity = RefOid.GetObject(OpenMode.ForRead)
                            Dim PromVal As PromptPointOptions = New PromptPointOptions(vbCrLf & "DS> Annotation Point:")
                            ' Using the picked point as the base point draws a rubber-band line
                            ' from the object to the cursor.
                            PromVal.UseBasePoint = True : PromVal.BasePoint = PromptRES.PickedPoint
                            Dim PromRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PromVal)
                            If PromRes.Status = PromptStatus.OK Then
                                ' The leader runs from the point where the object was picked to
                                ' the annotation point, with "???" as its initial text.
                                Dim NewOid As ObjectId = SupExtBlockRec.AddMleader(ModSpc, PromptRES.PickedPoint, PromRes.Value, "???")
                                Dim AppMtx As MLeader = NewOid.GetObject(OpenMode.ForWrite)
                                AppendXData(AppMtx, PromptRES.ObjectId, DatTplStr)
                                AppCommand.ObjectUpdate(AppMtx.ObjectId)
                            Else
                                ' A non-OK point ends the loop, but the transaction below is still
                                ' committed, and that keeps the application registrations.
                                QuitLoop = True
                            End If
                            ActTrn.Commit()
                        End Using
                    ElseIf PromptRES.Status = PromptStatus.Cancel Then
                        QuitLoop = True
                    End If
                Loop
                If QuitLoop Then
                    Me.Close()
                End If
        End Select
    End Sub
    Private Sub Cancel_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
    Private Sub FldAdd_Click(sender As Object, e As EventArgs) Handles FldAdd.Click
        Dim BufStr As String = ""
        ' Each selected field becomes "[Name]". With LstFld checked it is prefixed by "Name: ",
        ' otherwise by a space. For example, field Area with LstFld checked gives "Area: [Area]".
        For Each ItmInd As String In FldLst.SelectedItems
            Dim FldNam As String = "[" & ItmInd & "]"
            BufStr &= IIf(LstFld.Checked, ItmInd & ": ", " ") & FldNam
        Next
        ' A CRLF is added only when the template already has text, and Paste inserts the result at
        ' the caret, replacing any selected text.
        BufStr &= IIf(GenStrings.IsValid(DatTpl.Text), vbCrLf, "")
        DatTpl.Paste(BufStr)
    End Sub
    Private Sub LabMth_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LabMth.SelectedIndexChanged
        ' The block list is rebuilt only when BlockInserts is chosen; if the drawing has no
        ' blocks, the earlier items stay.
        LabBlk.Visible = IIf(LabMth.Text = "BlockInserts", True, False)
        If LabBlk.Visible Then
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim BlkLst As List(Of String) = SupExtDatabase.BlockList(SupExtDatabase.ActDbs, False, True)
                If BlkLst.Count > 0 Then
                    LabBlk.Items.Clear()
                    LabBlk.Items.AddRange(BlkLst.ToArray)
                    LabBlk.Sorted = True
                End If
            End Using
        End If
    End Sub
    Private Sub LstSrt_CheckedChanged(sender As Object, e As EventArgs) Handles LstSrt.CheckedChanged
        FldLst.Sorted = LstSrt.Checked
    End Sub
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The template is saved as typed, CRLFs included; Load strips any trailing CRLF when it
        ' restores it.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SplCon", SplCon.Panel1.Width)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DatTpl", DatTpl.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DelOld", DelOld.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LabMth", LabMth.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LstFld", LstFld.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LstSrt", LstSrt.Checked)
    End Sub
    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then
            GenForms.SetDark(Me, AppSupport.AppUseBlu)
        End If
        ' The "TaltaZa" title prefix is added only when no debugger is attached.
        If Not System.Diagnostics.Debugger.IsAttached Then
            Me.Text = "TaltaZa " & Me.Text
        End If
        ' The current panel width is the default when no saved splitter value exists.
        SplCon.SplitterDistance = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SplCon", SplCon.Panel1.Width)
        DelOld.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "DelOld", False)
        ' Centroids is the default method on first use.
        LabMth.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LabMth", "Centroids")
        LstFld.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LstFld", True)
        LstSrt.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LstSrt", True)
        DatTpl.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "DatTpl", "")
        DatTpl.Text = GenStrings.StripEndingChars(DatTpl.Text, vbCrLf)
        ' Visibility is set here directly from the restored method, independent of the
        ' selection-change handler.
        LabBlk.Visible = IIf(LabMth.Text = "BlockInserts", True, False)
        ' KeyPreview lets the form see Escape in MainForm_KeyDown before the focused control does.
        MyBase.KeyPreview = True
    End Sub
    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Table names are read inside a transaction, with ObjectId.Null as the argument.
            Dim TblLst As List(Of String) = EntityData.TableList(ObjectId.Null)
            TblNam.Items.AddRange(TblLst.ToArray)
            ActTrn.Commit()
        End Using
        ' Choosing the first table fires TblNam_SelectedIndexChanged, which fills the field list;
        ' with no tables the field list stays empty.
        If TblNam.Items.Count > 0 Then
            TblNam.Text = TblNam.Items(0)
        End If
    End Sub
    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub
    Private Sub TblNam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TblNam.SelectedIndexChanged
        ' The list is cleared first so that switching tables never mixes the columns of two
        ' tables.
        FldLst.Items.Clear()
        Dim StaDat As Date = Now()
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Determining All Fields ... ", False)
        GenSystem.DoEvents()
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim FldCol As List(Of DataColumn) = EntityData.FieldList(TblNam.Text)
            For Each DatCol As DataColumn In FldCol
                Me.FldLst.Items.Add(DatCol.ColumnName)
            Next
            ActTrn.Commit()
        End Using
        ' The elapsed time is echoed with four decimals, for example "0.0123 Seconds".
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Determining All Fields ... " & Now.Subtract(StaDat).TotalSeconds.ToString("0.0000 Seconds"), True)
        GenSystem.DoEvents()
    End Sub
    Private Sub TbrNew_Click(sender As Object, e As EventArgs) Handles TbrNew.Click
        DatTpl.Clear()
    End Sub
    Private Sub TbrLod_Click(sender As Object, e As EventArgs) Handles TbrLod.Click
        Using MyOpn As New OpenFileDialog
            With MyOpn
                .Filter = "Text Files (*.txt)|*.txt"
                .Title = "Select Text File"
            End With
            If MyOpn.ShowDialog = DialogResult.OK Then
                Dim TxtFil As String = MyOpn.FileName
                ' The whole template is replaced by the file's contents.
                DatTpl.Text = IO.File.ReadAllText(TxtFil)
            End If
        End Using
    End Sub
    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        Using MySav As New SaveFileDialog
            With MySav
                .Filter = "Text Files (*.txt)|*.txt"
                .Title = "Designate Text File"
            End With
            If MySav.ShowDialog = DialogResult.OK Then
                Dim TxtFil As String = MySav.FileName
                ' WriteAllText overwrites an existing file of the chosen name.
                IO.File.WriteAllText(TxtFil, DatTpl.Text)
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Writes two XData blocks to AppEnt, which must be open for write and have both application
    ''' names registered. Assigning XData with one application name leaves the other application's
    ''' data in place, so the second assignment adds to the first. The first block holds only the
    ''' "XDL" marker. The second holds the marker, the source entity's handle, the current TblNam
    ''' text and the template.
    ''' </summary>
    Public Sub AppendXData(ByRef AppEnt As Entity, RefOid As ObjectId, UseTpl As String)
        Using AppBuf As New ResultBuffer
            AppBuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, AppNam))
            AppBuf.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "XDL"))
            AppEnt.XData = AppBuf
        End Using
        Using AppBuf As New ResultBuffer
            AppBuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "DSMW_UPDATE"))
            AppBuf.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "XDL"))
            ' A handle, unlike an ObjectId, persists when the drawing is saved and reopened, so
            ' the source entity can be found again later.
            AppBuf.Add(New TypedValue(DxfCode.ExtendedDataHandle, RefOid.Handle))
            ' The table name is read from the combo box at call time, so changing TblNam while the
            ' multileader loop runs affects later leaders.
            AppBuf.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, TblNam.Text))
            AppBuf.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, UseTpl))
            AppEnt.XData = AppBuf
        End Using
    End Sub
End Class
