' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: hatches, MPolygons and their boundary
' loops; Teigha.Geometry: the 2D curves of a non-polyline loop), written for the TaltaZa project from
' its callers. It is not BricsCAD's code. A hatch or MPolygon holds its boundary loops (bulge vertices
' in the entity's plane at its elevation); the fill is not computed.

Imports Teigha.Geometry
Imports Bricscad.StandIn

Namespace Teigha.Geometry

    ''' <summary>A 2D curve of a hatch loop.</summary>
    Public MustInherit Class Curve2d
    End Class

    Public Class LineSegment2d
        Inherits Curve2d

        Public Sub New(point1 As Point2d, point2 As Point2d)
            StartPoint = point1
            EndPoint = point2
        End Sub

        Public ReadOnly Property StartPoint As Point2d
        Public ReadOnly Property EndPoint As Point2d
    End Class

    Public Class CircularArc2d
        Inherits Curve2d
    End Class

    Public Class EllipticalArc2d
        Inherits Curve2d
    End Class

    Public Class NurbCurve2d
        Inherits Curve2d
    End Class

    Public Class Curve2dCollection
        Inherits List(Of Curve2d)
    End Class

End Namespace

Namespace Teigha.DatabaseServices

    <Flags>
    Public Enum HatchLoopTypes
        [Default] = 0
        External = 1
        Polyline = 2
        Derived = 4
        Textbox = 8
        Outermost = 16
    End Enum

    ''' <summary>A boundary vertex: 2D point and the bulge of the segment starting there.</summary>
    Public Class BulgeVertex

        Public Sub New(vertex As Point2d, bulge As Double)
            Me.Vertex = vertex
            Me.Bulge = bulge
        End Sub

        Public Property Vertex As Point2d
        Public Property Bulge As Double
    End Class

    Public Class BulgeVertexCollection
        Inherits List(Of BulgeVertex)
    End Class

    ''' <summary>A hatch boundary loop: bulge vertices (polyline loop) or 2D curves.</summary>
    Public Class HatchLoop

        Public Sub New(loopType As HatchLoopTypes)
            Me.LoopType = loopType
        End Sub

        Public Property LoopType As HatchLoopTypes
        Public ReadOnly Property Polyline As New BulgeVertexCollection
        Public ReadOnly Property Curves As New Curve2dCollection

        Public ReadOnly Property IsPolyline As Boolean
            Get
                Return (LoopType And HatchLoopTypes.Polyline) <> 0
            End Get
        End Property
    End Class

    ''' <summary>A loop of an MPolygon.</summary>
    Public Class MPolygonLoop
        Inherits List(Of BulgeVertex)
    End Class

    ''' <summary>A hatch: boundary loops in its plane at its elevation.</summary>
    Public Class Hatch
        Inherits Entity

        Friend LopLst As New List(Of HatchLoop)

        Public Property Elevation As Double
        Public Property Normal As Vector3d = Vector3d.ZAxis
        Public Property PatternName As String = "SOLID"

        Public ReadOnly Property NumberOfLoops As Integer
            Get
                Return LopLst.Count
            End Get
        End Property

        Public Function GetLoopAt(loopIndex As Integer) As HatchLoop
            Return LopLst(loopIndex)
        End Function

        Public Function LoopTypeAt(loopIndex As Integer) As HatchLoopTypes
            Return LopLst(loopIndex).LoopType
        End Function

        Public Sub AppendLoop(hatchLoop As HatchLoop)
            TouchMe()
            LopLst.Add(hatchLoop)
        End Sub

        Public Function GetPlane() As Plane
            Return New Plane(New Point3d(0, 0, Elevation), Normal)
        End Function

        ''' <summary>The fill is not computed by the stand-in.</summary>
        Public Sub EvaluateHatch(underEstimateNumLines As Boolean)
        End Sub

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each CurLop As HatchLoop In LopLst
                For Each CurVtx As BulgeVertex In CurLop.Polyline
                    ExtVal.AddPoint(New Point3d(CurVtx.Vertex.X, CurVtx.Vertex.Y, Elevation))
                Next
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            For Each CurLop As HatchLoop In LopLst
                For Each CurVtx As BulgeVertex In CurLop.Polyline
                    Dim NewPnt As Point3d = Mat.Apply(New Point3d(CurVtx.Vertex.X, CurVtx.Vertex.Y, Elevation))
                    CurVtx.Vertex = New Point2d(NewPnt.X, NewPnt.Y)
                Next
            Next
        End Sub
    End Class

    ''' <summary>A polygon of bulge-vertex loops with a fill.</summary>
    Public Class MPolygon
        Inherits Entity

        Friend LopLst As New List(Of BulgeVertexCollection)

        Public ReadOnly Property NumMPolygonLoops As Integer
            Get
                Return LopLst.Count
            End Get
        End Property

        Public Property OffsetVector As Vector2d

        Public Function GetMPolygonLoopAt(loopIndex As Integer) As BulgeVertexCollection
            Return LopLst(loopIndex)
        End Function

        Public Sub AppendMPolygonLoop(vertices As BulgeVertexCollection, excludeCrossing As Boolean, tolerance As Double)
            TouchMe()
            Dim NewLop As New BulgeVertexCollection
            NewLop.AddRange(vertices)
            LopLst.Add(NewLop)
        End Sub

        Public Sub AppendMPolygonLoop(polygonLoop As MPolygonLoop, excludeCrossing As Boolean, tolerance As Double)
            TouchMe()
            Dim NewLop As New BulgeVertexCollection
            NewLop.AddRange(polygonLoop)
            LopLst.Add(NewLop)
        End Sub

        Public Sub RemoveMPolygonLoopAt(loopIndex As Integer)
            TouchMe()
            LopLst.RemoveAt(loopIndex)
        End Sub

        Public Sub EvaluateHatch(underEstimateNumLines As Boolean)
        End Sub

        ''' <summary>A hatch copy of the loops.</summary>
        Public ReadOnly Property Hatch As Hatch
            Get
                Dim HatObj As New Hatch
                For Each CurLop As BulgeVertexCollection In LopLst
                    Dim NewLop As New HatchLoop(HatchLoopTypes.Polyline)
                    NewLop.Polyline.AddRange(CurLop)
                    HatObj.LopLst.Add(NewLop)
                Next
                Return HatObj
            End Get
        End Property

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each CurLop As BulgeVertexCollection In LopLst
                For Each CurVtx As BulgeVertex In CurLop
                    ExtVal.AddPoint(New Point3d(CurVtx.Vertex.X, CurVtx.Vertex.Y, 0))
                Next
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            For Each CurLop As BulgeVertexCollection In LopLst
                For Each CurVtx As BulgeVertex In CurLop
                    Dim NewPnt As Point3d = Mat.Apply(New Point3d(CurVtx.Vertex.X, CurVtx.Vertex.Y, 0))
                    CurVtx.Vertex = New Point2d(NewPnt.X, NewPnt.Y)
                Next
            Next
        End Sub
    End Class

End Namespace
