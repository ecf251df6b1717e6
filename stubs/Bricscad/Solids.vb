' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: regions, 3D solids, wipeouts, multilines and
' multiline styles), written for the TaltaZa project from its callers and general CAD knowledge.
' It is not BricsCAD's code. Solids and regions are plain holders: they keep the outline points
' they were made from (moved along by transformations), which give their extents; a solid writes
' the hull of its bottom and top outlines as an STL file.

Imports Teigha.Colors
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.StandIn

Namespace Teigha.DatabaseServices

    ''' <summary>A flat area bounded by a closed curve; holds the outline points of that curve.</summary>
    Public Class Region
        Inherits Entity

        Friend OutPts As New List(Of Point3d)
        Friend NrmVec As Vector3d = Vector3d.ZAxis

        ''' <summary>One region per closed curve of the collection (open curves make none).</summary>
        Public Shared Function CreateFromCurves(curveSegments As DBObjectCollection) As DBObjectCollection
            Dim RegCol As New DBObjectCollection
            For Each CrvObj As DBObject In curveSegments
                Dim CurCrv As Curve = TryCast(CrvObj, Curve)
                If CurCrv Is Nothing OrElse Not CurCrv.Closed Then Continue For
                Dim NewReg As New Region
                Dim CurCir As Circle = TryCast(CurCrv, Circle)
                If CurCir IsNot Nothing Then NewReg.NrmVec = CurCir.Normal
                ' * Outline sampled along the curve parameter
                For SmpIdx As Integer = 0 To 31
                    Dim ParVal As Double = CurCrv.StartParam + (CurCrv.EndParam - CurCrv.StartParam) * SmpIdx / 32
                    NewReg.OutPts.Add(CurCrv.GetPointAtParameter(ParVal))
                Next
                RegCol.Add(NewReg)
            Next
            Return RegCol
        End Function

        Public ReadOnly Property Normal As Vector3d
            Get
                Return NrmVec
            End Get
        End Property

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each OutPnt As Point3d In OutPts
                ExtVal.AddPoint(OutPnt)
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            OutPts = OutPts.Select(Function(P) Mat.Apply(P)).ToList()
            NrmVec = Mat.Apply(NrmVec).GetNormal()
        End Sub
    End Class

    ''' <summary>Options of a lofted solid (none are used).</summary>
    Public Class LoftOptions
    End Class

    ''' <summary>A 3D solid; holds the points of its bottom outline, then those of its top outline.</summary>
    Public Class Solid3d
        Inherits Entity

        Friend HulPts As New List(Of Point3d)

        ''' <summary>The region swept along its normal by height (taper ignored).</summary>
        Public Sub Extrude(region As Region, height As Double, taperAngle As Double)
            TouchMe()
            Dim SwpVec As Vector3d = region.NrmVec.MultiplyBy(height)
            HulPts = New List(Of Point3d)(region.OutPts)
            HulPts.AddRange(region.OutPts.Select(Function(P) P.Add(SwpVec)))
        End Sub

        ''' <summary>A solid lofted through closed sections (guides and path ignored): holds the vertices
        ''' (points at whole parameters) of the first section and then those of the last.</summary>
        Public Sub CreateLoftedSolid(crossSectionCurves As Entity(), guideCurves As Entity(), pathCurve As Entity, loftOptions As LoftOptions)
            TouchMe()
            Dim SecPts = Function(SecEnt As Entity) As List(Of Point3d)
                             Dim SecCrv As Curve = DirectCast(SecEnt, Curve)
                             Dim PntLst As New List(Of Point3d)
                             For ParVal As Double = SecCrv.StartParam To SecCrv.EndParam - 0.5
                                 PntLst.Add(SecCrv.GetPointAtParameter(ParVal))
                             Next
                             Return PntLst
                         End Function
            HulPts = SecPts(crossSectionCurves.First())
            HulPts.AddRange(SecPts(crossSectionCurves.Last()))
        End Sub

        ''' <summary>A frustum centred on the origin with its axis on Z: bottom radii xRadius and
        ''' yRadius, top X radius topXRadius (top Y radius in proportion).</summary>
        Public Sub CreateFrustum(height As Double, xRadius As Double, yRadius As Double, topXRadius As Double)
            TouchMe()
            HulPts = New List(Of Point3d)
            Dim TopYrd As Double = If(xRadius = 0, topXRadius, yRadius * topXRadius / xRadius)
            For SmpIdx As Integer = 0 To 31
                Dim AngVal As Double = 2 * Math.PI * SmpIdx / 32
                HulPts.Add(New Point3d(xRadius * Math.Cos(AngVal), yRadius * Math.Sin(AngVal), -height / 2))
            Next
            For SmpIdx As Integer = 0 To 31
                Dim AngVal As Double = 2 * Math.PI * SmpIdx / 32
                HulPts.Add(New Point3d(topXRadius * Math.Cos(AngVal), TopYrd * Math.Sin(AngVal), height / 2))
            Next
        End Sub

        ''' <summary>Writes the hull as an ASCII STL file (no binary one): each side quad as two triangles,
        ''' the bottom and top outlines as fans, turned to face outward; flat triangles are left out.</summary>
        Public Sub StlOut(fileName As String, asciiFormat As Boolean)
            Dim PntCnt As Integer = HulPts.Count \ 2
            Dim TriLst As New List(Of Point3d())
            Dim AddTri = Sub(PntA As Point3d, PntB As Point3d, PntC As Point3d) TriLst.Add({PntA, PntB, PntC})
            For PntIdx As Integer = 0 To PntCnt - 1
                Dim NxtIdx As Integer = (PntIdx + 1) Mod PntCnt
                AddTri(HulPts(PntIdx), HulPts(NxtIdx), HulPts(PntCnt + NxtIdx))
                AddTri(HulPts(PntIdx), HulPts(PntCnt + NxtIdx), HulPts(PntCnt + PntIdx))
            Next
            For PntIdx As Integer = 1 To PntCnt - 2
                AddTri(HulPts(0), HulPts(PntIdx + 1), HulPts(PntIdx))
                AddTri(HulPts(PntCnt), HulPts(PntCnt + PntIdx), HulPts(PntCnt + PntIdx + 1))
            Next
            ' * Outward when the bottom runs counter-clockwise seen from the top
            Dim VolSum As Double = TriLst.Sum(Function(T) (T(0) - Point3d.Origin).DotProduct((T(1) - Point3d.Origin).CrossProduct(T(2) - Point3d.Origin)))
            If VolSum < 0 Then TriLst = TriLst.Select(Function(T) New Point3d() {T(0), T(2), T(1)}).ToList()
            TriLst = TriLst.Where(Function(T) (T(1) - T(0)).CrossProduct(T(2) - T(0)).Length > 1.0E-12).ToList()
            Dim InvCul As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            If asciiFormat Then
                Using StlWtr As New System.IO.StreamWriter(fileName)
                    StlWtr.WriteLine("solid Solid3d")
                    For Each CurTri As Point3d() In TriLst
                        Dim NrmVec As Vector3d = (CurTri(1) - CurTri(0)).CrossProduct(CurTri(2) - CurTri(0)).GetNormal()
                        StlWtr.WriteLine(String.Format(InvCul, "  facet normal {0:E} {1:E} {2:E}", NrmVec.X, NrmVec.Y, NrmVec.Z))
                        StlWtr.WriteLine("    outer loop")
                        For Each CurPnt As Point3d In CurTri
                            StlWtr.WriteLine(String.Format(InvCul, "      vertex {0:R} {1:R} {2:R}", CurPnt.X, CurPnt.Y, CurPnt.Z))
                        Next
                        StlWtr.WriteLine("    endloop")
                        StlWtr.WriteLine("  endfacet")
                    Next
                    StlWtr.WriteLine("endsolid Solid3d")
                End Using
            End If
        End Sub

        ''' <summary>Cuts the solid where a surface passes through it: each side from a bottom outline point to
        ''' its top outline point is cut at the surface (vertically below or above the bottom point). The solid
        ''' keeps the part above the surface; the part below is returned when negativeHalfToo (Nothing when the
        ''' surface misses the solid, which then stays as it was).</summary>
        Public Function Slice(surface As Surface, negativeHalfToo As Boolean) As Solid3d
            Dim PntCnt As Integer = HulPts.Count \ 2
            Dim CutPts As New List(Of Point3d)
            For PntIdx As Integer = 0 To PntCnt - 1
                Dim BotPnt As Point3d = HulPts(PntIdx), TopPnt As Point3d = HulPts(PntCnt + PntIdx)
                Dim SurElv As Double = surface.ElevationAt(BotPnt)
                Dim CutFac As Double = If(Double.IsNaN(SurElv) OrElse TopPnt.Z = BotPnt.Z, 1.0, Math.Min(1.0, Math.Max(0.0, (SurElv - BotPnt.Z) / (TopPnt.Z - BotPnt.Z))))
                CutPts.Add(BotPnt + (TopPnt - BotPnt) * CutFac)
            Next
            If CutPts.Select(Function(P, I) P.IsEqualTo(HulPts(I))).All(Function(B) B) OrElse CutPts.Select(Function(P, I) P.IsEqualTo(HulPts(PntCnt + I))).All(Function(B) B) Then Return Nothing
            TouchMe()
            Dim LowSol As New Solid3d
            LowSol.HulPts = HulPts.Take(PntCnt).Concat(CutPts).ToList()
            HulPts = CutPts.Concat(HulPts.Skip(PntCnt)).ToList()
            Return If(negativeHalfToo, LowSol, Nothing)
        End Function

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each HulPnt As Point3d In HulPts
                ExtVal.AddPoint(HulPnt)
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            HulPts = HulPts.Select(Function(P) Mat.Apply(P)).ToList()
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            For Each HulPnt As Point3d In HulPts
                Wtr.Add("v", HulPnt)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "v" Then HulPts.Add(PropWriter.ToPoint(Val)) : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

    ''' <summary>A wipeout: a closed boundary in a plane (the stand-in masks nothing).</summary>
    Public Class Wipeout
        Inherits Entity

        Friend BndPts As New List(Of Point3d)

        ''' <summary>Boundary from plan points (the last point repeats the first).</summary>
        Public Sub SetFrom(points As Point2dCollection, normal As Vector3d)
            TouchMe()
            BndPts = points.Select(Function(P) New Point3d(P.X, P.Y, 0)).ToList()
        End Sub

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each BndPnt As Point3d In BndPts
                ExtVal.AddPoint(BndPnt)
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            BndPts = BndPts.Select(Function(P) Mat.Apply(P)).ToList()
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            For Each BndPnt As Point3d In BndPts
                Wtr.Add("v", BndPnt)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "v" Then BndPts.Add(PropWriter.ToPoint(Val)) : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

    Public Enum MlineJustification
        Top = 0
        Zero = 1
        Bottom = 2
    End Enum

    ''' <summary>A multiline: vertices drawn with the elements of its style, offsets times Scale.</summary>
    Public Class Mline
        Inherits Entity

        Friend VtxLst As New List(Of Point3d)
        Friend StyIdn As ObjectId
        Friend SclVal As Double = 1.0
        Friend NrmVec As Vector3d = Vector3d.ZAxis
        Friend JusVal As MlineJustification = MlineJustification.Top
        Friend CloFlg As Boolean

        Public Property Style As ObjectId
            Get
                Return StyIdn
            End Get
            Set(value As ObjectId)
                TouchMe()
                StyIdn = value
            End Set
        End Property

        Public Property Scale As Double
            Get
                Return SclVal
            End Get
            Set(value As Double)
                TouchMe()
                SclVal = value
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

        Public Property Justification As MlineJustification
            Get
                Return JusVal
            End Get
            Set(value As MlineJustification)
                TouchMe()
                JusVal = value
            End Set
        End Property

        Public Property IsClosed As Boolean
            Get
                Return CloFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                CloFlg = value
            End Set
        End Property

        Public Sub AppendSegment(newIndexPoint As Point3d)
            TouchMe()
            VtxLst.Add(newIndexPoint)
        End Sub

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return VtxLst.Count
            End Get
        End Property

        Public Function VertexAt(index As Integer) As Point3d
            If index < 0 OrElse index >= VtxLst.Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
            Return VtxLst(index)
        End Function

        Public Sub MoveVertexAt(index As Integer, newPosition As Point3d)
            If index < 0 OrElse index >= VtxLst.Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
            TouchMe()
            VtxLst(index) = newPosition
        End Sub

        ''' <summary>The vertices, widened in plan by Scale on every side (unit element offsets).</summary>
        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each VtxPnt As Point3d In VtxLst
                ExtVal.AddPoint(New Point3d(VtxPnt.X - SclVal, VtxPnt.Y - SclVal, VtxPnt.Z))
                ExtVal.AddPoint(New Point3d(VtxPnt.X + SclVal, VtxPnt.Y + SclVal, VtxPnt.Z))
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            VtxLst = VtxLst.Select(Function(P) Mat.Apply(P)).ToList()
            NrmVec = Mat.Apply(NrmVec).GetNormal()
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("scale", SclVal)
            For Each VtxPnt As Point3d In VtxLst
                Wtr.Add("vertex", VtxPnt)
            Next
            If CloFlg Then Wtr.Add("closed", "1")
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "scale" : SclVal = PropWriter.ToDouble(Val)
                Case "vertex" : VtxLst.Add(PropWriter.ToPoint(Val))
                Case "closed" : CloFlg = (Val = "1")
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>One line of a multiline style: offset from the axis, colour, linetype.</summary>
    Public Class MlineStyleElement
        Inherits RXObject

        Public Sub New(offset As Double, color As Color, linetype As ObjectId)
            Me.Offset = offset
            Me.Color = color
            Me.LinetypeId = linetype
        End Sub

        Public Property Offset As Double
        Public Property Color As Color
        Public Property LinetypeId As ObjectId
    End Class

    ''' <summary>The elements of a multiline style.</summary>
    Public Class MlineStyleElementCollection
        Inherits RXObject
        Implements IEnumerable(Of MlineStyleElement)

        Private ReadOnly ElmLst As New List(Of MlineStyleElement)

        ''' <summary>Adds the element; checkIfReferenced is accepted and has no effect here.</summary>
        Public Function Add(element As MlineStyleElement, checkIfReferenced As Boolean) As Integer
            ElmLst.Add(element)
            Return ElmLst.Count - 1
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return ElmLst.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of MlineStyleElement) Implements IEnumerable(Of MlineStyleElement).GetEnumerator
            Return ElmLst.GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ElmLst.GetEnumerator()
        End Function
    End Class

    ''' <summary>A multiline style (kept in the ACAD_MLINESTYLE dictionary).</summary>
    Public Class MlineStyle
        Inherits DBObject

        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property StartAngle As Double = Math.PI / 2
        Public Property EndAngle As Double = Math.PI / 2
        Public Property StartInnerArcs As Boolean
        Public Property EndInnerArcs As Boolean
        Public Property StartSquareCap As Boolean
        Public Property EndSquareCap As Boolean
        Public Property StartRoundCap As Boolean
        Public Property EndRoundCap As Boolean
        Public Property Filled As Boolean
        Public ReadOnly Property Elements As New MlineStyleElementCollection

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            Wtr.Add("name", Name)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "name" Then Name = Val : Return True
            Return False
        End Function
    End Class

    ''' <summary>A 2D solid: a filled face of three or four corners (the fourth equals the third for a triangle).</summary>
    Public Class Solid
        Inherits Entity

        Friend CrnLst As New List(Of Point3d) From {Point3d.Origin, Point3d.Origin, Point3d.Origin, Point3d.Origin}

        Public Function GetPointAt(index As Short) As Point3d
            Return CrnLst(index)
        End Function

        Public Sub SetPointAt(index As Short, point As Point3d)
            TouchMe()
            CrnLst(index) = point
        End Sub

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each PntVal As Point3d In CrnLst
                ExtVal.AddPoint(PntVal)
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            CrnLst = CrnLst.Select(Function(P) Mat.Apply(P)).ToList()
        End Sub
    End Class

    ''' <summary>Kind of a polygon mesh surface.</summary>
    Public Enum PolyMeshType
        SimpleMesh = 0
        QuadSurfaceMesh = 5
        CubicSurfaceMesh = 6
        BezierSurfaceMesh = 8
    End Enum

    ''' <summary>Base of the meshes made of vertex sub-objects (For Each gives the vertex ids).</summary>
    Public MustInherit Class VertexMesh
        Inherits Entity
        Implements IEnumerable(Of ObjectId)

        Friend VtxIds As New List(Of ObjectId)
        Friend PndVtx As New List(Of Vertex)

        Friend Function Vertices() As List(Of Vertex)
            If Dbs Is Nothing Then Return PndVtx
            Return VtxIds.Where(Function(V) V.IsValid AndAlso Not V.IsErased).Select(Function(V) CType(Dbs.ObjTbl(V.Hnd), Vertex)).ToList()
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

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each VtxVal As Vertex In Vertices()
                ExtVal.AddPoint(VtxVal.PosPnt)
            Next
            Return ExtVal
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
    End Class

    ''' <summary>A vertex of a polyface mesh.</summary>
    Public Class PolyFaceMeshVertex
        Inherits Vertex

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d)
            PosPnt = position
        End Sub
    End Class

    ''' <summary>A polyface mesh; holds its vertices (the face records are not kept).</summary>
    Public Class PolyFaceMesh
        Inherits VertexMesh

        Public Function AppendVertex(vertexToAppend As PolyFaceMeshVertex) As ObjectId
            Return AddVertex(vertexToAppend)
        End Function
    End Class

    ''' <summary>A vertex of a polygon mesh.</summary>
    Public Class PolygonMeshVertex
        Inherits Vertex

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d)
            PosPnt = position
        End Sub
    End Class

    ''' <summary>A polygon mesh of M by N vertices.</summary>
    Public Class PolygonMesh
        Inherits VertexMesh

        Public Property PolyMeshType As PolyMeshType = PolyMeshType.SimpleMesh

        Public Function AppendVertex(vertexToAppend As PolygonMeshVertex) As ObjectId
            Return AddVertex(vertexToAppend)
        End Function
    End Class

    ''' <summary>A subdivision mesh; holds its vertex points and its face list.</summary>
    Public Class SubDMesh
        Inherits Entity

        Friend VtxLst As New List(Of Point3d)
        ''' <summary>Per face its number of vertices, then that many vertex indices.</summary>
        Friend FacLst As New List(Of Integer)

        ''' <summary>A copy of the face list: per face a count, then that many vertex indices.</summary>
        Public ReadOnly Property FaceArray As Int32Collection
            Get
                Dim FacCol As New Int32Collection
                FacCol.AddRange(FacLst)
                Return FacCol
            End Get
        End Property

        ''' <summary>Sets the vertices and the face list (per face a count, then that many vertex indices).</summary>
        Public Sub SetSubDMesh(vertexArray As Point3dCollection, indexArray As Int32Collection, smoothLevel As Integer)
            TouchMe()
            VtxLst = vertexArray.Cast(Of Point3d).ToList()
            FacLst = indexArray.Cast(Of Integer).ToList()
            Me.SmoothLevel = smoothLevel
        End Sub

        Public Property SmoothLevel As Integer

        ''' <summary>A surface made of the mesh faces (not smoothed), each face as a fan of triangles.</summary>
        Public Function ConvertToSurface(bConvertAsSmooth As Boolean, optimize As Boolean) As Surface
            Dim NewSur As New Surface
            Dim ArrIdx As Integer = 0
            While ArrIdx < FacLst.Count
                Dim CrnCnt As Integer = FacLst(ArrIdx)
                For CrnIdx As Integer = 2 To CrnCnt - 1
                    NewSur.TriLst.Add({VtxLst(FacLst(ArrIdx + 1)), VtxLst(FacLst(ArrIdx + CrnIdx)), VtxLst(FacLst(ArrIdx + CrnIdx + 1))})
                Next
                ArrIdx += CrnCnt + 1
            End While
            Return NewSur
        End Function

        ''' <summary>A copy of the vertex points: changing it leaves the mesh as it is.</summary>
        Public ReadOnly Property Vertices As Point3dCollection
            Get
                Return New Point3dCollection(VtxLst.ToArray())
            End Get
        End Property

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each PntVal As Point3d In VtxLst
                ExtVal.AddPoint(PntVal)
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            VtxLst = VtxLst.Select(Function(P) Mat.Apply(P)).ToList()
        End Sub
    End Class

    ''' <summary>A surface entity; holds the triangles it was made of (see SubDMesh.ConvertToSurface).</summary>
    Public Class Surface
        Inherits Entity

        Friend TriLst As New List(Of Point3d())

        ''' <summary>Elevation of the triangle under a point in plan, NaN off the surface (stand-in helper for Slice).</summary>
        Friend Function ElevationAt(ChkPnt As Point3d) As Double
            For Each CurTri As Point3d() In TriLst
                Dim DetVal As Double = (CurTri(1).X - CurTri(0).X) * (CurTri(2).Y - CurTri(0).Y) - (CurTri(2).X - CurTri(0).X) * (CurTri(1).Y - CurTri(0).Y)
                If DetVal = 0 Then Continue For
                Dim WgtOne As Double = ((ChkPnt.X - CurTri(0).X) * (CurTri(2).Y - CurTri(0).Y) - (CurTri(2).X - CurTri(0).X) * (ChkPnt.Y - CurTri(0).Y)) / DetVal
                Dim WgtTwo As Double = ((CurTri(1).X - CurTri(0).X) * (ChkPnt.Y - CurTri(0).Y) - (ChkPnt.X - CurTri(0).X) * (CurTri(1).Y - CurTri(0).Y)) / DetVal
                If WgtOne < -0.000000001 OrElse WgtTwo < -0.000000001 OrElse WgtOne + WgtTwo > 1.000000001 Then Continue For
                Return CurTri(0).Z + WgtOne * (CurTri(1).Z - CurTri(0).Z) + WgtTwo * (CurTri(2).Z - CurTri(0).Z)
            Next
            Return Double.NaN
        End Function

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each CurTri As Point3d() In TriLst
                For Each CrnPnt As Point3d In CurTri
                    ExtVal.AddPoint(CrnPnt)
                Next
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            TriLst = TriLst.Select(Function(T) T.Select(Function(P) Mat.Apply(P)).ToArray()).ToList()
        End Sub
    End Class

End Namespace
