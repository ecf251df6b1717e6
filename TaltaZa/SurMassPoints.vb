' A BricsCAD dialog that gathers survey points from cloud, grid and TIN files and filters them. It
' can output the result as drawn points, a triangulated surface, a grid surface or an exported
' file. The form events collect settings, which are restored from and saved to the registry under
' ObjKey, along with drawing selections for the boundary, break lines and distance polylines, all
' held in the fields below. PrcTog starts DoProcess, which streams every point into a temporary
' binary work file. Each checked Filter routine then replaces that file and its record count
' through ByRef arguments, and the survivors are read back for output. Stopping works only through
' the PrcAct flag, which is polled between steps and inside the read loops.
#Region "Imports"

Imports System.IO
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

#End Region

Partial Public Class SurMassPoints

#Region "Declarations"

    ''' <summary>
    ''' Output option that GridSupport.GrdOutputOption derives from the chosen export file name; it
    ''' is passed to TinFile.Export when a TIN file is written.
    ''' </summary>
    Private FilOpt As Short = 0S
    ''' <summary>
    ''' Last progress percentage shown on CurPro. DoProcess resets it to 0 before each source file
    ''' so that UpdatePerc redraws only when the value changes.
    ''' </summary>
    Private LstPer As Short = 0S
    ''' <summary>
    ''' Coordinate system code of the drawing, read at load. When it is not valid, no source points
    ''' are transformed and the CrdSys column is hidden.
    ''' </summary>
    Private DwgCod As String = ""
    ''' <summary>
    ''' True until MainForm_Load has finished restoring the controls.
    ''' </summary>
    Private IsInit As Boolean = True
    ''' <summary>
    ''' Run flag. PrcTog sets it before DoProcess and clears it on Stop, and DoProcess checks it
    ''' between files, between filters and per LAS point.
    ''' </summary>
    Private PrcAct As Boolean = False
    ''' <summary>
    ''' Extents of the selected boundary entity, passed together with BndPts to ExtMath.PntInPoly in
    ''' FilterBoundary.
    ''' </summary>
    Private BndExt As New Extents3d
    ''' <summary>
    ''' Vertices sampled from the boundary entity. An empty list blocks the start of a run while the
    ''' boundary filter is checked.
    ''' </summary>
    Private BndPts As New List(Of Point3d)
    ''' <summary>
    ''' Registry subkey for every stored setting and also the help topic passed to ShowHelp.
    ''' </summary>
    Private ObjKey As String = "SurMasPts"
    ''' <summary>
    ''' Export type of ExtFil as returned by ComSupport.ExportType. DoProcess compares it with
    ''' "CLD", "GRD" and "TIN" to choose the file writer and decide whether triangulation is needed.
    ''' </summary>
    Private OutFmt As String = ""
    ''' <summary>
    ''' Old-style polylines picked as break lines. They are added to the TIN only when a TIN is
    ''' drawn or a TIN file is written.
    ''' </summary>
    Private BrkLst As New List(Of ObjectId)
    ''' <summary>
    ''' Lightweight polylines picked for the distance filter. While this list holds any ids,
    ''' FilterDistance uses each polyline's thickness as a local distance instead of the grid or
    ''' last-point method.
    ''' </summary>
    Private ThkLst As New List(Of ObjectId)

#End Region

#Region "Form Events"

    ''' <summary>
    ''' The boundary prompt, the Select button and the segment value are usable only while the
    ''' boundary filter is checked.
    ''' </summary>
    Private Sub BndApp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BndApp.CheckedChanged
        BndLbl.Enabled = BndApp.Checked
        BndSel.Enabled = BndApp.Checked
        IntLb1.Enabled = BndApp.Checked
        BndSeg.Enabled = BndApp.Checked
    End Sub

    Private Sub BndSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BndSel.Click

        Dim Select1 As PromptEntityResult
        Dim Select2 As PromptEntityOptions

        ' The form is hidden so the user can pick in the drawing. FormShow at the end runs
        ' whatever the prompt returns, so the dialog always comes back.
        FormHide(ActEdt, Me, False)
        EchoString(ActEdt, "DS> Select a closed Circle, Mline, Polyline or Spline object ...", True)

        Select2 = New PromptEntityOptions(vbLf & "DS> Select Boundary: ")
        Select2.SetRejectMessage(vbLf & "DS> Selection Error !!!")
        ' The True argument asks for an exact class match, so only these six entity types pass the
        ' pick.
        Select2.AddAllowedClass(GetType(Circle), True)
        Select2.AddAllowedClass(GetType(Mline), True)
        Select2.AddAllowedClass(GetType(Polyline), True)
        Select2.AddAllowedClass(GetType(Polyline2d), True)
        Select2.AddAllowedClass(GetType(Polyline3d), True)
        Select2.AddAllowedClass(GetType(Spline), True)
        Select1 = ActEdt.GetEntity(Select2)

        ' On cancel the previous boundary points and extents stay in place.
        If Select1.Status = PromptStatus.OK Then
            Using Trans1 As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim WrkEnt As Entity = Select1.ObjectId.GetObject(OpenMode.ForWrite)
                ' The boundary is flattened into points using the BndSeg value as the segment
                ' parameter. The same parameter class is built with -1.0 elsewhere in this class
                ' for break lines and distance polylines.
                BndPts = SupExtEntity.Points(WrkEnt, New PointParms(GenStrings.ToDouble(BndSeg.Text)))
                BndExt = WrkEnt.GeometricExtents
                ' An entity that yields no points leaves BndPts empty, and PrcTog then refuses to
                ' start while the boundary filter is checked.
                If BndPts.Count = 0 Then
                    MsgBox("Invalid Selection, Boundary Inactive", MsgBoxStyle.Exclamation, Text)
                End If
            End Using
        End If
        FormShow(ActEdt, Me, False)

    End Sub

    ''' <summary>
    ''' Column 0 of ClaGrd is the keep check box for each of the 256 classification rows.
    ''' </summary>
    Private Sub ClaAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClaAll.Click
        For WrkInd As Integer = 0 To ClaGrd.RowCount - 1
            ClaGrd(0, WrkInd).Value = True
        Next
    End Sub

    ''' <summary>
    ''' A DataGridView check box keeps its new value uncommitted until the cell loses focus.
    ''' Committing at once makes each click visible to the bulk buttons, to ClassGridSave and to
    ''' DoProcess, which all read column 0.
    ''' </summary>
    Private Sub ClaGrd_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClaGrd.CurrentCellDirtyStateChanged
        If (ClaGrd.IsCurrentCellDirty) Then
            If ClaGrd.Columns(ClaGrd.CurrentCell.ColumnIndex).CellType.Equals(GetType(DataGridViewCheckBoxCell)) Then
                ClaGrd.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each check box flips. Not is applied to the cell's Object value, so it relies on every row
    ''' holding a Boolean, as ClassGridInit and ClaRes store.
    ''' </summary>
    Private Sub ClaInv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClaInv.Click
        For WrkInd As Integer = 0 To ClaGrd.RowCount - 1
            ClaGrd(0, WrkInd).Value = Not ClaGrd(0, WrkInd).Value
        Next
    End Sub

    Private Sub ClaNon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClaNon.Click
        For WrkInd As Integer = 0 To ClaGrd.RowCount - 1
            ClaGrd(0, WrkInd).Value = False
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the 256 rows from the built-in defaults and ignores stored registry values. Only
    ''' class 2 comes back checked.
    ''' </summary>
    Private Sub ClaRes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClaRes.Click

        Dim CurLay As String
        Dim CurOff As Boolean
        Dim CurCol As String
        Dim CurNam As String

        ClaGrd.Rows.Clear()
        For CurInd As Integer = 0 To 255
            CurNam = ClassGridName(CurInd)
            CurOff = CBool(IIf(CurInd = 2, True, False))
            CurLay = ClassGridLayer(CurInd)
            CurCol = ClassGridColor(CurInd).ToString
            ClaGrd.Rows.Add(CurOff, CurInd.ToString & " " & CurNam, CurLay, CurCol)
        Next
        ' Clearing the current cell leaves no row highlighted after the rebuild.
        ClaGrd.CurrentCell = Nothing

    End Sub

    ''' <summary>
    ''' The tolerance, the distance polylines button, the relation and the 2D/3D mode are usable
    ''' only with the distance filter checked.
    ''' </summary>
    Private Sub DisApp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisApp.CheckedChanged
        DisLb1.Enabled = DisApp.Checked
        DisTol.Enabled = DisApp.Checked
        DisBds.Enabled = DisApp.Checked
        DisLb2.Enabled = DisApp.Checked
        DisRel.Enabled = DisApp.Checked
        DisMod.Enabled = DisApp.Checked
    End Sub

    ''' <summary>
    ''' Only LWPOLYLINE entities pass the filter. A successful pick replaces ThkLst, a cancel keeps
    ''' the earlier list, and nothing in this class empties it again.
    ''' </summary>
    Private Sub DisBds_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisBds.Click

        Dim Select1 As PromptSelectionResult
        Dim TypVal As List(Of TypedValue)
        Dim Select2 As SelectionFilter

        FormHide(ActEdt, Me, False)
        TypVal = New List(Of TypedValue)
        TypVal.Add(New TypedValue(DxfCode.Start, "LWPOLYLINE"))
        Select2 = New SelectionFilter(TypVal.ToArray)
        Select1 = ActEdt.GetSelection(Select2)
        If Select1.Status = PromptStatus.OK Then
            ThkLst = New List(Of ObjectId)(Select1.Value.GetObjectIds)
        End If
        FormShow(ActEdt, Me, False)

    End Sub

    Private Sub ElvApp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElvApp.CheckedChanged
        MinLbl.Enabled = ElvApp.Checked
        ElvMin.Enabled = ElvApp.Checked
        MaxLbl.Enabled = ElvApp.Checked
        ElvMax.Enabled = ElvApp.Checked
    End Sub

    ''' <summary>
    ''' Picks the export file. Cloud, grid and TIN export filters are merged and sorted into one
    ''' dialog filter list.
    ''' </summary>
    Private Sub ExtSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExtSel.Click

        Dim SrcFnm As String
        Dim SrcPth As String
        Dim WrkFnd As Boolean
        Dim WrkFil As String
        Dim WrkLst As New List(Of String)
        Dim WrkRow As Integer

        WrkLst.AddRange(CloudSupport.CldExportFilters.ToArray) 'Cloud
        WrkLst.AddRange(GridSupport.GrdExportFilters.ToArray) 'Grid
        WrkLst.AddRange(TinSupport.TinExportFilters.ToArray) 'Tin
        WrkLst.Sort()
        Using SaveFD As New SaveFileDialog
            SaveFD.Filter = GenSystem.ExtFilters(WrkLst)
            SaveFD.Title = "Specify Output File"
            If SaveFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                WrkFnd = False
                ' The chosen name is compared, ignoring case, with every listed source path joined
                ' as path and file name. For example, C:\Data\a.tin would match the row with path
                ' C:\Data and name a.tin.
                For WrkRow = 0 To PrcGrd.RowCount - 1
                    SrcPth = PrcGrd.Item("PthNam", WrkRow).Value.ToString.ToUpper
                    SrcFnm = PrcGrd.Item("FilNam", WrkRow).Value.ToString.ToUpper
                    WrkFil = SrcPth & "\" & SrcFnm
                    If WrkFil = SaveFD.FileName.ToUpper Then
                        WrkFnd = True
                        Exit For
                    End If
                Next
                If Not WrkFnd Then
                    ExtFil.Text = SaveFD.FileName
                    ' The output option and format are derived from the file name. The grid cell
                    ' size is only useful for a GRD export.
                    FilOpt = CShort(GridSupport.GrdOutputOption(SaveFD.FileName))
                    OutFmt = ComSupport.ExportType(ExtFil.Text)
                    GrdSiz.Enabled = CBool(IIf(OutFmt = "GRD", True, False))
                Else
                    MsgBox("The designated File is one of the source files " & _
                           "in the list at top!" & vbCrLf & "This file selection " & _
                           "was ignored, please try again.", MsgBoxStyle.Critical)
                    ' A rejected name clears ExtFil, so PrcTog later reports a missing output file
                    ' if file output is checked.
                    ExtFil.Text = ""
                End If
            End If
        End Using

    End Sub

    Private Sub FacApp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FacApp.CheckedChanged
        AppLbl.Enabled = FacApp.Checked
        FacOpt.Enabled = FacApp.Checked
        ValLbl.Enabled = FacApp.Checked
        FacVal.Enabled = FacApp.Checked
    End Sub

    Private Sub IntApp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntApp.CheckedChanged
        IntLb2.Enabled = IntApp.Checked
        IntVal.Enabled = IntApp.Checked
        TolLbl.Enabled = IntApp.Checked
        IntTol.Enabled = IntApp.Checked
    End Sub

    ''' <summary>
    ''' Saves each option under the same value names that MainForm_Load reads, then saves the class
    ''' grid, so the next session opens with the same settings.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        GenRegistry.RegPutValue("TaltaZa", ObjKey, "BndApp", BndApp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "BndSeg", BndSeg.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DisApp", DisApp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DisTol", DisTol.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DisRel", DisRel.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DisMod", DisMod.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ElvApp", ElvApp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ElvMin", ElvMin.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ElvMax", ElvMax.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdSiz", GrdSiz.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntApp", IntApp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntTol", IntTol.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FacApp", FacApp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FacOpt", FacOpt.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FacVal", FacVal.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OutFil", OutFil.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OutGrd", OutGrd.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OutPts", OutPts.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OutTin", OutTin.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PntLay", PntLay.Text)

        ClassGridSave()

    End Sub

    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Applies the dark style when the editor reports a dark theme.
        If DarkTheme(ActEdt) Then GenForms.SetDark(CType(Me, Control), AppUseBlu) 'Set Style
        If Not Debugger.IsAttached Then Text = "TaltaZa " & Text

        ' Each setting falls back to the given default when no registry value exists yet. For
        ' example, the elevation range defaults to -9999 to 32767 and the grid size to 10.
        BndApp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "BndApp", False))
        BndSeg.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "BndSeg", -1.0#))
        DisApp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "DisApp", False))
        DisTol.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "DisTol", 2.0#))
        DisRel.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "DisRel", "Any"))
        DisMod.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "DisMod", "2D"))
        ElvApp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ElvApp", False))
        ElvMin.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ElvMin", -9999.0#))
        ElvMax.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ElvMax", 32767.0#))
        GrdSiz.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "GrdSiz", 10.0#))
        IntApp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IntApp", False))
        IntVal.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IntVal", 0.25#))
        IntTol.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IntTol", 0.015#))
        FacApp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "FacApp", False))
        FacOpt.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "FacOpt", "None"))
        FacVal.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "FacVal", 1.0#))
        OutFil.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "OutFil", False))
        OutGrd.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "OutGrd", False))
        OutPts.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "OutPts", False))
        OutTin.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "OutTin", True))
        PntLay.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PntLay", "POINTS"))

        ' Setting Checked to the value a box already has raises no CheckedChanged event, so each
        ' handler is called directly to bring the dependent controls in line with the restored
        ' state.
        BndApp_CheckedChanged(Nothing, Nothing)
        DisApp_CheckedChanged(Nothing, Nothing)
        ElvApp_CheckedChanged(Nothing, Nothing)
        FacApp_CheckedChanged(Nothing, Nothing)
        IntApp_CheckedChanged(Nothing, Nothing)

        'Coordinate System
        Using Trans1 As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The drawing's coordinate system code is read inside a transaction. When it exists,
            ' its description is appended to the title. Otherwise, per-file systems cannot be
            ' assigned or used.
            DwgCod = Project.DwgCodeGet
            If DwgCod.IsValid Then
                Dim DatRec As Project.PrjDatRec = Project.SystemDetails(DwgCod)
                Text = Text & " - " & Project.DisplayDescription(DatRec)
            Else
                PrcGrd.Columns.Item("CrdSys").Visible = False
                TbrSys.Enabled = False
            End If
            Trans1.Commit()
        End Using

        ' Output controls are enabled to match the restored output check boxes.
        OutMth_CheckedChanged(Nothing, Nothing)

        ' The TIN and grid names default to a date-time key, so each session suggests a fresh
        ' name.
        TinNam.Text = GenDateTime.DateTimeKey(Nothing)
        GrdNam.Text = TinNam.Text
        StaLab.Text = "Ready"
        ' The class grid must be filled with its 256 rows here, because DoProcess, OutputPoints
        ' and ClassGridSave index it by class number 0 to 255.
        ClassGridInit()
        KeyPreview = True
        IsInit = False

    End Sub

    ''' <summary>
    ''' After the form appears, groups whose names match DSMT* are turned into source rows. A
    ''' group's description holds a file reference that is resolved against the drawing's path.
    ''' </summary>
    Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim WrkCrd As String
        Dim WrkCod As String
        Dim WrkFil As String
        Dim WrkStr As String
        Dim WrkGrp As Group
        Dim WrkLst As List(Of String)
        Dim WrkDct As Dictionary(Of String, String)
        Dim WrkPts As List(Of ObjectId)
        Dim WrkPid As ObjectId
        Dim WrkRow As Integer
        Dim WrkTyp As String
        Dim WrkExt As List(Of String) = New String() {"CLD", "GRD", "TIN"}.ToList

        Using Trans1 As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim WrkDic As DBDictionary = ActDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
            WrkLst = SupExtGroup.GroupList("DSMT*")
            If WrkLst.Count > 0 Then
                For Each WrkStr In WrkLst
                    WrkGrp = WrkDic(WrkStr).GetObject(OpenMode.ForRead)
                    WrkCod = WrkGrp.Description
                    WrkFil = GenSystem.GetRelativeRev(FullName(ActEdt), WrkCod)
                    ' Only files that still exist and import as CLD, GRD or TIN are listed. Other
                    ' groups are skipped silently.
                    If File.Exists(WrkFil) Then
                        WrkTyp = ComSupport.ImportType(WrkFil)
                        If WrkExt.Contains(WrkTyp) Then
                            WrkCrd = ""
                            WrkPts = SupExtGroup.ObjectIds(WrkGrp, "*")
                            ' The coordinate system comes from the DSMW_XDATA extended data of the
                            ' first AcDbPolyline in the group. If there is none, the CrdSys cell
                            ' stays empty and the points are not transformed.
                            For Each WrkPid In WrkPts
                                If WrkPid.ObjectClass.Name = "AcDbPolyline" Then
                                    Dim WrkPln As Entity = WrkPid.GetObject(OpenMode.ForRead)
                                    WrkDct = SupExtEntity.GetExtended(WrkPln, "DSMW_XDATA")
                                    WrkCrd = DotNetSupp.SupGenDictionary.TryGetValue(WrkDct, "CrdSys", "")
                                    Exit For
                                End If
                            Next
                            ' TotPts starts empty and is filled by DoProcess with the count read
                            ' from that file.
                            WrkRow = PrcGrd.Rows.Add()
                            PrcGrd.Item("FilNam", WrkRow).Value = IO.Path.GetFileName(WrkFil)
                            PrcGrd.Item("PthNam", WrkRow).Value = IO.Path.GetDirectoryName(WrkFil)
                            PrcGrd.Item("CrdSys", WrkRow).Value = WrkCrd
                            PrcGrd.Item("TotPts", WrkRow).Value = ""
                        End If
                    End If
                Next
                PrcGrd.CurrentCell = Nothing
            End If
            Trans1.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' One handler serves all four output boxes. Each box enables only the name, layer or file
    ''' controls its output needs.
    ''' </summary>
    Private Sub OutMth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutPts.CheckedChanged, OutFil.CheckedChanged, OutTin.CheckedChanged, OutGrd.CheckedChanged
        TinNam.Enabled = OutTin.Checked
        GrdNam.Enabled = OutGrd.Checked
        GrdSiz.Enabled = OutGrd.Checked
        PntLay.Enabled = OutPts.Checked
        ExtFil.Enabled = OutFil.Checked
        ExtSel.Enabled = OutFil.Checked
    End Sub

    ''' <summary>
    ''' Works as both Start and Stop. Because DoProcess runs on the UI thread, a Stop click is only
    ''' handled inside a GenSystem.DoEvents call made during the run, where it clears PrcAct.
    ''' </summary>
    Private Sub PrcTog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrcTog.Click

        If PrcAct = False Then
            Dim ValPac As Boolean = True
            Dim ErrMsg As String = ""
            ' The checks run in order and the first failure wins. If both a TIN name and an output
            ' file are missing, only the TIN message appears because of the ElseIf.
            If PrcGrd.Rows.Count = 0 Then
                ErrMsg = "No Source Files Selected"
                ValPac = False
            End If
            If ValPac AndAlso BndApp.Checked And BndPts.Count = 0 Then
                ErrMsg = "No Boundary Points Assigned"
                ValPac = False
            End If
            If ValPac Then
                If OutTin.Checked And Not TinNam.Text.IsValid Then
                    ErrMsg = "No Surface Name Designated"
                    ValPac = False
                ElseIf OutFil.Checked And Not ExtFil.Text.IsValid Then
                    ErrMsg = "No Output File Name Specified"
                    ValPac = False
                End If
            End If
            ' The three progress bars are reset before the run. PrcTog shows Stop until DoProcess
            ' sets it back to Start at its end.
            If ValPac Then
                CurPro.SetValue(0)
                OvrPro.SetValue(0)
                OutPro.SetValue(0)
                PrcTog.Text = "Stop"
                PrcAct = True
                DoProcess()
            Else
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Text)
            End If
        Else
            PrcTog.Text = "Start"
            PrcAct = False
            GenSystem.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Adds the chosen files as new rows below any existing ones, without comparing them with rows
    ''' already listed. Each row's coordinate system is taken from Project.FindProjection.
    ''' </summary>
    Private Sub TbrOpn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrOpn.Click

        Dim WrkFnd As Boolean
        Dim WrkExt As String
        Dim WrkFil As String
        Dim WrkInd As Integer
        Dim WrkLst As New List(Of String)
        Dim WrkRow As Integer

        Using OpenFD As New OpenFileDialog
            WrkLst.AddRange(CloudSupport.CldImportFilters.ToArray) 'Cloud
            WrkLst.AddRange(GridSupport.GrdImportFilters.ToArray) 'Grid
            WrkLst.AddRange(TinSupport.TinImportFilters.ToArray) 'Tin
            WrkLst.Sort()
            OpenFD.Filter = GenSystem.ExtFilters(WrkLst)
            OpenFD.Title = "Select Data Files"
            OpenFD.Multiselect = True
            If OpenFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                For Each WrkFil In OpenFD.FileNames
                    WrkRow = PrcGrd.Rows.Add()
                    PrcGrd.Item("FilNam", WrkRow).Value = IO.Path.GetFileName(WrkFil)
                    PrcGrd.Item("PthNam", WrkRow).Value = IO.Path.GetDirectoryName(WrkFil)
                    PrcGrd.Item("CrdSys", WrkRow).Value = Project.FindProjection(WrkFil)
                    PrcGrd.Item("TotPts", WrkRow).Value = ""
                Next
                Me.Cursor = Cursors.Default
            End If
        End Using

        ' All rows, old and new, are scanned. The class grid is enabled only if at least one
        ' listed file has a cloud import extension. For example, with only grid and TIN files
        ' listed, ClaGrd and ClaBar are disabled.
        WrkFnd = False
        For WrkInd = 0 To PrcGrd.RowCount - 1
            WrkFil = PrcGrd.Item("FilNam", WrkInd).Value.ToString.ToUpper
            WrkExt = Path.GetExtension(WrkFil)
            If GenSystem.ExtContains(CloudSupport.CldImportFilters, WrkExt) Then
                WrkFnd = True
                Exit For
            End If
        Next

        PrcGrd.CurrentCell = Nothing
        ClaGrd.Enabled = WrkFnd
        ClaBar.Enabled = WrkFnd

    End Sub

    Private Sub TbrHlp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrHlp.Click
        ShowHelp(ActEdt, ObjKey)
    End Sub

    Private Sub TbrNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrNew.Click
        ' Empties the source list. The class grid's enabled state and the per-row counts are not
        ' touched here.
        PrcGrd.Rows.Clear()
    End Sub

    Private Sub TbrSys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrSys.Click

        Dim WrkCrd As String
        Dim WrkInd As Integer

        If PrcGrd.SelectedRows.Count > 0 Then
            ' An empty code from the system picker leaves the selected rows unchanged.
            WrkCrd = Project.SelectSystem("")
            If WrkCrd.Length > 0 Then
                ' The chosen system is written to every selected row, and DoProcess then
                ' transforms those files' points if it differs from the drawing's.
                For WrkInd = 0 To PrcGrd.RowCount - 1
                    If PrcGrd.Rows(WrkInd).Selected Then
                        PrcGrd.Item("CrdSys", WrkInd).Value = WrkCrd
                    End If
                Next
            End If
        Else
            MsgBox("No Records Selected", MsgBoxStyle.Exclamation, Text)
        End If

    End Sub

    ''' <summary>
    ''' The DXF name POLYLINE selects old-style 2D and 3D polylines, not lightweight ones. A
    ''' successful pick replaces BrkLst, and a cancel keeps the previous break lines.
    ''' </summary>
    Private Sub TinBrk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TinBrk.Click

        Dim Select1 As PromptSelectionResult
        Dim TypVal As List(Of TypedValue)
        Dim Select2 As SelectionFilter

        FormHide(ActEdt, Me, False)
        TypVal = New List(Of TypedValue)
        TypVal.Add(New TypedValue(DxfCode.Start, "POLYLINE"))
        Select2 = New SelectionFilter(TypVal.ToArray)
        Select1 = ActEdt.GetSelection(Select2)
        If Select1.Status = PromptStatus.OK Then
            BrkLst = New List(Of ObjectId)(Select1.Value.GetObjectIds)
        End If
        FormShow(ActEdt, Me, False)

    End Sub

#End Region

#Region "Class Routines"

    ''' <summary>
    ''' Fills one row per classification 0 to 255 from the registry, with stored values under Chk,
    ''' Lay and Col plus a three-digit suffix such as Chk002. Missing values fall back to the
    ''' built-in defaults.
    ''' </summary>
    Private Sub ClassGridInit()

        Dim CurChk As Boolean
        Dim CurCol As String
        Dim CurSfx As String
        Dim CurNam As String
        Dim CurLay As String

        ' Layout is suspended while 256 rows are added and resumed after.
        ClaGrd.SuspendLayout()
        For CurInd As Integer = 0 To 255
            CurNam = ClassGridName(CurInd)
            CurSfx = CurInd.ToString("000")
            CurChk = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "Chk" & CurSfx, IIf(CurInd = 2, True, False)))
            CurLay = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "Lay" & CurSfx, ClassGridLayer(CurInd)))
            CurCol = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "Col" & CurSfx, ClassGridColor(CurInd).ToString))
            ClaGrd.Rows.Add(CurChk, CurInd.ToString & " " & CurNam, CurLay, CurCol)
        Next
        ClaGrd.ResumeLayout()
        ClaGrd.CurrentCell = Nothing

    End Sub

    ''' <summary>
    ''' Writes the class grid back under the same Chk, Lay and Col keys that ClassGridInit reads.
    ''' </summary>
    Private Sub ClassGridSave()

        Dim CurCol As String
        Dim CurSfx As String
        Dim CurLay As String
        Dim CurChk As Boolean

        For CurInd As Integer = 0 To 255
            CurSfx = CurInd.ToString("000")
            CurChk = CBool(ClaGrd(0, CurInd).Value)
            ' The check state is always stored for classes 0 to 18. For higher classes it is
            ' stored only when checked.
            If CurInd < 19 Or CurChk Then
                GenRegistry.RegPutValue("TaltaZa", ObjKey, "Chk" & CurSfx, CurChk)
            End If
            CurLay = CStr(ClaGrd(2, CurInd).Value)
            ' A layer is stored only when it is neither DefPoints nor the class's default layer,
            ' compared without case. For example, class 2 left on LAS Ground is not written.
            If Not CurLay.ToUpper = "DEFPOINTS" Then
                If Not CurLay.ToUpper = ClassGridLayer(CurInd).ToUpper Then
                    GenRegistry.RegPutValue("TaltaZa", ObjKey, "Lay" & CurSfx, CurLay)
                End If
            End If
            CurCol = CStr(ClaGrd(3, CurInd).Value)
            ' A colour equal to the class default is not stored.
            If Not CurCol = ClassGridColor(CurInd).ToString Then
                GenRegistry.RegPutValue("TaltaZa", ObjKey, "Col" & CurSfx, CurCol)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Default colour index for each class, shown in column 3 and applied to drawn points.
    ''' </summary>
    Private Function ClassGridColor(ByVal ClaInd As Integer) As Integer
        Select Case ClaInd
            Case 2 : Return 44
            Case 3 : Return 62
            Case 4 : Return 72
            Case 5 : Return 82
            Case 6 : Return 8
            Case 9 : Return 140
            Case 12 : Return 12
            ' Classes without their own colour share 253.
            Case Else : Return 253
        End Select
    End Function

    ''' <summary>
    ''' Default layer for classes 1 to 18. Every other class gets DefPoints, which OutputPoints
    ''' replaces with PntLay and ClassGridSave never stores.
    ''' </summary>
    Private Function ClassGridLayer(ByVal ClaInd As Integer) As String
        Select Case ClaInd
            Case 1 : Return "LAS Unclassified"
            Case 2 : Return "LAS Ground"
            Case 3 : Return "LAS Low vegetation"
            Case 4 : Return "LAS Medium vegetation"
            Case 5 : Return "LAS High vegetation"
            Case 6 : Return "LAS Buildings"
            Case 7 : Return "LAS Low point"
            Case 8 : Return "LAS Model key point"
            Case 9 : Return "LAS Water"
            Case 10 : Return "LAS Rail"
            Case 11 : Return "LAS Road Surface"
            Case 12 : Return "LAS Reserved"
            Case 13 : Return "LAS Wire - Guard (Shield)"
            Case 14 : Return "LAS Wire - Conductor (Phase)"
            Case 15 : Return "LAS Transmission Tower"
            Case 16 : Return "LAS Wire-Structure Connector (Insulator)"
            Case 17 : Return "LAS Bridge Deck"
            Case 18 : Return "LAS High Noise"
            Case Else : Return "DefPoints"
        End Select
    End Function

    ''' <summary>
    ''' Display name for classes 0 to 22. Any other number is shown as Reserved.
    ''' </summary>
    Private Function ClassGridName(ByVal ClaInd As Integer) As String
        Select Case ClaInd
            Case 0 : Return "Created, never classified"
            Case 1 : Return "Unclassified"
            Case 2 : Return "Ground"
            Case 3 : Return "Low vegetation"
            Case 4 : Return "Medium vegetation"
            Case 5 : Return "High vegetation"
            Case 6 : Return "Buildings"
            Case 7 : Return "Low point"
            Case 8 : Return "Model key point"
            Case 9 : Return "Water"
            Case 10 : Return "Rail"
            Case 11 : Return "Road Surface"
            Case 12 : Return "Reserved"
            Case 13 : Return "Wire - Guard (Shield)"
            Case 14 : Return "Wire - Conductor (Phase)"
            Case 15 : Return "Transmission Tower"
            Case 16 : Return "Wire-Structure Connector (Insulator)"
            Case 17 : Return "Bridge Deck"
            Case 18 : Return "High Noise"
            Case 19 : Return "Overhead Structure"
            Case 20 : Return "Ignored Ground"
            Case 21 : Return "Snow"
            Case 22 : Return "Temporal Exclusion"
            Case Else : Return "Reserved"
        End Select
    End Function

#End Region

#Region "Process Routines"

    ''' <summary>
    ''' Runs the listed files through the checked filters and writes the kept points to the
    ''' chosen outputs. The points of every file (for LAS files only the classes checked in the
    ''' class grid; points of other files count as class 2) go to one work file of records
    ''' (class byte, X, Y, Z), moved into the drawing's system when the file's system differs.
    ''' The filters then rewrite that file in turn: boundary, elevation, factor, throw out,
    ''' distance. A click on Stop (PrcAct False) ends the run after the current step.
    ''' </summary>
    Private Sub DoProcess()

        ' GetTempFileName already creates an empty file, and File.Open with Create truncates it.
        ' Each record is a class byte followed by X, Y and Z doubles, 25 bytes in total, so 1,000
        ' points take 25,000 bytes.
        Dim WrkFil As String = IO.Path.GetTempFileName
        ' Running count of records in the work file. The filters read exactly this many records
        ' and replace it with their own count.
        Dim WrkCnt As UInt32 = 0
        Dim BegTim As Date = Now
        ' An upper bound of 255 gives 256 flags, one per possible LAS classification byte.
        Dim ClaChk(255) As Boolean

        ' * The classes to keep, as checked in the class grid
        For ClaInd As Integer = 0 To 255
            ClaChk(ClaInd) = CBool(ClaGrd(0, ClaInd).Value)
        Next
        OvrPro.Maximum = PrcGrd.RowCount
        Using WriteBin As BinaryWriter = New BinaryWriter(IO.File.Open(WrkFil, FileMode.Create))
            For WrkRow As Integer = 0 To PrcGrd.RowCount - 1
                ' A Stop between files leaves the remaining rows unread. The filters and output
                ' are then skipped through the PrcAct checks below.
                If Not PrcAct Then Exit For
                Dim SrcFil As String = IO.Path.Combine(PrcGrd.Item("PthNam", WrkRow).Value.ToString, PrcGrd.Item("FilNam", WrkRow).Value.ToString)
                Dim SrcCrd As String = CStr(PrcGrd.Item("CrdSys", WrkRow).Value)
                Dim FilCnt As UInt32 = 0
                Dim SrcLst As New List(Of KeyValuePair(Of Byte, Point3d))
                StaLab.Text = "Reading " & IO.Path.GetFileName(SrcFil)
                LstPer = 0 : CurPro.SetValue(0)
                GenSystem.DoEvents()
                ' Files of any other import type add no points, and their row gets a count of 0.
                Select Case ComSupport.ImportType(SrcFil)
                    Case "CLD"
                        ' XYZ clouds carry no classification, so their points are tagged as class
                        ' 2, like grid and TIN points. Every other cloud file is read through
                        ' LidarReader and filtered by class.
                        If IO.Path.GetExtension(SrcFil).ToUpper = ".XYZ" Then
                            Using CldFil As New CloudFile
                                CldFil.Import(SrcFil, False)
                                For Each CurPnt As Point3d In CldFil.Points
                                    SrcLst.Add(New KeyValuePair(Of Byte, Point3d)(2, CurPnt))
                                Next
                            End Using
                        Else
                            Using LasRdr As New LidarReader
                                If LasRdr.Open(SrcFil) Then
                                    ' The percentage is computed in Long to avoid overflow. For
                                    ' example, point 3 of 7 gives 300 \ 7 = 42. A Stop mid-file
                                    ' keeps the points read so far, and they are still written.
                                    For PntIdx As UInteger = 1 To LasRdr.PointCount
                                        LasRdr.GetPoint()
                                        ' Points are kept only if their classification is checked
                                        ' in the grid. The class byte is stored with the point so
                                        ' that it can later pick the layer and colour or be
                                        ' written to LAS.
                                        If ClaChk(LasRdr.Classification) Then SrcLst.Add(New KeyValuePair(Of Byte, Point3d)(LasRdr.Classification, New Point3d(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)))
                                        UpdatePerc(CShort(PntIdx * 100L \ LasRdr.PointCount))
                                        If Not PrcAct Then Exit For
                                    Next
                                End If
                            End Using
                        End If
                    Case "GRD"
                        Dim GrdFil As New GridFile
                        GrdFil.Import(SrcFil, False)
                        ' Grid points are taken from what GrdFil(1) yields and tagged as class 2.
                        For Each CurPnt As Point3d In GrdFil(1)
                            SrcLst.Add(New KeyValuePair(Of Byte, Point3d)(2, CurPnt))
                        Next
                    Case "TIN"
                        Dim TinFil As New TinFile
                        TinFil.Import(SrcFil, False)
                        For Each CurPnt As Point3d In TinFil.Points
                            SrcLst.Add(New KeyValuePair(Of Byte, Point3d)(2, CurPnt))
                        Next
                End Select
                ' * Points of another system are moved into the drawing's
                Dim PrjPnt As Boolean = DwgCod.IsValid AndAlso SrcCrd.IsValid AndAlso Not DwgCod.ToUpper.Equals(SrcCrd.ToUpper)
                For Each SrcPnt As KeyValuePair(Of Byte, Point3d) In SrcLst
                    Dim WrkPnt As Point3d = If(PrjPnt, Project.TransformPoint(SrcCrd, DwgCod, SrcPnt.Value), SrcPnt.Value)
                    ' The field order here (class, X, Y, Z) is the layout every filter and the
                    ' read-back loop rely on.
                    GenBinary.WriteByte(WriteBin, SrcPnt.Key, 1)
                    GenBinary.WriteDouble(WriteBin, WrkPnt.X, 1)
                    GenBinary.WriteDouble(WriteBin, WrkPnt.Y, 1)
                    GenBinary.WriteDouble(WriteBin, WrkPnt.Z, 1)
                    FilCnt = CUInt(FilCnt + 1)
                Next
                WrkCnt = CUInt(WrkCnt + FilCnt)
                ' TotPts records how many points each file contributed before any filtering.
                PrcGrd.Item("TotPts", WrkRow).Value = FilCnt.ToString
                OvrPro.SetValue(WrkRow + 1)
            Next
            WriteBin.Close()
        End Using

        ' * The filters, each rewriting the work file
        StaLab.Text = "Filtering" : GenSystem.DoEvents()
        ' The filters always run in this fixed order, each on the previous one's output, so the
        ' distance thinning sees only points that passed the boundary, elevation and throwout
        ' tests. A Stop skips every filter not yet started.
        If PrcAct AndAlso BndApp.Checked Then FilterBoundary(WrkFil, WrkCnt)
        If PrcAct AndAlso ElvApp.Checked Then FilterElevations(WrkFil, WrkCnt)
        If PrcAct AndAlso FacApp.Checked Then FilterFactor(WrkFil, WrkCnt)
        If PrcAct AndAlso IntApp.Checked Then FilterThrowout(WrkFil, WrkCnt)
        If PrcAct AndAlso DisApp.Checked Then FilterDistance(WrkFil, WrkCnt)

        If PrcAct Then
            Dim PntLst As New List(Of Point3d)
            Dim ClsLst As New List(Of Byte)
            Using ReadBin As BinaryReader = New BinaryReader(IO.File.Open(WrkFil, FileMode.Open, FileAccess.Read))
                ' The surviving records are loaded into two parallel lists. Index i of PntLst and
                ' ClsLst describes the same point, and the LAS export and OutputPoints rely on
                ' that.
                For WrkInd As Long = 1 To WrkCnt
                    ClsLst.Add(ReadBin.ReadByte())
                    PntLst.Add(New Point3d(ReadBin.ReadDouble, ReadBin.ReadDouble, ReadBin.ReadDouble))
                Next
            End Using
            ' Output progress runs in four steps: points drawn, surface built, grid built and file
            ' written.
            OutPro.Maximum = 4
            If OutPts.Checked Then OutputPoints(PntLst, ClsLst)
            OutPro.SetValue(1)
            ' A triangulation is needed for a drawn TIN, a drawn grid, or a GRD or TIN export. A
            ' cloud export writes the points directly below and skips it.
            If OutTin.Checked Or OutGrd.Checked Or (OutFil.Checked AndAlso OutFmt <> "CLD") Then
                Dim TinSur As New TinSurface
                StaLab.Text = "Triangulating " & PntLst.Count & " Points" : GenSystem.DoEvents()
                TinSur.ShowPrompt(False)
                TinSur.Name = TinNam.Text
                TinSur.SetPoints(PntLst)
                ' * Break lines only shape the surface that is drawn or written
                If OutTin.Checked Or OutFmt = "TIN" Then
                    Using Trans1 As Transaction = ActDbs.TransactionManager.StartTransaction
                        For Each BrkOid As ObjectId In BrkLst
                            ' Break line entities are flattened with the parameter -1.0 and added
                            ' as point lists.
                            TinSur.BreakLines.Add(SupExtEntity.Points(BrkOid.GetObject(OpenMode.ForRead), New PointParms(-1.0#)))
                        Next
                        Trans1.Commit()
                    End Using
                End If
                TinSur.Build(OutTin.Checked)
                OutPro.SetValue(2)
                Dim GrdSur As GridSurface = Nothing
                If OutGrd.Checked Or (OutFil.Checked AndAlso OutFmt = "GRD") Then
                    ' The grid covers the extents of the kept points with square cells of GrdSiz,
                    ' and its heights come from the triangulation.
                    GrdSur = New GridSurface(GrdNam.Text, SupExtPoint3d.Extents(PntLst), CDbl(GrdSiz.Value))
                    GrdSur.ApplyTriangulation(TinSur)
                    If OutGrd.Checked Then
                        ' The drawn grid is a second TIN built from the grid's own points and
                        ' named GrdNam.
                        Dim GrdTin As New TinSurface
                        GrdTin.ShowPrompt(False)
                        GrdTin.Name = GrdNam.Text
                        GrdTin.SetPoints(GrdSur.Points)
                        GrdTin.Build(True)
                    End If
                End If
                OutPro.SetValue(3)
                If OutFil.Checked Then
                    ' GrdSur is set whenever this GRD branch can run, because the condition above
                    ' it includes a checked output file with GRD format.
                    If OutFmt = "GRD" Then
                        GridFile.Export(ExtFil.Text, GrdSur)
                    ElseIf OutFmt = "TIN" Then
                        OutputTinFile(TinSur)
                    End If
                End If
            End If
            ' A cloud export needs no surface. An XYZ target gets plain coordinates, while any
            ' other cloud format goes through LidarWriter, which keeps each point's class.
            If OutFil.Checked AndAlso OutFmt = "CLD" Then
                If IO.Path.GetExtension(ExtFil.Text).ToUpper = ".XYZ" Then
                    Using CldFil As New CloudFile
                        CldFil.AddList(PntLst)
                        CldFil.Export(ExtFil.Text)
                    End Using
                Else
                    Using LasWtr As New LidarWriter
                        LasWtr.CommandEcho = False
                        For PntIdx As Integer = 0 To PntLst.Count - 1
                            LasWtr.SetPoint(PntLst(PntIdx).X, PntLst(PntIdx).Y, PntLst(PntIdx).Z)
                            LasWtr.SetClass(ClsLst(PntIdx))
                            LasWtr.AddPoint()
                        Next
                        LasWtr.SaveAs(ExtFil.Text)
                    End Using
                End If
            End If
            OutPro.SetValue(4)
            ' The reported count is the number of records left after the filters.
            StaLab.Text = "Done: " & WrkCnt & " Points, " & Now.Subtract(BegTim).TotalSeconds.ToString("0.00") & " Seconds"
            EchoString(ActEdt, "DS> Mass Points: " & WrkCnt & " Points Kept", True)
        Else
            StaLab.Text = "Stopped"
        End If
        ' The work file is deleted on both the Done and the Stopped paths. The flag and button
        ' text are reset, so the next click starts a new run.
        IO.File.Delete(WrkFil)
        PrcAct = False
        PrcTog.Text = "Start"

    End Sub

    ''' <summary>Draw the kept points as nodes on their class's layer and colour (PntLay where the class has none)</summary>
    Private Sub OutputPoints(PntLst As List(Of Point3d), ClsLst As List(Of Byte))
        ' All nodes are added in one transaction and committed together at the end.
        Using Trans1 As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
            For PntIdx As Integer = 0 To PntLst.Count - 1
                ' ClaGrd row numbers equal class numbers because the rows are filled 0 to 255 in
                ' order. A class with no usable layer, or with DefPoints, falls back to PntLay.
                Dim ClaLay As String = CStr(ClaGrd(2, ClsLst(PntIdx)).Value)
                If Not ClaLay.IsValid OrElse ClaLay.ToUpper = "DEFPOINTS" Then ClaLay = PntLay.Text
                ' LayerAdd is called for every point with colour 7, so the target layer is
                ' requested even if it is new to the drawing.
                SupExtDatabase.LayerAdd(ActDbs, ClaLay, 7)
                Dim NewPnt As New DBPoint(PntLst(PntIdx))
                NewPnt.SetDatabaseDefaults()
                NewPnt.Layer = ClaLay
                ' The colour comes from column 3 of the class row, converted by
                ' GenStrings.ToInteger.
                NewPnt.ColorIndex = GenStrings.ToInteger(CStr(ClaGrd(3, ClsLst(PntIdx)).Value))
                MdlSpc.AppendEntity(NewPnt)
                Trans1.AddNewlyCreatedDBObject(NewPnt, True)
            Next
            Trans1.Commit()
        End Using
    End Sub

    ''' <summary>Write a surface's points and triangles to the output file in its format</summary>
    Private Sub OutputTinFile(TinSur As TinSurface)
        Dim TinFil As New TinFile
        Dim PntIdx As New Dictionary(Of Point3d, Integer)
        Dim TriLst As New List(Of TinSupport.TinTriangle)
        ' Corners are numbered in first-seen order and shared corners reuse their number. For
        ' example, triangles ABC and BDC give the ids 0 1 2 and 1 3 2, with four points.
        For Each CurTri As Triangle In TinSur.Triangles(0.0)
            Dim CrnIdx(2) As Integer
            For CrnNum As Integer = 0 To 2
                If Not PntIdx.ContainsKey(CurTri(CrnNum)) Then PntIdx.Add(CurTri(CrnNum), PntIdx.Count)
                CrnIdx(CrnNum) = PntIdx(CurTri(CrnNum))
            Next
            TriLst.Add(New TinSupport.TinTriangle With {.Id1 = CrnIdx(0), .Id2 = CrnIdx(1), .Id3 = CrnIdx(2)})
        Next
        ' The point list is taken from the dictionary keys, and the triangle ids refer to the
        ' indices assigned as keys were added.
        TinFil.Points = PntIdx.Keys.ToList
        TinFil.Triangles = TriLst
        TinFil.Extents = SupExtPoint3d.Extents(TinFil.Points)
        ' The file is written to ExtFil with the output option chosen in ExtSel.
        TinFil.Export(ExtFil.Text, FilOpt)
    End Sub

    ''' <summary>
    ''' Keeps points whose plan position lies inside the boundary, passing False to PntInPoly.
    ''' Records are copied unchanged, and the file and count arguments are replaced with the new
    ''' file and number of survivors.
    ''' </summary>
    Private Sub FilterBoundary(ByRef WrkFil As String, ByRef WrkCnt As UInt32)

        Dim WrkPnt As Point3d
        Dim WrkCls As Byte = 0
        Dim WrkTmp As String
        Dim WrkIdx As UInteger
        Dim WrkInd As Integer
        Dim WrkX As Double
        Dim WrkY As Double
        Dim WrkZ As Double

        WrkIdx = 0
        WrkTmp = IO.Path.GetTempFileName
        Using ReadBin As BinaryReader = New BinaryReader(IO.File.Open(WrkFil, FileMode.Open, FileAccess.Read))
            Using WriteBin As BinaryWriter = New BinaryWriter(IO.File.Open(WrkTmp, FileMode.Create))
                For WrkInd = 0 To WrkCnt - 1
                    WrkCls = ReadBin.ReadByte()
                    WrkX = ReadBin.ReadDouble
                    WrkY = ReadBin.ReadDouble
                    WrkZ = ReadBin.ReadDouble
                    ' Z is set to 0.0 for the test only, so the elevation plays no part in it. The
                    ' original Z is written back.
                    WrkPnt = New Point3d(WrkX, WrkY, 0.0#)
                    If ExtMath.PntInPoly(WrkPnt, BndExt, BndPts, False) Then
                        GenBinary.WriteByte(WriteBin, WrkCls, 1)
                        GenBinary.WriteDouble(WriteBin, WrkX, 1)
                        GenBinary.WriteDouble(WriteBin, WrkY, 1)
                        GenBinary.WriteDouble(WriteBin, WrkZ, 1)
                        WrkIdx = CUInt(WrkIdx + 1)
                    End If
                Next
                WriteBin.Close()
            End Using
            ReadBin.Close()
        End Using

        ' The old work file is deleted before the argument is switched to the new one, so only one
        ' work file exists after each filter.
        IO.File.Delete(WrkFil)
        WrkFil = WrkTmp
        WrkCnt = WrkIdx

    End Sub

    ''' <summary>
    ''' Thins points so that no two kept points lie closer than the tolerance, measured in 2D or 3D
    ''' as DisMod chooses. With distance polylines selected, the thinning is handed to
    ''' IndexedPointList instead.
    ''' </summary>
    Private Sub FilterDistance(ByRef WrkFil As String, ByRef WrkCnt As UInt32)

        Dim WrkTol As Double
        Dim WrkSqu As Boolean
        Dim WrkRad As Double
        Dim WrkExt As Double
        Dim WrkDis As Double
        Dim WrkStk As Double
        Dim WrkRow As Double
        Dim WrkCls As Byte
        Dim WrkX As Double
        Dim WrkY As Double
        Dim WrkZ As Double
        Dim WrkTmp As String
        Dim WrkKey As String
        Dim WrkP1 As Point3d
        Dim WrkDX As Double
        Dim WrkDY As Double
        Dim WrkDZ As Double
        Dim WrkFnd As Boolean
        Dim WrkMnX As Double
        Dim WrkMnY As Double
        Dim WrkMxX As Double
        Dim WrkMxY As Double
        Dim WrkCol As Integer
        Dim WrkRwi As Integer
        Dim WrkCi As Integer
        Dim WrkRi As Integer
        Dim WrkC1 As Integer
        Dim WrkC2 As Integer
        Dim WrkR1 As Integer
        Dim WrkR2 As Integer
        Dim WrkTrs As UInt32
        Dim WrkTrp As GenDouble.DoubleTrio
        Dim WrkLas As List(Of GenDouble.DoubleTrio)
        Dim WrkGrd As Dictionary(Of String, List(Of GenDouble.DoubleTrio))
        Dim WrkInd As Integer
        Dim WrkPoints As List(Of Point3d)
        Dim WrkPolyline As Polyline
        Dim WrkPoid As ObjectId

        If ThkLst.Count = 0 Then
            WrkCls = 0 : WrkTrs = 0 : WrkTol = CDbl(DisTol.Value)
            ' Distances are compared as squares against tolerance squared, which avoids a square
            ' root per pair.
            WrkRad = WrkTol * WrkTol
            WrkTmp = IO.Path.GetTempFileName : WrkSqu = CBool(IIf(DisMod.Text = "2D", True, False))
            ' Index 0 tests each point against every point already kept nearby. Index 1 tests it
            ' only against the last kept point. With any other selection nothing is written, and
            ' the run continues with an empty file and a count of 0.
            If DisRel.SelectedIndex = 0 Then 'Any point (Grid method)
                ' The first pass finds the bounding rectangle of the points, which anchors the
                ' cell indices used in the second pass.
                WrkMnX = Double.MaxValue : WrkMnY = Double.MaxValue : WrkMxX = Double.MinValue : WrkMxY = Double.MinValue
                Using ReadBin As BinaryReader = New BinaryReader(IO.File.Open(WrkFil, FileMode.Open, FileAccess.Read))
                    For WrkInd = 0 To WrkCnt - 1
                        ReadBin.ReadByte()
                        ' The first coordinate of a record is read into WrkY and the second into
                        ' WrkX, and both are written back in that same order. The record layout is
                        ' therefore kept, and the bounds, cells and distances treat both axes
                        ' alike.
                        WrkY = ReadBin.ReadDouble
                        WrkX = ReadBin.ReadDouble
                        ReadBin.ReadDouble()
                        WrkMnX = Math.Min(WrkMnX, WrkX)
                        WrkMnY = Math.Min(WrkMnY, WrkY)
                        WrkMxX = Math.Max(WrkMxX, WrkX)
                        WrkMxY = Math.Max(WrkMxY, WrkY)
                    Next
                End Using
                ' Cells start at twice the tolerance but grow so that no axis spans much more than
                ' 990 cells, keeping indices within the three-digit key. For example, a 10,000
                ' unit extent with tolerance 2 gives 2,500 cells of 4, so the cell grows to about
                ' 10.1.
                WrkExt = WrkMxX - WrkMnX : WrkDis = WrkMxY - WrkMnY : WrkStk = WrkTol * 2.0#
                If WrkStk < WrkExt AndAlso (WrkExt / WrkStk) > 990.0# Then WrkStk = WrkExt / 990.0#
                WrkRow = WrkTol * 2.0#
                If WrkRow < WrkDis AndAlso (WrkDis / WrkRow) > 990.0# Then WrkRow = WrkDis / 990.0#
                WrkTrp = New GenDouble.DoubleTrio : WrkFnd = True : WrkGrd = New Dictionary(Of String, List(Of GenDouble.DoubleTrio))
                Using ReadBin As BinaryReader = New BinaryReader(IO.File.Open(WrkFil, FileMode.Open, FileAccess.Read))
                    Using WriteBin As BinaryWriter = New BinaryWriter(IO.File.Open(WrkTmp, FileMode.Create))
                        For WrkInd = 0 To WrkCnt - 1
                            WrkFnd = True : WrkCls = ReadBin.ReadByte() : WrkY = ReadBin.ReadDouble()
                            WrkX = ReadBin.ReadDouble() : WrkZ = ReadBin.ReadDouble()
                            ' CInt rounds to the nearest cell. Since a cell is at least twice the
                            ' tolerance, any point closer than the tolerance lies in the same cell
                            ' or a neighbouring one, and the 3 by 3 search below finds it.
                            WrkCol = CInt((WrkX - WrkMnX) / WrkStk) : WrkRwi = CInt((WrkY - WrkMnY) / WrkRow)
                            WrkC1 = WrkCol - 1 : WrkR1 = WrkRwi - 1 : WrkC2 = WrkCol + 1 : WrkR2 = WrkRwi + 1
                            If WrkGrd.Count > 0 Then
                                For WrkCi = WrkC1 To WrkC2
                                    For WrkRi = WrkR1 To WrkR2
                                        WrkKey = WrkCi.ToString("000") & WrkRi.ToString("000")
                                        If WrkGrd.ContainsKey(WrkKey) Then
                                            ' With tolerance 2, a kept point at (0,0) rejects
                                            ' (1,1), whose squared distance of 2 is below 4, but
                                            ' not (2,0), whose squared distance equals 4. The
                                            ' earlier point in the file always wins.
                                            For Each WrkTrp In WrkGrd(WrkKey)
                                                WrkDX = Math.Abs(WrkTrp.Item1 - WrkX) : WrkDY = Math.Abs(WrkTrp.Item2 - WrkY)
                                                If WrkSqu Then
                                                    If (WrkDY * WrkDY + WrkDX * WrkDX) < WrkRad Then WrkFnd = False : Exit For
                                                Else
                                                    WrkDZ = Math.Abs(WrkTrp.Item3 - WrkZ)
                                                    If (WrkDY * WrkDY + WrkDX * WrkDX + WrkDZ * WrkDZ) < WrkRad Then WrkFnd = False : Exit For
                                                End If
                                            Next
                                        End If
                                        If Not WrkFnd Then Exit For
                                    Next
                                    If Not WrkFnd Then Exit For
                                Next
                            End If
                            ' Only kept points enter the cell index, so later points are judged
                            ' against survivors alone.
                            If WrkFnd Then
                                GenBinary.WriteByte(WriteBin, WrkCls, 1) : GenBinary.WriteDouble(WriteBin, WrkY, 1)
                                GenBinary.WriteDouble(WriteBin, WrkX, 1) : GenBinary.WriteDouble(WriteBin, WrkZ, 1)
                                WrkKey = WrkCol.ToString("000") & WrkRwi.ToString("000")
                                If Not WrkGrd.ContainsKey(WrkKey) Then
                                    WrkLas = New List(Of GenDouble.DoubleTrio)
                                    WrkLas.Add(New GenDouble.DoubleTrio(WrkX, WrkY, WrkZ))
                                    WrkGrd.Add(WrkKey, WrkLas)
                                Else
                                    WrkGrd(WrkKey).Add(New GenDouble.DoubleTrio(WrkX, WrkY, WrkZ))
                                End If
                                WrkTrs = CUInt(WrkTrs + 1)
                            End If
                        Next
                        WriteBin.Close()
                    End Using
                    ReadBin.Close()
                End Using
                ' The cell index is dropped once the pass ends, because it is rebuilt on the next
                ' run.
                WrkGrd.Clear()
            ElseIf DisRel.SelectedIndex = 1 Then 'Last point
                Using ReadBin As BinaryReader = New BinaryReader(IO.File.Open(WrkFil, FileMode.Open, FileAccess.Read))
                    Using WriteBin As BinaryWriter = New BinaryWriter(IO.File.Open(WrkTmp, FileMode.Create))
                        For WrkInd = 0 To WrkCnt - 1
                            WrkCls = ReadBin.ReadByte() : WrkY = ReadBin.ReadDouble()
                            WrkX = ReadBin.ReadDouble() : WrkZ = ReadBin.ReadDouble()
                            ' Distance here is taken in plan only, whatever DisMod says. The first
                            ' comparison is against WrkP1's initial value, the origin.
                            WrkDY = WrkY - WrkP1.Y : WrkDX = WrkX - WrkP1.X
                            ' With tolerance 2 and the last kept point at (5,0), the point (6,0)
                            ' is dropped and (7.5,0) is kept, becoming the new reference.
                            If Math.Sqrt((WrkDX * WrkDX) + (WrkDY * WrkDY)) >= WrkTol Then
                                GenBinary.WriteByte(WriteBin, WrkCls, 1) : GenBinary.WriteDouble(WriteBin, WrkY, 1)
                                GenBinary.WriteDouble(WriteBin, WrkX, 1) : GenBinary.WriteDouble(WriteBin, WrkZ, 1)
                                WrkP1 = New Point3d(WrkX, WrkY, WrkZ)
                                WrkTrs = CUInt(WrkTrs + 1)
                            End If
                        Next
                        WriteBin.Close()
                    End Using
                    ReadBin.Close()
                End Using
            End If
            IO.File.Delete(WrkFil)
            WrkFil = WrkTmp
            WrkCnt = WrkTrs
        ElseIf ThkLst.Count > 0 Then
            Using WrkIdxList As New IndexedPointList
                ' The format string describes the work file record as a byte followed by three
                ' doubles, so the list reads and writes the same layout.
                WrkIdxList.Import(WrkFil, "TB,XD,YD,ZD")
                WrkIdxList.Audit()
                ' Every point starts with the dialog tolerance. The selected polylines then set
                ' local distances from their vertices and their thickness.
                WrkIdxList.SetAllDistances(CSng(DisTol.Value))
                Using Trans1 As Transaction = ActDbs.TransactionManager.StartTransaction
                    For Each WrkPoid In ThkLst
                        WrkPolyline = WrkPoid.GetObject(OpenMode.ForRead)
                        WrkPoints = SupExtCurve.Points(WrkPolyline, New PointParms(-1.0#))
                        WrkIdxList.SetDistances(WrkPoints, CSng(WrkPolyline.Thickness))
                    Next
                    Trans1.Commit()
                End Using
                ' The same 2D or 3D choice as the grid method is passed on. The result overwrites
                ' the current work file in place, and only the count is updated.
                WrkIdxList.ApplyDistance(CBool(IIf(DisMod.Text = "2D", True, False)))
                WrkIdxList.Export(WrkFil, "TB,XD,YD,ZD")
                WrkCnt = CUInt(WrkIdxList.Count)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Keeps points whose elevation passes GenDouble.Between with the ElvMin and ElvMax values.
    ''' Class and coordinates are copied unchanged, and the file and count are swapped as in the
    ''' other filters.
    ''' </summary>
    Private Sub FilterElevations(ByRef WrkFil As String, ByRef WrkCnt As UInt32)

        Dim WrkCls As Byte = 0
        Dim WrkTmp As String
        Dim WrkIdx As UInteger
        Dim WrkInd As Integer
        Dim WrkX As Double
        Dim WrkY As Double
        Dim WrkZ As Double

        WrkIdx = 0
        WrkTmp = IO.Path.GetTempFileName
        Using ReadBin As BinaryReader = New BinaryReader(IO.File.Open(WrkFil, FileMode.Open, FileAccess.Read))
            Using WriteBin As BinaryWriter = New BinaryWriter(IO.File.Open(WrkTmp, FileMode.Create))
                For WrkInd = 0 To WrkCnt - 1
                    WrkCls = ReadBin.ReadByte()
                    WrkY = ReadBin.ReadDouble
                    WrkX = ReadBin.ReadDouble
                    WrkZ = ReadBin.ReadDouble
                    If GenDouble.Between(WrkZ, CDbl(ElvMin.Value), CDbl(ElvMax.Value)) Then
                        GenBinary.WriteByte(WriteBin, WrkCls, 1)
                        GenBinary.WriteDouble(WriteBin, WrkY, 1)
                        GenBinary.WriteDouble(WriteBin, WrkX, 1)
                        GenBinary.WriteDouble(WriteBin, WrkZ, 1)
                        WrkIdx = CUInt(WrkIdx + 1)
                    End If
                Next
                WriteBin.Close()
            End Using
            ReadBin.Close()
        End Using

        IO.File.Delete(WrkFil)
        WrkFil = WrkTmp
        WrkCnt = WrkIdx

    End Sub

    ''' <summary>
    ''' Changes every elevation by the selected operation and never drops a point, so the count
    ''' stays the same. Index 0, or any index not listed, copies Z as it is.
    ''' </summary>
    Private Sub FilterFactor(ByRef WrkFil As String, ByRef WrkCnt As UInt32)

        Dim WrkCls As Byte = 0
        Dim WrkTmp As String
        Dim WrkIdx As UInteger
        Dim WrkInd As Integer
        Dim WrkX As Double
        Dim WrkY As Double
        Dim WrkZ As Double

        WrkIdx = 0
        WrkTmp = IO.Path.GetTempFileName
        Using ReadBin As BinaryReader = New BinaryReader(IO.File.Open(WrkFil, FileMode.Open, FileAccess.Read))
            Using WriteBin As BinaryWriter = New BinaryWriter(IO.File.Open(WrkTmp, FileMode.Create))
                For WrkInd = 0 To WrkCnt - 1
                    WrkCls = ReadBin.ReadByte()
                    WrkY = ReadBin.ReadDouble
                    WrkX = ReadBin.ReadDouble
                    WrkZ = ReadBin.ReadDouble
                    Select Case FacOpt.SelectedIndex
                        Case 1 ' For "Add", add to existing value
                            ' For example, with Add and a value of 1.5, an elevation of 100
                            ' becomes 101.5.
                            WrkZ = WrkZ + CDbl(FacVal.Value)
                        Case 2 ' For "Subtract", subtract from existing value
                            WrkZ = WrkZ - CDbl(FacVal.Value)
                        Case 3 ' For "Multiply", multiply existing value
                            WrkZ = WrkZ * CDbl(FacVal.Value)
                        Case 4 ' For "Divide", divide into current value
                            WrkZ = WrkZ / CDbl(FacVal.Value)
                        Case 5 ' For "Invert", make it the opposite (-=+,+=-)
                            WrkZ = GenDouble.Inverted(WrkZ)
                    End Select
                    GenBinary.WriteByte(WriteBin, WrkCls, 1)
                    GenBinary.WriteDouble(WriteBin, WrkY, 1)
                    GenBinary.WriteDouble(WriteBin, WrkX, 1)
                    GenBinary.WriteDouble(WriteBin, WrkZ, 1)
                    WrkIdx = CUInt(WrkIdx + 1)
                Next
                WriteBin.Close()
            End Using
            ReadBin.Close()
        End Using

        IO.File.Delete(WrkFil)
        WrkFil = WrkTmp
        WrkCnt = WrkIdx

    End Sub

    ''' <summary>
    ''' Keeps only points whose elevation sits just above a multiple of IntVal. Points whose
    ''' remainder is not below IntTol are dropped.
    ''' </summary>
    Private Sub FilterThrowout(ByRef WrkFil As String, ByRef WrkCnt As UInt32)

        Dim WrkCls As Byte = 0
        Dim WrkTmp As String
        Dim WrkIdx As UInteger
        Dim WrkInd As Integer
        Dim WrkX As Double
        Dim WrkY As Double
        Dim WrkZ As Double
        Dim WrkD As Double

        WrkIdx = 0
        WrkTmp = IO.Path.GetTempFileName
        Using ReadBin As BinaryReader = New BinaryReader(IO.File.Open(WrkFil, FileMode.Open, FileAccess.Read))
            Using WriteBin As BinaryWriter = New BinaryWriter(IO.File.Open(WrkTmp, FileMode.Create))
                For WrkInd = 0 To WrkCnt - 1
                    WrkCls = ReadBin.ReadByte()
                    WrkY = ReadBin.ReadDouble
                    WrkX = ReadBin.ReadDouble
                    WrkZ = ReadBin.ReadDouble
                    ' Int rounds toward negative infinity, so the remainder always lies in the
                    ' range from 0 up to IntVal. With 0.25 and tolerance 0.015, 10.26 leaves 0.01
                    ' and is kept, while 10.24 leaves 0.24 and is dropped.
                    WrkD = WrkZ - Int(WrkZ / CDbl(IntVal.Value)) * CDbl(IntVal.Value)
                    If Math.Abs(WrkD) < CDbl(IntTol.Value) Then
                        GenBinary.WriteByte(WriteBin, WrkCls, 1)
                        GenBinary.WriteDouble(WriteBin, WrkY, 1)
                        GenBinary.WriteDouble(WriteBin, WrkX, 1)
                        GenBinary.WriteDouble(WriteBin, WrkZ, 1)
                        WrkIdx = CUInt(WrkIdx + 1)
                    End If
                Next
                WriteBin.Close()
            End Using
            ReadBin.Close()
        End Using

        IO.File.Delete(WrkFil)
        WrkFil = WrkTmp
        WrkCnt = WrkIdx

    End Sub

    ''' <summary>
    ''' Redraws CurPro only when the whole percentage changes, and yields to the message loop on
    ''' multiples of 5. With 7 points the values are 14, 28, 42, 57, 71, 85 and 100, so events are
    ''' handled only at 85 and 100.
    ''' </summary>
    Private Sub UpdatePerc(ByVal CurPer As Short)
        If Not CurPer = LstPer Then
            CurPro.SetValue(CInt(CurPer))
            LstPer = CurPer
            If CurPer Mod 5 = 0 Then GenSystem.DoEvents()
        End If
    End Sub

#End Region

#Region "DataGrid Updates"

    ''' <summary>
    ''' Copies the source file list with its path, system and count columns.
    ''' </summary>
    Private Sub TbrCpy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrCpy.Click
        GenDataGrid.Copy(PrcGrd)
    End Sub

    ''' <summary>
    ''' Sends the source file grid to the browser, Excel or Word through the shared grid helpers
    ''' below.
    ''' </summary>
    Private Sub TbrBro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrBro.Click
        SupExtDataGrid.SendToBrowser(PrcGrd)
    End Sub

    Private Sub TbrExl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrExl.Click
        GenDataGrid.SendToExcel(PrcGrd, False)
    End Sub

    Private Sub TbrWrd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrWrd.Click
        GenDataGrid.SendToWord(PrcGrd, False)
    End Sub

#End Region

End Class
