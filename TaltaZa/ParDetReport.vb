Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Detail report of the drawing's parcels: one row per course of each chosen parcel, a line by
''' its bearing and distance, a curve also by its radius, delta and arc length, and the parcel's
''' area.
''' </summary>
Public Class ParDetReport

    Private RepTit As String = "Parcel Detail Report"
    ''' <summary>
    ''' Holds the last generated report so the table button can send it; it stays Nothing until a
    ''' report has been generated.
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
            For Each ParNam As String In Parcels.List : ParLst.Items.Add(ParNam) : Next
            ActTrn.Commit()
        End Using
        ' Clicking the button in code selects every listed parcel, so a report can be generated
        ' right away.
        ParAll.PerformClick()
        Me.KeyPreview = True

    End Sub

    Private Sub ParAll_Click(sender As Object, e As EventArgs) Handles ParAll.Click

        For ParIdx As Integer = 0 To ParLst.Items.Count - 1 : ParLst.SetSelected(ParIdx, True) : Next

    End Sub

    Private Sub RepGen_Click(sender As Object, e As EventArgs) Handles RepGen.Click

        ' With nothing chosen, no report is made and any earlier table is kept.
        If ParLst.SelectedItems.Count = 0 Then Exit Sub

        Dim RepHdr As New Dictionary(Of String, String)
        RepHdr.Add("Drawing:", SupExtEditor.DwgFull(SupExtEditor.ActEdt))
        ' The named Long Date and Long Time formats follow the current culture.
        RepHdr.Add("Date/Time:", Format(Now, "Long Date") & "  " & Format(Now, "Long Time"))

        RepTbl = New DataTable
        RepTbl.Columns.Add("Parcel", GetType(String))
        RepTbl.Columns.Add("Course", GetType(Integer))
        RepTbl.Columns.Add("Bearing", GetType(String))
        RepTbl.Columns.Add("Distance", GetType(Double))
        RepTbl.Columns.Add("Radius", GetType(Double))
        RepTbl.Columns.Add("Delta", GetType(String))
        RepTbl.Columns.Add("ArcLength", GetType(Double))
        RepTbl.Columns.Add("Area", GetType(Double))

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each ParNam As String In ParLst.SelectedItems
                Dim CrsLst As List(Of Parcels.ParcelCourse) = Parcels.Courses(ParNam)
                For CrsIdx As Integer = 0 To CrsLst.Count - 1
                    Dim CurCrs As Parcels.ParcelCourse = CrsLst(CrsIdx)
                    ' Rows.Add with no values returns an empty row; cells left unset stay DBNull,
                    ' so a line course shows no radius, delta or arc length.
                    Dim RowVal As DataRow = RepTbl.Rows.Add()
                    RowVal.Item("Parcel") = ParNam
                    ' Courses are numbered from 1 again for each parcel.
                    RowVal.Item("Course") = CrsIdx + 1
                    ' * Bearings as azimuths or quadrant bearings, as the settings say
                    RowVal.Item("Bearing") = If(MapDefault.GenUseAzi, GenFormat.FmtDmsAng(CurCrs.Azimuth, 0), GenFormat.FmtBearing(CurCrs.Azimuth, 0, 0))
                    RowVal.Item("Distance") = CurCrs.Distance
                    ' * Only a curve has a radius, delta and arc length
                    If CurCrs.Radius > 0 Then
                        RowVal.Item("Radius") = CurCrs.Radius
                        ' A negative delta is labelled R and any other delta L.
                        RowVal.Item("Delta") = GenFormat.FmtDmsAng(CurCrs.Delta, 0) & If(CurCrs.Delta < 0, " R", " L")
                        RowVal.Item("ArcLength") = CurCrs.ArcLen
                    End If
                Next
                ' * The parcel's area closes its rows
                Dim ParInf As Parcels.ParcelInfo = Parcels.GetData(ParNam, False)
                ' A parcel with no polyline gets no area row, only its course rows.
                If ParInf.PlnObj IsNot Nothing Then
                    ' The polyline is disposed once its area has been read.
                    Using ParInf.PlnObj
                        Dim AreRow As DataRow = RepTbl.Rows.Add()
                        AreRow.Item("Parcel") = ParNam
                        ' The absolute value keeps the area column from ever showing a negative
                        ' number.
                        AreRow.Item("Area") = Math.Abs(ParInf.PlnObj.Area)
                    End Using
                End If
            Next
            ActTrn.Commit()
        End Using

        ' The footer gives the count of parcels chosen, which can include parcels that added no
        ' rows.
        GenBrowser.ReportGenerate(WebWin, RepTit, RepHdr, RepTbl, New Dictionary(Of String, String) From {{"Parcels:", ParLst.SelectedItems.Count.ToString}})

    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click

        ' Before the first report there is nothing to send to a table.
        If RepTbl Is Nothing Then Exit Sub
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        ' The grid exists only to carry the table's data and is disposed once the data has been
        ' sent.
        Using Grid As DataGridView = New DataGridView
            GenDataGrid.FillFromData(Grid, RepTbl) : SupExtDataGrid.SendToTable(Grid)
        End Using
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

End Class
