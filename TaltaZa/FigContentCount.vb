Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Counts the contents of picked figures: one grid row per figure with its vertices, segments
''' and the arcs among them, and the totals on the status line and the command line.
''' </summary>
Public Class FigContentCount

    ''' <summary>
    ''' Registry subkey for the saved UseFmt setting, and the topic key handed to ShowHelp by the
    ''' help button.
    ''' </summary>
    Private ObjKey As String = "FigConCnt"

    ''' <summary>
    ''' Stores the formatting choice so that the next Load restores it; Load falls back to True when
    ''' nothing is saved yet.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        GenRegistry.RegPutValue("TaltaZa", ObjKey, "UseFmt", UseFmt.Checked)

    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The dark colours are applied only when the editor reports a dark theme, so the form
        ' matches the host window.
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' The product prefix is added to the title only when no debugger is attached.
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text

        UseFmt.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "UseFmt", True)
        ' With KeyPreview on, the form sees Escape before the focused control does, so
        ' MainForm_KeyDown can close it from anywhere on the form.
        Me.KeyPreview = True

    End Sub

    ''' <summary>
    ''' Picks the figures and fills the grid. A closed figure counts its closing leg as a segment.
    ''' </summary>
    Private Sub FigSel_Click(sender As Object, e As EventArgs) Handles FigSel.Click

        ' The form is hidden so the user can pick in the drawing; FormShow at the end runs
        ' whatever the prompt returns, so a cancelled pick still brings the form back.
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)

        ' Group code 0 filters on entity type names, so only these four kinds of object can enter
        ' the selection.
        Dim SelFlt As New SelectionFilter({New TypedValue(0, "ARC,LINE,POLYLINE,LWPOLYLINE")})
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)

        If SelRes.Status = PromptStatus.OK Then

            ' The grid and totals are reset only after a successful pick, so cancelling keeps the
            ' previous counts on screen.
            CntGrd.Rows.Clear()
            Dim SumVtx As Integer = 0, SumSeg As Integer = 0, SumArc As Integer = 0

            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                For Each FigOid As ObjectId In SelRes.Value.GetObjectIds

                    Dim FigEnt As Entity = ActTrn.GetObject(FigOid, OpenMode.ForRead)
                    Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(FigEnt)
                    Dim FigCls As Boolean = SupExtEntity.IsClosed(FigEnt)

                    ' * Segments run from each vertex to the next, and back to the start when closed
                    Dim SegCnt As Integer = If(FigCls, VtxLst.Count, VtxLst.Count - 1)
                    ' A segment is an arc when its starting vertex has a bulge: an open figure
                    ' with bulges 0, 0.5, 0, 0.3 has SegCnt 3, checks indices 0 to 2 and gets
                    ' ArcCnt 1; closed, it checks all four and gets 2.
                    Dim ArcCnt As Integer = 0
                    For VtxIdx As Integer = 0 To SegCnt - 1
                        If VtxLst(VtxIdx).Bulge <> 0 Then ArcCnt += 1
                    Next

                    Dim FigNam As String = GenFigures.GetNameDesc(FigEnt).Item1
                    ' A figure whose DSMW_XDATA name fails GenStrings.IsValid is listed by its
                    ' handle instead.
                    If Not GenStrings.IsValid(FigNam) Then FigNam = FigEnt.Handle.ToString
                    ' Columns are name, type, layer, vertices, segments, straight lines (segments
                    ' minus arcs), arcs and closed flag.
                    CntGrd.Rows.Add(FigNam, FigEnt.GetType.Name, FigEnt.Layer, VtxLst.Count, SegCnt, SegCnt - ArcCnt, ArcCnt, If(FigCls, "Yes", "No"))

                    SumVtx += VtxLst.Count : SumSeg += SegCnt : SumArc += ArcCnt

                Next

                ' The figures were only read, so committing just ends the transaction.
                ActTrn.Commit()
            End Using

            ' The figure count comes from the grid, which has one row per selected object.
            Dim SumStr As String = "Figures: " & CntGrd.Rows.Count & "  Vertices: " & SumVtx & "  Segments: " & SumSeg & "  Lines: " & (SumSeg - SumArc) & "  Arcs: " & SumArc
            StaLab.Text = SumStr
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & SumStr, True)

        End If

        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

#Region "Toolbar"

    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        GenDataGrid.SendToClipboard(CntGrd)
    End Sub

    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        ' Only the Excel and Word exports take the formatting choice.
        GenDataGrid.SendToExcel(CntGrd, UseFmt.Checked)
    End Sub

    Private Sub TbrFil_Click(sender As Object, e As EventArgs) Handles TbrFil.Click
        GenDataGrid.SendToFile(CntGrd)
    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click
        ' Placing a table needs a pick in the drawing, so the form steps aside for it.
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        SupExtDataGrid.SendToTable(CntGrd)
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
    End Sub

    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        GenDataGrid.SendToWord(CntGrd, UseFmt.Checked)
    End Sub

    Private Sub TbrHlp_Click(sender As Object, e As EventArgs) Handles TbrHlp.Click
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub

#End Region

End Class
