' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: Curve, Line, Arc, Circle, Polyline,
' Polyline2d, Polyline3d and their vertices), written for the TaltaZa project from its callers and
' general CAD geometry. It is not BricsCAD's code. Every curve is a chain of line and arc pieces;
' the queries (closest point, point/distance/parameter conversions, length, area) work on that chain.

Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.StandIn

Namespace Teigha.DatabaseServices

    ''' <summary>One piece of a curve: a line or a circular arc, run with t from 0 to 1.</summary>
    Friend MustInherit Class CrvSeg
        MustOverride ReadOnly Property Length As Double
        MustOverride Function PointAt(T As Double) As Point3d
        ''' <summary>t of the nearest point; with Clamp False a line or arc is extended.</summary>
        MustOverride Function ClosestT(PntVal As Point3d, Clamp As Boolean) As Double
        MustOverride Sub AddExtents(ByRef ExtVal As Extents3d)
        MustOverride Function Transformed(Mat As Matrix3d) As CrvSeg

        ''' <summary>Signed area swept in plan (integral of x dy - y dx over 2).</summary>
        Overridable Function PlanArea() As Double
            Dim StpCnt As Integer = 64, AreSum As Double = 0
            Dim PrvPnt As Point3d = PointAt(0)
            For StpIdx As Integer = 1 To StpCnt
                Dim CurPnt As Point3d = PointAt(StpIdx / StpCnt)
                AreSum += (PrvPnt.X * CurPnt.Y - CurPnt.X * PrvPnt.Y) / 2
                PrvPnt = CurPnt
            Next
            Return AreSum
        End Function
    End Class

    Friend Class LinSeg
        Inherits CrvSeg

        Friend ReadOnly PntA As Point3d, PntB As Point3d

        Sub New(PntA As Point3d, PntB As Point3d)
            Me.PntA = PntA : Me.PntB = PntB
        End Sub

        Overrides ReadOnly Property Length As Double
            Get
                Return PntA.DistanceTo(PntB)
            End Get
        End Property

        Overrides Function PointAt(T As Double) As Point3d
            Return PntA + PntA.GetVectorTo(PntB) * T
        End Function

        Overrides Function ClosestT(PntVal As Point3d, Clamp As Boolean) As Double
            Dim DirVec As Vector3d = PntA.GetVectorTo(PntB)
            Dim LenSqr As Double = DirVec.DotProduct(DirVec)
            If LenSqr = 0 Then Return 0
            Dim TVal As Double = PntA.GetVectorTo(PntVal).DotProduct(DirVec) / LenSqr
            If Clamp Then TVal = Math.Max(0, Math.Min(1, TVal))
            Return TVal
        End Function

        Overrides Sub AddExtents(ByRef ExtVal As Extents3d)
            ExtVal.AddPoint(PntA) : ExtVal.AddPoint(PntB)
        End Sub

        Overrides Function Transformed(Mat As Matrix3d) As CrvSeg
            Return New LinSeg(Mat.Apply(PntA), Mat.Apply(PntB))
        End Function

        Overrides Function PlanArea() As Double
            Return (PntA.X * PntB.Y - PntB.X * PntA.Y) / 2
        End Function
    End Class

    Friend Class ArcSeg
        Inherits CrvSeg

        Friend ReadOnly Cen As Point3d, Rad As Double, AxsX As Vector3d, AxsY As Vector3d, AngBeg As Double, AngSwp As Double

        ''' <summary>Point(a) = center + r (cos a X + sin a Y), a from AngBeg to AngBeg + AngSwp (negative: clockwise).</summary>
        Sub New(Cen As Point3d, Rad As Double, AxsX As Vector3d, AxsY As Vector3d, AngBeg As Double, AngSwp As Double)
            Me.Cen = Cen : Me.Rad = Rad : Me.AxsX = AxsX : Me.AxsY = AxsY : Me.AngBeg = AngBeg : Me.AngSwp = AngSwp
        End Sub

        ''' <summary>The arc of a polyline segment from one vertex to the next with a bulge.</summary>
        Shared Function FromBulge(PntA As Point3d, PntB As Point3d, Blg As Double) As ArcSeg
            Dim ChdLen As Double = Math.Sqrt((PntB.X - PntA.X) ^ 2 + (PntB.Y - PntA.Y) ^ 2)
            Dim AngSwp As Double = 4 * Math.Atan(Blg)
            Dim RadVal As Double = ChdLen / (2 * Math.Abs(Math.Sin(AngSwp / 2)))
            ' Center: from the chord midpoint along the chord normal (left of the chord for a positive bulge).
            Dim MidX As Double = (PntA.X + PntB.X) / 2, MidY As Double = (PntA.Y + PntB.Y) / 2
            Dim NrmX As Double = -(PntB.Y - PntA.Y) / ChdLen, NrmY As Double = (PntB.X - PntA.X) / ChdLen
            ' Signed distance of the center, left of the chord: (chord / 2) (1 - b^2) / (2 b).
            Dim CenOfs As Double = (ChdLen / 2) * (1 - Blg * Blg) / (2 * Blg)
            Dim CenPnt As New Point3d(MidX + NrmX * CenOfs, MidY + NrmY * CenOfs, PntA.Z)
            Dim AngBeg As Double = Math.Atan2(PntA.Y - CenPnt.Y, PntA.X - CenPnt.X)
            Return New ArcSeg(CenPnt, RadVal, Vector3d.XAxis, Vector3d.YAxis, AngBeg, AngSwp)
        End Function

        Overrides ReadOnly Property Length As Double
            Get
                Return Rad * Math.Abs(AngSwp)
            End Get
        End Property

        Overrides Function PointAt(T As Double) As Point3d
            Dim AngVal As Double = AngBeg + AngSwp * T
            Return Cen + AxsX * (Rad * Math.Cos(AngVal)) + AxsY * (Rad * Math.Sin(AngVal))
        End Function

        Overrides Function ClosestT(PntVal As Point3d, Clamp As Boolean) As Double
            If AngSwp = 0 Then Return 0
            Dim OfsVec As Vector3d = Cen.GetVectorTo(PntVal)
            Dim AngPnt As Double = Math.Atan2(OfsVec.DotProduct(AxsY), OfsVec.DotProduct(AxsX))
            Dim RelAng As Double = If(AngSwp > 0, AngPnt - AngBeg, AngBeg - AngPnt)
            RelAng = RelAng - 2 * Math.PI * Math.Floor(RelAng / (2 * Math.PI))
            Dim SwpAbs As Double = Math.Abs(AngSwp)
            If RelAng <= SwpAbs + 0.000000000001 OrElse Not Clamp Then Return Math.Min(RelAng, If(Clamp, SwpAbs, RelAng)) / SwpAbs
            ' Outside the arc: the nearer end.
            Return If(PointAt(0).DistanceTo(PntVal) <= PointAt(1).DistanceTo(PntVal), 0.0, 1.0)
        End Function

        Overrides Sub AddExtents(ByRef ExtVal As Extents3d)
            Dim StpCnt As Integer = Math.Max(8, CInt(Math.Ceiling(Math.Abs(AngSwp) / (Math.PI / 2))) * 16)
            For StpIdx As Integer = 0 To StpCnt
                ExtVal.AddPoint(PointAt(StpIdx / StpCnt))
            Next
            ' Exact extremes where the arc crosses the axis directions (plan arcs).
            If Math.Abs(AxsX.Z) < 0.000000001 AndAlso Math.Abs(AxsY.Z) < 0.000000001 Then
                For Each DirAng As Double In {0, Math.PI / 2, Math.PI, 3 * Math.PI / 2}
                    Dim DirPnt As Point3d = Cen + New Vector3d(Math.Cos(DirAng), Math.Sin(DirAng), 0) * Rad
                    Dim TVal As Double = ClosestT(DirPnt, True)
                    If PointAt(TVal).DistanceTo(DirPnt) < Rad * 0.000000001 Then ExtVal.AddPoint(DirPnt)
                Next
            End If
        End Sub

        Overrides Function Transformed(Mat As Matrix3d) As CrvSeg
            Dim NewX As Vector3d = Mat.Apply(AxsX), NewY As Vector3d = Mat.Apply(AxsY)
            Dim SclVal As Double = NewX.Length
            Return New ArcSeg(Mat.Apply(Cen), Rad * SclVal, NewX.GetNormal(), NewY.GetNormal(), AngBeg, AngSwp)
        End Function

        ''' <summary>Exact: the centre's part (cx dy - cy dx) plus r² times the plan cross of the axes times the sweep.</summary>
        Overrides Function PlanArea() As Double
            Dim PntA As Point3d = PointAt(0), PntB As Point3d = PointAt(1)
            Dim AxsCrs As Double = AxsX.X * AxsY.Y - AxsX.Y * AxsY.X
            Return (Cen.X * (PntB.Y - PntA.Y) - Cen.Y * (PntB.X - PntA.X) + Rad * Rad * AxsCrs * AngSwp) / 2
        End Function
    End Class

    ''' <summary>Base of curves: parameters, distances and closest points along the piece chain.</summary>
    Public MustInherit Class Curve
        Inherits Entity

        ''' <summary>The pieces of the curve in order.</summary>
        Friend MustOverride Function Segments() As List(Of CrvSeg)

        ''' <summary>Parameter of piece Idx at t (default: piece index + t, as for polylines).</summary>
        Friend Overridable Function SegToParam(Idx As Integer, T As Double) As Double
            Return Idx + T
        End Function

        ''' <summary>Piece and t of a parameter (default: as for polylines).</summary>
        Friend Overridable Sub ParamToSeg(ParVal As Double, ByRef Idx As Integer, ByRef T As Double)
            Dim SegCnt As Integer = Segments().Count
            Idx = CInt(Math.Floor(ParVal))
            If Idx >= SegCnt Then Idx = SegCnt - 1
            If Idx < 0 Then Idx = 0
            T = ParVal - Idx
        End Sub

        Public Overridable Property StartPoint As Point3d
            Get
                Return GetPointAtParameter(StartParam)
            End Get
            Set(value As Point3d)
                Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable)
            End Set
        End Property

        Public Overridable Property EndPoint As Point3d
            Get
                Return GetPointAtParameter(EndParam)
            End Get
            Set(value As Point3d)
                Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable)
            End Set
        End Property

        Public Overridable ReadOnly Property StartParam As Double
            Get
                Return SegToParam(0, 0)
            End Get
        End Property

        Public Overridable ReadOnly Property EndParam As Double
            Get
                Dim SegCnt As Integer = Segments().Count
                If SegCnt = 0 Then Return StartParam
                Return SegToParam(SegCnt - 1, 1)
            End Get
        End Property

        Public Overridable ReadOnly Property Closed As Boolean
            Get
                Dim SegLst As List(Of CrvSeg) = Segments()
                If SegLst.Count = 0 Then Return False
                Return SegLst(0).PointAt(0).IsEqualTo(SegLst(SegLst.Count - 1).PointAt(1))
            End Get
        End Property

        ''' <summary>Area enclosed in plan (the curve closed by a straight line when open).</summary>
        Public ReadOnly Property Area As Double
            Get
                Dim SegLst As List(Of CrvSeg) = Segments()
                If SegLst.Count = 0 Then Return 0
                Dim AreSum As Double = SegLst.Sum(Function(S) S.PlanArea())
                AreSum += New LinSeg(SegLst(SegLst.Count - 1).PointAt(1), SegLst(0).PointAt(0)).PlanArea()
                Return Math.Abs(AreSum)
            End Get
        End Property

        Friend ReadOnly Property TotalLength As Double
            Get
                Return Segments().Sum(Function(S) S.Length)
            End Get
        End Property

        Public Function GetPointAtParameter(value As Double) As Point3d
            CheckParam(value)
            Dim SegIdx As Integer, TVal As Double
            ParamToSeg(value, SegIdx, TVal)
            Return Segments()(SegIdx).PointAt(TVal)
        End Function

        ''' <summary>
        ''' Any point gives a parameter here: that of the nearest point on the curve. BricsCAD
        ''' throws InvalidInput for a point that does not lie on the curve. GetDistAtPoint and
        ''' GetFirstDerivative(point) inherit this leniency here.
        ''' </summary>
        Public Function GetParameterAtPoint(point As Point3d) As Double
            Dim SegIdx As Integer, TVal As Double
            Nearest(point, SegIdx, TVal)
            Return SegToParam(SegIdx, TVal)
        End Function

        Public Function GetDistanceAtParameter(value As Double) As Double
            CheckParam(value)
            Dim SegIdx As Integer, TVal As Double
            ParamToSeg(value, SegIdx, TVal)
            Return DistOf(SegIdx, TVal)
        End Function

        Public Function GetParameterAtDistance(dist As Double) As Double
            Dim SegIdx As Integer, TVal As Double
            AtDist(dist, SegIdx, TVal)
            Return SegToParam(SegIdx, TVal)
        End Function

        Public Function GetDistAtPoint(point As Point3d) As Double
            Dim SegIdx As Integer, TVal As Double
            Nearest(point, SegIdx, TVal)
            Return DistOf(SegIdx, TVal)
        End Function

        Public Function GetPointAtDist(value As Double) As Point3d
            Dim SegIdx As Integer, TVal As Double
            AtDist(value, SegIdx, TVal)
            Return Segments()(SegIdx).PointAt(TVal)
        End Function

        ''' <summary>The nearest point of the curve; with extend a line runs on and an arc becomes its circle.</summary>
        Public Function GetClosestPointTo(givenPoint As Point3d, extend As Boolean) As Point3d
            Dim SegLst As List(Of CrvSeg) = Segments()
            If extend AndAlso SegLst.Count = 1 Then Return SegLst(0).PointAt(SegLst(0).ClosestT(givenPoint, False))
            Dim SegIdx As Integer, TVal As Double
            Nearest(givenPoint, SegIdx, TVal)
            Return SegLst(SegIdx).PointAt(TVal)
        End Function

        ''' <summary>The point of the curve nearest to a point as seen along a direction (e.g. in plan for
        ''' the Z axis): the pieces are projected on the plane square to the direction.</summary>
        Public Function GetClosestPointTo(givenPoint As Point3d, direction As Vector3d, extend As Boolean) As Point3d
            Dim DirVec As Vector3d = direction.GetNormal()
            Dim DX As Double = DirVec.X, DY As Double = DirVec.Y, DZ As Double = DirVec.Z
            Dim PrjMat As Matrix3d = Matrix3d.FromValues(New Double() {1 - DX * DX, -DX * DY, -DX * DZ, 0, -DY * DX, 1 - DY * DY, -DY * DZ, 0, -DZ * DX, -DZ * DY, 1 - DZ * DZ, 0, 0, 0, 0, 1})
            Dim PrjPnt As Point3d = PrjMat.Apply(givenPoint)
            Dim SegLst As List(Of CrvSeg) = Segments()
            If SegLst.Count = 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
            Dim BstDst As Double = Double.MaxValue, BstPnt As Point3d = SegLst(0).PointAt(0)
            For Each CurSeg As CrvSeg In SegLst
                ' An arc square to the direction keeps its angles when projected; other arcs are
                ' taken as they are.
                Dim PrjSeg As CrvSeg = CurSeg.Transformed(PrjMat)
                If TypeOf CurSeg Is ArcSeg AndAlso Math.Abs(CType(CurSeg, ArcSeg).AxsX.DotProduct(DirVec)) > 0.000000001 Then PrjSeg = CurSeg
                Dim CurT As Double = PrjSeg.ClosestT(PrjPnt, Not (extend AndAlso SegLst.Count = 1))
                Dim CurDst As Double = PrjMat.Apply(PrjSeg.PointAt(CurT)).DistanceTo(PrjPnt)
                If CurDst < BstDst - 0.000000000001 Then BstDst = CurDst : BstPnt = CurSeg.PointAt(CurT)
            Next
            Return BstPnt
        End Function

        ''' <summary>Tangent direction (not normalized) at a parameter.</summary>
        Public Function GetFirstDerivative(value As Double) As Vector3d
            Dim SegIdx As Integer, TVal As Double
            ParamToSeg(value, SegIdx, TVal)
            Dim CurSeg As CrvSeg = Segments()(SegIdx)
            Dim DltT As Double = 0.000001
            Dim PntA As Point3d = CurSeg.PointAt(Math.Max(0, TVal - DltT)), PntB As Point3d = CurSeg.PointAt(Math.Min(1, TVal + DltT))
            Return PntA.GetVectorTo(PntB).GetNormal()
        End Function

        Public Function GetFirstDerivative(point As Point3d) As Vector3d
            Return GetFirstDerivative(GetParameterAtPoint(point))
        End Function

        ''' <summary>The pieces of the curve between the given points (each taken at its closest point on
        ''' the curve), in curve order, as new curves with the curve's properties: lines and arcs give
        ''' pieces of their kind, a light-weight polyline polylines, a circle arcs (none for fewer than
        ''' two points); a closed polyline is cut open at the first point.</summary>
        Public Function GetSplitCurves(points As Point3dCollection) As DBObjectCollection
            Dim SplCol As New DBObjectCollection
            Dim ParLst As New List(Of Double)
            For Each PntVal As Point3d In points
                Dim ParVal As Double = GetParameterAtPoint(PntVal)
                If Not ParLst.Any(Function(P) Math.Abs(P - ParVal) < 0.000000001) Then ParLst.Add(ParVal)
            Next
            ParLst.Sort()
            Dim RngLst As New List(Of Double())
            If Closed Then
                If ParLst.Count = 0 OrElse (TypeOf Me Is Circle AndAlso ParLst.Count < 2) Then Return SplCol
                For ParIdx As Integer = 0 To ParLst.Count - 2
                    RngLst.Add({ParLst(ParIdx), ParLst(ParIdx + 1)})
                Next
                ' The last piece runs on through the start to the first point.
                RngLst.Add({ParLst.Last, ParLst(0) + EndParam - StartParam})
            Else
                Dim AllPar As New List(Of Double) From {StartParam}
                AllPar.AddRange(ParLst.Where(Function(P) P > StartParam + 0.000000001 AndAlso P < EndParam - 0.000000001))
                AllPar.Add(EndParam)
                For ParIdx As Integer = 0 To AllPar.Count - 2
                    RngLst.Add({AllPar(ParIdx), AllPar(ParIdx + 1)})
                Next
            End If
            For Each RngVal As Double() In RngLst
                Dim NewCrv As Curve = SubCurve(RngVal(0), RngVal(1))
                NewCrv.SetPropertiesFrom(Me)
                SplCol.Add(NewCrv)
            Next
            Return SplCol
        End Function

        ''' <summary>A new curve of the piece from one parameter to a later one (past EndParam for closed
        ''' curves runs on from the start).</summary>
        Private Function SubCurve(ParBeg As Double, ParEnd As Double) As Curve
            Dim ParSpn As Double = EndParam - StartParam
            Select Case True
                Case TypeOf Me Is Line
                    Return New Line(GetPointAtParameter(ParBeg), GetPointAtParameter(ParEnd))
                Case TypeOf Me Is CircularCurve
                    Dim CrvVal As CircularCurve = CType(Me, CircularCurve)
                    Return New Arc(CrvVal.Center, CrvVal.Normal, CrvVal.Radius, ParBeg Mod (2 * Math.PI), ParEnd Mod (2 * Math.PI))
                Case TypeOf Me Is Polyline
                    Dim PlnVal As Polyline = CType(Me, Polyline)
                    Dim NewPln As New Polyline
                    NewPln.ElvVal = PlnVal.ElvVal
                    Dim CurPar As Double = ParBeg
                    Do While CurPar < ParEnd - 0.000000001
                        Dim SegIdx As Integer = CInt(Math.Floor(CurPar + 0.000000001))
                        Dim SegEnd As Double = Math.Min(SegIdx + 1, ParEnd)
                        ' A part of an arc piece keeps its share of the swept angle: b' = tan(atan(b) f).
                        Dim SegBlg As Double = PlnVal.VtxLst(SegIdx Mod PlnVal.VtxLst.Count).Blg
                        Dim NewBlg As Double = Math.Tan(Math.Atan(SegBlg) * (SegEnd - CurPar))
                        Dim CurPnt As Point3d = GetPointAtParameter(If(CurPar > EndParam, CurPar - ParSpn, CurPar))
                        NewPln.AddVertexAt(NewPln.NumberOfVertices, New Point2d(CurPnt.X, CurPnt.Y), NewBlg, 0, 0)
                        CurPar = SegEnd
                    Loop
                    Dim EndPnt As Point3d = GetPointAtParameter(If(ParEnd > EndParam, ParEnd - ParSpn, ParEnd))
                    NewPln.AddVertexAt(NewPln.NumberOfVertices, New Point2d(EndPnt.X, EndPnt.Y), 0, 0, 0)
                    Return NewPln
                Case TypeOf Me Is Polyline3d
                    ' Straight pieces: the ends and the vertices between them.
                    Dim PntCol As New Point3dCollection
                    Dim CurPar As Double = ParBeg
                    Do
                        PntCol.Add(GetPointAtParameter(If(CurPar > EndParam, CurPar - ParSpn, CurPar)))
                        If CurPar >= ParEnd - 0.000000001 Then Exit Do
                        CurPar = Math.Min(Math.Floor(CurPar + 0.000000001) + 1, ParEnd)
                    Loop
                    Return New Polyline3d(CType(Me, Polyline3d).PlyTyp, PntCol, False)
                Case Else
                    ' Ellipses, splines and Polyline2d reach this throw, so GetSplitCurves cannot
                    ' split them here, while BricsCAD splits them as well.
                    Throw New Teigha.Runtime.Exception(ErrorStatus.NotImplementedYet)
            End Select
        End Function

        ''' <summary>Offset copies in plan, positive to the right of the direction of travel (as
        ''' documented: a negative distance makes the "smaller" curve, an arc or circle of less
        ''' radius): a line moves parallel, an arc or circle changes radius, a polyline moves its
        ''' straight pieces and meets them at their intersections (arc pieces keep their bulge, their
        ''' ends moving radially).</summary>
        Public Function GetOffsetCurves(offsetDist As Double) As DBObjectCollection
            Dim OfsCol As New DBObjectCollection
            ' The pieces below move along their left normal: the right is the negative distance.
            Dim LftDis As Double = -offsetDist
            If TypeOf Me Is Line Then
                Dim LinVal As Line = CType(Me, Line)
                Dim NrmVec As Vector3d = LeftNormal(LinVal.StartPoint, LinVal.EndPoint) * LftDis
                Dim NewLin As New Line(LinVal.StartPoint + NrmVec, LinVal.EndPoint + NrmVec)
                NewLin.SetPropertiesFrom(LinVal)
                OfsCol.Add(NewLin)
            ElseIf TypeOf Me Is CircularCurve Then
                Dim CrvVal As CircularCurve = CType(Me, CircularCurve)
                ' Right of a counter-clockwise curve is away from its centre.
                Dim NewRad As Double = CrvVal.Radius + offsetDist
                If NewRad <= 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
                Dim NewCrv As CircularCurve = CType(CrvVal.Clone(), CircularCurve)
                NewCrv.Radius = NewRad
                OfsCol.Add(NewCrv)
            ElseIf TypeOf Me Is Polyline Then
                Dim PlnVal As Polyline = CType(Me, Polyline)
                Dim VtxCnt As Integer = PlnVal.NumberOfVertices
                Dim NewPln As Polyline = CType(PlnVal.Clone(), Polyline)
                For VtxIdx As Integer = 0 To VtxCnt - 1
                    Dim CurPnt As Point3d = PlnVal.GetPoint3dAt(VtxIdx)
                    Dim HasPrv As Boolean = VtxIdx > 0 OrElse PlnVal.Closed
                    Dim HasNxt As Boolean = VtxIdx < VtxCnt - 1 OrElse PlnVal.Closed
                    Dim PrvPnt As Point3d = PlnVal.GetPoint3dAt((VtxIdx + VtxCnt - 1) Mod VtxCnt)
                    Dim NxtPnt As Point3d = PlnVal.GetPoint3dAt((VtxIdx + 1) Mod VtxCnt)
                    Dim PrvBlg As Double = PlnVal.GetBulgeAt((VtxIdx + VtxCnt - 1) Mod VtxCnt), CurBlg As Double = PlnVal.GetBulgeAt(VtxIdx)
                    Dim NewPnt As Point3d
                    If HasPrv AndAlso HasNxt Then
                        ' Meet of the two moved pieces: along the bisector, d / cos(half turn).
                        Dim NrmOne As Vector3d = PieceNormal(PrvPnt, CurPnt, PrvBlg, True), NrmTwo As Vector3d = PieceNormal(CurPnt, NxtPnt, CurBlg, False)
                        Dim BisVec As Vector3d = NrmOne + NrmTwo
                        If BisVec.Length < 0.000000001 Then BisVec = NrmOne Else BisVec = BisVec.GetNormal()
                        NewPnt = CurPnt + BisVec * (LftDis / BisVec.DotProduct(NrmOne))
                    ElseIf HasNxt Then
                        NewPnt = CurPnt + PieceNormal(CurPnt, NxtPnt, CurBlg, False) * LftDis
                    Else
                        NewPnt = CurPnt + PieceNormal(PrvPnt, CurPnt, PrvBlg, True) * LftDis
                    End If
                    NewPln.SetPointAt(VtxIdx, New Point2d(NewPnt.X, NewPnt.Y))
                Next
                OfsCol.Add(NewPln)
            Else
                ' Ellipses, splines and Polyline2d get NotImplementedYet here, while BricsCAD
                ' returns offset curves for them.
                Throw New Teigha.Runtime.Exception(ErrorStatus.NotImplementedYet)
            End If
            Return OfsCol
        End Function

        ''' <summary>Adds to points where this curve and another one cross, in plan (the curves lying
        ''' at one elevation; each point takes this curve's elevation there). intersectType lets this
        ''' curve, the other or both run on past their ends: an open curve's end line goes on straight,
        ''' its end arc becomes its circle. Points already in the collection are not added twice.</summary>
        Public Sub IntersectWith(entityPointer As Entity, intersectType As Intersect, points As Point3dCollection, thisGraphicSystemMarker As IntPtr, otherGraphicSystemMarker As IntPtr)
            Dim OthCrv As Curve = TryCast(entityPointer, Curve)
            ' Only curves are intersected here; BricsCAD's IntersectWith also accepts other kinds
            ' of entity.
            If OthCrv Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotImplementedYet)
            Dim ExtThs As Boolean = intersectType = Intersect.ExtendThis OrElse intersectType = Intersect.ExtendBoth
            Dim ExtOth As Boolean = intersectType = Intersect.ExtendArgument OrElse intersectType = Intersect.ExtendBoth
            ' Crossings are found in plan, so two 3d lines that pass over each other at different
            ' heights give a point here. BricsCAD's IntersectWith without a projection plane
            ' reports only the points where the curves really meet in space.
            Dim ThsSeg As List(Of CrvSeg) = Segments(), OthSeg As List(Of CrvSeg) = OthCrv.Segments()
            For ThsIdx As Integer = 0 To ThsSeg.Count - 1
                Dim ThsBeg As Boolean = ExtThs AndAlso Not Closed AndAlso ThsIdx = 0
                Dim ThsEnd As Boolean = ExtThs AndAlso Not Closed AndAlso ThsIdx = ThsSeg.Count - 1
                For OthIdx As Integer = 0 To OthSeg.Count - 1
                    Dim OthBeg As Boolean = ExtOth AndAlso Not OthCrv.Closed AndAlso OthIdx = 0
                    Dim OthEnd As Boolean = ExtOth AndAlso Not OthCrv.Closed AndAlso OthIdx = OthSeg.Count - 1
                    For Each CrsPnt As Point3d In SegCrossings(ThsSeg(ThsIdx), ThsBeg, ThsEnd, OthSeg(OthIdx), OthBeg, OthEnd)
                        Dim NewPnt As Point3d = CrsPnt
                        If Not points.Cast(Of Point3d).Any(Function(P) P.IsEqualTo(NewPnt)) Then points.Add(NewPnt)
                    Next
                Next
            Next
        End Sub

        ''' <summary>Plan crossings of two pieces (Beg/End: the piece runs on past that end), with the
        ''' first piece's elevation.</summary>
        Private Shared Function SegCrossings(OneSeg As CrvSeg, OneBeg As Boolean, OneEnd As Boolean, TwoSeg As CrvSeg, TwoBeg As Boolean, TwoEnd As Boolean) As List(Of Point3d)
            Dim CanLst As New List(Of Point3d)
            Dim OneLin As LinSeg = TryCast(OneSeg, LinSeg), TwoLin As LinSeg = TryCast(TwoSeg, LinSeg)
            Dim OneArc As ArcSeg = TryCast(OneSeg, ArcSeg), TwoArc As ArcSeg = TryCast(TwoSeg, ArcSeg)
            If OneLin IsNot Nothing AndAlso TwoLin IsNot Nothing Then
                Dim DirOne As Vector3d = OneLin.PntA.GetVectorTo(OneLin.PntB), DirTwo As Vector3d = TwoLin.PntA.GetVectorTo(TwoLin.PntB)
                Dim DenVal As Double = DirOne.X * DirTwo.Y - DirOne.Y * DirTwo.X
                If Math.Abs(DenVal) > 0.000000000001 Then
                    Dim OfsX As Double = TwoLin.PntA.X - OneLin.PntA.X, OfsY As Double = TwoLin.PntA.Y - OneLin.PntA.Y
                    Dim TOne As Double = (OfsX * DirTwo.Y - OfsY * DirTwo.X) / DenVal
                    CanLst.Add(OneLin.PntA + DirOne * TOne)
                End If
            ElseIf OneLin IsNot Nothing OrElse TwoLin IsNot Nothing Then
                Dim LinVal As LinSeg = If(OneLin, TwoLin), ArcVal As ArcSeg = If(OneArc, TwoArc)
                CanLst.AddRange(LineCircle(LinVal.PntA, LinVal.PntB, ArcVal.Cen, ArcVal.Rad))
            Else
                ' Two circles: the chord through both crossings.
                Dim CenDst As Double = Math.Sqrt((TwoArc.Cen.X - OneArc.Cen.X) ^ 2 + (TwoArc.Cen.Y - OneArc.Cen.Y) ^ 2)
                If CenDst > 0 AndAlso CenDst <= OneArc.Rad + TwoArc.Rad + 0.000000001 AndAlso CenDst >= Math.Abs(OneArc.Rad - TwoArc.Rad) - 0.000000001 Then
                    Dim AlgDst As Double = (OneArc.Rad ^ 2 - TwoArc.Rad ^ 2 + CenDst ^ 2) / (2 * CenDst)
                    Dim HgtDst As Double = Math.Sqrt(Math.Max(0, OneArc.Rad ^ 2 - AlgDst ^ 2))
                    Dim UnX As Double = (TwoArc.Cen.X - OneArc.Cen.X) / CenDst, UnY As Double = (TwoArc.Cen.Y - OneArc.Cen.Y) / CenDst
                    Dim MidX As Double = OneArc.Cen.X + UnX * AlgDst, MidY As Double = OneArc.Cen.Y + UnY * AlgDst
                    CanLst.Add(New Point3d(MidX - UnY * HgtDst, MidY + UnX * HgtDst, OneArc.Cen.Z))
                    If HgtDst > 0.000000001 Then CanLst.Add(New Point3d(MidX + UnY * HgtDst, MidY - UnX * HgtDst, OneArc.Cen.Z))
                End If
            End If
            Dim CrsLst As New List(Of Point3d)
            For Each CanPnt As Point3d In CanLst
                If Not OnPiece(OneSeg, OneBeg, OneEnd, CanPnt) OrElse Not OnPiece(TwoSeg, TwoBeg, TwoEnd, CanPnt) Then Continue For
                ' The elevation of the first piece at that place.
                Dim OnePnt As Point3d = OneSeg.PointAt(OneSeg.ClosestT(New Point3d(CanPnt.X, CanPnt.Y, OneSeg.PointAt(0).Z), False))
                CrsLst.Add(New Point3d(CanPnt.X, CanPnt.Y, OnePnt.Z))
            Next
            Return CrsLst
        End Function

        ''' <summary>Plan crossings of the line through two points with a circle.</summary>
        Private Shared Function LineCircle(PntA As Point3d, PntB As Point3d, Cen As Point3d, Rad As Double) As List(Of Point3d)
            Dim CrsLst As New List(Of Point3d)
            Dim DX As Double = PntB.X - PntA.X, DY As Double = PntB.Y - PntA.Y
            Dim FX As Double = PntA.X - Cen.X, FY As Double = PntA.Y - Cen.Y
            Dim QdA As Double = DX * DX + DY * DY, QdB As Double = 2 * (FX * DX + FY * DY), QdC As Double = FX * FX + FY * FY - Rad * Rad
            If QdA = 0 Then Return CrsLst
            Dim DisVal As Double = QdB * QdB - 4 * QdA * QdC
            If DisVal < -0.000000001 * QdA * Rad * Rad Then Return CrsLst
            Dim RtDis As Double = Math.Sqrt(Math.Max(0, DisVal))
            Dim TvlLst As Double() = If(RtDis = 0, New Double() {-QdB / (2 * QdA)}, New Double() {(-QdB - RtDis) / (2 * QdA), (-QdB + RtDis) / (2 * QdA)})
            For Each TVal As Double In TvlLst
                CrsLst.Add(New Point3d(PntA.X + DX * TVal, PntA.Y + DY * TVal, PntA.Z + (PntB.Z - PntA.Z) * TVal))
            Next
            Return CrsLst
        End Function

        ''' <summary>Whether a plan point on a piece's line or circle lies on the piece (or past an end it runs on at).</summary>
        Private Shared Function OnPiece(CurSeg As CrvSeg, RunBeg As Boolean, RunEnd As Boolean, PntVal As Point3d) As Boolean
            Const TolVal As Double = 0.000000001
            If TypeOf CurSeg Is LinSeg Then
                Dim LinVal As LinSeg = CType(CurSeg, LinSeg)
                Dim DirX As Double = LinVal.PntB.X - LinVal.PntA.X, DirY As Double = LinVal.PntB.Y - LinVal.PntA.Y
                Dim LenSqr As Double = DirX * DirX + DirY * DirY
                If LenSqr = 0 Then Return False
                Dim TVal As Double = ((PntVal.X - LinVal.PntA.X) * DirX + (PntVal.Y - LinVal.PntA.Y) * DirY) / LenSqr
                Return (RunBeg OrElse TVal >= -TolVal) AndAlso (RunEnd OrElse TVal <= 1 + TolVal)
            End If
            ' An arc that runs on at either end is its whole circle.
            If RunBeg OrElse RunEnd Then Return True
            Dim ArcVal As ArcSeg = CType(CurSeg, ArcSeg)
            Dim OfsVec As Vector3d = ArcVal.Cen.GetVectorTo(PntVal)
            Dim AngPnt As Double = Math.Atan2(OfsVec.DotProduct(ArcVal.AxsY), OfsVec.DotProduct(ArcVal.AxsX))
            Dim RelAng As Double = If(ArcVal.AngSwp > 0, AngPnt - ArcVal.AngBeg, ArcVal.AngBeg - AngPnt)
            RelAng -= 2 * Math.PI * Math.Floor(RelAng / (2 * Math.PI))
            Return RelAng <= Math.Abs(ArcVal.AngSwp) + TolVal OrElse RelAng >= 2 * Math.PI - TolVal
        End Function

        ''' <summary>Left normal of a polyline piece at its start or end: an arc piece's tangent
        ''' there turns from its chord by half its angle (2 atan bulge), so its ends move radially.</summary>
        Private Shared Function PieceNormal(PntA As Point3d, PntB As Point3d, BlgVal As Double, AtEnd As Boolean) As Vector3d
            Dim NrmVec As Vector3d = LeftNormal(PntA, PntB)
            Dim TrnAng As Double = 2 * Math.Atan(BlgVal) * If(AtEnd, 1, -1)
            Return New Vector3d(NrmVec.X * Math.Cos(TrnAng) - NrmVec.Y * Math.Sin(TrnAng), NrmVec.X * Math.Sin(TrnAng) + NrmVec.Y * Math.Cos(TrnAng), 0)
        End Function

        Private Shared Function LeftNormal(PntA As Point3d, PntB As Point3d) As Vector3d
            Dim DirVec As New Vector3d(PntB.X - PntA.X, PntB.Y - PntA.Y, 0)
            If DirVec.Length = 0 Then Return New Vector3d(0, 0, 0)
            DirVec = DirVec.GetNormal()
            Return New Vector3d(-DirVec.Y, DirVec.X, 0)
        End Function

        Private Sub CheckParam(ParVal As Double)
            Dim TolVal As Double = 0.00000001 * Math.Max(1, Math.Abs(EndParam))
            If ParVal < StartParam - TolVal OrElse ParVal > EndParam + TolVal Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
        End Sub

        Private Sub Nearest(PntVal As Point3d, ByRef SegIdx As Integer, ByRef TVal As Double)
            Dim SegLst As List(Of CrvSeg) = Segments()
            If SegLst.Count = 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
            Dim BstDst As Double = Double.MaxValue
            For Idx As Integer = 0 To SegLst.Count - 1
                Dim CurT As Double = SegLst(Idx).ClosestT(PntVal, True)
                Dim CurDst As Double = SegLst(Idx).PointAt(CurT).DistanceTo(PntVal)
                If CurDst < BstDst - 0.000000000001 Then BstDst = CurDst : SegIdx = Idx : TVal = CurT
            Next
        End Sub

        Private Function DistOf(SegIdx As Integer, TVal As Double) As Double
            Dim SegLst As List(Of CrvSeg) = Segments()
            Dim DstSum As Double = 0
            For Idx As Integer = 0 To SegIdx - 1
                DstSum += SegLst(Idx).Length
            Next
            Return DstSum + SegLst(SegIdx).Length * TVal
        End Function

        Private Sub AtDist(DstVal As Double, ByRef SegIdx As Integer, ByRef TVal As Double)
            Dim SegLst As List(Of CrvSeg) = Segments()
            Dim TotLen As Double = SegLst.Sum(Function(S) S.Length)
            Dim TolVal As Double = 0.00000001 * Math.Max(1, TotLen)
            If SegLst.Count = 0 OrElse DstVal < -TolVal OrElse DstVal > TotLen + TolVal Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
            Dim DstRem As Double = Math.Max(0, DstVal)
            For Idx As Integer = 0 To SegLst.Count - 1
                Dim SegLen As Double = SegLst(Idx).Length
                If DstRem <= SegLen OrElse Idx = SegLst.Count - 1 Then
                    SegIdx = Idx
                    TVal = If(SegLen = 0, 0, Math.Min(1, DstRem / SegLen))
                    Exit Sub
                End If
                DstRem -= SegLen
            Next
        End Sub

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each CurSeg As CrvSeg In Segments()
                CurSeg.AddExtents(ExtVal)
            Next
            Return ExtVal
        End Function

        Friend Overrides Function PlanDistance(PntVal As Point3d) As Double
            Dim BstDst As Double = Double.MaxValue
            Dim PlnPnt As New Point3d(PntVal.X, PntVal.Y, 0)
            For Each CurSeg As CrvSeg In Segments()
                Dim FlaSeg As CrvSeg = CurSeg.Transformed(Matrix3d.FromValues(New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1}))
                If TypeOf FlaSeg Is ArcSeg AndAlso CType(CurSeg, ArcSeg).AxsX.Z <> 0 Then FlaSeg = CurSeg
                Dim CurT As Double = FlaSeg.ClosestT(PlnPnt, True)
                Dim CurPnt As Point3d = FlaSeg.PointAt(CurT)
                BstDst = Math.Min(BstDst, Math.Sqrt((CurPnt.X - PntVal.X) ^ 2 + (CurPnt.Y - PntVal.Y) ^ 2))
            Next
            Return BstDst
        End Function

        Friend Overrides Function SamplePoints() As List(Of Point3d)
            Dim PntLst As New List(Of Point3d)
            For Each CurSeg As CrvSeg In Segments()
                Dim StpCnt As Integer = If(TypeOf CurSeg Is ArcSeg, 32, 1)
                For StpIdx As Integer = 0 To StpCnt
                    PntLst.Add(CurSeg.PointAt(StpIdx / StpCnt))
                Next
            Next
            Return PntLst
        End Function
    End Class

    ''' <summary>A straight line; parameter = distance from the start.</summary>
    Public Class Line
        Inherits Curve

        Friend PntA As Point3d, PntB As Point3d

        Public Sub New()
        End Sub

        Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
            PntA = pointer1 : PntB = pointer2
        End Sub

        Public Overrides Property StartPoint As Point3d
            Get
                Return PntA
            End Get
            Set(value As Point3d)
                TouchMe()
                PntA = value
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return PntB
            End Get
            Set(value As Point3d)
                TouchMe()
                PntB = value
            End Set
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return PntA.DistanceTo(PntB)
            End Get
        End Property

        Public ReadOnly Property Delta As Vector3d
            Get
                Return PntA.GetVectorTo(PntB)
            End Get
        End Property

        ''' <summary>Angle in plan from the X axis, 0 to 2 pi.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Dim AngVal As Double = Math.Atan2(PntB.Y - PntA.Y, PntB.X - PntA.X)
                If AngVal < 0 Then AngVal += 2 * Math.PI
                Return AngVal
            End Get
        End Property

        Friend Overrides Function Segments() As List(Of CrvSeg)
            Return New List(Of CrvSeg) From {New LinSeg(PntA, PntB)}
        End Function

        Friend Overrides Function SegToParam(Idx As Integer, T As Double) As Double
            Return T * Length
        End Function

        Friend Overrides Sub ParamToSeg(ParVal As Double, ByRef Idx As Integer, ByRef T As Double)
            Idx = 0
            T = If(Length = 0, 0, ParVal / Length)
        End Sub

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            PntA = Mat.Apply(PntA) : PntB = Mat.Apply(PntB)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("start", PntA)
            Wtr.Add("end", PntB)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "start" : PntA = PropWriter.ToPoint(Val)
                Case "end" : PntB = PropWriter.ToPoint(Val)
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>Shared part of arcs and circles: center, radius, normal (angles in the plane of the
    ''' normal, X axis by the arbitrary axis rule).</summary>
    Public MustInherit Class CircularCurve
        Inherits Curve

        Friend CenPnt As Point3d, RadVal As Double = 1, NrmVec As Vector3d = Vector3d.ZAxis

        Public Property Center As Point3d
            Get
                Return CenPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                CenPnt = value
            End Set
        End Property

        Public Property Radius As Double
            Get
                Return RadVal
            End Get
            Set(value As Double)
                If value <= 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
                TouchMe()
                RadVal = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return NrmVec
            End Get
            Set(value As Vector3d)
                TouchMe()
                NrmVec = value.GetNormal()
            End Set
        End Property

        Friend ReadOnly Property AxisX As Vector3d
            Get
                Return NrmVec.GetPerpendicularVector()
            End Get
        End Property

        Friend ReadOnly Property AxisY As Vector3d
            Get
                Return NrmVec.CrossProduct(AxisX).GetNormal()
            End Get
        End Property

        ''' <summary>Angle of a point in the plane of the normal.</summary>
        Friend Function AngleOf(PntVal As Point3d) As Double
            Dim OfsVec As Vector3d = CenPnt.GetVectorTo(PntVal)
            Dim AngVal As Double = Math.Atan2(OfsVec.DotProduct(AxisY), OfsVec.DotProduct(AxisX))
            If AngVal < 0 Then AngVal += 2 * Math.PI
            Return AngVal
        End Function

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("center", CenPnt)
            Wtr.Add("radius", RadVal)
            If Not NrmVec.IsEqualTo(Vector3d.ZAxis) Then Wtr.Add("normal", New Point3d(NrmVec.X, NrmVec.Y, NrmVec.Z))
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "center" : CenPnt = PropWriter.ToPoint(Val)
                Case "radius" : RadVal = PropWriter.ToDouble(Val)
                Case "normal" : NrmVec = PropWriter.ToPoint(Val).GetAsVector().GetNormal()
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A circle; parameter = angle, 0 to 2 pi.</summary>
    Public Class Circle
        Inherits CircularCurve

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            CenPnt = center : NrmVec = normal.GetNormal() : RadVal = radius
        End Sub

        Public ReadOnly Property Circumference As Double
            Get
                Return 2 * Math.PI * RadVal
            End Get
        End Property

        Friend ThkVal As Double

        ''' <summary>Extrusion along the normal (a cylinder wall); negative runs against the normal.</summary>
        Public Property Thickness As Double
            Get
                Return ThkVal
            End Get
            Set(value As Double)
                TouchMe()
                ThkVal = value
            End Set
        End Property

        ''' <summary>The circle, and with a thickness also its copy moved along the normal.</summary>
        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As Extents3d = MyBase.ComputeExtents()
            If ThkVal <> 0 Then
                Dim TopExt As Extents3d = ExtVal
                TopExt.TransformBy(Matrix3d.Displacement(NrmVec.MultiplyBy(ThkVal)))
                ExtVal.AddExtents(TopExt)
            End If
            Return ExtVal
        End Function

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            If ThkVal <> 0 Then Wtr.Add("thickness", ThkVal)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "thickness" Then ThkVal = PropWriter.ToDouble(Val) : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function

        Public ReadOnly Property Diameter As Double
            Get
                Return 2 * RadVal
            End Get
        End Property

        Public Overrides ReadOnly Property Closed As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides Function Segments() As List(Of CrvSeg)
            Return New List(Of CrvSeg) From {New ArcSeg(CenPnt, RadVal, AxisX, AxisY, 0, 2 * Math.PI)}
        End Function

        Friend Overrides Function SegToParam(Idx As Integer, T As Double) As Double
            Return T * 2 * Math.PI
        End Function

        Friend Overrides Sub ParamToSeg(ParVal As Double, ByRef Idx As Integer, ByRef T As Double)
            Idx = 0
            T = ParVal / (2 * Math.PI)
        End Sub

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            Dim NewX As Vector3d = Mat.Apply(AxisX), NewY As Vector3d = Mat.Apply(AxisY)
            CenPnt = Mat.Apply(CenPnt)
            ' A non-uniform scale still leaves a circle here, with the radius scaled by the factor
            ' along the old X axis. BricsCAD refuses to scale a circle non-uniformly and throws
            ' CannotScaleNonUniformly.
            RadVal *= NewX.Length
            NrmVec = NewX.CrossProduct(NewY).GetNormal()
        End Sub
    End Class

    ''' <summary>A circular arc, counter-clockwise about its normal from StartAngle to EndAngle;
    ''' parameter = angle.</summary>
    Public Class Arc
        Inherits CircularCurve

        Friend AngBeg As Double, AngEnd As Double = Math.PI

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, radius As Double, startAngle As Double, endAngle As Double)
            CenPnt = center : RadVal = radius : AngBeg = startAngle : AngEnd = endAngle
        End Sub

        Public Sub New(center As Point3d, normal As Vector3d, radius As Double, startAngle As Double, endAngle As Double)
            CenPnt = center : NrmVec = normal.GetNormal() : RadVal = radius : AngBeg = startAngle : AngEnd = endAngle
        End Sub

        Public Property StartAngle As Double
            Get
                Return AngBeg
            End Get
            Set(value As Double)
                TouchMe()
                AngBeg = value
            End Set
        End Property

        Public Property EndAngle As Double
            Get
                Return AngEnd
            End Get
            Set(value As Double)
                TouchMe()
                AngEnd = value
            End Set
        End Property

        ''' <summary>Included angle, 0 to 2 pi.</summary>
        Public ReadOnly Property TotalAngle As Double
            Get
                Dim AngDif As Double = AngEnd - AngBeg
                AngDif -= 2 * Math.PI * Math.Floor(AngDif / (2 * Math.PI))
                If AngDif = 0 AndAlso AngEnd <> AngBeg Then AngDif = 2 * Math.PI
                Return AngDif
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return RadVal * TotalAngle
            End Get
        End Property

        Friend Overrides Function Segments() As List(Of CrvSeg)
            Return New List(Of CrvSeg) From {New ArcSeg(CenPnt, RadVal, AxisX, AxisY, AngBeg, TotalAngle)}
        End Function

        Friend Overrides Function SegToParam(Idx As Integer, T As Double) As Double
            Return AngBeg + T * TotalAngle
        End Function

        Friend Overrides Sub ParamToSeg(ParVal As Double, ByRef Idx As Integer, ByRef T As Double)
            Idx = 0
            T = If(TotalAngle = 0, 0, (ParVal - AngBeg) / TotalAngle)
        End Sub

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            Dim OldBeg As Point3d = StartPoint, OldEnd As Point3d = EndPoint
            Dim NewX As Vector3d = Mat.Apply(AxisX), NewY As Vector3d = Mat.Apply(AxisY)
            Dim NewBeg As Point3d = Mat.Apply(OldBeg), NewEnd As Point3d = Mat.Apply(OldEnd)
            Dim NewNrm As Vector3d = NewX.CrossProduct(NewY).GetNormal()
            CenPnt = Mat.Apply(CenPnt)
            ' As with circles, a non-uniform scale keeps an arc here, with the radius scaled along
            ' the old X axis, whereas BricsCAD throws CannotScaleNonUniformly for it.
            RadVal *= NewX.Length
            ' A mirror turns the arc clockwise: keep the normal's side and swap the ends instead.
            If NewNrm.DotProduct(Mat.Apply(NrmVec)) < 0 OrElse (NewNrm.Z < 0 AndAlso NrmVec.Z > 0) Then
                NewNrm = NewNrm.Negate()
                Dim TmpPnt As Point3d = NewBeg : NewBeg = NewEnd : NewEnd = TmpPnt
            End If
            NrmVec = NewNrm
            AngBeg = AngleOf(NewBeg)
            AngEnd = AngleOf(NewEnd)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("startangle", AngBeg)
            Wtr.Add("endangle", AngEnd)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "startangle" : AngBeg = PropWriter.ToDouble(Val)
                Case "endangle" : AngEnd = PropWriter.ToDouble(Val)
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A vertex of a light-weight polyline.</summary>
    Friend Structure PlnVtx
        Friend Pnt As Point2d, Blg As Double, WidBeg As Double, WidEnd As Double
    End Structure

    ''' <summary>A light-weight polyline: 2d vertices with bulges at an elevation; parameter = vertex index.</summary>
    Public Class Polyline
        Inherits Curve

        Friend VtxLst As New List(Of PlnVtx)
        Friend ClsFlg As Boolean
        Friend ElvVal As Double
        Friend CstWid As Double
        Friend ThkVal As Double

        Public Sub New()
        End Sub

        Public Sub New(vertices As Integer)
        End Sub

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return VtxLst.Count
            End Get
        End Property

        Public Shadows Property Closed As Boolean
            Get
                Return ClsFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                ClsFlg = value
            End Set
        End Property

        Public Property Elevation As Double
            Get
                Return ElvVal
            End Get
            Set(value As Double)
                TouchMe()
                ElvVal = value
            End Set
        End Property

        Public Property ConstantWidth As Double
            Get
                Return CstWid
            End Get
            Set(value As Double)
                TouchMe()
                CstWid = value
            End Set
        End Property

        ''' <summary>Linetype pattern generated along the whole polyline (kept, not drawn).</summary>
        Public Property Plinegen As Boolean

        ''' <summary>Extrusion thickness (kept, not drawn).</summary>
        Public Property Thickness As Double
            Get
                Return ThkVal
            End Get
            Set(value As Double)
                TouchMe()
                ThkVal = value
            End Set
        End Property

        ''' <summary>Kept as given; the vertices are taken in plan.</summary>
        Public Property Normal As Vector3d = Vector3d.ZAxis

        Public ReadOnly Property HasBulges As Boolean
            Get
                Return VtxLst.Any(Function(V) V.Blg <> 0)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return TotalLength
            End Get
        End Property

        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            If index < 0 OrElse index > VtxLst.Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
            TouchMe()
            VtxLst.Insert(index, New PlnVtx With {.Pnt = pt, .Blg = bulge, .WidBeg = startWidth, .WidEnd = endWidth})
        End Sub

        Public Sub RemoveVertexAt(index As Integer)
            CheckIndex(index)
            TouchMe()
            VtxLst.RemoveAt(index)
        End Sub

        Public Function GetPoint2dAt(value As Integer) As Point2d
            CheckIndex(value)
            Return VtxLst(value).Pnt
        End Function

        Public Function GetPoint3dAt(value As Integer) As Point3d
            CheckIndex(value)
            Return New Point3d(VtxLst(value).Pnt.X, VtxLst(value).Pnt.Y, ElvVal)
        End Function

        Public Sub SetPointAt(index As Integer, pt As Point2d)
            CheckIndex(index)
            TouchMe()
            Dim VtxVal As PlnVtx = VtxLst(index)
            VtxVal.Pnt = pt
            VtxLst(index) = VtxVal
        End Sub

        Public Function GetBulgeAt(index As Integer) As Double
            CheckIndex(index)
            Return VtxLst(index).Blg
        End Function

        Public Sub SetBulgeAt(index As Integer, bulge As Double)
            CheckIndex(index)
            TouchMe()
            Dim VtxVal As PlnVtx = VtxLst(index)
            VtxVal.Blg = bulge
            VtxLst(index) = VtxVal
        End Sub

        ''' <summary>The arc of the bulged segment from a vertex to the next; a straight segment has none.</summary>
        Public Function GetArcSegmentAt(index As Integer) As CircularArc3d
            CheckIndex(index)
            Dim SegLst As List(Of CrvSeg) = Segments()
            Dim ArcVal As ArcSeg = If(index < SegLst.Count, TryCast(SegLst(index), ArcSeg), Nothing)
            If ArcVal Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
            Return New CircularArc3d(ArcVal.PointAt(0), ArcVal.PointAt(0.5), ArcVal.PointAt(1))
        End Function

        Private Sub CheckIndex(Idx As Integer)
            If Idx < 0 OrElse Idx >= VtxLst.Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
        End Sub

        Friend Overrides Function Segments() As List(Of CrvSeg)
            Dim SegLst As New List(Of CrvSeg)
            Dim SegCnt As Integer = If(ClsFlg, VtxLst.Count, VtxLst.Count - 1)
            For Idx As Integer = 0 To SegCnt - 1
                Dim VtxA As PlnVtx = VtxLst(Idx), VtxB As PlnVtx = VtxLst((Idx + 1) Mod VtxLst.Count)
                ' Vertices are placed in world plan at the elevation, whatever Normal holds.
                ' BricsCAD reads a polyline's vertices and elevation in the coordinate system of
                ' its normal, so a polyline with a tilted normal lies elsewhere here.
                Dim PntA As New Point3d(VtxA.Pnt.X, VtxA.Pnt.Y, ElvVal), PntB As New Point3d(VtxB.Pnt.X, VtxB.Pnt.Y, ElvVal)
                If VtxA.Blg = 0 OrElse PntA.IsEqualTo(PntB) Then
                    SegLst.Add(New LinSeg(PntA, PntB))
                Else
                    SegLst.Add(ArcSeg.FromBulge(PntA, PntB, VtxA.Blg))
                End If
            Next
            Return SegLst
        End Function

        Public Overrides ReadOnly Property EndParam As Double
            Get
                Return If(ClsFlg, VtxLst.Count, Math.Max(0, VtxLst.Count - 1))
            End Get
        End Property

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            Dim MirFlg As Boolean = Mat.Apply(Vector3d.XAxis).CrossProduct(Mat.Apply(Vector3d.YAxis)).Z < 0
            For Idx As Integer = 0 To VtxLst.Count - 1
                Dim VtxVal As PlnVtx = VtxLst(Idx)
                Dim NewPnt As Point3d = Mat.Apply(New Point3d(VtxVal.Pnt.X, VtxVal.Pnt.Y, ElvVal))
                VtxVal.Pnt = New Point2d(NewPnt.X, NewPnt.Y)
                If MirFlg Then VtxVal.Blg = -VtxVal.Blg
                VtxLst(Idx) = VtxVal
            Next
            ElvVal = Mat.Apply(New Point3d(0, 0, ElvVal)).Z
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            If ClsFlg Then Wtr.Add("closed", "1")
            If ElvVal <> 0 Then Wtr.Add("elevation", ElvVal)
            If CstWid <> 0 Then Wtr.Add("width", CstWid)
            For Each VtxVal As PlnVtx In VtxLst
                Dim VtxTxt As String = PropWriter.Num(VtxVal.Pnt.X) & "," & PropWriter.Num(VtxVal.Pnt.Y)
                If VtxVal.Blg <> 0 Then VtxTxt &= "," & PropWriter.Num(VtxVal.Blg)
                Wtr.Add("v", VtxTxt)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "closed" : ClsFlg = (Val = "1")
                Case "elevation" : ElvVal = PropWriter.ToDouble(Val)
                Case "width" : CstWid = PropWriter.ToDouble(Val)
                Case "v"
                    Dim PrtLst As String() = Val.Split(","c)
                    VtxLst.Add(New PlnVtx With {.Pnt = New Point2d(PropWriter.ToDouble(PrtLst(0)), PropWriter.ToDouble(PrtLst(1))),
                                                .Blg = If(PrtLst.Length > 2, PropWriter.ToDouble(PrtLst(2)), 0)})
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    Public Enum Poly2dType
        SimplePoly = 0
        FitCurvePoly = 1
        QuadSplinePoly = 2
        CubicSplinePoly = 3
    End Enum

    Public Enum Intersect
        OnBothOperands = 0
        ExtendThis = 1
        ExtendArgument = 2
        ExtendBoth = 3
    End Enum

    Public Enum Poly3dType
        SimplePoly = 0
        QuadSplinePoly = 1
        CubicSplinePoly = 2
    End Enum

    Public Enum Vertex3dType
        SimpleVertex = 0
        ControlVertex = 1
        FitVertex = 2
    End Enum

    ''' <summary>Base of polyline vertices (sub-objects owned by their polyline).</summary>
    Public MustInherit Class Vertex
        Inherits Entity

        Friend PosPnt As Point3d

        Public Property Position As Point3d
            Get
                Return PosPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                PosPnt = value
            End Set
        End Property

        Friend Overrides Function ComputeExtents() As Extents3d
            Return New Extents3d(PosPnt, PosPnt)
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            PosPnt = Mat.Apply(PosPnt)
        End Sub
    End Class

    ''' <summary>A vertex of a 2d polyline (position and bulge).</summary>
    Public Class Vertex2d
        Inherits Vertex

        Friend BlgVal As Double

        Public Sub New()
        End Sub

        ''' <summary>
        ''' startWidth, endWidth and tangent are dropped here, whereas BricsCAD's Vertex2d keeps
        ''' them as StartWidth, EndWidth and Tangent.
        ''' </summary>
        Public Sub New(position As Point3d, bulge As Double, startWidth As Double, endWidth As Double, tangent As Double)
            PosPnt = position : BlgVal = bulge
        End Sub

        Public Property Bulge As Double
            Get
                Return BlgVal
            End Get
            Set(value As Double)
                TouchMe()
                BlgVal = value
            End Set
        End Property
    End Class

    ''' <summary>A vertex of a 3d polyline.</summary>
    Public Class PolylineVertex3d
        Inherits Vertex

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d)
            PosPnt = position
        End Sub

        Public ReadOnly Property VertexType As Vertex3dType
            Get
                ' Always SimpleVertex here; in BricsCAD a spline-fitted 3d polyline also has
                ' control and fit vertices.
                Return Vertex3dType.SimpleVertex
            End Get
        End Property
    End Class

    ''' <summary>Base of the polylines made of vertex sub-objects (For Each gives the vertex ids).</summary>
    Public MustInherit Class VertexPolyline
        Inherits Curve
        Implements IEnumerable(Of ObjectId)

        Friend VtxIds As New List(Of ObjectId)
        ''' <summary>Vertices given before the polyline is in a database.</summary>
        Friend PndVtx As New List(Of Vertex)
        Friend ClsFlg As Boolean

        Public Shadows Property Closed As Boolean
            Get
                Return ClsFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                ClsFlg = value
            End Set
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return TotalLength
            End Get
        End Property

        Friend Function Vertices() As List(Of Vertex)
            If Dbs Is Nothing Then Return PndVtx
            Return VtxIds.Where(Function(V) V.IsValid AndAlso Not V.IsErased).Select(Function(V) CType(Dbs.ObjTbl(V.Hnd), Vertex)).ToList()
        End Function

        ''' <summary>A copy that is not in any database, with copies of its vertices.</summary>
        Public Overrides Function Clone() As Object
            Dim CpyPln As VertexPolyline = CType(MyBase.Clone(), VertexPolyline)
            CpyPln.PndVtx = Vertices().Select(Function(V) CType(V.Clone(), Vertex)).ToList()
            CpyPln.VtxIds = New List(Of ObjectId)
            Return CpyPln
        End Function

        Protected Function AddVertex(VtxVal As Vertex) As ObjectId
            If Dbs Is Nothing Then
                PndVtx.Add(VtxVal)
                Return ObjectId.Null
            End If
            TouchMe()
            Dim VtxIdn As ObjectId = Dbs.AddObject(VtxVal, ObjectId)
            VtxIds.Add(VtxIdn)
            Return VtxIdn
        End Function

        Friend Overrides Sub OnAdded()
            MyBase.OnAdded()
            For Each VtxVal As Vertex In PndVtx
                VtxVal.LayNam = LayNam
                VtxIds.Add(Dbs.AddObject(VtxVal, ObjectId))
            Next
            PndVtx = New List(Of Vertex)
        End Sub

        ''' <summary>
        ''' PolyType has no effect on the shape here: fit-curve and spline polylines run straight,
        ''' or by bulge, from vertex to vertex. In BricsCAD their shape comes from the curve fitted
        ''' to those vertices.
        ''' </summary>
        Friend Overrides Function Segments() As List(Of CrvSeg)
            Dim VtxLst As List(Of Vertex) = Vertices()
            Dim SegLst As New List(Of CrvSeg)
            Dim SegCnt As Integer = If(ClsFlg, VtxLst.Count, VtxLst.Count - 1)
            For Idx As Integer = 0 To SegCnt - 1
                Dim VtxA As Vertex = VtxLst(Idx), VtxB As Vertex = VtxLst((Idx + 1) Mod VtxLst.Count)
                Dim BlgVal As Double = If(TypeOf VtxA Is Vertex2d, CType(VtxA, Vertex2d).BlgVal, 0)
                If BlgVal = 0 OrElse VtxA.PosPnt.IsEqualTo(VtxB.PosPnt) Then
                    SegLst.Add(New LinSeg(VtxA.PosPnt, VtxB.PosPnt))
                Else
                    SegLst.Add(ArcSeg.FromBulge(VtxA.PosPnt, VtxB.PosPnt, BlgVal))
                End If
            Next
            Return SegLst
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            For Each VtxVal As Vertex In Vertices()
                VtxVal.TouchMe()
                VtxVal.ApplyTransform(Mat)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return VtxIds.Where(Function(V) V.IsValid AndAlso Not V.IsErased).ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            If ClsFlg Then Wtr.Add("closed", "1")
            Dim TypTxt As String = If(TypeOf Me Is Polyline2d, CType(Me, Polyline2d).PlyTyp.ToString, CType(Me, Polyline3d).PlyTyp.ToString)
            If TypTxt <> "SimplePoly" Then Wtr.Add("type", TypTxt)
            For Each VtxVal As Vertex In Vertices()
                Dim VtxTxt As String = PropWriter.Num(VtxVal.PosPnt.X) & "," & PropWriter.Num(VtxVal.PosPnt.Y) & "," & PropWriter.Num(VtxVal.PosPnt.Z)
                If TypeOf VtxVal Is Vertex2d AndAlso CType(VtxVal, Vertex2d).BlgVal <> 0 Then VtxTxt &= "," & PropWriter.Num(CType(VtxVal, Vertex2d).BlgVal)
                Wtr.Add("v", VtxTxt)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "closed" : ClsFlg = (Val = "1")
                Case "type"
                    If TypeOf Me Is Polyline2d Then CType(Me, Polyline2d).PlyTyp = CType([Enum].Parse(GetType(Poly2dType), Val), Poly2dType) Else CType(Me, Polyline3d).PlyTyp = CType([Enum].Parse(GetType(Poly3dType), Val), Poly3dType)
                Case "v"
                    Dim PntVal As Point3d = PropWriter.ToPoint(Val)
                    Dim PrtLst As String() = Val.Split(","c)
                    If TypeOf Me Is Polyline2d Then
                        PndVtx.Add(New Vertex2d(PntVal, If(PrtLst.Length > 3, PropWriter.ToDouble(PrtLst(3)), 0), 0, 0, 0))
                    Else
                        PndVtx.Add(New PolylineVertex3d(PntVal))
                    End If
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A 2d polyline made of Vertex2d sub-objects.</summary>
    Public Class Polyline2d
        Inherits VertexPolyline

        Friend PlyTyp As Poly2dType

        Public Sub New()
        End Sub

        Public Sub New(type As Poly2dType, vertices As Point3dCollection, elevation As Double, closed As Boolean, startWidth As Double, endWidth As Double, bulges As DoubleCollection)
            PlyTyp = type
            ClsFlg = closed
            For Idx As Integer = 0 To vertices.Count - 1
                Dim BlgVal As Double = If(bulges IsNot Nothing AndAlso Idx < bulges.Count, bulges(Idx), 0)
                PndVtx.Add(New Vertex2d(New Point3d(vertices(Idx).X, vertices(Idx).Y, elevation), BlgVal, startWidth, endWidth, 0))
            Next
        End Sub

        Public Property PolyType As Poly2dType
            Get
                Return PlyTyp
            End Get
            Set(value As Poly2dType)
                TouchMe()
                PlyTyp = value
            End Set
        End Property

        Public Function AppendVertex(vertexToAppend As Vertex2d) As ObjectId
            Return AddVertex(vertexToAppend)
        End Function

        ''' <summary>The width of all segments (a plain holder: widths are not drawn).</summary>
        Public Property ConstantWidth As Double
    End Class

    ''' <summary>A 3d polyline made of PolylineVertex3d sub-objects.</summary>
    Public Class Polyline3d
        Inherits VertexPolyline

        Friend PlyTyp As Poly3dType

        Public Sub New()
        End Sub

        Public Sub New(polyType As Poly3dType, vertices As Point3dCollection, closed As Boolean)
            PlyTyp = polyType
            ClsFlg = closed
            For Each PntVal As Point3d In vertices
                PndVtx.Add(New PolylineVertex3d(PntVal))
            Next
        End Sub

        Public Property PolyType As Poly3dType
            Get
                Return PlyTyp
            End Get
            Set(value As Poly3dType)
                TouchMe()
                PlyTyp = value
            End Set
        End Property

        Public Function AppendVertex(vertexToAppend As PolylineVertex3d) As ObjectId
            Return AddVertex(vertexToAppend)
        End Function
    End Class

    ''' <summary>An ellipse (or elliptical arc) about a centre with its major axis and a minor/major
    ''' ratio; parameter = angle from StartAngle to EndAngle, the curve a chain of 128 short lines per
    ''' full turn.</summary>
    Public Class Ellipse
        Inherits Curve

        Friend CenPnt As Point3d, NrmVec As Vector3d = Vector3d.ZAxis, MajAxs As Vector3d = Vector3d.XAxis
        Friend RadRat As Double = 1, AngBeg As Double, AngEnd As Double = 2 * Math.PI

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, unitNormal As Vector3d, majorAxis As Vector3d, radiusRatio As Double, startAngle As Double, endAngle As Double)
            CenPnt = center : NrmVec = unitNormal.GetNormal() : MajAxs = majorAxis : RadRat = radiusRatio
            AngBeg = startAngle : AngEnd = endAngle
            If AngEnd <= AngBeg Then AngEnd += 2 * Math.PI
        End Sub

        Private Function PointAtAngle(AngVal As Double) As Point3d
            Dim MinAxs As Vector3d = NrmVec.CrossProduct(MajAxs).GetNormal() * (MajAxs.Length * RadRat)
            Return CenPnt + MajAxs * Math.Cos(AngVal) + MinAxs * Math.Sin(AngVal)
        End Function

        Private ReadOnly Property PieceCount As Integer
            Get
                Return Math.Max(8, CInt(Math.Ceiling((AngEnd - AngBeg) / (2 * Math.PI) * 128)))
            End Get
        End Property

        ''' <summary>
        ''' Every point, length, area and closest point of an ellipse comes from these chords, 128
        ''' per full turn. Between the chord ends the results lie slightly inside the true ellipse,
        ''' which BricsCAD evaluates exactly.
        ''' </summary>
        Friend Overrides Function Segments() As List(Of CrvSeg)
            Dim SegLst As New List(Of CrvSeg)
            Dim PceCnt As Integer = PieceCount
            For PceIdx As Integer = 0 To PceCnt - 1
                SegLst.Add(New LinSeg(PointAtAngle(AngBeg + (AngEnd - AngBeg) * PceIdx / PceCnt), PointAtAngle(AngBeg + (AngEnd - AngBeg) * (PceIdx + 1) / PceCnt)))
            Next
            Return SegLst
        End Function

        Friend Overrides Function SegToParam(Idx As Integer, T As Double) As Double
            Return AngBeg + (AngEnd - AngBeg) * (Idx + T) / PieceCount
        End Function

        Friend Overrides Sub ParamToSeg(ParVal As Double, ByRef Idx As Integer, ByRef T As Double)
            Dim PosVal As Double = (ParVal - AngBeg) / (AngEnd - AngBeg) * PieceCount
            Idx = Math.Max(0, Math.Min(PieceCount - 1, CInt(Math.Floor(PosVal))))
            T = PosVal - Idx
        End Sub

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            Dim MinAxs As Vector3d = Mat.Apply(NrmVec.CrossProduct(MajAxs).GetNormal() * (MajAxs.Length * RadRat))
            CenPnt = Mat.Apply(CenPnt)
            MajAxs = Mat.Apply(MajAxs)
            NrmVec = MajAxs.CrossProduct(MinAxs).GetNormal()
        End Sub
    End Class

    ''' <summary>A spline through fit points: each span between two fit points is a Catmull-Rom
    ''' curve drawn as 8 short lines (the stand-in keeps fit points only, no control points);
    ''' parameter = span index + t.</summary>
    Public Class Spline
        Inherits Curve

        Friend FitPts As New List(Of Point3d)
        Friend SplOrd As Integer = 4

        Public Sub New()
        End Sub

        ''' <summary>
        ''' fitTolerance is ignored and order is only stored, so the curve here always passes
        ''' through every fit point as Catmull-Rom spans. In BricsCAD a non-zero fit tolerance lets
        ''' the spline pass near its fit points rather than through them.
        ''' </summary>
        Public Sub New(fitPoints As Point3dCollection, order As Integer, fitTolerance As Double)
            For Each PntVal As Point3d In fitPoints
                FitPts.Add(PntVal)
            Next
            SplOrd = order
        End Sub

        ''' <summary>
        ''' startTangent and endTangent are ignored here; in BricsCAD they set the spline's
        ''' direction at its two ends.
        ''' </summary>
        Public Sub New(point As Point3dCollection, startTangent As Vector3d, endTangent As Vector3d, order As Integer, fitTolerance As Double)
            Me.New(point, order, fitTolerance)
        End Sub

        Public ReadOnly Property NumFitPoints As Integer
            Get
                Return FitPts.Count
            End Get
        End Property

        Public ReadOnly Property NumControlPoints As Integer
            Get
                ' Always 0 here, and GetControlPointAt and SetControlPointAt always throw
                ' OutOfRange. A BricsCAD spline made from fit points does have control points.
                Return 0
            End Get
        End Property

        Public Function GetFitPointAt(index As Integer) As Point3d
            Return FitPts(index)
        End Function

        Public Function GetControlPointAt(index As Integer) As Point3d
            Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
        End Function

        Public Sub SetControlPointAt(index As Integer, point As Point3d)
            Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
        End Sub

        Public Sub SetFitPointAt(index As Integer, point As Point3d)
            TouchMe()
            FitPts(index) = point
        End Sub

        Private Function SpanPoint(SpnIdx As Integer, T As Double) As Point3d
            Dim PntOne As Point3d = FitPts(SpnIdx), PntTwo As Point3d = FitPts(SpnIdx + 1)
            Dim PntPrv As Point3d = If(SpnIdx > 0, FitPts(SpnIdx - 1), PntOne + (PntOne - PntTwo))
            Dim PntNxt As Point3d = If(SpnIdx + 2 < FitPts.Count, FitPts(SpnIdx + 2), PntTwo + (PntTwo - PntOne))
            Dim TwoT As Double = T * T, ThrT As Double = TwoT * T
            Dim VecVal As Vector3d = (PntOne.GetAsVector() * 2 + (PntTwo - PntPrv) * T +
                (PntPrv.GetAsVector() * 2 - PntOne.GetAsVector() * 5 + PntTwo.GetAsVector() * 4 - PntNxt.GetAsVector()) * TwoT +
                (PntOne.GetAsVector() * 3 - PntPrv.GetAsVector() - PntTwo.GetAsVector() * 3 + PntNxt.GetAsVector()) * ThrT) * 0.5
            Return Point3d.Origin + VecVal
        End Function

        Friend Overrides Function Segments() As List(Of CrvSeg)
            Dim SegLst As New List(Of CrvSeg)
            For SpnIdx As Integer = 0 To FitPts.Count - 2
                For PceIdx As Integer = 0 To 7
                    SegLst.Add(New LinSeg(SpanPoint(SpnIdx, PceIdx / 8.0), SpanPoint(SpnIdx, (PceIdx + 1) / 8.0)))
                Next
            Next
            Return SegLst
        End Function

        ''' <summary>
        ''' A parameter here is span index plus t, from 8 pieces per span. BricsCAD's spline
        ''' parameters follow its knot values, so the parameter of a given point need not match.
        ''' </summary>
        Friend Overrides Function SegToParam(Idx As Integer, T As Double) As Double
            Return (Idx + T) / 8.0
        End Function

        Friend Overrides Sub ParamToSeg(ParVal As Double, ByRef Idx As Integer, ByRef T As Double)
            Dim PosVal As Double = ParVal * 8.0
            Idx = Math.Max(0, Math.Min(Segments().Count - 1, CInt(Math.Floor(PosVal))))
            T = PosVal - Idx
        End Sub

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            For PntIdx As Integer = 0 To FitPts.Count - 1
                FitPts(PntIdx) = Mat.Apply(FitPts(PntIdx))
            Next
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            For Each FitPnt As Point3d In FitPts
                Wtr.Add("fit", FitPnt)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "fit" Then FitPts.Add(PropWriter.ToPoint(Val)) : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

End Namespace
