' Adds vertices to existing figures in two ways: by rounding their corners with fillet arcs and by
' inserting new vertices along them. Fillet either runs the host FILLET command on a lightweight
' polyline, or splits a 3D polyline or multiline into temporary lines. It then fillets each
' neighbouring pair, samples the resulting arcs into points, writes the combined point list back
' to the figure and erases the temporary lines and arcs. Insert places a new vertex by distance
' along the figure, by a picked point after a chosen vertex, or by an offset from a chosen vertex.
' Vertex lists are always read and written through GenFigures.GetData and GenFigures.SetData
' inside a transaction.
Imports BriCadDotNetTools.ExtBlockRefOld
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Geometry
Imports DotNetSupp
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Teigha.ApplicationServices
Imports Teigha.PlottingServices
Imports Teigha.Publishing
Imports System.Drawing
Imports System.Drawing.Imaging
Imports BC = BriCadSupp.BricsCadSupp
Imports SE = SupExtSupp
Imports System.Numerics

Imports Timer = System.Windows.Forms.Timer
Imports Application = Bricscad.ApplicationServices.Application
Imports BriCadDotNetTools.ExtSurface
Imports System.Windows.Forms

Partial Module FigCmdUtils

    Partial Public Class Vertex

        ''' <summary>
        ''' Fillets every selected polyline or multiline using a radius and a middle ordinate
        ''' entered by the user; both values are remembered in the registry under the "FigVtxFil"
        ''' key and offered as defaults next time.
        ''' </summary>
        Public Shared Sub Fillet()

            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

            ' Set only when a lightweight polyline was handed to the FILLET command, and used at
            ' the end to decide whether the command prompt is shown again.
            Dim oChanged As Boolean = False
            Dim oKey As String = "FigVtxFil"

            ' Group code 0 filters on the DXF entity type names, so only polylines of either kind
            ' and multilines can be selected.
            Dim oFilter As New SelectionFilter(
                New List(Of TypedValue) From {
                      New TypedValue(0, "POLYLINE,LWPOLYLINE,MLINE")
                      }.ToArray)

            Dim oResult As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(oFilter)
            If oResult.Status <> PromptStatus.OK Then Exit Sub

            ' Copied into a list so the ids outlive the selection result and can also size the
            ' progress bar.
            Dim oObjIds As New List(Of ObjectId)(oResult.Value.GetObjectIds)

            Dim oOptDouble As New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Fillet Radius:")

            oOptDouble.AllowNone = True
            ' The registry value is the default, so pressing Enter keeps the previous radius; a
            ' cancel at either prompt exits before anything is stored.
            oOptDouble.DefaultValue = GenRegistry.RegGetValue("TaltaZa", oKey, "FilRad", 1.0)
            Dim oRes1 As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(oOptDouble)
            If oRes1.Status <> PromptStatus.OK Then Exit Sub

            Dim oOptMidOrd As New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Middle Ordinate:")
            oOptMidOrd.AllowNone = True
            oOptMidOrd.DefaultValue = GenRegistry.RegGetValue("TaltaZa", oKey, "MidOrd", 0.1)
            Dim oRes2 As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(oOptMidOrd)
            If oRes2.Status <> PromptStatus.OK Then Exit Sub

            ' Both values are stored only after both prompts succeed. FILLETRAD is set so the
            ' FILLET commands run below use the entered radius.
            GenRegistry.RegPutValue("TaltaZa", oKey, "FilRad", oRes1.Value)
            GenRegistry.RegPutValue("TaltaZa", oKey, "MidOrd", oRes2.Value)
            Application.SetSystemVariable("FILLETRAD", oRes1.Value)

            ' Maps each selected id to the processing path for it; selected entities of any type
            ' not tested below get no entry and are skipped.
            Dim oFigDic As New Dictionary(Of ObjectId, String)

            Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For Each oObjId As ObjectId In oObjIds
                    ' Classifies all entities in one short transaction before any command runs,
                    ' because the FILLET command calls below must run outside an open transaction.
                    Dim oEnt As Entity = DirectCast(oObjId.GetObject(OpenMode.ForWrite), Entity)
                    If TypeOf oEnt Is Mline Then
                        oFigDic.Add(oObjId, "MulitLine2D")
                    ElseIf TypeOf oEnt Is Polyline Then
                        oFigDic.Add(oObjId, "Polyline2D")
                    ElseIf TypeOf oEnt Is Polyline3d Then
                        oFigDic.Add(oObjId, "Polyline3D")
                    End If
                Next
                oDBTrans.Commit()
            End Using

            ' The progress total is the selection count, while the bar is bumped once per
            ' classified entry.
            SupExtEditor.ProgressInit(SupExtEditor.ActEdt, "Processing: ", oObjIds.Count)

            For Each oItem As KeyValuePair(Of ObjectId, String) In oFigDic

                Select Case oItem.Value

                    ' A lightweight polyline is filleted in place by FILLET's Polyline option,
                    ' which rounds all its corners with FILLETRAD in one call.
                    Case "Polyline2D"

                        ' Command echo is turned off for the call and restored afterwards so the
                        ' scripted input does not clutter the command line.
                        Dim oCmdEcho As Object = Application.GetSystemVariable("CMDECHO")
                        Application.SetSystemVariable("CMDECHO", 0)

                        Using oResBuf As New ResultBuffer()

                            ' Code 5005 carries a text token and 5006 an entity name, so the
                            ' buffer is the command, its option and the polyline to act on.
                            oResBuf.Add(New TypedValue(5005, "_FILLET"))
                            oResBuf.Add(New TypedValue(5005, "_P"))
                            oResBuf.Add(New TypedValue(5006, oItem.Key))

                            SupExtEditor.RunCommand(oResBuf)

                        End Using

                        Application.SetSystemVariable("CMDECHO", oCmdEcho)

                        oChanged = True

                    ' These figures are rebuilt by hand: each segment becomes a temporary Line,
                    ' neighbouring lines are filleted, and the lines and arcs are then merged back
                    ' into one vertex list.
                    Case "Polyline3D", "MulitLine2D"

                        Dim oArcs As New List(Of Arc)
                        Dim oLines As New List(Of Line)

                        Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                            Dim oEnt As Entity = DirectCast(oItem.Key.GetObject(OpenMode.ForRead), Entity)
                            ' Reads the figure's points. For a closed figure whose point list does
                            ' not already end on its start, the first point is appended so the
                            ' closing segment also becomes a line.
                            Dim oOrg As List(Of Point3d) = SupExtEntity.Points(oEnt, New PointParms())

                            If SupExtEntity.IsClosed(oEnt) AndAlso Not SupExtPoint3d.IsClosed(oOrg) Then oOrg.Add(oOrg(0))

                            ' N points give N-1 lines in the active space; the Line objects stay
                            ' in the list after commit and are reopened by ObjectId later.
                            For ii As Integer = 0 To oOrg.Count - 2
                                Dim oLine As Line = DirectCast(SupExtBlockRec.AddLine(SupExtEditor.ActSpc, oOrg(ii + 0), oOrg(ii + 1)).GetObject(OpenMode.ForWrite), Line)
                                oLines.Add(oLine)
                            Next

                            oDBTrans.Commit()

                        End Using

                        ' Only consecutive pairs are filleted, so N lines lead to at most N-1
                        ' FILLET calls, and each call trims the two lines back to the tangent
                        ' points of its arc.
                        For ii As Integer = 0 To oLines.Count - 2

                            Dim oLine1 As Line = oLines(ii + 0)
                            Dim oLine2 As Line = oLines(ii + 1)

                            Dim oRes As Integer = 0

                            Using oResBuf As New ResultBuffer()

                                oResBuf.Add(New TypedValue(5005, "_FILLET"))
                                oResBuf.Add(New TypedValue(5006, oLine1.ObjectId))
                                oResBuf.Add(New TypedValue(5006, oLine2.ObjectId))

                                oRes = SupExtEditor.RunCommand(oResBuf)

                            End Using

                            ' Only when RunCommand returns 5100 is the arc looked for; any other
                            ' result leaves that corner sharp.
                            If oRes = 5100 Then

                                Using oDBTrans2 As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                    Dim oModMs As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                                    Dim oObjId As ObjectId = ObjectId.Null

                                    ' Walks the whole model space and keeps its last id, taken as
                                    ' the arc just created by FILLET.
                                    For Each e As ObjectId In oModMs
                                        oObjId = e
                                    Next
                                    Dim oEnt As Entity = DirectCast(oObjId.GetObject(OpenMode.ForRead), Entity)

                                    If TypeOf oEnt Is Arc Then
                                        Dim oArc As Arc = DirectCast(oEnt, Arc)
                                        oArcs.Add(oArc)
                                    End If

                                    oDBTrans2.Commit()

                                End Using

                            End If

                        Next

                        ' Collects the temporary lines and arcs so they can be erased in one call
                        ' after the new vertex list is stored.
                        Dim oEraseIds As New List(Of ObjectId)

                        Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                            Dim oEnt As Entity = DirectCast(oItem.Key.GetObject(OpenMode.ForRead), Entity)
                            Dim oVerts As New List(Of Vertex3d)

                            ' Each line is reopened because FILLET has moved its endpoints since
                            ' it was created. Its trimmed start and end become vertices, followed
                            ' by the points of the arc that meets its end.
                            For Each oLine As Line In oLines

                                Dim oLn As Line = DirectCast(oLine.ObjectId.GetObject(OpenMode.ForRead), Line)
                                oVerts.Add(New Vertex3d(oLn.StartPoint))
                                oVerts.Add(New Vertex3d(oLn.EndPoint))

                                ' An arc is matched by either of its endpoints against the line's
                                ' end, since FILLET may create the arc in either direction.
                                For Each oArc As Arc In oArcs

                                    Dim oAr As Arc = DirectCast(oArc.ObjectId.GetObject(OpenMode.ForRead), Arc)

                                    ' When the arc starts where the line ends, its points are
                                    ' added in their own order. The arc is rebuilt as a
                                    ' CircularArc3d through start, mid and end, then sampled with
                                    ' the middle ordinate entered earlier.
                                    If SupExtPoint3d.FuzzEquals(oAr.StartPoint, oLn.EndPoint, True) Then

                                        Dim oCircArc As New CircularArc3d(oAr.StartPoint, SupExtArc.MidPoint(oAr), oAr.EndPoint)

                                        For Each oPoint3d As Point3d In ExtCircularArc.Points(oCircArc, oRes2.Value)
                                            oVerts.Add(New Vertex3d(oPoint3d))
                                        Next

                                        oEraseIds.Add(oArc.ObjectId)

                                        GoTo SkipToNext

                                    ElseIf SupExtPoint3d.FuzzEquals(oAr.EndPoint, oLn.EndPoint, True) Then

                                        ' When the arc ends where the line ends, the sampled
                                        ' points are reversed so the vertex list still runs from
                                        ' this line toward the next.
                                        Dim oCircArc As New CircularArc3d(oAr.StartPoint, SupExtArc.MidPoint(oAr), oAr.EndPoint)

                                        For Each oPoint3d As Point3d In SupExtPoint3d.Reversed(ExtCircularArc.Points(oCircArc, oRes2.Value))
                                            oVerts.Add(New Vertex3d(oPoint3d))
                                        Next

                                        oEraseIds.Add(oArc.ObjectId)

                                        GoTo SkipToNext

                                    End If

                                Next
' Reached after the first matching arc or after trying them all; the line itself is always queued
' for erasing.
SkipToNext:
                                oEraseIds.Add(oLine.ObjectId)

                            Next

                            ' Replaces the figure's vertices with the rebuilt list, then removes
                            ' every temporary entity within the same transaction.
                            GenFigures.SetData(oEnt, oVerts)
                            SupExtDatabase.ObjectErase(SupExtDatabase.ActDbs, oEraseIds)

                            oDBTrans.Commit()

                        End Using

                End Select

                ' Bumped once for each classified entity, whichever path it took.
                SupExtEditor.ProgressBump(SupExtEditor.ActEdt)

            Next

            SupExtEditor.ProgressStop(SupExtEditor.ActEdt)


            ' The prompt is shown again only if a lightweight polyline went through the FILLET
            ' command.
            If oChanged Then SupExtEditor.ShowPrompt(SupExtEditor.ActEdt)

        End Sub

        ''' <summary>
        ''' Lets the user pick one polyline, marks its vertices on screen, then inserts vertices in
        ''' a loop until a prompt is ended with Enter or cancel.
        ''' </summary>
        Public Shared Sub Insert()

            ' Vertex Insert Routine

            SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

            ' Accepts lightweight, 2D and 3D polylines; the True argument also admits classes
            ' derived from these.
            Dim oFopt As New PromptEntityOptions(vbLf & "DS> Select Figure:")

            oFopt.SetRejectMessage(vbLf & "DS> Selection Error !")
            oFopt.AddAllowedClass(GetType(Polyline), True)
            oFopt.AddAllowedClass(GetType(Polyline2d), True)
            oFopt.AddAllowedClass(GetType(Polyline3d), True)
            Dim oFres As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(oFopt)

            If oFres.Status <> PromptStatus.OK Then Exit Sub

            Dim oFigName As String = ""

            Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim oEnt As Entity = DirectCast(oFres.ObjectId.GetObject(OpenMode.ForRead), Entity)
                Dim oData As List(Of Vertex3d) = GenFigures.GetData(oEnt)
                Dim oVerts As List(Of Point3d) = Vertex3dList.Points(oData)
                ' Marks the figure's start and direction with a pointer from vertex 0 toward
                ' vertex 1 and every later vertex with a dot; this indexing needs at least two
                ' vertices.
                SupExtEditor.DrawPointer(SupExtEditor.ActEdt, oVerts(0), ExtMath.Azimuth(oVerts(0), oVerts(1)), 8)
                For oi As Integer = 1 To oVerts.Count - 1
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, oVerts(oi), 8)
                Next
                oFigName = GenStrings.SplitLast(oEnt.GetType.ToString, "")
                oDBTrans.Commit()
            End Using


            Dim oModeOpt As New PromptKeywordOptions(vbCrLf & "DS> Option:")
            oModeOpt.Keywords.Add("Distance")
            oModeOpt.Keywords.Add("Picked")
            oModeOpt.Keywords.Add("Relative")
            Dim oModeRes As PromptResult = SupExtEditor.ActEdt.GetKeywords(oModeOpt)

            ' A keyword pick returns the Keyword status, so both statuses lead on to the chosen
            ' mode; anything else skips straight to clearing the markers.
            If oModeRes.Status = PromptStatus.OK Or oModeRes.Status = PromptStatus.Keyword Then

                Select Case oModeRes.StringResult


                    Case "Distance"

                        ' Each pass rereads the figure, so a vertex added in one pass counts as an
                        ' existing vertex in the next.
                        Dim oDone As Boolean = False

                        Do Until oDone

                            Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                Dim oMaxDist As Double = Double.MinValue
                                ' Distances are measured on a copy flattened to Z 0, so vertices
                                ' on a 3D polyline are ordered by their plan length.
                                Dim oVDistDic As New SortedDictionary(Of Double, Vertex3d)
                                Dim oEnt As Entity = DirectCast(oFres.ObjectId.GetObject(OpenMode.ForWrite), Entity)
                                Dim oData As List(Of Vertex3d) = GenFigures.GetData(oEnt)
                                Dim oCurve As Curve = DirectCast(oEnt, Curve)
                                Dim oFlatCurve As Curve = SupExtCurve.Flattened(oCurve)
                                For Each oVert As Vertex3d In oData
                                    Dim oDist As Double = oFlatCurve.GetDistAtPoint(SupExtPoint3d.Flattened(oVert.Point, 0.0))
                                    ' Keying by distance along the flat curve keeps vertices in
                                    ' figure order, so rebuilding from the dictionary puts the new
                                    ' vertex in place. Two vertices at the same distance make Add
                                    ' throw; an entered distance equal to an existing one is skipped.
                                    oVDistDic.Add(oDist, oVert)
                                    oMaxDist = Math.Max(oMaxDist, oDist)
                                Next
                                ' Tells the user the valid range, which is the distance of the
                                ' farthest existing vertex along the flat curve.
                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Acceptable Values 0.0 to " & oMaxDist.ToString("F2") & " ...", True)
                                Dim oDopt As New Bricscad.EditorInput.PromptDistanceOptions(vbCrLf & "DS> Vertex Distance:")
                                oDopt.AllowNone = True
                                Dim oDres As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(oDopt)
                                If oDres.Status = PromptStatus.OK Then
                                    ' A value below 0, past the end of the flat curve, or equal to
                                    ' a vertex distance already present adds nothing and the
                                    ' prompt repeats.
                                    If oDres.Value >= 0.0 AndAlso oDres.Value <= oFlatCurve.GetDistanceAtParameter(oFlatCurve.EndParam) AndAlso Not oVDistDic.ContainsKey(oDres.Value) Then
                                    ' The parameter found on the flat curve is used to read the
                                    ' point from the original curve, so the new vertex lies on the
                                    ' figure at its own elevation. Example: vertices at 0, 10 and
                                    ' 25 with 12 entered are stored in the order 0, 10, 12, 25.
                                    Dim oPar As Double = oFlatCurve.GetParameterAtDistance(oDres.Value)
                                    Dim oVert As New Vertex3d(oCurve.GetPointAtParameter(oPar))
                                    oVDistDic.Add(oDres.Value, oVert)
                                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, oVert.Point, 8)
                                    ' The list is rebuilt from the sorted dictionary, so every
                                    ' vertex is written back in distance order.
                                    oData.Clear()
                                    For Each oItem As KeyValuePair(Of Double, Vertex3d) In oVDistDic
                                        oData.Add(oItem.Value)
                                    Next
                                    GenFigures.SetData(oEnt, oData)
                                    End If
                                Else
                                    oDone = True
                                End If
                                ' The flattened copy is disposed on every pass because a new one
                                ' is made each time round the loop.
                                oFlatCurve.Dispose()
                                oDBTrans.Commit()
                            End Using

                        Loop


                    ' Repeats as long as each insertion succeeds; pressing Enter or cancelling
                    ' either prompt ends the mode.
                    Case "Picked"

                        Dim oDone As Boolean = False

                        Do Until oDone

                            ' The loop ends unless this pass completes an insertion, which sets
                            ' oDone back to False.
                            oDone = True

                            Dim oPopt As New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Point to Insert: ")

                            oPopt.AllowNone = True
                            Dim oPres As PromptPointResult = SupExtEditor.ActEdt.GetPoint(oPopt)

                            If oPres.Status = PromptStatus.OK Then

                                ' The user's object snap mode is saved and OSMODE is forced to 1
                                ' only for the After Vertex pick, then restored whether or not
                                ' that pick succeeds.
                                Dim oObSnap As Int16 = CShort(Application.GetSystemVariable("OSMODE"))
                                Application.SetSystemVariable("OSMODE", 1)

                                Dim oBver As PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbCrLf & "DS> After Vertex: ")

                                If oBver.Status = PromptStatus.OK Then

                                    Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                        Dim oEnt As Entity = DirectCast(oFres.ObjectId.GetObject(OpenMode.ForWrite), Entity)
                                        Dim oData As List(Of Vertex3d) = GenFigures.GetData(oEnt)
                                        ' The snapped point is looked up in the vertex list, and
                                        ' the new vertex goes right after the vertex found.
                                        Dim oIndex As Integer = Vertex3dList.IndexOf(oData, oBver.Value)
                                        ' The picked point is inserted exactly as picked; it is
                                        ' not projected onto the figure.
                                        oData.Insert(oIndex + 1, New Vertex3d(oPres.Value))
                                        SupExtEditor.DrawDot(SupExtEditor.ActEdt, oPres.Value, 8)
                                        GenFigures.SetData(oEnt, oData)
                                        oDBTrans.Commit()
                                        oDone = False
                                    End Using

                                End If

                                ' Restored on both paths, after a failed After Vertex pick as well
                                ' as after an insertion.
                                Application.SetSystemVariable("OSMODE", oObSnap)

                            End If

                        Loop

                    ' Places vertices at entered distances measured along the figure from one base
                    ' vertex picked once.
                    Case "Relative"

                        ' The base vertex is picked once with OSMODE forced to 1, and the user's
                        ' value is restored right after that pick.
                        Dim oObSnap As Int16 = CShort(Application.GetSystemVariable("OSMODE"))
                        Application.SetSystemVariable("OSMODE", 1)

                        Dim oBver As PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbCrLf & "DS> After Vertex: ")
                        Application.SetSystemVariable("OSMODE", oObSnap)

                        Dim oDone As Boolean = False

                        ' If the base pick failed, this loop runs once and does nothing. Otherwise
                        ' it repeats until the distance prompt is ended with Enter or cancel.
                        Do Until oDone

                            oDone = True

                            If oBver.Status = PromptStatus.OK Then

                                Dim oDopt As New Bricscad.EditorInput.PromptDistanceOptions(vbCrLf & "DS> Vertex Distance:")

                                oDopt.AllowNone = True
                                Dim oDres As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(oDopt)

                                If oDres.Status = PromptStatus.OK Then

                                    Using oDBTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                        Dim oEnt As Entity = DirectCast(oFres.ObjectId.GetObject(OpenMode.ForWrite), Entity)
                                        Dim oData As List(Of Vertex3d) = GenFigures.GetData(oEnt)
                                        Dim oCurve As Curve = DirectCast(oEnt, Curve)
                                        Dim oFlatCurve As Curve = SupExtCurve.Flattened(oCurve)
                                        Dim oVDistDic As New SortedDictionary(Of Double, Vertex3d)

                                        For Each oVert As Vertex3d In oData
                                            Dim oDist As Double = oFlatCurve.GetDistAtPoint(SupExtPoint3d.Flattened(oVert.Point, 0.0))
                                            oVDistDic.Add(oDist, oVert)
                                        Next

                                        ' The base distance is recomputed from the same picked
                                        ' point on every pass, so offsets do not add up: a base at
                                        ' 10 with 5 entered gives 15, and then 3 entered gives 13.
                                        Dim oDistPnt As Point3d = oFlatCurve.GetClosestPointTo(oBver.Value, False)
                                        Dim oDefDist As Double = oFlatCurve.GetDistAtPoint(oDistPnt)
                                        Dim oNewDist As Double = oDefDist + oDres.Value
                                        ' Unlike the Distance mode, the point is taken from the
                                        ' flattened curve, so the new vertex is placed at Z 0.
                                        Dim oNewPoint3d As Point3d = oFlatCurve.GetPointAtDist(oNewDist)
                                        SupExtEditor.DrawDot(SupExtEditor.ActEdt, oNewPoint3d, 8)
                                        ' An offset that lands on an existing vertex distance adds
                                        ' no vertex, though the dot above is still drawn.
                                        If Not oVDistDic.ContainsKey(oNewDist) Then oVDistDic.Add(oNewDist, New Vertex3d(oNewPoint3d))

                                        oData.Clear()
                                        For Each oItem As KeyValuePair(Of Double, Vertex3d) In oVDistDic
                                            oData.Add(oItem.Value)
                                        Next
                                        GenFigures.SetData(oEnt, oData)

                                        oFlatCurve.Dispose()
                                        oDBTrans.Commit()

                                    End Using

                                    ' Refreshes the display so the changed figure shows before the
                                    ' next distance prompt.
                                    SupExtEditor.ActEdt.UpdateScreen()

                                    oDone = False

                                End If

                            End If

                        Loop

                End Select

            End If

            ' Removes the pointer and dots drawn for the selected figure once every mode has
            ' finished.
            SupExtEditor.DrawClear(SupExtEditor.ActEdt)

        End Sub

    End Class

End Module
