' Provides editor commands that work on curve figures in the active drawing: sliding a side to
' reach a target area, auditing geometry, breaking figures and closing them. Each command asks for
' a pick or a filtered selection, then for an option or value whose last choice is stored under
' the "TaltaZa" registry key and offered as the next default. Work happens inside a transaction on
' the active database, using vertex lists from GenFigures.GetData and the SupExt helpers for
' geometry and edits. AreaSlide and Audit first clear earlier on-screen glyphs, and Audit draws
' its markers only after its transaction is committed.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Module FigCmdUtils

    ''' <summary>
    ''' Reaches a typed area on a closed figure by sliding the two ends of the picked side along the
    ''' directions of their neighbouring legs. The search is iterative: each pass sets both leg
    ''' lengths to their original length plus VarAra, recomputes the area, and nudges VarAra toward
    ''' the target until the area matches.
    ''' </summary>
    Public Sub AreaSlide()

        SupExtEditor.DrawClear(SupExtEditor.ActEdt)

        Dim PneEnt As New PromptEntityOptions(vbCrLf & "Select Segment:")
        PneEnt.SetRejectMessage(vbCrLf & "DS> Selection Error !")
        ' Passing False for exact match lets any class derived from Curve through, so polylines,
        ' arcs and splines can all be picked.
        PneEnt.AddAllowedClass(GetType(Curve), False)
        Dim PerEnt As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(PneEnt)
        If PerEnt.Status <> PromptStatus.OK Then Exit Sub

        Using OpnTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            Dim CurEnt As Entity = CType(PerEnt.ObjectId.GetObject(OpenMode.ForRead), Entity)
            ' The loop below changes points in VerLst, and only a successful match passes the list
            ' to SetData, so a failed search leaves the figure as it was.
            Dim VerLst As List(Of Vertex3d) = GenFigures.GetData(CurEnt)
            Dim CurCrv As Curve = CType(CurEnt, Curve)
            If CurCrv.Closed Then

                ' CurAra is used both for the report and for sizing the first offset.
                Dim CurAra As Double = Vertex3dList.Area(VerLst)
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Area: " & CurAra.ToString("N4"), True)

                Dim IntCnt As Integer = 0
                Dim AraGud As Boolean = False
                ' The code treats these four indices as two legs: points 1 and 2 slide, while
                ' points 0 and 3 stay fixed as anchors. It needs at least four entries.
                Dim SegKeyLst As List(Of Integer) = SupExtCurve.SegmentKeys(CurCrv, PerEnt.PickedPoint)
                ' First offset is the area gap divided by 200: current 40000 and target 41000 give
                ' VarAra = 1000 / 200 = 5, added to both leg lengths.
                Const ScaFct As Double = 1 / 200
                ' Later corrections are the remaining area gap divided by 1000, so an area that is
                ' 50 off moves the legs by 0.05.
                Const SmaVal As Integer = 1000
                ' Azimuths and lengths are taken once from the original geometry. Each pass
                ' therefore places points 1 and 2 at an absolute distance along the original leg
                ' lines, so errors do not build up from pass to pass.
                Dim ScaAng1 As Double = ExtMath.Azimuth(VerLst(SegKeyLst(0)).Point, VerLst(SegKeyLst(1)).Point)
                Dim ScaAng2 As Double = ExtMath.Azimuth(VerLst(SegKeyLst(3)).Point, VerLst(SegKeyLst(2)).Point)
                Dim ScaDst1 As Double = ExtMath.Distance(VerLst(SegKeyLst(0)).Point, VerLst(SegKeyLst(1)).Point, False)
                Dim ScaDst2 As Double = ExtMath.Distance(VerLst(SegKeyLst(3)).Point, VerLst(SegKeyLst(2)).Point, False)

                ' Glyphs are only preview markers that show which vertices will slide and in which
                ' direction. They do not change the drawing.
                If MapDefault.DisGlyTog Then
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, VerLst(SegKeyLst(0)).Point, 8)
                    SupExtEditor.DrawPointer(SupExtEditor.ActEdt, VerLst(SegKeyLst(1)).Point, ScaAng1, 8)
                    SupExtEditor.DrawPointer(SupExtEditor.ActEdt, VerLst(SegKeyLst(1)).Point, ScaAng1 + 180, 8)
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, VerLst(SegKeyLst(1)).Point, 8)
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, VerLst(SegKeyLst(3)).Point, 8)
                    SupExtEditor.DrawPointer(SupExtEditor.ActEdt, VerLst(SegKeyLst(2)).Point, ScaAng1, 8)
                    SupExtEditor.DrawPointer(SupExtEditor.ActEdt, VerLst(SegKeyLst(2)).Point, ScaAng1 + 180, 8)
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, VerLst(SegKeyLst(2)).Point, 8)
                End If

                Dim PreVal As New PromptDoubleOptions(vbCrLf & "DS> Target Area:")
                PreVal.DefaultValue = CDbl(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigAraSld", "TarVal", 43560.0))
                Dim PdrVal As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(PreVal)
                ' A cancelled target prompt skips the search, but the transaction is still
                ' committed with nothing changed.
                If PdrVal.Status = PromptStatus.OK Then
                    DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigAraSld", "TarVal", PdrVal.Value)

                    Dim VarAra As Double = (PdrVal.Value - CurAra) * ScaFct
                    Dim ScaDir As Boolean = CBool(IIf(CurAra < PdrVal.Value, True, False))

                    Dim StaAra As Double
                    Dim DifAra As Double
                    Dim DifVar As Double
                    ' The search stops after 100000 passes. If no match is found by then, AraGud
                    ' stays False and the failure message is shown.
                    For SegCnt As Integer = 1 To 100000
                        VerLst(SegKeyLst(1)).Point = ExtMath.PntPolar(VerLst(SegKeyLst(0)).Point, ScaAng1, ScaDst1 + VarAra, Double.MinValue)
                        VerLst(SegKeyLst(2)).Point = ExtMath.PntPolar(VerLst(SegKeyLst(3)).Point, ScaAng2, ScaDst2 + VarAra, Double.MinValue)
                        StaAra = Vertex3dList.Area(VerLst)
                        DifAra = Math.Abs(StaAra - PdrVal.Value)
                        DifVar = Math.Abs(DifAra / SmaVal)
                        ' Success needs the area to be within FuzzEqual's 0.001 tolerance of the
                        ' target.
                        If DotNetSupp.GenDouble.FuzzEqual(StaAra, PdrVal.Value, 0.001) Then
                            AraGud = True : Exit For
                        End If
                        ' The step shrinks as the gap closes, so the search settles near the
                        ' target. If the area equals the target exactly, neither branch runs.
                        If StaAra < PdrVal.Value Then
                            VarAra += DifVar
                            ScaDir = True
                        ElseIf StaAra > PdrVal.Value Then
                            VarAra -= DifVar
                            ScaDir = False
                        End If
                        ' Only passes that miss the target are counted, so the reported number
                        ' leaves out the final, matching pass.
                        IntCnt += 1
                    Next

                    If AraGud Then
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Final Area " & StaAra.ToString("0.0000") & " (" & DotNetSupp.GenDouble.Variance(StaAra, PdrVal.Value).ToString("0.00") & "% Variance) in " & CStr(IntCnt) & " Iterations", True)
                        GenFigures.SetData(CurEnt, VerLst)
                    Else
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Sliding Side Area Failed!", True)
                    End If
                End If

            Else
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Selected Object Is Not Closed !!!", True)
            End If

            ' This commit also runs when the figure is not closed or the prompt was cancelled, and
            ' in those cases nothing was modified.
            OpnTrn.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Checks each selected figure for up to four problems, chosen by keyword, and collects one
    ''' text marker per problem at the centre of the figure's extents.
    ''' </summary>
    Public Sub Audit()

        SupExtEditor.DrawClear(SupExtEditor.ActEdt)
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

        Dim FltLst As New List(Of TypedValue)
        ' The DXF start code matches entity type names, so only these six kinds can be selected.
        Dim TypVal As New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
        FltLst.Add(TypVal)
        Dim SelFlt As New SelectionFilter(FltLst.ToArray)
        Dim EntPmt As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If EntPmt.Status <> PromptStatus.OK Then Exit Sub

        Dim PkeOpt As New PromptKeywordOptions(vbCrLf & "DS> Option:")
        PkeOpt.Keywords.Add("All") : PkeOpt.Keywords.Add("Closing") : PkeOpt.Keywords.Add("Duplicates") : PkeOpt.Keywords.Add("Intersects") : PkeOpt.Keywords.Add("Region")
        PkeOpt.Keywords.Default = CStr(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigGeoAud", "PriOpt", "All"))
        Dim PkrOpt As PromptResult = SupExtEditor.ActEdt.GetKeywords(PkeOpt)
        ' A Keyword status is accepted along with OK, because typing a keyword returns that status
        ' instead of OK.
        If PkrOpt.Status <> PromptStatus.OK AndAlso PkrOpt.Status <> PromptStatus.Keyword Then Exit Sub
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigGeoAud", "PriOpt", PkrOpt.StringResult)

        Dim SelOpt As String = PkrOpt.StringResult
        ' Markers are collected during the transaction and drawn after it. The \P sequences in
        ' each label are MText paragraph codes that put each word on its own line.
        Dim TxtMrk As New List(Of KeyValuePair(Of String, Extents3d))

        Using OpnTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            For CntEnt As Integer = 0 To EntPmt.Value.GetObjectIds.Length - 1
                Dim CurObj As ObjectId = CType(EntPmt.Value.GetObjectIds.GetValue(CntEnt), ObjectId)
                Dim IntChk As Boolean = False
                Dim CurEnt As Entity = CType(CurObj.GetObject(OpenMode.ForRead), Entity)
                Dim CurVrt As List(Of Vertex3d) = GenFigures.GetData(CurEnt)
                Dim CurPts As List(Of Point3d) = SupExtEntity.Points(CurEnt, New PointParms(-1))
                If SelOpt = "All" Or SelOpt = "Closing" Then
                    ' A figure is flagged only when it is not marked closed and ClosesBad reports
                    ' a problem with its vertex list.
                    If Not SupExtEntity.IsClosed(CurEnt) And Vertex3dList.ClosesBad(CurVrt) Then
                        TxtMrk.Add(New KeyValuePair(Of String, Extents3d)("Improperly\PClosed\PFigure", CurEnt.GeometricExtents))
                    End If
                End If
                If SelOpt = "All" Or SelOpt = "Duplicates" Then
                    If Vertex3dList.HasDuplicates(CurVrt) Then
                        TxtMrk.Add(New KeyValuePair(Of String, Extents3d)("Duplicate\PVertices\PDetected", CurEnt.GeometricExtents))
                    End If
                End If
                If SelOpt = "All" Or SelOpt = "Intersects" Then
                    Dim IntPnt As Point3d = Point3d.Origin
                    Dim IntVal As Integer
                    ' Only result codes 1, 3 and 4 from PntIntDirDir can flag a crossing.
                    Dim IntLst As List(Of Integer) = New List(Of Integer)(New Integer() {1, 3, 4})
                    ' Every segment is compared with every segment, including itself, so a real
                    ' crossing is found from both sides and gets a dot each time. Only consecutive
                    ' point pairs are tested, so a closing segment counts only if Points repeats
                    ' the start point.
                    For CntPtS As Integer = 0 To CurPts.Count - 2
                        Dim ScaPt1 As Point3d = CurPts(CntPtS + 0)
                        Dim ScaPt2 As Point3d = CurPts(CntPtS + 1)
                        For CntPtC As Integer = 0 To CurPts.Count - 2
                            Dim ComPt1 As Point3d = CurPts(CntPtC + 0)
                            Dim ComPt2 As Point3d = CurPts(CntPtC + 1)
                            IntVal = ExtMath.PntIntDirDir(ScaPt1, ScaPt2, ComPt1, ComPt2, IntPnt)
                            If IntLst.Contains(IntVal) Then
                                If IntVal = 1 Then
                                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, IntPnt, 10) : IntChk = True
                                ElseIf (IntVal = 3 Or IntVal = 4) AndAlso (Not ScaPt2.Equals(ComPt1) AndAlso Not ScaPt1.Equals(ComPt2)) Then
                                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, IntPnt, 10) : IntChk = True
                                End If
                            End If
                        Next
                    Next
                    If IntChk Then
                        TxtMrk.Add(New KeyValuePair(Of String, Extents3d)("Self\PIntersecting\PFigure", CurEnt.GeometricExtents))
                    End If
                End If
                If SelOpt = "All" Or SelOpt = "Region" Then

                    ' The region test relies on CreateFromCurves throwing a Teigha exception for
                    ' curves it cannot turn into a region. Regions it does create are disposed and
                    ' never added to the drawing.
                    Dim TmpEnt As New DBObjectCollection : TmpEnt.Add(CurEnt)
                    Try
                        Dim TmpReg As DBObjectCollection = Region.CreateFromCurves(TmpEnt)
                        TmpReg.Dispose()
                    Catch ex As Teigha.Runtime.Exception
                        TxtMrk.Add(New KeyValuePair(Of String, Extents3d)("Region\PCheck\PFailed", CurEnt.GeometricExtents))
                    End Try
                End If
            Next

            OpnTrn.Commit()
        End Using

        ' Text height comes from the drawing's current text size.
        If TxtMrk.Count > 0 Then
            For Each ScaMrk As KeyValuePair(Of String, Extents3d) In TxtMrk
                SupExtEditor.DrawText(SupExtEditor.ActEdt, SupExtExtents3d.Center(ScaMrk.Value), ScaMrk.Key, SupExtDatabase.ActDbs.Textsize, 0.0#, 1)
            Next
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Use the GMCLEAR command to remove markers.", True)
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No errors detected in selected geometry.", True)
        End If

    End Sub

    ''' <summary>
    ''' Splits each selected figure at points chosen by one of four modes. Each mode builds a point
    ''' list and hands it to SupExtEntity.Break.
    ''' </summary>
    Public Sub [Break]()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")

        Dim FltLst As New List(Of TypedValue)
        Dim TypVal As New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
        FltLst.Add(TypVal)
        Dim SelFlt As New SelectionFilter(FltLst.ToArray)
        Dim EntPmt As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If EntPmt.Status <> PromptStatus.OK Then Exit Sub

        Dim PkeOpt As New PromptKeywordOptions(vbCrLf & "DS> Option:")
        PkeOpt.Keywords.Add("Distance") : PkeOpt.Keywords.Add("Elevation") : PkeOpt.Keywords.Add("Surface") : PkeOpt.Keywords.Add("Vertices")
        PkeOpt.Keywords.Default = CStr(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigBrkElv", "PriOpt", "Elevation"))
        Dim PkrOpt As PromptResult = SupExtEditor.ActEdt.GetKeywords(PkeOpt)
        If PkrOpt.Status <> PromptStatus.OK AndAlso PkrOpt.Status <> PromptStatus.Keyword Then Exit Sub
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigBrkElv", "PriOpt", PkrOpt.StringResult)

        Dim SelOpt As String = PkrOpt.StringResult

        ' Distance mode adds a break every d units up to the figure's 2D length: a length of 25
        ' with d = 10 gives breaks at 10 and 20.
        If SelOpt = "Distance" Then

            Dim PdoPns As New PromptDoubleOptions(vbCrLf & "DS> Break Distance:")
            ' A zero step would keep the For loop from ever ending. A negative value makes the
            ' loop run zero times, so no breaks are made.
            PdoPns.AllowZero = False
            Dim PdrPds As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(PdoPns)
            If PdrPds.Status <> PromptStatus.OK Then Exit Sub

            For CntEnt As Integer = 0 To EntPmt.Value.GetObjectIds.Length - 1
                Dim CurObj As ObjectId = CType(EntPmt.Value.GetObjectIds.GetValue(CntEnt), ObjectId)
                Dim BrkLst As New List(Of Point3d)
                ' Each figure gets its own transaction, so figures processed earlier stay
                ' committed even if a later one throws.
                Using OpnTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim CurEnt As Entity = CType(CurObj.GetObject(OpenMode.ForRead), Entity)
                    Dim CurCrv As Curve = CType(CurEnt, Curve)
                    For CntInc As Double = PdrPds.Value To SupExtCurve.Length2D(CurCrv) Step PdrPds.Value
                        BrkLst.Add(CurCrv.GetPointAtDist(CntInc))
                    Next
                    SupExtEntity.Break(CurEnt, BrkLst, True)
                    OpnTrn.Commit()
                End Using
            Next

        ElseIf SelOpt = "Elevation" Then

            Dim PdoPns As New PromptDoubleOptions(vbCrLf & "DS> Break Elevation:")
            Dim PdrPds As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(PdoPns)
            If PdrPds.Status <> PromptStatus.OK Then Exit Sub

            For CntEnt As Integer = 0 To EntPmt.Value.GetObjectIds.Length - 1
                Dim CurObj As ObjectId = CType(EntPmt.Value.GetObjectIds.GetValue(CntEnt), ObjectId)
                Dim BrkLst As New List(Of Point3d)
                Using OpnTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim CurEnt As Entity = CType(CurObj.GetObject(OpenMode.ForRead), Entity)
                    Dim CurVrt As List(Of Vertex3d) = GenFigures.GetData(CurEnt)
                    Dim CurPts As List(Of Point3d) = Vertex3dList.Points(CurVrt)
                    ' Figures that IsFlat reports as flat get no break points, and Break is still
                    ' called with the empty list.
                    If Not SupExtPoint3d.IsFlat(CurPts, -1) Then
                        If SupExtEntity.IsClosed(CurEnt) Then
                            ' Repeating the first point makes the loop also test the closing
                            ' segment of a closed figure.
                            CurPts.Add(CurPts(0))
                        End If
                        For IndPts As Integer = 0 To CurPts.Count - 2
                            Dim FstPnt As Point3d = CurPts(IndPts + 0)
                            Dim SndPnt As Point3d = CurPts(IndPts + 1)
                            ' A segment qualifies when the target elevation lies between its end Z
                            ' values: from 100 to 110, a target of 104 qualifies and 112 does not.
                            If DotNetSupp.GenDouble.Between(PdrPds.Value, FstPnt.Z, SndPnt.Z) Then
                                Dim DstOnl As Double = SupExtPoint3d.DistOnLine(FstPnt, SndPnt, PdrPds.Value)
                                Dim PntMid As Point3d = ExtMath.PntOnLine(FstPnt, SndPnt, DstOnl)
                                BrkLst.Add(PntMid)
                            End If
                        Next
                    End If
                    SupExtEntity.Break(CurEnt, BrkLst, True)
                    OpnTrn.Commit()
                End Using
            Next

        ElseIf SelOpt = "Surface" Then

            ' The surface is picked once and used for every figure. If the pick fails, nothing is
            ' broken, although the transaction still commits.
            Using OpnTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim SurInf As Surfaces.SurfaceInfo = Surfaces.EditorSelect
                If SurInf.ValRes Then
                    For CntEnt As Integer = 0 To EntPmt.Value.GetObjectIds.Length - 1
                        Dim CurObj As ObjectId = CType(EntPmt.Value.GetObjectIds.GetValue(CntEnt), ObjectId)
                        Dim CurEnt As Entity = CType(CurObj.GetObject(OpenMode.ForRead), Entity)
                        Dim CurVrt As List(Of Vertex3d) = GenFigures.GetData(CurEnt)
                        Dim CurPts As List(Of Point3d) = Vertex3dList.Points(CurVrt)
                        Dim SurPts As New List(Of Point3d)
                        ' Unlike Elevation mode, the closing segment of a closed figure is not
                        ' tested here. Intersections that IsValid rejects are dropped.
                        For IndPts As Integer = 0 To CurPts.Count - 2
                            Dim FstPnt As Point3d = CurPts(IndPts + 0)
                            Dim SndPnt As Point3d = CurPts(IndPts + 1)
                            Dim IntPnt As Point3d = Surfaces.Intersection(SurInf.SurNam, FstPnt, SndPnt)
                            If SupExtPoint3d.IsValid(IntPnt) Then SurPts.Add(IntPnt)
                        Next
                        SupExtEntity.Break(CurEnt, SurPts, True)
                    Next
                End If
                OpnTrn.Commit()
            End Using

        ElseIf SelOpt = "Vertices" Then

            ' Vertices mode breaks each figure at every vertex from its vertex list.
            Using OpnTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For CntEnt As Integer = 0 To EntPmt.Value.GetObjectIds.Length - 1
                    Dim CurObj As ObjectId = CType(EntPmt.Value.GetObjectIds.GetValue(CntEnt), ObjectId)
                    Dim CurEnt As Entity = CType(CurObj.GetObject(OpenMode.ForRead), Entity)
                    Dim CurVrt As List(Of Vertex3d) = GenFigures.GetData(CurEnt)
                    Dim CurPts As List(Of Point3d) = Vertex3dList.Points(CurVrt)
                    SupExtEntity.Break(CurEnt, CurPts, True)
                Next
                OpnTrn.Commit()
            End Using

        End If

    End Sub

    ''' <summary>
    ''' Closes each selected figure through GenFigures.FigClose, passing True only when the Building
    ''' option is chosen. Unlike the other commands, the filter here also accepts AECC_FEATURE_LINE
    ''' but not ARC or LINE.
    ''' </summary>
    Public Sub Close()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
        Dim FltLst As New List(Of TypedValue)
        Dim TypVal As New TypedValue(CInt(DxfCode.Start), "AECC_FEATURE_LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
        FltLst.Add(TypVal)
        Dim SelFlt As New SelectionFilter(FltLst.ToArray)
        Dim EntPmt As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If EntPmt.Status <> PromptStatus.OK Then Exit Sub

        Dim PkeOpt As New PromptKeywordOptions(vbCrLf & "DS> Close Option ")
        PkeOpt.Keywords.Add("Building")
        PkeOpt.Keywords.Add("Standard")
        PkeOpt.Keywords.Default = CStr(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "FigEdtCls", "ClsOpt", "Standard"))
        Dim PkrOpt As PromptResult = SupExtEditor.ActEdt.GetKeywords(PkeOpt)
        If PkrOpt.Status <> PromptStatus.OK AndAlso PkrOpt.Status <> PromptStatus.Keyword Then Exit Sub
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigEdtCls", "ClsOpt", PkrOpt.StringResult)

        ' All figures are closed inside one transaction, so they are committed together.
        Using OpnTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            For CntObj As Integer = 0 To EntPmt.Value.GetObjectIds.Length - 1
                Dim CurObj As ObjectId = CType(EntPmt.Value.GetObjectIds.GetValue(CntObj), ObjectId)
                GenFigures.FigClose(CurObj, (PkrOpt.StringResult = "Building"))
            Next

            OpnTrn.Commit()
        End Using

    End Sub

End Module
