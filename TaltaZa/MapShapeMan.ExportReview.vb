' Builds an export preview of collected drawing objects, lists shapefiles for review, and keeps a
' two-column translation grid. ExpDic maps each group name to its object ids, and ExpSho holds the
' groups currently checked in ExpLst. ExpCol_Click turns each shown group into one DataTable in
' ExpSet, keyed by hex handle and filled from object properties and extended data tables, and
' mirrors every column as a checkable node in ExpTre. ExpLst_ItemCheck keeps ExpSho and the ExpGrd
' summary in step with the checks, and ExpNon clears them through it. The review and translation
' handlers mostly hand their grids to shared helper routines.
Imports System.IO
Imports Teigha.DatabaseServices
Imports DotNetSupp

Partial Class MapShapeMan
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Variables "

#End Region

#Region " Export Routines "

    ''' <summary>
    ''' Rebuilds ExpSet and ExpTre from scratch on every click; the tree runs drawing root, then
    ''' group, then an "Object Properties" branch plus one branch per data table that has rows, each
    ''' with column leaves.
    ''' </summary>
    Private Sub ExpCol_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ExpCol.Click
        ' With no collected groups nothing is rebuilt and ExpPrc keeps its current state.
        If ExpDic.Count > 0 Then
            Using AcTrans As Transaction = ActDbs.TransactionManager.StartTransaction()
                Dim RunTime As DateTime = Now
                EchoString(ActEdt, "DS> Obtaining Properties & Extended Data ... ", False)
                ' Lets the echoed progress text show before the long gather starts.
                GenSystem.DoEvents()
                ' The upper-cased drawing name without extension names both the DataSet and the
                ' tree root.
                Dim DwgNam As String = Path.GetFileNameWithoutExtension(DwgName(ActEdt)).ToUpper
                ' The table name list is fetched once and reused for every group below.
                Dim TblLst As List(Of String) = EntityData.TableList(ObjectId.Null)
                ExpSet = New DataSet
                ExpSet.DataSetName = DwgNam
                ExpTre.Nodes.Clear()
                ExpTre.SuspendLayout()
                Dim AcNod As TreeNode = ExpTre.Nodes.Add(DwgNam)
                GenForms.TreeViewExt.HideCheckBox(AcNod)
                ' Collects the upper-cased names of tables whose description contains "NOT FOR
                ' EXPORT", in any letter case.
                Dim NotLst As New List(Of String)
                Dim TblDct As Dictionary(Of String, String) = EntityData.GetDescriptions
                For Each AcTbl As KeyValuePair(Of String, String) In TblDct
                    If AcTbl.Value.ToUpper.Contains("NOT FOR EXPORT") Then
                        GenStrings.CheckAdd(NotLst, AcTbl.Key.ToUpper)
                    End If
                Next
                For Each AcGrp As KeyValuePair(Of String, List(Of ObjectId)) In ExpDic
                    ' Groups not checked in ExpLst are skipped entirely.
                    If ExpSho.Contains(AcGrp.Key) Then
                        Dim ErrLog As Boolean = False
                        Dim GrpNam As String = AcGrp.Key
                        Dim ObtLst As List(Of ObjectId) = AcGrp.Value
                        Dim ClsNod As TreeNode = AcNod.Nodes.Add(GrpNam, GrpNam)
                        GenForms.TreeViewExt.HideCheckBox(ClsNod)
                        Dim ClsLst As New List(Of String)
                        ' ClsCol holds the upper-cased names already in ClsTbl and starts with
                        ' HANDLE, so no later source can add a second handle column under a
                        ' different letter case.
                        Dim ClsCol As New List(Of String)(New String() {"HANDLE"})
                        Dim ClsTbl As New DataTable
                        ClsTbl.TableName = GrpNam
                        ClsTbl.Columns.Add("Handle", GetType(String))
                        For Each EntId As ObjectId In ObtLst
                            ' Each object id gets one row keyed by its handle as upper hex, e.g.
                            ' handle value 6731 becomes "1A4B"; a repeated id gives two matching
                            ' rows, and the Select calls below then fill neither.
                            Dim NewRow As DataRow = ClsTbl.Rows.Add
                            NewRow("Handle") = EntId.Handle.Value.ToString("X")
                        Next
                        Dim NodPrp As TreeNode = ClsNod.Nodes.Add(GrpNam & "_PROP", "Object Properties")
                        GenForms.TreeViewExt.HideCheckBox(NodPrp)
                        Dim DatSet As DataSet = ExtProperties.GetDataSet(ObtLst)
                        ' Properties are merged only when they come back as a single table;
                        ' otherwise the group is reported and left out of ExpSet.
                        If DatSet.Tables.Count = 1 Then
                            Dim PrpTbl As DataTable = DatSet.Tables(0)
                            For Each AcCol As DataColumn In PrpTbl.Columns
                                ' Handle already exists in ClsTbl, so only the other property
                                ' columns are added, each as a leaf checked according to ExpChp.
                                If AcCol.ColumnName <> "Handle" Then
                                    ClsCol.Add(AcCol.ColumnName.ToUpper)
                                    ClsTbl.Columns.Add(AcCol.ColumnName, AcCol.DataType)
                                    Dim NodBrh As TreeNode = NodPrp.Nodes.Add(GrpNam & "_PROP_" & AcCol.ColumnName, AcCol.ColumnName)
                                    NodBrh.Checked = ExpChp.Checked
                                End If
                            Next
                            For Each PrpRow As DataRow In PrpTbl.Rows
                                Dim HanStr As String = PrpRow("Handle")
                                ' Handles are hex digits, so the quoted filter needs no escaping;
                                ' exactly one matching row is required before copying.
                                Dim PrpSel() As DataRow = ClsTbl.Select("Handle = '" & HanStr & "'")
                                If PrpSel.Length = 1 Then
                                    For Each AcCol As DataColumn In PrpTbl.Columns
                                        PrpSel(0)(AcCol.ColumnName) = PrpRow(AcCol.ColumnName)
                                    Next
                                End If
                            Next
                            ' Every data table is queried for this group's objects, and only
                            ' tables that return rows get a branch.
                            For Each TblStr As String In TblLst
                                Dim DatTbl As DataTable = EntityData.GetDataTable(TblStr, ObtLst, True)
                                If DatTbl.Rows.Count > 0 Then
                                    Dim NodTbl As TreeNode = ClsNod.Nodes.Add(TblStr & "_DATA", TblStr)
                                    GenForms.TreeViewExt.HideCheckBox(NodTbl)
                                    For Each AcCol As DataColumn In DatTbl.Columns
                                        ' The duplicate test is case-insensitive because ClsCol
                                        ' stores upper-cased names.
                                        If Not ClsCol.Contains(AcCol.ColumnName.ToUpper) Then
                                            ClsCol.Add(AcCol.ColumnName.ToUpper)
                                            ClsTbl.Columns.Add(AcCol.ColumnName, AcCol.DataType)
                                            Dim NodBrh As TreeNode = NodTbl.Nodes.Add(GrpNam & "_DATA_" & AcCol.ColumnName, AcCol.ColumnName)
                                            ' FEATID columns always start unchecked, whatever
                                            ' ExpChd says.
                                            If AcCol.ColumnName.ToUpper.StartsWith("FEATID") Then
                                                NodBrh.Checked = False
                                            Else
                                                NodBrh.Checked = ExpChd.Checked
                                            End If
                                        Else
                                            ' A clashing name is recorded so that the copy step
                                            ' below leaves the earlier value in place; e.g. a data
                                            ' column "LAYER" after a property column "Layer" is
                                            ' never copied.
                                            ClsLst.Add(AcCol.ColumnName.ToUpper)
                                        End If
                                    Next
                                    For Each DatRow As DataRow In DatTbl.Rows
                                        Dim HanStr As String = DatRow("Handle")
                                        Dim DatSel() As DataRow = ClsTbl.Select("Handle = '" & HanStr & "'")
                                        If DatSel.Length = 1 Then
                                            For Each AcCol As DataColumn In DatTbl.Columns
                                                ' Only columns added from this group's sources and
                                                ' not in ClsLst are copied, so the first source of a
                                                ' column wins.
                                                If Not AcCol.ColumnName.Equals("Handle") Then
                                                    If ClsTbl.Columns.Contains(AcCol.ColumnName) Then
                                                        If Not ClsLst.Contains(AcCol.ColumnName.ToUpper) Then
                                                            DatSel(0)(AcCol.ColumnName) = DatRow(AcCol.ColumnName)
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                            ' The group table joins ExpSet only on the single-table path.
                            ExpSet.Tables.Add(ClsTbl)
                        Else
                            EchoString(ActEdt, "DS> Error: Collection [" & GrpNam & "] Contains Multiple Object Types !!!", True)
                            GenSystem.DoEvents()
                            For Each AcTab As DataTable In DatSet.Tables
                                ' Lists each returned table name, indented by nine spaces, under
                                ' the error line.
                                EchoString(ActEdt, StrDup(9, " ") & AcTab.TableName, True)
                            Next
                        End If
                    End If
                Next
                ExpTre.ResumeLayout()
                ExpTre.Nodes(0).Expand()
                ExpTre.Nodes(0).EnsureVisible()
                ' Reports elapsed time to four decimals, e.g. 2.5 s prints "2.5000 Seconds".
                EchoString(ActEdt, "DS> Obtaining Properties & Extended Data ... " & Now.Subtract(RunTime).TotalSeconds.ToString("0.0000 Seconds"), True)
                GenSystem.DoEvents()
                AcTrans.Commit()
            End Using
            ' Processing is enabled only after a collection run has finished.
            ExpPrc.Enabled = True
        Else
            MsgBox("No Process Objects Collected")
        End If
    End Sub

    ''' <summary>
    ''' Handles ExpSel; the chosen path goes to ExpFol's text, and the dialog opens at the drawing's
    ''' folder with that path as its description and the new-folder button enabled, since the later
    ''' assignments win.
    ''' </summary>
    Private Sub ExpFol_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ExpSel.Click
        Using dlgFol As New FolderBrowserDialog
            dlgFol.Description = "Select Folder"
            dlgFol.ShowNewFolderButton = False
            dlgFol.RootFolder = Environment.SpecialFolder.MyComputer
            dlgFol.SelectedPath = DwgPath(ActEdt)
            dlgFol.Description = dlgFol.SelectedPath
            dlgFol.ShowNewFolderButton = True
            If dlgFol.ShowDialog(Me) = DialogResult.OK Then
                ExpFol.Text = dlgFol.SelectedPath
            End If
        End Using
    End Sub

    ''' <summary>
    ''' ItemCheck fires before CheckedItems changes, so ExpSho is rebuilt from the old checks and
    ''' then the pending change from e is applied; IsInit suppresses all of this during bulk
    ''' updates.
    ''' </summary>
    Private Sub ExpLst_ItemCheck(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.ItemCheckEventArgs) _
    Handles ExpLst.ItemCheck
        If Not IsInit Then
            ExpSho.Clear()
            For Each AcStr As String In ExpLst.CheckedItems
                ExpSho.Add(AcStr)
            Next
            ' A Nothing argument means a plain rebuild with no pending change.
            If e IsNot Nothing Then
                If e.NewValue = CheckState.Checked Then
                    ExpSho.Add(ExpLst.Items(e.Index).ToString)
                Else
                    ExpSho.Remove(ExpLst.Items(e.Index).ToString)
                End If
            End If

            ' The grid is refilled with each shown group's name and object count, then sorted on
            ' its first column with no current cell.
            ExpGrd.Rows.Clear()
            If ExpDic.Count > 0 Then
                For Each AcGrp As KeyValuePair(Of String, List(Of ObjectId)) In ExpDic
                    If ExpSho.Contains(AcGrp.Key) Then
                        ExpGrd.Rows.Add(New Object() {AcGrp.Key, AcGrp.Value.Count})
                    End If
                Next
            End If
            ExpGrd.CurrentCell = Nothing
            GenDataGrid.Sort(ExpGrd, 0, "A")
        End If
    End Sub

    ''' <summary>
    ''' Raises IsInit so unchecking does not rebuild once per item, then runs a single rebuild with
    ''' Nothing arguments.
    ''' </summary>
    Private Sub ExpNon_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ExpNon.Click
        IsInit = True
        For ChkIdx As Integer = 0 To ExpLst.Items.Count - 1
            ExpLst.SetItemChecked(ChkIdx, False)
        Next
        IsInit = False
        ExpLst_ItemCheck(Nothing, Nothing)
    End Sub

    Private Sub ExpSrt_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ExpSrt.Click
        ExpTre.Sort()
    End Sub

    Private Sub ExpTre_NodeMouseClick(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) _
    Handles ExpTre.NodeMouseClick
        Dim ChkFlg As Boolean = False
        ' The node is found from the cursor position rather than from the event's node.
        ExpNod = ExpTre.GetNodeAt(ExpTre.PointToClient(Cursor.Position))
        If Not ExpNod Is Nothing Then
            ' A substring test on the node key, so any group whose name contains DATA, PROP or
            ' XTRA also qualifies; the root node's key is empty.
            For Each ChkTyp As String In New String() {"DATA", "PROP", "XTRA"}
                If ExpNod.Name.Contains(ChkTyp) Then
                    ChkFlg = True
                End If
            Next
            If ChkFlg Then
                ' Left clicks do nothing; only a right click on a qualifying node shows ConMnu.
                If e.Button = MouseButtons.Left Then
                ElseIf e.Button = MouseButtons.Right Then
                    ConMnu.Show()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Case-insensitive lookup of a group key; returns the stored key with its parenthesised code
    ''' removed, or an empty string when no key matches.
    ''' </summary>
    Private Function ExpGroupTableName(ByVal GrpNam As String) As String
        Dim GrpStr As String = ""
        For Each AcGrp As KeyValuePair(Of String, List(Of ObjectId)) In ExpDic
            If AcGrp.Key.ToUpper = GrpNam.ToUpper Then
                GrpStr = ExpStripShapeCode(AcGrp.Key)
                Exit For
            End If
        Next
        Return GrpStr
    End Function

    ''' <summary>
    ''' Removes every occurrence of the parenthesised text that GenStrings.Extract returns, then
    ''' trims, so for "Roads (RD)" it returns "Roads" when Extract yields "RD".
    ''' </summary>
    Private Function ExpStripShapeCode(ByVal ChkStr As String) As String
        Dim ChkCod As String = GenStrings.Extract(ChkStr, "(", ")")
        Dim DelStr As String = "(" & ChkCod & ")"
        Dim OutStr As String = ChkStr.Replace(DelStr, "").Trim
        Return ChkStr.Replace(DelStr, "").Trim
    End Function

#End Region

#Region " Anaylsis Routines "

    Private Sub RevCpy_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevCpy.Click
        GenDataGrid.SendToClipboard(RevGrd)
    End Sub

    Private Sub RevFol_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevFol.Click
        Using dlgFol As New FolderBrowserDialog
            dlgFol.Description = "Select Folder"
            dlgFol.ShowNewFolderButton = False
            dlgFol.RootFolder = Environment.SpecialFolder.MyComputer
            dlgFol.SelectedPath = DwgPath(ActEdt)
            dlgFol.Description = dlgFol.SelectedPath
            If dlgFol.ShowDialog(Me) = DialogResult.OK Then
                RevDir = dlgFol.SelectedPath
                ' Only .shp files directly in the chosen folder are listed, by name without
                ' extension; the list is sorted after filling and the drawing view is cleared.
                Dim ShpLst As New List(Of String)(Directory.GetFiles(RevDir, "*.shp"))
                RevFil.Items.Clear()
                For Each ShpFil As String In ShpLst
                    Dim FilNam As String = Path.GetFileNameWithoutExtension(ShpFil)
                    RevFil.Items.Add(FilNam)
                Next
                RevFil.Sorted = True
                GenPanel.ClearAll(DwgVue)
            End If
        End Using
    End Sub

    Private Sub RevSav_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevSav.Click
        GenDataGrid.SendToFile(RevGrd)
    End Sub

    Private Sub RevPrt_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevPrt.Click
        SupExtDataGrid.SendToBrowser(RevGrd)
    End Sub

    Private Sub RevTbl_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevTbl.Click
        SupExtDataGrid.SendToTable(RevGrd)
    End Sub

    Private Sub RevExl_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevExl.Click
        GenDataGrid.SendToExcel(RevGrd, True)
    End Sub

    Private Sub RevWrd_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevWrd.Click
        GenDataGrid.SendToWord(RevGrd, True)
    End Sub

    Private Sub RevReg_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevReg.Click
        ' Redraws the view panel on demand, and again at 298 when the splitter moves so the
        ' resized panel is repainted.
        GenPanel.RedrawAll(DwgVue)
    End Sub

    Private Sub RevVer_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) _
    Handles RevVer.SplitterMoved
        GenPanel.RedrawAll(DwgVue)
    End Sub

    Private Sub RevZoo_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RevZoo.Click
    End Sub

#End Region

#Region " Translation Routines "

    ''' <summary>
    ''' Maps column 0 of each translation row to column 1; a repeated or Nothing key makes
    ''' Dictionary.Add throw, so the grid must hold unique, non-empty keys.
    ''' </summary>
    Private Function TranslateDict() As Dictionary(Of String, String)
        Dim dictTrn As New Dictionary(Of String, String)
        For RowIdx As Integer = 0 To TrnGrd.RowCount - 1
            dictTrn.Add(TrnGrd.Item(0, RowIdx).Value, TrnGrd.Item(1, RowIdx).Value)
        Next
        Return dictTrn
    End Function

    Private Sub TrnLod_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles TrnLod.Click
        ' Loads .smt translation files into the grid and keeps the routine's return value in
        ' TrnSmt.
        TrnSmt = GenDataGrid.FileLoad(TrnGrd, "Shapefile Manager Translations (*.smt)", "")
    End Sub

    Private Sub TrnSav_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles TrnSav.Click
        GenDataGrid.FileSave(TrnGrd, "Shapefile Manager Translations (*.smt)")
    End Sub

    Private Sub TrnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles TrnAdd.Click
        GenDataGrid.RowAdd(TrnGrd)
    End Sub

    Private Sub TrnDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles TrnDel.Click
        GenDataGrid.RowDelete(TrnGrd)
    End Sub

#End Region

End Class
