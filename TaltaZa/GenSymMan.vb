Imports System.IO
Imports Bricscad.ApplicationServices
Imports DotNetSupp
Imports SupExtDrawing
Imports SupExtEditor
Imports MapDefault
Imports Teigha.DatabaseServices

Public Class GenSymMan
    ''' <summary>
    ''' Stays True until form load finishes, and again while FillFolders rebuilds the folder list.
    ''' While it is set, folder selection changes and FillDrawings do nothing, so the grid is not
    ''' refilled for intermediate selections.
    ''' </summary>
    Private IsInit As Boolean = True
    Private ObjKey As String = "GenSymMan"
    ''' <summary>
    ''' Starts from the shared GenSymFol and is written back to it when a folder is picked, so other
    ''' code reading GenSymFol sees the user's choice.
    ''' </summary>
    Private SymFol As String = MapDefault.GenSymFol

    Private Sub FilGrd_CellContentDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles FilGrd.CellContentDoubleClick
        If Application.DocumentManager.Count <= 0 Then Exit Sub
        ' Only the preview column, index 0, inserts. The row's full drawing path is read from the
        ' Tag that FillDrawings puts on column 1.
        If e.ColumnIndex <> 0 Then Exit Sub

        Try
            ' Brings the window titled with the editor's caption to the front so the sent command
            ' runs there.
            AppActivate(Caption(ActEdt))
        Catch ex As Exception
            ' * The insert is sent to the drawing all the same
            EchoString(ActEdt, "DS> Unable To Set Focus to CAD Engine !!!", True)
        End Try

        Dim SymFil As String = FilGrd(1, e.RowIndex).Tag.ToString

        ' IntelliCAD gets the path with forward slashes, quoted and ended by a space. Other
        ' products get the path followed by a carriage return. Either way, the insert prompt takes
        ' the file name as its first answer.
        If ProductType(ActEdt) = ProductEnum.IntelliCAD Then
            SymFil = SymFil.Replace("\", "/")
            SendCommand(ActEdt, "_-Insert " & InQuotes(SymFil, """") & " ", False, True, True)
        Else
            SendCommand(ActEdt, "_-Insert" & vbCr & SymFil & vbCr, False, True, True)
        End If
    End Sub

    Private Sub FolLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolLst.SelectedIndexChanged
        If Application.DocumentManager.Count <= 0 Then Exit Sub
        ' Setting SelectedIndex during load, before IsInit is cleared, or while FillFolders clears
        ' the list, does not refill the grid.
        If IsInit Then Exit Sub

        FillDrawings()
    End Sub

    Private Sub FolSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolSel.Click
        If Application.DocumentManager.Count <= 0 Then Exit Sub

        Using Dia As New FolderBrowserDialog
            Dia.Description = "Select Symbol Folder"
            Dia.ShowNewFolderButton = True
            If IsValid(SymFol) Then Dia.SelectedPath = SymFol
            Dim RetDlg As DialogResult = Dia.ShowDialog

            If RetDlg <> DialogResult.OK Then Exit Sub

            SymFol = Dia.SelectedPath
            GenSymFol = SymFol
            Me.StaLab.Text = SymFol
            Me.WebLod.Enabled = True
            ' FillFolders leaves IsInit False, so selecting the first folder next fires the
            ' selection handler, which fills the grid.
            FillFolders()
            If Me.FolLst.Items.Count > 0 Then
                Me.FolLst.SelectedIndex = 0
                SymInf.Enabled = True
            End If
        End Using
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If DarkTheme(ActEdt) Then AppUtil.SetDark(Me)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text

        ' The preview scale comes back from the registry, with "0.3" the first time. FillDrawings
        ' passes it to GenImage.ScalePercent for each preview.
        Me.SclFac.Text = RegGetValue(KeyApp, ObjKey, "SclFac", "0.3")

        If IsValid(SymFol) Then
            ' With the trailing backslash forced here, FillDrawings builds the folder path as
            ' SymFol, a backslash and the list's text. With no subfolders, the text is empty and
            ' the drawings directly in the symbol folder are listed.
            SymFol = ForceEnd(SymFol, "\")
            If Directory.Exists(SymFol) Then
                Me.StaLab.Text = SymFol
                Me.WebLod.Enabled = True
                FillFolders()
                If Me.FolLst.Items.Count > 0 Then
                    Me.FolLst.SelectedIndex = 0
                    SymInf.Enabled = True
                End If
                FillDrawings()
            Else
                Me.StaLab.Text = "Symbol Folder Doesn't Exist!"
            End If
        Else
            Me.StaLab.Text = "Use System Settings to set symbol folder!"
        End If

        ' Cleared last, so later folder and scale changes refill the grid.
        IsInit = False
    End Sub

    Private Sub SclFac_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SclFac.SelectedIndexChanged
        If Application.DocumentManager.Count <= 0 Then Exit Sub
        ' The new scale is saved before the previews are rebuilt at that scale.
        RegPutValue(KeyApp, ObjKey, "SclFac", Me.SclFac.Text)

        FillDrawings()
    End Sub

    Private Sub ShoHlp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShoHlp.Click
        If Application.DocumentManager.Count <= 0 Then Exit Sub

        ShowHelp(ActEdt, ObjKey)
    End Sub

    Private Sub SymInf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SymInf.Click
        If Application.DocumentManager.Count <= 0 Then Exit Sub
        If Me.FilGrd.CurrentCell Is Nothing Then Exit Sub

        Dim SymFil As String = Me.FilGrd(1, Me.FilGrd.CurrentCell.RowIndex).Tag
        Dim InfStr As String = DwgInformation(SymFil)

        MsgBox(InfStr, MsgBoxStyle.OkOnly, "Drawing Properties")
    End Sub

    Private Sub WebLod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WebLod.Click
        If Application.DocumentManager.Count <= 0 Then Exit Sub
        If Not Directory.Exists(Me.SymFol) Then
            MsgBox("Select Symbol Folder First", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If

        Dim HSL As MsgBoxResult = MsgBox("Download Sample Symbol Library?" & vbCrLf & vbCrLf & "The drawing files will be extracted to the target" & vbCrLf & "folders, replacing existing files of the same name!", MsgBoxStyle.OkCancel, "TaltaZa Symbols")
        If HSL <> MsgBoxResult.Ok Then Exit Sub

        Dim Ritz As String = "https://www.symbol-downloads.example/patches/symbols.zip"
        Dim Zfil As String = Path.GetTempPath & "symbols.zip"
        Dim Start As Date

        ' Removing any earlier temporary zip means the File.Exists check below only sees this
        ' download. Start is not reset, so the extract time printed is cumulative: a 2.5 s
        ' download and a 1 s extraction print "3.500 Seconds".
        File.Delete(Zfil)
        Start = Now

        EchoString(ActEdt, "DS> Downloading Library ... ", False)
        ' Lets the echoed message show before the blocking download starts.
        DoEvents()

        Try
            My.Computer.Network.DownloadFile(Ritz, Zfil)
        Catch ex As Exception
            EchoString(ActEdt, "DS> Downloading Library ... " & ex.Message, True)
            Exit Sub
        End Try
        EchoString(ActEdt, "DS> Downloading Library ... " & Now.Subtract(Start).TotalSeconds.ToString("0.000 Seconds"), True)
        DoEvents()

        If Not File.Exists(Zfil) Then Exit Sub

        EchoString(ActEdt, "DS> Extracting Library ... ", False)
        DoEvents()
        ' Extracts into the symbol folder, replacing files of the same name as the prompt warned.
        ' The folder list is then rebuilt so new subfolders appear.
        DecompressZip(Zfil, SymFol)
        File.Delete(Zfil)
        EchoString(ActEdt, "DS> Extracting Library ... " & Now.Subtract(Start).TotalSeconds.ToString("0.000 Seconds"), True)
        DoEvents()

        FillFolders()
        If Me.FolLst.Items.Count > 0 Then
            Me.FolLst.SelectedIndex = 0
            SymInf.Enabled = True
        End If
    End Sub

    Public Function DwgInformation(ByVal DwgFil As String) As String
        Dim DwgDat As DwgDataCls = SupExtDrawing.DwgAllData(DwgFil, True)

        Dim LastWriteTime As String = DwgDat.FilInf.LastWriteTime.ToString()
        ' Date and time are taken from splitting the timestamp's string form at spaces: part 0 is
        ' shown as the date, part 1 as the time.
        Dim parts As String() = LastWriteTime.Split(New Char() {" "c})
        Dim Inform As String = "Drawing: " & vbTab & DwgFil & vbCrLf
        Inform = Inform & "Format: " & vbTab & DwgDat.VerInf.VerStr & vbCrLf
        ' Bytes are divided by 1024 and grouped, so 2,560,000 bytes shows as "2,500KB".
        Inform = Inform & "File Size: " & vbTab & Format(FileLen(DwgFil) / 1024, "###,###,###") & "KB" & vbCrLf
        Inform = Inform & "File Date: " & vbTab & parts(0) & vbCrLf
        Inform = Inform & "File Time: " & vbTab & parts(1) & vbCrLf
        Return Inform
    End Function

    Private Sub FillDrawings()
        If IsInit Then Exit Sub

        ' The combo text is converted on each refill, so the scale in effect is whatever SclFac
        ' shows.
        Dim S20 As Single = CSng(Me.SclFac.Text)

        Dim Folder As String = Me.SymFol & "\" & Me.FolLst.Text
        ' Only .dwg files directly in the selected folder are listed, not those in its subfolders.
        Dim Father As String() = Directory.GetFiles(Folder, "*.dwg")

        Me.FilGrd.SuspendLayout()
        Me.FilGrd.Rows.Clear()

        If Father.Length > 0 Then
            For Each Child As String In Father
                ' The drawing data is read for each file to get its preview bitmap. The file name
                ' without extension is shown, and the full path goes into the Tag that insert and
                ' information read.
                Dim Drawing As DwgDataCls = SupExtDrawing.DwgAllData(Child, True)
                Dim Preview As Bitmap = GenImage.ScalePercent(Drawing.PrvBmp, S20)

                Me.FilGrd.Rows.Add(Preview, Path.GetFileNameWithoutExtension(Child))
                Me.FilGrd(1, Me.FilGrd.RowCount - 1).Tag = Child
                ' The row is 15% taller than its preview: a 100-pixel preview gets a 115-pixel
                ' row. Rows without a preview keep the default height.
                If Preview IsNot Nothing Then Me.FilGrd.Rows(Me.FilGrd.RowCount - 1).Height = CInt(Preview.Height * 1.15)
            Next
        End If

        Me.FilGrd.ResumeLayout()

        Me.FilGrd.AutoResizeColumns()
    End Sub

    Private Sub FillFolders()
        ' Clearing the items changes the selection. IsInit keeps that change from refilling the
        ' grid with an empty folder name.
        IsInit = True

        Me.FolLst.Items.Clear()

        Dim Dirs As String() = Directory.GetDirectories(Me.SymFol, "*.*")

        For Each Dir As String In Dirs
            ' Only the subfolder's name, as SplitLast returns it, is listed; FillDrawings joins it
            ' back onto SymFol.
            Me.FolLst.Items.Add(SplitLast(Dir, "\"))
        Next

        IsInit = False
    End Sub
End Class
