Imports DotNetSupp
Imports DotNetSupp.GenRegistry
Imports Teigha.DatabaseServices

''' <summary>
''' Import survey points from a point text file of a chosen column order and delimiter into the
''' drawing, into a point group when one is named. Points of a format without point numbers are
''' numbered on from the drawing's next free number.
''' </summary>
Public Class PntFileImport

    ''' <summary>Used as the registry key for saved settings and as the help topic</summary>
    Private ObjKey As String = "PntFilImp"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        FilFmt.Items.AddRange(PointFile.Formats)
        FilDel.Items.AddRange(PointFile.Delimiters)
        FilFmt.Text = RegGetValue("TaltaZa", ObjKey, "FilFmt", PointFile.DefaultFormat)
        FilDel.Text = RegGetValue("TaltaZa", ObjKey, "FilDel", "Comma")
        ChkNum.Checked = RegGetValue("TaltaZa", ObjKey, "ChkNum", True)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            GrpNam.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FilFmt", FilFmt.Text)
        RegPutValue("TaltaZa", ObjKey, "FilDel", FilDel.Text)
        RegPutValue("TaltaZa", ObjKey, "ChkNum", ChkNum.Checked)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub FilSel_Click(sender As Object, e As EventArgs) Handles FilSel.Click
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Point Files (*.txt;*.csv;*.pnt)|*.txt;*.csv;*.pnt|All Files (*.*)|*.*"
            OpnDlg.FileName = FilNam.Text
            OpnDlg.Title = "Import Point File"
            If OpnDlg.ShowDialog = DialogResult.OK Then FilNam.Text = OpnDlg.FileName
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not IO.File.Exists(FilNam.Text) Then
            EchoString(ActEdt, "DS> Point File Not Found !", True)
            Exit Sub
        End If
        ' * Read the file in the chosen format
        Dim PtsFil As New PointFile(FilFmt.Text, FilDel.Text)
        Dim SkpCnt As Integer = PtsFil.Import(FilNam.Text)
        If PtsFil.SurveyPoints.Count = 0 Then
            EchoString(ActEdt, "DS> No Points Read in Format " & PtsFil.ColumnOrder & " !", True)
            Exit Sub
        End If
        Dim AddCnt As Integer
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * Points without a number take the next free ones
            Dim NxtNum As Integer = Points.GetNext
            For Each SurPnt As SurveyPoint In PtsFil.SurveyPoints.Where(Function(CurPnt) CurPnt.Point = "")
                SurPnt.Point = NxtNum.ToString : NxtNum += 1
            Next
            AddCnt = Points.Add(PtsFil.SurveyPoints, ChkNum.Checked, GrpNam.Text.Trim).Count
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & AddCnt.ToString & ") Points Imported from [" & FilNam.Text & "]" &
                   If(SkpCnt > 0, ", (" & SkpCnt.ToString & ") Lines Skipped", ""), True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
