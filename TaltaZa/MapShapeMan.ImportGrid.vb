' Loads every shapefile in the chosen folder into the import grid, with one row per file, and
' builds a DataSet holding one field table per file, named after the file without its extension.
' Each row's Tag keeps the full path, which the row-enter handler uses to find that file's table
' and bind it to the field grid. Changing a row's draw type rebuilds the property-name list, and
' entering or selecting a row calls ImportMainToGrid. The other handlers read ShpLst and ImpDat,
' which the click handler replaces on each load.
Imports System.IO
Imports DotNetSupp

Partial Public Class MapShapeMan
    Inherits Form

#Region "Import Tab - Main Functions"
    Private Sub ImpFil_Click(sender As Object, e As EventArgs) Handles ImpFil.Click
        If Directory.Exists(ImpFol.Text) = True Then
            ' Only the folder's top level is searched. If no .shp file is found, the grid and
            ' DataSet are left exactly as they were.
            ShpLst = New List(Of String)(Directory.GetFiles(ImpFol.Text, "*.shp"))
            If ShpLst.Count > 0 Then
                Dim _Tim As Date = Now
                Dim _Fol As String = GenStrings.SplitLast(ImpFol.Text.Substring(0, ImpFol.Text.Length), "\")
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Loading Folder [" & _Fol & "] ... ", False)
                GenSystem.DoEvents()
                ' The grid and DataSet are both reset before the loop, so rows and tables are
                ' added in the same ShpLst order.
                ImpGrd.Rows.Clear()
                ImpDat = New DataSet
                ImpDat.DataSetName = GenDateTime.DateTimeKey(Nothing)
                For Each _Pth As String In ShpLst
                    Dim _Nam As String = Path.GetFileNameWithoutExtension(_Pth)
                    ' Each shapefile is disposed as soon as its header and field list have been
                    ' copied into the grid and table.
                    Using _Shp As New ShapeFile
                        _Shp.EchoCmds = False
                        _Shp.Open(_Pth)
                        Dim _Typ As String = _Shp.FileType.ToString & " (" & _Shp.FileCode & ")"
                        Dim _Drw As String = ImportObjectType(_Shp.FileType)
                        ' Add Row to Grid
                        Dim _Idx As Integer = ImpGrd.Rows.Add()
                        Dim _Row As DataGridViewRow = ImpGrd.Rows(_Idx)
                        _Row.Cells(ChkCol.Index).Value = True
                        _Row.Cells(FilCol.Index).Value = _Nam.ToUpper
                        _Row.Cells(CntCol.Index).Value = _Shp.Count
                        _Row.Cells(TypCol.Index).Value = _Typ
                        _Row.Cells(DrwCol.Index).Value = _Drw
                        _Row.Tag = _Pth
                        ' Add Table
                        Dim _Lst As List(Of GenDataTable.DataField) = _Shp.FieldList
                        ' The table name equals the file name without extension, which is the key
                        ' the row-enter handler uses to fetch this table.
                        Dim _Dtb As DataTable = ImpDat.Tables.Add(_Nam)
                        _Dtb.Columns.Add("*", GetType(Boolean))
                        _Dtb.Columns.Add("Name", GetType(String))
                        _Dtb.Columns.Add("Type", GetType(String))
                        _Dtb.Columns.Add("Len", GetType(String))
                        _Dtb.Columns.Add("Dec", GetType(String))
                        ' Initialize Properties
                        Dim _Prp As String = ""
                        For Each _Fld As GenDataTable.DataField In _Lst
                            Dim _Row2 As DataRow = _Dtb.Rows.Add()
                            _Row2.Item(0) = True
                            _Row2.Item(1) = _Fld.FldNam
                            _Row2.Item(2) = _Fld.FldTyp
                            _Row2.Item(3) = _Fld.FldLen
                            _Row2.Item(4) = _Fld.FldDec
                            ' Field names are matched case-insensitively by substring, so
                            ' ELEVATION also matches ELEV. Only the Layer rule applies to every
                            ' draw type; the other rules need both a name match and one particular
                            ' draw type.
                            If _Fld.FldNam.ToUpper.Contains("POINT") = True AndAlso
                               _Drw = "CogoPoint" Then
                                _Prp &= IIf(GenStrings.IsValid(_Prp) = True, Environment.NewLine, "")
                                _Prp &= ("Number:[" & _Fld.FldNam & "]")
                            End If
                            If _Fld.FldNam.ToUpper.Contains("DESC") = True AndAlso
                               _Drw = "FeatureLine" Then
                                _Prp &= IIf(GenStrings.IsValid(_Prp) = True, Environment.NewLine, "")
                                _Prp &= ("Description:[" & _Fld.FldNam & "]")
                            End If
                            If _Fld.FldNam.ToUpper.Contains("ELEV") = True AndAlso
                               _Drw = "Polyline2d" Then
                                _Prp &= IIf(GenStrings.IsValid(_Prp) = True, Environment.NewLine, "")
                                _Prp &= ("Elevation:[" & _Fld.FldNam & "]")
                            End If
                            If _Fld.FldNam.ToUpper.Contains("LAYER") = True Then
                                _Prp &= IIf(GenStrings.IsValid(_Prp) = True, Environment.NewLine, "")
                                _Prp &= ("Layer:[" & _Fld.FldNam & "]")
                            End If
                        Next
                        _Row.Cells(PrpCol.Index).Value = _Prp
                    End Using
                Next
                ' Clearing the current cell leaves no row active once loading ends.
                ImpGrd.CurrentCell = Nothing
                ImpGrd.AutoResizeColumns()
                ' Load Previous Settings
                Dim _Pth3 As String = DwgFol.Text & "Settings.smi"
                If File.Exists(_Pth3) = True Then
                    ImportLoadSet(_Pth3)
                End If
                ' The same echo line is repeated with the elapsed time since _Tim, shown in
                ' seconds to four decimals.
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Loading Folder [" & _Fol & "] ... " & Now.Subtract(_Tim).TotalSeconds.ToString("0.0000 Seconds"), True)
                GenSystem.DoEvents()
            End If
        Else
            MsgBox("Designated Import Folder Does Not Exist !!!")
        End If
    End Sub
    Private Sub ImpGrd_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles ImpGrd.CellValueChanged
        ' Header cells (row -1) and all other columns are ignored. Setting DrwCol during loading
        ' also raises this event, so PrpNam then reflects the last file loaded.
        If e.RowIndex > -1 AndAlso e.ColumnIndex = DrwCol.Index Then
            PrpNam.Items.Clear()
            PrpNam.Items.Add("Layer")
            ' Layer is always offered. Draw types with no specific properties, and unlisted
            ' values, end up with Layer only.
            Select Case ImpGrd.Item(DrwCol.Index, e.RowIndex).Value
                Case "Catchment"
                    PrpNam.Items.Add("Name")
                    PrpNam.Items.Add("Description")
                Case "CogoPoint"
                    PrpNam.Items.Add("Number")
                Case "FeatureLine"
                    PrpNam.Items.Add("Name")
                    PrpNam.Items.Add("Description")
                Case "MultiLine"
                    ' No Specific Properties
                Case "Parcel"
                    ' No Specific Properties
                Case "Point"
                    ' No Specific Properties
                Case "Polyline2d"
                    PrpNam.Items.Add("Elevation")
                    PrpNam.Items.Add("Width")
                Case "Polyline3d"
                    PrpNam.Items.Add("Elevation")
                    PrpNam.Items.Add("Width")
                Case "Spline"
                    ' No Specific Properties
            End Select
        End If
    End Sub
    Private Sub ImpGrd_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles ImpGrd.RowEnter
        ' While rows are still being added, the row count is below ShpLst.Count, so binding is
        ' skipped until the grid is fully loaded.
        If ImpGrd.RowCount = ShpLst.Count Then
            If ImpDat.Tables.Count > 0 Then
                Dim _Pth As String = ImpGrd.Rows(e.RowIndex).Tag
                Dim _Nam As String = Path.GetFileNameWithoutExtension(_Pth)
                FldGrd.DataSource = ImpDat.Tables(_Nam)
                FldGrd.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                ' Column 0 is skipped, so the "*" checkbox stays the only editable field column.
                For I As Integer = 1 To FldGrd.ColumnCount - 1
                    FldGrd.Columns(I).ReadOnly = True
                Next
                PrpVal.Items.Clear()
                ' Each field name is listed in brackets, the same form used in the default mapping
                ' strings.
                For Y As Integer = 0 To FldGrd.RowCount - 1
                    PrpVal.Items.Add("[" & FldGrd.Item(1, Y).Value & "]")
                Next
            End If
            ImportMainToGrid()
        End If
    End Sub
    Private Sub ImpGrd_SelectionChanged(sender As Object, e As EventArgs) Handles ImpGrd.SelectionChanged
        ' The handler runs only when exactly one row is selected; multi-row selections are
        ' ignored.
        If ImpGrd.SelectedRows.Count = 1 Then
            ImportMainToGrid()
        End If
    End Sub
#End Region
End Class
