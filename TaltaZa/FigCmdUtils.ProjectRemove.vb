' Provides four editor commands that work on selected figure entities, each inside one database
' transaction. PointReport measures survey points against each figure's curve and lists station
' and offset in a grid, optionally drawing connector lines. Project runs a jig against a chosen
' curve and surface repeatedly and stores each accepted result as a two-point 3D polyline.
' RemoveArcs replaces bulged segments using a middle-ordinate value, and RemoveSteps collapses
' runs of equal-length axis-aligned segments. PointReport, Project and RemoveArcs take their
' prompt defaults from the TaltaZa registry area and write accepted answers back, so the next run
' offers the last values.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports BC = Bricscad.ApplicationServices.Application
Imports DotNetSupp

''' <summary>
''' TaltaZa Figures Commands Utility Module
''' </summary>
Partial Module FigCmdUtils
    ''' <summary>
    ''' Builds one grid row per named figure, then one row per survey point whose closest-point
    ''' offset falls in the requested range. The grid is shown only after every figure has been
    ''' processed.
    ''' </summary>
    Public Sub PointReport()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, ActConst.MWModName)
        SupExtEditor.ActEdt.WriteMessage(vbLf + "DS> Select Figures ...")
        Dim Flt As SelectionFilter
        Dim FltLst As New List(Of TypedValue)
        ' Only entities whose DXF type name is in this comma list can be picked. The same filter
        ' is used by RemoveArcs and RemoveSteps.
        FltLst.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Flt = New SelectionFilter(FltLst.ToArray)
        Dim SSResult As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(Flt)
        If (SSResult.Status <> PromptStatus.OK) Then Return
        ' An empty point selection ends the command before any distance is asked, so nothing is
        ' saved to the registry.
        Dim SurPnts As List(Of SurveyPoint) = Points.SelectPoints("")
        If SurPnts.Count = 0 Then Return
        Dim PntOptDis As New PromptDistanceOptions(vbCrLf + "DS> Minimum Distance:")
        ' The minimum offset accepted on the last completed run is offered as the default.
        PntOptDis.DefaultValue = CDbl(GenRegistry.RegGetValue("TaltaZa", "FigPntRep", "MinDis", 0.0))
        Dim PntResDis As PromptDoubleResult
        PntResDis = SupExtEditor.ActEdt.GetDistance(PntOptDis)
        If PntResDis.Status <> PromptStatus.OK Then Return
        Dim MaxOptDis As New PromptDistanceOptions(vbCrLf + "DS> Maximum Distance:")
        MaxOptDis.DefaultValue = CDbl(GenRegistry.RegGetValue("TaltaZa", "FigPntRep", "MaxDis", 5.0))
        Dim MaxResDis As PromptDoubleResult
        MaxResDis = SupExtEditor.ActEdt.GetDistance(MaxOptDis)
        If MaxResDis.Status <> PromptStatus.OK Then Return
        Dim DrawLineOpt As New PromptKeywordOptions(vbCrLf + "DS> Draw Lines:")
        DrawLineOpt.Keywords.Add("Yes")
        DrawLineOpt.Keywords.Add("No")
        DrawLineOpt.Keywords.Default = CStr(GenRegistry.RegGetValue("TaltaZa", "FigPntRep", "DrwLin", "No"))
        Dim DrawLineRes As PromptResult = SupExtEditor.ActEdt.GetKeywords(DrawLineOpt)
        ' Picking a keyword can return Keyword rather than OK, so both are accepted. Any other
        ' status, such as a cancel, ends the command.
        If DrawLineRes.Status <> PromptStatus.OK And DrawLineRes.Status <> PromptStatus.Keyword Then Return
        Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
            Dim MdlSpc As BlockTableRecord
            ' Model space is opened for write only so that connector lines can be appended when
            ' Draw Lines is Yes.
            MdlSpc = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Using FigDtaGrd As New System.Windows.Forms.DataGridView
                FigDtaGrd.AllowUserToAddRows = False
                FigDtaGrd.RowHeadersVisible = False
                ' Layout: a figure row carries only the name in the first column, and the point
                ' rows under it leave that column blank.
                FigDtaGrd.Columns.Add("COL001", "Name")
                FigDtaGrd.Columns.Add("COL002", "Point")
                FigDtaGrd.Columns.Add("COL003", "PntNorth")
                FigDtaGrd.Columns.Add("COL004", "PntEast")
                FigDtaGrd.Columns.Add("COL005", "PntElev")
                FigDtaGrd.Columns.Add("COL006", "Distance")
                FigDtaGrd.Columns.Add("COL007", "Offset")
                FigDtaGrd.Columns.Add("COL008", "FigNorth")
                FigDtaGrd.Columns.Add("COL009", "FigEast")
                FigDtaGrd.Columns.Add("COL010", "Description")
                For Each FigId As ObjectId In SSResult.Value.GetObjectIds()
                    Dim FigEnt As Entity
                    FigEnt = CType(FigId.GetObject(OpenMode.ForRead), Entity)
                    Dim FigExt As Extents3d
                    ' The figure's extents are enlarged through ExpandBy with 1.1 and used as a
                    ' cheap prefilter. Points outside them are skipped before the closest-point
                    ' calculation.
                    FigExt = SupExtExtents3d.ExpandBy(FigEnt.GeometricExtents, 1.1)
                    Dim FigNamVal As String
                    FigNamVal = GenFigures.GetNameDesc(FigEnt).Item1
                    ' A figure whose name fails IsValid gets no row and is not measured.
                    If GenStrings.IsValid(FigNamVal) = False Then Continue For
                    ' The name row is added before the Curve check, so a figure that is not a
                    ' Curve still shows its name with no point rows under it.
                    FigDtaGrd.Rows.Add(FigNamVal, "", "", "", "", "", "", "", "", "")
                    Dim FigCrv As Teigha.DatabaseServices.Curve
                    FigCrv = TryCast(FigEnt, Teigha.DatabaseServices.Curve)
                    If FigCrv Is Nothing Then Continue For
                    For Each SurPnt As SurveyPoint In SurPnts
                        If SupExtExtents3d.Encloses(FigExt, SurPnt.Location, True) = False Then Continue For
                        ' Passing False means no extension, so a point beyond either end of the
                        ' figure measures to that end point.
                        Dim CrvPnt As Point3d = FigCrv.GetClosestPointTo(SurPnt.Location, False)
                        Dim CrvOff As Double = SupExtPoint3d.DistanceTo(SurPnt.Location, CrvPnt, False)
                        ' Example: with minimum 0 and maximum 5, a point 3.2 from the curve is
                        ' listed and one 7.0 away is skipped.
                        If GenDouble.Between(CrvOff, PntResDis.Value, MaxResDis.Value) = False Then Continue For
                        Try
                            ' The closest point is turned into a parameter and back before
                            ' GetDistAtPoint gives the distance along the curve from its start. A
                            ' Teigha failure in any of these three calls drops only this point: no
                            ' row and no line.
                            Dim CrvFrmPar As Double = FigCrv.GetParameterAtPoint(CrvPnt)
                            CrvPnt = FigCrv.GetPointAtParameter(CrvFrmPar)
                            Dim CrvDis As Double = FigCrv.GetDistAtPoint(CrvPnt)
                            ' FigNorth is taken from Y and FigEast from X, matching the
                            ' northing/easting order used for the survey point columns.
                            FigDtaGrd.Rows.Add("", SurPnt.Point, SurPnt.Northing.ToString("0.000"), _
                                               SurPnt.Easting.ToString("0.000"), SurPnt.Elevation.ToString("0.00"), _
                                               CrvDis.ToString("0.000"), CrvOff.ToString("0.000"), _
                                               CrvPnt.Y.ToString("0.000"), CrvPnt.X.ToString("0.000"), _
                                               SurPnt.RawDescription)
                            ' The keyword result is compared with the exact text "Yes". Lines are
                            ' added to model space but survive only because of the commit below.
                            If DrawLineRes.StringResult = "Yes" Then
                                SupExtBlockRec.AddLine(MdlSpc, SurPnt.Location, CrvPnt)
                            End If
                        Catch ex1 As Teigha.Runtime.Exception
                            'Cannot get distance, ignore it !.
                        End Try
                    Next SurPnt
                Next FigId
                ' The grid is presented before the commit, so the connector lines are written only
                ' after the output step returns.
                SupExtDataGrid.PromptOutput(FigDtaGrd)
                Trans.Commit()
            End Using
        End Using
        ' These saves are reached only when the whole command completes. An earlier cancel leaves
        ' the previous defaults in place.
        GenRegistry.RegPutValue("TaltaZa", "FigPntRep", "MinDis", PntResDis.Value)
        GenRegistry.RegPutValue("TaltaZa", "FigPntRep", "MaxDis", MaxResDis.Value)
        GenRegistry.RegPutValue("TaltaZa", "FigPntRep", "DrwLin", DrawLineRes.StringResult)
        Return
    End Sub

    ''' <summary>
    ''' Asks for a surface, a base curve and a percent slope. It then repeats a jig until it returns
    ''' anything but OK, turning each accepted jig into a two-point 3D polyline in model space.
    ''' </summary>
    Public Sub Project()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, ActConst.MWModName)
        Dim Lst As New List(Of Teigha.DatabaseServices.ObjectId)
        Using Trans As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
            Dim BlockTRec As BlockTableRecord
            BlockTRec = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, Teigha.DatabaseServices.OpenMode.ForWrite)
            ' The surface is chosen inside the open transaction. An invalid choice only echoes a
            ' message, and an empty transaction is committed.
            Dim Srf As Surfaces.SurfaceInfo = Surfaces.EditorSelect()
            If Srf.ValRes = True Then
                Dim OptEnt As New PromptEntityOptions(vbLf + "DS> Base Object: ")
                OptEnt.SetRejectMessage(vbLf + "DS> Selection Error !")
                ' Passing False to AddAllowedClass accepts any class derived from Curve, not just
                ' Curve itself.
                OptEnt.AddAllowedClass(GetType(Teigha.DatabaseServices.Curve), False)
                Dim ResEnt As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(OptEnt)
                If ResEnt.Status = PromptStatus.OK Then
                    Dim OptDbl As New PromptDoubleOptions(vbCrLf + "DS> Percent Slope:")
                    OptDbl.DefaultValue = CDbl(GenRegistry.RegGetValue("TaltaZa", "FigPrjSur", "PerSlp", 10.0))
                    Dim ResDbl As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(OptDbl)
                    If ResDbl.Status = PromptStatus.OK Then
                        Dim Crv As Teigha.DatabaseServices.Curve
                        Crv = CType(ResEnt.ObjectId.GetObject(OpenMode.ForRead), Teigha.DatabaseServices.Curve)
                        Dim ValAutoSnap As Integer
                        ' AUTOSNAP and OSMODE are read first so they can be restored after the
                        ' loop. Both are then set to 0 so jig input is not pulled onto object
                        ' snaps.
                        ValAutoSnap = CInt(BC.GetSystemVariable("AUTOSNAP"))
                        Dim ValOsmode As Integer
                        ValOsmode = CInt(BC.GetSystemVariable("OSMODE"))
                        BC.SetSystemVariable("AUTOSNAP", 0)
                        BC.SetSystemVariable("OSMODE", 0)
                        ' The slope is stored before the jig loop, so it persists even though the
                        ' loop always ends with a non-OK jig result.
                        GenRegistry.RegPutValue("TaltaZa", "FigPrjSur", "PerSlp", ResDbl.Value)
                        Dim ValEsc As Boolean = False
                        ' Each pass builds a fresh jig. The loop ends only when Run returns a
                        ' status other than OK, for example on Escape.
                        Do While ValEsc <> True
                            Dim LinEnt As Line = New Line
                            ' A new Line is given to each jig as its working entity. It is never
                            ' added to the database and is disposed at the end of the pass.
                            Dim PrjJig As ProjectJig = New ProjectJig(LinEnt)
                            PrjJig.PrjCrvObj = Crv
                            ' A flattened copy of the curve is made for every pass and disposed
                            ' after that pass.
                            PrjJig.PrjCrvFlt = SupExtCurve.Flattened(Crv)
                            PrjJig.PrjSurNam = Srf.SurNam
                            PrjJig.PrjUseSlp = ResDbl.Value
                            If PrjJig.Run() = PromptStatus.OK Then
                                Dim LstPnts As New List(Of Point3d)
                                LstPnts.Add(PrjJig.PrjRefPnt)
                                LstPnts.Add(PrjJig.PrjUsePnt)
                                ' An open simple 3D polyline runs from the jig's reference point
                                ' to its result point.
                                Using ObjPly As Polyline3d = New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(LstPnts), False)
                                    ObjPly.SetDatabaseDefaults()
                                    BlockTRec.AppendEntity(ObjPly)
                                    Trans.AddNewlyCreatedDBObject(ObjPly, True)
                                    ' -- add objectid to list
                                    Lst.Add(ObjPly.ObjectId)
                                    ' A temporary vector in the polyline's colour keeps earlier
                                    ' results visible while the next jig runs. DrawClear removes
                                    ' these vectors after the transaction.
                                    SupExtEditor.ActEdt.DrawVector(PrjJig.PrjRefPnt, PrjJig.PrjUsePnt, ObjPly.ColorIndex, False)
                                End Using
                            Else
                                ValEsc = True
                            End If
                            PrjJig.PrjCrvFlt.Dispose()
                            LinEnt.Dispose()
                        Loop
                        ' Snapping is restored only after the loop ends normally.
                        BC.SetSystemVariable("AUTOSNAP", ValAutoSnap)
                        BC.SetSystemVariable("OSMODE", ValOsmode)
                    End If
                End If
            Else
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Surfaces or Invalid Surface Selected !!!", True)
            End If
            Trans.Commit()
        End Using
        SupExtEditor.DrawClear(SupExtEditor.ActEdt)
    End Sub

    ''' <summary>
    ''' For each selected figure that has bulged vertices, the arcs are replaced using the
    ''' middle-ordinate value, and the vertex list is written back.
    ''' </summary>
    Public Sub RemoveArcs()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, ActConst.MWModName)
        SupExtEditor.ActEdt.WriteMessage(vbLf + "DS> Select Figures ...")
        Dim Flt As SelectionFilter
        Dim FltLst As New List(Of TypedValue)
        FltLst.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Flt = New SelectionFilter(FltLst.ToArray)
        Dim SSResult As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(Flt)
        If (SSResult.Status <> PromptStatus.OK) Then Return
        Dim OptDim As New PromptDoubleOptions(vbCrLf + "DS> Middle Ordinate:")
        OptDim.DefaultValue = CDbl(GenRegistry.RegGetValue("TaltaZa", "FigRemArc", "MidOrd", 0.25))
        Dim ResDim As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(OptDim)
        If ResDim.Status <> PromptStatus.OK Then Return
        ' The middle ordinate is saved as soon as it is accepted, before any figure is changed.
        GenRegistry.RegPutValue("TaltaZa", "FigRemArc", "MidOrd", ResDim.Value)
        Using Tran As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
            Dim FigEnt As Entity
            Dim FigVrts As List(Of Vertex3d)
            For Each FigId As ObjectId In SSResult.Value.GetObjectIds()
                FigEnt = DirectCast(Tran.GetObject(FigId, OpenMode.ForRead), Entity)
                FigVrts = GenFigures.GetData(FigEnt)
                ' Figures without bulges are left untouched, and SetData is not called for them.
                If Vertex3dList.HasBulges(FigVrts) = True Then
                    ' RemoveArcs works on FigVrts in place. The same list object is then written
                    ' back to the entity.
                    Vertex3dList.RemoveArcs(FigVrts, ResDim.Value)
                    ' -- set the new points
                    GenFigures.SetData(FigEnt, FigVrts)
                End If
            Next FigId
            Tran.Commit()
        End Using
        Return
    End Sub

    ''' <summary>
    ''' Finds the most common length among axis-aligned segments of each figure and collapses every
    ''' run of such segments. Figures on locked layers, figures with bulges, and figures with two or
    ''' fewer matching segments are left as they are.
    ''' </summary>
    Public Sub RemoveSteps()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, ActConst.MWModName)
        Dim LstBtm As String = "FigRemStp"
        ' -- inform user of current limitation
        SupExtEditor.ActEdt.WriteMessage(vbLf + "DS> This tool ignores figures that contain arc segments.")
        SupExtEditor.ActEdt.WriteMessage(vbLf + "DS> Select Figures ...")
        Dim Flt As SelectionFilter
        Dim FltLst As New List(Of TypedValue)
        FltLst.Add(New TypedValue(CInt(DxfCode.Start), "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE"))
        Flt = New SelectionFilter(FltLst.ToArray)
        Dim SSResult As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(Flt)
        If (SSResult.Status <> PromptStatus.OK) Then Return
        ' Rounded azimuths equal to one of these four values mark an axis-aligned segment, which
        ' counts as part of a possible step.
        Dim LstTyp As New List(Of Double)(New Double() {0.0, 90.0, 180.0, 270.0})
        Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
            Dim LayLck As List(Of ObjectId)
            ' Locked layers are read once for the whole selection and checked per figure.
            LayLck = SupExtLayer.LockedLayers(SupExtEditor.ActEdt)
            For Each FigId As ObjectId In SSResult.Value.GetObjectIds()
                Dim FigEnt As Entity
                FigEnt = DirectCast(Trans.GetObject(FigId, OpenMode.ForRead), Entity)
                ' -- ignore if layer locked
                If LayLck.Contains(FigEnt.LayerId) = True Then Continue For
                Dim FigVrt As List(Of Vertex3d) = GenFigures.GetData(FigEnt)
                ' -- ignore if entity contains bulges
                If Vertex3dList.HasBulges(FigVrt) = True Then Continue For
                ' -- if the difference between the current and next vertext's north and
                ' -- easting values is in then build the values for a step.
                Dim LstStp As New List(Of Double)
                ' One entry per segment, so LstStp ends with FigVrt.Count - 1 items. A figure with
                ' fewer than two vertices gives an empty list and is skipped by the count test.
                For Inx As Integer = 0 To FigVrt.Count - 2
                    Dim P1 As Point3d = FigVrt.Item(Inx + 0).Point
                    Dim P2 As Point3d = FigVrt.Item(Inx + 1).Point
                    ' Rounding lets exact comparisons work here and later: Contains against
                    ' LstTyp, dictionary keys, and the <> StpVal test.
                    Dim Azm As Double = GenDouble.RoundTo(ExtMath.Azimuth(P1, P2), 1)
                    Dim Dis As Double = GenDouble.RoundTo(P1.DistanceTo(P2), 5)
                    ' -- if the azimuth is found within the list of defined azimuth indicating
                    ' -- the beginning of a step, then set the distance to indicated a start
                    ' -- step, otherwise set it to indicate an end step.
                    If LstTyp.Contains(Azm) = True Then
                        LstStp.Add(0.0 + Dis)
                    Else
                        LstStp.Add(0.0 - Dis)
                    End If
                Next Inx
                ' -- count each distance value, then look for the positive
                ' -- value with the most instances, which is our step value, if any.
                ' -- Note: This section needs to be more robust, to accommodate
                ' -- a large series of steps.
                Dim DicStp As New Dictionary(Of Double, Integer)
                ' DicStp maps each signed rounded length to the number of segments having it.
                ' Non-axis segments land on negative keys.
                For Each Itm As Double In LstStp
                    If DicStp.ContainsKey(Itm) = False Then
                        DicStp.Add(Itm, 1)
                    Else
                        DicStp.Item(Itm) += 1
                    End If
                Next Itm
                ' StpInx becomes the count for the chosen length. A figure needs at least three
                ' axis-aligned segments of one length, or it is skipped without edits.
                Dim StpInx As Integer = 0
                Dim StpVal As Double = 0.0
                ' Because the test is strictly greater, in a tie the key met first in enumeration
                ' keeps the step value.
                For Each Prt As KeyValuePair(Of Double, Integer) In DicStp
                    ' -- ignore negative values
                    If Prt.Key <= 0.0 Then Continue For
                    ' -- take the largest instance only
                    If Prt.Value > StpInx Then
                        StpInx = Prt.Value : StpVal = Prt.Key
                    End If
                Next Prt
                ' -- if there are 2 instances or fewer then
                ' -- skip the figure.
                If StpInx <= 2 Then Continue For
                ' -- we now have the step dimension, make a copy of the
                ' -- vertex list and remove the points that indicated
                ' -- a step-up and step-down, so we are left with a
                ' -- figure containing a single step.
                Dim PntMid As Point3d = Nothing
                Dim FltSet As Boolean = False
                Dim LstStd As New List(Of Vertex3d)
                Dim LstPnt As List(Of Point3d) = Vertex3dList.Points(FigVrt)
                ' Example: vertices (0,0),(1,0),(1,1),(2,1),(2,2) give LstStp {1,1,1,1}, DicStp
                ' {1→4} and StpVal 1. The rebuilt list is (0,0),(0.5,0),(2,1.5),(2,2).
                For Inx As Integer = 0 To LstStp.Count
                    ' Each entry of LstStp describes the segment from vertex Inx to Inx + 1. A
                    ' run of consecutive segments equal to StpVal shrinks to its first vertex,
                    ' the midpoint of its first segment and the midpoint of its last segment.
                    ' Every other segment keeps only its start vertex; the last pass (Inx =
                    ' LstStp.Count) adds the end vertex.
                    If Inx = LstStp.Count OrElse LstStp.Item(Inx) <> StpVal Then
                        If FltSet Then
                            ' FltSet is true only after an earlier pass, so Inx is at least 1 here
                            ' and Inx - 1 is a valid index. This is the midpoint of the run's last
                            ' segment.
                            PntMid = SupExtPoint3d.HalfWayTo(LstPnt.Item(Inx), _
                                                             LstPnt.Item(Inx - 1))
                            LstStd.Add(New Vertex3d(PntMid))
                        End If
                        ' When a run ends, this vertex is both the run's end and the next
                        ' segment's start, so it is kept once.
                        LstStd.Add(FigVrt.Item(Inx))
                        FltSet = False
                    ElseIf LstStp.Item(Inx) = StpVal Then
                        If FltSet = False Then
                            LstStd.Add(FigVrt.Item(Inx))
                            ' Inx is below LstStp.Count here, which is the last vertex index, so
                            ' Inx + 1 is in range.
                            PntMid = SupExtPoint3d.HalfWayTo(LstPnt.Item(Inx), _
                                                             LstPnt.Item(Inx + 1))
                            LstStd.Add(New Vertex3d(PntMid))
                            FltSet = True
                        End If
                    End If
                Next Inx
                ' -- set the re-edited vertices back on the figure.
                GenFigures.SetData(FigEnt, LstStd)
            Next FigId
            ' All per-figure edits are committed together. Skipped figures are never written.
            Trans.Commit()
        End Using
    End Sub
End Module
