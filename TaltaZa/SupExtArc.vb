Public Module SupExtArc

    ''' <summary>
    ''' A half circle (TotalAngle = π) gives a bulge of 1 and a quarter circle about 0.414. A
    ''' positive bulge marks a counterclockwise segment.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function Bulge(ByVal ArcObj As Teigha.DatabaseServices.Arc) As Double
        '-- tangent of a quarter of the included angle in radians
        Return System.Math.Tan(ArcObj.TotalAngle * 0.25)
    End Function

    Public Function Clockwise(ByVal ArcObj As Teigha.DatabaseServices.Arc) As Boolean
        Dim PointList = New List(Of Teigha.Geometry.Point3d)(
            {ArcObj.StartPoint, ArcObj.EndPoint, ArcObj.Center})
        Return PointList.Clockwise
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function MidPoint(ByVal ArcObj As Teigha.DatabaseServices.Arc) As Teigha.Geometry.Point3d
        '-- get equivalent point along the parameter representation
        Return ArcObj.GetPointAtParameter((ArcObj.StartParam + ArcObj.EndParam) * 0.5)
    End Function

    Public Function ToPolyline(ByVal ArcObj As Teigha.DatabaseServices.Arc) As _
        Teigha.DatabaseServices.Polyline

        Dim OutObj = New Teigha.DatabaseServices.Polyline
        OutObj.SetPropertiesFrom(ArcObj)
        '-- keep the arc's plane: vertices are given in its object coordinate system
        OutObj.Normal = ArcObj.Normal
        Dim Ocs = Teigha.Geometry.Matrix3d.WorldToPlane(ArcObj.Normal)
        OutObj.Elevation = ArcObj.Center.TransformBy(Ocs).Z

        '-- extract bulge from arc
        Dim BulgeVal = Bulge(ArcObj)
        '-- new add both ends nodes into polyline
        OutObj.AddVertexAt(0, ArcObj.StartPoint.TransformBy(Ocs).To2D, BulgeVal, 0, 0)
        ' The bulge sits on the first vertex because it shapes the segment to the next vertex. The
        ' last vertex starts no segment, so its bulge is 0.
        OutObj.AddVertexAt(1, ArcObj.EndPoint.TransformBy(Ocs).To2D, 0, 0, 0)

        Return OutObj
    End Function

End Module
