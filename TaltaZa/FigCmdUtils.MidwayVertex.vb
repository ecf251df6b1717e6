Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports DotNetSupp
Imports DotNetSupp.Extensions
Imports DotNetSupp.TaltaZa

'''<summary>
''' Several Commands for FIG
'''</summary>
Partial Module FigCmdUtils

#Region "DRAW"

    Partial Public Class Draw


        ''' <summary>
        ''' Draws the midline of two selected curves in model space. Nothing is drawn unless exactly
        ''' two qualifying entities are picked and both open as Curve objects. The method prompt is
        ''' accepted on either of the two statuses checked below, so the stored default can be taken
        ''' without typing.
        ''' </summary>
        Public Shared Sub Midway()

            Dim sRegistrySection As String = "FigDrwMid"

            SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Two Figures ...")

            Dim oSFilter As Bricscad.EditorInput.SelectionFilter
            Dim oFilList As New List(Of TypedValue)

            ' The DXF start filter limits the pick to these entity types; the editor drops
            ' anything else before the count check.
            oFilList.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")) : oSFilter = New Bricscad.EditorInput.SelectionFilter(oFilList.ToArray)
            Dim oSelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(oSFilter)

            If oSelRes.Status = 5100 Then

                Dim oIds As New List(Of ObjectId)(oSelRes.Value.GetObjectIds)

                ' Exactly two ids are required; one, three or more give the message in the Else
                ' branch and leave the drawing unchanged.
                If oIds.Count = 2 Then

                    Dim oPrtKey As New PromptKeywordOptions(vbCrLf & "DS> Method ")

                    oPrtKey.Keywords.Add("Sampling")
                    oPrtKey.Keywords.Add("Triangulation")

                    ' The default is the last method stored under PriOpt, and Triangulation on
                    ' first use.
                    oPrtKey.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", sRegistrySection, "PriOpt", "Triangulation")
                    Dim oPrtRes As PromptResult = SupExtEditor.ActEdt.GetKeywords(oPrtKey)

                    If oPrtRes.Status = 5100 Or oPrtRes.Status = -5005 Then ' RETURN

                        Dim oBlkIds As New List(Of ObjectId)

                        Dim oPolyLines As New List(Of List(Of Point3d))

                        ' The answer is saved before any drawing work, so it becomes the next
                        ' default even when the later steps draw nothing.
                        GenRegistry.RegPutValue("TaltaZa", sRegistrySection, "PriOpt", oPrtRes.StringResult)

                        Dim oTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                        Try

                            Dim oBlkTbl As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite) ' Always work in MODEL !

                            Dim oCurve1 As Curve = TryCast(oIds.Item(0).GetObject(OpenMode.ForRead), Curve)
                            Dim oCurve2 As Curve = TryCast(oIds.Item(1).GetObject(OpenMode.ForRead), Curve)
                            ' Exit Try skips the commit; the Finally block still disposes the
                            ' transaction, so nothing is kept.
                            If oCurve1 Is Nothing OrElse oCurve2 Is Nothing Then Exit Try

                            Dim o2dPnts1 As New List(Of Point3d), o2dPnts2 As New List(Of Point3d)

                            Select Case oPrtRes.StringResult

                                Case "Sampling"

                                    ' Defaults to 100 divisions; if this prompt is not accepted,
                                    ' oPolyLines stays empty and no midline is drawn.
                                    Dim iPrtInt As New PromptIntegerOptions(vbCrLf & "DS> Number of Divisions:") : iPrtInt.DefaultValue = 100
                                    Dim iRes As PromptIntegerResult = SupExtEditor.ActEdt.GetInteger(iPrtInt)

                                    If iRes.Status = 5100 Then ' Enter

                                        Dim iDivisions As Integer = iRes.Value

                                        Dim dLength1 As Double = SupExtCurve.Length2D(oCurve1)
                                        Dim dStep1 As Double = dLength1 / GenInteger.ToDouble(iDivisions)

                                        Dim oDists1 As New List(Of Double) : oDists1.Add(0.0)
                                        For iStn As Integer = 1 To iDivisions - 1
                                            oDists1.Add(dStep1 * iStn)
                                        Next iStn
                                        ' The end is added as the length itself rather than as
                                        ' step times count, so rounding in the loop cannot leave
                                        ' the last point short of the curve's end.
                                        oDists1.Add(dLength1)

                                        o2dPnts1 = SupExtCurve.PointsAtDist(oCurve1, oDists1)

                                        ' The second curve gets the same treatment with its own
                                        ' length, so the step sizes differ whenever the lengths
                                        ' do.
                                        Dim dLength2 As Double = SupExtCurve.Length2D(oCurve2)
                                        Dim dStep2 As Double = dLength2 / GenInteger.ToDouble(iDivisions)

                                        Dim oDists2 As New List(Of Double) : oDists2.Add(0.0)
                                        For iStn As Integer = 1 To iDivisions - 1
                                            oDists2.Add(dStep2 * iStn)
                                        Next iStn
                                        oDists2.Add(dLength2)

                                        o2dPnts2 = SupExtCurve.PointsAtDist(oCurve2, oDists2)

                                        ' The curves may run in opposite directions. If curve
                                        ' one's first point is farther from curve two's start than
                                        ' from its end, curve two's points are reversed so the
                                        ' pairs join matching ends. Example: curve one starts at
                                        ' (0,0) and curve two runs from (100,5) to (0,5); the
                                        ' start is about 100 away and the end 5, so curve two is
                                        ' reversed.
                                        If ExtMath.Distance(o2dPnts1.Item(0), o2dPnts2.Item(0), False) > ExtMath.Distance(o2dPnts1.Item(0), o2dPnts2.Item(o2dPnts2.Count - 1), False) Then
                                            o2dPnts2.Reverse()
                                        End If

                                        ' Each midline vertex is the halfway point of a matched
                                        ' pair; for example, the pair (0,0) and (0,10) gives
                                        ' (0,5).
                                        Dim oMy2dPnts As New List(Of Point3d)
                                        For I As Integer = 0 To o2dPnts1.Count - 1
                                            oMy2dPnts.Add(SupExtPoint3d.HalfWayTo(o2dPnts1.Item(I), o2dPnts2.Item(I)))
                                        Next I

                                        oPolyLines.Add(oMy2dPnts)

                                    End If

                                Case "Triangulation"

                                    Dim oPol2d As New List(Of Point3d)

                                    ' A single contour level of 0 is requested from the surface.
                                    Dim oContours As New List(Of Double)({0.0})

                                    o2dPnts1 = SupExtCurve.Points(oCurve1, New PointParms(-1.0))
                                    o2dPnts2 = SupExtCurve.Points(oCurve2, New PointParms(-1.0))

                                    ' Create additional vertex

                                    Dim o3dPnts1 As New List(Of Point3d) : o3dPnts1.AddRange(o2dPnts1.ToArray) : SupExtPoint3d.SetElevation(o3dPnts1, -1.0)
                                    ' Curve two's copy is set to +1 while curve one's sits at -1.
                                    ' On any surface edge joining the two curves, the height then
                                    ' goes from -1 to +1 and crosses 0 at its middle. Example:
                                    ' (0,0,-1) and (10,0,1) give the zero crossing at (5,0,0).
                                    Dim o3dPnts2 As New List(Of Point3d) : o3dPnts2.AddRange(o2dPnts2.ToArray) : SupExtPoint3d.SetElevation(o3dPnts2, 1.0)

                                    oPol2d.AddRange(o3dPnts1.ToArray)
                                    oPol2d.AddRange(o3dPnts2.ToArray)

                                    Dim oTin As New TinSurface
                                    oTin.ShowPrompt(False)
                                    oTin.SetPoints(oPol2d)
                                    oTin.Build(False)
                                    ' The TIN is triangulated over both point sets together, so
                                    ' its zero contour runs midway between the curves. The contour
                                    ' comes back as one or more point lists, and each list is
                                    ' drawn as its own polyline below.
                                    oPolyLines = oTin.Contours(oContours, Nothing)
                                    oTin = Nothing

                            End Select

                            ' An empty result, such as an unaccepted Sampling prompt, skips
                            ' drawing; the transaction is still committed.
                            If oPolyLines.Count > 0 Then

                                ' The output type follows the inputs. When IsZero holds for both
                                ' curves' point lists, the midlines become lightweight polylines;
                                ' otherwise they become 3D polylines whose heights come from a
                                ' surface.
                                If SupExtPoint3d.IsZero(o2dPnts1) AndAlso SupExtPoint3d.IsZero(o2dPnts2) Then
                                    ' Polylines are 2D
                                    For Each oItem In oPolyLines
                                        ' The count is only a capacity hint. Vertices are appended
                                        ' at the current end, keeping the contour's order; To2D
                                        ' drops Z, and bulge and widths are zero.
                                        Dim oNewPoly As New Polyline(oItem.Count)
                                        oNewPoly.SetDatabaseDefaults()
                                        For Each oPnt In oItem
                                            oNewPoly.AddVertexAt(oNewPoly.NumberOfVertices, SupExtPoint3d.To2D(oPnt), 0.0, 0.0, 0.0)
                                        Next oPnt
                                        ' AppendEntity followed by AddNewlyCreatedDBObject makes
                                        ' the transaction own the new entity; the commit below
                                        ' keeps it.
                                        oBlkTbl.AppendEntity(oNewPoly)
                                        oTrans.AddNewlyCreatedDBObject(oNewPoly, True)
                                    Next oItem
                                Else
                                    '3D Polylines: Use TinSurface for Elevation Data
                                    o2dPnts1 = SupExtCurve.Points(oCurve1, New PointParms(-1.0))
                                    o2dPnts2 = SupExtCurve.Points(oCurve2, New PointParms(-1.0))
                                    Dim o3DPnts As New List(Of Point3d)
                                    o3DPnts.AddRange(o2dPnts1.ToArray)
                                    o3DPnts.AddRange(o2dPnts2.ToArray)
                                    Dim oTin3d As New TinSurface
                                    oTin3d.ShowPrompt(False)
                                    oTin3d.SetPoints(o3DPnts)
                                    oTin3d.Build(False)
                                    For Each oItem In oPolyLines
                                        For ix As Integer = 0 To oItem.Count - 1
                                            ' Each midline vertex takes the surface height at its
                                            ' position, so the midline's Z comes from the heights
                                            ' of the two curves around it.
                                            Dim dZ As Double = oTin3d.ElevationAt(oItem.Item(ix))
                                            SupExtPoint3d.SetElevAbsolute(oItem.Item(ix), dZ)
                                        Next ix
                                        ' A simple 3D polyline is built from the adjusted points,
                                        ' added to model space, and its id collected in oBlkIds.
                                        Using oNewPoly As Polyline3d = New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(oItem), False)
                                            oNewPoly.SetDatabaseDefaults()
                                            oBlkTbl.AppendEntity(oNewPoly)
                                            oTrans.AddNewlyCreatedDBObject(oNewPoly, True)
                                            oBlkIds.Add(oNewPoly.ObjectId)
                                        End Using
                                    Next oItem
                                    oTin3d = Nothing
                                End If

                            End If

                            oTrans.Commit()

                        Finally
                            If oTrans IsNot Nothing Then oTrans.Dispose()
                        End Try

                    End If

                Else

                    ' Shown when the selection held other than two figures; nothing is drawn.
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "Incorrect Number Selected!", True)

                End If

            End If

        End Sub

    End Class

#End Region

#Region "VERTEX"

    Partial Public Class Vertex

        ''' <summary>
        ''' Add only clears the command help text and changes nothing in the drawing.
        ''' </summary>
        Public Shared Sub Add()

            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        End Sub

        ''' <summary>
        ''' Replaces each selected non-simple 2D or 3D polyline with a plain one built from its
        ''' vertex positions. Simple polylines and any other selected type are left as they are. All
        ''' replacements share one transaction, so a failure before the commit keeps none of them.
        ''' </summary>
        Public Shared Sub Commit()

            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

            ' Turn fitted Polyline2d into LwPolyline and fitted Polyline3d into simple Polyline3d, keep XData

            SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

            Dim oSFilter As Bricscad.EditorInput.SelectionFilter
            Dim oFilList As New List(Of TypedValue)

            ' Feature lines pass the filter, but only the Polyline2d and Polyline3d branches below
            ' act on an entity.
            oFilList.Add(New TypedValue(DxfCode.Start, "AECC_FEATURE_LINE,POLYLINE")) : oSFilter = New Bricscad.EditorInput.SelectionFilter(oFilList.ToArray)
            Dim oSelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(oSFilter)

            If oSelRes.Status = 5100 Then

                Dim oNewBlkRefs As New List(Of ObjectId)

                Dim oTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                Try

                    Dim oBlkTbl As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite) ' Always work in MODEL !

                    For Each oId As ObjectId In oSelRes.Value.GetObjectIds
                        ' Opened for write because the original may be erased later in the loop.
                        Dim oEnt As Entity = oId.GetObject(OpenMode.ForWrite)

                        If TypeOf oEnt Is Polyline2d Then

                            Dim oPly As Polyline2d = oEnt

                            ' Only fitted or splined types are rebuilt; a simple 2D polyline skips
                            ' this block.
                            If oPly.PolyType <> Poly2dType.SimplePoly Then
                                Dim o2dPnts As New List(Of Point3d)
                                ' Every non-erased vertex object is taken in stored order, with no
                                ' check of its vertex type.
                                For Each oVId As ObjectId In oPly
                                    If Not oVId.IsErased Then
                                        Dim oVtx As Vertex2d = oVId.GetObject(OpenMode.ForRead)
                                        o2dPnts.Add(oVtx.Position)
                                    End If
                                Next oVId

                                ' AddLwPolyline creates the new entity in the current space from
                                ' the collected positions.
                                Dim oNewPly As Polyline = SupExtBlockRec.AddLwPolyline(SupExtEditor.ActSpc(), o2dPnts, Nothing)
                                ' SwapIdWith gives the new polyline the original's ObjectId and
                                ' handle, so references to the figure keep pointing at it. Layer
                                ' and other common properties, closure and XData are then copied
                                ' across before the original is erased.
                                oNewPly.SwapIdWith(oPly.ObjectId, True, True)
                                oNewPly.SetPropertiesFrom(oPly)
                                oNewPly.Closed = oPly.Closed
                                oNewPly.XData = oEnt.XData
                                oPly.Erase()
                            End If

                        ElseIf TypeOf oEnt Is Polyline3d Then

                            Dim oPly As Polyline3d = oEnt

                            ' Only non-simple 3D polylines are rebuilt.
                            If oPly.PolyType <> Poly3dType.SimplePoly Then
                                Dim o3dPnts As New List(Of Point3d)
                                For Each oVId As ObjectId In oPly
                                    If Not oVId.IsErased Then
                                        Dim oVtx As PolylineVertex3d = oVId.GetObject(OpenMode.ForRead)
                                        ' Control vertices are skipped, so the simple polyline
                                        ' follows the fitted vertices rather than the control
                                        ' frame.
                                        If oVtx.VertexType <> Vertex3dType.ControlVertex Then
                                            o3dPnts.Add(oVtx.Position)
                                        End If
                                    End If
                                Next oVId

                                ' The same swap, copy and erase sequence as in the 2D case, so the
                                ' figure keeps its handle.
                                Dim oNewPly As Polyline3d = SupExtBlockRec.Add3dPolyline(SupExtEditor.ActSpc(), o3dPnts)
                                oNewPly.SwapIdWith(oPly.ObjectId, True, True)
                                oNewPly.SetPropertiesFrom(oPly)
                                oNewPly.Closed = oPly.Closed
                                oNewPly.XData = oEnt.XData
                                oPly.Erase()

                            End If

                        End If

                    Next oId

                    oTrans.Commit()

                Finally
                    If oTrans IsNot Nothing Then oTrans.Dispose()
                End Try

            End If

        End Sub

        Public Shared Sub Copy()

            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        End Sub

        ''' <summary>
        ''' Deletes picked vertices of a figure (lightweight, 2D or 3D polyline) until Enter. A
        ''' figure keeps two vertices at least; its handle and XData stay as they are.
        ''' </summary>
        Public Shared Sub Delete()

            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

            Dim oFopt As New PromptEntityOptions(vbLf & "DS> Select Figure:")

            oFopt.SetRejectMessage(vbLf & "DS> Selection Error !")
            ' Only these three polyline classes can be picked; True demands an exact class match.
            oFopt.AddAllowedClass(GetType(Polyline), True)
            oFopt.AddAllowedClass(GetType(Polyline2d), True)
            oFopt.AddAllowedClass(GetType(Polyline3d), True)
            Dim oFres As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(oFopt)

            ' A cancelled or failed pick ends the command before OSMODE is touched.
            If oFres.Status <> PromptStatus.OK Then Exit Sub

            ' * Endpoint snap puts each pick on a vertex; the user's setting comes back at the end
            Dim oObSnap As Int16 = CShort(Application.GetSystemVariable("OSMODE"))
            Application.SetSystemVariable("OSMODE", 1)

            Dim oDone As Boolean = False

            ' * Every pick is one vertex; Enter or cancel ends the loop
            Do Until oDone

                Dim oPopt As New PromptPointOptions(vbCrLf & "DS> Vertex to Delete: ")
                ' AllowNone lets an empty Enter return a non-OK status, which ends the loop.
                oPopt.AllowNone = True
                Dim oPres As PromptPointResult = SupExtEditor.ActEdt.GetPoint(oPopt)

                If oPres.Status = PromptStatus.OK Then

                    ' Each pick runs in its own transaction and commits at once, so earlier
                    ' deletions stay even if a later pick is cancelled.
                    Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                        Dim oEnt As Entity = DirectCast(oFres.ObjectId.GetObject(OpenMode.ForWrite), Entity)
                        Dim oData As New List(Of Vertex3d)
                        Dim oVtxIds As New List(Of ObjectId)

                        ' * The vertices in figure order; a 2D or 3D polyline also gives its vertex objects
                        If TypeOf oEnt Is Polyline Then
                            ' A lightweight polyline's vertices come from GenFigures.GetData; the
                            ' index found is used directly with RemoveVertexAt.
                            oData = GenFigures.GetData(oEnt)
                        Else
                            ' Iterating a 2D or 3D polyline yields its vertex ids, and Position is
                            ' read late-bound from each vertex object. The ids are kept parallel
                            ' to the positions, so a found index maps back to its vertex object.
                            For Each oVId As ObjectId In DirectCast(oEnt, IEnumerable)
                                Dim oVtx As Object = oVId.GetObject(OpenMode.ForRead)
                                oVtxIds.Add(oVId) : oData.Add(New Vertex3d(oVtx.Position))
                            Next
                        End If

                        ' A negative index means the picked point matches no vertex of the figure,
                        ' as Vertex3dList.IndexOf compares them.
                        Dim oIndex As Integer = Vertex3dList.IndexOf(oData, oPres.Value)

                        If oIndex < 0 Then
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Vertex at Point !!!", True)
                        ElseIf oData.Count < 3 Then
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Figure keeps two Vertices at least !!!", True)
                        ElseIf TypeOf oEnt Is Polyline Then
                            DirectCast(oEnt, Polyline).RemoveVertexAt(oIndex)
                        Else
                            oVtxIds(oIndex).GetObject(OpenMode.ForWrite).Erase()
                        End If

                        ' The commit also runs in the two message branches, where nothing changed.
                        oDBTrans.Commit()

                    End Using

                Else
                    oDone = True
                End If

            Loop

            ' Reached only after the loop ends; the user's OSMODE value is put back.
            Application.SetSystemVariable("OSMODE", oObSnap)

        End Sub

        ''' <summary>
        ''' Adds vertices to each selected curve at the target spacing while keeping its existing
        ''' vertices. It then writes all of them back, ordered by distance along the curve.
        ''' </summary>
        Public Shared Sub Densify()

            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

            Const sRegistrySection As String = "FigVtxDen"

            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Warning: Removes arc segments in selected figures !!!", True)

            SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

            Dim oSFilter As Bricscad.EditorInput.SelectionFilter
            Dim oFilList As New List(Of TypedValue)

            oFilList.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")) : oSFilter = New Bricscad.EditorInput.SelectionFilter(oFilList.ToArray)
            Dim oSelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(oSFilter)

            If oSelRes.Status = 5100 Then

                ' The last distance is read from FigVtxDen/MeaDis, defaulting to 10.0, and is
                ' stored back once a distance is accepted.
                Dim oPrmDist As New PromptDistanceOptions(vbCrLf & "DS> Target Distance:") : oPrmDist.DefaultValue = CDbl(GenRegistry.RegGetValue("TaltaZa", "FigVtxDen", "MeaDis", 10.0))
                Dim oPrmDistRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(oPrmDist)

                If oPrmDistRes.Status = 5100 Then
                    GenRegistry.RegPutValue("TaltaZa", "FigVtxDen", "MeaDis", oPrmDistRes.Value)

                    Dim oTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                    Try

                        Dim oBlkTbl As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs(), OpenMode.ForWrite) ' Always work in MODEL !

                        For Each oId As ObjectId In oSelRes.Value.GetObjectIds

                            Dim oCurve As Curve = TryCast(oId.GetObject(OpenMode.ForRead), Curve)
                            ' Selected entities that are not curves are skipped, since distance
                            ' and parameter lookups need the Curve object.
                            If oCurve Is Nothing Then Continue For
                            Dim oEnt As Entity = oId.GetObject(OpenMode.ForWrite)

                            ' Keying by distance along the curve lets the sorted dictionary order
                            ' the merged vertices from start to end and drop a second point at
                            ' exactly the same distance.
                            Dim oMeas As New SortedDictionary(Of Double, Vertex3d)

                            ' Measured Points
                            Dim d As Double
                            For Each oFigVx As Vertex3d In GenFigures.GetData(oEnt)

                                ' Vertices whose parameter lookup gives a negative value are left
                                ' out.
                                d = oCurve.GetParameterAtPoint(oFigVx.Point)
                                If d >= 0.0 Then
                                    Dim dDist As Double = oCurve.GetDistAtPoint(oFigVx.Point)
                                    If Not oMeas.ContainsKey(dDist) Then
                                        oMeas.Add(dDist, New Vertex3d(oFigVx.Point))
                                    End If
                                End If

                            Next

                            ' Density points
                            Dim oPnts As List(Of Point3d) = SupExtEntity.Points(oEnt, New PointParms(oPrmDistRes.Value))
                            ' Points from SupExtEntity.Points at the target spacing are merged the
                            ' same way, so one at an existing vertex's exact distance adds
                            ' nothing. Example: a line of length 25 with vertices at 0 and 25,
                            ' sampled at 10 and 20, ends with vertices at 0, 10, 20 and 25.
                            For Each oPnt In oPnts
                                Dim dDist As Double = oCurve.GetDistAtPoint(oPnt)
                                If Not oMeas.ContainsKey(dDist) Then
                                    oMeas.Add(dDist, New Vertex3d(oPnt))
                                End If
                            Next oPnt

                            ' Write Data
                            Dim oVtxs As New List(Of Vertex3d)(oMeas.Count)
                            For Each kvpPair As KeyValuePair(Of Double, Vertex3d) In oMeas
                                oVtxs.Add(kvpPair.Value)
                            Next

                            ' SetData replaces the figure's vertices with the merged list, rebuilt
                            ' from points only.
                            GenFigures.SetData(oEnt, oVtxs)

                        Next

                        ' One commit covers every selected figure.
                        oTrans.Commit()

                    Finally
                        If oTrans IsNot Nothing Then oTrans.Dispose()
                    End Try

                End If

            End If

        End Sub

        ''' <summary>
        ''' Raises a run of vertices of one figure by a vertical distance. Both ends are picked with
        ''' endpoint snap forced on and marked with temporary triangles. The user's OSMODE is
        ''' restored after the prompts, whatever they return.
        ''' </summary>
        Public Shared Sub Edit()

            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

            ' Select Figure ...
            Dim oPrtObj As New PromptEntityOptions(vbCrLf & "DS> Select Figure:")
            Dim oPrtRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(oPrtObj)

            If oPrtRes.Status = 5100 Then

                ' Set Osnap 

                Dim iOSnap As Short = Application.GetSystemVariable("OSMODE")

                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap set to EndPoint ...", True)

                Application.SetSystemVariable("OSMODE", 1)

                Dim oPrtPt As New PromptPointOptions(vbCrLf & "DS> Edit Start Point:")
                Dim oPrtPtRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(oPrtPt)

                If oPrtPtRes.Status = 5100 Then

                    ' A temporary marker of size 10 at the pick; DrawClear removes the markers
                    ' after the prompts.
                    SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, oPrtPtRes.Value, 10)

                    Dim oPrtPt2 As New PromptPointOptions(vbCrLf & "DS> Edit End Point:")
                    Dim oPrtPtRes2 As PromptPointResult = SupExtEditor.ActEdt.GetPoint(oPrtPt2)

                    If oPrtPtRes2.Status = 5100 Then

                        SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, oPrtPtRes2.Value, 10)

                        Dim oPrtKey As New PromptKeywordOptions(vbCrLf & "DS> Option:")

                        oPrtKey.Keywords.Add("Vertical")
                        ' Vertical is the only keyword; the value stored under FigVtxEdt/PriOpt
                        ' becomes the default.
                        oPrtKey.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", "FigVtxEdt", "PriOpt", "Vertical")
                        Dim oPrtRes1 As PromptResult = SupExtEditor.ActEdt.GetKeywords(oPrtKey)

                        If oPrtRes1.Status = 5100 Or oPrtRes1.Status = -5005 Then ' RETURN

                            GenRegistry.RegPutValue("TaltaZa", "FigVtxEdt", "PriOpt", oPrtRes1.StringResult)

                            Dim oPrtDist As PromptDoubleOptions, oPrtDistRes As PromptDoubleResult

                            Select Case oPrtRes1.StringResult

                                Case "Vertical"

                                    oPrtDist = New PromptDoubleOptions(vbCrLf & "DS> Vertical Distance:")
                                    ' AllowNone with a stored default lets the last vertical
                                    ' distance be reused; it is read from and saved to VerDis.
                                    oPrtDist.AllowNone = True : oPrtDist.DefaultValue = CDbl(GenRegistry.RegGetValue("TaltaZa", "FigVtxEdt", "VerDis", 0.0))
                                    oPrtDistRes = SupExtEditor.ActEdt.GetDouble(oPrtDist)

                                    If oPrtDistRes.Status = 5100 Then ' ENTER
                                        GenRegistry.RegPutValue("TaltaZa", "FigVtxEdt", "VerDis", oPrtDistRes.Value)

                                        ' Only positive values change the figure; zero and
                                        ' negative values both give the nothing-to-do message.
                                        If oPrtDistRes.Value > 0.0 Then

                                            ' * The vertices from the first pick to the second go up by the distance
                                            Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                                Dim oEnt As Entity = DirectCast(oPrtRes.ObjectId.GetObject(OpenMode.ForWrite), Entity)
                                                Dim oData As List(Of Vertex3d) = GenFigures.GetData(oEnt)
                                                ' Both picks must match vertices of the figure. If
                                                ' either does not, nothing changes, but the
                                                ' transaction still commits.
                                                Dim oBeg As Integer = Vertex3dList.IndexOf(oData, oPrtPtRes.Value)
                                                Dim oEnd As Integer = Vertex3dList.IndexOf(oData, oPrtPtRes2.Value)
                                                If oBeg >= 0 AndAlso oEnd >= 0 Then
                                                    ' Min and Max make the pick order irrelevant and
                                                    ' include both ends. Example: picks at vertices 5
                                                    ' and 2 with distance 1.5 raise vertices 2, 3, 4 and
                                                    ' 5 by 1.5.
                                                    For oIndex As Integer = Math.Min(oBeg, oEnd) To Math.Max(oBeg, oEnd)
                                                        oData(oIndex).Point += New Vector3d(0, 0, oPrtDistRes.Value)
                                                    Next
                                                    ' SetData writes back the whole list, unchanged
                                                    ' vertices included.
                                                    GenFigures.SetData(oEnt, oData)
                                                End If
                                                oDBTrans.Commit()
                                            End Using

                                        Else
                                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Value Zero, Nothing to Do !!!", True)
                                        End If

                                    End If

                            End Select

                        End If

                    End If

                    ' Clears both triangle markers once the prompts are done.
                    SupExtEditor.DrawClear(SupExtEditor.ActEdt)

                End If

                ' Runs after the point prompts whatever their outcome, restoring the snap setting
                ' saved before OSMODE was forced to endpoint.
                Application.SetSystemVariable("OSMODE", iOSnap)

            End If

        End Sub

    End Class

#End Region

End Module
