Imports DotNetSupp
Imports DotNetSupp.GenRegistry

''' <summary>
''' Combine point text files of one column order and delimiter into one point file of the same
''' format, the points in the order of the listed files.
''' </summary>
Public Class PntFileCombine

    ''' <summary>Used as the registry key for saved settings and as the help topic</summary>
    Private ObjKey As String = "PntFilCmb"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        FilFmt.Items.AddRange(PointFile.Formats)
        FilDel.Items.AddRange(PointFile.Delimiters)
        FilFmt.Text = RegGetValue("TaltaZa", ObjKey, "FilFmt", PointFile.DefaultFormat)
        FilDel.Text = RegGetValue("TaltaZa", ObjKey, "FilDel", "Comma")
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Saves the two choices under ObjKey so that the next MainForm_Load restores them.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FilFmt", FilFmt.Text)
        RegPutValue("TaltaZa", ObjKey, "FilDel", FilDel.Text)
    End Sub

    ''' <summary>
    ''' KeyPreview, set at load, lets the form see Escape before the focused control does, so Escape
    ''' closes the form from any control.
    ''' </summary>
    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub FilAdd_Click(sender As Object, e As EventArgs) Handles FilAdd.Click
        ' Several files can be picked at once, and the dialog can be used again to add more; the
        ' order of the list is the order the points take in the combined file.
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Point Files (*.txt;*.csv;*.pnt)|*.txt;*.csv;*.pnt|All Files (*.*)|*.*"
            OpnDlg.Multiselect = True
            OpnDlg.Title = "Add Point Files"
            If OpnDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            For Each FilNam As String In OpnDlg.FileNames
                ' The whole file name string is compared, so picking a file already listed adds
                ' nothing.
                If Not FilLst.Items.Contains(FilNam) Then FilLst.Items.Add(FilNam)
            Next
        End Using
    End Sub

    Private Sub FilRem_Click(sender As Object, e As EventArgs) Handles FilRem.Click
        ' With nothing selected SelectedIndex is -1 and nothing is removed.
        If FilLst.SelectedIndex >= 0 Then FilLst.Items.RemoveAt(FilLst.SelectedIndex)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If FilLst.Items.Count < 2 Then
            EchoString(ActEdt, "DS> Add Two or More Point Files to Combine !", True)
            Exit Sub
        End If
        ' * Read every listed file in the chosen format
        Dim CmbFil As New PointFile(FilFmt.Text, FilDel.Text)
        ' Each file is read into its own PointFile and its points are appended, so points keep
        ' file order and then line order; points of the same number in two files are both kept.
        For Each FilNam As String In FilLst.Items
            Dim PtsFil As New PointFile(FilFmt.Text, FilDel.Text)
            ' A listed file that no longer exists is passed over without a message, yet it still
            ' counts in the file total of the message below.
            If IO.File.Exists(FilNam) Then PtsFil.Import(FilNam)
            CmbFil.SurveyPoints.AddRange(PtsFil.SurveyPoints)
        Next
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Point Files (*.txt)|*.txt|Comma Separated Values (*.csv)|*.csv|All Files (*.*)|*.*"
            SavDlg.Title = "Combined Point File"
            ' Cancelling the save keeps the form and its list open; the points read are dropped
            ' and read again on the next Accept.
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            CmbFil.Export(SavDlg.FileName)
            EchoString(ActEdt, "DS> (" & CmbFil.SurveyPoints.Count.ToString & ") Points of (" & FilLst.Items.Count.ToString & ") Files Combined into [" & SavDlg.FileName & "]", True)
        End Using
        ' The form closes only after a file was written.
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
