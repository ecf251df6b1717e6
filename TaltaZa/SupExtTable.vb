Imports Teigha.DatabaseServices

''' <summary>
''' Table helpers: data rows below the title and header rows, and block cells.
''' </summary>
Public Module SupExtTable

    ''' <summary>Number of rows above the data: title and header</summary>
    Private Const HdrCnt As Integer = 2

    ''' <summary>Return the index of the first data row (after title and header)</summary>
    Public Function FirstRow(TblRef As Table) As Integer
        Return Math.Min(HdrCnt, TblRef.Rows.Count)
    End Function

    ''' <summary>Size the table to a number of data rows (at least MinCnt), new rows formatted like the first data row</summary>
    Public Sub SetDataRowCount(TblRef As Table, RowCnt As Integer, MinCnt As Integer)
        Dim NewCnt As Integer = HdrCnt + Math.Max(RowCnt, MinCnt)
        Dim OldCnt As Integer = TblRef.Rows.Count
        If NewCnt > OldCnt Then
            TblRef.InsertRows(OldCnt, TblRef.Rows(OldCnt - 1).Height, NewCnt - OldCnt)
            For RowIdx As Integer = OldCnt To NewCnt - 1
                For ColIdx As Integer = 0 To TblRef.Columns.Count - 1
                    TblRef.Cells(RowIdx, ColIdx).TextHeight = TblRef.Cells(Math.Max(HdrCnt, OldCnt - 1), ColIdx).TextHeight
                Next
            Next
        ElseIf NewCnt < OldCnt Then
            TblRef.DeleteRows(NewCnt, OldCnt - NewCnt)
        End If
    End Sub

    ''' <summary>Show a block in a cell at a scale (0 = fit the cell)</summary>
    Public Sub SetBlock(TblRef As Table, RowIdx As Integer, ColIdx As Integer, BlkNam As String, BlkScl As Double)
        Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(TblRef.Database, BlkNam, OpenMode.ForRead)
        If BlkRec Is Nothing Then Exit Sub
        ' * A scale of 0 fits the block to the cell
        TblRef.SetBlockTableRecordId(RowIdx, ColIdx, BlkRec.ObjectId, BlkScl <= 0)
        If BlkScl > 0 Then TblRef.SetBlockScale(RowIdx, ColIdx, BlkScl)
    End Sub

    ''' <summary>Return the index of the header row (below the title row)</summary>
    Public Function HeaderRow(TblRef As Table) As Integer
        Return Math.Max(0, Math.Min(HdrCnt, TblRef.Rows.Count) - 1)
    End Function

End Module
