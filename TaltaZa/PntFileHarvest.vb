Imports DotNetSupp
Imports DotNetSupp.GenRegistry
Imports Teigha.DatabaseServices

''' <summary>
''' Harvest the survey points of every drawing file in a folder (read through ReadDwgFile, the
''' drawings are not opened) into one point text file of a chosen column order and delimiter.
''' </summary>
Public Class PntFileHarvest

    ''' <summary>Used as the registry key for saved settings and as the help topic</summary>
    Private ObjKey As String = "PntFilHar"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        FilFmt.Items.AddRange(PointFile.Formats)
        FilDel.Items.AddRange(PointFile.Delimiters)
        FilFmt.Text = RegGetValue("TaltaZa", ObjKey, "FilFmt", PointFile.DefaultFormat)
        FilDel.Text = RegGetValue("TaltaZa", ObjKey, "FilDel", "Comma")
        ' The folder defaults to empty, which Accept_Click refuses until a folder is chosen.
        FolNam.Text = RegGetValue("TaltaZa", ObjKey, "FolNam", "")
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FilFmt", FilFmt.Text)
        RegPutValue("TaltaZa", ObjKey, "FilDel", FilDel.Text)
        RegPutValue("TaltaZa", ObjKey, "FolNam", FolNam.Text)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub FolSel_Click(sender As Object, e As EventArgs) Handles FolSel.Click
        Using FolDlg As New FolderBrowserDialog
            FolDlg.Description = "Folder of Drawings to Harvest"
            ' The browser starts in the saved folder only if that folder still exists.
            If IO.Directory.Exists(FolNam.Text) Then FolDlg.SelectedPath = FolNam.Text
            If FolDlg.ShowDialog = DialogResult.OK Then FolNam.Text = FolDlg.SelectedPath
        End Using
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not IO.Directory.Exists(FolNam.Text) Then
            EchoString(ActEdt, "DS> Folder Not Found !", True)
            Exit Sub
        End If
        ' Only the chosen folder is searched, not its subfolders.
        Dim DwgLst As String() = IO.Directory.GetFiles(FolNam.Text, "*.dwg")
        ' Sorted ignoring case, so points come out in drawing name order, for example a.dwg,
        ' B.dwg, c.dwg, whatever order the file system returns.
        Array.Sort(DwgLst, StringComparer.OrdinalIgnoreCase)
        Dim PtsFil As New PointFile(FilFmt.Text, FilDel.Text)
        Dim DwgCnt As Integer = 0
        For Each DwgFil As String In DwgLst
            ' * Each drawing is read into a database of its own; one that cannot be read is skipped
            Try
                ' A database of its own, not tied to any open document, is disposed after each
                ' drawing, so only one drawing is held at a time.
                Using SrcDbs As New Database(False, True)
                    ' The drawing is opened with read sharing, so others can still read it.
                    SrcDbs.ReadDwgFile(DwgFil, IO.FileShare.Read, True, "")
                    Using SrcTrn As Transaction = SrcDbs.TransactionManager.StartTransaction
                        Dim MdlSpc As BlockTableRecord = ModelSpace(SrcDbs, OpenMode.ForRead)
                        ' Only block references of model space can become points; Block2Survey
                        ' gives Nothing for a block that is not a survey point.
                        For Each EntOid As ObjectId In MdlSpc
                            Dim BlkRef As BlockReference = TryCast(SrcTrn.GetObject(EntOid, OpenMode.ForRead), BlockReference)
                            If BlkRef Is Nothing Then Continue For
                            Dim SurPnt As SurveyPoint = Points.Block2Survey(BlkRef)
                            If SurPnt IsNot Nothing Then PtsFil.SurveyPoints.Add(SurPnt)
                        Next
                        SrcTrn.Commit()
                    End Using
                End Using
                ' A drawing is counted only when it was read through; points added before a
                ' failure inside a drawing stay in PtsFil.
                DwgCnt += 1
            Catch ex As Exception
                ' The failure is reported and the loop goes on with the next drawing.
                EchoString(ActEdt, "DS> Drawing [" & IO.Path.GetFileName(DwgFil) & "] Not Read: " & ex.Message, True)
            End Try
        Next
        If PtsFil.SurveyPoints.Count = 0 Then
            ' The count shows how many drawings were read without points, as against none read at
            ' all.
            EchoString(ActEdt, "DS> No Points Found in (" & DwgCnt.ToString & ") Drawings !", True)
            Exit Sub
        End If
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Point Files (*.txt)|*.txt|Comma Separated Values (*.csv)|*.csv|All Files (*.*)|*.*"
            SavDlg.Title = "Harvested Point File"
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            PtsFil.Export(SavDlg.FileName)
            EchoString(ActEdt, "DS> (" & PtsFil.SurveyPoints.Count.ToString & ") Points Harvested from (" & DwgCnt.ToString & ") Drawings into [" & SavDlg.FileName & "]", True)
        End Using
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
