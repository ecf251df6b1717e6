Imports System.IO
Imports Teigha.DatabaseServices
Imports DotNetSupp

''' <summary>
''' The coordinate systems of the drawings in a folder (its subfolders too when checked), read
''' from each drawing's geolocation data; the folder options are those PrjExtOpt sets. The list
''' can be saved as a comma separated file.
''' </summary>
Public Class PrjDwgHarvest

    ''' <summary>
    ''' Registry section under which this dialog keeps its folder and subfolder choice between
    ''' sessions.
    ''' </summary>
    Private Const CmdNam As String = "PrjDwgHar"

    Private Sub PrjDwgHarvest_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DwgFol.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "DwgFol", "")
        ' The choice is stored as the text "Yes" or "No"; any other stored value, or none, leaves
        ' the box unchecked.
        SubFol.Checked = GenRegistry.RegGetValue("TaltaZa", CmdNam, "SubFol", "No") = "Yes"
    End Sub

    Private Sub BtnRun_Click(sender As Object, e As EventArgs) Handles BtnRun.Click
        ' The check comes before the settings are written, so a folder that does not exist is
        ' never remembered.
        If Not Directory.Exists(DwgFol.Text) Then
            EchoString(ActEdt, "DS> Folder Not Found: " & DwgFol.Text, True)
            Exit Sub
        End If
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "DwgFol", DwgFol.Text)
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "SubFol", If(SubFol.Checked, "Yes", "No"))
        ResGrd.Rows.Clear()
        ' The search option alone decides between the folder itself and its whole tree.
        Dim FilLst As String() = Directory.GetFiles(DwgFol.Text, "*.dwg", If(SubFol.Checked, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
        ' The files are sorted by full path, so the grid order does not depend on the order the
        ' file system returns them.
        Array.Sort(FilLst)
        ProgressInit(ActEdt, "Harvesting:", FilLst.Length)
        For Each FilNam As String In FilLst
            Dim SysNam As String = "", SysDes As String = ""
            Try
                ' The drawing is read into a database with no document and no default content,
                ' then disposed after each file.
                Using SidDbs As New Database(False, True)
                    SidDbs.ReadDwgFile(FilNam, FileShare.Read, True, "")
                    Using SidTrn As Transaction = SidDbs.TransactionManager.StartTransaction()
                        ' Any failure to open or read a drawing also lands in the catch, so that
                        ' drawing still gets a row, with blank system and description.
                        Dim GeoDat As GeoLocationData = SidTrn.GetObject(SidDbs.GeoDataObject, OpenMode.ForRead)
                        SysNam = GeoDat.CoordinateSystem
                    End Using
                End Using
            Catch ex As Exception
                ' * A drawing without geolocation data has no system
            End Try
            ' A blank name leaves the description blank. A name the catalogue does not know is
            ' shown as "Unknown System".
            If GenStrings.IsValid(SysNam) Then
                Dim SysDet As Project.PrjDatRec = Project.SystemDetails(SysNam)
                SysDes = If(SysDet.ValRes, Project.DisplayDescription(SysDet), "Unknown System")
            End If
            ' The path is shown relative to the folder: trailing separators are trimmed, then one
            ' more character is dropped. With "C:\Dwg\" or "C:\Dwg", "C:\Dwg\Sub\A.dwg" becomes
            ' "Sub\A.dwg".
            ResGrd.Rows.Add(FilNam.Substring(DwgFol.Text.TrimEnd("/"c, "\"c).Length + 1), SysNam, SysDes)
            ' Bumped for every file, failed ones too, so the progress count ends at FilLst.Length.
            ProgressBump(ActEdt)
        Next
        ProgressStop(ActEdt)
        EchoString(ActEdt, "DS> (" & FilLst.Length & ") Drawings Harvested", True)
    End Sub

    Private Sub BtnSav_Click(sender As Object, e As EventArgs) Handles BtnSav.Click
        Using SavDlg As New SaveFileDialog With {.Filter = "Comma Separated (*.csv)|*.csv", .Title = "Save Drawing Systems"}
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim CsvLst As New List(Of String) From {"Drawing,System,Description"}
            For Each CurRow As DataGridViewRow In ResGrd.Rows
                ' Every cell is quoted and inner quotes are doubled. A value My "A" is written as
                ' "My ""A""", so commas inside names do not split columns.
                CsvLst.Add(String.Join(",", CurRow.Cells.Cast(Of DataGridViewCell).Select(Function(CurCel) """" & CStr(CurCel.Value).Replace("""", """""") & """")))
            Next
            ' The header row goes first, then one line per grid row in grid order.
            File.WriteAllLines(SavDlg.FileName, CsvLst)
            EchoString(ActEdt, "DS> Saved: " & SavDlg.FileName, True)
        End Using
    End Sub

End Class
