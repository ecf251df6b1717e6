Imports System.Globalization
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Draw a table of the survey points of the drawing, or of one point group, at a picked point:
''' point, northing, easting, elevation and description, one row a point.
''' </summary>
Public Class PntInqTable

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' * All points first, then the point groups
        PntSrc.Items.Add("All Points")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntSrc.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        PntSrc.SelectedIndex = 0
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim PntLst As List(Of SurveyPoint)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntLst = If(PntSrc.SelectedIndex > 0, Points.GetGroup(PntSrc.Text), Points.GetAll)
            ActTrn.Commit()
        End Using
        If PntLst.Count = 0 Then
            EchoString(ActEdt, "DS> No Points for a Table !", True)
            Exit Sub
        End If
        ' * The rows go through a grid to the drawing table
        Dim PntTbl As New DataTable
        For Each ColNam As String In {"Point", "Northing", "Easting", "Elevation", "Description"}
            PntTbl.Columns.Add(ColNam, GetType(String))
        Next
        For Each SurPnt As SurveyPoint In PntLst
            PntTbl.Rows.Add(SurPnt.Point, SurPnt.Northing.ToString("0.000", CultureInfo.InvariantCulture), SurPnt.Easting.ToString("0.000", CultureInfo.InvariantCulture),
                            SurPnt.Elevation.ToString("0.000", CultureInfo.InvariantCulture), SurPnt.RawDescription)
        Next
        FormHide(ActEdt, Me, False)
        Using PntGrd As New DataGridView
            GenDataGrid.FillFromData(PntGrd, PntTbl)
            SupExtDataGrid.SendToTable(PntGrd)
        End Using
        EchoString(ActEdt, "DS> Table of (" & PntLst.Count.ToString & ") Points", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
