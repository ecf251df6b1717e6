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

    ''' <summary>
    ''' Return the plan area enclosed by the vertices (the closing side from the last vertex back to
    ''' the first included), arc segments adding or removing their circular segment by their bulge.
    ''' </summary>
    Public Function Area(VtxLst As List(Of Vertex3d)) As Double
        Dim AreSum As Double = 0
        For VtxIdx As Integer = 0 To VtxLst.Count - 1
            Dim CurVtx As Vertex3d = VtxLst(VtxIdx)
            Dim NxtVtx As Vertex3d = VtxLst((VtxIdx + 1) Mod VtxLst.Count)
            ' * Shoelace term of the chord
            AreSum += (CurVtx.Point.X * NxtVtx.Point.Y - NxtVtx.Point.X * CurVtx.Point.Y) / 2
            ' * A positive bulge turns left: its arc lies right of the chord, outside a counter-clockwise outline
            If CurVtx.Bulge <> 0 Then
                Dim ChdLen As Double = ExtMath.Distance(CurVtx.Point, NxtVtx.Point, False)
                Dim IncAng As Double = 4 * Math.Atan(Math.Abs(CurVtx.Bulge))
                Dim ArcRad As Double = ChdLen / (2 * Math.Sin(IncAng / 2))
                AreSum += Math.Sign(CurVtx.Bulge) * ArcRad * ArcRad / 2 * (IncAng - Math.Sin(IncAng))
            End If
        Next
        Return Math.Abs(AreSum)
    End Function

    '''<summary>Return True when the vertices end where they begin in plan (a closed figure listed with its first vertex repeated)</summary>
    Public Function IsClosed(VtxLst As List(Of Vertex3d)) As Boolean
        If VtxLst.Count < 3 Then Return False
        Return SupExtPoint3d.FuzzEquals(VtxLst(0).Point, VtxLst(VtxLst.Count - 1).Point, True)
    End Function

    '''<summary>Return the plan length along the vertices in order, arcs by their bulge (no closing side is added)</summary>
    Public Function Length(VtxLst As List(Of Vertex3d)) As Double
        Dim LenSum As Double = 0
        For VtxIdx As Integer = 0 To VtxLst.Count - 2
            Dim ChdLen As Double = ExtMath.Distance(VtxLst(VtxIdx).Point, VtxLst(VtxIdx + 1).Point, False)
            If VtxLst(VtxIdx).Bulge = 0 OrElse ChdLen = 0 Then
                LenSum += ChdLen
            Else
                Dim IncAng As Double = 4 * Math.Atan(Math.Abs(VtxLst(VtxIdx).Bulge))
                LenSum += ChdLen / (2 * Math.Sin(IncAng / 2)) * IncAng
            End If
        Next
        Return LenSum
    End Function

    '''<summary>Return True when an open figure ends on its first vertex (closed by a repeated point instead of its closed flag)</summary>
    Public Function ClosesBad(VtxLst As List(Of Vertex3d)) As Boolean
        If VtxLst.Count < 3 Then Return False
        Return SupExtPoint3d.FuzzEquals(VtxLst(0).Point, VtxLst(VtxLst.Count - 1).Point, True)
    End Function

    '''<summary>Return True when two vertices stand on the same plan position (the last repeating the first is not counted)</summary>
    Public Function HasDuplicates(VtxLst As List(Of Vertex3d)) As Boolean
        For OneIdx As Integer = 0 To VtxLst.Count - 2
            For TwoIdx As Integer = OneIdx + 1 To VtxLst.Count - 1
                If OneIdx = 0 AndAlso TwoIdx = VtxLst.Count - 1 Then Continue For
                If SupExtPoint3d.FuzzEquals(VtxLst(OneIdx).Point, VtxLst(TwoIdx).Point, True) Then Return True
            Next
        Next
        Return False
    End Function

    '''<summary>Return the points of the vertices as a point collection</summary>
    Public Function ToCollection(VtxLst As List(Of Vertex3d)) As Point3dCollection
        Return SupExtPntCollection.ToCollection(Points(VtxLst))
    End Function

    '''<summary>Return the elevations of the vertices, in order</summary>
    Public Function Elevations(VtxLst As List(Of Vertex3d)) As List(Of Double)
        Elevations = New List(Of Double)
        For Each CurVtx As Vertex3d In VtxLst
            Elevations.Add(CurVtx.Point.Z)
        Next
    End Function

    '''<summary>Restart a closed figure's vertices at the vertex nearest to a point in plan, keeping their order</summary>
    Public Sub SetOrigin(VtxLst As List(Of Vertex3d), OrgPnt As Point3d)
        If VtxLst.Count < 2 Then Exit Sub
        Dim OrgIdx As Integer = 0
        For VtxIdx As Integer = 1 To VtxLst.Count - 1
            If ExtMath.Distance(VtxLst(VtxIdx).Point, OrgPnt, False) < ExtMath.Distance(VtxLst(OrgIdx).Point, OrgPnt, False) Then OrgIdx = VtxIdx
        Next
        Dim HedLst As List(Of Vertex3d) = VtxLst.GetRange(0, OrgIdx)
        VtxLst.RemoveRange(0, OrgIdx)
        VtxLst.AddRange(HedLst)
    End Sub

    '''<summary>Return the index of the first vertex at a plan position, or -1</summary>
    Public Function IndexOf(VtxLst As List(Of Vertex3d), VtxPnt As Point3d) As Integer
        Return VtxLst.FindIndex(Function(CurVtx) SupExtPoint3d.FuzzEquals(CurVtx.Point, VtxPnt, True))
    End Function

End Module
