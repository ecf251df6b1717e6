' Implements two drawing commands for survey figures such as arcs, lines, multilines and
' polylines. Elevations reads each selected figure's vertices through GenFigures.GetData and
' builds new elevations from one of five methods. The methods are flatten to one value, shift down
' or up, copy from coincident survey points, or sample a surface. The results are written back
' with GenFigures.SetElevList inside one transaction. Follow takes a figure plus entry and exit
' vertices and feeds the vertices between them, in walking order, into the running command. The
' last chosen options are saved in the registry and offered as defaults next time.
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports DotNetSupp
Imports BrxMgd = Bricscad.ApplicationServices
Imports BrxDbSrvc = Bricscad.DatabaseServices
Imports BrxEdtInp = Bricscad.EditorInput

Imports LibPolygon = Polygon

Partial Module FigCmdUtils
#Region "Elevations"
    ''' <summary>
    ''' Asks the user for a selection, then a method, then any sub-option, and edits every selected
    ''' figure within one transaction.
    ''' </summary>
    Public Sub Elevations()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
        ' The DXF start-code filter limits the selection to the entity types GenFigures is
        ' expected to read.
        Dim EntSelFil As New BrxEdtInp.SelectionFilter(
            {
                New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
            }
        )
        Dim EntSelRes As BrxEdtInp.PromptSelectionResult = _
            SupExtEditor.ActEdt.GetSelection(EntSelFil)
        If EntSelRes.Status = BrxEdtInp.PromptStatus.OK Then
            Dim KeyOpts As New BrxEdtInp.PromptKeywordOptions(
                vbCrLf & "DS> Method:"
            )
            KeyOpts.Keywords.Add("Flatten")
            KeyOpts.Keywords.Add("Lower")
            KeyOpts.Keywords.Add("Points")
            KeyOpts.Keywords.Add("Raise")
            KeyOpts.Keywords.Add("Surface")
            ' The last method used is kept under TaltaZa/FigElvOpt/PrcMth, with Flatten as the
            ' default on first use.
            KeyOpts.Keywords.Default = _
                CStr(GenRegistry.RegGetValue("TaltaZa", "FigElvOpt", "PrcMth", "Flatten"))
            Dim KeyRes As BrxEdtInp.PromptResult = _
                SupExtEditor.ActEdt.GetKeywords(KeyOpts)
            If KeyRes.Status = BrxEdtInp.PromptStatus.OK Or _
            KeyRes.Status = BrxEdtInp.PromptStatus.Keyword Then
                ' The choice is saved as soon as it is accepted, so it persists even if a later
                ' prompt is cancelled.
                GenRegistry.RegPutValue("TaltaZa", "FigElvOpt", "PrcMth", KeyRes.StringResult)
                Select Case KeyRes.StringResult
                    Case "Flatten"
                        ' Flatten gives every vertex of a figure the same elevation, taken either
                        ' from that figure's own elevations or from one typed value.
                        Dim KeyOptFlt As New BrxEdtInp.PromptKeywordOptions(
                            vbCrLf & "DS> Elevation From:"
                        )
                        KeyOptFlt.Keywords.Add("Average")
                        KeyOptFlt.Keywords.Add("Minimum")
                        KeyOptFlt.Keywords.Add("maXimum")
                        KeyOptFlt.Keywords.Add("Value")
                        KeyOptFlt.Keywords.Default = _
                            CStr(GenRegistry.RegGetValue("TaltaZa", "FigElvOpt", "FltOpt", "Value"))
                        Dim KeyResFlt As BrxEdtInp.PromptResult = _
                            SupExtEditor.ActEdt.GetKeywords(KeyOptFlt)
                        If KeyResFlt.Status = BrxEdtInp.PromptStatus.OK Or _
                        KeyResFlt.Status = BrxEdtInp.PromptStatus.Keyword Then
                            GenRegistry.RegPutValue("TaltaZa", "FigElvOpt", "FltOpt", KeyResFlt.StringResult)
                            ' FltElv holds the typed value for the Value option. The other options
                            ' overwrite it for each figure. FltElvCalc records whether the value
                            ' prompt succeeded.
                            Dim FltElv As Double = 0.0
                            Dim FltElvCalc As Boolean = True
                            If KeyResFlt.StringResult = "Value" Then
                                Dim PDopts As New BrxEdtInp.PromptDoubleOptions(
                                    vbCrLf & "DS> Value:"
                                )
                                PDopts.AllowZero = True
                                PDopts.AllowNegative = True
                                ' With AllowNone, pressing Enter returns None rather than OK, so
                                ' an empty reply counts as a cancel below and does not use the
                                ' default of 0.
                                PDopts.AllowNone = True
                                PDopts.DefaultValue = 0
                                Dim PDres As BrxEdtInp.PromptDoubleResult = _
                                    SupExtEditor.ActEdt.GetDouble(PDopts)
                                If PDres.Status = BrxEdtInp.PromptStatus.OK Then
                                    FltElv = PDres.Value
                                Else
                                    ' A cancelled value prompt does not stop the loop. It only
                                    ' stops the commit, so every edit made in the transaction is
                                    ' discarded when it is disposed.
                                    FltElvCalc = False
                                End If
                            End If
                            Using Tns As Transaction = _
                            SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                Dim Ents() As ObjectId = EntSelRes.Value.GetObjectIds()
                                For Each Ent As ObjectId In Ents
                                    Dim ElvList As New List(Of Double)
                                    Dim Fig As Entity = _
                                        Tns.GetObject(Ent, OpenMode.ForWrite)
                                    Dim Vtxs As List(Of Vertex3d) = GenFigures.GetData(Fig)
                                    ' Elvs is computed once per figure from its original vertices,
                                    ' so the statistics below are not affected by the flattened
                                    ' values.
                                    Dim Elvs As List(Of Double) = Vertex3dList.Elevations(Vtxs)
                                    For Each VTX As Vertex3d In Vtxs
                                        ' The same value is computed again for every vertex, so
                                        ' ElvList ends up with one identical entry per vertex.
                                        ' Example: elevations 10, 12, 14 give 12, 12, 12 for
                                        ' Average, 10, 10, 10 for Minimum and 14, 14, 14 for
                                        ' maXimum.
                                        Select Case KeyResFlt.StringResult
                                            Case "Average"
                                                FltElv = DotNetSupp.GenDouble.Average(Elvs)
                                            Case "Minimum"
                                                FltElv = DotNetSupp.GenDouble.Minimum(Elvs)
                                            Case "maXimum"
                                                FltElv = DotNetSupp.GenDouble.Maximum(Elvs)
                                            Case "Value"
                                                FltElv = FltElv
                                        End Select
                                        ElvList.Add(FltElv)
                                    Next
                                    ' The number of entries in ElvList matches the number of
                                    ' vertices GetData returned, so SetElevList receives one
                                    ' elevation per vertex.
                                    GenFigures.SetElevList(Fig, ElvList)
                                Next
                                If FltElvCalc Then Tns.Commit()
                            End Using
                        End If
                    ' Points copies elevations from survey points whose easting and northing match
                    ' a vertex's X and Y.
                    Case "Points"
                        Using Tns As Transaction = _
                        SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Collecting Points ... ", False)
                            ' All survey points are loaded once and then scanned in full for each
                            ' vertex. The time taken therefore grows with vertices times points.
                            Dim Pnts As List(Of SurveyPoint) = Points.GetAll
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Collecting Points ... Done.", True)
                            Dim Ents() As ObjectId = EntSelRes.Value.GetObjectIds()
                            For Each Ent As ObjectId In Ents
                                Dim EleChng As Boolean = False
                                Dim Fig As Entity = _
                                    Tns.GetObject(Ent, OpenMode.ForWrite)
                                Dim Vtxs As List(Of Vertex3d) = GenFigures.GetData(Fig)
                                For Each Vtx As Vertex3d In Vtxs
                                    ' Every point is checked with no early exit. If several points
                                    ' share a vertex's position, the last one in the list sets the
                                    ' elevation.
                                    For Each Pnt As SurveyPoint In Pnts
                                        ' The 1e-8 tolerance means only points lying on a vertex
                                        ' match. A point just a millimetre off leaves the vertex's
                                        ' elevation unchanged.
                                        If GenDouble.FuzzEqual(Pnt.Easting, Vtx.Point.X, 0.00000001) Then
                                            If GenDouble.FuzzEqual(Pnt.Northing, Vtx.Point.Y, 0.00000001) Then
                                                Vtx.Point = New Point3d(Vtx.Point.X, Vtx.Point.Y, Pnt.Elevation)
                                                EleChng = True
                                            End If
                                        End If
                                    Next
                                Next
                                ' Figures with no matching vertex are not rewritten. They are
                                ' still opened for write, though.
                                If EleChng = True Then
                                    GenFigures.SetElevList(Fig, Vertex3dList.Elevations(Vtxs))
                                End If
                            Next
                            Tns.Commit()
                        End Using
                    ' Surface sets each figure to one elevation sampled from a surface the user
                    ' picks.
                    Case "Surface"
                        Using Tns As Transaction = _
                        SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                            Dim SurInfo As Surfaces.SurfaceInfo = Surfaces.EditorSelect
                            ' If the surface selection is not valid, nothing is edited. The empty
                            ' transaction is still committed.
                            If SurInfo.ValRes = True Then
                                Dim KeyOptSur As New BrxEdtInp.PromptKeywordOptions(
                                    vbCrLf & "DS> Elevation From:"
                                )
                                KeyOptSur.Keywords.Add("Average")
                                KeyOptSur.Keywords.Add("Centroid")
                                KeyOptSur.Keywords.Add("Vertices")
                                KeyOptSur.Keywords.Default = _
                                    CStr(GenRegistry.RegGetValue("TaltaZa", "FigElvOpt", "SurOpt", "Centroid"))
                                Dim KeyResSur As BrxEdtInp.PromptResult = _
                                    SupExtEditor.ActEdt.GetKeywords(KeyOptSur)
                                If KeyResSur.Status = BrxEdtInp.PromptStatus.OK Or _
                                KeyResSur.Status = BrxEdtInp.PromptStatus.Keyword Then
                                    GenRegistry.RegPutValue("TaltaZa", "FigElvOpt", "SurOpt", KeyResSur.StringResult)
                                    Dim Ents() As ObjectId = EntSelRes.Value.GetObjectIds()
                                    For Each Ent As ObjectId In Ents
                                        Dim Fig As Entity = _
                                            Tns.GetObject(Ent, OpenMode.ForWrite)
                                        Dim Vtxs As List(Of Vertex3d) = GenFigures.GetData(Fig)
                                        Dim Elev As Double = 0.0
                                        Select Case KeyResSur.StringResult
                                            ' Average takes the mean Z of the surface's own points
                                            ' inside the figure. Candidates come from the figure's
                                            ' bounding box and are then filtered with an enclosure
                                            ' test against the vertex outline. For example, if
                                            ' points at 5.0 and 7.0 are enclosed, every vertex
                                            ' gets 6.0.
                                            Case "Average"
                                                Dim Elvs As New List(Of Double)
                                                Dim Pnts As New List(Of Point3d) _
                                                    (Vertex3dList.Points(Vtxs))
                                                Dim SurPnts As List(Of Point3d) = _
                                                    Surfaces.Points.InExtents(SurInfo.SurNam, Fig.GeometricExtents)
                                                For Each Pnt As Point3d In SurPnts
                                                    If SupExtPoint3d.Encloses(Pnts, Pnt) Then
                                                        Elvs.Add(Pnt.Z)
                                                    End If
                                                Next
                                                ' If no surface point lies inside the figure, Elvs
                                                ' is empty. The result then depends on how
                                                ' GenDouble.Average handles an empty list.
                                                Elev = GenDouble.Average(Elvs)
                                            Case "Centroid"
                                                ' The AlwaysInside method asks for a centroid that
                                                ' lies inside the shape, so a single surface
                                                ' elevation is read at that point.
                                                Dim Centroid As Point3d = SupExtPoint3d.Centroid _
                                                    (Vertex3dList.Points(Vtxs), SupExtPoint3d.CentroidMethod.AlwaysInside)
                                                Elev = Surfaces.ElevAtPoint(Centroid, SurInfo.SurNam)
                                            ' Vertices reads the surface elevation under each
                                            ' vertex and averages the readings. The figure is
                                            ' still flattened rather than draped. For example,
                                            ' readings of 3, 4 and 8 set every vertex to 5.
                                            Case "Vertices"
                                                Dim Elvs As New List(Of Double)
                                                For Each Vtx As Vertex3d In Vtxs
                                                    Dim VElv As Double = _
                                                        Surfaces.ElevAtPoint(Vtx.Point, SurInfo.SurNam)
                                                    Elvs.Add(VElv)
                                                Next
                                                Elev = GenDouble.Average(Elvs)
                                        End Select
                                        ' All three surface options end by writing the same Elev
                                        ' to every vertex of the figure.
                                        For Each Vtx As Vertex3d In Vtxs
                                            Vtx.Point = New Point3d(Vtx.Point.X, Vtx.Point.Y, Elev)
                                        Next
                                        GenFigures.SetElevList(Fig, Vertex3dList.Elevations(Vtxs))
                                    Next
                                End If
                            End If
                            Tns.Commit()
                        End Using
                    ' Only Lower and Raise reach this branch, since the other three keywords have
                    ' their own cases.
                    Case Else
                        Dim PDopts As New BrxEdtInp.PromptDoubleOptions(
                            vbCrLf & "DS> Value:"
                        )
                        PDopts.AllowZero = True
                        PDopts.AllowNegative = True
                        PDopts.AllowNone = True
                        PDopts.DefaultValue = 0
                        Dim PDres As BrxEdtInp.PromptDoubleResult = _
                            SupExtEditor.ActEdt.GetDouble(PDopts)
                        If PDres.Status = BrxEdtInp.PromptStatus.OK Then
                            Using Tns As Transaction = _
                            SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                Dim Ents() As ObjectId = EntSelRes.Value.GetObjectIds()
                                For Each Ent As ObjectId In Ents
                                    Dim Fig As Entity = _
                                        Tns.GetObject(Ent, OpenMode.ForWrite)
                                    Dim Vtxs As List(Of Vertex3d) = GenFigures.GetData(Fig)
                                    ' Each vertex keeps its own relative height and is shifted by
                                    ' the same amount. For example, a vertex at Z 100 becomes 97.5
                                    ' after Lower 2.5 and 102.5 after Raise 2.5.
                                    For Each Vtx As Vertex3d In Vtxs
                                        Dim RLow As Double = Vtx.Point.Z
                                        Select Case KeyRes.StringResult
                                            Case "Lower" : RLow -= PDres.Value
                                            Case "Raise" : RLow += PDres.Value
                                        End Select
                                        Vtx.Point = New Point3d(Vtx.Point.X, Vtx.Point.Y, RLow)
                                    Next
                                    GenFigures.SetElevList(Fig, Vertex3dList.Elevations(Vtxs))
                                Next
                                Tns.Commit()
                            End Using
                        End If
                End Select
            End If
        End If
    End Sub

#End Region
#Region "Follow"
    ''' <summary>
    ''' Collects the vertices of one figure between an entry vertex and an exit vertex picked by the
    ''' user. It then feeds them one by one as point input to the command that is running.
    ''' </summary>
    Public Sub Follow()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim FigPEO As New BrxEdtInp.PromptEntityOptions(
            vbCrLf & "DS> Select Figure:"
        )
        Dim FigPER As BrxEdtInp.PromptEntityResult = _
            SupExtEditor.ActEdt.GetEntity(FigPEO)
        If FigPER.Status = BrxEdtInp.PromptStatus.OK Then
            ' The original OSMODE is saved so the user's object snap settings can be put back once
            ' the two picks are done.
            Dim InitOSMode As Short = CShort(BrxMgd.Application.GetSystemVariable("OSMODE"))
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap set to EndPoint ...", True)
            ' OSMODE 1 is the endpoint snap only. This makes the picks land on vertices, which the
            ' exact match below needs.
            BrxMgd.Application.SetSystemVariable("OSMODE", 1)
            Dim EntryPntPPO As New BrxEdtInp.PromptPointOptions(
                vbCrLf & "DS> Figure Entry Point:"
            )
            Dim EntryPntPPR As BrxEdtInp.PromptPointResult = _
                SupExtEditor.ActEdt.GetPoint(EntryPntPPO)
            If EntryPntPPR.Status = BrxEdtInp.PromptStatus.OK Then
                ' The triangle marks the picked entry point while the exit point is chosen.
                ' DrawClear removes the markers later.
                SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, EntryPntPPR.Value, 10)
                Dim ExitPntPPO As New BrxEdtInp.PromptPointOptions(
                    vbCrLf & "DS> Figure Exit Point:"
                )
                Dim ExitPntPPR As BrxEdtInp.PromptPointResult = _
                    SupExtEditor.ActEdt.GetPoint(ExitPntPPO)
                If ExitPntPPR.Status = BrxEdtInp.PromptStatus.OK Then
                    SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, ExitPntPPR.Value, 10)
                    Dim FigLPoints As New List(Of Point3d)
                    Using DocLck As BrxMgd.DocumentLock = SupExtEditor.ActDoc.LockDocument
                        Using Tns As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                            ' Picks and vertices are both rounded to 4 decimals and reduced to 2D
                            ' before being compared. Elevation is therefore ignored, and equality
                            ' means the same XY to 4 decimals.
                            Dim EP2D As Point2d = SupExtPoint3d.To2D(SupExtPoint3d.Rounded(EntryPntPPR.Value, 4))
                            Dim XP2D As Point2d = SupExtPoint3d.To2D(SupExtPoint3d.Rounded(ExitPntPPR.Value, 4))
                            Dim EntryIdx As Integer = -1
                            Dim ExitIdx As Integer = -1
                            Using Fig As Entity = FigPER.ObjectId.GetObject(OpenMode.ForRead)
                                Dim FigPnts As List(Of Point3d) = SupExtTransform.GetPoints(FigPER.ObjectId)
                                If FigPnts.Count > 0 Then
                                    For TestVrtx As Integer = 0 To FigPnts.Count - 1
                                        Dim VVrtx2D As Point2d = SupExtPoint3d.To2D(SupExtPoint3d.Rounded(FigPnts.Item(TestVrtx), 4))
                                        ' ElseIf means one vertex can count as entry or exit but
                                        ' not both. If the two picks are the same point, ExitIdx
                                        ' stays -1 and nothing is followed. If a vertex position
                                        ' repeats, as in a closed figure, the last match wins.
                                        If VVrtx2D.Equals(EP2D) Then
                                            EntryIdx = TestVrtx
                                        ElseIf VVrtx2D.Equals(XP2D) Then
                                            ExitIdx = TestVrtx
                                        End If
                                    Next
                                    If EntryIdx > -1 AndAlso ExitIdx > -1 Then
                                        ' The indices set the direction of travel. Entry 4 and
                                        ' exit 1 give vertices 4, 3, 2, 1, and entry 1 and exit 4
                                        ' give 1, 2, 3, 4. Both ends are included. Equal indices
                                        ' add nothing.
                                        If ExitIdx > EntryIdx Then
                                            For PntIDX As Integer = EntryIdx To ExitIdx
                                                FigLPoints.Add(FigPnts.Item(PntIDX))
                                            Next
                                        ElseIf EntryIdx > ExitIdx Then
                                            For PntIDX As Integer = EntryIdx To ExitIdx Step -1
                                                FigLPoints.Add(FigPnts.Item(PntIDX))
                                            Next
                                        End If
                                    End If
                                End If
                            End Using
                            ' Only reads are made, so committing just ends the transaction.
                            ' FigLPoints keeps copies of the points after it closes.
                            Tns.Commit()
                        End Using
                    End Using
                    ' An empty list means either pick missed every vertex, or the figure had no
                    ' points.
                    If FigLPoints.Count > 0 Then
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Following (" & FigPER.ObjectId.ObjectClass.Name _
                            & ") Object (" & CStr(FigLPoints.Count) & ") Total Points.", True)
                        For Each FLPnt As Point3d In FigLPoints
                            ' Feeding stops at the first point that fails, and any points already
                            ' sent stay in the command.
                            If SupExtEditor.PumpPntString(SupExtEditor.ActEdt, FLPnt) = False Then
                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Error pushing point information into command !!!", True)
                                Exit For
                            End If
                        Next
                    Else
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Could not find figure entry/exit points !!!", True)
                    End If
                End If
                ' The markers are cleared whether or not the exit pick succeeded. The entry pick
                ' must have been accepted, though.
                SupExtEditor.DrawClear(SupExtEditor.ActEdt)
            End If
            ' OSMODE is restored once the figure pick succeeds, even when the entry or exit pick
            ' is cancelled.
            BrxMgd.Application.SetSystemVariable("OSMODE", InitOSMode)
        End If
    End Sub

#End Region


End Module
