Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Volumes between contour elevations from their areas: the closed contours chosen are summed
''' by elevation, and each slice between two elevations holds the average of its two areas times
''' its height (average end area), added up from the lowest elevation.
''' </summary>
Public Class PlcVolumes

    ''' <summary>
    ''' Holds the last computed table; it stays Nothing until a selection yields two elevations, and
    ''' TbrTbl_Click checks for that.
    ''' </summary>
    Private VolTbl As DataTable

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        Me.KeyPreview = True

    End Sub

    Private Sub CntSel_Click(sender As Object, e As EventArgs) Handles CntSel.Click

        Dim CntLst As List(Of ObjectId) = PlcCmdUtils.ContourSelect(Me)
        ' * Areas of the closed contours summed by elevation
        Dim AreDic As New SortedDictionary(Of Double, Double)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each CntOid As ObjectId In CntLst
                Dim CntPln As Polyline = ActTrn.GetObject(CntOid, OpenMode.ForRead)
                ' Open contours enclose no area and are skipped.
                If Not CntPln.Closed Then Continue For
                ' The keys are exact doubles, so 100.0 and 100.0000001 make separate elevations.
                If Not AreDic.ContainsKey(CntPln.Elevation) Then AreDic.Add(CntPln.Elevation, 0.0)
                ' Abs keeps every contribution to the sum non-negative.
                AreDic(CntPln.Elevation) += Math.Abs(CntPln.Area)
            Next
            ActTrn.Commit()
        End Using
        ' A single elevation makes no slice, so the table is left as it was.
        If AreDic.Count < 2 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Closed Contours At Two Elevations Or More Needed !!!", True)
            Exit Sub
        End If

        VolTbl = New DataTable
        VolTbl.Columns.Add("Elevation", GetType(Double))
        VolTbl.Columns.Add("Area", GetType(Double))
        VolTbl.Columns.Add("Volume", GetType(Double))
        VolTbl.Columns.Add("Cumulative", GetType(Double))
        ' SortedDictionary keys come out in ascending order, so each slice pairs neighbouring
        ' elevations from the lowest up.
        Dim ElvLst As List(Of Double) = AreDic.Keys.ToList
        Dim SumVol As Double = 0.0
        For ElvIdx As Integer = 0 To ElvLst.Count - 1
            Dim SlcVol As Double = 0.0
            ' With an area of 100 at elevation 10 and 60 at elevation 12, the slice is (100 + 60)
            ' / 2 * 2 = 160; the first row has no slice below it and gets 0.
            If ElvIdx > 0 Then SlcVol = (AreDic(ElvLst(ElvIdx - 1)) + AreDic(ElvLst(ElvIdx))) / 2 * (ElvLst(ElvIdx) - ElvLst(ElvIdx - 1))
            SumVol += SlcVol
            ' Each row's Volume is the slice just below it, and Cumulative runs from the lowest
            ' elevation up to that row.
            VolTbl.Rows.Add(ElvLst(ElvIdx), AreDic(ElvLst(ElvIdx)), SlcVol, SumVol)
        Next
        VolGrd.DataSource = VolTbl
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Elevations " & ElvLst.First.ToString("0.###") & " To " & ElvLst.Last.ToString("0.###") & "  Volume: " & SumVol.ToString("0.000"), True)

    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click

        ' Before any computation there is no table to send.
        If VolTbl Is Nothing Then Exit Sub
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        SupExtDataGrid.SendToTable(VolGrd)
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    Private Sub CntCls_Click(sender As Object, e As EventArgs) Handles CntCls.Click

        Me.Close()

    End Sub

End Class
