' Commands that edit drawing figures: one replaces runs of closely spaced vertices that lie on a
' circle with single bulged vertices, one reverses figures while keeping a closed figure's start
' vertex, one scales a figure about a base point to a target area or length, and one moves an end
' vertex of a picked segment. Each command prompts through the active editor, reads vertices with
' GenFigures.GetData, changes them, and writes them back with GenFigures.SetData or a transform
' inside one transaction that is committed at the end. The method keyword chosen in Scale and
' Segment is stored in the registry and offered as the default next time. When
' MapDefault.DisGlyTog is set, temporary markers show what was used or changed.
Option Explicit

Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput

Partial Friend Module FigCmdUtils
    ''' <summary>
    ''' Finds stretches of each selected figure whose consecutive vertices are much closer together
    ''' than the figure's overall length, checks whether they fit one circular arc, and rebuilds the
    ''' vertex list with one bulged vertex per arc.
    ''' </summary>
    Public Sub RestoreArcs()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim strCom As String = "FigResArc"
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
        Dim colFltTyp As New List(Of TypedValue)
        ' The DXF start-code filter limits the selection to these entity type names before any
        ' figure is opened.
        colFltTyp.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Dim objFltSet As New SelectionFilter(colFltTyp.ToArray)
        Dim slrTin As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(objFltSet)
        If slrTin.Status = PromptStatus.OK Then
            Dim intRes As Integer = 0
            Dim intCnt As Integer = 0
            Dim intPer As Integer
            Dim intLast As Integer
            Dim dblTol As Double
            Dim intBeg As Integer
            Dim intEnd As Integer
            Dim strTmp As String
            Dim colTmp As List(Of Integer)
            ' A run must span at least this many point steps before an arc fit is tried, so short
            ' runs are kept as plain vertices.
            Dim intMax As Integer = 5
            Dim colVal As List(Of String)
            Dim colStr As List(Of String)
            Dim blnEdit As Boolean
            Dim colVrt As List(Of Vertex3d)
            Dim intSkp As Integer
            Dim blnAdd As Boolean
            Dim colRes As List(Of Integer)
            Dim intChk As Integer
            Dim pir As DotNetSupp.GenInteger.IntegerPair
            Dim perBeg As Point3d
            Dim perEnd As Point3d
            Dim perMid As Point3d
            Dim mid As Integer
            Dim arc3d As CircularArc3d
            Dim beg As Integer
            Dim end_Renamed As Integer
            Dim lenChk As List(Of Boolean)
            Dim tstPnt As PointOnCurve3d
            Dim tstDst As Double
            Dim indPnt As Integer
            Dim ptrVrt As Vertex3d
            Dim tmpSeg As Segment
            Dim dspPnt As Point3d

            Dim dspPen As New List(Of Point3d)
            Dim colSeg As New List(Of Segment)
            ' The ids are copied into a list so the progress percentage can divide by their count.
            Dim colObj As New List(Of ObjectId)(slrTin.Value.GetObjectIds)
            Using trsDwg As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For Each tmpObj As ObjectId In colObj
                    Dim entFig As Entity = DirectCast(trsDwg.GetObject(tmpObj, OpenMode.ForRead), Entity)
                    Dim colVer As List(Of Vertex3d) = GenFigures.GetData(entFig)
                    Dim colPnt As List(Of Point3d) = SupExtEntity.Points(entFig, New PointParms)

                    ' The path length is measured before the closing point is appended, so the
                    ' density test below uses the figure's own length.
                    Dim vtxLen As Double = SupExtPoint3d.Length(colPnt, False)
                    ' For a closed figure the point at index 1 is appended after the last point,
                    ' so the distance list and the walk below continue past the end back into the
                    ' start.
                    If SupExtEntity.IsClosed(entFig) Then colPnt.Add(colPnt(1))
                    ' colPntDst(i) is the step length from point i to point i + 1.
                    Dim colPntDst As List(Of Double) = SupExtPoint3d.Distances(colPnt)
                    ' The tolerance is 1.75 times the shortest step, and it is used both to mark
                    ' short steps and as the allowed deviation from a fitted arc.
                    dblTol = DotNetSupp.GenDouble.Minimum(colPntDst) * 1.75
                    Dim colChr As New List(Of DotNetSupp.GenInteger.IntegerPair)
                    ' Only figures whose length is more than ten tolerances get arc detection. For
                    ' example, with a shortest step of 2 the tolerance is 3.5, so the figure must
                    ' be longer than 35.
                    If (vtxLen / dblTol) > 10 Then
                        colTmp = New List(Of Integer)
                        ' Step indices that are no longer than the tolerance are collected as
                        ' candidate chord steps of an arc.
                        For idx As Integer = 0 To colPntDst.Count - 1
                            If colPntDst(idx) <= dblTol Then colTmp.Add(idx)
                        Next
                        ' The indices are packed into a comma-separated range string, and only the
                        ' dashed entries (consecutive runs) become candidate pairs, while isolated
                        ' short steps are dropped.
                        strTmp = Points.RangeString(colTmp)
                        colVal = New List(Of String)(strTmp.Split(","c))
                        For Each strTmp In colVal
                            If strTmp.Contains("-") Then
                                colStr = New List(Of String)(strTmp.Split("-"c))
                                ' A run of steps 3 to 9 touches points 3 to 10, and this code
                                ' turns it into the point pair (2, 9). A start of 0 would go to -1
                                ' and is clamped to 0 below.
                                intBeg = CInt(colStr(0) - 1) ' - 1 To include the last good point
                                intEnd = CInt(colStr(1) - 0) ' - 0 To include the first good point
                                If intBeg < 0 Then intBeg = 0
                                colChr.Add(New DotNetSupp.GenInteger.IntegerPair(intBeg, intEnd))
                            End If
                        Next
                    End If
                    ' Figures with no candidate runs are left untouched and only count toward
                    ' progress.
                    If colChr.Count > 0 Then
                        blnEdit = False
                        colRes = New List(Of Integer)
                        colVrt = New List(Of Vertex3d)
                        intSkp = 0
                        ' The walk visits point indices in order and either emits a plain vertex
                        ' and steps by one, or emits an arc vertex and jumps to the arc's end
                        ' point. It stops at the last point, which is handled after the loop.
                        While intSkp <> colPnt.Count - 1
                            blnAdd = True
                            ' RangeOf returns the index of the pair that contains the current
                            ' point, or -1 when there is none.
                            intChk = DotNetSupp.GenInteger.RangeOf(colChr, intSkp)
                            ' Pairs already turned into arcs are skipped. After a jump the walk
                            ' lands on the pair's end point, which still lies inside that pair,
                            ' and without this check the same arc would be emitted again at that
                            ' point.
                            If intChk > -1 AndAlso Not colRes.Contains(intChk) Then
                                pir = colChr(intChk)
                                ' The pair (2, 9) spans 7 steps and passes the minimum of 5, while
                                ' (2, 5) spans 3 and is left as plain vertices.
                                If DotNetSupp.GenInteger.Subtract(pir.Item2, pir.Item1) >= intMax Then
                                    beg = pir.Item1 : end_Renamed = pir.Item2
                                    perBeg = colPnt(beg)
                                    perEnd = colPnt(end_Renamed)
                                    ' The middle point comes from integer division, so the pair
                                    ' (2, 9) uses point 2 + 7 \ 2 = 5.
                                    mid = beg + (end_Renamed - beg) \ 2
                                    perMid = colPnt(mid)
                                    ' The arc passes exactly through the first, middle and last
                                    ' points of the run. The loop below then tests every point of
                                    ' the run against it.
                                    arc3d = New CircularArc3d(perBeg, perMid, perEnd)
                                    lenChk = New List(Of Boolean)
                                    ' Each point's distance to its closest point on the arc is
                                    ' compared with the same tolerance. A single point farther
                                    ' away rejects the whole run.
                                    For idx As Integer = beg To end_Renamed
                                        tstPnt = arc3d.GetClosestPointTo(colPnt(idx))
                                        tstDst = ExtMath.Distance(tstPnt.Point, colPnt(idx), False)
                                        lenChk.Add(tstDst <= dblTol)
                                    Next
                                    If DotNetSupp.GenBoolean.AllTrue(lenChk) Then
                                        ptrVrt = New Vertex3d
                                        ' The bulge goes on the run's start vertex, so the
                                        ' polyline segment from this vertex to the next emitted
                                        ' vertex (the run's end point) is drawn as the fitted arc.
                                        ptrVrt.Bulge = ExtCircularArc.BulgeFactor(arc3d)
                                        ptrVrt.Point = colPnt(beg)
                                        colVrt.Add(ptrVrt)
                                        ' Two radial segments from the centre to the arc's ends
                                        ' are stored only for the marker display after the
                                        ' transaction.
                                        colSeg.Add(New Segment(arc3d.Center, perBeg, 0))
                                        colSeg.Add(New Segment(arc3d.Center, perEnd, 0))

                                        ' The centre and each run point are queued as dot markers,
                                        ' and CheckAdd is used for the run points.
                                        dspPen.Add(arc3d.Center)
                                        For indPnt = beg To end_Renamed
                                            SupExtPoint3d.CheckAdd(dspPen, colPnt(indPnt))
                                        Next
                                        colRes.Add(intChk)
                                        ' The walk jumps to the arc's end point without emitting
                                        ' it. On the next pass that point either starts another
                                        ' arc or is emitted as a plain vertex.
                                        intSkp = end_Renamed
                                        blnAdd = False
                                        blnEdit = True
                                        intRes = intRes + 1
                                    End If
                                End If
                            End If
                            ' This branch is reached when no pair matches, the pair was already
                            ' used, the run is too short, or the fit failed.
                            If blnAdd Then
                                colVrt.Add(New Vertex3d(colPnt(intSkp)))
                                intSkp = intSkp + 1
                            End If
                        End While
                        ' The walk stops on the last point, so an open figure gets it here.
                        If Not SupExtEntity.IsClosed(entFig) Then colVrt.Add(New Vertex3d(colPnt(colPnt.Count - 1)))
                        ' Figures with no accepted arc are not written back. Rewritten figures are
                        ' given colour index 1 so they stand out.
                        If blnEdit Then
                            GenFigures.SetData(entFig, colVrt)
                            entFig.ColorIndex = 1
                        End If
                    End If
                    intCnt = intCnt + 1
                    ' The status text and DoEvents run only when the whole percentage changes,
                    ' which keeps the updates to at most about one hundred per selection.
                    intPer = CInt((intCnt / colObj.Count) * 100)
                    If intPer <> intLast Then
                        SupExtEditor.SetStatus(SupExtEditor.ActEdt, CStr(intPer) & "% Complete")
                        intLast = intPer
                        DotNetSupp.GenSystem.DoEvents()
                    End If
                Next
                ' All rewritten figures are committed together, after every selected figure has
                ' been processed.
                trsDwg.Commit()
            End Using
            SupExtEditor.SetStatus(SupExtEditor.ActEdt, "")
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Restored (" & intRes & ") Arcs on (" & CStr(colObj.Count) & ") Figures.", True)
            ' The stored radial lines and dots are only drawn when at least one arc was restored
            ' and markers are enabled.
            If intRes > 0 AndAlso MapDefault.DisGlyTog Then
                For Each tmpSeg In colSeg
                    SupExtEditor.DrawLine(SupExtEditor.ActEdt, tmpSeg.BegPnt, tmpSeg.EndPnt, 4)
                Next
                For Each dspPnt In dspPen
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, dspPnt, 2)
                Next
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Use GMCLEAR to remove temporary markers !!!", True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reverses the direction of every selected figure. A closed figure is then given its original
    ''' first vertex back as its start.
    ''' </summary>
    Public Sub Reverse()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
        Dim colFltTyp As New List(Of TypedValue)
        colFltTyp.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Dim objFltSet As New SelectionFilter(colFltTyp.ToArray)
        Dim slrTin As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(objFltSet)

        If slrTin.Status = PromptStatus.OK Then
            Dim trsDwg As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Using (trsDwg)
                For Each tmpObj As ObjectId In slrTin.Value.GetObjectIds
                    Dim entFig As Entity = DirectCast(tmpObj.GetObject(OpenMode.ForWrite), Entity)
                    ' The original points are captured before reversing, because colPnt(0) is
                    ' needed as the old start afterwards.
                    Dim colPnt As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(entFig))
                    ' FigReverse and FigOrigin receive the object id, not the opened entity, and
                    ' they run inside the open transaction.
                    GenFigures.FigReverse(tmpObj)
                    If SupExtEntity.IsClosed(entFig) Then
                        ' Without this step a reversed closed figure would begin at a different
                        ' vertex. FigOrigin is given the old first point so the start stays where
                        ' it was.
                        GenFigures.FigOrigin(tmpObj, colPnt(0))
                    End If
                Next
                trsDwg.Commit()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Scales one Line, Polyline or Polyline3d uniformly about a picked base point, so that its
    ''' area or length matches a typed target.
    ''' </summary>
    Public Sub Scale()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim perFig As New PromptEntityOptions(vbLf & "DS> Select Figure:")
        perFig.SetRejectMessage(vbLf & "DS> Selection Error !")
        perFig.AddAllowedClass(GetType(Line), True)
        perFig.AddAllowedClass(GetType(Polyline), True)
        perFig.AddAllowedClass(GetType(Polyline3d), True)
        Dim resFig As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(perFig)
        If resFig.Status = PromptStatus.OK Then
            Dim perBas As New PromptPointOptions(vbCrLf & "DS> Base Point:")
            Dim resBas As PromptPointResult = SupExtEditor.ActEdt.GetPoint(perBas)
            If resBas.Status = PromptStatus.OK Then
                Using trsDwg As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim objFig As ObjectId = resFig.ObjectId
                    Dim entFig As Entity = DirectCast(trsDwg.GetObject(objFig, OpenMode.ForWrite), Entity)
                    Dim colPnt As List(Of Vertex3d) = GenFigures.GetData(entFig)
                    Dim perMod As New PromptKeywordOptions(vbCrLf & "DS> Method:")
                    perMod.Keywords.Add("Area")
                    perMod.Keywords.Add("Length")
                    ' The method last used is read from the registry with "Area" as the fallback,
                    ' and the chosen method is written back after the prompt.
                    perMod.Keywords.Default = CStr(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigSclOpt", "PrcMth", "Area"))
                    Dim resMod As PromptResult = SupExtEditor.ActEdt.GetKeywords(perMod)
                    If resMod.Status = PromptStatus.OK Or resMod.Status = PromptStatus.Keyword Then
                        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigSclOpt", "PrcMth", resMod.StringResult)
                        If MapDefault.DisGlyTog Then SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, resBas.Value, 10)
                        ' The typed target defaults to the figure's current value, so accepting
                        ' the default leaves it equal and the fuzzy check skips any transform.
                        Select Case resMod.StringResult
                            Case "Area"
                                Dim dblAct As Double = Vertex3dList.Area(colPnt)
                                Dim perAre As New PromptDoubleOptions(vbCrLf & "DS> Target Area:")
                                perAre.DefaultValue = dblAct
                                Dim resAre As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(perAre)
                                If resAre.Status = PromptStatus.OK Then
                                    Dim dblTgt As Double = resAre.Value
                                    If Not DotNetSupp.GenDouble.FuzzEqual(dblTgt, dblAct, 0.00000001) Then
                                        ' Area grows with the square of a linear scale, so the
                                        ' factor is the square root of the ratio. For example,
                                        ' going from an area of 100 to 400 gives a factor of 2.
                                        Dim dblSfc As Double = System.Math.Sqrt(dblTgt / dblAct)
                                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Applying Scale Factor: " & dblSfc.ToString, True)
                                        entFig.TransformBy(Matrix3d.Scaling(dblSfc, resBas.Value))
                                    End If
                                End If
                            Case "Length"
                                Dim dblAct As Double = Vertex3dList.Length(colPnt)
                                Dim perLen As New PromptDoubleOptions(vbCrLf & "DS> Target Length:")
                                perLen.DefaultValue = dblAct
                                Dim resLen As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(perLen)
                                If resLen.Status = PromptStatus.OK Then
                                    Dim dblTgt As Double = resLen.Value
                                    If Not DotNetSupp.GenDouble.FuzzEqual(dblTgt, dblAct, 0.00000001) Then
                                        ' Length scales linearly, so going from a length of 50 to
                                        ' 75 gives a factor of 1.5.
                                        Dim dblSfc As Double = (dblTgt / dblAct)
                                        entFig.TransformBy(Matrix3d.Scaling(dblSfc, resBas.Value))
                                    End If
                                End If
                        End Select
                    End If
                    ' The base-point triangle is cleared even when the method or value prompt was
                    ' cancelled. The commit also runs then, with nothing changed.
                    If MapDefault.DisGlyTog Then SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                    trsDwg.Commit()
                End Using
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves one end vertex of a picked segment on an open Line or Polyline3d. The vertex slides
    ''' along the segment's plan direction from the other, fixed vertex, to a new 3D length, a new
    ''' elevation, or the point where the segment meets a surface.
    ''' </summary>
    Public Sub Segment()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim perFig As New PromptEntityOptions(vbLf & "DS> Select Figure Segment:")
        perFig.SetRejectMessage(vbLf & "DS> Selection Error !")
        perFig.AddAllowedClass(GetType(Teigha.DatabaseServices.Line), True)
        perFig.AddAllowedClass(GetType(Polyline3d), True)
        Dim resFig As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(perFig)
        If resFig.Status = PromptStatus.OK Then
            Dim objFig As ObjectId = resFig.ObjectId
            Dim ptrSel As Point3d = resFig.PickedPoint
            Dim blnPass As Boolean = True
            Using trsDwg As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim entFig As Entity = DirectCast(trsDwg.GetObject(objFig, OpenMode.ForWrite), Entity)
                ' Closed figures and figures that ClosesBad rejects get only a message. The
                ' transaction is still committed, with nothing changed.
                If Not SupExtEntity.IsClosed(entFig) Then
                    Dim colPnt As List(Of Vertex3d) = GenFigures.GetData(entFig)
                    If Not Vertex3dList.ClosesBad(colPnt) Then
                        Dim dblSeg As Double = SupExtCurve.Segment(DirectCast(entFig, Curve), ptrSel)
                        ' dblFrc is the fractional part of the pick's segment parameter, such as
                        ' 0.3 for a parameter of 2.3.
                        Dim dblFrc As Double = dblSeg - Fix(dblSeg)
                        Dim intBeg As Integer
                        Dim intEnd As Integer
                        ' The pick's segment parameter decides which vertex moves. The one nearer
                        ' the pick becomes intBeg and is moved, and the other stays fixed.
                        ' Example: 2.3 moves vertex 2 and keeps 3, 2.7 moves vertex 3 and keeps 2,
                        ' and exactly 2.0 moves vertex 2 and keeps vertex 1. At exactly 0 the first
                        ' vertex moves and vertex 1 stays, as there is no vertex before it.
                        If dblFrc = 0 AndAlso dblSeg > 0 Then
                            intBeg = CInt(Fix(dblSeg) - 0) ' Beg
                            intEnd = CInt(Fix(dblSeg) - 1) ' End
                        ElseIf dblFrc < 0.5 Then
                            intBeg = CInt(Fix(dblSeg) + 0) ' Beg
                            intEnd = CInt(Fix(dblSeg) + 1) ' End
                        Else
                            intBeg = CInt(Fix(dblSeg) + 1) ' Beg
                            intEnd = CInt(Fix(dblSeg) + 0) ' End
                        End If
                        ' perBeg is the vertex that will move and perEnd is the fixed vertex. The
                        ' azimuth, plan distance and slope below are all measured from perEnd
                        ' toward perBeg.
                        Dim perBeg As Point3d = colPnt(intBeg).Point
                        Dim perEnd As Point3d = colPnt(intEnd).Point
                        Dim dblBeg As Double = ExtMath.Azimuth(perEnd, perBeg)
                        Dim dblDst As Double = ExtMath.Distance(perEnd, perBeg, False)
                        Dim dblSlp As Double = SupExtPoint3d.SlopeTo(perEnd, perBeg)

                        ' The markers show the fixed vertex as a dot, the pick as a plus, and the
                        ' moving vertex as an arrow pointing along the azimuth.
                        If MapDefault.DisGlyTog Then
                            SupExtEditor.DrawDot(SupExtEditor.ActEdt, perEnd, 10)
                            SupExtEditor.DrawPlus(SupExtEditor.ActEdt, ptrSel, 10)
                            SupExtEditor.DrawArrow(SupExtEditor.ActEdt, perBeg, dblBeg, 10)
                        End If

                        Dim perMod As New PromptKeywordOptions(vbCrLf & "DS> Method:")
                        perMod.Keywords.Add("Distance")
                        perMod.Keywords.Add("Elevation")
                        perMod.Keywords.Add("Surface")
                        perMod.Keywords.Default = CStr(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigExtEnd", "PrcMth", "Elevation"))
                        Dim resBye As PromptResult = SupExtEditor.ActEdt.GetKeywords(perMod)
                        If resBye.Status = PromptStatus.OK Or resBye.Status = PromptStatus.Keyword Then
                            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigExtEnd", "PrcMth", resBye.StringResult)
                            Select Case resBye.StringResult.ToUpper
                                Case "DISTANCE"
                                    ' dblTru is the 3D length of the segment and dblDst is its
                                    ' plan length, so the prompt compares the typed value with the
                                    ' 3D length.
                                    Dim dblTru As Double = ExtMath.Distance(perEnd, perBeg, True)
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Segment (3D): " & dblTru.ToString("0.000"), True)
                                    Dim perDst As New PromptDoubleOptions(vbCrLf & "DS> Distance (3D):")
                                    Dim resDst As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(perDst)
                                    If resDst.Status = PromptStatus.OK Then
                                        'http://en.wikipedia.org/wiki/Pythagorean_theorem
                                        Dim dblFrt As Double = dblTru / dblDst 'W/X, Fraction Of The True Length (Hypotenuse)
                                        Dim dblDlt As Double = perBeg.Z - perEnd.Z 'A, Delta Height
                                        Dim dblOff As Double = (resDst.Value / dblFrt) 'B, Offset Length
                                        ' Scaling the height change by the same plan ratio keeps
                                        ' the segment's grade unchanged.
                                        Dim dblZeu As Double = perEnd.Z + dblDlt * (dblOff / dblDst)
                                        colPnt(intBeg).Point = ExtMath.PntPolar(perEnd, dblBeg, dblOff, dblZeu)
                                    End If
                                Case "ELEVATION"
                                    ' The slope is used as a Boolean here, so a zero slope counts
                                    ' as flat. A flat segment can never reach another elevation
                                    ' along its grade, and it sets blnPass so that nothing is
                                    ' written.
                                    If dblSlp Then
                                        Dim perEld As New PromptDoubleOptions(vbCrLf & "DS> Elevation:")
                                        perEld.DefaultValue = perBeg.Z
                                        Dim resEld As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(perEld)
                                        If resEld.Status = PromptStatus.OK Then
                                            Dim dblDlt As Double = resEld.Value - perBeg.Z
                                            ' The height change divided by the slope gives the
                                            ' extra plan distance. For example, with a slope of
                                            ' 0.2, a plan length of 10 and a target 1 unit above
                                            ' the moving vertex, the adjustment is 5, so the
                                            ' vertex moves to 15 along the azimuth at the target
                                            ' elevation.
                                            Dim dblAdj As Double = (dblDlt / dblSlp)
                                            Dim dblOff As Double = dblDst + dblAdj
                                            Dim perInt As Point3d = ExtMath.PntPolar(perEnd, dblBeg, dblOff, resEld.Value)
                                            colPnt(intBeg).Point = perInt
                                        End If
                                    Else
                                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Flat Segment, Elevation Option Not Applicable !!!", True)
                                        blnPass = False
                                    End If
                                Case "SURFACE"
                                    Dim srfCur As Surfaces.SurfaceInfo = Surfaces.EditorSelect()
                                    If srfCur.ValRes Then
                                        ' The intersection is taken along the line from the fixed
                                        ' vertex through the moving one. If no valid point is
                                        ' returned, the vertex is left where it was.
                                        Dim perInt As Point3d = Surfaces.Intersection(srfCur.SurNam, perEnd, perBeg)
                                        If SupExtPoint3d.IsValid(perInt) Then
                                            ' New Segment Start Location
                                            colPnt(intBeg).Point = perInt
                                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Insersect: " & SupExtPoint3d.ToStringXYZ(perInt, "0.00"), True)
                                        End If
                                    End If
                            End Select
                            ' The vertex list is written back after every method except the
                            ' flat-elevation case. That includes cancelled prompts, where the list
                            ' is unchanged.
                            If blnPass Then GenFigures.SetData(entFig, colPnt)
                        End If
                    Else
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Selected Figure Is Improperly Closed !!!", True)
                    End If
                    ' Markers are cleared on both the success path and the improperly-closed path
                    ' before the commit.
                    If MapDefault.DisGlyTog Then SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                Else
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Selected Figure Is Closed !!!", True)
                End If
                trsDwg.Commit()
            End Using
        End If
    End Sub
End Module
