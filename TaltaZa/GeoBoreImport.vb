' Reads a borehole log file and puts its boreholes into the drawing. FileRead groups the lines by
' tag, ignoring case, and counts the lines it cannot read. Each resulting log then goes to
' GeoBoreholes.Insert within one transaction, which updates the borehole already carrying that tag
' or inserts a new borehole block. The file name is kept in the registry between uses, and Accept
' depends only on the name being valid.
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Import borehole logs from a log file (Tag,X,Y,Z,Top,Bottom,Code lines): a borehole block is
''' inserted for each new tag, a borehole whose tag the drawing has gets the file's log.
''' </summary>
Partial Public Class GeoBoreImport

    Dim ObjKey As String = "GeoBorImp"

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        ' Checked here because Accept is enabled by a valid name alone, and reading a missing file
        ' would throw.
        If Not IO.File.Exists(FilNam.Text) Then
            EchoString(ActEdt, "DS> Log File (" & FilNam.Text & ") Not Found !", True)
            Exit Sub
        End If
        Dim BadCnt As Integer
        Dim LogLst As List(Of BoreLog) = GeoBoreholes.FileRead(FilNam.Text, BadCnt)
        Dim BorCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each BorLog As BoreLog In LogLst
                ' Insert returns False when the borehole block cannot be loaded, which it checks
                ' before anything else. The loop then stops, the boreholes already done are still
                ' committed, and BorCnt counts only those.
                If Not GeoBoreholes.Insert(BorLog) Then Exit For
                BorCnt += 1
            Next
            ActTrn.Commit()
        End Using
        ' The count joins new and updated boreholes. Skipped lines are only the unreadable ones;
        ' blank lines and a header are passed over without being counted.
        EchoString(ActEdt, "DS> " & BorCnt.ToString & " Boreholes Imported, " & BadCnt.ToString & " Lines Skipped.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilNam_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilNam.TextChanged
        Accept.Enabled = GenStrings.IsValid(FilNam.Text)
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Borehole Logs (*.csv)|*.csv|All Files (*.*)|*.*"
            OpnDlg.FileName = FilNam.Text
            OpnDlg.Title = "Import Borehole Logs"
            If OpnDlg.ShowDialog = DialogResult.OK Then FilNam.Text = OpnDlg.FileName
        End Using
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilNam", FilNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)
        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text
        ' Set Option Variables
        FilNam.Text = RegGetValue("TaltaZa", ObjKey, "FilNam", "")
        Accept.Enabled = GenStrings.IsValid(FilNam.Text)
    End Sub

End Class
