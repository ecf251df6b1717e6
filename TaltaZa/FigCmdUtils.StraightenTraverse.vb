' Provides three editor commands that work on arc, line, mline, polyline, lwpolyline and spline
' figures in the active drawing. Statistics has the user select figures and then either annotates
' each one in model space with aligned dimensions or a centroid marker, or fills a table with
' per-figure measurements. The chosen options are saved in the registry under
' "TaltaZa"/"FigExtInf" so that the next run offers them as defaults. Straighten takes one figure
' and two points picked with endpoint snap, and passes them to GenFigures.FigStraighten. Traverse
' builds a polyline from distances entered along a compass bearing, shows progress as transient
' graphics, and adds the result to model space when finished.
Imports Teigha.BoundaryRepresentation
Imports Teigha.DatabaseServices
Imports Teigha.GraphicsSystem
Imports Teigha.Geometry
Imports Teigha.ApplicationServices
Imports Teigha.EditorInput
Imports Teigha.Colors


Imports Bricscad.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows

Imports DotNetSupp

Partial Module FigCmdUtils
    Partial Public Class Draw
    End Class

    ''' <summary>
    ''' Selects the figures before asking for an option. If either prompt is cancelled, the command
    ''' exits before any registry value or drawing entity is written.
    ''' </summary>
    Public Sub Statistics()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")
        ' Used as the registry section for both the primary option ("PriOpt") and the label
        ' sub-option ("SecOpt").
        Dim strBlk As String = "FigExtInf"
        '
        '-----------------------------Select figures by LayerName---------------------------------
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
        Dim FltLay As New List(Of TypedValue)
        ' A DXF start-name filter, so the selection only accepts these six entity types.
        FltLay.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Dim PsrFig As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter(FltLay.ToArray))
        If PsrFig.Status <> PromptStatus.OK Then Exit Sub
        '
        '-----------------------------Set parameters for report generation------------------------
        Dim PkoOpt As New PromptKeywordOptions(vbCrLf & "DS> Option:")
        PkoOpt.Keywords.Add("Label")
        PkoOpt.Keywords.Add("Report")
        PkoOpt.Keywords.Add("eXit")
        ' The last stored choice becomes the default keyword. "Report" is passed along for the
        ' case where nothing is stored yet.
        PkoOpt.Keywords.Default = CStr(GenRegistry.RegGetValue("TaltaZa", strBlk, "PriOpt", "Report"))
        Dim PsrOpt As PromptResult = SupExtEditor.ActEdt.GetKeywords(PkoOpt)
        If PsrOpt.Status <> PromptStatus.OK Then Exit Sub
        Dim lstIdsFigs As List(Of ObjectId) = New List(Of ObjectId)(PsrFig.Value.GetObjectIds())
        ' Stored before branching, so the next run defaults to this choice. "eXit" is stored too,
        ' but it matches no Case below and the command simply ends.
        GenRegistry.RegPutValue("TaltaZa", strBlk, "PriOpt", PsrOpt.StringResult)
        Select Case PsrOpt.StringResult
            Case "Label" 'Proceed with subOptions, parms for dimensioning
                Dim PkoLab As New PromptKeywordOptions(vbCrLf & "DS> Label:")
                PkoLab.Keywords.Add("boxHgt")
                PkoLab.Keywords.Add("boxWid")
                PkoLab.Keywords.Add("Ctrpnt")
                PkoLab.Keywords.Add("Gapmax")
                PkoLab.Keywords.Add("segMin")
                PkoLab.Keywords.Add("Segmax")
                ' The label sub-option is remembered separately and starts from "Gapmax".
                PkoLab.Keywords.Default = CStr(GenRegistry.RegGetValue("TaltaZa", strBlk, "SecOpt", "Gapmax"))
                Dim PsrLab As PromptResult = SupExtEditor.ActEdt.GetKeywords(PkoLab)
                If PsrLab.Status <> PromptStatus.OK Then Exit Sub
                ' The current text size sets the dimension offsets. Box-height dimensions sit 5
                ' times this east of the right edge, and box-width dimensions sit 1 times this
                ' below the bottom edge. With a text size of 2.5, that gives 12.5 and 2.5 units.
                Dim dblHgt As Double = SupExtEditor.TextSize(SupExtEditor.ActEdt)
                GenRegistry.RegPutValue("TaltaZa", strBlk, "SecOpt", PsrLab.StringResult)

                ' One transaction covers every selected figure, and model space is opened for
                ' write once. All labels are committed together after the loop.
                Using Tro As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim MSpBtr As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                    SupExtEditor.ProgressInit(SupExtEditor.ActEdt, "Processing:", lstIdsFigs.Count)
                    For Each idFig As ObjectId In lstIdsFigs
                        Dim entFig As Entity = idFig.GetObject(OpenMode.ForRead)
                        ' Item1 of the name/description pair is the text shown on markers and in
                        ' the report.
                        Dim strFig As String = GenFigures.GetNameDesc(entFig).Item1
                        ' The figure's vertices are used for the centroid and, in the report, for
                        ' the vertex count and orientation.
                        Dim Pnts3d As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(entFig))
                        Dim extFig As Extents3d = entFig.GeometricExtents
                        Select Case PsrLab.StringResult
                            Case "boxHgt"
                                SupExtBlockRec.AddDimAli(MSpBtr, SupExtPoint3d.East(SupExtExtents3d.LowerRight(extFig, False), dblHgt * 5.0), SupExtPoint3d.East(SupExtExtents3d.UpperRight(extFig, False), dblHgt * 5.0), "")
                            Case "boxWid"
                                SupExtBlockRec.AddDimAli(MSpBtr, SupExtPoint3d.South(SupExtExtents3d.LowerLeft(extFig, False), dblHgt), SupExtPoint3d.South(SupExtExtents3d.LowerRight(extFig, False), dblHgt), "")
                            Case "Ctrpnt"
                                ' The centroid is computed with the AlwaysInside method. The
                                ' marker shows the figure name as its text and the coordinates to
                                ' three decimals as its note.
                                Dim ptnCtr As Point3d = SupExtPoint3d.Centroid(Pnts3d, SupExtPoint3d.CentroidMethod.AlwaysInside)
                                Dim ptmCtr As New Point3d(ptnCtr.X, ptnCtr.Y, ptnCtr.Z)
                                Dim idnMar As ObjectId = GeoMarker.Add(New GeoMarker.MarkerData() With {.InsPnt = ptmCtr, .TxtStr = strFig, .NotStr = SupExtPoint3d.ToStringXYZ(ptnCtr, "F3")})
                                Dim entMar As Entity = idnMar.GetObject(OpenMode.ForWrite)
                            Case "Gapmax"
                                ' The sign argument chooses the extreme. 1 is used here and for
                                ' GapMax in the report, and -1 for GapMin. The two points returned
                                ' become the ends of the dimension.
                                Dim ptsGMA As SupExtPoint3d.Point3dPair = GenFigures.FigGapMinMax(idFig, 1)
                                Dim diaGMA As AlignedDimension = SupExtBlockRec.AddDimAli(MSpBtr, ptsGMA.Item1, ptsGMA.Item2, "")
                                ' Both extension lines are suppressed, so only the dimension line
                                ' and its text appear between the two points.
                                diaGMA.Dimse1 = True
                                diaGMA.Dimse2 = True
                            Case "segMin"
                                ' -1 picks the shortest segment, matching the SegMin report
                                ' column.
                                Dim ptsSMI As SupExtPoint3d.Point3dPair = GenFigures.FigSegMinMax(idFig, -1)
                                Dim diaSMI As AlignedDimension = SupExtBlockRec.AddDimAli(MSpBtr, ptsSMI.Item1, ptsSMI.Item2, "")
                                diaSMI.Dimse1 = True
                                diaSMI.Dimse2 = True
                            Case "Segmax"
                                Dim ptsSMA As SupExtPoint3d.Point3dPair = GenFigures.FigSegMinMax(idFig, 1)
                                Dim diaSMA As AlignedDimension = SupExtBlockRec.AddDimAli(MSpBtr, ptsSMA.Item1, ptsSMA.Item2, "")
                                diaSMA.Dimse1 = True
                                diaSMA.Dimse2 = True
                        End Select
                        ' The progress counter is advanced once per figure, whichever label was
                        ' chosen.
                        SupExtEditor.ProgressBump(SupExtEditor.ActEdt)
                    Next
                    SupExtEditor.ProgressStop(SupExtEditor.ActEdt)
                    Tro.Commit()
                End Using
            ' Builds an in-memory grid, with one row per selected figure, and shows it to the
            ' user.
            Case "Report"
                'Generate report(H:Header,D:Data,T:Table)
                Using dg As DataGridView = New DataGridView
                    dg.AllowUserToAddRows = False
                    dg.RowHeadersVisible = False

                    ' The column order must match the argument order of dg.Rows.Add below, because
                    ' values are added by position.
                    dg.Columns.Add("COL000", "FigNam")
                    dg.Columns.Add("COL001", "VtxCnt")
                    dg.Columns.Add("COL002", "ClkWis")
                    dg.Columns.Add("COL003", "BoxWid")
                    dg.Columns.Add("COL004", "BoxHgt")
                    dg.Columns.Add("COL005", "GapMin")
                    dg.Columns.Add("COL006", "GapMax")
                    dg.Columns.Add("COL007", "SegMin")
                    dg.Columns.Add("COL008", "SegMax")
                    dg.Columns.Add("COL009", "CtrPnt")

                    Using Tro As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                        Dim MSpBtr As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                        SupExtEditor.ProgressInit(SupExtEditor.ActEdt, "Processing:", lstIdsFigs.Count)
                        For Each idFig As ObjectId In lstIdsFigs
                            Dim entFig As Entity = idFig.GetObject(OpenMode.ForRead)
                            Dim strFig As String = GenFigures.GetNameDesc(entFig).Item1
                            Dim Pnts3d As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(entFig))
                            Dim extFig As Extents3d = entFig.GeometricExtents
                            '================================================================================
                            Dim strGMI As String = GenFigures.FigGapMinMax(idFig, -1).Distance2D().ToString("F3")
                            Dim strGMA As String = GenFigures.FigGapMinMax(idFig, 1).Distance2D().ToString("F3")
                            Dim strSMI As String = GenFigures.FigSegMinMax(idFig, -1).Distance2D().ToString("F3")
                            Dim strSMA As String = GenFigures.FigSegMinMax(idFig, 1).Distance2D().ToString("F3")
                            Dim strCTR As String = SupExtPoint3d.ToStringXYZ(SupExtPoint3d.Centroid(Pnts3d, SupExtPoint3d.CentroidMethod.AlwaysInside), "F3")
                            ' ClkWis holds whatever SupExtPoint3d.Clockwise returns for the vertex
                            ' list, and VtxCnt is the raw vertex count.
                            dg.Rows.Add(strFig, Pnts3d.Count, SupExtPoint3d.Clockwise(Pnts3d), SupExtExtents3d.Width(extFig).ToString("F3"), SupExtExtents3d.Height(extFig).ToString("F3"), strGMI, strGMA, strSMI, strSMA, strCTR)
                            SupExtEditor.ProgressBump(SupExtEditor.ActEdt)
                        Next
                        SupExtEditor.ProgressStop(SupExtEditor.ActEdt)
                        Tro.Commit()
                    End Using
                    ' The grid is shown here, inside the Using block, because it is disposed as
                    ' soon as the block ends.
                    SupExtDataGrid.PromptOutput(dg)
                End Using
        End Select
    End Sub

    ''' <summary>
    ''' Uses an unfiltered single-entity pick, then checks the type by hand against the same name
    ''' list used in Statistics.
    ''' </summary>
    Public Sub Straighten()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")
        Dim PeoFig As New PromptEntityOptions(vbLf & "DS> Select Figure:")
        Dim fltTV As New List(Of TypedValue)
        fltTV.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Dim PerFig As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(PeoFig)
        If PerFig.Status <> PromptStatus.OK Then Exit Sub
        ' The filter string is split on commas and compared with the picked object's DXF name. For
        ' example, a picked CIRCLE gives index -1, so the command reports the unsupported type and
        ' stops.
        If Array.IndexOf(CStr(fltTV(0).Value).Split(","c), PerFig.ObjectId.ObjectClass.DxfName) < 0 Then
            SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Unsupported figure type.")
            Exit Sub
        End If
        '
        '=====================================Straighten the polylines================================
        Dim SB As Database = Application.DocumentManager.MdiActiveDocument.Database

        Using Tro As Transaction = SB.TransactionManager.StartTransaction()
            ' OSMODE is saved, then forced to 1 (endpoint snap) so both picks land on existing
            ' vertices. It is restored below whether or not the points were picked.
            Dim oldOsn As Short = CShort(Application.GetSystemVariable("OSMODE"))
            SupExtEditor.EchoString(SupExtEditor.ActEdt(), "DS> Osnap set to EndPoint ...", True)
            Application.SetSystemVariable("OSMODE", 1)
            Dim PnoBeg As PromptPointOptions = New PromptPointOptions(vbCrLf & "DS> Start Point:")
            Dim PnrBeg As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PnoBeg)
            If PnrBeg.Status = PromptStatus.OK Then
                ' A transient triangle of size 10 marks the picked point. The DrawClear call below
                ' removes it.
                SupExtEditor.DrawTriangle(SupExtEditor.ActEdt(), PnrBeg.Value, 10)
                ' Using the start point as base point gives a rubber band from the start while the
                ' end point is picked.
                Dim PnoEnd As PromptPointOptions = New PromptPointOptions(vbCrLf & "DS> Ending Point:") : PnoEnd.UseBasePoint = True : PnoEnd.BasePoint = PnrBeg.Value
                Dim PnrEnd As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PnoEnd)
                If PnrEnd.Status = PromptStatus.OK Then
                    SupExtEditor.DrawTriangle(SupExtEditor.ActEdt(), PnrEnd.Value, 10)
                    ' The actual reshaping is delegated to FigStraighten. It runs inside this
                    ' transaction, which is committed below.
                    GenFigures.FigStraighten(PerFig.ObjectId(), PnrBeg.Value, PnrEnd.Value)
                End If
            End If
            Application.SetSystemVariable("OSMODE", oldOsn)
            SupExtEditor.DrawClear(SupExtEditor.ActEdt())
            Tro.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Keeps a current point, a bearing in degrees (0 north, 90 east, 180 south, 270 west) and the
    ''' vertex list. Each distance entered adds one vertex along the current bearing.
    ''' </summary>
    Public Sub Traverse()
        Dim PnoBeg As New PromptPointOptions(vbCrLf & "DS> Starting Point:")
        Dim PnrBeg As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PnoBeg)
        If PnrBeg.Status <> PromptStatus.OK Then Exit Sub

        Dim dblAzi As Double = 0.0
        ' Holds the finish mode: -1 discards the traverse, 0 creates an open polyline, and 1
        ' creates a closed polyline.
        Dim intCls As Integer = -1
        Dim bolDon As Boolean = False
        Dim ptnDrf As Point3d = PnrBeg.Value
        SupExtEditor.DrawPointer(SupExtEditor.ActEdt(), ptnDrf, dblAzi, 10)

        Dim lstPnts As List(Of Point3d) = New List(Of Point3d)({ptnDrf})
        Using Tra As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Do While Not bolDon
                ' The prompt is rebuilt on every pass so that "Undo" is offered only once at least
                ' one segment exists.
                Dim PdoLen As New PromptDistanceOptions(vbCrLf & "DS> Enter Distance or :")
                PdoLen.Keywords.Add("Angle")
                PdoLen.Keywords.Add("Close")
                PdoLen.Keywords.Add("Flip")
                PdoLen.Keywords.Add("Left")
                PdoLen.Keywords.Add("Right")
                PdoLen.Keywords.Add("North")
                PdoLen.Keywords.Add("South")
                PdoLen.Keywords.Add("East")
                PdoLen.Keywords.Add("West")
                If lstPnts.Count > 1 Then PdoLen.Keywords.Add("Undo")
                ' Pressing Enter returns status None, which the final Else branch treats as
                ' finishing an open polyline.
                PdoLen.AllowNone = True
                Dim PdrLen As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(PdoLen)
                ' Transient graphics are wiped and every committed segment is redrawn, which also
                ' removes the old direction pointer.
                SupExtEditor.DrawClear(SupExtEditor.ActEdt())

                If lstPnts.Count > 1 Then
                    For L As Integer = 0 To lstPnts.Count - 2
                        SupExtEditor.DrawLine(SupExtEditor.ActEdt(), lstPnts(L + 0), lstPnts(L + 1), 1)
                    Next
                End If

                If PdrLen.Status = PromptStatus.Keyword Then
                    Select Case PdrLen.StringResult.ToUpper()
                        Case "ANGLE"
                            Dim PaoAng As New PromptAngleOptions(vbCrLf & "DS> Enter or Pick Two Points for New Angle Direction:") : PaoAng.BasePoint = ptnDrf : PaoAng.UseBasePoint = True
                            Dim PdrAng As PromptDoubleResult = SupExtEditor.ActEdt.GetAngle(PaoAng)
                            ' The picked or typed angle is converted to azimuth, so the rest of
                            ' the loop works in bearings only.
                            If PdrAng.Status = PromptStatus.OK Then dblAzi = GenMath.Math2Azimuth(PdrAng.Value)
                        Case "CLOSE"
                            bolDon = True : intCls = 1
                        Case "EAST"
                            dblAzi = 90.0
                        Case "FLIP"
                            ' Flip, Left and Right change the bearing relatively, while the
                            ' compass keywords set it absolutely. Results outside 0–360 are
                            ' wrapped after the Select.
                            dblAzi += 180.0
                        Case "LEFT"
                            dblAzi -= 90.0
                        Case "NORTH"
                            dblAzi = 0.0
                        Case "RIGHT"
                            dblAzi += 90.0
                        Case "SOUTH"
                            dblAzi = 180.0
                        Case "UNDO"
                            ' Undo is offered only with two or more points, so at least one point
                            ' remains after removal for the current point to fall back to.
                            If lstPnts.Count > 0 Then
                                lstPnts.RemoveAt(lstPnts.Count - 1) : ptnDrf = lstPnts.Item(lstPnts.Count - 1)
                                SupExtEditor.DrawClear(SupExtEditor.ActEdt())
                                If lstPnts.Count > 1 Then
                                    For L As Integer = 0 To lstPnts.Count - 2
                                        SupExtEditor.DrawLine(SupExtEditor.ActEdt(), lstPnts(L + 0), lstPnts(L + 1), 1)
                                    Next
                                End If
                            End If
                        Case "WEST"
                            dblAzi = 270.0
                    End Select
                    If Not bolDon Then
                        ' Applies a single wrap step. Bearing 0 plus Left gives -90, which becomes
                        ' 270. Bearing 270 plus Flip gives 450, which becomes 90. Exactly 360 is
                        ' left unchanged.
                        If dblAzi < 0.0 Then dblAzi = 360.0 - Math.Abs(dblAzi) Else If dblAzi > 360.0 Then dblAzi = dblAzi - 360.0
                    End If
                ElseIf PdrLen.Status = PromptStatus.OK Then
                    Dim dblLen As Double = PdrLen.Value
                    ' The new vertex is placed at the entered distance from the current point
                    ' along the current bearing.
                    Dim ptnEnd As Point3d = ExtMath.PntPolar(ptnDrf, dblAzi, dblLen, Double.MinValue)
                    SupExtEditor.DrawLine(SupExtEditor.ActEdt, ptnDrf, ptnEnd, 1)
                    ' The new end becomes the current point, so the next distance continues from
                    ' here.
                    lstPnts.Add(ptnEnd) : ptnDrf = ptnEnd
                ElseIf PdrLen.Status = PromptStatus.Cancel Then
                    ' Cancel (Esc) ends the loop with mode -1, so no polyline is created.
                    bolDon = True : intCls = -1
                Else
                    ' Any other status, including None from Enter, ends the loop with an open
                    ' polyline.
                    bolDon = True : intCls = 0
                End If
                ' The pointer is redrawn at the current point with the current bearing, after
                ' every input including bearing changes.
                SupExtEditor.DrawPointer(SupExtEditor.ActEdt(), ptnDrf, dblAzi, 10)
            Loop

            ' At least two points are needed to form a segment. A cancelled traverse, or one with
            ' no segments, adds nothing.
            If intCls > -1 AndAlso lstPnts.Count > 1 Then
                Dim idnPgn As ObjectId = ObjectId.Null
                ' A nested transaction appends the polyline. It commits before the outer
                ' transaction does.
                Using Tro As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim MSpBtr As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                    Using pgnLoop As Polyline = New Polyline(lstPnts.Count)
                        pgnLoop.SetDatabaseDefaults()
                        For iPnt As Integer = 0 To lstPnts.Count - 1
                            ' Z values are dropped when the points are converted to 2D. A bulge of
                            ' 0 and zero widths give straight segments.
                            pgnLoop.AddVertexAt(iPnt, SupExtPoint3d.To2D(lstPnts(iPnt)), 0, 0, 0)
                        Next
                        ' Plinegen makes the linetype pattern run continuously across vertices
                        ' instead of restarting at each one.
                        pgnLoop.Plinegen = True
                        ' The polyline is closed only when the traverse ended with the Close
                        ' keyword.
                        pgnLoop.Closed = CBool(IIf(intCls = 1, True, False))
                        MSpBtr.AppendEntity(pgnLoop)
                        Tro.AddNewlyCreatedDBObject(pgnLoop, True)
                        idnPgn = pgnLoop.ObjectId
                    End Using
                    Tro.Commit()
                End Using
            End If
            Tra.Commit()
        End Using
        ' Clears the remaining transient segments and pointer once the command ends.
        SupExtEditor.DrawClear(SupExtEditor.ActEdt())
    End Sub
End Module
