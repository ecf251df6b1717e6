Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Summary report of the drawing's parcels: one row per chosen parcel with its description,
''' courses, perimeter and area, and the totals.
''' </summary>
Public Class ParSumReport

    ''' <summary>
    ''' Title passed to the browser report.
    ''' </summary>
    Private RepTit As String = "Parcel Summary Report"
    ''' <summary>
    ''' Kept after each report so TbrTbl can send the last one to a drawing table; Nothing until the
    ''' first report.
    ''' </summary>
    Private RepTbl As DataTable

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text

        ' * List every parcel of the drawing, all chosen
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' The parcel names are read inside a transaction because Parcels members need one.
            For Each ParNam As String In Parcels.List : ParLst.Items.Add(ParNam) : Next
            ActTrn.Commit()
        End Using
        ' The select-all handler is reused so the list opens with every parcel chosen.
        ParAll.PerformClick()
        Me.KeyPreview = True

    End Sub

    Private Sub ParAll_Click(sender As Object, e As EventArgs) Handles ParAll.Click

        For ParIdx As Integer = 0 To ParLst.Items.Count - 1 : ParLst.SetSelected(ParIdx, True) : Next

    End Sub

    Private Sub RepGen_Click(sender As Object, e As EventArgs) Handles RepGen.Click

        ' With nothing selected, no report is made and any earlier RepTbl is kept.
        If ParLst.SelectedItems.Count = 0 Then Exit Sub

        Dim RepHdr As New Dictionary(Of String, String)
        RepHdr.Add("Drawing:", SupExtEditor.DwgFull(SupExtEditor.ActEdt))
        RepHdr.Add("Date/Time:", Format(Now, "Long Date") & "  " & Format(Now, "Long Time"))

        ' Each report builds a new table, replacing the one TbrTbl would send.
        RepTbl = New DataTable
        RepTbl.Columns.Add("Parcel", GetType(String))
        RepTbl.Columns.Add("Description", GetType(String))
        RepTbl.Columns.Add("Courses", GetType(Integer))
        RepTbl.Columns.Add("Perimeter", GetType(Double))
        RepTbl.Columns.Add("Area", GetType(Double))

        Dim SumPer As Double = 0.0, SumAre As Double = 0.0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each ParNam As String In ParLst.SelectedItems
                Dim ParInf As Parcels.ParcelInfo = Parcels.GetData(ParNam, False)
                ' A parcel without a boundary is checked before Rows.Add, so it leaves no empty
                ' row.
                If ParInf.PlnObj Is Nothing Then Continue For
                Dim RowVal As DataRow = RepTbl.Rows.Add()
                Using ParInf.PlnObj
                    ' * A curve course counts its arc length in the perimeter
                    Dim ParPer As Double = ParInf.PlnObj.Length, ParAre As Double = Math.Abs(ParInf.PlnObj.Area)
                    RowVal.Item("Parcel") = ParNam
                    RowVal.Item("Description") = Parcels.Description(ParNam)
                    ' The boundary is closed, so each vertex begins one course: 4 vertices make 4
                    ' courses.
                    RowVal.Item("Courses") = ParInf.PlnObj.NumberOfVertices
                    RowVal.Item("Perimeter") = ParPer : SumPer += ParPer
                    RowVal.Item("Area") = ParAre : SumAre += ParAre
                End Using
            Next
            ActTrn.Commit()
        End Using

        ' The format follows the browser's decimal and comma settings; it applies only to the
        ' footer and the echo, while the table keeps unformatted doubles.
        Dim NumFmt As String = GenFormat.FormatStr(GenBrowser.ReportDecimals(WebWin), GenBrowser.ReportCommas(WebWin))
        Dim RepFtr As New Dictionary(Of String, String)
        RepFtr.Add("Parcels:", RepTbl.Rows.Count.ToString)
        RepFtr.Add("Total Perimeter:", SumPer.ToString(NumFmt))
        RepFtr.Add("Total Area:", SumAre.ToString(NumFmt))
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcels: " & RepTbl.Rows.Count & "  Total Area: " & SumAre.ToString(NumFmt), True)

        GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, RepFtr)

    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click

        ' Nothing can be sent before the first report exists.
        If RepTbl Is Nothing Then Exit Sub
        ' The form is hidden while the table goes to the drawing and is shown again afterwards.
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Using Grid As DataGridView = New DataGridView
            GenDataGrid.FillFromData(Grid, RepTbl) : SupExtDataGrid.SendToTable(Grid)
        End Using
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

End Class
