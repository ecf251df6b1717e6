' Lets the user describe how each column of a drawing table is filled from linked drawing objects,
' then stores that description as DSMW_UPDATE xdata on the table. The linked objects are chosen by
' a DXF type plus a scope (all, one group, or one layer). LinkTypeObjects gathers those objects
' and fills the grid's source column with their property and data field names. TblLod_Click reads
' any stored xdata back into the controls and grid and records the table in TblOid, and
' TblSav_Click writes the grid back in the same layout. GrpDic and LayDic are built on load and
' shared by the scope handlers, loading and saving.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Public Class EntDataTable
    ''' <summary>
    ''' Cleared only at the very end of MainForm_Load.
    ''' </summary>
    Private IsInit As Boolean = True
    ''' <summary>
    ''' Used both as the registry subkey for saved settings and as the help topic key.
    ''' </summary>
    Private ObjKey As String = "EntDatTbl"
    ''' <summary>
    ''' Stays a null id until a table is loaded, so save and zoom check IsValid before touching it.
    ''' </summary>
    Private TblOid As New ObjectId
    ''' <summary>
    ''' Group name to group ObjectId, filled in MainForm_Load; reversed when loading to turn a
    ''' stored handle back into a name.
    ''' </summary>
    Private GrpDic As New Dictionary(Of String, ObjectId)
    Private LayDic As New Dictionary(Of String, ObjectId)

    ''' <summary>
    ''' The form is hidden so the user can pick in the drawing, and it is shown again whatever the
    ''' prompt status. The picked entity's DXF class name is upper-cased and accepted only if it is
    ''' already in the DxfTyp list built at load.
    ''' </summary>
    Private Sub DxfSel_Click(sender As Object, e As EventArgs) Handles DxfSel.Click
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim SelOpt As New PromptEntityOptions("" & vbLf & "DS> Linked Object Type: ")
        Dim SelRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(SelOpt)
        Select Case SelRes.Status
            Case PromptStatus.OK
                Dim DxfNam = SelRes.ObjectId.ObjectClass.DxfName.ToUpper
                If DxfTyp.Items.Contains(DxfNam) Then
                    DxfTyp.Text = DxfNam
                Else
                    MsgBox("Unsupported Object Type ... Contact AlreMex")
                End If
        End Select
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
    End Sub

    ''' <summary>
    ''' Re-gathers linked objects for the new type, but only when the type text is valid.
    ''' </summary>
    Private Sub DxfTyp_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DxfTyp.SelectedIndexChanged
        If DotNetSupp.GenStrings.IsValid(DxfTyp.Text) Then
            Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                LinkTypeObjects()
                Trans.Commit()
            End Using
        End If
    End Sub

    Private Sub LnkScn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkScn.Click


    End Sub

    ''' <summary>
    ''' A different group or layer name means a different object set, so the source list is rebuilt.
    ''' </summary>
    Private Sub LnkNam_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LnkNam.SelectedIndexChanged
        Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            LinkTypeObjects()
            Trans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Xdata layout read here: 0 app name, 1 tag "LPT", 2 version, 3 DXF type, 4 entry count N, 5
    ''' to 4+N entries "name|type|dec|source", 5+N scope code, 6+N handle. For example, with N=2 the
    ''' entries sit at 5 and 6, the scope at 7 and the handle at 8.
    ''' </summary>
    Private Sub TblLod_Click(sender As Object, e As EventArgs) Handles TblLod.Click
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim SelOpt As New PromptEntityOptions(vbLf & "DS> Select Table: ")
        SelOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
        SelOpt.AddAllowedClass(GetType(Table), True)
        Dim SelRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(SelOpt)
        Select Case SelRes.Status
            Case PromptStatus.OK
                Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    ' Registers the application name in the database before its xdata is read or
                    ' written.
                    SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
                    Dim Tbl = CType(SelRes.ObjectId.GetObject(OpenMode.ForRead), Table)
                    ' Case-insensitive, so table header text matches stored column names
                    ' regardless of letter case.
                    Dim Upd As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    If (SupExtEntity.XdataNames(Tbl).Contains("DSMW_UPDATE")) Then
                        Dim DsmwXd As Array = CType(Tbl, DBObject).GetXDataForApplication("DSMW_UPDATE").AsArray
                        Dim NamStg = CStr(CType(DsmwXd(1), TypedValue).Value)
                        Dim VerStg = CStr(CType(DsmwXd(2), TypedValue).Value)
                        If NamStg.Equals("LPT") Then
                            DxfTyp.Text = CStr(CType(DsmwXd(3), TypedValue).Value)
                            Dim UpdCnt As Integer = CInt(CType(DsmwXd(4), TypedValue).Value)
                            For Ii = 1 To UpdCnt
                                Dim Src = CStr(CType(DsmwXd(4 + Ii), TypedValue).Value)
                                ' Splits only at the first "|": the key is the column name and the
                                ' rest, "type|dec|source", is split again when the grid row is
                                ' built.
                                Dim Idx = Src.IndexOf("|")
                                Dim Key = Src.Substring(0, Idx)
                                Dim Stg = Src.Substring(Idx + 1)
                                Upd.Add(Key, Stg)
                            Next
                            Dim Rdx = CInt(CType(DsmwXd(5 + UpdCnt), TypedValue).Value)
                            Dim Idf = CStr(CType(DsmwXd(6 + UpdCnt), TypedValue).Value)
                            ' Checking a scope radio fires LinkTypeChanged, which refills LnkNam
                            ' before the stored name is put back into it.
                            Select Case Rdx
                                Case 0 'All
                                    LnkAll.Checked = True
                                Case 1 'Group
                                    ' The stored handle string becomes an ObjectId and is looked
                                    ' up in the reversed dictionary; an unknown id leaves LnkNam
                                    ' as LinkTypeChanged set it.
                                    Dim Gid = SupExtObjectId.ObjMix2Oid(Idf)
                                    Dim KVs = SupExtDictionary.Reversed(GrpDic)
                                    LnkGrp.Checked = True
                                    If KVs.ContainsKey(Gid) Then LnkNam.Text = KVs(Gid)
                                Case 2 'Layer
                                    Dim Lid = SupExtObjectId.ObjMix2Oid(Idf)
                                    Dim KVs = SupExtDictionary.Reversed(LayDic)
                                    LnkLay.Checked = True
                                    If KVs.ContainsKey(Lid) Then LnkNam.Text = KVs(Lid)
                            End Select
                        End If
                    End If
                    ' Names come from the header row and types from the last row, so a 5-row table
                    ' reads its types from row 4.
                    Dim Hdr As Integer = SupExtTable.HeaderRow(Tbl)
                    Dim Dat As Integer = Tbl.Rows.Count - 1
                    WrkGrd.Rows.Clear()
                    For Ii = 0 To Tbl.Columns.Count - 1
                        Dim Nam As String = Tbl.Cells(Hdr, Ii).TextString
                        Dim DatTyp As String = "String"
                        Dim DatDec As String = "0"
                        Dim DatStc As String = ""
                        ' These defaults are inferred from the cell and can be overridden by
                        ' stored settings below.
                        Dim DatChr As DataTypeParameter = CType(Tbl.Cells(Dat, Ii).DataType, DataTypeParameter)
                        Dim DatStr As String = Tbl.Cells(Dat, Ii).DataFormat
                        Select Case DatChr.DataType
                            Case DataType.Double
                                DatTyp = "Double"
                                ' The decimal count is the single character after "%pr", so a
                                ' format holding "%pr3" gives "3".
                                If DatStr.Contains("%pr") Then
                                    Dim Idx = DatStr.IndexOf("%pr")
                                    DatDec = DatStr.Substring(Idx + 3, 1)
                                End If
                            Case DataType.General
                                DatTyp = "String"
                            Case DataType.Long
                                DatTyp = "Integer"
                            Case DataType.String
                                DatTyp = "String"
                        End Select
                        ' Stored settings replace what was inferred from the cell, giving parts 0,
                        ' 1 and 2 as type, decimals and source.
                        If Upd.ContainsKey(Nam) Then
                            Dim Src = Upd.Item(Nam)
                            Dim Prts = New List(Of String)(Src.Split("|"c))
                            DatTyp = Prts(0)
                            DatDec = Prts(1)
                            DatStc = Prts(2)
                        End If
                        WrkGrd.Rows.Add(Nam, DatTyp, DatDec, DatStc)
                    Next
                    Trans.Commit()
                End Using
                ' Remembered only after the transaction block completes, so a failure while
                ' reading leaves the previous table in place.
                TblOid = SelRes.ObjectId
        End Select
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
    End Sub

    ''' <summary>
    ''' Writes the xdata in the same order that TblLod_Click reads it. Assigning XData replaces the
    ''' table's DSMW_UPDATE entry as a whole.
    ''' </summary>
    Private Sub TblSav_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TblSav.Click
        If TblOid.IsValid Then
            If DotNetSupp.GenStrings.IsValid(DxfTyp.Text) Then
                Dim iniTim As Date = Now
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Saving Changes ... ", False)
                DotNetSupp.GenSystem.DoEvents()
                Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
                    Dim Tbl = CType(TblOid.GetObject(OpenMode.ForWrite), Table)
                    Using Rb As New ResultBuffer
                        Rb.Add(New TypedValue(1001, "DSMW_UPDATE"))
                        Rb.Add(New TypedValue(1000, "LPT"))
                        Rb.Add(New TypedValue(1000, "1.0"))
                        Rb.Add(New TypedValue(1000, DxfTyp.Text))
                        ' The row count is written as a 16-bit integer (code 1070). TblLod_Click
                        ' uses it to find where the scope code and handle start.
                        Rb.Add(New TypedValue(1070, WrkGrd.RowCount))
                        For J = 0 To WrkGrd.Rows.Count - 1
                            Dim CmdNam = CStr(WrkGrd.Item(0, J).Value)
                            Dim CmdTyp = CStr(WrkGrd.Item(1, J).Value)
                            Dim CmdDec = CStr(WrkGrd.Item(2, J).Value)
                            Dim CmdSrc = CStr(WrkGrd.Item(3, J).Value)
                            Rb.Add(New TypedValue(1000, CmdNam & "|" & CmdTyp & "|" & CmdDec & "|" & CmdSrc))
                        Next
                        ' Scope code 0 stores an empty handle. Codes 1 and 2 store the handle of
                        ' the group or layer named in LnkNam.
                        If LnkAll.Checked Then
                            Rb.Add(New TypedValue(1071, CInt(0)))
                            Rb.Add(New TypedValue(1005, New Handle()))
                        ElseIf LnkGrp.Checked Then
                            Rb.Add(New TypedValue(1071, CInt(1)))
                            Rb.Add(New TypedValue(1005, SupExtObjectId.HandleString(GrpDic.Item(LnkNam.Text))))
                        ElseIf LnkLay.Checked Then
                            Rb.Add(New TypedValue(1071, CInt(2)))
                            Rb.Add(New TypedValue(1005, SupExtObjectId.HandleString(LayDic.Item(LnkNam.Text))))
                        End If
                        Tbl.XData = Rb
                    End Using
                    ' The optional update runs inside the same transaction, so it sees the new
                    ' xdata before the commit.
                    If TblUpd.Checked Then AppCommand.ObjectUpdate(TblOid)
                    Trans.Commit()
                End Using
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Saving Changes ... " & Now.Subtract(iniTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                DotNetSupp.GenSystem.DoEvents()
            Else
                MsgBox("DXF Parameters Designated")
            End If
        Else
            MsgBox("No Table Object Loaded !!!")
        End If
    End Sub

    ''' <summary>
    ''' Keeps the update checkbox state for the next session; MainForm_Load reads it back.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", ObjKey, "TblUpd", TblUpd.Checked)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    ''' <summary>
    ''' Clips LnkScn to a rectangle inset 6 px at top and left and 2 px at right and bottom. For
    ''' example, a 30x30 button keeps the area from 6 to 28 on each axis.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then DotNetSupp.GenForms.SetDark(CType(Me, Control), AppSupport.AppUseBlu)
        If Not System.Diagnostics.Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        LnkScn.Region = New System.Drawing.Region(New Rectangle(6, 6, LnkScn.Width - 8, LnkScn.Height - 8))
        TblUpd.Checked = CBool(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", ObjKey, "TblUpd", False))
        Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            GrpDic = SupExtGroup.GroupDictionary(SupExtDatabase.ActDbs)
            ' With no groups in the drawing, the group option cannot be chosen and the scope
            ' defaults to all.
            If GrpDic.Count = 0 Then
                LnkAll.Checked = True
                LnkGrp.Enabled = False
            End If
            LayDic = SupExtDatabase.LayerDictionary(SupExtDatabase.ActDbs)
            Trans.Commit()
        End Using
        ' The keys of the swapped dictionary fill the DXF type list that DxfSel_Click checks
        ' against.
        Dim DxfDic = DotNetSupp.SupGenDictionary.Swapped(ExtProperties.DxfNameDict)
        For Each KVP In DxfDic
            DxfTyp.Items.Add(KVP.Key)
        Next
        ' A blank entry lets the source column hold an empty value before any objects have been
        ' gathered.
        Dim ColSrc = CType(WrkGrd.Columns("ColSrc"), DataGridViewComboBoxColumn)
        ColSrc.Items.Add("")
        ' Needed so that Escape reaches MainForm_KeyDown even when a child control has focus.
        Me.KeyPreview = True
        IsInit = False
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        DotNetSupp.GenDataGrid.SendToClipboard(WrkGrd)
    End Sub

    Private Sub TbrPrt_Click(sender As Object, e As EventArgs) Handles TbrPrt.Click
        SupExtDataGrid.SendToBrowser(WrkGrd)
    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click
        SupExtDataGrid.SendToTable(WrkGrd)
    End Sub

    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        DotNetSupp.GenDataGrid.SendToExcel(WrkGrd, False)
    End Sub

    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        DotNetSupp.GenDataGrid.SendToWord(WrkGrd, False)
    End Sub

    Private Sub TbrZom_Click(sender As Object, e As EventArgs) Handles TbrZom.Click
        ' Does nothing until a table has been loaded.
        If TblOid.IsValid Then
            Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim Tbl = CType(TblOid.GetObject(OpenMode.ForRead), Table)
                SupExtEditor.ZoomWindow(SupExtEditor.ActEdt, Tbl.GeometricExtents.MinPoint, Tbl.GeometricExtents.MaxPoint, 0.05F)
                Trans.Commit()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' All three radios share this handler, so it also runs for the radio being unchecked.
    ''' Selecting index 0 raises LnkNam_SelectedIndexChanged, which gathers objects itself, so
    ''' LinkTypeObjects can run twice. A group or layer scope with no names gathers nothing.
    ''' </summary>
    Private Sub LinkTypeChanged(sender As Object, e As EventArgs) Handles LnkGrp.CheckedChanged, LnkLay.CheckedChanged, LnkAll.CheckedChanged
        If LnkAll.Checked Then
            LnkNam.Items.Clear()
            LnkNam.Enabled = False
        ElseIf LnkGrp.Checked Then
            LnkNam.Items.Clear()
            For Each KVP As KeyValuePair(Of String, ObjectId) In GrpDic
                LnkNam.Items.Add(KVP.Key.ToUpper)
            Next
            LnkNam.Enabled = True
        ElseIf LnkLay.Checked Then
            LnkNam.Items.Clear()
            For Each KVP As KeyValuePair(Of String, ObjectId) In LayDic
                LnkNam.Items.Add(KVP.Key.ToUpper)
            Next
            LnkNam.Enabled = True
        End If
        If LnkNam.Items.Count > 0 Then
            LnkNam.SelectedIndex = 0
            LinkTypeObjects()
        ElseIf LnkAll.Checked Then
            LinkTypeObjects()
        End If
    End Sub

    ''' <summary>
    ''' All and layer scopes use SelectAll with a filter on the DXF type (code 0), plus the layer
    ''' name (code 8) for the layer scope. Group scope asks the group helper for members of that
    ''' type. When any objects are found, the source column is rebuilt with a blank entry first,
    ''' "CP¦" plus each property name of the first object, then table.column names from the data
    ''' set. Sorting keeps the blank entry at the top.
    ''' </summary>
    Private Sub LinkTypeObjects()
        Dim ObjIds As New List(Of ObjectId)
        If LnkAll.Checked Then
            Dim DxfFil As New List(Of TypedValue)
            DxfFil.Add(New TypedValue(CInt(DxfCode.Start), DxfTyp.Text))
            Dim Fltr = New SelectionFilter(DxfFil.ToArray)
            Dim SelRes = SupExtEditor.ActEdt.SelectAll(Fltr)
            If SelRes.Status = PromptStatus.OK Then ObjIds.AddRange(SelRes.Value.GetObjectIds)
        ElseIf LnkGrp.Checked Then
            Dim Grp As Group = SupExtGroup.GroupByName(LnkNam.Text)
            ObjIds.AddRange(SupExtGroup.ObjectIds(Grp, DxfTyp.Text))
        ElseIf LnkLay.Checked Then
            Dim DxfFil As New List(Of TypedValue)
            DxfFil.Add(New TypedValue(CInt(DxfCode.Start), DxfTyp.Text))
            DxfFil.Add(New TypedValue(CInt(DxfCode.LayerName), LnkNam.Text))
            Dim Fltr = New SelectionFilter(DxfFil.ToArray)
            Dim SelRes = SupExtEditor.ActEdt.SelectAll(Fltr)
            If SelRes.Status = PromptStatus.OK Then ObjIds.AddRange(SelRes.Value.GetObjectIds)
        End If
        ' When nothing matches, the source list keeps its previous items.
        If ObjIds.Count > 0 Then
            Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Retrieving Property Fields ...", False)
                Dim CpNams As List(Of String) = ExtProperties.GetFieldNames(ObjIds(0))
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Retrieving Property Fields, Extended Data ...", False)
                Dim DatSet As DataSet = EntityData.GetDataSet(ObjIds)
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Retrieving Property Fields, Extended Data, Done.", True)
                DotNetSupp.GenSystem.DoEvents()
                Dim ColSrc = CType(WrkGrd.Columns("ColSrc"), DataGridViewComboBoxColumn)
                ColSrc.Items.Clear()
                ColSrc.Items.Add("")
                For Each CpNam In CpNams
                    ColSrc.Items.Add("CP¦" & CpNam)
                Next
                For Each DatTbl As DataTable In DatSet.Tables
                    For Each DatCol As DataColumn In DatTbl.Columns
                        ColSrc.Items.Add(DatTbl.TableName & "." & DatCol.ColumnName)
                    Next
                Next
                ColSrc.Sorted = True
                Trans.Commit()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The edit is committed at once so the newly chosen type can be read. Choosing String or
    ''' Integer resets that row's decimal cell to 0, while Double keeps its value.
    ''' </summary>
    Private Sub WrkGrd_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles WrkGrd.CurrentCellDirtyStateChanged
        If WrkGrd.IsCurrentCellDirty Then
            If WrkGrd.CurrentCell.ColumnIndex = 1 And WrkGrd.CurrentCell.RowIndex >= 0 Then
                WrkGrd.CommitEdit(DataGridViewDataErrorContexts.Commit)
                Dim DatTyp = CStr(WrkGrd.Item(WrkGrd.CurrentCell.ColumnIndex, WrkGrd.CurrentCell.RowIndex).Value)
                Dim DatLst = New List(Of String)(New String() {"String", "Integer"})
                If DatLst.Contains(DatTyp) Then
                    WrkGrd.Item(WrkGrd.CurrentCell.ColumnIndex + 1, WrkGrd.CurrentCell.RowIndex).Value = 0
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Handling this event with an empty body stops the grid's default error dialog, for example
    ''' when a loaded source value is not among the combo items.
    ''' </summary>
    Private Sub WrkGrd_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles WrkGrd.DataError

    End Sub
End Class
