Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A regular elevation grid over extents: nodes every CelSiz in X and Y from the minimum
''' corner. Nodes without a value hold NoData (-32767); elevations between nodes are
''' interpolated bilinearly from the four nodes around a point.
''' </summary>
Public Class GridSurface

    ''' <summary>Value of a node that has no elevation</summary>
    Public Const NoData As Double = -32767.0

    Private GrdVal(,) As Double
    Private GrdOrg As Point3d
    Private GrdSiz As Double

    Public Property Name As String
    Public ReadOnly Property ColumnCount As Integer
    Public ReadOnly Property RowCount As Integer

    ''' <summary>A grid named GrdNam covering GrdExt with nodes CelSiz apart, all without value</summary>
    Public Sub New(GrdNam As String, GrdExt As Extents3d, CelSiz As Double)
        Name = GrdNam
        GrdSiz = If(CelSiz > 0, CelSiz, 1.0)
        GrdOrg = New Point3d(GrdExt.MinPoint.X, GrdExt.MinPoint.Y, 0)
        _ColumnCount = CInt(Math.Ceiling((GrdExt.MaxPoint.X - GrdExt.MinPoint.X) / GrdSiz)) + 1
        _RowCount = CInt(Math.Ceiling((GrdExt.MaxPoint.Y - GrdExt.MinPoint.Y) / GrdSiz)) + 1
        ReDim GrdVal(_ColumnCount - 1, _RowCount - 1)
        For ColIdx As Integer = 0 To _ColumnCount - 1
            For RowIdx As Integer = 0 To _RowCount - 1
                GrdVal(ColIdx, RowIdx) = NoData
            Next
        Next
    End Sub

    ''' <summary>Set every node under the TIN to the TIN's elevation there</summary>
    Public Sub ApplyTriangulation(TinSur As TinSurface)
        ApplyTriangulation(TinSur.Triangles(0.0))
    End Sub

    ''' <summary>Set every node under the triangles (those of a surface) to their elevation there</summary>
    Public Sub ApplyTriangulation(TriLst As List(Of Triangle))
        For Each CurTri As Triangle In TriLst
            ' * Only the nodes inside the triangle's extents are tested
            Dim ColBeg As Integer = Math.Max(0, CInt(Math.Ceiling((Math.Min(CurTri.PointA.X, Math.Min(CurTri.PointB.X, CurTri.PointC.X)) - GrdOrg.X) / GrdSiz)))
            Dim ColEnd As Integer = Math.Min(_ColumnCount - 1, CInt(Math.Floor((Math.Max(CurTri.PointA.X, Math.Max(CurTri.PointB.X, CurTri.PointC.X)) - GrdOrg.X) / GrdSiz)))
            Dim RowBeg As Integer = Math.Max(0, CInt(Math.Ceiling((Math.Min(CurTri.PointA.Y, Math.Min(CurTri.PointB.Y, CurTri.PointC.Y)) - GrdOrg.Y) / GrdSiz)))
            Dim RowEnd As Integer = Math.Min(_RowCount - 1, CInt(Math.Floor((Math.Max(CurTri.PointA.Y, Math.Max(CurTri.PointB.Y, CurTri.PointC.Y)) - GrdOrg.Y) / GrdSiz)))
            For ColIdx As Integer = ColBeg To ColEnd
                For RowIdx As Integer = RowBeg To RowEnd
                    Dim NodPnt As Point3d = NodePoint(ColIdx, RowIdx)
                    If CurTri.Encloses(NodPnt, True) Then GrdVal(ColIdx, RowIdx) = CurTri.ElevationAt(NodPnt)
                Next
            Next
        Next
    End Sub

    Private Function NodePoint(ColIdx As Integer, RowIdx As Integer) As Point3d
        Return New Point3d(GrdOrg.X + ColIdx * GrdSiz, GrdOrg.Y + RowIdx * GrdSiz, 0)
    End Function

    ''' <summary>The elevation at a point from the four nodes around it; NoData off the grid or next to a node without value</summary>
    Public Function ElevationAt(ChkPnt As Point3d) As Double
        Dim RelX As Double = (ChkPnt.X - GrdOrg.X) / GrdSiz
        Dim RelY As Double = (ChkPnt.Y - GrdOrg.Y) / GrdSiz
        If RelX < 0 OrElse RelY < 0 OrElse RelX > _ColumnCount - 1 OrElse RelY > _RowCount - 1 Then Return NoData
        Dim ColIdx As Integer = Math.Min(CInt(Math.Floor(RelX)), _ColumnCount - 2)
        Dim RowIdx As Integer = Math.Min(CInt(Math.Floor(RelY)), _RowCount - 2)
        If ColIdx < 0 OrElse RowIdx < 0 Then
            ' * A grid of one column or row holds its nodes only
            Return GrdVal(CInt(Math.Round(RelX)), CInt(Math.Round(RelY)))
        End If
        Dim FacX As Double = RelX - ColIdx, FacY As Double = RelY - RowIdx
        Dim ValLL As Double = GrdVal(ColIdx, RowIdx), ValLR As Double = GrdVal(ColIdx + 1, RowIdx)
        Dim ValUL As Double = GrdVal(ColIdx, RowIdx + 1), ValUR As Double = GrdVal(ColIdx + 1, RowIdx + 1)
        If ValLL = NoData OrElse ValLR = NoData OrElse ValUL = NoData OrElse ValUR = NoData Then Return NoData
        Return ValLL * (1 - FacX) * (1 - FacY) + ValLR * FacX * (1 - FacY) + ValUL * (1 - FacX) * FacY + ValUR * FacX * FacY
    End Function

    ''' <summary>The nodes that have a value, as points</summary>
    Public Function Points() As List(Of Point3d)
        Points = New List(Of Point3d)
        For RowIdx As Integer = 0 To _RowCount - 1
            For ColIdx As Integer = 0 To _ColumnCount - 1
                If GrdVal(ColIdx, RowIdx) <> NoData Then
                    Dim NodPnt As Point3d = NodePoint(ColIdx, RowIdx)
                    Points.Add(New Point3d(NodPnt.X, NodPnt.Y, GrdVal(ColIdx, RowIdx)))
                End If
            Next
        Next
    End Function

    ''' <summary>Location of the first node (minimum corner)</summary>
    Public ReadOnly Property Origin As Point3d
        Get
            Return GrdOrg
        End Get
    End Property

    ''' <summary>Distance between nodes</summary>
    Public ReadOnly Property CellSize As Double
        Get
            Return GrdSiz
        End Get
    End Property

    ''' <summary>Value of a node, NoData when it has none</summary>
    Public Function NodeValue(ColIdx As Integer, RowIdx As Integer) As Double
        Return GrdVal(ColIdx, RowIdx)
    End Function

    ''' <summary>Set the value of a node (NoData clears it)</summary>
    Public Sub SetNodeValue(ColIdx As Integer, RowIdx As Integer, NodVal As Double)
        GrdVal(ColIdx, RowIdx) = NodVal
    End Sub

End Class
