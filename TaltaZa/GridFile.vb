Imports System.Globalization
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' An elevation grid file: ESRI ASCII grid (header ncols, nrows, xllcorner/xllcenter,
''' yllcorner/yllcenter, cellsize, nodata_value, then rows of elevations, north row first).
''' </summary>
Public Class GridFile

    Public Property Extents As Extents3d
    Public Property RowCount As Integer
    Public Property ColumnCount As Integer
    Public Property ProjectCode As String = ""
    ''' <summary>True once a grid header has been read</summary>
    Public Property IsValid As Boolean

    ''' <summary>Cell values in file order (north row first), the no-data value and the cell layout</summary>
    Private CelVal As New List(Of Double)
    Private NodVal As Double = Double.NaN
    Private CelSiz As Double
    Private GrdOrg As Point3d

    ''' <summary>Read a grid's size and bounds; elevations are scanned for the Z range unless HdrOnl</summary>
    Public Sub Import(FilNam As String, HdrOnl As Boolean)
        If IO.Path.GetExtension(FilNam).ToUpper <> ".ASC" Then Exit Sub
        Dim HdrDic As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        CelVal.Clear()
        Dim MinZ As Double = 0, MaxZ As Double = 0, HasZ As Boolean = False
        For Each LinTxt As String In IO.File.ReadLines(FilNam)
            Dim LinVal() As String = LinTxt.Trim.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If LinVal.Length = 0 Then Continue For
            Dim NumVal As Double
            ' * Header lines are a name and a value
            If LinVal.Length = 2 AndAlso Not Double.TryParse(LinVal(0), NumberStyles.Float, CultureInfo.InvariantCulture, NumVal) Then
                HdrDic(LinVal(0)) = Double.Parse(LinVal(1), CultureInfo.InvariantCulture)
                Continue For
            End If
            If HdrOnl Then Exit For
            NodVal = If(HdrDic.ContainsKey("nodata_value"), HdrDic("nodata_value"), Double.NaN)
            For Each CelTxt As String In LinVal
                Dim CelZ As Double = Double.Parse(CelTxt, CultureInfo.InvariantCulture)
                CelVal.Add(CelZ)
                If CelZ = NodVal Then Continue For
                If Not HasZ Then MinZ = CelZ : MaxZ = CelZ : HasZ = True
                MinZ = Math.Min(MinZ, CelZ) : MaxZ = Math.Max(MaxZ, CelZ)
            Next
        Next
        If Not (HdrDic.ContainsKey("ncols") AndAlso HdrDic.ContainsKey("nrows") AndAlso HdrDic.ContainsKey("cellsize")) Then Exit Sub
        ColumnCount = CInt(HdrDic("ncols"))
        RowCount = CInt(HdrDic("nrows"))
        CelSiz = HdrDic("cellsize")
        ' * A centre origin lies half a cell inside the corner
        Dim OrgX As Double = If(HdrDic.ContainsKey("xllcorner"), HdrDic("xllcorner"), If(HdrDic.ContainsKey("xllcenter"), HdrDic("xllcenter") - CelSiz / 2, 0))
        Dim OrgY As Double = If(HdrDic.ContainsKey("yllcorner"), HdrDic("yllcorner"), If(HdrDic.ContainsKey("yllcenter"), HdrDic("yllcenter") - CelSiz / 2, 0))
        GrdOrg = New Point3d(OrgX, OrgY, 0)
        Extents = New Extents3d(New Point3d(OrgX, OrgY, MinZ), New Point3d(OrgX + ColumnCount * CelSiz, OrgY + RowCount * CelSiz, MaxZ))
        IsValid = True
    End Sub

    ''' <summary>
    ''' The cell centres with values as points, taking every StpVal-th row and column (1 takes
    ''' all), read after Import without HdrOnl.
    ''' </summary>
    Default Public ReadOnly Property Item(StpVal As Integer) As List(Of Point3d)
        Get
            Dim PntLst As New List(Of Point3d)
            If StpVal < 1 Then StpVal = 1
            For RowIdx As Integer = 0 To RowCount - 1 Step StpVal
                For ColIdx As Integer = 0 To ColumnCount - 1 Step StpVal
                    Dim ValIdx As Integer = RowIdx * ColumnCount + ColIdx
                    If ValIdx >= CelVal.Count OrElse CelVal(ValIdx) = NodVal Then Continue For
                    PntLst.Add(New Point3d(GrdOrg.X + (ColIdx + 0.5) * CelSiz, GrdOrg.Y + (RowCount - RowIdx - 0.5) * CelSiz, CelVal(ValIdx)))
                Next
            Next
            Return PntLst
        End Get
    End Property

    ''' <summary>Write a grid surface as an ESRI ASCII grid, its nodes as cell centres</summary>
    Public Shared Sub Export(FilNam As String, GrdSur As GridSurface)
        Using AscWtr As New IO.StreamWriter(FilNam, False)
            AscWtr.WriteLine("ncols " & GrdSur.ColumnCount)
            AscWtr.WriteLine("nrows " & GrdSur.RowCount)
            AscWtr.WriteLine("xllcenter " & GrdSur.Origin.X.ToString(CultureInfo.InvariantCulture))
            AscWtr.WriteLine("yllcenter " & GrdSur.Origin.Y.ToString(CultureInfo.InvariantCulture))
            AscWtr.WriteLine("cellsize " & GrdSur.CellSize.ToString(CultureInfo.InvariantCulture))
            AscWtr.WriteLine("nodata_value " & GridSurface.NoData.ToString(CultureInfo.InvariantCulture))
            For RowIdx As Integer = GrdSur.RowCount - 1 To 0 Step -1
                Dim RowTxt As New List(Of String)
                For ColIdx As Integer = 0 To GrdSur.ColumnCount - 1
                    RowTxt.Add(GrdSur.NodeValue(ColIdx, RowIdx).ToString("0.###", CultureInfo.InvariantCulture))
                Next
                AscWtr.WriteLine(String.Join(" ", RowTxt))
            Next
        End Using
    End Sub

End Class
