' Builds a form that lists the visible arcs, lines, multilines, polylines and splines in the
' active drawing, lets the user pick some of them and a surface, and reports the surface
' elevations found inside each picked figure. MainForm_Load fills two lookups that map each listed
' name to its ObjectId and back, and the selection, zoom and report handlers all resolve list
' entries through them. GenReport collects each figure's points, asks the surface for the points
' inside those boundaries, and builds a DataTable that GenBrowser renders into WebWin. The last
' report's title, header and table are kept in fields, so the export buttons and formatting
' controls can reuse or re-render it without running it again.
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports System.Windows.Forms
Imports DotNetSupp

Public Class FigSurfaceCuts

#Region "MainForm"

    ''' <summary>
    ''' Stays True until MainForm_Load has finished. While it is True, the HTML option handlers do
    ''' not regenerate the report, because Load sets those same controls.
    ''' </summary>
    Private IsInit As Boolean = True

    ''' <summary>
    ''' Title, header and table of the most recent report. The toolbar exports and the formatting
    ''' handlers read these fields, so they stay Nothing or empty until GenReport has run.
    ''' </summary>
    Private RepTit As String = ""
    Private RepHdr As Dictionary(Of String, String)
    Private RepTbl As DataTable

    ''' <summary>
    ''' Two-way lookup between list names and entities. Every name in FigLst must be a key in
    ''' NamDic, because the selection, zoom and report handlers index NamDic directly.
    ''' </summary>
    Private NamDic As New Dictionary(Of String, ObjectId)
    Private OidDic As New Dictionary(Of ObjectId, String)
    ''' <summary>
    ''' Object ids from the last selection: all matching entities after Load, or the user's picks
    ''' after FigSel.
    ''' </summary>
    Private OidLst As List(Of ObjectId)

    ''' <summary>
    ''' Key under which form settings are stored in the TaltaZa registry area; it is also the help
    ''' topic key.
    ''' </summary>
    Private ObjKey As String = "FigSurCut"

    ''' <summary>
    ''' Saves the splitter width, report type, range interval and spacing so MainForm_Load can
    ''' restore them next time.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        GenRegistry.RegPutValue("TaltaZa", ObjKey, "VerSpl", VerSpl.Panel1.Width)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "RepLst", RepLst.SelectedIndex)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "RngVal", RngVal.Value)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SpcVal", SpcVal.Value)

    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    ''' <summary>
    ''' Reads the drawing once on open. Figures on frozen or off layers never enter the list or
    ''' lookups, so they cannot be reported.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text

        ' Fills the font picker before the stored report font is applied to HtmFnt below.
        For Each fm As FontFamily In FontFamily.Families : HtmFnt.Items.Add(fm.Name) : Next

        ' Each value falls back to the given default when nothing is stored: the current panel
        ' width, the first report type, an interval of 10 and a spacing of 0.
        VerSpl.SplitterDistance = GenRegistry.RegGetValue("TaltaZa", ObjKey, "VerSpl", VerSpl.Panel1.Width)
        RepLst.SelectedIndex = GenRegistry.RegGetValue("TaltaZa", ObjKey, "RepLst", 0)
        RngVal.Value = GenRegistry.RegGetValue("TaltaZa", ObjKey, "RngVal", 10.0)
        SpcVal.Value = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SpcVal", 0.0)

        Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            ' Get Drawing Layers ... 
            Dim LyrTbl As LayerTable = SupExtDatabase.ActDbs.LayerTableId.GetObject(OpenMode.ForRead)

            ' Get the Figures in the drawing ...

            Dim FltLst As New List(Of TypedValue)
            ' DXF group code 0 filters by entity type, so only these figure types are picked up.
            FltLst.Add(New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))

            SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

            Dim SelFlt As New SelectionFilter(FltLst.ToArray)
            Dim SelSet As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(SelFlt)
            If SelSet.Status = PromptStatus.OK Then

                ' SelectAll takes every matching entity in the drawing without prompting the user.
                OidLst = New List(Of ObjectId)(SelSet.Value.GetObjectIds)

                ' Get Figure Layers ... 

                For Each OidVal As ObjectId In OidLst

                    Dim TmpEnt As Entity = OidVal.GetObject(OpenMode.ForRead)
                    Dim LyrRcd As LayerTableRecord = TmpEnt.LayerId.GetObject(OpenMode.ForRead)
                    ' Entities on hidden layers are skipped here, so OidLst can hold ids that
                    ' never appear in NamDic.
                    If Not LyrRcd.IsFrozen AndAlso Not LyrRcd.IsOff Then
                        ' When the figure has no usable name, a date-time key is used as its list
                        ' name instead.
                        Dim FigNam As String = GenFigures.GetNameDesc(TmpEnt).Item1 : If Not GenStrings.IsValid(FigNam) Then FigNam = GenDateTime.DateTimeKey(Nothing) : GenSystem.DoEvents()
                        NamDic.Add(FigNam, OidVal) : OidDic.Add(OidVal, FigNam) : FigLst.Items.Add(FigNam)
                    End If

                Next

            End If

            ' Get the Surfaces in the drawing ...

            Dim SurDic As Dictionary(Of String, String) = Surfaces.GetNameDict
            ' The surface list is filled only when the drawing has surfaces, and the first one is
            ' selected by default.
            If SurDic.Count > 0 Then
                For Each SurSet As KeyValuePair(Of String, String) In SurDic : SurLst.Items.Add(SurSet.Key) : Next
                SurLst.SelectedIndex = 0
            End If

            Trans.Commit()
        End Using

        ' Sorting is switched on only after every name has been added. The list order is then
        ' alphabetical and no longer follows the drawing order.
        FigLst.Sorted = True

        HtmBdr.Checked = GenBrowser.ReportBorder(WebWin)
        HtmFnt.Text = GenBrowser.ReportFont(WebWin)
        ' ReportSize starts at 1 while list indexes start at 0, hence the subtraction.
        HtmSiz.SelectedIndex = GenBrowser.ReportSize(WebWin) - 1
        HtmPad.SelectedIndex = GenBrowser.ReportPadding(WebWin)
        NumDec.SelectedIndex = GenBrowser.ReportDecimals(WebWin)
        UseCom.Checked = GenBrowser.ReportCommas(WebWin)

        ' All figures start out selected, so a report can be generated straight away.
        FigAll.PerformClick()

        ' KeyPreview lets MainForm_KeyDown see Escape before any child control handles it.
        ' Clearing IsInit from here on lets the option handlers re-render the report.
        Me.KeyPreview = True : IsInit = False

    End Sub

#End Region

    ''' <summary>
    ''' One handler serves both buttons: the All button selects every entry and the None button
    ''' clears them.
    ''' </summary>
    Private Sub FigAllNonClick(sender As Object, e As EventArgs) Handles FigAll.Click, FigNon.Click

        For FigIdx As Integer = 0 To FigLst.Items.Count - 1 : FigLst.SetSelected(FigIdx, sender Is FigAll) : Next

    End Sub

    ''' <summary>
    ''' Hides the form so the user can pick entities on screen, then selects only the list entries
    ''' whose ids were picked. Picked entities that are not in the list are ignored.
    ''' </summary>
    Private Sub FigSel_Click(sender As Object, e As EventArgs) Handles FigSel.Click

        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False) : SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

        Dim FltLst As New List(Of TypedValue)
        FltLst.Add(New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))

        Dim SelFlt As New SelectionFilter(FltLst.ToArray)
        Dim SelSet As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)

        If SelSet.Status = PromptStatus.OK Then

            Dim OidLst As List(Of ObjectId) = New List(Of ObjectId)(SelSet.Value.GetObjectIds)

            ' Each list name maps back to its ObjectId through NamDic, and the entry is selected
            ' or cleared depending on whether that id was picked.
            For FigIdx As Integer = 0 To FigLst.Items.Count - 1
                Dim FigNam As String = FigLst.Items(FigIdx)
                FigLst.SetSelected(FigIdx, OidLst.Contains(NamDic(FigNam)))
            Next

            ' OidLst is replaced only when the selection succeeds. A cancelled pick leaves both
            ' the list and OidLst unchanged.
            Me.OidLst = New List(Of ObjectId)(SelSet.Value.GetObjectIds)

        End If

        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    ''' <summary>
    ''' Zooms to the combined extents of the selected figures and highlights them until the user
    ''' presses Enter. It then removes the highlighting and shows the form again.
    ''' </summary>
    Private Sub FigSho_Click(sender As Object, e As EventArgs) Handles FigSho.Click

        If FigLst.SelectedItems.Count > 0 Then

            ' SelExt grows with each figure's extents, so the zoom window covers every selected
            ' figure.
            Dim SelExt As New Extents3d : Dim SelOid As New List(Of ObjectId)

            Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                For Each FigNam As String In FigLst.SelectedItems

                    Dim ObjOid As ObjectId = NamDic(FigNam)
                    Dim ObjEnt As Entity = ObjOid.GetObject(OpenMode.ForRead)
                    SelExt.AddExtents(ObjEnt.GeometricExtents) : SelOid.Add(ObjOid)

                Next

                ' The form is hidden before zooming so the drawing and the command-line prompt are
                ' visible.
                SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False) : SupExtEditor.ZoomWindow(SupExtEditor.ActEdt, SelExt.MinPoint, SelExt.MaxPoint, 0.05F)

                For Each ObjOid As ObjectId In SelOid
                    Dim ObjEnt As Entity = ObjOid.GetObject(OpenMode.ForRead) : ObjEnt.Highlight()
                Next

                ' The prompt only pauses the code so the highlight stays visible. The string the
                ' user types is not used.
                Dim OptStr As New PromptStringOptions(vbCrLf & "DS> Press ENTER to continue:")
                Dim PmtStr As PromptResult = SupExtEditor.ActEdt.GetString(OptStr)

                ' Highlighting is removed before the form is shown again, whatever the prompt
                ' returned.
                For Each ObjOid As ObjectId In SelOid
                    Dim ObjEnt As Entity = ObjOid.GetObject(OpenMode.ForRead) : ObjEnt.Unhighlight()
                Next

                SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

                Trans.Commit()
            End Using


        Else

            MsgBox("No Figures Selected!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)

        End If

    End Sub

    ''' <summary>
    ''' Builds the report from the selected figures and shows it in WebWin. Nothing happens when no
    ''' figure is selected.
    ''' </summary>
    Private Sub GenReport()

        If FigLst.SelectedItems.Count = 0 Then Exit Sub

        Dim FigDic As New Dictionary(Of String, String) : Dim FigPts As New Dictionary(Of String, List(Of Point3d))

        Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            For FigIdx As Integer = 0 To FigLst.SelectedItems.Count - 1

                Dim FigNam As String = FigLst.SelectedItems(FigIdx)
                Dim FigOid As ObjectId = NamDic(FigNam)
                Dim FigEnt As Entity = FigOid.GetObject(OpenMode.ForRead)

                ' Each figure's boundary points are collected under its list name. The name keys
                ' tie the surface results back to FigDic descriptions below.
                Dim FigPtLst As List(Of Point3d) = SupExtEntity.Points(FigEnt, New PointParms(-1.0))
                Dim FigNamDsc As GenStrings.StringPair = GenFigures.GetNameDesc(FigEnt)
                FigDic.Add(FigNam, FigNamDsc.Item2) : FigPts.Add(FigNam, FigPtLst)

                StaLab.Text = "Evaluating Figure (" & FigNam & ") ... " : GenSystem.DoEvents()

            Next

            StaLab.Text = "Evaluating Figures ... Done." : GenSystem.DoEvents()

            ' The spacing value is passed through to the surface query. The keys of the result are
            ' figure names, which the loop below looks up in FigDic.
            Dim PtDicLst As Dictionary(Of String, List(Of Point3d)) : PtDicLst = Surfaces.Points.InBoundaries(SurLst.Text, FigPts, CDbl(SpcVal.Value))

            If PtDicLst.Count > 0 Then

                ' The header and table are rebuilt only when some figure has surface points;
                ' otherwise the previous report fields are kept.
                RepHdr = New Dictionary(Of String, String)
                RepHdr.Add("Drawing:", SupExtEditor.DwgFull(SupExtEditor.ActEdt))
                RepHdr.Add("Date/Time:", Format(Now, "Long Date") & "  " & Format(Now, "Long Time"))

                RepTbl = New DataTable
                RepTbl.Columns.Add("Name", GetType(String))

                ' Report type 0 splits each figure's elevations into bands of the range interval.
                ' Type 1 gives one summary row per figure.
                Select Case RepLst.SelectedIndex
                    Case 0
                        RepTbl.Columns.Add("RngMin", GetType(Double))
                        RepTbl.Columns.Add("RngMax", GetType(Double))
                        RepTbl.Columns.Add("MinElv", GetType(Double))
                        RepTbl.Columns.Add("MaxElv", GetType(Double))
                        RepTbl.Columns.Add("AvgElv", GetType(Double))
                        RepTbl.Columns.Add("MedElv", GetType(Double))
                        RepTbl.Columns.Add("Description", GetType(String))
                    Case 1
                        RepTbl.Columns.Add("MinElv", GetType(Double))
                        RepTbl.Columns.Add("MaxElv", GetType(Double))
                        RepTbl.Columns.Add("AvgElv", GetType(Double))
                        RepTbl.Columns.Add("MedElv", GetType(Double))
                        RepTbl.Columns.Add("Description", GetType(String))
                End Select

                For Each PtPair As KeyValuePair(Of String, List(Of Point3d)) In PtDicLst

                    Dim Rows As DataRow

                    Select Case RepLst.SelectedIndex

                        Case 0
                            ' Seq counts the band rows for one figure so that its name and
                            ' description appear only on its first row.
                            Dim Seq As Integer = 1
                            Dim ZVals As List(Of Double) = SupExtPoint3d.Elevations(PtPair.Value)
                            ' RoundBy is given the negated interval for the lower limit and the
                            ' positive interval for the upper limit. The band loop then runs
                            ' between these two values.
                            Dim MinVal As Double = GenDouble.RoundBy(GenDouble.Minimum(ZVals), -CDbl(RngVal.Value))
                            Dim MaxVal As Double = GenDouble.RoundBy(GenDouble.Maximum(ZVals), +CDbl(RngVal.Value))
                            ' With a lower value of 100, an upper value of 130 and an interval of
                            ' 10, MinRng takes 100, 110 and 120, giving bands 100–110, 110–120 and
                            ' 120–130.
                            For MinRng As Double = MinVal To MaxVal - CDbl(RngVal.Value) Step CDbl(RngVal.Value)
                                Dim ElvLst As New List(Of Double)
                                Dim MaxRng As Double = MinRng + CDbl(RngVal.Value)
                                For Each ZVal As Double In ZVals
                                    ' Both band limits are inclusive, so an elevation exactly on a
                                    ' limit, such as 110, is counted in both neighbouring bands.
                                    If ZVal >= MinRng AndAlso ZVal <= MaxRng Then ElvLst.Add(ZVal)
                                Next
                                Rows = RepTbl.Rows.Add()
                                If Seq = 1 Then Rows.Item("Name") = PtPair.Key : Rows.Item("Description") = FigDic(PtPair.Key)
                                Rows.Item("RngMin") = MinRng
                                Rows.Item("RngMax") = MaxRng
                                Rows.Item("MinElv") = GenDouble.Minimum(ElvLst)
                                Rows.Item("MaxElv") = GenDouble.Maximum(ElvLst)
                                Rows.Item("AvgElv") = GenDouble.Average(ElvLst)
                                Rows.Item("MedElv") = GenDouble.Median(ElvLst)
                                Seq = Seq + 1
                            Next

                        ' One row per figure, with statistics over all its elevations.
                        Case 1
                            Dim ZVals As List(Of Double) = SupExtPoint3d.Elevations(PtPair.Value)
                            Rows = RepTbl.Rows.Add()
                            Rows.Item("Name") = PtPair.Key
                            Rows.Item("MinElv") = GenDouble.Minimum(ZVals)
                            Rows.Item("MaxElv") = GenDouble.Maximum(ZVals)
                            Rows.Item("AvgElv") = GenDouble.Average(ZVals)
                            Rows.Item("MedElv") = GenDouble.Median(ZVals)
                            Rows.Item("Description") = FigDic(PtPair.Key)

                    End Select


                Next

            End If

        End Using

        ' The report is rendered with the fields just set, and these same fields are what the
        ' formatting handlers re-render later.
        RepTit = "Figure Summary Report"
        GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, Nothing)
        SupExtEditor.ActEdt.UpdateScreen() : GenSystem.DoEvents()

    End Sub

    Private Sub RepGen_Click(sender As Object, e As EventArgs) Handles RepGen.Click

        GenReport()

    End Sub

    ''' <summary>
    ''' The range interval applies only to the banded report type, so its controls are enabled only
    ''' for index 0.
    ''' </summary>
    Private Sub RepLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RepLst.SelectedIndexChanged

        RngLbl.Enabled = IIf(RepLst.SelectedIndex = 0, True, False)
        RngVal.Enabled = IIf(RepLst.SelectedIndex = 0, True, False)

    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click

        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)

    End Sub


    ''' <summary>
    ''' Returns the sorted surface elevations inside one figure. A spacing of 0 uses the surface's
    ''' own points; any other spacing uses a regular grid of sample points.
    ''' </summary>
    Private Function GetElevList(FigExt As Extents3d, FigPts As List(Of Point3d)) As List(Of Double)

        Dim PtsChk As New List(Of Point3d)

        ' Takes the surface points inside the figure's extents, then keeps only those the figure
        ' boundary encloses.
        If CDbl(SpcVal.Value) = 0 Then

            Dim CutPts As List(Of Point3d) = Surfaces.Points.InExtents(SurLst.Text, FigExt)
            For Each CutPt As Point3d In CutPts
                If SupExtPoint3d.Encloses(FigPts, CutPt, True) Then PtsChk.Add(CutPt)
            Next

        Else

            ' The grid limits come from the figure extents, passed through RoundBy with the
            ' spacing: negated for the minimum corner and positive for the maximum corner.
            Dim ChkPt As New Point3d
            Dim PtsYVal As Double = GenDouble.RoundBy(FigExt.MinPoint.Y, -CDbl(SpcVal.Value))
            Dim PtsXVal As Double = GenDouble.RoundBy(FigExt.MinPoint.X, -CDbl(SpcVal.Value))
            Dim PtmYVal As Double = GenDouble.RoundBy(FigExt.MaxPoint.Y, +CDbl(SpcVal.Value))
            Dim PtmXVal As Double = GenDouble.RoundBy(FigExt.MaxPoint.X, +CDbl(SpcVal.Value))

            ' Grid points start at Z 0 and are kept only if the figure boundary encloses them.
            ' Their elevations are filled in afterwards.
            For PtyVal As Double = PtsYVal To PtmYVal Step CDbl(SpcVal.Value)
                For PtxVal As Double = PtsXVal To PtmXVal Step CDbl(SpcVal.Value)
                    Dim PtlVal As New Point3d(PtxVal, PtyVal, 0)
                    If SupExtPoint3d.Encloses(FigPts, PtlVal, False) Then PtsChk.Add(PtlVal)
                Next
            Next

            ' Surfaces.ElevatePoints sets the Z value of each point in the list. Points whose Z
            ' comes back as -9999 are collected for removal.
            Surfaces.ElevatePoints(PtsChk, SurLst.Text)
            Dim BadPts As New List(Of Integer)
            For PtIdx As Integer = 0 To PtsChk.Count - 1
                If PtsChk(PtIdx).Z = -9999 Then BadPts.Add(PtIdx)
            Next

            ' Removal runs from the highest index down, so earlier indexes stay valid. With bad
            ' indexes 2 and 5, index 5 is removed first and index 2 still names the same point.
            For PtIdx As Integer = BadPts.Count - 1 To 0 Step -1 : PtsChk.RemoveAt(BadPts(PtIdx)) : Next

        End If

        ' Sorting the result puts the lowest elevation first in the returned list.
        GetElevList = SupExtPoint3d.Elevations(PtsChk) : GetElevList.Sort()

    End Function

#Region "Toolbar"

    Private Sub TbrBro_Click(sender As Object, e As EventArgs) Handles TbrBro.Click

        GenBrowser.SendToBrowser(WebWin)

    End Sub

    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click

        GenBrowser.SendToClipboard(WebWin)

    End Sub

    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click

        GenBrowser.SendToExcel(WebWin)

    End Sub

    ''' <summary>
    ''' Exports the last report table to a file through a temporary grid. If no report has been
    ''' generated yet, it shows a warning instead.
    ''' </summary>
    Private Sub TbrExp_Click(sender As Object, e As EventArgs) Handles TbrExp.Click

        If RepTbl IsNot Nothing Then

            Using Grid As DataGridView = New DataGridView

                Grid.AllowUserToAddRows = False
                GenDataGrid.FillFromData(Grid, RepTbl)

                GenDataGrid.SendToFile(Grid)

            End Using

        Else

            MsgBox("No Report Data Generated", vbOKOnly + vbExclamation, Me.Text)

        End If


    End Sub

    Private Sub TbrMtx_Click(sender As Object, e As EventArgs) Handles TbrMtx.Click

        ExtBrowser.SendToMtext(WebWin)

    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click

        WebWin.ShowSaveAsDialog()

    End Sub

    ''' <summary>
    ''' The form is hidden while the report table is sent to the drawing as a table, then shown
    ''' again.
    ''' </summary>
    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click

        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)

        Using Grid As DataGridView = New DataGridView
            GenDataGrid.FillFromData(Grid, RepTbl) : SupExtDataGrid.SendToTable(Grid)
        End Using

        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click

        GenBrowser.SendToWord(WebWin)

    End Sub

    ''' <summary>
    ''' Each formatting handler saves its setting and then re-renders the stored report so the
    ''' change shows at once. During Load, IsInit stops both steps.
    ''' </summary>
    Private Sub HtmBdr_CheckedChanged(sender As Object, e As EventArgs) Handles HtmBdr.CheckedChanged

        If Not IsInit Then GenBrowser.SetReportBorder(WebWin, HtmBdr.Checked) : GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, Nothing)

    End Sub

    Private Sub HtmFnt_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HtmFnt.SelectedIndexChanged

        If Not IsInit Then GenBrowser.SetReportFont(WebWin, HtmFnt.Text) : GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, Nothing)

    End Sub

    Private Sub HtmPad_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HtmPad.SelectedIndexChanged

        If Not IsInit Then GenBrowser.SetReportPadding(WebWin, CInt(HtmPad.Text)) : GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, Nothing)

    End Sub

    Private Sub HtmSiz_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HtmSiz.SelectedIndexChanged

        ' Only the first character of the size entry is read as the size number, so sizes are
        ' limited to one digit.
        If Not IsInit Then GenBrowser.SetReportSize(WebWin, CInt(HtmSiz.Text.Substring(0, 1))) : GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, Nothing)

    End Sub

    Private Sub NumDec_SelectedIndexChanged(sender As Object, e As EventArgs) Handles NumDec.SelectedIndexChanged

        If Not IsInit Then GenBrowser.SetReportDecimals(WebWin, CInt(NumDec.Text)) : GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, Nothing)

    End Sub

    Private Sub UseCom_CheckedChanged(sender As Object, e As EventArgs) Handles UseCom.CheckedChanged

        If Not IsInit Then GenBrowser.SetReportCommas(WebWin, UseCom.Checked) : GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, Nothing)

    End Sub

#End Region

End Class
