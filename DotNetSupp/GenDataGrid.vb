Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' DataGridView helpers: sending the grid to the clipboard, a file, Excel or Word; filling
''' from a DataTable; copying; loading and saving simple tab-delimited lists; row upkeep.
''' </summary>
''' <remarks>
''' The Send* exports take the columns the user sees, in display order, and the visible rows
''' without the new-row placeholder. UseFmt True sends the cell text as shown; False sends
''' the underlying values, so numbers arrive as numbers.
''' </remarks>
Public Module GenDataGrid

#Region "Export"

    ''' <summary>
    ''' Puts the whole grid on the clipboard as tab-delimited text with a header line, ready to
    ''' paste into a spreadsheet.
    ''' </summary>
    Public Sub SendToClipboard(GrdObj As DataGridView)
        If GrdObj Is Nothing Then Exit Sub
        Dim TxtStr As String = DelimitedText(GrdObj, vbTab, True, True)
        If TxtStr.Length = 0 Then Exit Sub
        Clipboard.SetText(TxtStr)
    End Sub

    ''' <summary>
    ''' Copies the selected cells to the clipboard as the grid itself would (Ctrl+C), or the
    ''' whole grid when nothing is selected.
    ''' </summary>
    Public Sub Copy(GrdObj As DataGridView)
        If GrdObj Is Nothing Then Exit Sub
        If GrdObj.GetCellCount(DataGridViewElementStates.Selected) = 0 Then
            SendToClipboard(GrdObj)
            Exit Sub
        End If
        Dim DatObj As DataObject = GrdObj.GetClipboardContent
        If DatObj IsNot Nothing Then Clipboard.SetDataObject(DatObj, True)
    End Sub

    ''' <summary>
    ''' Asks for a file name and saves the grid as comma-separated values, tab-delimited text,
    ''' an HTML table or XML, by the chosen type.
    ''' </summary>
    Public Sub SendToFile(GrdObj As DataGridView)
        If GrdObj Is Nothing Then Exit Sub
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Comma Separated Values (*.csv)|*.csv|Tab Delimited Text (*.txt)|*.txt|Web Page (*.htm)|*.htm|XML Data (*.xml)|*.xml"
            SavDlg.Title = "Specify Output File"
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim FilNam As String = SavDlg.FileName
            Select Case Path.GetExtension(FilNam).ToUpperInvariant
                Case ".TXT", ".TAB"
                    File.WriteAllText(FilNam, DelimitedText(GrdObj, vbTab, True, True), Encoding.UTF8)
                Case ".HTM", ".HTML"
                    File.WriteAllText(FilNam, HtmlTable(GrdObj, True), Encoding.UTF8)
                Case ".XML"
                    Using DatTab As DataTable = ToDataTable(GrdObj)
                        DatTab.WriteXml(FilNam, XmlWriteMode.WriteSchema)
                    End Using
                Case Else
                    File.WriteAllText(FilNam, DelimitedText(GrdObj, ",", True, True), Encoding.UTF8)
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Opens a new Excel workbook holding the grid, header row in bold. When Excel is not
    ''' installed a message says so.
    ''' </summary>
    Public Sub SendToExcel(GrdObj As DataGridView, UseFmt As Boolean)
        If GrdObj Is Nothing Then Exit Sub
        Dim ColLst As List(Of DataGridViewColumn) = ShownColumns(GrdObj)
        Dim RowLst As List(Of DataGridViewRow) = ShownRows(GrdObj)
        If ColLst.Count = 0 Then Exit Sub
        Dim CelAry(RowLst.Count, ColLst.Count - 1) As Object
        For ColIdx As Integer = 0 To ColLst.Count - 1
            CelAry(0, ColIdx) = ColLst(ColIdx).HeaderText
        Next
        For RowIdx As Integer = 0 To RowLst.Count - 1
            For ColIdx As Integer = 0 To ColLst.Count - 1
                CelAry(RowIdx + 1, ColIdx) = CellObject(RowLst(RowIdx).Cells(ColLst(ColIdx).Index), UseFmt)
            Next
        Next
        Dim XlsApp As Object = OfficeApp("Excel.Application", "Microsoft Excel")
        If XlsApp Is Nothing Then Exit Sub
        Try
            Dim WrkBok As Object = XlsApp.Workbooks.Add()
            Dim WrkSht As Object = WrkBok.ActiveSheet
            Dim RngObj As Object = WrkSht.Range(WrkSht.Cells(1, 1), WrkSht.Cells(RowLst.Count + 1, ColLst.Count))
            RngObj.Value = CelAry
            WrkSht.Rows(1).Font.Bold = True
            WrkSht.Columns.AutoFit()
            XlsApp.Visible = True
        Catch ex As Exception
            XlsApp.Visible = True
            MsgBox("Excel could not take the grid:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the grid as a table in a new Word document. When Word is not installed a message
    ''' says so.
    ''' </summary>
    Public Sub SendToWord(GrdObj As DataGridView, UseFmt As Boolean)
        If GrdObj Is Nothing Then Exit Sub
        Dim TmpFil As String = Path.Combine(Path.GetTempPath, "DotNetSupp_" & GenDateTime.DateTimeKey() & ".htm")
        File.WriteAllText(TmpFil, HtmlTable(GrdObj, UseFmt), Encoding.UTF8)
        OpenInWord(TmpFil, "grid")
    End Sub

    ''' <summary>
    ''' Opens an HTML file in Word. When Word is not installed or can't open it a message says so.
    ''' </summary>
    Friend Sub OpenInWord(HtmFil As String, DocNam As String)
        Dim WrdApp As Object = OfficeApp("Word.Application", "Microsoft Word")
        If WrdApp Is Nothing Then Exit Sub
        Try
            WrdApp.Documents.Open(HtmFil)
            WrdApp.Visible = True
        Catch ex As Exception
            WrdApp.Visible = True
            MsgBox("Word could not open the " & DocNam & ":" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

#End Region

#Region "Fill and copy"

    ''' <summary>
    ''' Replaces the grid's columns and rows with those of the table: one text column per data
    ''' column (named after it, headed by its caption) and one row per data row. The grid is
    ''' filled directly rather than bound, so it works on a grid that is not on a form.
    ''' </summary>
    Public Sub FillFromData(GrdObj As DataGridView, DatTab As DataTable)
        If GrdObj Is Nothing Then Exit Sub
        GrdObj.DataSource = Nothing
        GrdObj.Rows.Clear()
        GrdObj.Columns.Clear()
        If DatTab Is Nothing Then Exit Sub
        For Each DatCol As DataColumn In DatTab.Columns
            Dim GrdCol As New DataGridViewTextBoxColumn
            GrdCol.Name = DatCol.ColumnName
            GrdCol.HeaderText = DatCol.Caption
            GrdCol.ValueType = DatCol.DataType
            GrdCol.SortMode = DataGridViewColumnSortMode.Automatic
            GrdObj.Columns.Add(GrdCol)
        Next
        For Each DatRow As DataRow In DatTab.Rows
            If DatRow.RowState = DataRowState.Deleted Then Continue For
            Dim ValAry(DatTab.Columns.Count - 1) As Object
            For ColIdx As Integer = 0 To DatTab.Columns.Count - 1
                ValAry(ColIdx) = If(IsDBNull(DatRow(ColIdx)), Nothing, DatRow(ColIdx))
            Next
            GrdObj.Rows.Add(ValAry)
        Next
    End Sub

    ''' <summary>
    ''' A new grid, not on any form, with copies of the columns (names, headers, styles,
    ''' visibility) and of every row's values, cell styles and tags. The caller disposes it.
    ''' </summary>
    Public Function Clone(GrdObj As DataGridView) As DataGridView
        Dim NewGrd As New DataGridView
        If GrdObj Is Nothing Then Return NewGrd
        NewGrd.AllowUserToAddRows = False
        NewGrd.Name = GrdObj.Name
        NewGrd.Tag = GrdObj.Tag
        NewGrd.Font = GrdObj.Font
        NewGrd.DefaultCellStyle = GrdObj.DefaultCellStyle.Clone
        NewGrd.ColumnHeadersDefaultCellStyle = GrdObj.ColumnHeadersDefaultCellStyle.Clone
        For Each GrdCol As DataGridViewColumn In GrdObj.Columns
            NewGrd.Columns.Add(CType(GrdCol.Clone, DataGridViewColumn))
        Next
        For Each GrdRow As DataGridViewRow In GrdObj.Rows
            If GrdRow.IsNewRow Then Continue For
            Dim NewIdx As Integer = NewGrd.Rows.Add()
            Dim NewRow As DataGridViewRow = NewGrd.Rows(NewIdx)
            NewRow.Tag = GrdRow.Tag
            NewRow.Visible = GrdRow.Visible
            For ColIdx As Integer = 0 To GrdObj.Columns.Count - 1
                Dim SrcCel As DataGridViewCell = GrdRow.Cells(ColIdx)
                NewRow.Cells(ColIdx).Value = SrcCel.Value
                NewRow.Cells(ColIdx).Tag = SrcCel.Tag
                If SrcCel.HasStyle Then NewRow.Cells(ColIdx).Style = SrcCel.Style.Clone
            Next
        Next
        Return NewGrd
    End Function

#End Region

#Region "Load and save"

    ''' <summary>
    ''' Loads a tab-delimited list file into the grid's existing columns, replacing its rows:
    ''' each line is a row, each tab-separated field a cell, in column order. Without a file name
    ''' a file dialog asks for one, with FilDes ("Translations (*.smt)") as its filter. Returns
    ''' the loaded file name, or "" when nothing was loaded.
    ''' </summary>
    Public Function FileLoad(GrdObj As DataGridView, FilDes As String, FilNam As String) As String
        If GrdObj Is Nothing Then Return ""
        If String.IsNullOrWhiteSpace(FilNam) Then
            Using OpnDlg As New OpenFileDialog
                OpnDlg.Filter = DialogFilter(FilDes)
                OpnDlg.Title = "Select File"
                If OpnDlg.ShowDialog <> DialogResult.OK Then Return ""
                FilNam = OpnDlg.FileName
            End Using
        End If
        If Not File.Exists(FilNam) Then Return ""
        GrdObj.Rows.Clear()
        Dim ColNum As Integer = GrdObj.Columns.Count
        If ColNum = 0 Then Return FilNam
        For Each LinStr As String In File.ReadAllLines(FilNam)
            If LinStr.Trim.Length = 0 Then Continue For
            Dim FldAry() As String = LinStr.Split(ControlChars.Tab)
            Dim ValAry(ColNum - 1) As Object
            For ColIdx As Integer = 0 To Math.Min(ColNum, FldAry.Length) - 1
                ValAry(ColIdx) = FldAry(ColIdx)
            Next
            GrdObj.Rows.Add(ValAry)
        Next
        Return FilNam
    End Function

    ''' <summary>
    ''' Asks for a file name (FilDes as the filter) and saves the grid's rows as tab-delimited
    ''' lines, every column in column order, no header: the form FileLoad reads back.
    ''' </summary>
    Public Sub FileSave(GrdObj As DataGridView, FilDes As String)
        If GrdObj Is Nothing Then Exit Sub
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = DialogFilter(FilDes)
            SavDlg.Title = "Specify Output File"
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim OutLst As New List(Of String)
            For Each GrdRow As DataGridViewRow In GrdObj.Rows
                If GrdRow.IsNewRow Then Continue For
                Dim FldLst As New List(Of String)
                For ColIdx As Integer = 0 To GrdObj.Columns.Count - 1
                    Dim CelVal As Object = GrdRow.Cells(ColIdx).Value
                    FldLst.Add(If(CelVal Is Nothing OrElse IsDBNull(CelVal), "", CelVal.ToString.Replace(vbTab, " ")))
                Next
                OutLst.Add(String.Join(vbTab, FldLst))
            Next
            File.WriteAllLines(SavDlg.FileName, OutLst, Encoding.UTF8)
        End Using
    End Sub

#End Region

#Region "Rows"

    ''' <summary>
    ''' Adds an empty row at the end and makes its first visible cell current.
    ''' </summary>
    Public Sub RowAdd(GrdObj As DataGridView)
        If GrdObj Is Nothing OrElse GrdObj.Columns.Count = 0 Then Exit Sub
        Dim NewIdx As Integer = GrdObj.Rows.Add()
        For Each GrdCol As DataGridViewColumn In GrdObj.Columns
            If GrdCol.Visible Then
                GrdObj.CurrentCell = GrdObj.Rows(NewIdx).Cells(GrdCol.Index)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes the selected rows, or the current row when no whole row is selected. The
    ''' new-row placeholder is never deleted.
    ''' </summary>
    Public Sub RowDelete(GrdObj As DataGridView)
        If GrdObj Is Nothing Then Exit Sub
        Dim DelLst As New List(Of DataGridViewRow)
        For Each GrdRow As DataGridViewRow In GrdObj.SelectedRows
            If Not GrdRow.IsNewRow Then DelLst.Add(GrdRow)
        Next
        If DelLst.Count = 0 AndAlso GrdObj.CurrentRow IsNot Nothing AndAlso Not GrdObj.CurrentRow.IsNewRow Then DelLst.Add(GrdObj.CurrentRow)
        For Each GrdRow As DataGridViewRow In DelLst
            GrdObj.Rows.Remove(GrdRow)
        Next
    End Sub

    ''' <summary>
    ''' Index of the first row whose cell in the named column has the given text, or -1.
    ''' </summary>
    Public Function RowFind(GrdObj As DataGridView, ColNam As String, FndStr As String) As Integer
        If GrdObj Is Nothing OrElse Not GrdObj.Columns.Contains(ColNam) Then Return -1
        Dim ColIdx As Integer = GrdObj.Columns(ColNam).Index
        For Each GrdRow As DataGridViewRow In GrdObj.Rows
            If GrdRow.IsNewRow Then Continue For
            Dim CelVal As Object = GrdRow.Cells(ColIdx).Value
            If CelVal IsNot Nothing AndAlso Not IsDBNull(CelVal) AndAlso String.Equals(CelVal.ToString, FndStr, StringComparison.Ordinal) Then Return GrdRow.Index
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Sorts the grid on a column by index, "A" ascending and "D" descending.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Sub Sort(GrdObj As DataGridView, ColIdx As Integer, SrtDir As String)
        If GrdObj Is Nothing OrElse ColIdx < 0 OrElse ColIdx >= GrdObj.Columns.Count Then Exit Sub
        Dim DirVal As System.ComponentModel.ListSortDirection = System.ComponentModel.ListSortDirection.Ascending
        If Not String.IsNullOrEmpty(SrtDir) AndAlso SrtDir.Trim.ToUpperInvariant.StartsWith("D") Then DirVal = System.ComponentModel.ListSortDirection.Descending
        GrdObj.Sort(GrdObj.Columns(ColIdx), DirVal)
    End Sub

#End Region

#Region "Shared helpers"

    Private Function ShownColumns(GrdObj As DataGridView) As List(Of DataGridViewColumn)
        Dim ColLst As New List(Of DataGridViewColumn)
        For Each GrdCol As DataGridViewColumn In GrdObj.Columns
            If GrdCol.Visible Then ColLst.Add(GrdCol)
        Next
        ColLst.Sort(Function(ColOne, ColTwo) ColOne.DisplayIndex.CompareTo(ColTwo.DisplayIndex))
        Return ColLst
    End Function

    Private Function ShownRows(GrdObj As DataGridView) As List(Of DataGridViewRow)
        Dim RowLst As New List(Of DataGridViewRow)
        For Each GrdRow As DataGridViewRow In GrdObj.Rows
            If GrdRow.Visible AndAlso Not GrdRow.IsNewRow Then RowLst.Add(GrdRow)
        Next
        Return RowLst
    End Function

    Private Function CellObject(GrdCel As DataGridViewCell, UseFmt As Boolean) As Object
        If UseFmt Then Return CellText(GrdCel, True)
        Dim CelVal As Object = GrdCel.Value
        If CelVal Is Nothing OrElse IsDBNull(CelVal) Then Return Nothing
        If TypeOf CelVal Is Image OrElse TypeOf CelVal Is Icon Then Return Nothing
        Return CelVal
    End Function

    Private Function CellText(GrdCel As DataGridViewCell, UseFmt As Boolean) As String
        Dim CelVal As Object = If(UseFmt, GrdCel.FormattedValue, GrdCel.Value)
        If CelVal Is Nothing OrElse IsDBNull(CelVal) Then Return ""
        If TypeOf CelVal Is Image OrElse TypeOf CelVal Is Icon Then Return ""
        If TypeOf CelVal Is IFormattable AndAlso Not UseFmt Then Return CType(CelVal, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return CelVal.ToString
    End Function

    ''' <summary>
    ''' Shown cells as delimited text. A comma separator quotes fields that need it.
    ''' </summary>
    Private Function DelimitedText(GrdObj As DataGridView, SepStr As String, UseHdr As Boolean, UseFmt As Boolean) As String
        Dim ColLst As List(Of DataGridViewColumn) = ShownColumns(GrdObj)
        If ColLst.Count = 0 Then Return ""
        Dim RetBld As New StringBuilder
        If UseHdr Then RetBld.AppendLine(String.Join(SepStr, ColLst.Select(Function(GrdCol) FieldText(GrdCol.HeaderText, SepStr))))
        For Each GrdRow As DataGridViewRow In ShownRows(GrdObj)
            Dim FldLst As New List(Of String)
            For Each GrdCol As DataGridViewColumn In ColLst
                FldLst.Add(FieldText(CellText(GrdRow.Cells(GrdCol.Index), UseFmt), SepStr))
            Next
            RetBld.AppendLine(String.Join(SepStr, FldLst))
        Next
        Return RetBld.ToString
    End Function

    Private Function FieldText(FldStr As String, SepStr As String) As String
        If FldStr Is Nothing Then Return ""
        If SepStr = vbTab Then Return FldStr.Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        If FldStr.Contains(SepStr) OrElse FldStr.Contains("""") OrElse FldStr.Contains(vbCr) OrElse FldStr.Contains(vbLf) Then
            Return """" & FldStr.Replace("""", """""") & """"
        End If
        Return FldStr
    End Function

    ''' <summary>
    ''' Shown cells as an HTML page holding one bordered table.
    ''' </summary>
    Private Function HtmlTable(GrdObj As DataGridView, UseFmt As Boolean) As String
        Dim ColLst As List(Of DataGridViewColumn) = ShownColumns(GrdObj)
        Dim RetBld As New StringBuilder
        RetBld.AppendLine("<html><head><meta charset=""utf-8""></head><body>")
        RetBld.AppendLine("<table border=""1"" cellspacing=""0"" cellpadding=""2"" style=""border-collapse:collapse"">")
        RetBld.Append("<tr>")
        For Each GrdCol As DataGridViewColumn In ColLst
            RetBld.Append("<th>" & GenStrings.MarkupScan(GrdCol.HeaderText) & "</th>")
        Next
        RetBld.AppendLine("</tr>")
        For Each GrdRow As DataGridViewRow In ShownRows(GrdObj)
            RetBld.Append("<tr>")
            For Each GrdCol As DataGridViewColumn In ColLst
                RetBld.Append("<td>" & GenStrings.MarkupScan(CellText(GrdRow.Cells(GrdCol.Index), UseFmt)) & "</td>")
            Next
            RetBld.AppendLine("</tr>")
        Next
        RetBld.AppendLine("</table></body></html>")
        Return RetBld.ToString
    End Function

    ''' <summary>
    ''' Shown cells as a DataTable of text columns named after the headers.
    ''' </summary>
    Private Function ToDataTable(GrdObj As DataGridView) As DataTable
        Dim DatTab As New DataTable(If(String.IsNullOrEmpty(GrdObj.Name), "Grid", GrdObj.Name))
        Dim ColLst As List(Of DataGridViewColumn) = ShownColumns(GrdObj)
        For Each GrdCol As DataGridViewColumn In ColLst
            Dim ColNam As String = If(String.IsNullOrEmpty(GrdCol.HeaderText), GrdCol.Name, GrdCol.HeaderText)
            Dim SufNum As Integer = 1
            Dim UseNam As String = ColNam
            While DatTab.Columns.Contains(UseNam)
                SufNum += 1 : UseNam = ColNam & SufNum.ToString
            End While
            DatTab.Columns.Add(UseNam, GetType(String))
        Next
        For Each GrdRow As DataGridViewRow In ShownRows(GrdObj)
            Dim NewRow As DataRow = DatTab.NewRow
            For ColIdx As Integer = 0 To ColLst.Count - 1
                NewRow(ColIdx) = CellText(GrdRow.Cells(ColLst(ColIdx).Index), False)
            Next
            DatTab.Rows.Add(NewRow)
        Next
        Return DatTab
    End Function

    ''' <summary>
    ''' A dialog filter from a description such as "Translations (*.smt)"; a description
    ''' without a pattern gets "All Files".
    ''' </summary>
    Friend Function DialogFilter(FilDes As String) As String
        If String.IsNullOrWhiteSpace(FilDes) Then Return "All Files (*.*)|*.*"
        If FilDes.Contains("|") Then Return FilDes
        Dim FltStr As String = GenSystem.ExtFilters(New List(Of String) From {FilDes})
        If FltStr.Length = 0 Then Return FilDes & " (*.*)|*.*"
        Return FltStr & "|All Files (*.*)|*.*"
    End Function

    ''' <summary>
    ''' Starts an Office program through COM, or says in a message box that it is missing.
    ''' </summary>
    Friend Function OfficeApp(PrgId As String, AppNam As String) As Object
        Try
            Return CreateObject(PrgId)
        Catch ex As Exception
            MsgBox(AppNam & " is not available on this computer." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            Return Nothing
        End Try
    End Function

#End Region

End Module
