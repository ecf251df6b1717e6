' Two editor commands that work on selected arcs, lines, multilines, polylines, lightweight
' polylines and splines. JoinSegments turns each arc and line into an equivalent polyline,
' optionally groups all figures by layer, and passes each group to GenFigures.FigJoinSegs with a
' separation tolerance and a one-letter endpoint method. Mark gathers points from the selected
' figures by a chosen method inside a read-only transaction, then draws a marker at each point
' with SupExtEditor's drawing helpers. Both commands take their prompt defaults from the TaltaZa
' registry area and write the answers back, so each run starts from the previous run's choices.
Imports Bricscad.ApplicationServices
Imports Teigha.Colors
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.Windows
Imports System.Runtime.InteropServices
Imports Teigha.Colors.ColorMethod

Partial Module FigCmdUtils

    ''' <summary>
    ''' Converts the selection, groups it and joins it in one transaction, so a failure anywhere
    ''' undoes the conversions as well as the joins.
    ''' </summary>
    Public Sub JoinSegments()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Registry subkey shared by the three settings this command stores: MaxSep, PrcMth and
        ' PrcLay.
        Dim strObj As String = "FigSegJoi"

        SupExtEditor.ActEdt.WriteMessage(ControlChars.Lf + "DS> Select Figures ...")

        Dim tvsObj As Teigha.DatabaseServices.TypedValue
        Dim tvsLst As New List(Of TypedValue)
        ' All six entity types can be picked, but only ARC and LINE are converted below. The
        ' others reach FigJoinSegs as selected.
        tvsObj = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
        tvsLst.Add(tvsObj)
        Dim fltObj As New Bricscad.EditorInput.SelectionFilter(tvsLst.ToArray)

        Dim prsRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(fltObj)
        If prsRes.Status <> PromptStatus.OK Then Exit Sub

        Dim prdEnd As New PromptDoubleOptions(ControlChars.CrLf & "DS> Maximum Separation:")
        ' The stored separation is the prompt default. 0.25 is the fallback passed to RegGetValue.
        prdEnd.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", strObj, "MaxSep", 0.25)
        Dim prdRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(prdEnd)
        If prdRes.Status <> PromptStatus.OK Then Exit Sub

        Dim pkoEnd As New PromptKeywordOptions(ControlChars.CrLf & "DS> Endpoint:")
        pkoEnd.Keywords.Add("Average")
        pkoEnd.Keywords.Add("Connect")
        pkoEnd.Keywords.Add("Intersect")
        pkoEnd.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", strObj, "PrcMth", "Connect")
        Dim pkrMth As PromptResult = SupExtEditor.ActEdt.GetKeywords(pkoEnd)
        ' A keyword answer can come back as Keyword or OK, so both statuses are accepted. Any
        ' other status ends the command before anything is stored or changed.
        If Not (pkrMth.Status = PromptStatus.OK Or pkrMth.Status = PromptStatus.Keyword) Then Exit Sub

        Dim pkoPrc As New PromptKeywordOptions(ControlChars.CrLf & "DS> Process Layers Separately:")
        pkoPrc.Keywords.Add("Yes")
        pkoPrc.Keywords.Add("No")
        pkoPrc.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", strObj, "PrcLay", "No")
        Dim pkrPrc As PromptResult = SupExtEditor.ActEdt.GetKeywords(pkoPrc)
        If Not (pkrPrc.Status = PromptStatus.OK Or pkrPrc.Status = PromptStatus.Keyword) Then Exit Sub

        ' Settings are written only after every prompt is answered. Cancelling any prompt leaves
        ' the previously stored values in place.
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", strObj, "MaxSep", prdRes.Value)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", strObj, "PrcMth", pkrMth.StringResult)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", strObj, "PrcLay", pkrPrc.StringResult)

        ' Running count of objects still to be joined. It is reported to the user and reduced by
        ' each group's result.
        Dim intObj As Integer = 0

        Dim traTrn As Teigha.DatabaseServices.Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
        Try
            Dim rcdBlk As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

            ' A working copy of the selected ids. The loop below walks the original array while
            ' this list has arc and line ids swapped for their new polylines.
            Dim lstAll As New List(Of ObjectId)(prsRes.Value.GetObjectIds)

            For Each idOTl As ObjectId In prsRes.Value.GetObjectIds
                Dim arcArc As Arc
                Dim plyPly As Polyline
                ' The class name is checked on the id, so only arcs and lines are opened for
                ' write. Every other type is left untouched.
                If idOTl.ObjectClass.Name = "AcDbArc" Then
                    plyPly = New Polyline()
                    arcArc = idOTl.GetObject(OpenMode.ForWrite)
                    ' The arc is rebuilt through its start, middle and end points so that
                    ' BulgeFactor can give the bulge for the first vertex. The closing vertex gets
                    ' bulge 0 because it ends the open two-vertex polyline.
                    Dim arcE As New CircularArc3d(arcArc.StartPoint, SupExtArc.MidPoint(arcArc), arcArc.EndPoint)
                    plyPly.AddVertexAt(0, SupExtPoint3d.To2D(arcArc.StartPoint), ExtCircularArc.BulgeFactor(arcE), 0, 0)
                    plyPly.AddVertexAt(1, SupExtPoint3d.To2D(arcArc.EndPoint), 0, 0, 0)
                    ' Copies the original entity's properties, such as layer, so the layer
                    ' grouping below still places the replacement correctly.
                    plyPly.SetPropertiesFrom(arcArc)
                    SupExtEditor.ActSpc.AppendEntity(plyPly)
                    ' Registers the new polyline with the transaction so that it is kept on Commit
                    ' or discarded with everything else if the transaction is disposed without
                    ' committing.
                    traTrn.AddNewlyCreatedDBObject(plyPly, True)
                    ' Swaps the id so that grouping and joining see the polyline, not the arc that
                    ' is erased next.
                    lstAll.Remove(arcArc.ObjectId)
                    lstAll.Add(plyPly.ObjectId)
                    arcE.Dispose()
                    arcArc.Erase()
                ElseIf idOTl.ObjectClass.Name = "AcDbLine" Then
                    plyPly = New Polyline()
                    Dim linLin As Line = idOTl.GetObject(OpenMode.ForWrite)
                    plyPly.AddVertexAt(0, SupExtPoint3d.To2D(linLin.StartPoint), 0, 0, 0)
                    plyPly.AddVertexAt(1, SupExtPoint3d.To2D(linLin.EndPoint), 0, 0, 0)
                    plyPly.SetPropertiesFrom(linLin)
                    SupExtEditor.ActSpc.AppendEntity(plyPly)
                    traTrn.AddNewlyCreatedDBObject(plyPly, True)
                    lstAll.Remove(linLin.ObjectId)
                    lstAll.Add(plyPly.ObjectId)
                    linLin.Erase()
                End If
            Next

            ' Keyed by layer name. SortedDictionary makes the groups run in alphabetical layer
            ' order.
            Dim sdiLay As New SortedDictionary(Of String, List(Of ObjectId))
            ' With "Yes", each id is read once to find its layer and is appended to that layer's
            ' list. The first id on a layer creates the list.
            If pkrPrc.StringResult = "Yes" Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Separating Object Layers ...", False)
                For Each idOTl As ObjectId In lstAll
                    Dim entAll As Entity = idOTl.GetObject(OpenMode.ForRead)
                    If Not sdiLay.ContainsKey(entAll.Layer) Then
                        sdiLay.Add(entAll.Layer, New List(Of ObjectId)(New ObjectId() {idOTl}))
                    Else
                        sdiLay(entAll.Layer).Add(idOTl)
                    End If
                    intObj = intObj + 1
                Next
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Separating Object Layers ... Done.", True)
            Else
                ' With "No", every figure goes into a single group under the key "ALL", so
                ' FigJoinSegs can join across layers.
                sdiLay.Add("ALL", New List(Of ObjectId)(lstAll))
                intObj = intObj + lstAll.Count
            End If

            Dim lstFig As New List(Of ObjectId)

            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Total (" & intObj & ") Objects Remaining ...", False)
            ' Each group is joined independently, so figures on different layers are never joined
            ' together when layers are processed separately.
            For Each kvpFig As KeyValuePair(Of String, List(Of ObjectId)) In sdiLay
                SupExtEditor.SetStatus(SupExtEditor.ActEdt, kvpFig.Key)
                ' Only the first letter of the keyword is passed ("A", "C" or "I"). The count of
                ' the returned list is treated as the number of objects handled from this group.
                lstFig = GenFigures.FigJoinSegs(kvpFig.Value, prdRes.Value, pkrMth.StringResult.Substring(0, 1))
                intObj = intObj - lstFig.Count
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Total (" & intObj & ") Objects Remaining ...", False)
                ' Lets the editor refresh the progress echo and status between groups.
                DotNetSupp.GenSystem.DoEvents()
            Next
            ' The final echo always reports zero remaining, whatever the running count reached.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Total (0) Objects Remaining ... Done.", True)

            SupExtEditor.SetStatus(SupExtEditor.ActEdt, "")

            ' Commit is reached only if no exception occurred. Otherwise Finally disposes the
            ' uncommitted transaction, dropping the new polylines and restoring the erased arcs
            ' and lines.
            traTrn.Commit()
        Finally
            If traTrn IsNot Nothing Then traTrn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The symbol type and size come from the registry and can be changed only by a separate run
    ''' with the Type method. Every other method computes points and draws markers with the stored
    ''' symbol.
    ''' </summary>
    Public Sub Mark()

        ' Clears the markers drawn by an earlier run before new ones are added.
        SupExtEditor.DrawClear(SupExtEditor.ActEdt)
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        '#Region "Command-Input"

        Dim strSym As String = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigMrkTmp", "SymTyp", "Point")
        ' Marker size, defaulting to 10 when nothing is stored yet.
        Dim intSiz As Integer = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigMrkTmp", "SymSiz", 10)

        SupExtEditor.ActEdt.WriteMessage(ControlChars.Lf + "DS> Select Figures ...")

        Dim tvsObj As Teigha.DatabaseServices.TypedValue
        Dim tvsLst As New List(Of TypedValue)
        tvsObj = New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
        tvsLst.Add(tvsObj)
        Dim fltObj As New Bricscad.EditorInput.SelectionFilter(tvsLst.ToArray)

        Dim prsRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(fltObj)
        If prsRes.Status <> PromptStatus.OK Then Exit Sub

        Dim pkoMth As New PromptKeywordOptions(ControlChars.CrLf + "DS> Method:")
        pkoMth.Keywords.Add("Centroids")
        pkoMth.Keywords.Add("coMmon")
        pkoMth.Keywords.Add("Elevation")
        pkoMth.Keywords.Add("Origin")
        pkoMth.Keywords.Add("Surface")
        pkoMth.Keywords.Add("Type")
        pkoMth.Keywords.Add("Vertices")
        pkoMth.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigMrkTmp", "PrcMth", "Vertices")
        Dim pkrMth As PromptResult = SupExtEditor.ActEdt.GetKeywords(pkoMth)
        If Not (pkrMth.Status = PromptStatus.OK Or pkrMth.Status = PromptStatus.Keyword) Then Exit Sub

        ' Type only stores the chosen symbol and size for later runs, then exits. No figures are
        ' examined and nothing is drawn.
        If pkrMth.StringResult = "Type" Then

            Dim pkoSym As New PromptKeywordOptions(ControlChars.CrLf + "DS> Symbol:")
            pkoSym.Keywords.Add("Dot")
            pkoSym.Keywords.Add("Point")
            pkoSym.Keywords.Add("Square")
            pkoSym.Keywords.Add("Triangle")
            pkoSym.Keywords.Default = strSym
            Dim pkrSym As PromptResult = SupExtEditor.ActEdt.GetKeywords(pkoSym)
            If Not (pkrSym.Status = PromptStatus.OK Or pkrSym.Status = PromptStatus.Keyword) Then Exit Sub

            Dim pioSiz As New PromptIntegerOptions(ControlChars.CrLf + "DS> Size:")
            pioSiz.DefaultValue = intSiz
            Dim pirSiz As PromptIntegerResult = SupExtEditor.ActEdt.GetInteger(pioSiz)
            If pirSiz.Status <> PromptStatus.OK Then Exit Sub

            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigMrkTmp", "SymTyp", pkrSym.StringResult)
            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigMrkTmp", "SymSiz", pirSiz.Value)

            strSym = pkrSym.StringResult
            intSiz = pirSiz.Value

            Exit Sub

        Else

            ' Only marking methods are remembered as the default, so Type never becomes the
            ' preselected answer.
            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigMrkTmp", "PrcMth", pkrMth.StringResult)

        End If
        '#End Region

        '#Region "Main-Function"
        Dim lstVal As New List(Of Double)
        ' Points to mark. lstVal holds a matching azimuth per point, but only the Origin method
        ' fills it.
        Dim lstPnt As New List(Of Point3d)
        ' The figures are only read. The transaction is disposed in Finally without Commit, so the
        ' drawing is never changed.
        Dim traTrn As Teigha.DatabaseServices.Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
        Try
            Select Case pkrMth.StringResult
                Case "Centroids"
                    Dim entFig As Entity
                    For Each idOTl As ObjectId In prsRes.Value.GetObjectIds
                        entFig = traTrn.GetObject(idOTl, OpenMode.ForRead)
                        ' One point per figure: the centroid of its vertices, using the
                        ' AlwaysInside method.
                        lstPnt.Add(SupExtPoint3d.Centroid(Vertex3dList.Points(GenFigures.GetData(entFig)), SupExtPoint3d.CentroidMethod.AlwaysInside))
                    Next
                Case "coMmon"

                    Dim lstPts As New List(Of Point3d)
                    Dim entFig As Entity
                    For Each idOTl As ObjectId In prsRes.Value.GetObjectIds
                        entFig = traTrn.GetObject(idOTl, OpenMode.ForRead)
                        lstPts.AddRange(Vertex3dList.Points(GenFigures.GetData(entFig)))
                    Next
                    ' Sorting by XY must place points with equal X and Y next to each other for
                    ' the run scan below to find them.
                    lstPts.Sort(AddressOf SupExtPoint3d.Point3dByXY)

                    Dim intSta As Integer = 0
                    Dim intCnt As Integer = 0

                    ' Scans runs of equal X and Y, ignoring Z, with exact comparison and no
                    ' tolerance. A point shared by two or more vertices is marked once. Example:
                    ' sorted (0,0),(0,0),(1,2),(3,3),(3,3) marks (0,0) when (1,2) breaks its run,
                    ' skips (1,2) because its count is 0, and leaves (3,3) to the check after the
                    ' loop.
                    For intOrg As Integer = 1 To lstPts.Count - 1

                        Dim blnCom As Boolean = False

                        If lstPts(intOrg).X = lstPts(intSta).X Then
                            If lstPts(intOrg).Y = lstPts(intSta).Y Then
                                blnCom = True
                            End If
                        End If

                        If blnCom Then
                            intCnt = intCnt + 1
                        Else
                            If intCnt > 0 Then
                                lstPnt.Add(lstPts(intSta))
                            End If
                            intSta = intOrg
                            intCnt = 0
                        End If
                    Next
                    ' The last run is never broken inside the loop, so it is flushed here.
                    If intCnt > 0 Then
                        lstPnt.Add(lstPts(intSta))
                    End If
                Case "Elevation"
                    '#Region "Command-Input"
                    Dim pdoElv As New PromptDoubleOptions(ControlChars.CrLf + "DS> Elevation:")
                    Dim pdrElv As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(pdoElv)
                    ' Cancelling the elevation prompt leaves lstPnt empty, so nothing is drawn.
                    If pdrElv.Status <> PromptStatus.OK Then Exit Select
                    '#End Region

                    Dim dblElv As Double = pdrElv.Value

                    Dim entFig As Entity
                    For Each idOTl As ObjectId In prsRes.Value.GetObjectIds
                        entFig = traTrn.GetObject(idOTl, OpenMode.ForRead)
                        Dim lstDat As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(entFig))
                        ' Figures for which IsFlat returns true are skipped. Only figures whose
                        ' vertices change in height can cross the requested elevation.
                        If Not SupExtPoint3d.IsFlat(lstDat, -1) Then
                            ' For closed figures, the first vertex is repeated so the closing
                            ' segment is also tested.
                            If SupExtEntity.IsClosed(entFig) Then lstDat.Add(lstDat(0))
                            For intInd As Integer = 0 To lstDat.Count - 2
                                Dim pnt3StaOrg As Point3d = lstDat(intInd + 0)
                                Dim pnt3EndOrg As Point3d = lstDat(intInd + 1)
                                ' Only segments whose start and end Z values bracket the elevation
                                ' yield a point.
                                If DotNetSupp.GenDouble.Between(dblElv, pnt3StaOrg.Z, pnt3EndOrg.Z) Then
                                    ' DistOnLine turns the elevation into a length along the
                                    ' segment, and PntOnLine measures that length from the
                                    ' segment's start to place the crossing point.
                                    Dim dblLenOnL As Double = SupExtPoint3d.DistOnLine(pnt3StaOrg, pnt3EndOrg, dblElv)
                                    Dim pnt3XyzOrg As Point3d = ExtMath.PntOnLine(pnt3StaOrg, pnt3EndOrg, dblLenOnL)
                                    lstPnt.Add(pnt3XyzOrg)
                                End If
                            Next
                        End If
                    Next
                Case "Origin"
                    Dim entFig As Entity
                    For Each idOTl As ObjectId In prsRes.Value.GetObjectIds
                        entFig = traTrn.GetObject(idOTl, OpenMode.ForRead)
                        Dim pnt3lst As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(entFig))
                        ' Each figure contributes its first vertex.
                        lstPnt.Add(pnt3lst(0))
                        If pnt3lst.Count > 1 Then
                            ' Azimuth from the first vertex toward the second, used later to
                            ' orient a pointer marker.
                            lstVal.Add(ExtMath.Azimuth(pnt3lst(0), pnt3lst(1)))
                        Else
                            ' -1 means there is no direction, so the output draws a plus instead
                            ' of a pointer.
                            lstVal.Add(-1)
                        End If
                    Next
                Case "Surface"
                    '#Region "Command-Input"
                    Dim surInf As Surfaces.SurfaceInfo = Surfaces.EditorSelect()
                    ' An invalid surface selection leaves lstPnt empty, so nothing is drawn.
                    If surInf.ValRes = False Then Exit Select
                    '#End Region

                    '#Region "Main-Function"
                    Dim entFig As Entity
                    For Each idOTl As ObjectId In prsRes.Value.GetObjectIds
                        entFig = idOTl.GetObject(OpenMode.ForRead)
                        Dim lstDat As List(Of Vertex3d) = GenFigures.GetData(entFig)
                        Dim lstPnt3 As List(Of Point3d) = Vertex3dList.Points(lstDat)
                        ' Each consecutive vertex pair is intersected with the named surface.
                        ' Unlike Elevation, no closing segment is added for closed figures.
                        For intInd As Integer = 0 To lstPnt3.Count - 2

                            Dim pnt3StaOrg As Point3d = lstPnt3(intInd + 0)
                            Dim pnt3EndOrg As Point3d = lstPnt3(intInd + 1)

                            Dim pnt3XyzOrg As Point3d = Surfaces.Intersection(surInf.SurNam, pnt3StaOrg, pnt3EndOrg)

                            ' Only intersections that IsValid accepts are kept, so segments that
                            ' miss the surface add nothing.
                            If SupExtPoint3d.IsValid(pnt3XyzOrg) Then lstPnt.Add(pnt3XyzOrg)
                        Next
                    Next
                    '#End Region
                Case "Vertices"
                    Dim entFig As Entity
                    For Each idOTl As ObjectId In prsRes.Value.GetObjectIds
                        entFig = traTrn.GetObject(idOTl, OpenMode.ForRead)
                        ' Every vertex of every figure is marked. Shared vertices are marked once
                        ' per figure.
                        lstPnt.AddRange(Vertex3dList.Points(GenFigures.GetData(entFig)))
                    Next
            End Select
        Finally
            If traTrn IsNot Nothing Then traTrn.Dispose()
        End Try

        '#End Region

        '#Region "Command-Output"
        If lstPnt.Count > 0 Then
            ' The symbol comes from the registry, set by an earlier Type run or the "Point"
            ' default.
            Select Case strSym
                Case "Dot"
                    For Each pntOrg As Point3d In lstPnt
                        SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntOrg, intSiz)
                    Next
                Case "Point"
                    ' The counts match only when Origin has filled lstVal with one value per
                    ' point. Every other method leaves lstVal empty, so its points fall through to
                    ' plain plus markers.
                    If lstVal.Count = lstPnt.Count Then
                        For intPnt As Integer = 0 To lstPnt.Count - 1
                            ' A non-negative azimuth draws a pointer in that direction. The -1
                            ' value for single-vertex figures draws a plus.
                            If lstVal(intPnt) >= 0 Then
                                SupExtEditor.DrawPointer(SupExtEditor.ActEdt, lstPnt(intPnt), lstVal(intPnt), intSiz)
                            Else
                                SupExtEditor.DrawPlus(SupExtEditor.ActEdt, lstPnt(intPnt), intSiz)
                            End If
                        Next
                    Else
                        For Each pntOrg As Point3d In lstPnt
                            SupExtEditor.DrawPlus(SupExtEditor.ActEdt, pntOrg, intSiz)
                        Next
                    End If
                Case "Square"
                    For Each pntOrg As Point3d In lstPnt
                        SupExtEditor.DrawSquare(SupExtEditor.ActEdt, pntOrg, intSiz)
                    Next
                Case "Triangle"
                    For Each pntOrg As Point3d In lstPnt
                        SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, pntOrg, intSiz)
                    Next
            End Select
        End If
        '#End Region

    End Sub

End Module
