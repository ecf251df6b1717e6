' Stand-in for the Excel program, written for the TaltaZa project: not Excel and not its COM
' interface. CreateObject("Excel.Application") finds the class below by its ProgId when this
' assembly stands beside the host program (Mono looks there). It keeps the cells it is given and,
' when made visible, writes each workbook to a file and prints the file's path: a new sheet as
' CSV (its cells from A1 on), an opened file as a copy.

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Excel

    <ProgId("Excel.Application")>
    Public Class Application

        Public ReadOnly Property Workbooks As New Workbooks

        ''' <summary>Showing the program writes what each workbook holds and prints where.</summary>
        Public Property Visible As Boolean
            Get
                Return IsVis
            End Get
            Set(value As Boolean)
                IsVis = value
                If value Then
                    For Each CurBok As Workbook In Workbooks.Items
                        Console.Out.WriteLine("Excel: " & CurBok.Write())
                    Next
                End If
            End Set
        End Property
        Private IsVis As Boolean

    End Class

    Public Class Workbooks

        Friend ReadOnly Items As New List(Of Workbook)

        Public Function Add() As Workbook
            Items.Add(New Workbook(""))
            Return Items(Items.Count - 1)
        End Function

        Public Function Open(Filename As String) As Workbook
            If Not File.Exists(Filename) Then Throw New FileNotFoundException("Excel can't find the file.", Filename)
            Items.Add(New Workbook(Filename))
            Return Items(Items.Count - 1)
        End Function

    End Class

    Public Class Workbook

        Public ReadOnly Property ActiveSheet As New Worksheet
        Private ReadOnly SrcFil As String

        Friend Sub New(FilNam As String)
            SrcFil = FilNam
        End Sub

        ''' <summary>Writes the workbook to the stand-in's output folder; returns the file's path.</summary>
        Friend Function Write() As String
            Dim OutFil As String = OutputFile("Book", If(SrcFil.Length = 0, ".csv", Path.GetExtension(SrcFil)))
            If SrcFil.Length > 0 Then
                File.Copy(SrcFil, OutFil, True)
            Else
                File.WriteAllText(OutFil, ActiveSheet.ToCsv(), New UTF8Encoding(False))
            End If
            Return OutFil
        End Function

    End Class

    Public Class Worksheet

        Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Friend ReadOnly BoldRows As New HashSet(Of Integer)

        Public Function Cells(RowIndex As Integer, ColumnIndex As Integer) As Range
            Return New Range(Me, RowIndex, ColumnIndex, RowIndex, ColumnIndex)
        End Function

        Public Function Range(Cell1 As Range, Cell2 As Range) As Range
            Return New Range(Me, Math.Min(Cell1.Row1, Cell2.Row1), Math.Min(Cell1.Col1, Cell2.Col1),
                             Math.Max(Cell1.Row2, Cell2.Row2), Math.Max(Cell1.Col2, Cell2.Col2))
        End Function

        ''' <summary>A whole row (by number), or all rows.</summary>
        Public Function Rows(Optional RowIndex As Integer = 0) As Range
            If RowIndex = 0 Then Return New Range(Me, 1, 1, Integer.MaxValue, Integer.MaxValue)
            Return New Range(Me, RowIndex, 1, RowIndex, Integer.MaxValue)
        End Function

        Public Function Columns(Optional ColumnIndex As Integer = 0) As Range
            If ColumnIndex = 0 Then Return New Range(Me, 1, 1, Integer.MaxValue, Integer.MaxValue)
            Return New Range(Me, 1, ColumnIndex, Integer.MaxValue, ColumnIndex)
        End Function

        ''' <summary>The used cells from A1 on as CSV lines (invariant numbers, quoted where needed).</summary>
        Friend Function ToCsv() As String
            Dim MaxRow As Integer = 0, MaxCol As Integer = 0
            For Each CelKey As Tuple(Of Integer, Integer) In Values.Keys
                MaxRow = Math.Max(MaxRow, CelKey.Item1) : MaxCol = Math.Max(MaxCol, CelKey.Item2)
            Next
            Dim RetBld As New StringBuilder
            For RowIdx As Integer = 1 To MaxRow
                Dim CelLst As New List(Of String)
                For ColIdx As Integer = 1 To MaxCol
                    Dim CelVal As Object = Nothing
                    Values.TryGetValue(Tuple.Create(RowIdx, ColIdx), CelVal)
                    Dim CelStr As String = If(TypeOf CelVal Is IFormattable, DirectCast(CelVal, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture), If(CelVal Is Nothing, "", CelVal.ToString))
                    If CelStr.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then CelStr = """" & CelStr.Replace("""", """""") & """"
                    CelLst.Add(CelStr)
                Next
                RetBld.Append(String.Join(",", CelLst)).Append(vbLf)
            Next
            Return RetBld.ToString
        End Function

    End Class

    Public Class Range

        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer

        Friend Sub New(OwnSht As Worksheet, FstRow As Integer, FstCol As Integer, LstRow As Integer, LstCol As Integer)
            Sheet = OwnSht : Row1 = FstRow : Col1 = FstCol : Row2 = LstRow : Col2 = LstCol
        End Sub

        ''' <summary>One value for every cell of the range, or a two-dimensional array laid from its top left cell.</summary>
        Public Property Value As Object
            Get
                Dim CelVal As Object = Nothing
                Sheet.Values.TryGetValue(Tuple.Create(Row1, Col1), CelVal)
                Return CelVal
            End Get
            Set(value As Object)
                Dim ValAry As Array = TryCast(value, Array)
                For RowIdx As Integer = Row1 To Row2
                    For ColIdx As Integer = Col1 To Col2
                        If ValAry Is Nothing Then
                            Sheet.Values(Tuple.Create(RowIdx, ColIdx)) = value
                        ElseIf RowIdx - Row1 <= ValAry.GetUpperBound(0) - ValAry.GetLowerBound(0) AndAlso
                               ColIdx - Col1 <= ValAry.GetUpperBound(1) - ValAry.GetLowerBound(1) Then
                            Sheet.Values(Tuple.Create(RowIdx, ColIdx)) = ValAry.GetValue(ValAry.GetLowerBound(0) + RowIdx - Row1, ValAry.GetLowerBound(1) + ColIdx - Col1)
                        End If
                    Next
                Next
            End Set
        End Property

        Public ReadOnly Property Font As New Font

        ''' <summary>Column widths are not kept: nothing to fit.</summary>
        Public Sub AutoFit()
        End Sub

    End Class

    Public Class Font
        Public Property Bold As Boolean
    End Class

    Friend Module OutputFolder

        ''' <summary>A new file NAMEn.EXT in the folder "Office" of the temporary folder.</summary>
        Friend Function OutputFile(FilNam As String, FilExt As String) As String
            Dim OutFol As String = Path.Combine(Path.GetTempPath, "Office")
            Directory.CreateDirectory(OutFol)
            Dim FilNum As Integer = 1
            While File.Exists(Path.Combine(OutFol, FilNam & FilNum & FilExt))
                FilNum += 1
            End While
            Return Path.Combine(OutFol, FilNam & FilNum & FilExt)
        End Function

    End Module

End Namespace
