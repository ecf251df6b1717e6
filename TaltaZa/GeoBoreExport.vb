' Writes every borehole of the drawing to a comma separated log file that the import dialog can
' read back. The file name comes from the registry on load, from typing, or from the save dialog.
' Accept is enabled only while that name is valid. On OK the boreholes are gathered inside a
' transaction, handed to GeoBoreholes.FileWrite, and their count is echoed. Closing the form
' stores the name for the next time.
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Export the logs of the drawing's boreholes to a log file (Tag,X,Y,Z,Top,Bottom,Code lines),
''' the file GeoBorImp reads.
''' </summary>
Partial Public Class GeoBoreExport

    Dim ObjKey As String = "GeoBorExp"

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim LogLst As List(Of BoreLog)
        ' GetAll opens model space and its inserts, so it must run inside a transaction; the logs
        ' it returns are plain data and stay usable after the commit.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            LogLst = GeoBoreholes.GetAll()
            ActTrn.Commit()
        End Using
        If LogLst.Count = 0 Then
            EchoString(ActEdt, "DS> No Boreholes Found !", True)
            Exit Sub
        End If
        ' FileWrite writes a header and then one line per stratum, replacing any existing file, so
        ' a borehole with no strata leaves no line and will not come back on import.
        GeoBoreholes.FileWrite(FilNam.Text, LogLst)
        EchoString(ActEdt, "DS> " & LogLst.Count.ToString & " Boreholes Exported to [" & FilNam.Text & "]", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilNam_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilNam.TextChanged
        Accept.Enabled = GenStrings.IsValid(FilNam.Text)
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Borehole Logs (*.csv)|*.csv"
            SavDlg.FileName = FilNam.Text
            SavDlg.Title = "Export Borehole Logs"
            ' The name changes only on OK, and the TextChanged handler then re-checks Accept.
            If SavDlg.ShowDialog = DialogResult.OK Then FilNam.Text = SavDlg.FileName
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
