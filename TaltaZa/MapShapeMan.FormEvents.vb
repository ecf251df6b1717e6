' Loads a shapefile chosen on the review tab into a field list, a preview drawing and an attribute
' grid. It also saves form settings when the form closes and restores them when it loads, and
' handles the import tab's field grid, import grid and property grid. Shapefile loading runs in a
' fixed order: it reads the field definitions, builds typed columns from them, and then adds one
' overlay entry set and one data row per record. The property grid sends its name/value pairs into
' the current row of the import grid through ImportGridToMain, so an ImpGrd row must be current
' when that runs.
Imports DotNetSupp
Imports System.IO
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.IO.Path
Imports Teigha.GraphicsInterface
Imports Teigha.Colors
Imports System.Math
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Teigha.LayerManager
Imports Teigha.Windows

Partial Public Class MapShapeMan
    Inherits System.Windows.Forms.Form

#Region "Tab - Fields"

    Private Sub RevFil_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RevFil.SelectedIndexChanged
        Dim DatTab As DataTable
        Dim help As Double
        ' The start time is kept so the closing echo can report the elapsed load time, e.g. 1.5
        ' seconds prints as "1.5000 Seconds".
        Dim FilBeg As DateTime = Now
        Dim IntStr As System.Drawing.Color
        Dim BasClr As String
        Dim MidClr As String
        Dim FilNam As String
        Dim FilPat As String
        Dim DatLst As List(Of GenDataTable.DataField)
        Dim ShpFnd As List(Of String)
        Dim FldTab As DataTable
        Dim FldCnt As Integer
        Dim FilTyp As Integer
        Dim FldTyp As String
        Dim DatDic As Dictionary(Of String, String)
        Dim DatFld As GenDataTable.DataField
        Dim DatRow As DataRow
        Dim ShpFld As GenDataTable.DataField
        Dim ShpPnt As Point3d
        Dim ShpExt As Extents3d
        Dim ShpLin As List(Of List(Of Point3d))
        Dim ShpPts As List(Of Point3d)
        Dim OnePnt As Point3d
        Dim NewCol As DataColumn
        Dim LinStr As String
        Dim VtxLop As Integer
        Dim DatVal As String
        Dim RowVal As DataGridViewRow

        FilNam = RevFil.Text
        ' The file name from the combo is joined to RevDir with the .shp extension added, so the
        ' combo holds bare names.
        FilPat = RevDir & "\" & FilNam & ".shp"
        EchoString(ActEdt(), "DS> Loading [" & FilNam.ToUpper & ".SHP] ... ", False)
        GenSystem.DoEvents()

        ' Populate file with metadata
        Using ShpCon = New ShapeFile
            ShpCon.EchoCmds = False
            ShpCon.Open(FilPat)

            DatLst = ShpCon.FieldList
            ' This table only describes the fields (name, type, length, decimals), one row per
            ' field, and the RevFld grid shows it; the record values go into DatTab below.
            FldTab = New DataTable(FilNam)
            FldTab.Columns.Add("Name", GetType(String))
            FldTab.Columns.Add("Type", GetType(String))
            FldTab.Columns.Add("Len", GetType(String))
            FldTab.Columns.Add("Dec", GetType(String))

            For Each DatFld In DatLst
                DatRow = FldTab.Rows.Add()
                DatRow(0) = DatFld.FldNam
                DatRow(1) = DatFld.FldTyp
                DatRow(2) = DatFld.FldLen
                DatRow(3) = DatFld.FldDec
            Next

            RevFld.DataSource = FldTab
            RevFld.ScrollBars = ScrollBars.Vertical
            RevFld.AutoResizeColumns()

            GenPanel.ClearAll(DwgVue)
            ' The window is the file's extents widened by 2.5 units on each side, e.g. X extents
            ' 0..100 give a window from -2.5 to 102.5.
            help = 2.5
            IntStr = SystemColors.GradientActiveCaption
            ' Each string puts a leading number before the R, G and B of the system caption
            ' gradient colour.
            BasClr = "255," & IntStr.R & "," & IntStr.G & "," & IntStr.B
            MidClr = "75," & IntStr.R & "," & IntStr.G & "," & IntStr.B

            GenPanel.ClearAll(DwgVue)
            GenPanel.SetWindow(DwgVue, ShpCon.Extents.MinPoint.X - help, ShpCon.Extents.MinPoint.Y - help, ShpCon.Extents.MaxPoint.X + help, ShpCon.Extents.MaxPoint.Y + help)
            GenPanel.RedrawAll(DwgVue)

            DatTab = New DataTable(FilNam)
            ' Each DBF type code maps to a .NET column type. N or F with decimals becomes Double,
            ' e.g. N(12,3). N or F with no decimals and length above 5 becomes Long, e.g. N(10,0),
            ' otherwise Integer, e.g. N(4,0). Any other code gets no column, so its values are
            ' never copied into rows.
            For Each ShpFld In DatLst
                FldTyp = ShpFld.FldTyp
                If FldTyp = "C" Then
                    DatTab.Columns.Add(ShpFld.FldNam, GetType(String))
                    ' MaxLength makes the DataTable reject character values longer than the
                    ' declared field length.
                    DatTab.Columns(ShpFld.FldNam).MaxLength = ShpFld.FldLen
                ElseIf FldTyp = "D" Then
                    DatTab.Columns.Add(ShpFld.FldNam, GetType(Date))
                ElseIf FldTyp = "L" Then
                    DatTab.Columns.Add(ShpFld.FldNam, GetType(Boolean))
                ElseIf FldTyp = "N" OrElse FldTyp = "F" Then
                    If ShpFld.FldDec > 0 Then
                        DatTab.Columns.Add(ShpFld.FldNam, GetType(Double))
                    ElseIf ShpFld.FldLen > 5 Then
                        DatTab.Columns.Add(ShpFld.FldNam, GetType(Long))
                    Else
                        DatTab.Columns.Add(ShpFld.FldNam, GetType(Integer))
                    End If
                End If
            Next

            ' RevExt is rebuilt from scratch. Point records add one zero-size extent each, and
            ' line or polygon records add one only when they have at least one part.
            RevExt.Clear()
            FldCnt = CInt(ShpCon.Count)
            FilTyp = ShpCon.FileType

            ' Each pass draws one record's geometry and then adds its attribute row, so DatTab row
            ' N holds record N. Records of other shape types are not drawn but still get a row.
            For VtxLop = 0 To FldCnt - 1
                Select Case ShpCon.FileType
                    Case ShapeSupport.ShapeType.Point, ShapeSupport.ShapeType.PointZ
                        ShpPnt = ShpCon.ReadPoint(VtxLop)
                        ' A style entry comes before the shape entries it applies to. A point gets
                        ' a circle and then a text label sized by RevSiz, and the label shows the
                        ' 1-based record number, so record 0 is labelled "1".
                        GenPanel.AddOverlay(DwgVue, "S|255|255|0|0|0")
                        GenPanel.AddOverlay(DwgVue, "C|" & ShpPnt.X & "|" & ShpPnt.Y & "|2")
                        GenPanel.AddOverlay(DwgVue, "S|255|255|255|255|0")
                        GenPanel.AddOverlay(DwgVue, "A|" & ShpPnt.X & "|" & ShpPnt.Y & "|" & RevSiz.Text & "|" & (VtxLop + 1).ToString)
                        RevExt.Add(New Extents2d(ShpPnt.X, ShpPnt.Y, ShpPnt.X, ShpPnt.Y))

                    Case ShapeSupport.ShapeType.Polyline, ShapeSupport.ShapeType.Polygon, ShapeSupport.ShapeType.PolylineZ, ShapeSupport.ShapeType.PolygonZ
                        ShpExt = New Extents3d
                        GenPanel.AddOverlay(DwgVue, "S|255|45|174|242|0")
                        ' ReadPoints returns one point list per part, so a multi-part record draws
                        ' one overlay per part.
                        ShpLin = ShpCon.ReadPoints(VtxLop)

                        If ShpLin.Count > 0 Then
                            For Each ShpPts In ShpLin
                                If ShpPts.Count = 2 Then
                                    ' A part with exactly two vertices goes out as a single line
                                    ' entry "L|x0|y0|x1|y1" instead of a polyline.
                                    GenPanel.AddOverlay(DwgVue, "L|" & ShpPts(0).X & "|" & ShpPts(0).Y & "|" & ShpPts(1).X & "|" & ShpPts(1).Y)
                                Else
                                    LinStr = "P|"
                                    For VtxPos As Integer = 0 To ShpPts.Count - 1
                                        ' Vertices are joined as "P|x0,y0|x1,y1|x2,y2", with each
                                        ' coordinate passed through GenDouble.RoundTo with 3. The
                                        ' separator is left off after the last vertex.
                                        LinStr = LinStr & GenDouble.RoundTo(ShpPts(VtxPos).X, 3) & "," & GenDouble.RoundTo(ShpPts(VtxPos).Y, 3)
                                        LinStr = LinStr & IIf(VtxPos < ShpPts.Count - 1, "|", "")
                                    Next

                                    GenPanel.AddOverlay(DwgVue, LinStr)
                                End If

                                For Each OnePnt In ShpPts
                                    ' Every vertex of every part widens one Extents3d, so RevExt
                                    ' gets a single box per record covering all its parts.
                                    ShpExt.AddPoint(OnePnt)
                                Next
                            Next

                            RevExt.Add(SupExtExtents3d.To2D(ShpExt))
                        End If
                End Select


                ' Load field values
                DatDic = ShpCon.ReadData(VtxLop)
                DatRow = DatTab.Rows.Add()

                ' Values are looked up by column name, so each DatTab column name must be a key in
                ' the record's dictionary. Values that fail IsValid are not assigned and leave the
                ' cell at its default.
                For Each NewCol In DatTab.Columns
                    If IsValid(DatDic(NewCol.ColumnName)) Then
                        ' A column added as Date has DataType System.DateTime, so it is matched
                        ' here by the name "DateTime".
                        If NewCol.DataType.Name = "Boolean" Then
                            DatRow(NewCol.ColumnName) = ToBoolean(DatDic(NewCol.ColumnName))
                        ElseIf NewCol.DataType.Name = "DateTime" Then
                            DatVal = DatDic(NewCol.ColumnName)
                            DatRow(NewCol.ColumnName) = DateFromString(DatVal)
                        Else
                            DatRow(NewCol.ColumnName) = DatDic(NewCol.ColumnName)
                        End If
                    End If
                Next
            Next

            GenPanel.RedrawAll(DwgVue)
            ' IsInit is raised while the grid is rebound and renumbered, and cleared only after
            ' the current cell is reset.
            IsInit = True
            RevGrd.SuspendLayout()
            RevGrd.DataSource = DatTab
            RevGrd.AutoResizeColumns()
            RevGrd.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            RevGrd.EnableHeadersVisualStyles = False

            For Each RowVal In RevGrd.Rows
                ' Header and Tag hold the 0-based load position, so row header 0 matches the point
                ' labelled "1" in the drawing.
                RowVal.HeaderCell.Value = RowVal.Index
                RowVal.Tag = RowVal.Index
            Next

            RevGrd.ResumeLayout()
            RevGrd.CurrentCell = Nothing
            IsInit = False
            GenSystem.DoEvents()

            ' Errors collected by the reader during the load are echoed after the grid is filled:
            ' a header with the file name, then each message indented by two spaces.
            ShpFnd = ShpCon.ErrorList
            If ShpFnd.Count <> 0 Then
                EchoString(ActEdt(), "DS> Errors: " & GetFileNameWithoutExtension(FilPat), True)

                For Each LinStr In ShpFnd
                    EchoString(ActEdt(), "  " & LinStr, True)
                Next
            End If
        End Using

        EchoString(ActEdt(), "DS> Loading [" & FilNam.ToUpper & ".SHP] ... " & Now.Subtract(FilBeg).TotalSeconds.ToString("0.0000 Seconds"), True)
        GenSystem.DoEvents()
    End Sub

#End Region

#Region "Tab - Main Form"

    ''' <summary>
    ''' Values are stored under "TaltaZa" per ObjKey. MainForm_Load reads them back by key name, so
    ''' a name must match on both sides to round-trip.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ImpFol", ImpFol.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ImpHyp", ImpHyp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ImpGrp", ImpGrp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ImpUpd", ImpUpd.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ExpChd", ExpChd.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ExpChp", ExpChp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ExpChl", ExpChl.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ExpNam", ExpNam.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ExpNum", ExpNum.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LabSiz", RevSiz.Text)
        ' Splitter positions are stored as Panel1 heights. MainForm_Load writes them back as
        ' SplitterDistance and uses the current height when no value is stored.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "RevHor", RevHor.Panel1.Height)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "RevVer", RevVer.Panel1.Height)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ZomBuf", RevZom.Text)
        ' The tab is stored by its name, and MainForm_Load selects it through TabPages(name).
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TabPag", TabCon.SelectedTab.Name)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TrnSmt", TrnSmt)
    End Sub
    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Pressing Escape closes the form, and MainForm_Load sets KeyPreview so this also happens
        ' when a child control has focus.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim TabNam As String

        If DarkTheme(ActEdt()) Then
            GenForms.SetDark(Me, AppSupport.AppUseBlu)
        End If

        ' The "TaltaZa " prefix is added to the caption only when no debugger is attached.
        If Not Debugger.IsAttached Then
            Text = "TaltaZa " & Text
        End If

        DrwCol.Items.AddRange(ImportDrawCodes.ToArray)
        ' Every checkbox defaults to checked when no value has been stored yet.
        ImpHyp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ImpHyp", True))
        ImpGrp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ImpGrp", True))
        ImpUpd.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ImpUpd", True))
        ExpChd.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ExpChd", True))
        ExpChp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ExpChp", True))
        ExpChl.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ExpChl", True))
        ExpNam.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ExpNam", True))
        ExpNum.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ExpNum", True))
        RevSiz.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "LabSiz", "8"))
        RevHor.SplitterDistance = CInt(GenRegistry.RegGetValue("TaltaZa", ObjKey, "RevHor", RevHor.Panel1.Height))
        RevVer.SplitterDistance = CInt(GenRegistry.RegGetValue("TaltaZa", ObjKey, "RevVer", RevVer.Panel1.Height))
        RevZom.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ZomBuf", "50.0"))
        DwgFol.Text = SupExtEditor.DwgPath(ActEdt())
        ' The Import and Export folder names are added straight onto DwgPath, so that path must
        ' end with a separator, e.g. "C:\Jobs\" gives "C:\Jobs\Import".
        ImpFol.Text = DwgFol.Text & "Import"
        ExpFol.Text = DwgFol.Text & "Export"
        TabNam = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TabPag", "TabImp"))
        TabCon.SelectTab(TabCon.TabPages(TabNam))
        ' The settings file path defaults to Settings.smt in the drawing folder. The transfer grid
        ' is filled from it only if the file exists.
        TrnSmt = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TrnSmt", DwgFol.Text & "Settings.smt"))
        ' Called directly so that the preview is redrawn at load when the review tab is the one
        ' restored.
        MainForm_Resize(Nothing, Nothing)

        If File.Exists(TrnSmt) Then
            GenDataGrid.FileLoad(TrnGrd, "", TrnSmt)
        End If

        KeyPreview = True
        GenPanel.ClearAll(DwgVue)

        TabCon.Focus()
        IsInit = False
    End Sub

#Region "Normal"
    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize, Me.Shown
        ' Only the review tab shows the preview panel, so resizing on other tabs skips the redraw.
        If TabCon.SelectedTab.Name = "TabRev" Then
            GenPanel.RedrawAll(DwgVue)
        End If
    End Sub

#End Region

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        SupExtEditor.ShowHelp(ActEdt(), ObjKey)
    End Sub

#Region "Tab Control"

    Private Sub TabCon_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabCon.SelectedIndexChanged
        If TabCon.SelectedTab.Name = "TabRev" Then
            ' The folder frame is hidden on the review tab and shown on every other tab.
            FolFrm.Visible = False
        Else
            FolFrm.Visible = True
        End If
    End Sub

#End Region

#End Region

#Region "Tab Import - Field Data"

#Region "Field Grid"

    Private Sub FldAll_Click(sender As Object, e As EventArgs) Handles FldAll.Click
        For VtxPos As Integer = 0 To FldGrd.RowCount - 1
            FldGrd.Item(0, VtxPos).Value = True
        Next
    End Sub
    Private Sub FldGrd_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles FldGrd.CurrentCellDirtyStateChanged
        If FldGrd.IsCurrentCellDirty Then
            ' A checkbox edit normally stays uncommitted until the cell loses focus. Committing on
            ' the dirty event stores the tick at once, after which the import grid is refreshed.
            If FldGrd.Columns.Item(FldGrd.CurrentCell.ColumnIndex).CellType.Equals(GetType(DataGridViewCheckBoxCell)) Then
                FldGrd.CommitEdit(DataGridViewDataErrorContexts.Commit)
                ImpGrd.Refresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Flips each row's checkbox in column 0 based on its current value.
    ''' </summary>
    Private Sub FldInv_Click(sender As Object, e As EventArgs) Handles FldInv.Click
        For VtxPos As Integer = 0 To FldGrd.RowCount - 1
            FldGrd.Item(0, VtxPos).Value = Not (FldGrd.Item(0, VtxPos).Value)
        Next
    End Sub
    Private Sub FldNon_Click(sender As Object, e As EventArgs) Handles FldNon.Click
        For VtxPos As Integer = 0 To FldGrd.RowCount - 1
            FldGrd.Item(0, VtxPos).Value = False
        Next
    End Sub

    ''' <summary>
    ''' Replaces each "[key]" tag in the text with that key's value from the record, e.g.
    ''' "[NAME]-[NO]" with NAME=A and NO=5 gives "A-5". Tags with no matching key are left in place,
    ''' and matching is case-sensitive.
    ''' </summary>
    Private Function FieldParse(ByVal FldTxt As String, ByVal DatDic As Dictionary(Of String, String)) As String
        Dim OutTxt As String
        Dim TagTxt As String
        OutTxt = FldTxt

        For Each RowDic As KeyValuePair(Of String, String) In DatDic
            TagTxt = "[" & RowDic.Key & "]"

            If OutTxt.Contains(TagTxt) Then
                OutTxt = OutTxt.Replace(TagTxt, RowDic.Value)
            End If
        Next

        Return OutTxt
    End Function

#End Region

#Region "Import Grid"

    Private Sub ImpExl_Click(sender As Object, e As EventArgs) Handles ImpExl.Click
        GenDataGrid.SendToExcel(ImpGrd, True)
    End Sub
    Private Sub ImpGrd_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles ImpGrd.CurrentCellDirtyStateChanged
        If ImpGrd.IsCurrentCellDirty Then
            ' Unlike FldGrd, this grid commits every dirty cell at once, whatever its cell type.
            ImpGrd.CommitEdit(DataGridViewDataErrorContexts.Commit)
            ImpGrd.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Handling DataError stops the DataGridView from showing its default error dialog for bad cell
    ''' values.
    ''' </summary>
    Private Sub ImpGrd_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles ImpGrd.DataError
    End Sub
    Private Sub ImpLod_Click(sender As Object, e As EventArgs) Handles ImpImp.Click
        Using DlgLod = New OpenFileDialog
            DlgLod.Filter = "Shapefile Import Settings (*.smi)|*.smi"
            DlgLod.Title = "Select Load File"
            If DlgLod.ShowDialog = System.Windows.Forms.DialogResult.OK Then ImportLoadSet(DlgLod.FileName)
        End Using
    End Sub
    Private Sub ImpPrt_Click(sender As Object, e As EventArgs) Handles ImpPrt.Click
        SupExtDataGrid.SendToBrowser(ImpGrd)
    End Sub
    Private Sub ImpSav_Click(sender As Object, e As EventArgs) Handles ImpExp.Click
        Using DlgSav = New SaveFileDialog
            DlgSav.Filter = "Shapefile Import Settings (*.smi)|*.smi"
            DlgSav.Title = "Specify Save File"
            If DlgSav.ShowDialog = System.Windows.Forms.DialogResult.OK Then ImportSaveSet(DlgSav.FileName)
        End Using
    End Sub
    Private Sub ImpSel_Click(sender As Object, e As EventArgs) Handles ImpSel.Click
        Dim ImpDir As DialogResult

        Using DlgImp = New FolderBrowserDialog
            DlgImp.Description = "Select Folder"
            DlgImp.ShowNewFolderButton = False
            DlgImp.RootFolder = Environment.SpecialFolder.MyComputer
            ' The dialog starts in the active drawing's folder, and its description shows that
            ' starting path.
            DlgImp.SelectedPath = SupExtEditor.DwgPath(ActEdt())
            DlgImp.Description = DlgImp.SelectedPath
            ImpDir = DlgImp.ShowDialog(Me)
            If ImpDir = DialogResult.OK Then ImpFol.Text = DlgImp.SelectedPath
        End Using
    End Sub
    Private Sub ImpTbl_Click(sender As Object, e As EventArgs) Handles ImpTbl.Click
        SupExtDataGrid.SendToTable(ImpGrd)
    End Sub
    Private Sub ImpWrd_Click(sender As Object, e As EventArgs) Handles ImpWrd.Click
        GenDataGrid.SendToWord(ImpGrd, True)
    End Sub

#End Region

#End Region

#Region "Tab Import - Drawing Data"

#Region "Property Grid"

    Private Sub PrpAdd_Click(sender As Object, e As EventArgs) Handles PrpAdd.Click
        ' Both the name and the value must pass IsValid, otherwise nothing changes.
        If Not IsValid(PrpNam.Text) OrElse Not IsValid(PrpVal.Text) Then Exit Sub

        ' With a current cell, that row's name and value are overwritten; with none, a new row is
        ' appended. The current cell is then cleared so the next add appends.
        If PrpGrd.CurrentCell IsNot Nothing Then
            PrpGrd.Item(0, PrpGrd.CurrentCell.RowIndex).Value = PrpNam.Text
            PrpGrd.Item(1, PrpGrd.CurrentCell.RowIndex).Value = PrpVal.Text
        Else
            PrpGrd.Rows.Add(PrpNam.Text, PrpVal.Text)
        End If

        PrpGrd.CurrentCell = Nothing
        ' Every change to the property grid is pushed to the import grid's current row right away.
        ImportGridToMain()
        PrpNam.SelectedIndex = -1
        PrpVal.SelectedIndex = -1
    End Sub
    Private Sub PrpDel_Click(sender As Object, e As EventArgs) Handles PrpDel.Click
        ' Deletion needs exactly one selected row.
        If PrpGrd.SelectedRows.Count <> 1 Then Exit Sub
        GenDataGrid.RowDelete(PrpGrd)
        ImportGridToMain()
    End Sub
    Private Sub PrpGrd_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles PrpGrd.DataError
    End Sub
    Private Sub PrpGrd_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles PrpGrd.CurrentCellDirtyStateChanged

        If PrpGrd.IsCurrentCellDirty Then
            PrpGrd.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

    End Sub
    Private Sub PrpUpd_Click(sender As Object, e As EventArgs) Handles PrpUpd.Click
        ImportGridToMain()
    End Sub

#End Region

    Private Function ImportDrawCodes() As List(Of String)
        ' This local list has the same name as the DrwCol combo, so inside this function DrwCol
        ' refers to the list. MainForm_Load loads these seven names into the combo.
        Dim DrwCol As New List(Of String)
        DrwCol.AddRange(New String() {"CogoPoint", "MultiLine", "Parcel", "Point", "Polyline2d", "Polyline3d", "Spline"})
        Return DrwCol
    End Function
    Private Sub ImportGridToMain()
        Dim PrpKey As String
        Dim PrpVal As String
        Dim SqlStr As String

        SqlStr = ""

        ' Colons are removed from both names and values so that each line has exactly one colon
        ' separator, e.g. rows (Layer, Roads) and (Style:A, Main) give "Layer:Roads" and
        ' "StyleA:Main" on separate lines.
        For VtxPos As Integer = 0 To PrpGrd.RowCount - 1
            PrpKey = PrpGrd.Item(0, VtxPos).Value.ToString.Replace(":", "")
            PrpVal = PrpGrd.Item(1, VtxPos).Value.ToString.Replace(":", "")
            SqlStr = SqlStr & IIf(IsValid(SqlStr), Environment.NewLine, "")
            SqlStr = SqlStr & PrpKey & ":" & PrpVal
        Next

        ' The joined text goes into the PrpCol cell of the import grid row that holds the current
        ' cell.
        ImpGrd.Item(PrpCol.Index, ImpGrd.CurrentCell.RowIndex).Value = SqlStr
    End Sub

#End Region

End Class
