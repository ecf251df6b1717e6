Imports DotNetSupp

''' <summary>
''' Edit the strata definitions file (Code,Description,Color lines): OK writes the grid to the file
''' and makes it the strata file of the settings (GeoCstFil) the borehole drawings take their
''' colours from.
''' </summary>
Partial Public Class GeoStrataEditor

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "GeoStrEdt"

    ''' <summary>Fill the grid from a strata file</summary>
    Private Sub GridLoad(FilStr As String)
        StrGrd.Rows.Clear()
        For Each CurDef As GeoBoreholes.StrataDef In GeoBoreholes.StrataRead(FilStr)
            StrGrd.Rows.Add(CurDef.StrCod, CurDef.StrDes, CurDef.StrCol.ToString)
        Next
    End Sub

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        ' * Rows without a code are left out; a colour must be an index 0 to 256
        Dim StrLst As New List(Of GeoBoreholes.StrataDef)
        For Each CurRow As DataGridViewRow In StrGrd.Rows
            If CurRow.IsNewRow Then Continue For
            Dim CodTxt As String = CStr(CurRow.Cells(CodCol.Index).Value)
            If Not GenStrings.IsValid(CodTxt) Then Continue For
            Dim ColIdx As Short
            If Not Short.TryParse(CStr(CurRow.Cells(ColCol.Index).Value), ColIdx) OrElse ColIdx < 0 OrElse ColIdx > 256 Then
                EchoString(ActEdt, "DS> Stratum " & CodTxt & ": Color must be an index from 0 to 256 !", True)
                Exit Sub
            End If
            StrLst.Add(New GeoBoreholes.StrataDef With {.StrCod = CodTxt.Trim, .StrDes = If(CStr(CurRow.Cells(DesCol.Index).Value), "").Replace(",", " ").Trim, .StrCol = ColIdx})
        Next
        GeoBoreholes.StrataWrite(FilNam.Text, StrLst)
        MapDefault.GeoCstFil = FilNam.Text
        EchoString(ActEdt, "DS> " & StrLst.Count.ToString & " Strata Saved to [" & FilNam.Text & "]", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilNam_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilNam.TextChanged
        Accept.Enabled = GenStrings.IsValid(FilNam.Text)
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        ' * A file that exists is read into the grid; a new name keeps the grid for saving
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Strata Files (*.csv)|*.csv"
            SavDlg.FileName = FilNam.Text
            SavDlg.OverwritePrompt = False
            SavDlg.Title = "Strata Definition File"
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            FilNam.Text = SavDlg.FileName
        End Using
        If IO.File.Exists(FilNam.Text) Then GridLoad(FilNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)
        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text
        ' Set Option Variables
        FilNam.Text = If(MapDefault.GeoCstFil, "")
        Accept.Enabled = GenStrings.IsValid(FilNam.Text)
        GridLoad(FilNam.Text)
    End Sub

End Class
