' Reads the defining points of a CAD entity into a flat list, and writes an edited list back onto
' the same entity. A caller can then transform any supported entity by moving points instead of
' handling each type itself. GetPoints and SetPoints both dispatch on the runtime class name
' behind the ObjectId. A caller is expected to pass SetPoints a list with the layout and count
' that GetPoints returned for that entity, for example center, start and end for an arc. Some
' points only carry a size, such as a circle's radius point or a text's height point, and
' SetPoints turns them back into a radius or height by measuring distance. The optional AvgScl
' scales properties that points alone do not express, such as block, text and image size or
' polyline width.
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime

Public Module SupExtTransform
    ''' <summary>
    ''' Returns the supported kinds as one comma-separated string of DXF type names such as
    ''' LWPOLYLINE; these are not the AcDb class names matched in GetPoints and SetPoints.
    ''' </summary>
    Public Function ValidTypes() As String
        Return "3DFACE,3DPOLYLINE,ARC,CIRCLE,ELLIPSE,IMAGE,INSERT,LINE,LWPOLYLINE,MLINE,MTEXT,POINT,POLYLINE,SOLID,SPLINE,TEXT"
    End Function
    ''' <summary>
    ''' Opens the entity read-only and collects its defining points in a fixed order for each class;
    ''' the list starts empty and is returned as is when no branch adds to it.
    ''' </summary>
    Public Function GetPoints(ByVal ChkOid As ObjectId) As List(Of Point3d)
        Dim RtnLst As New List(Of Point3d)

        ' ObjectClass.Name is the runtime class name, so the dispatch works from the id before the
        ' object is opened; a derived class with its own name does not match its base's case.
        Select Case ChkOid.ObjectClass.Name
            ' DimLinePoint, XLine1Point and XLine2Point fill indices 0, 1 and 2, which SetPoints
            ' reads back in the same order.
            Case "AcDbAlignedDimension"
                Using ChkEnt As AlignedDimension = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.DimLinePoint)
                    RtnLst.Add(ChkEnt.XLine1Point)
                    RtnLst.Add(ChkEnt.XLine2Point)
                End Using
            ' Center first, then start and end points; SetPoints rebuilds both angles and the
            ' radius from these three.
            Case "AcDbArc"
                Using ChkEnt As Arc = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.Center)
                    RtnLst.Add(ChkEnt.StartPoint)
                    RtnLst.Add(ChkEnt.EndPoint)
                End Using
            ' Only the insertion point is taken; block size is handled by the AvgScl argument of
            ' SetPoints, not by a point.
            Case "AcDbBlockReference"
                Using ChkEnt As BlockReference = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.Position)
                End Using
            Case "AcDbCircle"
                Using ChkEnt As Circle = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.Center)
                    ' PntPolar is given the center, 45 and Radius; SetPoints later sets the radius
                    ' to the distance from the center to this point, so if the transformed points
                    ' end up 10 apart the radius becomes 10.
                    RtnLst.Add(ExtMath.PntPolar(ChkEnt.Center, 45, ChkEnt.Radius, Double.MinValue)) 'add radius point
                End Using
            Case "AcDbEllipse"
            Case "AcDbFace"
                Using ChkEnt As Face = ChkOid.GetObject(OpenMode.ForRead)
                    ' Always four vertices, indices 0 to 3, so SetPoints needs at least four
                    ' points for a Face.
                    For ChkPt As Integer = 0 To 3
                        RtnLst.Add(ChkEnt.GetVertexAt(ChkPt))
                    Next
                End Using
            Case "AcDbGeoPositionMarker"
                Using ChkEnt As GeoPositionMarker = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.GeoPosition)
                End Using
            Case "AcDbHatch"
                Using ChkEnt As Hatch = ChkOid.GetObject(OpenMode.ForRead)
                    Dim ChkP1 As Plane = ChkEnt.GetPlane

                    'prelim Hatch outline
                    For ChkLoop As Integer = 0 To ChkEnt.NumberOfLoops - 1
                        Dim ChkObjLp As HatchLoop = ChkEnt.GetLoopAt(ChkLoop)
                        ' Only polyline loops add points, each vertex lifted to 3D with the hatch
                        ' Elevation as Z; the point count is the sum of the polyline loop vertex
                        ' counts, taken loop by loop.
                        If ChkObjLp.IsPolyline Then
                            'classic polyline boundary
                            For Each ChkVrtx As BulgeVertex In ChkObjLp.Polyline
                                RtnLst.Add(New Point3d(ChkVrtx.Vertex.X, ChkVrtx.Vertex.Y, ChkEnt.Elevation))
                            Next
                        Else
                            For Each ChkCrvEnt As Curve2d In ChkObjLp.Curves
                                If TypeOf ChkCrvEnt Is LineSegment2d Then
                                    Dim ChkLineSeg2d As Integer = 0
                                ElseIf TypeOf ChkCrvEnt Is CircularArc2d Then
                                    Dim ChkCircArc As Integer = 0
                                ElseIf TypeOf ChkCrvEnt Is EllipticalArc2d Then
                                    Dim ChkEllArc As Integer = 0
                                ElseIf TypeOf ChkCrvEnt Is NurbCurve2d Then
                                    Dim ChkNurbCrv As Integer = 0
                                End If
                            Next
                            'non polyline boundary
                        End If
                    Next
                End Using
            Case "AcDbMLeader"
                Using ChkEnt As MLeader = ChkOid.GetObject(OpenMode.ForRead)
                    ' Guards against an MLeader without leaders; then one point from GetVertex(0,
                    ' 0) is taken, which SetPoints writes back through SetFirstVertex(0, …).
                    If ChkEnt.GetLeaderIndexes().Count > 0 Then
                        RtnLst.Add(ChkEnt.GetVertex(0, 0))
                    End If
                End Using
            Case "AcDbMline"
                Using ChkEnt As Mline = ChkOid.GetObject(OpenMode.ForRead)
                    ' Vertices in index order, matching the MoveVertexAt indices used in
                    ' SetPoints.
                    For ChkVrtx As Integer = 0 To ChkEnt.NumberOfVertices - 1
                        RtnLst.Add(ChkEnt.VertexAt(ChkVrtx))
                    Next
                End Using
            Case "AcDbMPolygon"
                Using ChkEnt As MPolygon = ChkOid.GetObject(OpenMode.ForRead)
                    For ChkLp As Integer = 0 To ChkEnt.NumMPolygonLoops - 1

                        ' Each loop vertex is shifted by OffsetVector and made 3D, e.g. offset
                        ' (2,3) and stored vertex (1,1) give (3,4); SetPoints subtracts the offset
                        ' again.
                        For Each ChkPnt As BulgeVertex In ChkEnt.GetMPolygonLoopAt(ChkLp)
                            RtnLst.Add(SupExtPoint2d.To3D(ChkPnt.Vertex.Add(ChkEnt.OffsetVector)))
                        Next
                    Next
                End Using
            Case "AcDbMText"
                Using ChkEnt As MText = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.Location)
                End Using
            Case "AcDbLine"
                Using ChkEnt As Line = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.StartPoint)
                    RtnLst.Add(ChkEnt.EndPoint)
                End Using
            Case "AcDbPdfReference"
                Using ChkEnt As PdfReference = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.Position)
                End Using
            Case "AcDbPoint"
                Using ChkEnt As DBPoint = ChkOid.GetObject(OpenMode.ForRead)
                    RtnLst.Add(ChkEnt.Position)
                End Using
            Case "AcDbPolyFaceMesh"
                Using ChkEnt As PolyFaceMesh = ChkOid.GetObject(OpenMode.ForRead)
                    ' Enumerating the mesh can yield objects other than PolyFaceMeshVertex; the
                    ' type check keeps only vertices, in enumeration order.
                    For Each ChkVrtxOid As ObjectId In ChkEnt
                        Dim ChkObj As DBObject = ChkVrtxOid.GetObject(OpenMode.ForRead)
                        If TypeOf ChkObj Is PolyFaceMeshVertex Then
                            Using ChkVrtx As PolyFaceMeshVertex = ChkObj
                                RtnLst.Add(ChkVrtx.Position)
                            End Using
                        End If
                    Next
                End Using
            Case "AcDbPolygonMesh"
                Using ChkEnt As PolygonMesh = ChkOid.GetObject(OpenMode.ForRead)
                    ' Only simple meshes contribute points; other mesh types leave the list empty.
                    If ChkEnt.PolyMeshType = PolyMeshType.SimpleMesh Then
                        For Each ChkVrtxOid As ObjectId In ChkEnt
                            Dim ChkObj As Entity = ChkVrtxOid.GetObject(OpenMode.ForRead)
                            If TypeOf ChkObj Is PolygonMeshVertex Then
                                Dim ChkVrtx As PolygonMeshVertex = ChkObj
                                RtnLst.Add(ChkVrtx.Position)
                            End If
                        Next
                    End If
                End Using
            Case "AcDbPolyline"
                Using ChkEnt As Polyline = ChkOid.GetObject(OpenMode.ForRead)
                    ' GetPoint3dAt carries the elevation as Z; SetPoints writes only X and Y per
                    ' vertex and takes the first point's Z as the new elevation.
                    For ChkVrtx As Integer = 0 To ChkEnt.NumberOfVertices - 1
                        RtnLst.Add(ChkEnt.GetPoint3dAt(ChkVrtx))
                    Next
                End Using
            Case "AcDb2dPolyline"
                Using ChkEnt As Polyline2d = ChkOid.GetObject(OpenMode.ForRead)
                    For Each ChkVrtxOid As ObjectId In ChkEnt
                        ' Erased vertex ids are skipped here and in SetPoints, so both sides count
                        ' the same live vertices.
                        If Not ChkVrtxOid.IsErased Then
                            Using ChkVrtx As Vertex2d = ChkVrtxOid.GetObject(OpenMode.ForRead)
                                RtnLst.Add(ChkVrtx.Position)
                            End Using
                        End If
                    Next
                End Using
            Case "AcDb3dPolyline"
                Using ChkEnt As Polyline3d = ChkOid.GetObject(OpenMode.ForRead)
                    For Each ChkVrtxOid As ObjectId In ChkEnt
                        If Not ChkVrtxOid.IsErased Then
                            Using ChkVrtx As PolylineVertex3d = ChkVrtxOid.GetObject(OpenMode.ForRead)
                                RtnLst.Add(ChkVrtx.Position)
                            End Using
                        End If
                    Next
                End Using
            Case "AcDbRasterImage"
                Using ChkEnt As RasterImage = ChkOid.GetObject(OpenMode.ForRead)
                    ' The whole list is replaced by SupExtRasterRef.Corners; SetPoints reads
                    ' indices 0, 1 and 3 from it, so at least four points are expected.
                    RtnLst = SupExtRasterRef.Corners(ChkEnt)
                End Using
            Case "AcDbSolid"
                Using ChkEnt As Solid = ChkOid.GetObject(OpenMode.ForRead)
                    For ChkPt As Integer = 0 To 3
                        RtnLst.Add(ChkEnt.GetPointAt(ChkPt))
                    Next
                End Using
            Case "AcDbSubDMesh"
                Using ChkEnt As SubDMesh = ChkOid.GetObject(OpenMode.ForRead)
                    ' Subdivision mesh vertices are copied in stored order; SetPoints writes them
                    ' back by the same index.
                    RtnLst.AddRange(SupExtPntCollection.ToList3D(ChkEnt.Vertices))
                End Using
            Case "AcDbSpline"
                Using ChkEnt As Spline = ChkOid.GetObject(OpenMode.ForRead)
                    ' Control points take priority, and fit points are used only when there are
                    ' none; SetPoints makes the same choice, so it fills whichever set was read
                    ' here.
                    If ChkEnt.NumControlPoints > 0 Then
                        For ChkPnt As Integer = 0 To ChkEnt.NumControlPoints - 1
                            RtnLst.Add(ChkEnt.GetControlPointAt(ChkPnt))
                        Next
                    Else
                        If ChkEnt.NumFitPoints > 0 Then
                            For ChkPnt As Integer = 0 To ChkEnt.NumFitPoints - 1
                                RtnLst.Add(ChkEnt.GetFitPointAt(ChkPnt))
                            Next
                        End If
                    End If
                End Using
            Case "AcDbText"
                Using ChkEnt As DBText = ChkOid.GetObject(OpenMode.ForRead)
                    ' Position is index 0, AlignmentPoint index 1, and index 2 is a point derived
                    ' from Position and Height.
                    RtnLst.Add(ChkEnt.Position)
                    RtnLst.Add(ChkEnt.AlignmentPoint)
                    ' PntPolar is given Position, 0 and Height; SetPoints sets Height to the
                    ' distance from index 0 to this point, so a uniformly scaled list rescales the
                    ' text.
                    RtnLst.Add(ExtMath.PntPolar(RtnLst(0), 0, ChkEnt.Height, Double.MinValue)) '4 size
                End Using
            ' Any other class returns the empty list.
            Case Else
                Dim ChkCnt As Integer = 0
        End Select
        Return RtnLst
    End Function
    ''' <summary>
    ''' Opens the entity for write and applies PntLst by the index layout of the matching GetPoints
    ''' branch; a list shorter than the indexes a branch uses throws from the List indexer. RtnBool
    ''' starts False and is set True only by branches that assign it, and unmatched classes return
    ''' False.
    ''' </summary>
    Public Function SetPoints(ByVal ChkOid As ObjectId, ByVal PntLst As List(Of Point3d), Optional ByVal AvgScl As Double = 1) As Boolean
        Dim RtnBool As Boolean = False
        Select Case ChkOid.ObjectClass.Name
            ' Indices 0 to 2 go to DimLinePoint, XLine1Point and XLine2Point.
            Case "AcDbAlignedDimension"
                Using ChkEnt As AlignedDimension = ChkOid.GetObject(OpenMode.ForWrite)
                    ChkEnt.DimLinePoint = PntLst(0)
                    ChkEnt.XLine1Point = PntLst(1)
                    ChkEnt.XLine2Point = PntLst(2)
                End Using
                RtnBool = True
            Case "AcDbArc"
                Using ChkEnt As Arc = ChkOid.GetObject(OpenMode.ForWrite)
                    ChkEnt.Center = PntLst(0)
                    ' Angles come from ExtMath.AngleMath of the center and each end point; the
                    ' radius is the mean of the two center distances, so distances 10 and 12 give
                    ' 11 and both ends sit on that circle.
                    ChkEnt.StartAngle = ExtMath.AngleMath(PntLst(0), PntLst(1))
                    ChkEnt.EndAngle = ExtMath.AngleMath(PntLst(0), PntLst(2))
                    ChkEnt.Radius = (ExtMath.Distance(PntLst(0), PntLst(1), False) + ExtMath.Distance(PntLst(0), PntLst(2), False)) / 2
                End Using
                RtnBool = True
            Case "AcDbBlockReference"
                Using ChkEnt As BlockReference = ChkOid.GetObject(OpenMode.ForWrite)
                    ' The move comes first and the scale is about the new position PntLst(0), so
                    ' the insertion point stays at PntLst(0) while AvgScl resizes the block; e.g.
                    ' position (5,5), target (10,0) and AvgScl 2 give a shift of (5,-5), then a
                    ' doubling about (10,0).
                    Dim ChkV3d As Vector3d = ChkEnt.Position.GetVectorTo(PntLst(0))
                    ChkEnt.TransformBy(Matrix3d.Displacement(ChkV3d))
                    ChkEnt.TransformBy(Matrix3d.Scaling(AvgScl, PntLst(0)))
                End Using
                RtnBool = True
            Case "AcDbCircle"
                Using ChkEnt As Circle = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Center is assigned first, so the radius is measured from the new center
                    ' PntLst(0) to PntLst(1).
                    ChkEnt.Center = PntLst(0)
                    ChkEnt.Radius = ExtMath.Distance(ChkEnt.Center, PntLst(1), False)
                End Using
                RtnBool = True
            Case "AcDbEllipse"
            Case "AcDbFace"
                Using ChkEnt As Face = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Indices 0 to 3 become the four vertices.
                    For ChkPt As Integer = 0 To 3
                        ChkEnt.SetVertexAt(ChkPt, PntLst(ChkPt))
                    Next
                End Using
                RtnBool = True
            Case "AcDbHatch"
                ' ChkPnt is a running index across all loops, so points are consumed loop after
                ' loop in the order GetPoints emitted them.
                Dim ChkPnt As Integer = 0
                Using ChkEnt As Hatch = ChkOid.GetObject(OpenMode.ForWrite)
                    For ChkLoop As Integer = 0 To ChkEnt.NumberOfLoops - 1
                        Dim ChkObjLp As HatchLoop = ChkEnt.GetLoopAt(ChkLoop)
                        Dim ChkLpType As HatchLoopTypes = ChkEnt.LoopTypeAt(ChkLoop)
                        If CBool(ChkEnt.LoopTypeAt(ChkLoop) And -1) Then
                            'classic polyline boundary
                            For ChkVrtx As Integer = 0 To ChkObjLp.Polyline.Count - 1
                                ' Only X and Y of each point are used; Z is dropped for hatch
                                ' boundaries.
                                Dim ChkV2d As New Point2d(PntLst(ChkPnt).X, PntLst(ChkPnt).Y)
                                ChkObjLp.Polyline(ChkVrtx).Vertex = ChkV2d
                                ChkPnt += 1
                            Next
                            ' The edited loop is removed and inserted back at the same index,
                            ' which writes the changed vertices into the hatch.
                            ChkEnt.RemoveLoopAt(ChkLoop)
                            ChkEnt.InsertLoopAt(ChkLoop, ChkObjLp)
                        Else
                            'non polyline
                            For Each ChkCrvEnt As Curve2d In ChkObjLp.Curves
                                If TypeOf ChkCrvEnt Is LineSegment2d Then
                                    Dim ChkLineSeg2d As Integer = 0
                                ElseIf TypeOf ChkCrvEnt Is CircularArc2d Then
                                    Dim ChkCircArc As Integer = 0
                                ElseIf TypeOf ChkCrvEnt Is EllipticalArc2d Then
                                    Dim ChkEllArc As Integer = 0
                                ElseIf TypeOf ChkCrvEnt Is NurbCurve2d Then
                                    Dim ChkNurbCrv As Integer = 0
                                End If
                            Next
                        End If
                    Next
                    ' EvaluateHatch(True) recomputes the fill from the new boundaries after every
                    ' loop has been replaced.
                    ChkEnt.EvaluateHatch(True)
                    ChkEnt.Visible = False
                    ChkEnt.Visible = True
                End Using
            Case "AcDbLine"
                Using ChkEnt As Line = ChkOid.GetObject(OpenMode.ForWrite)
                    ChkEnt.StartPoint = PntLst(0)
                    ChkEnt.EndPoint = PntLst(1)
                End Using
                RtnBool = True
            Case "AcDbGeoPositionMarker"
                Dim ChkEnt As GeoPositionMarker = ChkOid.GetObject(OpenMode.ForWrite)
                ' Only X and Y are shifted and the Z delta is 0, so the marker keeps its
                ' elevation; scaling then uses AvgScl about the moved GeoPosition.
                Dim ChkV3d As New Vector3d(PntLst(0).X - ChkEnt.GeoPosition.X, PntLst(0).Y - ChkEnt.GeoPosition.Y, 0)
                ChkEnt.TransformBy(Matrix3d.Displacement(ChkV3d))
                ChkEnt.TransformBy(Matrix3d.Scaling(AvgScl, ChkEnt.GeoPosition))
                RtnBool = True
            Case "AcDbMLeader"
                Using ChkEnt As MLeader = ChkOid.GetObject(OpenMode.ForWrite)
                    ' With an empty list nothing is written.
                    If PntLst.Count > 0 Then ChkEnt.SetFirstVertex(0, PntLst(0))
                End Using
            Case "AcDbMline"
                Using ChkEnt As Mline = ChkOid.GetObject(OpenMode.ForWrite)
                    For ChkVrtx As Integer = 0 To ChkEnt.NumberOfVertices - 1
                        ' Each existing vertex is moved by index, so PntLst must hold at least
                        ' NumberOfVertices points; SupExtEntity.Update is then called on the
                        ' entity.
                        ChkEnt.MoveVertexAt(ChkVrtx, PntLst(ChkVrtx))
                    Next
                    SupExtEntity.Update(ChkEnt)
                End Using
                RtnBool = True
            Case "AcDbMPolygon"
                Dim ChkCount As Integer = 0
                Dim ChkLst As New List(Of BulgeVertexCollection)
                Using ChkEnt As MPolygon = ChkOid.GetObject(OpenMode.ForWrite)
                    ' The edit runs only when the list length equals SumExtMPolygon.VertexCount
                    ' for the entity; on a mismatch the MPolygon is left unchanged.
                    If SumExtMPolygon.VertexCount(ChkEnt) = PntLst.Count Then
                        For ChkLp As Integer = 0 To ChkEnt.NumMPolygonLoops - 1
                            Dim ChkBgLst As BulgeVertexCollection = ChkEnt.GetMPolygonLoopAt(ChkLp)
                            For ChkVrtx As Integer = 0 To ChkBgLst.Count - 1
                                Dim ChkBgVrtx As BulgeVertex = ChkBgLst(ChkVrtx)
                                ' The point is made 2D and OffsetVector is subtracted, reversing
                                ' GetPoints; e.g. (3,4) with offset (2,3) stores (1,1).
                                ChkBgVrtx.Vertex = SupExtPoint3d.To2D(PntLst(ChkCount)).Subtract(ChkEnt.OffsetVector)
                                ChkBgLst(ChkVrtx) = ChkBgVrtx
                                ChkCount += 1
                            Next
                            ' All rebuilt loops are collected before any loop is removed, because
                            ' GetMPolygonLoopAt reads by index from the still unchanged entity.
                            ChkLst.Add(ChkBgLst)
                        Next
                        '
                        For ChkLp As Integer = ChkEnt.NumMPolygonLoops - 1 To 0 Step -1
                            ChkEnt.RemoveMPolygonLoopAt(ChkLp)
                        Next
                        '
                        For Each ChkBgLst As BulgeVertexCollection In ChkLst
                            ' Loops are appended in their original order, so loop order is
                            ' preserved before EvaluateHatch regenerates the fill.
                            ChkEnt.AppendMPolygonLoop(ChkBgLst, True, 0)
                        Next
                        ChkEnt.EvaluateHatch(True)
                    End If
                End Using
            Case "AcDbMText"
                Using ChkEnt As MText = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Scaling about the current Location leaves that point fixed, and only then is
                    ' the text moved to PntLst(0); AvgScl therefore changes the size without
                    ' shifting the anchor.
                    ChkEnt.TransformBy(Matrix3d.Scaling(AvgScl, ChkEnt.Location))
                    ChkEnt.Location = PntLst(0)
                End Using
                RtnBool = True
            Case "AcDbPdfReference"
                Using ChkEnt As PdfReference = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Same order as for MText: scale about the current Position, then move to
                    ' PntLst(0).
                    ChkEnt.TransformBy(Matrix3d.Scaling(AvgScl, ChkEnt.Position))
                    ChkEnt.Position = PntLst(0)
                End Using
                RtnBool = True
            Case "AcDbPoint"
                Using ChkEnt As DBPoint = ChkOid.GetObject(OpenMode.ForWrite)
                    ChkEnt.Position = PntLst(0)
                End Using
                RtnBool = True
            Case "AcDbPolyFaceMesh"
                Using ChkEnt As PolyFaceMesh = ChkOid.GetObject(OpenMode.ForWrite)
                    Dim ChkCnt As Integer = 0
                    ' ChkCnt advances only for PolyFaceMeshVertex objects, matching the filtered
                    ' order of GetPoints.
                    For Each ChkVrtxOid As ObjectId In ChkEnt
                        Using ChkObj As DBObject = ChkVrtxOid.GetObject(OpenMode.ForWrite)
                            If TypeOf ChkObj Is PolyFaceMeshVertex Then
                                Dim ChkVrtx As PolyFaceMeshVertex = ChkObj
                                ChkVrtx.Position = PntLst(ChkCnt)
                                ChkCnt += 1
                            End If
                        End Using
                    Next
                End Using
                RtnBool = True
            Case "AcDbPolygonMesh"
                Using ChkEnt As PolygonMesh = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Non-simple meshes are left untouched.
                    If ChkEnt.PolyMeshType = PolyMeshType.SimpleMesh Then
                        Dim ChkCnt As Integer = 0
                        For Each ChkVrtxOid As ObjectId In ChkEnt
                            Dim ChkObj As Entity = ChkVrtxOid.GetObject(OpenMode.ForWrite)
                            If TypeOf ChkObj Is PolygonMeshVertex Then
                                Dim ChkVrtx As PolygonMeshVertex = ChkObj
                                ChkVrtx.Position = PntLst(ChkCnt)
                                ChkCnt += 1
                            End If
                        Next
                    End If
                End Using
            Case "AcDbPolyline"
                Using ChkEnt As Polyline = ChkOid.GetObject(OpenMode.ForWrite)
                    For ChkVrtx As Integer = 0 To ChkEnt.NumberOfVertices - 1
                        ' Each vertex takes only X and Y; the Z of PntLst(0) then becomes the
                        ' shared Elevation.
                        ChkEnt.SetPointAt(ChkVrtx, New Point2d(PntLst(ChkVrtx).X, PntLst(ChkVrtx).Y))
                    Next
                    ChkEnt.Elevation = PntLst(0).Z
                    ' Width is scaled only when a constant width is set, e.g. 0.5 with AvgScl 2
                    ' becomes 1.0.
                    If ChkEnt.ConstantWidth > 0 Then
                        ChkEnt.ConstantWidth = ChkEnt.ConstantWidth * AvgScl
                    End If
                End Using
                RtnBool = True
            Case "AcDb2dPolyline"
                Using ChkEnt As Polyline2d = ChkOid.GetObject(OpenMode.ForWrite)
                    Dim ChkCnt As Integer = 0
                    For Each ChkVrtxOid As ObjectId In ChkEnt
                        ' Erased vertices are skipped and do not advance ChkCnt, which keeps step
                        ' with GetPoints.
                        If Not ChkVrtxOid.IsErased Then
                            Using ChkVrtx As Vertex2d = ChkVrtxOid.GetObject(OpenMode.ForWrite)
                                ChkVrtx.Position = PntLst(ChkCnt)
                            End Using
                            ChkCnt += 1
                        End If
                    Next
                    ' Width is scaled unconditionally, so a zero width stays zero.
                    ChkEnt.ConstantWidth = ChkEnt.ConstantWidth * AvgScl
                End Using
                RtnBool = True
            Case "AcDb3dPolyline"
                Using ChkEnt As Polyline3d = ChkOid.GetObject(OpenMode.ForWrite)
                    Dim ChkCnt As Integer = 0
                    For Each ChkVrtxOid As ObjectId In ChkEnt
                        If Not ChkVrtxOid.IsErased Then
                            Using ChkVrtx As PolylineVertex3d = ChkVrtxOid.GetObject(OpenMode.ForWrite)
                                ' ChkCnt counts only live vertices, as in GetPoints, so index i of
                                ' PntLst goes to the i-th non-erased vertex.
                                ChkVrtx.Position = PntLst(ChkCnt)
                            End Using
                            ChkCnt += 1
                        End If
                    Next
                End Using
                RtnBool = True
            Case "AcDbRasterImage"
                Using ChkEnt As RasterImage = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Rotation is set first because the axis vectors below are built from the
                    ' value read back from ChkEnt.Rotation.
                    ChkEnt.Rotation = ExtMath.AngleMath(PntLst(0), PntLst(3))
                    ' The distance from point 0 to point 3 gives ChkH, used as the X axis length,
                    ' and the distance from point 0 to point 1 gives ChkW, used as the Y axis
                    ' length.
                    Dim ChkH As Double = ExtMath.Distance(PntLst(0), PntLst(3), False)
                    Dim ChkW As Double = ExtMath.Distance(PntLst(0), PntLst(1), False)
                    Dim ChkOrg As Point3d = PntLst(0)
                    Dim ChkV3dX As Vector3d
                    Dim ChkV3dY As Vector3d
                    Dim ChkX As Double
                    Dim ChkY As Double

                    ' With zero rotation the axes are the plain X and Y vectors of lengths ChkH
                    ' and ChkW.
                    If ChkEnt.Rotation = 0 Then
                        ChkV3dX = New Vector3d(ChkH, 0, 0)
                        ChkV3dY = New Vector3d(0, ChkW, 0)
                    Else
                        ' (ChkH,0) and (0,ChkW) are turned by the standard 2D rotation; a rotation
                        ' of π/2 gives X (0,ChkH) and Y (-ChkW,0), up to floating-point rounding.
                        ChkX = Math.Cos(ChkEnt.Rotation) * ChkH - Math.Sin(ChkEnt.Rotation) * 0
                        ChkY = Math.Sin(ChkEnt.Rotation) * ChkH + Math.Cos(ChkEnt.Rotation) * 0
                        ChkV3dX = New Vector3d(ChkX, ChkY, 0)

                        ChkX = Math.Cos(ChkEnt.Rotation) * 0 - Math.Sin(ChkEnt.Rotation) * ChkW
                        ChkY = Math.Sin(ChkEnt.Rotation) * 0 + Math.Cos(ChkEnt.Rotation) * ChkW
                        ChkV3dY = New Vector3d(ChkX, ChkY, 0)
                    End If
                    ' The origin at PntLst(0) and the two axis vectors set the image's placement
                    ' and size together.
                    ChkEnt.Orientation = New CoordinateSystem3d(ChkOrg, ChkV3dX, ChkV3dY)

                End Using
                RtnBool = True
            Case "AcDbSolid"
                Using ChkEnt As Solid = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Indices 0 to 3 become the four corners.
                    For ChkPt As Integer = 0 To 3
                        ChkEnt.SetPointAt(ChkPt, PntLst(ChkPt))
                    Next
                End Using
                RtnBool = True
            Case "AcDbSpline"
                Using ChkEnt As Spline = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Same branch choice as GetPoints: control points if there are any, otherwise
                    ' fit points.
                    If ChkEnt.NumControlPoints > 0 Then
                        For ChkPnt As Integer = 0 To ChkEnt.NumControlPoints - 1
                            ChkEnt.SetControlPointAt(ChkPnt, PntLst(ChkPnt))
                        Next
                    Else
                        For ChkPnt As Integer = 0 To ChkEnt.NumFitPoints - 1
                            ChkEnt.SetFitPointAt(ChkPnt, PntLst(ChkPnt))
                        Next
                    End If
                End Using
                RtnBool = True
            Case "AcDbSubDMesh"
                Using ChkEnt As SubDMesh = ChkOid.GetObject(OpenMode.ForWrite)
                    ' Vertices are replaced by index and the mesh is rebuilt with its existing
                    ' FaceArray and SmoothLevel, so only positions change, not the face layout.
                    Dim ChkVrtxs As Point3dCollection = ChkEnt.Vertices
                    For ChkPnt As Integer = 0 To ChkVrtxs.Count - 1
                        ChkVrtxs(ChkPnt) = PntLst(ChkPnt)
                    Next
                    ChkEnt.SetSubDMesh(ChkVrtxs, ChkEnt.FaceArray, ChkEnt.SmoothLevel)
                End Using
            Case "AcDbText"
                Using ChkEnt As DBText = ChkOid.GetObject(OpenMode.ForWrite)
                    ChkEnt.Position = PntLst(0)
                    ' AlignmentPoint is written only for justifications other than BaseLeft; for
                    ' BaseLeft text, index 1 is not applied.
                    If Not (ChkEnt.Justify = AttachmentPoint.BaseLeft) Then
                        ChkEnt.AlignmentPoint = PntLst(1)
                    End If
                    ' Height becomes the distance from index 0 to the height point at index 2, so
                    ' a list scaled by 2 doubles the text height.
                    ChkEnt.Height = ExtMath.Distance(PntLst(0), PntLst(2), False)
                End Using
                RtnBool = True
        End Select
        Return RtnBool
    End Function
End Module
