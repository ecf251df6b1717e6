Imports DotNetSupp
Imports DotNetSupp.GenRegistry
Imports Teigha.DatabaseServices

''' <summary>
''' Export the survey points of the drawing, or of one point group, to a point text file of a
''' chosen column order and delimiter (or to KML placemarks when the file is a .kml file).
''' </summary>
Public Class PntFileExport

    ''' <summary>Used as the registry key for saved settings and as the help topic</summary>
    Private ObjKey As String = "PntFilExp"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        FilFmt.Items.AddRange(PointFile.Formats)
        FilDel.Items.AddRange(PointFile.Delimiters)
        FilFmt.Text = RegGetValue("TaltaZa", ObjKey, "FilFmt", PointFile.DefaultFormat)
        FilDel.Text = RegGetValue("TaltaZa", ObjKey, "FilDel", "Comma")
        ' * All points first, then the point groups
        PntSrc.Items.Add("All Points")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntSrc.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        PntSrc.SelectedIndex = 0
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FilFmt", FilFmt.Text)
        RegPutValue("TaltaZa", ObjKey, "FilDel", FilDel.Text)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim PtsFil As New PointFile(FilFmt.Text, FilDel.Text)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PtsFil.SurveyPoints = If(PntSrc.SelectedIndex > 0, Points.GetGroup(PntSrc.Text), Points.GetAll)
            ActTrn.Commit()
        End Using
        If PtsFil.SurveyPoints.Count = 0 Then
            EchoString(ActEdt, "DS> No Points to Export !", True)
            Exit Sub
        End If
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Point Files (*.txt)|*.txt|Comma Separated Values (*.csv)|*.csv|Google Earth (*.kml)|*.kml|All Files (*.*)|*.*"
            SavDlg.Title = "Export Point File"
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            PtsFil.Export(SavDlg.FileName)
            EchoString(ActEdt, "DS> (" & PtsFil.SurveyPoints.Count.ToString & ") Points Exported to [" & SavDlg.FileName & "]", True)
        End Using
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
