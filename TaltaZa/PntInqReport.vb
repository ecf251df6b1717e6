Imports System.Globalization
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Report the survey points of the drawing, or of one point group: point, northing, easting,
''' elevation and description in a grid, to be saved to a file.
''' </summary>
Public Class PntInqReport

    ''' <summary>
    ''' All Points is added before the group names, so index 0 means every point and any higher
    ''' index a group.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' * All points first, then the point groups
        PntSrc.Items.Add("All Points")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntSrc.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        ' Index 0 makes every point the default source.
        PntSrc.SelectedIndex = 0
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim PntLst As List(Of SurveyPoint)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Any index above 0 is a group, looked up by the name shown in the list.
            PntLst = If(PntSrc.SelectedIndex > 0, Points.GetGroup(PntSrc.Text), Points.GetAll)
            ActTrn.Commit()
        End Using
        ' Rows of an earlier report are cleared so a repeated Accept does not append to them.
        WrkGrd.Rows.Clear()
        For Each SurPnt As SurveyPoint In PntLst
            ' Coordinates use the invariant culture and three decimals, so 1234.5 is shown as
            ' 1234.500 with a point as decimal mark in any locale.
            WrkGrd.Rows.Add(SurPnt.Point, SurPnt.Northing.ToString("0.000", CultureInfo.InvariantCulture), SurPnt.Easting.ToString("0.000", CultureInfo.InvariantCulture),
                            SurPnt.Elevation.ToString("0.000", CultureInfo.InvariantCulture), SurPnt.RawDescription)
        Next
        ' Columns are sized to their widest cell after all rows are in.
        WrkGrd.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        EchoString(ActEdt, "DS> (" & PntLst.Count.ToString & ") Points Reported", True)
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        ' Saving works on the grid, so it holds whatever Accept last put in it.
        GenDataGrid.SendToFile(WrkGrd)
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
