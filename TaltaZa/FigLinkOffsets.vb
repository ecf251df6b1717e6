Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput

''' <summary>
''' Draws offset figures from a base figure, one per grid row (horizontal offset, vertical
''' difference or slope), and links them to it: the base carries DSMW_UPDATE "FLO" and the
''' DSMW_FEALNKOFS list that AppCommand.ObjectUpdate reads to redraw the offsets when the base
''' changes.
''' </summary>
Public Class FigLinkOffsets

    Private ObjKey As String = "FigLnkOfs"
    Private BasOid As ObjectId = ObjectId.Null

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        UseSlp.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "UseSlp", False)
        FloDir.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "FloDir", "Normal")
        ' * Rows are stored as "offset¦difference", one key per row
        Dim RowCnt As Integer = GenRegistry.RegGetValue("TaltaZa", ObjKey, "OfsCnt", 0)
        For RowIdx As Integer = 0 To RowCnt - 1
            Dim SubLst() As String = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "Ofs" & Format(RowIdx, "000"), "0¦0")).Split("¦"c)
            OfsGrd.Rows.Add(SubLst(0), SubLst(1))
        Next

    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        GenRegistry.RegPutValue("TaltaZa", ObjKey, "UseSlp", UseSlp.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FloDir", FloDir.Text)
        Dim RowLst As List(Of Double()) = OffsetRows()
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OfsCnt", RowLst.Count)
        For RowIdx As Integer = 0 To RowLst.Count - 1
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "Ofs" & Format(RowIdx, "000"), RowLst(RowIdx)(0).ToString & "¦" & RowLst(RowIdx)(1).ToString)
        Next

    End Sub

    ''' <summary>Return the grid rows holding a number in both cells, as (offset, difference or slope)</summary>
    Private Function OffsetRows() As List(Of Double())
        OffsetRows = New List(Of Double())
        For Each CurRow As System.Windows.Forms.DataGridViewRow In OfsGrd.Rows
            Dim OfsVal As Double, DifVal As Double
            If Double.TryParse(CStr(CurRow.Cells(0).Value), OfsVal) AndAlso Double.TryParse(CStr(CurRow.Cells(1).Value), DifVal) Then
                OffsetRows.Add(New Double() {OfsVal, DifVal})
            End If
        Next
    End Function

    Private Sub SelObj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelObj.Click

        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Base Figure: ")
        EntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
        EntOpt.AddAllowedClass(GetType(Curve), False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status = PromptStatus.OK Then
            BasOid = EntRes.ObjectId
            ResStr.Text = "Base Figure: " & BasOid.Handle.ToString
        End If
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    Private Sub AddRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddRow.Click

        OfsGrd.Rows.Add("0.0", "0.0")

    End Sub

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click

        Dim RowLst As List(Of Double()) = OffsetRows()
        If BasOid.IsNull OrElse RowLst.Count = 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Select a Base Figure and Enter Offsets !!!", True)
            Exit Sub
        End If

        ' * "N" or "R", the form SupExtCurve.Offsets and the FLO update read
        Dim SftTyp As String = Microsoft.VisualBasic.Left(FloDir.Text, 1)
        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_FEALNKOFS")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BasCrv As Curve = ActTrn.GetObject(BasOid, OpenMode.ForWrite)
            Dim LnkBuf As New ResultBuffer(New TypedValue(1001, "DSMW_FEALNKOFS"), New TypedValue(1000, "1.0"), New TypedValue(1000, SftTyp), New TypedValue(1070, CShort(RowLst.Count)))
            For Each CurRow As Double() In RowLst
                ' * A slope (%) gives the vertical difference over the horizontal offset, e.g. 2% over 10 is 0.2
                Dim ElvDif As Double = If(UseSlp.Checked, Math.Abs(CurRow(0)) * CurRow(1) / 100.0, CurRow(1))
                Dim OfsLst As List(Of ObjectId) = SupExtCurve.Offsets(BasCrv, SftTyp, CurRow(0), ElvDif)
                ' * Only a single offset curve can be linked; a zero handle is skipped by the update
                Dim OfsHnd As String = "0"
                If OfsLst.Count = 1 Then OfsHnd = OfsLst(0).Handle.ToString
                LnkBuf.Add(New TypedValue(1040, CurRow(0)))
                LnkBuf.Add(New TypedValue(1040, ElvDif))
                LnkBuf.Add(New TypedValue(1000, OfsHnd))
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Offset " & CurRow(0).ToString & " / " & ElvDif.ToString & " Linked: " & OfsHnd, True)
            Next
            BasCrv.XData = New ResultBuffer(New TypedValue(1001, "DSMW_UPDATE"), New TypedValue(1000, "FLO"))
            BasCrv.XData = LnkBuf
            ActTrn.Commit()
        End Using

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

End Class
