Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports DotNetSupp

''' <summary>
''' Data grid helpers.
''' </summary>
Public Module SupExtDataGrid

    ''' <summary>Write the rows of a grid to the command line, one line per row, cells separated by commas</summary>
    Public Sub PromptOutput(CurGrd As DataGridView)
        Dim HdrLst As New List(Of String)
        For Each CurCol As DataGridViewColumn In CurGrd.Columns
            HdrLst.Add(CurCol.HeaderText)
        Next
        SupExtEditor.EchoString(SupExtEditor.ActEdt, String.Join(",", HdrLst), True)
        For Each CurRow As DataGridViewRow In CurGrd.Rows
            Dim CelLst As New List(Of String)
            For Each CurCel As DataGridViewCell In CurRow.Cells
                CelLst.Add(If(CurCel.Value Is Nothing, "", CurCel.Value.ToString))
            Next
            SupExtEditor.EchoString(SupExtEditor.ActEdt, String.Join(",", CelLst), True)
        Next
    End Sub

    ''' <summary>Show the shown rows and columns of a grid as an HTML table in the web browser, from a temporary file</summary>
    Public Sub SendToBrowser(CurGrd As DataGridView)
        Dim HtmBld As New Text.StringBuilder
        HtmBld.AppendLine("<!DOCTYPE html><html><head><meta charset=""utf-8""><title>TaltaZa</title></head><body><table border=""1"">")
        HtmBld.Append("<tr>")
        For Each CurCol As DataGridViewColumn In ShownColumns(CurGrd)
            HtmBld.Append("<th>" & GenStrings.MarkupScan(CurCol.HeaderText) & "</th>")
        Next
        HtmBld.AppendLine("</tr>")
        For Each CurRow As DataGridViewRow In CurGrd.Rows
            If Not CurRow.Visible OrElse CurRow.IsNewRow Then Continue For
            HtmBld.Append("<tr>")
            For Each CurCol As DataGridViewColumn In ShownColumns(CurGrd)
                HtmBld.Append("<td>" & GenStrings.MarkupScan(CellText(CurRow.Cells(CurCol.Index))) & "</td>")
            Next
            HtmBld.AppendLine("</tr>")
        Next
        HtmBld.AppendLine("</table></body></html>")
        Dim TmpFil As String = IO.Path.Combine(IO.Path.GetTempPath, "TaltaZa_" & Now.ToString("yyyyMMddHHmmss") & ".htm")
        IO.File.WriteAllText(TmpFil, HtmBld.ToString)
        GenSystem.FileLaunch(TmpFil)
    End Sub

    ''' <summary>Draw the shown rows and columns of a grid as a table at a picked point (header row first)</summary>
    Public Sub SendToTable(CurGrd As DataGridView)
        Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbLf & "DS> Table Insertion Point:")
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim ColLst As List(Of DataGridViewColumn) = ShownColumns(CurGrd)
        Dim RowLst As List(Of DataGridViewRow) = CurGrd.Rows.Cast(Of DataGridViewRow).Where(Function(R) R.Visible AndAlso Not R.IsNewRow).ToList
        If ColLst.Count = 0 Then Exit Sub
        Using CurTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim NewTbl As New Table
            NewTbl.SetDatabaseDefaults()
            NewTbl.Position = PntRes.Value
            NewTbl.SetSize(RowLst.Count + 1, ColLst.Count)
            For ColIdx As Integer = 0 To ColLst.Count - 1
                NewTbl.Cells(0, ColIdx).TextString = ColLst(ColIdx).HeaderText
                For RowIdx As Integer = 0 To RowLst.Count - 1
                    NewTbl.Cells(RowIdx + 1, ColIdx).TextString = CellText(RowLst(RowIdx).Cells(ColLst(ColIdx).Index))
                Next
            Next
            NewTbl.GenerateLayout()
            SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite).AppendEntity(NewTbl)
            CurTrn.AddNewlyCreatedDBObject(NewTbl, True)
            CurTrn.Commit()
        End Using
    End Sub

    ''' <summary>The visible columns of a grid in display order</summary>
    Private Function ShownColumns(CurGrd As DataGridView) As List(Of DataGridViewColumn)
        Return CurGrd.Columns.Cast(Of DataGridViewColumn).Where(Function(C) C.Visible).OrderBy(Function(C) C.DisplayIndex).ToList
    End Function

    ''' <summary>The shown text of a cell, "" for an empty one</summary>
    Private Function CellText(CurCel As DataGridViewCell) As String
        If CurCel.Value Is Nothing OrElse IsDBNull(CurCel.Value) Then Return ""
        Return CStr(CurCel.FormattedValue)
    End Function

End Module
