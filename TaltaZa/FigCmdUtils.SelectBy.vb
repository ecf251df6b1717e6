' Filters and reorients the linear figures a user picks in the editor. SelectBy gets a selection
' limited to arcs, lines, multilines, polylines, lightweight polylines and splines. It asks for a
' method (area, elevation, length or position against a surface), tests each figure inside one
' transaction, and makes the survivors the editor's current selection. SetClkWise reverses the
' chosen figures whose direction differs from the requested one. Both commands read vertices
' through GenFigures.GetData and Vertex3dList, and they keep the last keyword picked in the
' registry under the TaltaZa key so it becomes the next default.
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Bricscad.EditorInput
Imports Bricscad.DatabaseServices
Imports SupExtApp
Imports DotNetSupp
Imports System.Collections.Generic
Partial Module FigCmdUtils
    ''' <summary>
    ''' Runs as a chain of prompts: selection, method, then method-specific values, with the matches
    ''' gathered in ColFigureId. A cancel at any prompt still falls through to the final report,
    ''' which then says no figures qualified.
    ''' </summary>
    Public Sub SelectBy()
        Call SetCommandHelp(ActEdt, "")

        ' One registry section holds two keys: PriOpt for the method and SecOpt for the surface
        ' relation. Each default therefore survives between runs on its own.
        Const rgSection As String = "FigSelCmd"
        Dim ColFigureId As New List(Of ObjectId)

        ActEdt.WriteMessage(vbLf & "DS> Select Figures To Evaluate ...")
        ' DXF group code 0 matches the entity type name, and a comma-separated list accepts any of
        ' the listed types.
        Dim OptFilt As New SelectionFilter({New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")})
        Dim SelSetRes As PromptSelectionResult = ActEdt.GetSelection(OptFilt)

        If SelSetRes.Status = PromptStatus.OK Then

            Dim KeyOptRes1 As PromptResult
            Dim KeyOptMeth As New PromptKeywordOptions(vbCrLf & "DS> Method:")
            KeyOptMeth.Keywords.Add("Area")
            KeyOptMeth.Keywords.Add("Elevation")
            KeyOptMeth.Keywords.Add("Length")
            KeyOptMeth.Keywords.Add("Surface")
            ' Falls back to "Area" when no value has been stored yet.
            KeyOptMeth.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", rgSection, "PriOpt", "Area")
            KeyOptRes1 = ActEdt.GetKeywords(KeyOptMeth)

            ' Both OK and Keyword count as a valid choice; any other status ends the command with
            ' nothing selected.
            If (KeyOptRes1.Status = PromptStatus.OK) Or (KeyOptRes1.Status = PromptStatus.Keyword) Then
                ' The choice is saved before the sub-prompts, so it becomes the next default even
                ' if a later prompt is cancelled.
                GenRegistry.RegPutValue("TaltaZa", rgSection, "PriOpt", KeyOptRes1.StringResult)

                Select Case KeyOptRes1.StringResult

                    Case "Area"
                        ' Stays False unless both bounds are entered, so cancelling either prompt
                        ' skips filtering entirely.
                        Dim OptValid As Boolean = False
                        Dim RngValMin As Double
                        Dim RngValMax As Double
                        Dim OptValMin As New PromptDoubleOptions(vbCrLf & "DS> Minimum Area:")
                        OptValMin.DefaultValue = 0.0
                        Dim ResValMin As PromptDoubleResult = ActEdt.GetDouble(OptValMin)
                        If ResValMin.Status = PromptStatus.OK Then
                            Dim OptValMax As New PromptDoubleOptions(vbCrLf & "DS> Maximum Area:")
                            ' Integer.MaxValue works as an effectively unbounded upper limit when
                            ' the user just accepts the default.
                            OptValMax.DefaultValue = Integer.MaxValue
                            Dim ResValMax As PromptDoubleResult = ActEdt.GetDouble(OptValMax)
                            If ResValMax.Status = PromptStatus.OK Then
                                RngValMin = ResValMin.Value
                                RngValMax = ResValMax.Value
                                OptValid = True
                            End If
                        End If

                        If OptValid Then
                            Using Sttr As Transaction = ActDbs.TransactionManager.StartTransaction
                                ' The range is inclusive. With min 10 and max 50, a curve of area
                                ' 50 is kept and one of 50.0001 is dropped. Selected entities that
                                ' are not Curve objects are skipped by the TryCast.
                                For Each FigId As ObjectId In SelSetRes.Value.GetObjectIds
                                    Dim Crv As Curve = TryCast(FigId.GetObject(OpenMode.ForRead), Curve)
                                    If Crv Is Nothing Then Continue For
                                    Dim CrvArea As Double = SupExtCurve.Area2D(Crv)
                                    If (CrvArea >= RngValMin) AndAlso (CrvArea <= RngValMax) Then ColFigureId.Add(FigId)
                                Next
                                ' Only reads happen here, but committing ends the transaction
                                ' normally.
                                Sttr.Commit()
                            End Using
                        End If

                    Case "Elevation"
                        Dim KeyOptDat As New PromptKeywordOptions(vbCrLf & "DS> Option:")
                        KeyOptDat.Keywords.Add("Flat")
                        KeyOptDat.Keywords.Add("Range")

                        Dim KeyOptRes2 As PromptResult = ActEdt.GetKeywords(KeyOptDat)
                        If (KeyOptRes2.Status = PromptStatus.OK) Or (KeyOptRes2.Status = PromptStatus.Keyword) Then

                            ' Starts True because Flat needs no bounds; the Range branch resets it
                            ' until both bounds are given.
                            Dim OptValid As Boolean = True
                            Dim RngValMin As Double
                            Dim RngValMax As Double

                            If KeyOptRes2.StringResult.ToUpper = "RANGE" Then
                                OptValid = False
                                Dim OptValMin As New PromptDoubleOptions(vbCrLf & "DS> Minimum Elevation:")
                                ' The defaults of Integer.MinValue and Integer.MaxValue leave the
                                ' range effectively open on both ends.
                                OptValMin.DefaultValue = Integer.MinValue
                                Dim ResValMin As PromptDoubleResult = ActEdt.GetDouble(OptValMin)
                                If ResValMin.Status = PromptStatus.OK Then

                                    Dim OptValMax As New PromptDoubleOptions(vbCrLf & "DS> Maximum Elevation:")
                                    OptValMax.DefaultValue = Integer.MaxValue
                                    Dim ResValMax As PromptDoubleResult = ActEdt.GetDouble(OptValMax)
                                    If ResValMax.Status = PromptStatus.OK Then
                                        RngValMin = ResValMin.Value
                                        RngValMax = ResValMax.Value
                                        OptValid = True
                                    End If
                                End If
                            End If

                            If OptValid Then
                                Using Sttr As Transaction = ActDbs.TransactionManager.StartTransaction
                                    For Each FigId As ObjectId In SelSetRes.Value.GetObjectIds
                                        Dim FigEnt As Entity = FigId.GetObject(OpenMode.ForRead)
                                        ' Every returned vertex feeds the minimum and maximum Z,
                                        ' so one stray vertex decides the result.
                                        Dim FigVtx As List(Of Vertex3d) = GenFigures.GetData(FigEnt)
                                        Dim ZElevs As List(Of Double) = Vertex3dList.Elevations(FigVtx)
                                        Dim MinElev As Double = DotNetSupp.GenDouble.Minimum(ZElevs)
                                        Dim MaxElev As Double = DotNetSupp.GenDouble.Maximum(ZElevs)

                                        ' Flat compares the minimum and maximum with no tolerance:
                                        ' Z values of 10.0 and 10.0000001 are not flat.
                                        If KeyOptRes2.StringResult.ToUpper = "FLAT" Then
                                            If MinElev.Equals(MaxElev) Then ColFigureId.Add(FigId)
                                        ElseIf KeyOptRes2.StringResult.ToUpper = "RANGE" Then
                                            ' The whole figure must lie inside the bounds. With
                                            ' min 0 and max 100, a figure spanning Z 5 to 120 is
                                            ' rejected.
                                            If ((MinElev >= RngValMin) AndAlso (MaxElev <= RngValMax)) Then ColFigureId.Add(FigId)
                                        End If
                                    Next
                                    Sttr.Commit()
                                End Using
                            End If
                        End If

                    ' Same pattern as Area, but it measures Length2D and again keeps values inside
                    ' the inclusive range.
                    Case "Length"
                        Dim OptValid As Boolean = False
                        Dim RngValMin As Double
                        Dim RngValMax As Double
                        Dim OptValMin As New PromptDoubleOptions(vbCrLf & "DS> Minimum Length:")
                        OptValMin.DefaultValue = 0.0
                        Dim ResValMin As PromptDoubleResult = ActEdt.GetDouble(OptValMin)
                        If ResValMin.Status = PromptStatus.OK Then

                            Dim OptValMax As New PromptDoubleOptions(vbCrLf & "DS> Maximum Length:")
                            OptValMax.DefaultValue = Integer.MaxValue
                            Dim ResValMax As PromptDoubleResult = ActEdt.GetDouble(OptValMax)
                            If ResValMax.Status = PromptStatus.OK Then
                                RngValMin = ResValMin.Value
                                RngValMax = ResValMax.Value
                                OptValid = True
                            End If
                        End If

                        If OptValid Then
                            Using Sttr As Transaction = ActDbs.TransactionManager.StartTransaction
                                For Each FigId As ObjectId In SelSetRes.Value.GetObjectIds
                                    Dim Crv As Curve = TryCast(FigId.GetObject(OpenMode.ForRead), Curve)
                                    If Crv Is Nothing Then Continue For
                                    Dim CrvLen As Double = SupExtCurve.Length2D(Crv)
                                    If (CrvLen >= RngValMin) AndAlso (CrvLen <= RngValMax) Then ColFigureId.Add(FigId)
                                Next
                                Sttr.Commit()
                            End Using
                        End If

                    Case "Surface"
                        ' The transaction is opened before the surface is chosen, so the surface
                        ' lookups and the figure reads share it.
                        Using Sttr As Transaction = ActDbs.TransactionManager.StartTransaction
                            ' When ValRes is false no further prompt appears, and the command ends
                            ' with no figures selected.
                            Dim SurInf As Surfaces.SurfaceInfo = Surfaces.EditorSelect

                            If SurInf.ValRes Then
                                Dim KeyOptRes2 As PromptResult
                                Dim KeyOptDat As New PromptKeywordOptions(vbCrLf & "DS> Residing:")
                                KeyOptDat.Keywords.Add("Above")
                                KeyOptDat.Keywords.Add("Below")
                                KeyOptDat.Keywords.Add("Draped")
                                KeyOptDat.Keywords.Add("Intersect")
                                ' The relation default comes from the SecOpt key and falls back to
                                ' "Above".
                                KeyOptDat.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", rgSection, "SecOpt", "Above")
                                KeyOptRes2 = ActEdt.GetKeywords(KeyOptDat)

                                If (KeyOptRes2.Status = PromptStatus.OK) Or (KeyOptRes2.Status = PromptStatus.Keyword) Then
                                    GenRegistry.RegPutValue("TaltaZa", rgSection, "SecOpt", KeyOptRes2.StringResult)

                                    For Each FigId As ObjectId In SelSetRes.Value.GetObjectIds
                                        Dim IsIntersected As Boolean = False
                                        ' Holds one sign per vertex: 0 when the surface height
                                        ' equals the vertex Z within 1e-8, 1 when the surface is
                                        ' higher, and -1 when it is lower.
                                        Dim ListElev As New List(Of Integer)
                                        Dim FigEnt As Entity = FigId.GetObject(OpenMode.ForRead)
                                        Dim CrvVtxs As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(FigEnt))

                                        ' Intersect tests each segment between consecutive
                                        ' returned vertices rather than the vertices themselves.
                                        If KeyOptRes2.StringResult.Equals("Intersect") Then
                                            ' Runs Count - 1 times, so a figure with fewer than
                                            ' two points is never tested and is not selected.
                                            For Indx As Integer = 0 To CrvVtxs.Count - 2
                                                Dim FstPnt As Point3d = CrvVtxs.Item(Indx + 0)
                                                Dim LstPnt As Point3d = CrvVtxs.Item(Indx + 1)
                                                ' A segment with no crossing yields a point that
                                                ' SupExtPoint3d.IsValid rejects; each accepted hit
                                                ' is drawn with DrawDot.
                                                Dim IntsPnt As Point3d = Surfaces.Intersection(SurInf.SurNam, FstPnt, LstPnt)
                                                If SupExtPoint3d.IsValid(IntsPnt) Then
                                                    Call DrawDot(ActEdt, IntsPnt, 8)
                                                    IsIntersected = True
                                                End If
                                            Next
                                            ' Looping continues after the first hit so that every
                                            ' crossing gets marked before the figure is added
                                            ' once.
                                            If IsIntersected Then
                                                ColFigureId.Add(FigId)
                                            End If

                                        Else
                                            For Each FigPnt As Point3d In CrvVtxs
                                                Dim PntEle As Double = Surfaces.ElevAtPoint(FigPnt, SurInf.SurNam)
                                                ' The tolerance test runs first, so a vertex within
                                                ' 1e-8 of the surface counts as draped rather than
                                                ' above or below.
                                                If DotNetSupp.GenDouble.FuzzEqual(PntEle, FigPnt.Z, 0.00000001) Then
                                                    ListElev.Add(0)
                                                ElseIf PntEle > FigPnt.Z Then
                                                    ListElev.Add(1)
                                                ElseIf PntEle < FigPnt.Z Then
                                                    ListElev.Add(-1)
                                                End If
                                            Next

                                            ' Above needs every vertex over the surface. For
                                            ' example, a vertex at Z 12 on a surface at 10 gives
                                            ' -1, and one vertex at Z 9 gives 1 and rejects the
                                            ' figure. Below and Draped need all 1s or all 0s in
                                            ' the same way.
                                            Select Case KeyOptRes2.StringResult
                                                Case "Above"
                                                    If GenInteger.AllEquals(ListElev, -1) Then
                                                        ColFigureId.Add(FigId)
                                                    End If
                                                Case "Below"
                                                    If GenInteger.AllEquals(ListElev, 1) Then
                                                        ColFigureId.Add(FigId)
                                                    End If
                                                Case "Draped"
                                                    If GenInteger.AllEquals(ListElev, 0) Then
                                                        ColFigureId.Add(FigId)
                                                    End If
                                            End Select

                                        End If
                                    Next
                                End If
                            End If
                            ' Commits whether or not the relation prompt succeeded, since the
                            ' transaction was opened before any choice was made.
                            Sttr.Commit()
                        End Using

                End Select
            End If
        End If

        ' Replaces the editor's selection only when something qualified; otherwise the current
        ' selection is left as it is.
        If ColFigureId.Count > 0 Then
            Call SetSelection(ActEdt, ColFigureId)
            Call EchoString(ActEdt, "DS> Total of (" & ColFigureId.Count & ") Figures Selected", True)
        Else
            Call EchoString(ActEdt, "DS> No Qualifying Figures Found !!!", True)
        End If

    End Sub

    ''' <summary>
    ''' Reverses figures so that closed ones follow the chosen winding and degenerate ones run
    ''' toward lower X. Figures already in the requested direction are left alone and are not
    ''' counted.
    ''' </summary>
    Public Sub SetClkWise()
        Call SetCommandHelp(ActEdt, "")
        ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

        ' Uses the SelectBy type list with "ARC," removed, so arcs cannot be picked.
        Dim OptFilt As New SelectionFilter({New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE".Replace("ARC,", ""))})
        Dim SelSetRes As PromptSelectionResult = ActEdt.GetSelection(OptFilt)
        If SelSetRes.Status <> PromptStatus.OK Then Exit Sub

        Dim KeyOptRes As PromptResult
        Dim KeyOptMeth As New PromptKeywordOptions(vbCrLf & "DS> Set Direction to:")
        KeyOptMeth.Keywords.Add("clockWise")
        KeyOptMeth.Keywords.Add("Counterclockwise")
        KeyOptMeth.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", "FigSetClk", "PriOpt", "clockWise")
        KeyOptRes = ActEdt.GetKeywords(KeyOptMeth)

        If Not ((KeyOptRes.Status = PromptStatus.OK) Or (KeyOptRes.Status = PromptStatus.Keyword)) Then Exit Sub
        GenRegistry.RegPutValue("TaltaZa", "FigSetClk", "PriOpt", KeyOptRes.StringResult)

        ' True only for the exact string "clockWise"; any other accepted keyword means
        ' counterclockwise.
        Dim ClkWise As Boolean = IIf(KeyOptRes.StringResult = "clockWise", True, False)

        Dim OpnFig As Integer = 0
        Dim ClsFig As Integer = 0

        Using Sttr As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each FigId As ObjectId In SelSetRes.Value.GetObjectIds
                Dim FigEnt As Entity = Sttr.GetObject(FigId, OpenMode.ForWrite)
                Dim FigPts As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(FigEnt))

                ' The area is rounded to 5 decimals, so nearly collinear points count as zero
                ' area, where winding is undefined.
                Dim FigAre As Double = DotNetSupp.GenDouble.RoundTo(SupExtPoint3d.Area(FigPts), 5)
                ' For a zero-area figure the requested direction is ignored: it is reversed when
                ' its first X is greater than its last X. For example, first X 20 and last X 5 is
                ' reversed so it runs from 5 to 20, and it is counted as open.
                If FigAre.Equals(0.0) Then
                    If SupExtPoint3d.First(FigPts).X > SupExtPoint3d.Last(FigPts).X Then
                        Call GenFigures.FigReverse(FigId)
                        OpnFig = OpnFig + 1
                    End If
                Else
                    ' Otherwise the figure is reversed only when its current winding differs from
                    ' the requested one.
                    If Not SupExtPoint3d.Clockwise(FigPts).Equals(ClkWise) Then
                        Call GenFigures.FigReverse(FigId)
                        If SupExtEntity.IsClosed(FigEnt) Then
                            ' FigPts was read before the reversal, so Item(0) is the old start
                            ' point; passing it to FigOrigin puts the closed figure's start back
                            ' on that same vertex.
                            Call GenFigures.FigOrigin(FigId, FigPts.Item(0))
                            ClsFig = ClsFig + 1
                        Else
                            OpnFig = OpnFig + 1
                        End If
                    End If
                End If
            Next
            Sttr.Commit()
        End Using

        ' The counts cover only reversed figures, split by whether they were closed.
        Call EchoString(ActEdt, "DS> Processed (" & ClsFig & ") Closed Figures, (" & OpnFig & ") Open Figures.", True)

    End Sub

End Module
