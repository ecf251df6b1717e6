Option Explicit On

Imports System.Text

''' <summary>
''' Spreadsheet cell naming: column letters and A1-style references.
''' </summary>
Public Module GenExcelFunc

    ''' <summary>
    ''' The column letters of a 1-based column number: 1 gives "A", 26 "Z", 27 "AA", 703 "AAA".
    ''' The number may come as text. Zero, negative or unreadable numbers give "".
    ''' </summary>
    Public Function ColumnLetter(ColNum As Object) As String
        Dim ColVal As Integer
        If ColNum Is Nothing OrElse Not Integer.TryParse(ColNum.ToString.Trim, ColVal) OrElse ColVal < 1 Then Return ""
        Dim RetBld As New StringBuilder
        While ColVal > 0
            Dim RemVal As Integer = (ColVal - 1) Mod 26
            RetBld.Insert(0, ChrW(AscW("A"c) + RemVal))
            ColVal = (ColVal - 1) \ 26
        End While
        Return RetBld.ToString
    End Function

    ''' <summary>
    ''' Reads an A1-style reference into Item1 = row and Item2 = column, both 1-based: "C12"
    ''' gives (12, 3) and "AB99" gives (99, 28). Case and "$" marks are ignored. Without letters
    ''' the column is 0; without digits the row is 0.
    ''' </summary>
    Public Function ExcelRowCol(CelRef As String) As GenInteger.IntegerPair
        Dim ColVal As Integer = 0, RowVal As Integer = 0
        If Not String.IsNullOrWhiteSpace(CelRef) Then
            For Each ChrVal As Char In CelRef.Trim.ToUpperInvariant
                If ChrVal >= "A"c AndAlso ChrVal <= "Z"c Then
                    ColVal = ColVal * 26 + (AscW(ChrVal) - AscW("A"c) + 1)
                ElseIf Char.IsDigit(ChrVal) Then
                    RowVal = RowVal * 10 + (AscW(ChrVal) - AscW("0"c))
                End If
            Next
        End If
        Return New GenInteger.IntegerPair(RowVal, ColVal)
    End Function

End Module
