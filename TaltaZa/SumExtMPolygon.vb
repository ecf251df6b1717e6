' Extension methods for MPolygon that add a loop from a list of bulge vertices, measure the length
' of every loop, and count vertices across all loops.
Imports Teigha.DatabaseServices

Imports DotNetSupp

Public Module SumExtMPolygon

    <Runtime.CompilerServices.Extension>
    Public Sub AddLoop(PolObj As MPolygon, BulLst As List(Of BulgeVertex), Optional ExcCro As Boolean = False, Optional TolVal As Double = 0)

        Dim BulCol As New BulgeVertexCollection : For Each BulVtxObj As BulgeVertex In BulLst : BulCol.Add(BulVtxObj) : Next
        PolObj.AppendMPolygonLoop(BulCol, ExcCro, TolVal)

    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function Perimeter(PolObj As MPolygon) As Double

        Dim PerRes As Double = 0
        Using PolObj.Hatch
            For CurLop As Integer = 0 To PolObj.NumMPolygonLoops - 1
                Dim SegLst As New List(Of Segment)
                Dim PrvVtx As BulgeVertex = Nothing
                Dim CurBulVtcCol As BulgeVertexCollection = PolObj.GetMPolygonLoopAt(CurLop)
                For Idx As Integer = 0 To CurBulVtcCol.Count - 1
                    Dim BulVtxObj As BulgeVertex = CurBulVtcCol(Idx)
                    ' Each vertex after the first joins its predecessor, lifted from 2D to 3D.
                    If Idx > 0 Then SegLst.Add(New Segment(SupExtPoint2d.To3D(PrvVtx.Vertex), SupExtPoint2d.To3D(BulVtxObj.Vertex)))
                    PrvVtx = BulVtxObj
                Next
                Dim CurPol As Polyline = SegmentList.ToPolyline(SegLst)
                Using CurPol
                    PerRes = PerRes + CurPol.Length
                End Using
            Next
        End Using
        Perimeter = PerRes

    End Function

    <Runtime.CompilerServices.Extension>
    Public Function VertexCount(PolObj As MPolygon) As Integer

        VertexCount = 0
        For CurLop As Integer = 0 To PolObj.NumMPolygonLoops - 1
            Dim CurBulVtcCol As BulgeVertexCollection = PolObj.GetMPolygonLoopAt(CurLop)
            VertexCount = VertexCount + CurBulVtcCol.Count
        Next

    End Function

End Module
