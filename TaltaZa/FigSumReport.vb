Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Summary report of the drawing's figures: one row per chosen figure with its vertices, plan
''' length, area (closed figures), lowest and highest elevation and description, and totals.
''' </summary>
Public Class FigSumReport

    ''' <summary>
    ''' The report's title, header, table and footer are kept in fields so that a change of decimals
    ''' can rebuild the report; RepTbl stays Nothing until the first report is built.
    ''' </summary>
    Private RepTit As String = "Figure Summary Report"
    Private RepHdr As Dictionary(Of String, String)
    Private RepTbl As DataTable
    Private RepFtr As Dictionary(Of String, String)

    ''' <summary>Listed figure names to their ids; a figure without a name is listed by its handle.</summary>
    Private NamDic As New Dictionary(Of String, ObjectId)

    ''' <summary>
    ''' Registry subkey and help topic key of this report.
    ''' </summary>
    Private ObjKey As String = "FigSumRep"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' KeyPreview is set at the end of Load, so Escape closes the form from any control.
        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text

        ' * List every figure of the drawing
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(New SelectionFilter({New TypedValue(0, "ARC,LINE,POLYLINE,LWPOLYLINE")}))
        ' Nothing is listed when the drawing holds none of the four figure types.
        If SelRes.Status = PromptStatus.OK Then
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For Each FigOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim FigEnt As Entity = ActTrn.GetObject(FigOid, OpenMode.ForRead)
                    Dim FigNam As String = GenFigures.GetNameDesc(FigEnt).Item1
                    ' A second figure with a name already listed falls back to its handle, which
                    ' keeps the dictionary keys unique so that Add does not throw.
                    If Not GenStrings.IsValid(FigNam) OrElse NamDic.ContainsKey(FigNam) Then FigNam = FigEnt.Handle.ToString
                    ' The list text is the dictionary key, and GenReport uses it to find the
                    ' figure again.
                    NamDic.Add(FigNam, FigOid) : FigLst.Items.Add(FigNam)
                Next
                ActTrn.Commit()
            End Using
        End If

        ' SelectedIndex is set to the number of decimals last used in the browser. The change
        ' event this fires builds nothing yet, because RepTbl is still Nothing.
        NumDec.SelectedIndex = GenBrowser.ReportDecimals(WebWin)
        ' Every figure starts out selected, but no report is built until RepGen is pressed.
        FigAll.PerformClick()
        Me.KeyPreview = True

    End Sub

    Private Sub FigAll_Click(sender As Object, e As EventArgs) Handles FigAll.Click

        For FigIdx As Integer = 0 To FigLst.Items.Count - 1 : FigLst.SetSelected(FigIdx, True) : Next

    End Sub

    Private Sub RepGen_Click(sender As Object, e As EventArgs) Handles RepGen.Click

        GenReport()

    End Sub

    ''' <summary>
    ''' Builds the report table from the selected figures and shows it.
    ''' </summary>
    Private Sub GenReport()

        ' With nothing selected, the report already shown stays as it is.
        If FigLst.SelectedItems.Count = 0 Then Exit Sub

        RepHdr = New Dictionary(Of String, String)
        RepHdr.Add("Drawing:", SupExtEditor.DwgFull(SupExtEditor.ActEdt))
        RepHdr.Add("Date/Time:", Format(Now, "Long Date") & "  " & Format(Now, "Long Time"))

        RepTbl = New DataTable
        RepTbl.Columns.Add("Name", GetType(String))
        RepTbl.Columns.Add("Layer", GetType(String))
        RepTbl.Columns.Add("Vertices", GetType(Integer))
        RepTbl.Columns.Add("Length", GetType(Double))
        ' The Area cell is left empty (DBNull) for open figures, since it is set only in the
        ' closed branch.
        RepTbl.Columns.Add("Area", GetType(Double))
        RepTbl.Columns.Add("MinElv", GetType(Double))
        RepTbl.Columns.Add("MaxElv", GetType(Double))
        RepTbl.Columns.Add("Description", GetType(String))

        Dim SumLen As Double = 0.0, SumAre As Double = 0.0

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            ' Rows follow the order of the selected items in the list.
            For Each FigNam As String In FigLst.SelectedItems

                Dim FigEnt As Entity = ActTrn.GetObject(NamDic(FigNam), OpenMode.ForRead)
                Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(FigEnt)
                ' The elevation list has one Z value per vertex, and MinElv and MaxElv are taken
                ' from it.
                Dim ElvLst As List(Of Double) = VtxLst.Select(Function(CurVtx) CurVtx.Point.Z).ToList

                Dim RowVal As DataRow = RepTbl.Rows.Add()
                RowVal.Item("Name") = FigNam
                RowVal.Item("Layer") = FigEnt.Layer
                RowVal.Item("Vertices") = VtxLst.Count
                Dim FigLen As Double = SupExtCurve.Length2D(FigEnt)
                RowVal.Item("Length") = FigLen : SumLen += FigLen
                ' * Only a closed figure has an area
                If SupExtEntity.IsClosed(FigEnt) Then
                    ' Abs keeps the area non-negative whichever sign Area2D returns, so the total
                    ' adds up sizes.
                    Dim FigAre As Double = Math.Abs(SupExtEntity.Area2D(FigEnt))
                    RowVal.Item("Area") = FigAre : SumAre += FigAre
                End If
                RowVal.Item("MinElv") = GenDouble.Minimum(ElvLst)
                RowVal.Item("MaxElv") = GenDouble.Maximum(ElvLst)
                RowVal.Item("Description") = GenFigures.GetNameDesc(FigEnt).Item2

            Next

            ' The figures were only read, so committing just closes the transaction.
            ActTrn.Commit()
        End Using

        ' The footer totals are formatted from the browser's decimals and comma settings.
        Dim NumFmt As String = GenFormat.FormatStr(GenBrowser.ReportDecimals(WebWin), GenBrowser.ReportCommas(WebWin))
        RepFtr = New Dictionary(Of String, String)
        ' The figure count is the number of rows built, one per selected list item.
        RepFtr.Add("Figures:", RepTbl.Rows.Count.ToString)
        RepFtr.Add("Total Length:", SumLen.ToString(NumFmt))
        RepFtr.Add("Total Area:", SumAre.ToString(NumFmt))

        GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, RepFtr)

    End Sub

#Region "Toolbar"

    Private Sub NumDec_SelectedIndexChanged(sender As Object, e As EventArgs) Handles NumDec.SelectedIndexChanged
        GenBrowser.SetReportDecimals(WebWin, CInt(NumDec.Text))
        ' The report is rebuilt only once one exists, and the rebuild uses whatever figures are
        ' selected at that moment.
        If RepTbl IsNot Nothing Then GenReport()
    End Sub

    Private Sub TbrBro_Click(sender As Object, e As EventArgs) Handles TbrBro.Click
        GenBrowser.SendToBrowser(WebWin)
    End Sub

    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        GenBrowser.SendToClipboard(WebWin)
    End Sub

    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        GenBrowser.SendToExcel(WebWin)
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        WebWin.ShowSaveAsDialog()
    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click

        ' A table can be placed only after a report is built; a throwaway grid carries RepTbl to
        ' SendToTable and is disposed afterwards.
        If RepTbl Is Nothing Then Exit Sub
        ' Placing the table needs a pick in the drawing, so the form is hidden around it.
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Using Grid As DataGridView = New DataGridView
            GenDataGrid.FillFromData(Grid, RepTbl) : SupExtDataGrid.SendToTable(Grid)
        End Using
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        GenBrowser.SendToWord(WebWin)
    End Sub

    Private Sub TbrHlp_Click(sender As Object, e As EventArgs) Handles TbrHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

#End Region

End Class
