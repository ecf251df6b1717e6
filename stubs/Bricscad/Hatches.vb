' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: hatches, MPolygons and their boundary
' loops; Teigha.Geometry: the 2D curves of a non-polyline loop and hatch lines), written for the TaltaZa
' project from its callers. It is not BricsCAD's code. A hatch or MPolygon holds its boundary loops
' (bulge vertices in the entity's plane at its elevation). A hatch's pattern lines are parallel lines
' at PatternAngle, PatternSpace apart (one through the origin), clipped even-odd to the loops taken
' as straight edges (bulges ignored); no other pattern is drawn.

Imports Teigha.Geometry
Imports Bricscad.StandIn

Namespace Teigha.Geometry

    ''' <summary>A 2D curve of a hatch loop.</summary>
    Public MustInherit Class Curve2d
    End Class

    ''' <summary>A straight 2D curve from one point to another.</summary>
    Public MustInherit Class LinearEntity2d
        Inherits Curve2d

        Protected Sub New(point1 As Point2d, point2 As Point2d)
            StartPoint = point1
            EndPoint = point2
        End Sub

        Public ReadOnly Property StartPoint As Point2d
        Public ReadOnly Property EndPoint As Point2d
    End Class

    Public Class LineSegment2d
        Inherits LinearEntity2d

        Public Sub New(point1 As Point2d, point2 As Point2d)
            MyBase.New(point1, point2)
        End Sub
    End Class

    ''' <summary>A line through two points (a hatch line runs from the one to the other).</summary>
    Public Class Line2d
        Inherits LinearEntity2d

        Public Sub New(point1 As Point2d, point2 As Point2d)
            MyBase.New(point1, point2)
        End Sub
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
        Public Property PatternAngle As Double
        Public Property PatternSpace As Double = 1.0

        Friend HatLns As List(Of Line2d)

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

        Public Sub InsertLoopAt(loopIndex As Integer, hatchLoop As HatchLoop)
            TouchMe()
            LopLst.Insert(loopIndex, hatchLoop)
        End Sub

        Public Sub RemoveLoopAt(loopIndex As Integer)
            TouchMe()
            LopLst.RemoveAt(loopIndex)
        End Sub

        Public Function GetPlane() As Plane
            Return New Plane(New Point3d(0, 0, Elevation), Normal)
        End Function

        ''' <summary>Computes the pattern lines (see the file's head); none for the SOLID pattern.</summary>
        Public Sub EvaluateHatch(underEstimateNumLines As Boolean)
            HatLns = New List(Of Line2d)
            If PatternName.ToUpper() = "SOLID" OrElse PatternSpace <= 0 Then Exit Sub
            Dim DirVec As New Vector2d(Math.Cos(PatternAngle), Math.Sin(PatternAngle))
            Dim NrmVec As New Vector2d(-DirVec.Y, DirVec.X)
            ' * Straight edges of every loop
            Dim EdgLst As New List(Of Point2d())
            For Each CurLop As HatchLoop In LopLst
                Dim LopPts As List(Of Point2d) = If(CurLop.IsPolyline, CurLop.Polyline.Select(Function(V) V.Vertex).ToList(),
                                                    CurLop.Curves.OfType(Of LineSegment2d).Select(Function(L) L.StartPoint).ToList())
                For PntIdx As Integer = 0 To LopPts.Count - 1
                    EdgLst.Add({LopPts(PntIdx), LopPts((PntIdx + 1) Mod LopPts.Count)})
                Next
            Next
            If EdgLst.Count = 0 Then Exit Sub
            Dim OfsOf = Function(P As Point2d) P.X * NrmVec.X + P.Y * NrmVec.Y
            Dim OfsMin As Double = EdgLst.Min(Function(E) OfsOf(E(0))), OfsMax As Double = EdgLst.Max(Function(E) OfsOf(E(0)))
            For LinIdx As Long = CLng(Math.Ceiling(OfsMin / PatternSpace)) To CLng(Math.Floor(OfsMax / PatternSpace))
                Dim LinOfs As Double = LinIdx * PatternSpace
                ' * Crossings along the line, paired inside-outside
                Dim CrsLst As New List(Of Double)
                For Each CurEdg As Point2d() In EdgLst
                    Dim BegOfs As Double = OfsOf(CurEdg(0)), EndOfs As Double = OfsOf(CurEdg(1))
                    If (BegOfs <= LinOfs) = (EndOfs <= LinOfs) Then Continue For
                    Dim CrsFac As Double = (LinOfs - BegOfs) / (EndOfs - BegOfs)
                    CrsLst.Add((CurEdg(0).X + (CurEdg(1).X - CurEdg(0).X) * CrsFac) * DirVec.X + (CurEdg(0).Y + (CurEdg(1).Y - CurEdg(0).Y) * CrsFac) * DirVec.Y)
                Next
                CrsLst.Sort()
                For CrsIdx As Integer = 0 To CrsLst.Count - 2 Step 2
                    If CrsLst(CrsIdx + 1) - CrsLst(CrsIdx) <= 1.0E-10 Then Continue For
                    Dim PntAt = Function(AlgDst As Double) New Point2d(NrmVec.X * LinOfs + DirVec.X * AlgDst, NrmVec.Y * LinOfs + DirVec.Y * AlgDst)
                    HatLns.Add(New Line2d(PntAt(CrsLst(CrsIdx)), PntAt(CrsLst(CrsIdx + 1))))
                Next
            Next
        End Sub

        ''' <summary>Evaluates the hatch and gives the number of its pattern lines.</summary>
        Public ReadOnly Property NumberOfHatchLines As Integer
            Get
                EvaluateHatch(False)
                Return HatLns.Count
            End Get
        End Property

        ''' <summary>A pattern line of the last evaluation, in the hatch's plane.</summary>
        Public Function GetHatchLineDataAt(index As Integer) As Line2d
            If HatLns Is Nothing Then EvaluateHatch(False)
            Return HatLns(index)
        End Function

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
