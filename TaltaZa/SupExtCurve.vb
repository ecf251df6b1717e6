Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Curve helpers: selection filter of curve types, segment parameters, flattened copies and
''' linked offsets.
''' </summary>
Public Module SupExtCurve

    ''' <summary>DXF names of the curve types, for a selection filter</summary>
    Public Function CurveSelect() As String
        Return "ARC,CIRCLE,ELLIPSE,LINE,LWPOLYLINE,POLYLINE,SPLINE"
    End Function

    ''' <summary>Return the curve parameter at the point of a curve nearest to a point in plan, e.g. 2.4 on segment 2</summary>
    Public Function Segment(CurCrv As Curve, PicPnt As Point3d) As Double
        Return CurCrv.GetParameterAtPoint(CurCrv.GetClosestPointTo(PicPnt, Vector3d.ZAxis, False))
    End Function

    ''' <summary>Return an unsaved copy of a curve lying at Z 0, with the same parameters</summary>
    Public Function Flattened(CurCrv As Curve) As Curve
        If TypeOf CurCrv Is Polyline3d Then
            Dim FltLst As New List(Of Point3d)
            For Each VtxOid As ObjectId In CType(CurCrv, Polyline3d)
                Dim CurVtx As PolylineVertex3d = VtxOid.GetObject(OpenMode.ForRead)
                FltLst.Add(SupExtPoint3d.Flattened(CurVtx.Position, 0))
            Next
            Return New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(FltLst), CurCrv.Closed)
        End If
        Dim FltCrv As Curve = CurCrv.Clone()
        If TypeOf FltCrv Is Polyline Then
            CType(FltCrv, Polyline).Elevation = 0
        ElseIf TypeOf FltCrv Is Line Then
            Dim FltLin As Line = FltCrv
            FltLin.StartPoint = SupExtPoint3d.Flattened(FltLin.StartPoint, 0)
            FltLin.EndPoint = SupExtPoint3d.Flattened(FltLin.EndPoint, 0)
        ElseIf TypeOf FltCrv Is Arc Then
            CType(FltCrv, Arc).Center = SupExtPoint3d.Flattened(CType(FltCrv, Arc).Center, 0)
        End If
        Return FltCrv
    End Function

    ''' <summary>
    ''' Add to the curve's space the offsets of a curve at a distance (right positive), raised by an
    ''' elevation difference, and return their ids. OfsTyp is the flow direction: "R"/"Reversed"
    ''' offsets to the other side, any other is drawn as a plain offset.
    ''' </summary>
    Public Function Offsets(CurCrv As Curve, OfsTyp As String, OfsDis As Double, ElvDif As Double) As List(Of ObjectId)
        Offsets = New List(Of ObjectId)
        If OfsTyp.StartsWith("R", StringComparison.OrdinalIgnoreCase) Then OfsDis = -OfsDis
        Dim OwnBtr As BlockTableRecord = CurCrv.OwnerId.GetObject(OpenMode.ForWrite)
        For Each OfsObj As DBObject In CurCrv.GetOffsetCurves(OfsDis)
            Dim OfsCrv As Curve = OfsObj
            If ElvDif <> 0 Then OfsCrv.TransformBy(Matrix3d.Displacement(New Vector3d(0, 0, ElvDif)))
            Offsets.Add(OwnBtr.AppendEntity(OfsCrv))
            CurCrv.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(OfsCrv, True)
        Next
    End Function

    ''' <summary>Return the points of a curve as SupExtEntity.Points gives them</summary>
    Public Function Points(CurCrv As Curve, PntPrm As PointParms) As List(Of Point3d)
        Return SupExtEntity.Points(CurCrv, PntPrm)
    End Function

    ''' <summary>
    ''' Return four vertex indices around the segment nearest a point, for sliding that side: the
    ''' vertex before it, its two ends, and the vertex after it (wrapping round a closed figure).
    ''' The sides 0-1 and 3-2 are the rails the picked side 1-2 slides along.
    ''' </summary>
    Public Function SegmentKeys(CurCrv As Curve, PicPnt As Point3d) As List(Of Integer)
        Dim VtxCnt As Integer = GenFigures.GetData(CurCrv).Count
        Dim SegIdx As Integer = CInt(Math.Floor(Segment(CurCrv, PicPnt)))
        If SegIdx >= VtxCnt Then SegIdx = VtxCnt - 1
        SegmentKeys = New List(Of Integer)
        For KeyOfs As Integer = -1 To 2
            SegmentKeys.Add(((SegIdx + KeyOfs) Mod VtxCnt + VtxCnt) Mod VtxCnt)
        Next
    End Function

    ''' <summary>Return the length of a curve in plan (as if it lay at Z 0)</summary>
    Public Function Length2D(CurCrv As Curve) As Double
        Using FltCrv As Curve = Flattened(CurCrv)
            Return FltCrv.GetDistanceAtParameter(FltCrv.EndParam)
        End Using
    End Function

    ''' <summary>
    ''' Return the vertices of a curve with points added between them along the curve, so no two
    ''' neighbours lie farther apart along it than MaxDst.
    ''' </summary>
    Public Function Densified(CurCrv As Curve, MaxDst As Double) As List(Of Point3d)
        Densified = New List(Of Point3d)
        Dim VtxLst As List(Of Point3d) = SupExtEntity.Points(CurCrv, New PointParms(-1))
        If TypeOf CurCrv Is Arc OrElse TypeOf CurCrv Is Circle Then VtxLst = New List(Of Point3d) From {CurCrv.StartPoint, CurCrv.EndPoint}
        Dim SegCnt As Integer = CInt(Math.Round(CurCrv.EndParam - CurCrv.StartParam))
        If TypeOf CurCrv Is Arc OrElse TypeOf CurCrv Is Circle Then SegCnt = 1
        For SegIdx As Integer = 0 To SegCnt - 1
            Densified.Add(VtxLst(SegIdx Mod VtxLst.Count))
            ' * Points inside the segment, evenly spaced along it
            Dim BegDst As Double = If(SegCnt = 1, 0, CurCrv.GetDistanceAtParameter(CurCrv.StartParam + SegIdx))
            Dim EndDst As Double = If(SegCnt = 1, CurCrv.GetDistanceAtParameter(CurCrv.EndParam), CurCrv.GetDistanceAtParameter(CurCrv.StartParam + SegIdx + 1))
            Dim StpCnt As Integer = If(MaxDst > 0, CInt(Math.Ceiling((EndDst - BegDst) / MaxDst - 0.000000001)), 1)
            For StpIdx As Integer = 1 To StpCnt - 1
                Densified.Add(CurCrv.GetPointAtDist(BegDst + (EndDst - BegDst) * StpIdx / StpCnt))
            Next
        Next
        ' * The last vertex of an open curve (a closed one ends on its first)
        If Not CurCrv.Closed Then Densified.Add(VtxLst(VtxLst.Count - 1))
    End Function

    ''' <summary>
    ''' Give the station (distance along the curve to the point nearest PntVal) and the offset of
    ''' PntVal from the curve in plan: positive to the right of the curve's direction, negative to
    ''' the left.
    ''' </summary>
    Public Sub PointDistOffset(CurCrv As Curve, PntVal As Point3d, ByRef StaDst As Double, ByRef OfsDst As Double)
        Dim ClsPnt As Point3d = CurCrv.GetClosestPointTo(PntVal, False)
        StaDst = CurCrv.GetDistAtPoint(ClsPnt)
        Dim DirVec As Vector3d = CurCrv.GetFirstDerivative(ClsPnt)
        Dim CrsVal As Double = DirVec.X * (PntVal.Y - ClsPnt.Y) - DirVec.Y * (PntVal.X - ClsPnt.X)
        OfsDst = ExtMath.Distance(ClsPnt, PntVal, False) * If(CrsVal > 0, -1, 1)
    End Sub

    ''' <summary>Return the points of a curve with its arcs replaced by chords (one every 10 degrees)</summary>
    Public Function DeCurved(CurCrv As Curve) As List(Of Point3d)
        Return Points(CurCrv, New PointParms())
    End Function

    ''' <summary>Return the points of a curve at distances along it measured in plan (as Length2D), each keeping the curve's elevation there</summary>
    Public Function PointsAtDist(CurCrv As Curve, DstLst As List(Of Double)) As List(Of Point3d)
        PointsAtDist = New List(Of Point3d)
        Using FltCrv As Curve = Flattened(CurCrv)
            Dim FltLen As Double = FltCrv.GetDistanceAtParameter(FltCrv.EndParam)
            For Each CurDst As Double In DstLst
                ' * The flat copy has the same parameters, so its parameter finds the point on the curve
                Dim ParVal As Double = FltCrv.GetParameterAtDistance(Math.Max(0, Math.Min(FltLen, CurDst)))
                PointsAtDist.Add(CurCrv.GetPointAtParameter(ParVal))
            Next
        End Using
    End Function

    ''' <summary>Return the plan area a curve encloses, as SupExtEntity.Area2D gives it</summary>
    Public Function Area2D(CurCrv As Curve) As Double
        Return SupExtEntity.Area2D(CurCrv)
    End Function

End Module
