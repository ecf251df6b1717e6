' Lets the user view and edit per-entity data tables in a grid. On load it opens one transaction
' and collects the model-space entities on layers that are not frozen, off or locked; picking a
' table in TblNam binds a DataTable built by EntityData over those entities to WrkGrd. Typed
' edits, spreadsheet import and property fills mark a changed cell with red text and tag its row's
' first cell with "*". Accept writes the red cells of tagged, visible rows back through
' EntityData.SetDataDict and commits, while Cancel or Escape aborts. Closing saves layout and
' option flags to the registry, and DatTyp filters rows by DXF class name.
Imports Teigha.DatabaseServices
Imports System.Reflection

Imports Acad = Bricscad.ApplicationServices.Application
Imports MgdApp = Bricscad.ApplicationServices
Imports AcEd = Bricscad.EditorInput
Imports AcDbEnt = Teigha.DatabaseServices.Entity
Imports AcDbObj = Teigha.DatabaseServices.DBObject
Imports GenStr = DotNetSupp.GenStrings
Imports GenDia = DotNetSupp.GenDialogs
Imports GenMem = DotNetSupp.GenMemory
Imports GenObj = DotNetSupp.GenObjects
Imports GenDbt = DotNetSupp.GenDataTable
Imports GenDgr = DotNetSupp.GenDataGrid
Imports GenFrm = DotNetSupp.GenForms
Imports GenSys = DotNetSupp.GenSystem
Imports GenWin = DotNetSupp.GenWindows
Imports GenDec = DotNetSupp.GenCoordinates
Imports GenDbl = DotNetSupp.GenDouble
Imports GenNum = DotNetSupp.GenNumeric
Imports GenOls = DotNetSupp.GenOutlook
Imports GenReg = DotNetSupp.GenRegistry

Imports AcadDb = Teigha.DatabaseServices
Imports AcadGe = Teigha.Geometry
Imports AcadGi = Teigha.GraphicsInterface
Imports AcadWn = Bricscad.Windows

Imports AcadApp = Bricscad.ApplicationServices.Application

Public Class EntDataGrid
    ''' <summary>
    ''' Set True while TblNam's handler refills DatTyp, and cleared at the end of that refill and at
    ''' the end of MainForm_Load.
    ''' </summary>
    Private IsInit As Boolean = True    '(31Aug2019)
    ''' <summary>
    ''' Registry subkey under "TaltaZa" for the persisted layout, and also the help key passed to
    ''' ShowHelp.
    ''' </summary>
    Dim ObjKey As String = "EntDatMan"   '(31Aug2019)
    ''' <summary>
    ''' Name of the column holding each entity's hexadecimal handle; import matches spreadsheet rows
    ''' on it, and delete and rename refuse to act on it.
    ''' </summary>
    Dim HndStr As String = "Handle"
    ''' <summary>
    ''' Entities on layers that are not frozen, off or locked, gathered once in MainForm_Load; table
    ''' loads and field add, delete and rename calls work over this list.
    ''' </summary>
    Dim OidLst As New List(Of ObjectId)
    ''' <summary>
    ''' Bound to WrkGrd, so rows and columns added to it appear in the grid; replaced on each TblNam
    ''' selection.
    ''' </summary>
    Dim WrkTbl As New System.Data.DataTable
    ''' <summary>
    ''' Single transaction opened in MainForm_Load; the GetObject calls in this form run under it,
    ''' Accept commits it, Cancel aborts it and FormClosing disposes it.
    ''' </summary>
    Dim TrnAct As Teigha.DatabaseServices.Transaction = Nothing
    ''' <summary>
    ''' Shading for read-only columns, switched to dark grey under the dark theme.
    ''' </summary>
    Dim NulCol As Color = Color.LightGray
    ''' <summary>
    ''' Property name to type name, offered in PrpLst; case-insensitive keys stop a reflected
    ''' property that differs only by case from being added twice, and PrpAdd reads the type name to
    ''' choose a column type.
    ''' </summary>
    Dim PrpDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Saves only red cells in rows tagged "*" that are currently visible, so rows hidden by the
    ''' DatTyp filter are skipped; DBNull is written as an empty string and a row with no red cell
    ''' makes no call. Then commits TrnAct and closes.
    ''' </summary>
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If GenStr.IsValid(TblNam.Text) = True Then
            For I As Integer = 0 To WrkGrd.RowCount - 1
                If WrkGrd.Item(0, I).Tag = "*" AndAlso WrkGrd.Rows(I).Visible = True Then
                    ' The handle text gives the ObjectId the values are written to.
                    Dim Eid As ObjectId = ObjMix2Oid(WrkGrd.Item(HndStr, I).Value)
                    Dim FldVal As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    ' FldLst mirrors the table's columns, so each column name is tested here.
                    For Each Fld As String In FldLst.Items
                        If WrkGrd.Rows(I).Cells(Fld).Style.ForeColor = Color.Red Then
                            Dim Obj As Object = WrkGrd.Rows(I).Cells(Fld).Value
                            Obj = IIf(IsDBNull(Obj) = True, "", Obj)
                            FldVal.Add(Fld, CStr(Obj))
                        End If
                    Next
                    If FldVal.Count > 0 Then
                        Call EntityData.SetDataDict(Eid, TblNam.Text, FldVal)
                    End If
                End If
            Next
        End If
        TrnAct.Commit()
        Call Me.Close()
    End Sub

    ''' <summary>
    ''' Relabels and enables the two input boxes to suit the chosen action; actions ending in Value
    ''' get a default Round of 8, and any action not listed, such as the Case actions, disables both
    ''' boxes.
    ''' </summary>
    Private Sub ActLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ActLst.SelectedIndexChanged
        If ActLst.Text.EndsWith("Value") = True Then
            LabOne.Enabled = True : ValOne.Enabled = True : LabOne.Text = "Value:" : ValOne.Text = ""
            LabTwo.Enabled = True : ValTwo.Enabled = True : LabTwo.Text = "Round:" : ValTwo.Text = "8"
        ElseIf ActLst.Text.EndsWith("Range") = True Then
            LabOne.Enabled = True : ValOne.Enabled = True : LabOne.Text = "Begin:" : ValOne.Text = ""
            LabTwo.Enabled = True : ValTwo.Enabled = True : LabTwo.Text = "End:" : ValTwo.Text = ""
        ElseIf ActLst.Text.EndsWith("Set String") = True Then
            LabOne.Enabled = True : ValOne.Enabled = True : LabOne.Text = "Value:" : ValOne.Text = ""
            LabTwo.Enabled = False : ValTwo.Enabled = False : LabTwo.Text = "Value:" : ValTwo.Text = ""
        ElseIf ActLst.Text = "Prefix/Suffix" Then
            LabOne.Enabled = True : ValOne.Enabled = True : LabOne.Text = "Prefix:" : ValOne.Text = ""
            LabTwo.Enabled = True : ValTwo.Enabled = True : LabTwo.Text = "Suffix:" : ValTwo.Text = ""
        ElseIf ActLst.Text = "Find/Replace" Then
            LabOne.Enabled = True : ValOne.Enabled = True : LabOne.Text = "Find:" : ValOne.Text = ""
            LabTwo.Enabled = True : ValTwo.Enabled = True : LabTwo.Text = "Replace:" : ValTwo.Text = ""
        ElseIf ActLst.Text = "Find Fragment" Then
            LabOne.Enabled = True : ValOne.Enabled = True : LabOne.Text = "Find:" : ValOne.Text = ""
            LabTwo.Enabled = False : ValTwo.Enabled = False : LabTwo.Text = "" : ValTwo.Text = ""
        ElseIf ActLst.Text = "Select Content" Then
            LabOne.Enabled = True : ValOne.Enabled = True : LabOne.Text = "Find:" : ValOne.Text = ""
            LabTwo.Enabled = False : ValTwo.Enabled = False : ValTwo.Text = ""
        Else
            LabOne.Enabled = False : ValOne.Enabled = False : ValOne.Text = ""
            LabTwo.Enabled = False : ValTwo.Enabled = False : ValTwo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Aborts TrnAct so nothing written within it is kept, then closes; Escape routes here too.
    ''' </summary>
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        TrnAct.Abort()
        Call Me.Close()
    End Sub

    ''' <summary>
    ''' Applies the ActLst action to the selected cells with ValOne and ValTwo as operands. Values
    ''' here are assigned in code, so CellEndEdit does not fire for them.
    ''' </summary>
    Private Sub CmdBeg_Click(sender As Object, e As EventArgs) Handles CmdBeg.Click
        Dim CelCnt As Integer = WrkGrd.GetCellCount(DataGridViewElementStates.Selected)
        If CelCnt > 0 Then
            ' The first word of ActLst.Text, taken through GenStr.SplitFirst and upper-cased,
            ' picks mode 1 to 4 for GenStr.ToCase; any other word leaves 0.
            If ActLst.Text.EndsWith("Case") = True Then
                Dim Mtd As Integer = 0
                Select Case GenStr.SplitFirst(ActLst.Text, "").ToUpper()
                    Case "UPPER" : Mtd = 1
                    Case "LOWER" : Mtd = 2
                    Case "SENTENCE" : Mtd = 3
                    Case "TITLE" : Mtd = 4
                End Select
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = WrkGrd.SelectedCells(I).RowIndex
                    Dim C As Integer = WrkGrd.SelectedCells(I).ColumnIndex
                    WrkGrd.Item(C, R).Value = GenStr.ToCase(WrkGrd.Item(C, R).Value.ToString(), Mtd)
                Next
            ElseIf ActLst.Text.Equals("Find/Replace") = True Then
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = WrkGrd.SelectedCells(I).RowIndex
                    Dim C As Integer = WrkGrd.SelectedCells(I).ColumnIndex
                    ' Plain case-sensitive substring replace; e.g. Find "-" and Replace "_" turn
                    ' "A-1-B" into "A_1_B".
                    WrkGrd.Item(C, R).Value = CStr(WrkGrd.Item(C, R).Value).Replace(ValOne.Text, ValTwo.Text)
                Next
            ElseIf ActLst.Text.Equals("Find Fragment") = True Then
                ' Scrolls to the first selected cell, in SelectedCells order, whose text contains
                ' the fragment ignoring case, then stops.
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = WrkGrd.SelectedCells(I).RowIndex
                    Dim C As Integer = WrkGrd.SelectedCells(I).ColumnIndex
                    Dim Val As String = WrkGrd.Item(C, R).Value.ToString
                    If Val.ToUpper.Contains(ValOne.Text.ToUpper) = True Then
                        WrkGrd.FirstDisplayedScrollingRowIndex = R
                        Exit For
                    End If
                Next
            ElseIf ActLst.Text.Equals("Prefix/Suffix") = True Then
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = WrkGrd.SelectedCells(I).RowIndex
                    Dim C As Integer = WrkGrd.SelectedCells(I).ColumnIndex
                    ' Example: Prefix "P-", value "12" and Suffix "A" give "P-12A".
                    Dim Val As String = WrkGrd.Item(C, R).Value
                    Dim Res As String = ValOne.Text & Val & ValTwo.Text
                    WrkGrd.Item(C, R).Value = Res
                Next
            ElseIf ActLst.Text.Equals("Round Value") = True Then
                ' The Round box is parsed with CInt, so it must hold a whole number.
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = WrkGrd.SelectedCells(I).RowIndex
                    Dim C As Integer = WrkGrd.SelectedCells(I).ColumnIndex
                    Dim Val As String = GenDbl.RoundTo(GenStr.ToDouble(CStr(WrkGrd.Item(C, R).Value)), CInt(ValTwo.Text))
                    WrkGrd.Item(C, R).Value = Val
                Next
            ElseIf ActLst.Text.Equals("Select Content") = True Then
                ' Keeps selected only the cells whose whole text equals the Find text ignoring
                ' case, then selects and highlights their entities in the drawing.
                Dim SelLst As New List(Of String)
                ' The cells are copied first because deselecting one shrinks SelectedCells.
                Dim CelLst As List(Of DataGridViewCell) = WrkGrd.SelectedCells.Cast(Of DataGridViewCell).ToList
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = CelLst(I).RowIndex
                    Dim C As Integer = CelLst(I).ColumnIndex
                    Dim Val As String = WrkGrd.Item(C, R).Value
                    If ValOne.Text.ToUpper.Equals(Val.ToUpper) = True Then
                        WrkGrd.Item(C, R).Selected = True
                        ' Column 0 holds the handle, so a row is listed once for each of its
                        ' matching cells.
                        SelLst.Add(CStr(WrkGrd.Item(0, R).Value))
                    Else
                        WrkGrd.Item(C, R).Selected = False
                    End If
                Next
                ' Nothing is sent to the editor when no cell matched.
                If SelLst.Count > 0 Then
                    Dim LstOid As New List(Of ObjectId)
                    For Each Str As String In SelLst
                        LstOid.Add(ObjMix2Oid(Str))
                    Next
                    Call SetSelection(ActEdt, LstOid)
                    Call SupExtEditor.Highlight(ActEdt, LstOid)
                End If
            ElseIf ActLst.Text.Equals("Select Range") = True Then
                ' Cells are copied first as Point(row, column), with X holding the row, because
                ' changing Selected shrinks SelectedCells.
                Dim CelLst As New List(Of Point)
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = WrkGrd.SelectedCells(I).RowIndex
                    Dim C As Integer = WrkGrd.SelectedCells(I).ColumnIndex
                    CelLst.Add(New Point(R, C))
                Next
                For Each Cel As Point In CelLst
                    Dim R As Integer = Cel.X
                    Dim C As Integer = Cel.Y
                    Dim Val As String = WrkGrd.Item(C, R).Value
                    ' Numeric text compares as numbers, inclusive at both ends; e.g. Begin 10 and
                    ' End 20 keep "15" and "20" and drop "25". Other text compares as strings, so
                    ' "B" lies within "A" to "C".
                    If IsNumeric(Val) = True Then
                        Dim Vdl As Double = GenStr.ToDouble(Val)
                        If Vdl >= GenStr.ToDouble(ValOne.Text) AndAlso Vdl <= GenStr.ToDouble(ValTwo.Text) Then
                            WrkGrd.Item(C, R).Selected = True
                        Else
                            WrkGrd.Item(C, R).Selected = False
                        End If
                    Else
                        If Val >= ValOne.Text AndAlso Val <= ValTwo.Text Then
                            WrkGrd.Item(C, R).Selected = True
                        Else
                            WrkGrd.Item(C, R).Selected = False
                        End If
                    End If
                Next
            ElseIf ActLst.Text.Equals("Set String") = True Then
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = WrkGrd.SelectedCells(I).RowIndex
                    Dim C As Integer = WrkGrd.SelectedCells(I).ColumnIndex
                    WrkGrd.Item(C, R).Value = ValOne.Text
                Next
            ElseIf ActLst.Text.EndsWith("Value") = True Then
                ' The first word selects ADD, SUBTRACT, MULTIPLY, DIVIDE or INVERT; Value is the
                ' operand and Round is passed to GenDbl.RoundTo. E.g. a cell holding 10 with Value
                ' 4 and Divide gives 2.5 before rounding.
                Dim Act As String = GenStr.SplitFirst(ActLst.Text, "").ToUpper
                Dim Tmp As Double = GenStr.ToDouble(ValOne.Text)
                Dim Dpt As Double = GenStr.ToInteger(ValTwo.Text)
                For I As Integer = 0 To CelCnt - 1
                    Dim R As Integer = WrkGrd.SelectedCells(I).RowIndex
                    Dim C As Integer = WrkGrd.SelectedCells(I).ColumnIndex
                    ' The cell value converts to Double implicitly, so non-numeric text raises an
                    ' exception.
                    Dim Val As Double = WrkGrd.Item(C, R).Value
                    Select Case Act
                        Case "ADD" : Val += Tmp
                        Case "SUBTRACT" : Val -= Tmp
                        Case "MULTIPLY" : Val *= Tmp
                        Case "DIVIDE" : Val /= Tmp
                        Case "INVERT" : Val = GenDbl.Inverted(Val)
                    End Select
                    WrkGrd.Item(C, R).Value = GenDbl.RoundTo(Val, Dpt)
                Next
            End If
        Else
            MsgBox("No Cells Selected", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Exports a copy of WrkTbl to an .xlsx, named after the drawing by default; the sheet name is
    ''' the table name without its first three characters, so the table name needs at least three.
    ''' </summary>
    Private Sub DatExp_Click(sender As Object, e As EventArgs) Handles DatExp.Click
        Using Sfd As New SaveFileDialog
            Sfd.Filter = "Microsoft Excel OpenXML (*.xlsx)|*.xlsx"
            Sfd.Title = "Specify Output File"
            Sfd.FileName = IO.Path.ChangeExtension(FullName(ActEdt), ".xlsx")
            If Sfd.ShowDialog() = DialogResult.OK Then
                ' Nothing is written while the target file is reported in use.
                If GenSys.FileInUse(Sfd.FileName) = False Then
                    Using ds As New DataSet
                        ds.DataSetName = IO.Path.GetFileName(Sfd.FileName)
                        ds.Tables.Add(WrkTbl.Copy)
                        ds.Tables(0).TableName = TblNam.Text.Substring(3)
                        Call GenDbt.SaveXLSx(ds, Sfd.FileName, True)
                    End Using
                Else
                    MsgBox("File Appears Open (In Excel)", MsgBoxStyle.Exclamation)
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Each grid row is matched by handle against the first sheet; when exactly one sheet row
    ''' matches, every non-null value in the grid's other columns is copied in, reddened, and the
    ''' row tagged so Accept saves it.
    ''' </summary>
    Private Sub DatImp_Click(sender As Object, e As EventArgs) Handles DatImp.Click
        Using Dck As New OpenFileDialog
            Dck.Filter = "Microsoft Excel OpenXML (*.xlsx)|*.xlsx"
            Dck.Title = "Specify Source File"
            If Dck.ShowDialog() = DialogResult.OK Then
                If GenSys.FileInUse(Dck.FileName) = False Then
                    Using ds As New DataSet
                        Call GenDbt.LoadXLSx(ds, Dck.FileName)
                        If ds.Tables.Count > 0 Then
                            If ds.Tables(0).Columns.Contains(HndStr) = True Then
                                For R As Integer = 0 To WrkGrd.RowCount - 1
                                    Dim Val As String = WrkGrd.Item(HndStr, R).Value
                                    ' Single quotes in the handle are doubled to keep the
                                    ' DataTable.Select expression valid.
                                    Dim Rws() As System.Data.DataRow = ds.Tables(0).Select("Handle = '" & Replace(Val, "'", "''") & "'")
                                    If Rws.Length = 1 Then
                                        ' Starts at 1 to skip the handle column; each grid column
                                        ' name must exist in the sheet, since indexing a DataRow
                                        ' by a missing name raises an exception.
                                        For C As Integer = 1 To WrkGrd.ColumnCount - 1
                                            Dim Fld As String = WrkGrd.Columns(C).Name
                                            If IsDBNull(Rws(0)(Fld)) = False Then
                                                Dim Vl As String = CStr(Rws(0)(Fld))
                                                WrkGrd.Item(Fld, R).Value = Vl
                                                WrkGrd.Item(Fld, R).Style.ForeColor = Color.Red
                                                WrkGrd.Item(0, R).Tag = "*"
                                            End If
                                        Next
                                    End If
                                Next
                            Else
                                MsgBox("Data Content Missing Handle Column", MsgBoxStyle.Exclamation)
                            End If
                        Else
                            MsgBox("Error Reading File Content", MsgBoxStyle.Exclamation)
                        End If
                    End Using
                Else
                    MsgBox("File Appears Open (In Excel)", MsgBoxStyle.Exclamation)
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The form hides while the user selects entities of the DatTyp DXF class, and entities already
    ''' in the grid are dropped. Each remaining one that EntityData.Initialize accepts gets a new
    ''' WrkTbl row holding its handle in hexadecimal, e.g. handle 4779 becomes "12AB".
    ''' </summary>
    Private Sub DatIni_Click(sender As Object, e As EventArgs) Handles DatIni.Click
        FormHide(ActEdt, Me, False)
        ActEdt.WriteMessage(vbLf & "DS> Select " & DatTyp.Text & " Objects ...")
        Dim FilLst As New List(Of TypedValue)
        ' DxfCode.Start filters the selection on the entity's DXF name.
        FilLst.Add(New TypedValue(CInt(DxfCode.Start), DatTyp.Text))
        Dim SelFil As New AcEd.SelectionFilter(FilLst.ToArray())
        Dim PmtSel As AcEd.PromptSelectionResult = ActEdt.GetSelection(SelFil)
        If PmtSel.Status = AcEd.PromptStatus.OK Then
            WrkGrd.SuspendLayout()
            Dim EntLst As New List(Of ObjectId)(PmtSel.Value.GetObjectIds())
            For I As Integer = 0 To WrkGrd.RowCount - 1
                Dim Eid As ObjectId = ObjMix2Oid(CStr(WrkGrd(HndStr, I).Value))
                If EntLst.Contains(Eid) = True Then EntLst.Remove(Eid)
            Next
            For Each Eid As ObjectId In EntLst
                If EntityData.Initialize(Eid, TblNam.Text) = True Then
                    WrkTbl.Rows.Add.Item(HndStr) = Eid.Handle.Value.ToString("X")
                End If
            Next
            ' New rows appear through the binding, so the handle column is reshaded for all rows.
            For I As Integer = 0 To WrkGrd.RowCount - 1
                WrkGrd.Item(0, I).Style.BackColor = NulCol
            Next
            WrkGrd.ResumeLayout()
        End If
        ' The form is shown again whether or not the selection succeeded.
        FormShow(ActEdt, Me, False)
    End Sub

    ''' <summary>
    ''' Filters rows by DXF class name, with "*" showing all.
    ''' </summary>
    Private Sub DatTyp_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DatTyp.SelectedIndexChanged
        ' Clearing the current cell first matters because a DataGridView cannot hide the row
        ' holding the current cell.
        WrkGrd.CurrentCell = Nothing
        If DatTyp.Text = "*" Then
            For I As Integer = 0 To WrkGrd.RowCount - 1
                WrkGrd.Rows(I).Visible = True
            Next
        Else
            For I As Integer = 0 To WrkGrd.RowCount - 1
                Dim Eid As ObjectId = ObjMix2Oid(CStr(WrkGrd(HndStr, I).Value))
                WrkGrd.Rows(I).Visible = If(Eid.ObjectClass.DxfName = DatTyp.Text, True, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Selecting a field selects its whole column, which relies on FldLst listing columns in grid
    ''' order; index 0, the handle, only clears the selection. Idx is read before CurrentCell
    ''' changes, because WrkGrd_CurrentCellChanged resets FldLst to -1 and re-enters this handler,
    ''' where the guard stops it.
    ''' </summary>
    Private Sub FldLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FldLst.SelectedIndexChanged
        If WrkTbl.Columns.Count > 0 AndAlso FldLst.SelectedIndex > -1 AndAlso WrkGrd.ColumnCount > 0 Then
            WrkGrd.ClearSelection()
            Dim Idx As Integer = FldLst.SelectedIndex
            If Idx > 0 Then
                WrkGrd.SuspendLayout()
                WrkGrd.CurrentCell = WrkGrd.Rows(0).Cells(Idx)
                WrkGrd.FirstDisplayedScrollingColumnIndex = Idx
                For I As Integer = 0 To WrkGrd.RowCount - 1
                    WrkGrd(Idx, I).Selected = True
                Next
                WrkGrd.ResumeLayout()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Persists the splitter width and the three option boxes for MainForm_Load to restore, then
    ''' disposes TrnAct, which Accept or Cancel may already have ended.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Call GenReg.RegPutValue("TaltaZa", ObjKey, "SplCon", SplCon.Panel1.Width)
        Call GenReg.RegPutValue("TaltaZa", ObjKey, "DatOnl", DatOnl.Checked)
        Call GenReg.RegPutValue("TaltaZa", ObjKey, "PrpObj", PrpObj.Checked)
        Call GenReg.RegPutValue("TaltaZa", ObjKey, "ColObj", ColObj.Checked)
        TrnAct.Dispose()
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Works because Load sets KeyPreview, so the form sees keys before its controls.
        If e.KeyCode = Keys.Escape Then   'ESCAPE HIT
            Cancel_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Applies the theme and saved settings, opens TrnAct, lists the tables, gathers OidLst and
    ''' selects the first table, which builds the grid.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If DarkTheme(ActEdt()) = True Then
            Call GenFrm.SetDark(Me, AppSupport.AppUseBlu)
            NulCol = Color.FromArgb(80, 80, 80)
        End If

        ' The title prefix is added only when no debugger is attached.
        If Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text
        SplCon.SplitterDistance = CInt(GenReg.RegGetValue("TaltaZa", ObjKey, "SplCon", SplCon.Panel1.Width))
        DatOnl.Checked = CBool(GenReg.RegGetValue("TaltaZa", ObjKey, "DatOnl", True))
        PrpObj.Checked = CBool(GenReg.RegGetValue("TaltaZa", ObjKey, "PrpObj", False))
        ColObj.Checked = CBool(GenReg.RegGetValue("TaltaZa", ObjKey, "ColObj", False))

        ' Opened before any GetObject below, all of which run under it.
        TrnAct = ActDbs.TransactionManager.StartTransaction()
        Dim TblLst As List(Of String) = EntityData.TableList(ObjectId.Null)
        ' When no table exists, a default table name is offered so the list is not empty.
        If TblLst.Count = 0 Then TblLst.Add("XD¦ZALSANOR_XDATA")

        TblNam.Items.AddRange(TblLst.ToArray())
        If TblNam.Items.Count > 0 Then
            Dim bgn As Date = Now()
            EchoString(ActEdt(), "DS> Collecting Objects on Visible/Unlocked Layers ... ", False)
            ' DoEvents lets the message show before the loop runs.
            GenSys.DoEvents()
            Using Btr As AcadDb.BlockTableRecord = ModelSpace(ActDbs(), AcadDb.OpenMode.ForRead)
                Using Ltt As AcadDb.LayerTable = ActDbs.LayerTableId.GetObject(AcadDb.OpenMode.ForRead)
                    ' Each model-space object is cast to Entity and its layer checked; only
                    ' entities on layers that are not frozen, off or locked are kept.
                    For Each Oid As ObjectId In Btr
                        Dim Ltr As AcadDb.LayerTableRecord = CType(Oid.GetObject(AcadDb.OpenMode.ForRead), AcadDb.Entity).LayerId.GetObject(AcadDb.OpenMode.ForRead)
                        If Ltr.IsFrozen = False AndAlso Ltr.IsOff = False AndAlso Ltr.IsLocked = False Then
                            OidLst.Add(Oid)
                        End If
                    Next
                End Using
            End Using
            EchoString(ActEdt(), "DS> Collecting Objects on Visible/Unlocked Layers ... " & Now.Subtract(bgn).TotalSeconds.ToString("0.0000 Seconds"), True)
            GenSys.DoEvents()
            ' Raises TblNam_SelectedIndexChanged, which loads the grid.
            TblNam.SelectedIndex = 0
        End If
        ColTyp.Text = "String"    '(01Sep2019)
        ' Lets MainForm_KeyDown catch Escape.
        Me.KeyPreview = True    '(01Sep2019)
        IsInit = False  '(31Aug2019)
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        Call ShowHelp(ActEdt, ObjKey)
    End Sub

    ''' <summary>
    ''' Rebuilds state for the chosen table: WrkTbl from EntityData over OidLst honouring DatOnl,
    ''' read-only Name and Desc filled per entity, then FldLst, PrpDic, DatTyp and PrpLst.
    ''' </summary>
    Private Sub TblNam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TblNam.SelectedIndexChanged
        WrkTbl = EntityData.GetDataTable(TblNam.Text, OidLst, DatOnl.Checked)
        Dim NamCol As System.Data.DataColumn = Nothing
        Dim DscCol As System.Data.DataColumn = Nothing
        ' The If operator returns an existing column and calls Add only when it is missing, so a
        ' reload adds no duplicate.
        NamCol = If(WrkTbl.Columns("Name"), WrkTbl.Columns.Add("Name", GetType(String)))
        DscCol = If(WrkTbl.Columns("Desc"), WrkTbl.Columns.Add("Desc", GetType(String)))
        For Each Rw As System.Data.DataRow In WrkTbl.Rows
            ' Column 0 of each row holds the handle.
            Dim Eid As ObjectId = ObjMix2Oid(CStr(Rw.ItemArray(0)))
            Dim Eqp As GenStr.StringPair = GetNameDesc(Eid.GetObject(AcadDb.OpenMode.ForRead))
            Rw("Name") = Eqp.Item1
            Rw("Desc") = Eqp.Item2
        Next

        ' Name moves next to the handle; FldLst is filled after this so its order matches the
        ' grid.
        NamCol.ReadOnly = True : NamCol.SetOrdinal(1)
        DscCol.ReadOnly = True

        FldLst.Items.Clear()
        PrpDic.Clear()
        ' Three default properties are offered; reflected ones are added only when the rows share
        ' one DXF class.
        PrpDic.Add("Color", "Integer")
        PrpDic.Add("Layer", "String")
        PrpDic.Add("Linetype", "String")
        For Each Cid As System.Data.DataColumn In WrkTbl.Columns
            FldLst.Items.Add(Cid.ColumnName)
        Next

        ' Nothing is bound when OidLst is empty.
        If OidLst.Count > 0 Then
            WrkGrd.SuspendLayout()
            WrkGrd.DataSource = WrkTbl
            WrkGrd.AutoResizeColumns()
            WrkGrd.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            WrkGrd.ResumeLayout()

            If WrkGrd.ColumnCount > 0 Then
                WrkGrd.Columns(0).ReadOnly = True
                WrkGrd.Columns(0).Frozen = True
                WrkGrd.Columns(0).HeaderText = "HND"
                WrkGrd.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
            End If

            ' Shades the handle, Name and last columns; the last is Desc when it was just
            ' appended.
            For I As Integer = 0 To WrkGrd.RowCount - 1
                WrkGrd.Item(0, I).Style.BackColor = NulCol
                WrkGrd.Item(1, I).Style.BackColor = NulCol
                WrkGrd.Item(WrkGrd.ColumnCount - 1, I).Style.BackColor = NulCol
            Next
            WrkGrd.ResumeLayout()
            WrkGrd.Focus()    '(07Jul2016)
            RgtFrm.Text = "Data Grid Editor (" & WrkGrd.RowCount & ") Records"

            ' Distinct DXF class names of the rows, collected through GenStr.CheckAdd.
            Dim TypLst As New List(Of String)
            For I As Integer = 0 To WrkGrd.RowCount - 1
                Dim Eid As ObjectId = ObjMix2Oid(CStr(WrkGrd(HndStr, I).Value))
                GenStr.CheckAdd(TypLst, Eid.ObjectClass.DxfName)
            Next
            IsInit = True   '(31Aug2019)
            DatTyp.Items.Clear()
            For Each Typ As String In TypLst
                DatTyp.Items.Add(Typ)
            Next
            ' With one class, the public properties of the first entity in OidLst whose type lies
            ' in the System namespace are offered, stored with "System." removed, e.g.
            ' System.Double becomes "Double". Setting DatTyp.Text fires the row filter.
            If TypLst.Count = 1 Then
                Dim PrpLst As New List(Of PropertyInfo)
                Dim Eid As ObjectId = OidLst(0)
                Using Ent As AcadDb.Entity = Eid.GetObject(AcadDb.OpenMode.ForRead)
                    PrpLst = New List(Of PropertyInfo)(Ent.GetType.GetProperties)
                End Using
                If PrpLst.Count > 0 Then
                    For Each Prp As PropertyInfo In PrpLst
                        Dim Typ As String = Prp.PropertyType.ToString
                        If Typ.StartsWith("System.") = True AndAlso PrpDic.ContainsKey(Prp.Name) = False Then
                            PrpDic.Add(Prp.Name, Typ.Substring(7))
                        End If
                    Next
                End If
                DatTyp.Text = TypLst(0)
            Else
                DatTyp.Text = "*"
            End If
            IsInit = False  '(31Aug2019)
            PrpLst.Items.Clear()
            For Each Kvp As KeyValuePair(Of String, String) In PrpDic
                PrpLst.Items.Add(Kvp.Key)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A typed edit reddens the cell and tags the row with "*" in column 0, the two markers Accept
    ''' reads.
    ''' </summary>
    Private Sub WrkGrd_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles WrkGrd.CellEndEdit, WrkGrd.CellEndEdit
        WrkGrd.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Color.Red
        WrkGrd.Item(0, e.RowIndex).Tag = "*"
    End Sub

    ''' <summary>
    ''' Any move of the current cell clears FldLst's selection, including the move made by
    ''' FldLst_SelectedIndexChanged itself.
    ''' </summary>
    Private Sub WrkGrd_CurrentCellChanged(sender As Object, e As EventArgs) Handles WrkGrd.CurrentCellChanged
        FldLst.SelectedIndex = -1
    End Sub

#Region "COLUMN ADD/DELETE/RENAME"
    ''' <summary>
    ''' The name must be non-blank and absent from FldLst and WrkTbl, and WrkTbl must carry a table
    ''' name. ColTyp picks Integer, Double or String; any other text adds no DataTable column,
    ''' though the field still goes to EntityData.FieldAdd with no entity list.
    ''' </summary>
    Private Sub ColAdd_Click(sender As Object, e As EventArgs) Handles ColAdd.Click
        If GenStr.IsValid(SngNam.Text) = True Then
            If FldLst.Items.Contains(SngNam.Text) = False Then
                If GenStr.IsValid(WrkTbl.TableName) = True AndAlso WrkTbl.Columns.Contains(SngNam.Text) = False Then
                    Select Case ColTyp.Text.ToUpper()
                        Case "INTEGER" : WrkTbl.Columns.Add(SngNam.Text, GetType(Integer))
                        Case "DOUBLE" : WrkTbl.Columns.Add(SngNam.Text, GetType(Double))
                        Case "STRING" : WrkTbl.Columns.Add(SngNam.Text, GetType(String))
                    End Select
                    EntityData.FieldAdd(TblNam.Text, SngNam.Text, ColTyp.Text, "", Nothing)  '(27Jun2019)
                    FldLst.Items.Add(SngNam.Text)
                End If
            Else
                MsgBox("Column Name Already Exists !!!", MsgBoxStyle.Exclamation)
            End If
        Else
            MsgBox("Column Name is Blank !!!", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub ColDel_Click(sender As Object, e As EventArgs) Handles ColDel.Click
        ' The handle column cannot be deleted.
        If WrkGrd.ColumnCount > 0 AndAlso FldLst.SelectedIndex > -1 AndAlso FldLst.Text.ToUpper.Equals(HndStr.ToUpper) = False Then
            ' Removes the field from the entities in OidLst, then from the grid and FldLst;
            ' afterwards every row is tagged "*".
            Dim Str As String = FldLst.Text
            EntityData.FieldDelete(TblNam.Text, Str, OidLst)
            WrkGrd.Columns.Remove(Str)
            FldLst.Items.Remove(Str)
            FldLst.SelectedIndex = -1
            For I As Integer = 0 To WrkGrd.RowCount - 1
                WrkGrd.Item(0, I).Tag = "*"
            Next
        End If
    End Sub

    ''' <summary>
    ''' Renames the current cell's column, except the handle column, using WrkGrd.Text as scratch
    ''' storage for its name. The new name must be non-blank and not in FldLst; the stored field,
    ''' the list entry and the DataColumn are renamed in that order.
    ''' </summary>
    Private Sub ColRen_Click(sender As Object, e As EventArgs) Handles ColRen.Click
        If WrkGrd.CurrentCell IsNot Nothing Then
            If WrkGrd.CurrentCell.OwningColumn.Name.ToUpper.Equals(HndStr.ToUpper) = False Then
                WrkGrd.Text = WrkGrd.Columns(WrkGrd.CurrentCell.ColumnIndex).Name
                Dim Col As System.Data.DataColumn = WrkTbl.Columns(WrkGrd.Text)
                Dim Old As String = Col.ColumnName
                ' The old name is the default reply, and the reply is trimmed.
                Dim Stx As String = InputBox("Enter the new name to use for this column." & vbCrLf, Me.Text, Old).Trim()
                If GenStr.IsValid(Stx) = True AndAlso FldLst.Items.Contains(Stx) = False Then
                    EntityData.FieldRename(TblNam.Text, Old, Stx, OidLst)   '(27Jun2019)
                    FldLst.Items.Item(FldLst.FindStringExact(Old)) = Stx
                    Col.ColumnName = Stx
                    FldLst.Text = Stx
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fills columns from the properties picked in PrpLst, creating each missing column with the
    ''' type PrpDic gives; type names other than Boolean, Integer, Double and String create no
    ''' column and are skipped. Each value is read by late binding per grid row, and its cell is
    ''' reddened and its row tagged so Accept saves it.
    ''' </summary>
    Private Sub PrpAdd_Click(sender As Object, e As EventArgs) Handles PrpAdd.Click
        If PrpLst.SelectedItems.Count > 0 Then
            If GenStr.IsValid(WrkTbl.TableName) = True Then
                Dim Bgn As Date = Now
                Dim IsErr As Boolean = False
                Dim ErrLst As New List(Of String)
                EchoString(ActEdt(), "DS> Adding Column Data ... ", False)
                GenSys.DoEvents()
                For Each Str As String In PrpLst.SelectedItems
                    Dim Col As System.Data.DataColumn = Nothing
                    If WrkTbl.Columns.Contains(Str) = False Then
                        Select Case PrpDic(Str)
                            Case "Boolean" : Col = WrkTbl.Columns.Add(Str, GetType(Boolean))
                            Case "Integer" : Col = WrkTbl.Columns.Add(Str, GetType(Integer))
                            Case "Double" : Col = WrkTbl.Columns.Add(Str, GetType(Double))
                            Case "String" : Col = WrkTbl.Columns.Add(Str, GetType(String))
                        End Select
                        FldLst.Items.Add(Str)
                        ' With ColObj checked, the field is also added to the stored table for the
                        ' entities in OidLst.
                        If ColObj.Checked = True Then EntityData.FieldAdd(TblNam.Text, Str, PrpDic(Str), "", OidLst)   '(27Jun2019)
                    Else
                        Col = WrkTbl.Columns(Str)
                    End If

                    If Col IsNot Nothing Then
                        For I As Integer = 0 To WrkGrd.RowCount - 1
                            Dim Eid As ObjectId = ObjMix2Oid(CStr(WrkGrd(HndStr, I).Value))
                            Dim Ent As AcadDb.Entity = Eid.GetObject(AcadDb.OpenMode.ForRead)
                            Try
                                ' CallByName reads the property by name; a failure records the
                                ' property name once and moves on to the next row.
                                Dim Val As Object = CallByName(Ent, Str, CallType.Get)
                                ' Latitude and Longitude pass through GenDbl.ToDegrees before
                                ' display.
                                If Str.Equals("Latitude") Or Str.Equals("Longitude") = True Then
                                    Val = GenDbl.ToDegrees(CDbl(Val))
                                End If
                                WrkGrd(Col.ColumnName, I).Value = Val
                                WrkGrd(Str, I).Style.ForeColor = Color.Red
                                WrkGrd(0, I).Tag = "*"
                            Catch ex As System.Exception
                                GenStr.CheckAdd(ErrLst, Str)
                                IsErr = True
                            End Try
                        Next
                    End If
                Next
                EchoString(ActEdt(), "DS> Adding Column Data ... " & Now.Subtract(Bgn).TotalSeconds.ToString("0.0000 Seconds"), True)
                GenSys.DoEvents()
                ' Properties that failed are reported once each, sorted and comma-joined.
                If IsErr = True Then
                    EchoString(ActEdt(), "DS> Warning: One or more fields could not be obtained !!!", True)
                    ErrLst.Sort()
                    EchoString(ActEdt(), "DS> " & GenStr.Joined(ErrLst, ","), True)
                End If
            End If
        Else
            MsgBox("No Properties Selected !!!", MsgBoxStyle.Exclamation)
        End If
    End Sub

#Region "INLINE TOOLS"
    ''' <summary>
    ''' Reorders the columns on screen by name while WrkTbl's order is untouched; e.g. Handle, Name,
    ''' Desc, Area display as Area, Desc, Handle, Name.
    ''' </summary>
    Private Sub TbrAsc_Click(sender As Object, e As EventArgs) Handles TbrAsc.Click
        Dim ColLst As New List(Of String)
        For Each Col As DataGridViewColumn In WrkGrd.Columns
            ColLst.Add(Col.Name)
        Next
        ColLst.Sort()
        Dim Dex As Integer = 0
        For Each Col As String In ColLst
            WrkGrd.Columns(Col).DisplayIndex = Dex
            Dex += 1
        Next
    End Sub

    ''' <summary>
    ''' This and the other export buttons hand the grid as shown to a shared helper.
    ''' </summary>
    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        Call GenDgr.Copy(WrkGrd)
    End Sub

    ''' <summary>
    ''' Same as TbrAsc_Click with the sorted names reversed, e.g. Name, Handle, Desc, Area.
    ''' </summary>
    Private Sub TbrDes_Click(sender As Object, e As EventArgs) Handles TbrDes.Click
        Dim ColLst As New List(Of String)
        For Each Col As DataGridViewColumn In WrkGrd.Columns
            ColLst.Add(Col.Name)
        Next
        ColLst.Sort()
        ColLst.Reverse()
        Dim Dex As Integer = 0
        For Each Col As String In ColLst
            WrkGrd.Columns(Col).DisplayIndex = Dex
            Dex += 1
        Next
    End Sub

    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        Call GenDgr.SendToExcel(WrkGrd, True)
    End Sub

    Private Sub TbrPrt_Click(sender As Object, e As EventArgs) Handles TbrPrt.Click
        Call SupExtDataGrid.SendToBrowser(WrkGrd)
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        Call GenDgr.SendToFile(WrkGrd)
    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click
        Call SupExtDataGrid.SendToTable(WrkGrd)
    End Sub

    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        Call GenDgr.SendToWord(WrkGrd, True)
    End Sub

    ''' <summary>
    ''' Zooms to the current row's entity extents with 0.05 passed to ZoomWindow, hides the form,
    ''' and keeps the entity highlighted until the prompt is answered, then shows the form again.
    ''' </summary>
    Private Sub TbrZom_Click(sender As Object, e As EventArgs) Handles TbrZom.Click
        If WrkGrd.CurrentCell IsNot Nothing Then
            Dim Eid As ObjectId = ObjMix2Oid(CStr(WrkGrd.Item(HndStr, WrkGrd.CurrentCell.RowIndex).Value))
            Dim Ent As AcadDb.Entity = Eid.GetObject(AcadDb.OpenMode.ForRead)
            Dim Ext As AcadDb.Extents3d = Ent.GeometricExtents
            FormHide(ActEdt, Me, False)
            ZoomWindow(ActEdt, Ext.MinPoint, Ext.MaxPoint, 0.05F)
            Ent.Highlight()
            Dim PrmStr As New AcEd.PromptStringOptions(vbCrLf & "DS> Press ENTER to continue:")
            Dim PrmSts As AcEd.PromptResult = ActEdt.GetString(PrmStr)
            Ent.Unhighlight()
            FormShow(ActEdt, Me, False)
        End If
    End Sub
#End Region
End Class
