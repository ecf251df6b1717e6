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

    ''' <summary>Return the curve parameter at the point of a curve nearest to a point, e.g. 2.4 on segment 2</summary>
    Public Function Segment(CurCrv As Curve, PicPnt As Point3d) As Double
        Return CurCrv.GetParameterAtPoint(CurCrv.GetClosestPointTo(PicPnt, False))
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
    ''' Add to the curve's space the offsets of a curve at a distance (left positive), raised by an
    ''' elevation difference, and return their ids. OfsTyp names the kind of offset; every kind is
    ''' drawn as a plain offset.
    ''' </summary>
    Public Function Offsets(CurCrv As Curve, OfsTyp As String, OfsDis As Double, ElvDif As Double) As List(Of ObjectId)
        Offsets = New List(Of ObjectId)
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

End Module
