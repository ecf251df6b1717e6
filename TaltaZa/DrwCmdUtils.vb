Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Clipper2Lib

''' <summary>
''' TaltaZa Drawing Commands Utility Module: best-fit lines, buffer zones, Thiessen polygons and
''' wrapping outlines drawn from selected points and objects.
''' </summary>
Public Module DrwCmdUtils

    ''' <summary>The entities whose positions count as points: points and point blocks</summary>
    Private Const PntTyp As String = "POINT,INSERT"

    ''' <summary>Ask for a selection of point entities and return their positions</summary>
    Private Function SelectPoints(PmtStr As String) As List(Of Point3d)
        ' The result starts as an empty list, so a cancelled selection returns no points and
        ' callers only need to test the count.
        SelectPoints = New List(Of Point3d)
        SupExtEditor.ActEdt.WriteMessage(vbLf & PmtStr)
        ' DxfCode.Start matches the comma-separated entity type names in PntTyp, so the user can
        ' pick nothing but points and blocks.
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, PntTyp)})
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Function
        ' The transaction is only read through and ends without a commit. Disposing it aborts it,
        ' which changes nothing because no object is opened for write.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                ' One entity can add several positions. Duplicates are kept here, and
                ' ThiessenPolygons removes them by plan position.
                SelectPoints.AddRange(SupExtEntity.Points(EntOid.GetObject(OpenMode.ForRead), New PointParms(-1)).Closed(False, 0.0))
            Next
        End Using
    End Function

    ''' <summary>Add closed polylines through point lists to model space, returning how many</summary>
    Private Function DrawOutlines(PlyLst As List(Of List(Of Point3d))) As Integer
        ' All outlines go in one transaction, so an exception before the commit adds none of them.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            For Each PntLst As List(Of Point3d) In PlyLst
                ' The closing edge comes from setting Closed, so the point lists need not repeat
                ' their first point at the end.
                Dim NewPln As Polyline = SupExtBlockRec.AddLwPolyline(MdlSpc, PntLst, Nothing)
                NewPln.Closed = True
            Next
            ActTrn.Commit()
        End Using
        ' Returns the number of lists passed, including any that have fewer than three points.
        Return PlyLst.Count
    End Function

    Public Sub BestFitLine()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim KeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Fit Points:")
        KeyOpt.Keywords.Add("Select")
        KeyOpt.Keywords.Add("Pick")
        ' The default keyword is the source chosen last time, read from the registry, and is
        ' "Select" on first use.
        KeyOpt.Keywords.Default = CStr(GenRegistry.RegGetValue("TaltaZa", "DrwFitLin", "PntSrc", "Select"))
        Dim KeyRes As PromptResult = SupExtEditor.ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub
        ' The choice is saved only after the prompt succeeds, so a cancelled prompt keeps the
        ' earlier setting.
        GenRegistry.RegPutValue("TaltaZa", "DrwFitLin", "PntSrc", KeyRes.StringResult)

        Dim PntLst As New List(Of Point3d)
        If KeyRes.StringResult = "Pick" Then
            ' * Points are picked until Enter
            Do
                Dim PntOpt As New PromptPointOptions(vbCrLf & "DS> Pick Point <Enter to End>:")
                ' With AllowNone, Enter returns a status other than OK, which ends the loop just
                ' as Escape does.
                PntOpt.AllowNone = True
                Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PntOpt)
                If PntRes.Status <> PromptStatus.OK Then Exit Do
                PntLst.Add(PntRes.Value)
                ' The dots mark the picked points on screen, and DrawClear removes them once
                ' picking ends.
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, PntRes.Value, 8)
            Loop
            SupExtEditor.DrawClear(SupExtEditor.ActEdt)
        Else
            PntLst = SelectPoints("DS> Select Points ...")
        End If

        ' * The centroid and the spread of the points about it in plan
        Dim PntCnt As Integer = PntLst.Count
        ' The centroid and spread need at least two points to define a direction.
        If PntCnt < 2 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> At Least Two Points Needed !", True)
            Exit Sub
        End If
        Dim CenX As Double = PntLst.Average(Function(CurPnt) CurPnt.X)
        Dim CenY As Double = PntLst.Average(Function(CurPnt) CurPnt.Y)
        Dim CenZ As Double = PntLst.Average(Function(CurPnt) CurPnt.Z)
        ' These are the unscaled plan covariance terms about the centroid. Z plays no part, so
        ' points that differ only in elevation count as coinciding.
        Dim SumXX As Double = 0, SumYY As Double = 0, SumXY As Double = 0
        For Each CurPnt As Point3d In PntLst
            SumXX += (CurPnt.X - CenX) ^ 2
            SumYY += (CurPnt.Y - CenY) ^ 2
            SumXY += (CurPnt.X - CenX) * (CurPnt.Y - CenY)
        Next
        ' A total spread of zero means every point has the same X and Y, which leaves no direction
        ' to take.
        If SumXX + SumYY = 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points Coincide, No Line !", True)
            Exit Sub
        End If

        ' * The line through the centroid along the principal axis has the least sum of squared
        ' * perpendicular offsets, whatever its direction (vertical lines too)
        Dim DirAng As Double = Math.Atan2(2 * SumXY, SumXX - SumYY) / 2
        ' Worked example: for (0,0), (1,1) and (2,2), the centroid is (1,1) and SumXX = SumYY =
        ' SumXY = 2. Atan2(4, 0) = π/2, so DirAng = π/4 and the unit direction is (0.707, 0.707).
        Dim DirX As Double = Math.Cos(DirAng), DirY As Double = Math.Sin(DirAng)
        ' MinPrj and MaxPrj track how far the points reach along the line. SumOfs collects the
        ' squared perpendicular offsets for the RMS figure.
        Dim MinPrj As Double = Double.MaxValue, MaxPrj As Double = Double.MinValue, SumOfs As Double = 0
        For Each CurPnt As Point3d In PntLst
            ' The dot product with the unit direction gives each point's signed distance along the
            ' line from the centroid; for the example these are -1.414, 0 and 1.414.
            Dim PrjDst As Double = (CurPnt.X - CenX) * DirX + (CurPnt.Y - CenY) * DirY
            MinPrj = Math.Min(MinPrj, PrjDst)
            MaxPrj = Math.Max(MaxPrj, PrjDst)
            ' The cross product with the unit direction gives the perpendicular offset. In the
            ' example every offset is 0, so the reported RMS is 0.
            SumOfs += ((CurPnt.Y - CenY) * DirX - (CurPnt.X - CenX) * DirY) ^ 2
        Next

        ' * Drawn between the extreme projections, at the mean elevation
        Dim BegPnt As New Point3d(CenX + MinPrj * DirX, CenY + MinPrj * DirY, CenZ)
        ' For the example, the ends come out at (0,0) and (2,2), both at the mean elevation CenZ.
        Dim EndPnt As New Point3d(CenX + MaxPrj * DirX, CenY + MaxPrj * DirY, CenZ)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Dim NewLin As New Line(BegPnt, EndPnt)
            ' SetDatabaseDefaults gives the new line the drawing's current layer, colour and other
            ' defaults before it is appended.
            NewLin.SetDatabaseDefaults()
            MdlSpc.AppendEntity(NewLin)
            ' Registering the line with the transaction makes the commit keep it.
            ActTrn.AddNewlyCreatedDBObject(NewLin, True)
            ActTrn.Commit()
        End Using
        ' The RMS is the square root of the mean squared perpendicular offset over all PntCnt
        ' points.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Best-Fit Line Through " & PntCnt & " Points, RMS Offset " &
                                Math.Sqrt(SumOfs / PntCnt).ToString("0.0000"), True)

    End Sub

    Public Sub BufferZone()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Objects to Buffer ...")
        ' Curves and point entities are both accepted; a lone point becomes a round dot of radius
        ' BufDst.
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "ARC,CIRCLE,LINE,LWPOLYLINE,POLYLINE," & PntTyp)})
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub

        Dim DstOpt As New PromptDistanceOptions(vbCrLf & "DS> Buffer Distance:")
        ' The default distance is the last one used, or 10.0 on first use.
        DstOpt.DefaultValue = CDbl(GenRegistry.RegGetValue("TaltaZa", "DrwBufZon", "BufDst", 10.0))
        Dim DstRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(DstOpt)
        ' Only positive distances go on; zero or a negative entry ends the command without saving
        ' it.
        If DstRes.Status <> PromptStatus.OK OrElse DstRes.Value <= 0 Then Exit Sub
        Dim BufDst As Double = DstRes.Value
        GenRegistry.RegPutValue("TaltaZa", "DrwBufZon", "BufDst", BufDst)

        ' * Closed curves are buffered as areas, open curves and points with round ends
        Dim CloPth As New PathsD, OpnPth As New PathsD
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                ' Only X and Y reach Clipper, so elevations are dropped and the outlines are later
                ' drawn at Z = 0.
                Dim CurPth As New PathD(SupExtEntity.Points(CurEnt, New PointParms()).Select(Function(CurPnt) New PointD(CurPnt.X, CurPnt.Y)))
                If CurPth.Count = 0 Then Continue For
                ' A closed curve needs more than two vertices to enclose an area. Any other path,
                ' including a single point, is inflated as an open path.
                If TypeOf CurEnt Is Curve AndAlso CType(CurEnt, Curve).Closed AndAlso CurPth.Count > 2 Then
                    CloPth.Add(CurPth)
                Else
                    OpnPth.Add(CurPth)
                End If
            Next
        End Using
        ' The arc tolerance scales with the distance, so round joins keep the same relative
        ' smoothness; a distance of 10 gives 0.01.
        Dim ArcTol As Double = BufDst / 1000
        ' EndType.Polygon offsets closed paths as areas, and EndType.Round gives open paths
        ' rounded ends. The union with NonZero merges overlapping buffers into one set of
        ' outlines, rounded to 4 decimals.
        Dim BufPth As PathsD = Clipper.Union(Clipper.InflatePaths(CloPth, BufDst, JoinType.Round, EndType.Polygon, 2.0, 4, ArcTol),
                                             Clipper.InflatePaths(OpnPth, BufDst, JoinType.Round, EndType.Round, 2.0, 4, ArcTol),
                                             FillRule.NonZero, 4)

        ' * Outer outlines and the outlines of holes alike become closed polylines
        Dim PlyLst As List(Of List(Of Point3d)) = BufPth.Select(Function(CurPth) CurPth.Select(Function(CurPnt) New Point3d(CurPnt.x, CurPnt.y, 0)).ToList).ToList
        ' The return value is not used, because PlyLst.Count already gives the outline count.
        DrawOutlines(PlyLst)
        ' Clipper.Area adds up signed areas, so hole outlines, which run the opposite way, reduce
        ' the total.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Buffer Zone: " & PlyLst.Count & " Outline(s), Area " &
                                Clipper.Area(BufPth).ToString("0.00"), True)

    End Sub

    Public Sub ThiessenPolygons()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' * Each place once (keyed by its plan position), the first point keeping its elevation
        Dim SitDic As New Dictionary(Of String, Point3d)
        For Each CurPnt As Point3d In SelectPoints("DS> Select Points ...")
            ' Rounding makes near-identical places share a key; (1.0000001, 2) and (1.0000004, 2)
            ' both become "1,2".
            Dim SitKey As String = PlanKey(CurPnt)
            If Not SitDic.ContainsKey(SitKey) Then SitDic.Add(SitKey, CurPnt)
        Next
        ' With a single place there is no bisector to bound a cell.
        If SitDic.Count < 2 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> At Least Two Points Needed !", True)
            Exit Sub
        End If

        ' * The Delaunay neighbours of each point are the only ones bounding its cell
        Dim NeiDic As New Dictionary(Of String, HashSet(Of String))
        For Each SitKey As String In SitDic.Keys
            NeiDic.Add(SitKey, New HashSet(Of String))
        Next
        ' The Mod 3 walk visits the edges 0-1, 1-2 and 2-0 of each triangle and links both end
        ' sites both ways.
        For Each CurTri As Triangle In Triangulation.Triangulate(SitDic.Values.ToList, False)
            For CrnIdx As Integer = 0 To 2
                Dim OneKey As String = PlanKey(CurTri(CrnIdx)), TwoKey As String = PlanKey(CurTri((CrnIdx + 1) Mod 3))
                ' Corners are matched back to sites by PlanKey, and any corner whose key is not a
                ' site is skipped.
                If NeiDic.ContainsKey(OneKey) AndAlso NeiDic.ContainsKey(TwoKey) Then
                    NeiDic(OneKey).Add(TwoKey) : NeiDic(TwoKey).Add(OneKey)
                End If
            Next
        Next

        ' * Each cell is the extents box cut by the perpendicular bisector to every neighbour
        ' * (every other point when the triangulation has none, as for points in a row)
        Dim BoxExt As Extents3d = SupExtPoint3d.Extents(SitDic.Values.ToList)
        Dim PlyLst As New List(Of List(Of Point3d))
        For Each SitKey As String In SitDic.Keys
            Dim SitPnt As Point3d = SitDic(SitKey)
            ' Each cell starts as the box around all sites, at the site's own elevation, so outer
            ' cells end at the box instead of running on without end.
            Dim CelLst As New List(Of Point3d) From {
                New Point3d(BoxExt.MinPoint.X, BoxExt.MinPoint.Y, SitPnt.Z), New Point3d(BoxExt.MaxPoint.X, BoxExt.MinPoint.Y, SitPnt.Z),
                New Point3d(BoxExt.MaxPoint.X, BoxExt.MaxPoint.Y, SitPnt.Z), New Point3d(BoxExt.MinPoint.X, BoxExt.MaxPoint.Y, SitPnt.Z)}
            ' The fallback to every other site gives the right cells when no neighbours were
            ' found, only at a higher cost.
            Dim NeiKey As IEnumerable(Of String) = If(NeiDic(SitKey).Count > 0, NeiDic(SitKey), SitDic.Keys.Where(Function(OthKey) OthKey <> SitKey))
            For Each OthKey As String In NeiKey
                ' A half-plane cut of a convex polygon is again convex, so each later cut can use
                ' the same clipping.
                CelLst = HalfPlane(CelLst, SitPnt, SitDic(OthKey))
            Next
            ' Cuts can leave fewer than three vertices, and such a cell is dropped instead of
            ' drawn.
            If CelLst.Count > 2 Then PlyLst.Add(CelLst)
        Next
        DrawOutlines(PlyLst)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Thiessen Polygons: " & PlyLst.Count & " Cell(s)", True)

    End Sub

    ''' <summary>A point's plan position as a key, to six decimals</summary>
    Private Function PlanKey(CurPnt As Point3d) As String
        ' Rounding to six decimals, then the "R" format, keeps the key stable for values that
        ' differ only beyond that precision.
        Return Math.Round(CurPnt.X, 6).ToString("R") & "," & Math.Round(CurPnt.Y, 6).ToString("R")
    End Function

    ''' <summary>Cut a convex polygon to the side of the bisector of SitPnt-OthPnt nearer SitPnt</summary>
    Private Function HalfPlane(PolLst As List(Of Point3d), SitPnt As Point3d, OthPnt As Point3d) As List(Of Point3d)
        HalfPlane = New List(Of Point3d)
        ' The normal points from SitPnt toward OthPnt, so points nearer SitPnt have negative side
        ' values.
        Dim NrmX As Double = OthPnt.X - SitPnt.X, NrmY As Double = OthPnt.Y - SitPnt.Y
        Dim MidX As Double = (SitPnt.X + OthPnt.X) / 2, MidY As Double = (SitPnt.Y + OthPnt.Y) / 2
        ' * Side values: below 0 on SitPnt's side of the bisector
        Dim SidVal As Func(Of Point3d, Double) = Function(ChkPnt) (ChkPnt.X - MidX) * NrmX + (ChkPnt.Y - MidY) * NrmY
        ' Each edge runs from a vertex to the next, and Mod joins the last vertex to the first; an
        ' empty input gives an empty result.
        For PntIdx As Integer = 0 To PolLst.Count - 1
            Dim CurPnt As Point3d = PolLst(PntIdx), NxtPnt As Point3d = PolLst((PntIdx + 1) Mod PolLst.Count)
            Dim CurSid As Double = SidVal(CurPnt), NxtSid As Double = SidVal(NxtPnt)
            ' Vertices on the bisector (side 0) are kept, and only strict sign changes add a
            ' crossing, so no point is added twice.
            If CurSid <= 0 Then HalfPlane.Add(CurPnt)
            If (CurSid < 0 AndAlso NxtSid > 0) OrElse (CurSid > 0 AndAlso NxtSid < 0) Then
                ' The crossing is at fraction CurSid/(CurSid-NxtSid). For site (0,0) and other
                ' (2,0), the edge from (0,5) (side -2) to (4,5) (side 6) gives 0.25, which is
                ' (1,5), on the bisector x = 1.
                HalfPlane.Add(CurPnt + (NxtPnt - CurPnt) * (CurSid / (CurSid - NxtSid)))
            End If
        Next
    End Function

    Public Sub WrapPoints()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim PntLst As List(Of Point3d) = SelectPoints("DS> Select Points ...")
        ' A closed outline needs at least three points.
        If PntLst.Count < 3 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> At Least Three Points Needed !", True)
            Exit Sub
        End If
        ' * With no limit on the triangle sides the wrapped triangles fill the convex hull
        Dim PlyLst As List(Of List(Of Point3d)) = ComSupport.WrapPoints(PntLst, Double.MaxValue)
        ' An empty result is reported as points in a row, and nothing is drawn.
        If PlyLst.Count = 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points in a Row, No Outline !", True)
            Exit Sub
        End If
        DrawOutlines(PlyLst)
        ' The vertex count given is for the first outline only.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Wrapped " & PntLst.Count & " Points: " & PlyLst(0).Count & " Vertices", True)

    End Sub

End Module
