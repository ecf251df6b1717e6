' Assigns elevations to the vertices of a picked polyline, line, 3D polyline or spline, or reports
' station, elevation and grade between those vertices. After the figure is chosen, a remembered
' method keyword picks the path. Elevations interpolates by distance along the figure between two
' picked vertices. Grade walks a fixed percent slope from a start elevation, proJect takes heights
' from a straight 3D line, and Plane intersects vertical lines with a sloped plane. Report fills a
' grid instead of editing. The vertex list from GenFigures.GetData is edited by the chosen method
' and written back through GenFigures.SetElevList, inside one transaction committed at the end,
' while OSMODE and OSNAPZ are changed for picking and then restored.
Imports System.Drawing
Imports System.Windows.Forms

Partial Module FigCmdUtils

    Public Sub Grade()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        '  set up the options
        '  ------------------
        Dim seEnt As New Bricscad.EditorInput.PromptEntityOptions(vbLf & "DS> Select Figure: ")
        seEnt.SetRejectMessage(vbLf & "DS> Selection Error !")
        ' The second argument asks for an exact type match, so only these four entity types are
        ' accepted and anything else gets the reject message above.
        seEnt.AddAllowedClass(GetType(Teigha.DatabaseServices.Polyline), True)
        seEnt.AddAllowedClass(GetType(Teigha.DatabaseServices.Line), True)
        seEnt.AddAllowedClass(GetType(Teigha.DatabaseServices.Polyline3d), True)
        seEnt.AddAllowedClass(GetType(Teigha.DatabaseServices.Spline), True)
        '  prompt for the entity
        '  ---------------------
        Dim erEnt As Bricscad.EditorInput.PromptEntityResult = SupExtEditor.ActEdt.GetEntity(seEnt)
        ' Any status other than OK, such as a cancel, ends the command before a transaction is
        ' opened.
        If erEnt.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
            Dim objIdPoly As Teigha.DatabaseServices.ObjectId = erEnt.ObjectId
            '  set up the options
            '  ------------------
            Dim sk As New Bricscad.EditorInput.PromptKeywordOptions(vbCrLf & "DS> Method ")
            sk.Keywords.Add("Elevations")
            sk.Keywords.Add("Grade")
            sk.Keywords.Add("Plane")
            sk.Keywords.Add("proJect")
            sk.Keywords.Add("Report")
            ' The last method used is read back from the registry and offered as the default, with
            ' Elevations passed as the fallback value, so pressing Enter repeats the previous
            ' choice.
            sk.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigGrdElv", "PrcMth", "Elevations")
            Dim resKeys As Bricscad.EditorInput.PromptResult = SupExtEditor.ActEdt.GetKeywords(sk)
            ' Both OK (Enter on the default) and Keyword are accepted, and StringResult then holds
            ' the keyword. It is stored at once, so the choice is remembered even if a later
            ' prompt is cancelled.
            If resKeys.Status = Bricscad.EditorInput.PromptStatus.OK Or resKeys.Status = Bricscad.EditorInput.PromptStatus.Keyword Then
                DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigGrdElv", "PrcMth", resKeys.StringResult)
                Dim acCurDb As Teigha.DatabaseServices.Database = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
                Using acTrans As Teigha.DatabaseServices.Transaction = acCurDb.TransactionManager.StartTransaction()
                    ' Opened for write because every editing method ends by writing new elevations
                    ' back into this entity through SetElevList.
                    Dim acEnt As Teigha.DatabaseServices.Entity = acTrans.GetObject(objIdPoly, Teigha.DatabaseServices.OpenMode.ForWrite)
                    ' vertList is the working list that all branches read and change. Its indices
                    ' are what the markers show and what the picked points are matched against.
                    Dim vertList As List(Of Vertex3d) = GenFigures.GetData(acEnt)
                    Dim iLoop As Integer = 0
                    ' The label height is three quarters of the editor text size and also serves
                    ' as the north and east offset, so each index label sits up and to the right
                    ' of its plus marker.
                    Dim dHtInd As Double = SupExtEditor.TextSize(SupExtEditor.ActEdt) * 0.75
                    For Each vert In vertList
                        ' Temporary markers number each vertex from 0 so the user can tell the
                        ' vertices apart while picking. DrawClear removes them after all branches.
                        SupExtEditor.DrawPlus(SupExtEditor.ActEdt, vert.Point, 8)
                        SupExtEditor.DrawText(SupExtEditor.ActEdt, SupExtPoint3d.East(SupExtPoint3d.North(vert.Point, dHtInd), dHtInd), iLoop.ToString, dHtInd, 0, 4)
                        iLoop = iLoop + 1
                    Next
                    ' Every method except Report edits elevations and needs vertex picks. Report
                    ' goes to the grid branch further down.
                    If resKeys.StringResult.ToUpper() <> "REPORT" Then
                        ' The current OSMODE is kept for restoring after the picks. Setting it to
                        ' 1 forces endpoint snapping, so picks land on vertices that IndexOf can
                        ' find.
                        Dim nOsMode As Short = Bricscad.ApplicationServices.Application.GetSystemVariable("OSMODE")
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap set to EndPoint ...", True)
                        Bricscad.ApplicationServices.Application.SetSystemVariable("OSMODE", 1)
                        '  set up the options
                        '  ------------------
                        Dim sppStart As New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Figure Start Point (Enter for Beginning): ")
                        sppStart.AllowNone = True
                        Dim answStart As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(sppStart)
                        Dim ptStart As Teigha.Geometry.Point3d
                        ' Enter returns None and falls back to the first vertex. A cancel also
                        ' reaches the Else branch, but the status test below then stops the
                        ' command.
                        If answStart.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                            ptStart = answStart.Value
                        Else
                            ptStart = vertList(0).Point
                        End If
                        If (answStart.Status = Bricscad.EditorInput.PromptStatus.OK Or answStart.Status = Bricscad.EditorInput.PromptStatus.None) AndAlso SupExtPoint3d.IsValid(ptStart) Then
                            SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, ptStart, 10)
                            '  set up the options
                            '  ------------------
                            Dim sppEnd As New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Figure Ending Point (Enter for Last): ")
                            sppEnd.AllowNone = True
                            Dim answEnd As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(sppEnd)
                            Dim ptEnd As Teigha.Geometry.Point3d
                            ' Enter here falls back to the last vertex, mirroring the start
                            ' prompt.
                            If answEnd.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                                ptEnd = answEnd.Value
                            Else
                                ptEnd = vertList(vertList.Count - 1).Point
                            End If
                            If (answEnd.Status = Bricscad.EditorInput.PromptStatus.OK Or answEnd.Status = Bricscad.EditorInput.PromptStatus.None) AndAlso SupExtPoint3d.IsValid(ptEnd) Then
                                SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, ptEnd, 10)
                                ' Both picks are matched to vertex positions. A result of -1 means
                                ' the point is not a vertex, and the check below reports that
                                ' instead of editing anything.
                                Dim iIndStart As Integer = Vertex3dList.IndexOf(vertList, ptStart)
                                Dim iIndEnd As Integer = Vertex3dList.IndexOf(vertList, ptEnd)
                                SupExtEditor.EchoString(SupExtEditor.ActEdt, String.Format("DS> Begin Index: {0}, Ending Index: {1}", iIndStart, iIndEnd), True)
                                If iIndStart > -1 AndAlso iIndEnd > -1 Then
                                    Select Case resKeys.StringResult.ToUpper()
                                        Case "ELEVATIONS", "PROJECT"
                                            '  set up the options
                                            '  ------------------
                                            Dim sppElvStart As New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Starting Elevation:")
                                            sppElvStart.AllowNone = True
                                            sppElvStart.DefaultValue = ptStart.Z
                                            Dim answElvStart As Bricscad.EditorInput.PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(sppElvStart)
                                            ' Enter is allowed and yields the default, the Z of
                                            ' the picked point. A cancel here or at the ending
                                            ' prompt skips this method without edits.
                                            If answElvStart.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                                                '  set up the options
                                                '  ------------------
                                                Dim sppElvEnd As New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Ending Elevation:")
                                                sppElvEnd.AllowNone = True
                                                sppElvEnd.DefaultValue = ptEnd.Z
                                                Dim answElvEnd As Bricscad.EditorInput.PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(sppElvEnd)
                                                If answElvEnd.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                                                    ' The typed elevations replace the Z of the picked
                                                    ' points, which then define the profile for both
                                                    ' sub-methods.
                                                    SupExtPoint3d.SetElevAbsolute(ptStart, answElvStart.Value)
                                                    SupExtPoint3d.SetElevAbsolute(ptEnd, answElvEnd.Value)
                                                    ' The pair is put in index order so the loops below
                                                    ' walk from the lower vertex index up. Picking the
                                                    ' end first therefore gives the same result as
                                                    ' picking it second.
                                                    If iIndStart > iIndEnd Then
                                                        DotNetSupp.GenSystem.SwapWith(ptStart, ptEnd)
                                                        DotNetSupp.GenSystem.SwapWith(iIndStart, iIndEnd)
                                                    End If

                                                    If resKeys.StringResult.ToUpper() = "ELEVATIONS" Then
                                                        ' Both anchor vertices get their final elevations
                                                        ' first. The interpolation loop below stops before
                                                        ' the end vertex, so the end keeps the value set
                                                        ' here.
                                                        SupExtPoint3d.SetElevAbsolute(vertList(iIndStart).Point, ptStart.Z)
                                                        SupExtPoint3d.SetElevAbsolute(vertList(iIndEnd).Point, ptEnd.Z)
                                                        Dim dElvGain As Double = ptEnd.Z - ptStart.Z
                                                        ' Total length along the figure between the anchors,
                                                        ' with each segment measured using the bulge of its
                                                        ' starting vertex.
                                                        Dim dTotDist As Double = 0
                                                        For i = iIndStart To iIndEnd - 1
                                                            dTotDist = dTotDist + ExtMath.Distance(vertList(i).Point, vertList(i + 1).Point, vertList(i).Bulge)
                                                        Next
                                                        Dim dTotSoFar As Double = 0
                                                        ' Each vertex gets the start elevation plus the gain
                                                        ' times its share of the distance from the start.
                                                        ' Example: start 100, end 110, segments 30 and 70
                                                        ' give a total of 100, so the middle vertex gets 100
                                                        ' + 10 × 30/100 = 103.
                                                        For ip = iIndStart To iIndEnd - 1
                                                            Dim dPercDist As Double = dTotSoFar / dTotDist
                                                            Dim dProrration As Double = dElvGain * dPercDist
                                                            Dim dNewElv As Double = ptStart.Z + dProrration
                                                            SupExtPoint3d.SetElevAbsolute(vertList(ip).Point, dNewElv)
                                                            dTotSoFar = dTotSoFar + ExtMath.Distance(vertList(ip).Point, vertList(ip + 1).Point, vertList(ip).Bulge)
                                                        Next

                                                    ElseIf resKeys.StringResult.ToUpper() = "PROJECT" Then
                                                        ' A temporary 3D line between the two re-elevated
                                                        ' points, never added to the drawing and disposed by
                                                        ' the Using block. This inclusive loop gives every
                                                        ' vertex from start to end, anchors included, the Z
                                                        ' of the point SupExtLine.SnapPoint returns for it
                                                        ' on this line.
                                                        Dim ln As New Teigha.DatabaseServices.Line(ptStart, ptEnd)
                                                        Using ln
                                                            For i = iIndStart To iIndEnd
                                                                Dim pt As Teigha.Geometry.Point3d = SupExtLine.SnapPoint(ln, vertList(i).Point)
                                                                SupExtPoint3d.SetElevAbsolute(vertList(i).Point, pt.Z)
                                                            Next
                                                        End Using
                                                    End If
                                                    ' Elevations collects the edited Z values in list
                                                    ' order, and SetElevList writes them onto the
                                                    ' selected entity.
                                                    GenFigures.SetElevList(acEnt, Vertex3dList.Elevations(vertList))
                                                End If
                                            End If

                                        Case "GRADE"
                                            '  set up the options
                                            '  ------------------
                                            Dim sppElvStart As New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Starting Elevation:")
                                            sppElvStart.AllowNone = True
                                            sppElvStart.DefaultValue = ptStart.Z
                                            Dim answElvStart As Bricscad.EditorInput.PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(sppElvStart)
                                            If answElvStart.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                                                ' The default slope comes from the straight-line
                                                ' distance and Z difference of the two picked
                                                ' points, not from the distance along the figure.
                                                ' Example: points 50 apart with Z 100 and 101 give a
                                                ' default of 2.
                                                Dim dDist As Double = ExtMath.Distance(ptStart, ptEnd, False)
                                                Dim dElvGain As Double = ptEnd.Z - ptStart.Z
                                                Dim slpGradOpt As New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Percent Slope:")
                                                '  Pass the default value
                                                '  ---------------------
                                                slpGradOpt.DefaultValue = (dElvGain / dDist) * 100
                                                Dim ansSlpGrad As Bricscad.EditorInput.PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(slpGradOpt)
                                                If ansSlpGrad.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                                                    Dim dSlpGrad As Double = ansSlpGrad.Value
                                                    ' Only the starting elevation is asked for, because
                                                    ' the slope fixes the rest. The walk begins at the
                                                    ' vertex picked first, whatever its index.
                                                    Dim dTheElev As Double = answElvStart.Value
                                                    ' Forward walk: each vertex takes the running
                                                    ' elevation, which then grows by segment length
                                                    ' times slope/100. Example: start 100, 2 percent,
                                                    ' and a 50-long segment give 101 at the next vertex.
                                                    If iIndStart < iIndEnd Then
                                                        For i = iIndStart To iIndEnd
                                                            SupExtPoint3d.SetElevAbsolute(vertList(i).Point, dTheElev)
                                                            If i < iIndEnd Then
                                                                Dim dLen As Double = ExtMath.Distance(vertList(i).Point, vertList(i + 1).Point, vertList(i).Bulge)
                                                                dTheElev = dTheElev + (dLen * (dSlpGrad / 100))
                                                            End If
                                                        Next

                                                    Else
                                                        ' Backward walk for an end picked before the start.
                                                        ' The segment between vertex i-1 and i is measured
                                                        ' with the bulge of vertex i-1, its starting vertex,
                                                        ' so lengths match the forward case.
                                                        For i = iIndStart To iIndEnd Step -1
                                                            SupExtPoint3d.SetElevAbsolute(vertList(i).Point, dTheElev)

                                                            If i > iIndEnd Then
                                                                Dim dLen As Double = CDbl(ExtMath.Distance(vertList(i).Point, vertList(i - 1).Point, vertList(i - 1).Bulge))
                                                                dTheElev = dTheElev + (dLen * (dSlpGrad / 100))
                                                            End If
                                                        Next
                                                    End If
                                                    GenFigures.SetElevList(acEnt, Vertex3dList.Elevations(vertList))
                                                End If
                                            End If

                                        Case "PLANE"
                                            ' OSNAPZ is forced to 0 so snapped picks keep their
                                            ' own Z, which defines the plane. The saved value is
                                            ' restored after this case, whether or not the picks
                                            ' go through.
                                            Dim nOsSnapZ As Int16 = Bricscad.ApplicationServices.Application.GetSystemVariable("OSNAPZ")
                                            If nOsSnapZ = 1 Then
                                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> OSNAPZ set to 0 (Use Z-value of picked point) ...", True)
                                                Bricscad.ApplicationServices.Application.SetSystemVariable("OSNAPZ", 0)
                                            End If
                                            '  set up the options
                                            '  ------------------
                                            Dim ppoOrig As New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Plane Start: ")
                                            Dim prrPlaneStart As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(ppoOrig)
                                            ' A cancelled or failed pick skips straight to
                                            ' restoring OSNAPZ without changing any vertex.
                                            If prrPlaneStart.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                                                SupExtEditor.DrawSquare(SupExtEditor.ActEdt, prrPlaneStart.Value, 10)
                                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "", True)
                                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Plane Start Elevation: " & prrPlaneStart.Value.Z.ToString("0.000"), True)

                                                '  set up the options
                                                '  ------------------
                                                Dim pptDirection As New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Plane Direction: ")
                                                ' Rubber-banding from the first point shows the
                                                ' plane direction while picking.
                                                pptDirection.UseBasePoint = True
                                                pptDirection.BasePoint = prrPlaneStart.Value
                                                Dim prrPlaneDir As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(pptDirection)
                                                If prrPlaneDir.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                                                    SupExtEditor.DrawSquare(SupExtEditor.ActEdt, prrPlaneDir.Value, 10)
                                                    ' The first pick is held in pDirection and the
                                                    ' second in pPlaneStart. Their distance and Z
                                                    ' difference give the default slope, computed as for
                                                    ' Grade.
                                                    Dim pDirection As Teigha.Geometry.Point3d = prrPlaneStart.Value
                                                    Dim pPlaneStart As Teigha.Geometry.Point3d = prrPlaneDir.Value
                                                    Dim dDist As Double = ExtMath.Distance(pDirection, pPlaneStart, False)
                                                    Dim dElvGain As Double = pPlaneStart.Z - pDirection.Z
                                                    Dim slpGradOpt As New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Percent Slope:")
                                                    '  Pass the default value
                                                    '  ---------------------
                                                    slpGradOpt.DefaultValue = (dElvGain / dDist) * 100
                                                    Dim ansSlpGrad As Bricscad.EditorInput.PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(slpGradOpt)
                                                    If ansSlpGrad.Status = (Bricscad.EditorInput.PromptStatus.OK) Then
                                                        Dim dSlpGrad As Double = ansSlpGrad.Value
                                                        ' The second point is re-elevated to lie on the
                                                        ' chosen slope from the first. Example: 100 apart,
                                                        ' first Z 50 and slope -2 put it at 48.
                                                        SupExtPoint3d.SetElevAbsolute(pPlaneStart, pDirection.Z + (dDist * (dSlpGrad / 100)))

                                                        ' pLeft and pRight lie half the pick distance to
                                                        ' each side of the second point, square to the
                                                        ' azimuth and at its new elevation. The plane
                                                        ' through the first point and these two therefore
                                                        ' follows the slope along the pick direction and is
                                                        ' level across it.
                                                        Dim dDirAng As Double = ExtMath.Azimuth(pDirection, pPlaneStart)
                                                        Dim pLeft As Teigha.Geometry.Point3d = ExtMath.PntPolar(pPlaneStart, dDirAng + 270, (dDist * 0.5), pPlaneStart.Z)
                                                        Dim pRight As Teigha.Geometry.Point3d = ExtMath.PntPolar(pPlaneStart, dDirAng + 90, dDist * 0.5, pPlaneStart.Z)

                                                        ' Ordered so the loop below runs from the lower
                                                        ' index to the higher one.
                                                        If iIndStart > iIndEnd Then
                                                            DotNetSupp.GenSystem.SwapWith(ptStart, ptEnd)
                                                            DotNetSupp.GenSystem.SwapWith(iIndStart, iIndEnd)
                                                        End If
                                                        For i = iIndStart To iIndEnd
                                                            Dim pNew As Teigha.Geometry.Point3d = vertList(i).Point
                                                            ' Two points on a vertical line through the vertex.
                                                            ' RayPlaneIntersect meets that line with the plane,
                                                            ' and its result is read from pNew, whose Z becomes
                                                            ' the vertex elevation.
                                                            Dim p1 As New Teigha.Geometry.Point3d(pNew.X, pNew.Y, 32000)
                                                            Dim p2 As New Teigha.Geometry.Point3d(pNew.X, pNew.Y, 30000)
                                                            ExtMath.RayPlaneIntersect(p1, p2, pDirection, pLeft, pRight, pNew)
                                                            SupExtPoint3d.SetElevAbsolute(vertList(i).Point, pNew.Z)
                                                        Next
                                                        GenFigures.SetElevList(acEnt, Vertex3dList.Elevations(vertList))
                                                    End If
                                                End If
                                            End If
                                            Bricscad.ApplicationServices.Application.SetSystemVariable("OSNAPZ", nOsSnapZ)

                                    End Select

                                Else
                                    ' Reached when a pick matched no vertex. Nothing is edited,
                                    ' but the transaction is still committed below.
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> One or more picked points are not vertices of selected figure !!!", True)

                                End If


                            End If
                        End If
                        ' Restores the user's snap mode after every non-Report path, including
                        ' cancelled picks.
                        Bricscad.ApplicationServices.Application.SetSystemVariable("OSMODE", nOsMode)

                    Else
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Collecting Points ... ", False)
                        ' All survey points are gathered once, so each vertex can be matched to a
                        ' point by position for the Comment column.
                        Dim ptsFig As List(Of SurveyPoint) = Points.GetAll
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Collecting Points ... Done.", True)

                        Using dgPoutput As New DataGridView
                            dgPoutput.AllowUserToAddRows = False
                            dgPoutput.RowHeadersVisible = False
                            dgPoutput.Columns.Add("COL001", "Station")
                            dgPoutput.Columns.Add("COL002", "Elevation")
                            dgPoutput.Columns.Add("COL003", "Grade")
                            dgPoutput.Columns.Add("COL004", "Slope")
                            dgPoutput.Columns.Add("COL005", "Ratio")
                            dgPoutput.Columns.Add("COL006", "H-Dist")
                            dgPoutput.Columns.Add("COL007", "V-Dist")
                            dgPoutput.Columns.Add("COL008", "S-Dist")
                            dgPoutput.Columns.Add("COL009", "Comment")
                            ' The grid interleaves two row kinds: a point row per vertex with
                            ' station, elevation and comment, and a segment row between neighbours
                            ' with grade, slope, ratio and distances. ii counts point rows so the
                            ' first vertex gets no segment row before it.
                            Dim ii As Integer = 0

                            ' dStation starts at 0, so the first vertex is station 0.00. After
                            ' each pass dFirstStation and dFirstElev hold the previous vertex's
                            ' values, not the first vertex's.
                            Dim dFirstStation As Double
                            Dim dFirstElev As Double
                            Dim dStation As Double

                            For i = 0 To vertList.Count - 1
                                Dim sTheDesc As String = ""
                                If ptsFig.Count > 0 Then
                                    ' A match gives a comment of the point's Point value, followed
                                    ' by its raw description in parentheses when that is valid. No
                                    ' match leaves the comment empty.
                                    Dim iPointIndex As Integer = PointList.IndexOf(ptsFig, vertList(i).Point)
                                    If iPointIndex > -1 Then
                                        Dim pTheSurveyPoint As SurveyPoint = ptsFig(iPointIndex)
                                        sTheDesc = pTheSurveyPoint.Point
                                        If DotNetSupp.GenStrings.IsValid(pTheSurveyPoint.RawDescription) Then
                                            sTheDesc = sTheDesc & " (" & pTheSurveyPoint.RawDescription & ")"
                                        End If
                                    End If
                                End If

                                Dim dElev As Double = vertList(i).Point.Z

                                If ii > 0 Then
                                    ' Station builds up along the figure, each segment measured
                                    ' with the bulge of its starting vertex, so dRiseH equals this
                                    ' segment's length.
                                    dStation = dStation + ExtMath.Distance(vertList(i - 1).Point, vertList(i).Point, vertList(i - 1).Bulge)
                                    Dim dRiseH As Double = dStation - dFirstStation
                                    Dim dRiseV As Double = dElev - dFirstElev
                                    ' S-Dist is the slope distance, the hypotenuse of run and
                                    ' rise.
                                    Dim dDist As Double = Math.Sqrt((dRiseH ^ 2) + (dRiseV ^ 2))
                                    ' IIf evaluates both arms, so a zero dRiseH still divides.
                                    ' With Double this yields Infinity or NaN rather than an
                                    ' exception, and the 0 arm is taken. Example: run 20 and rise
                                    ' 0.5 give 2.5 percent, about 1.43 degrees, and a 40:1 ratio.
                                    Dim dSlpGrad As Double = IIf(dRiseH > 0, (dRiseV / dRiseH) * 100, 0)
                                    Dim dSlope As Double = IIf(dRiseH > 0, DotNetSupp.GenMath.Rad2Deg(Math.Atan(dRiseV / dRiseH)), 0)
                                    ' The ratio is horizontal run per unit of rise. A flat segment
                                    ' gets 0, shown as 0:1, and any ratio of 9999 or more prints
                                    ' as INF:1.
                                    Dim dRatio As Double = IIf(dRiseV <> 0, Math.Abs(dRiseH) / Math.Abs(dRiseV), 0)
                                    Dim sGrad As String = Format(dSlpGrad, "0.0") & "%"
                                    Dim sSlope As String = Format(dSlope, "0.00") & "°"
                                    Dim sRatio As String = IIf(dRatio < 9999, Format(dRatio, "0") & ":1", "INF:1")
                                    Dim sRiseH As String = Format(dRiseH, "0.00")
                                    Dim sRiseV As String = Format(dRiseV, "0.00")
                                    Dim sDist As String = Format(dDist, "0.000")
                                    dgPoutput.Rows.Add("", "", sGrad, sSlope, sRatio, sRiseH, sRiseV, sDist, "")
                                    ' Segment rows shade the station, elevation and comment cells
                                    ' they leave empty.
                                    dgPoutput.Item(0, dgPoutput.Rows.Count - 1).Style.BackColor = Color.Gainsboro
                                    dgPoutput.Item(1, dgPoutput.Rows.Count - 1).Style.BackColor = Color.Gainsboro
                                    dgPoutput.Item(8, dgPoutput.Rows.Count - 1).Style.BackColor = Color.Gainsboro
                                End If

                                Dim sStation As String = Format(dStation, "0.00")
                                Dim sElev As String = Format(dElev, "##,###.000")
                                dgPoutput.Rows.Add(sStation, sElev, "", "", "", "", "", "", sTheDesc)
                                ' Point rows shade the six segment columns, 2 through 7, that they
                                ' leave empty.
                                For k = 2 To 7
                                    dgPoutput.Item(k, dgPoutput.Rows.Count - 1).Style.BackColor = Color.Gainsboro
                                Next
                                dFirstStation = dStation
                                dFirstElev = dElev
                                ii = ii + 1
                            Next
                            ' Shows the finished grid to the user, and the Using block disposes it
                            ' afterwards.
                            SupExtDataGrid.PromptOutput(dgPoutput)

                        End Using
                    End If
                    ' Clears the markers and labels drawn at the start, then commits whatever
                    ' elevations the chosen method wrote to the entity.
                    SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                    acTrans.Commit()
                End Using
            End If
        End If

    End Sub

End Module
