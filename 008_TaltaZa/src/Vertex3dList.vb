Imports Teigha.Geometry

''' <summary>
''' Helpers on lists of figure vertices.
''' </summary>
Public Module Vertex3dList

    ''' <summary>Return the points of the vertices, in order</summary>
    Public Function Points(VtxLst As List(Of Vertex3d)) As List(Of Point3d)
        Points = New List(Of Point3d)
        For Each CurVtx As Vertex3d In VtxLst
            Points.Add(CurVtx.Point)
        Next
    End Function

    ''' <summary>Return True when any segment is an arc (non-zero bulge)</summary>
    Public Function HasBulges(VtxLst As List(Of Vertex3d)) As Boolean
        For Each CurVtx As Vertex3d In VtxLst
            If CurVtx.Bulge <> 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Replace every arc segment by chords whose middle ordinate (sagitta) does not exceed MidOrd;
    ''' elevations are interpolated along each arc.
    ''' </summary>
    Public Sub RemoveArcs(VtxLst As List(Of Vertex3d), MidOrd As Double)
        Dim NewLst As New List(Of Vertex3d)
        For VtxIdx As Integer = 0 To VtxLst.Count - 1
            Dim CurVtx As Vertex3d = VtxLst(VtxIdx)
            NewLst.Add(New Vertex3d(CurVtx.Point))
            ' * The last vertex starts no segment
            If CurVtx.Bulge = 0 OrElse VtxIdx = VtxLst.Count - 1 OrElse MidOrd <= 0 Then Continue For
            Dim NxtVtx As Vertex3d = VtxLst(VtxIdx + 1)
            Dim ChdLen As Double = ExtMath.Distance(CurVtx.Point, NxtVtx.Point, False)
            ' * Included angle and radius of the arc from its bulge
            Dim IncAng As Double = 4 * Math.Atan(Math.Abs(CurVtx.Bulge))
            Dim ArcRad As Double = ChdLen / (2 * Math.Sin(IncAng / 2))
            ' * Segment count so each chord's sagitta r(1 - cos(a/2)) stays within MidOrd
            Dim SegAng As Double = If(MidOrd >= ArcRad, IncAng, 2 * Math.Acos(1 - MidOrd / ArcRad))
            Dim SegCnt As Integer = Math.Max(1, CInt(Math.Ceiling(IncAng / SegAng)))
            ' * Centre from the chord: left normal times r cos(a/2), signed by the turn
            Dim BulSgn As Double = Math.Sign(CurVtx.Bulge)
            Dim DirX As Double = (NxtVtx.Point.X - CurVtx.Point.X) / ChdLen
            Dim DirY As Double = (NxtVtx.Point.Y - CurVtx.Point.Y) / ChdLen
            Dim CenOfs As Double = BulSgn * ArcRad * Math.Cos(IncAng / 2)
            Dim CenX As Double = (CurVtx.Point.X + NxtVtx.Point.X) / 2 - DirY * CenOfs
            Dim CenY As Double = (CurVtx.Point.Y + NxtVtx.Point.Y) / 2 + DirX * CenOfs
            Dim BegAng As Double = Math.Atan2(CurVtx.Point.Y - CenY, CurVtx.Point.X - CenX)
            For SegIdx As Integer = 1 To SegCnt - 1
                Dim SegFac As Double = SegIdx / SegCnt
                Dim CurAng As Double = BegAng + BulSgn * IncAng * SegFac
                NewLst.Add(New Vertex3d(New Point3d(CenX + ArcRad * Math.Cos(CurAng), CenY + ArcRad * Math.Sin(CurAng),
                                                    CurVtx.Point.Z + (NxtVtx.Point.Z - CurVtx.Point.Z) * SegFac)))
            Next
        Next
        VtxLst.Clear()
        VtxLst.AddRange(NewLst)
    End Sub

End Module
