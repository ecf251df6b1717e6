' Interactive BricsCAD commands that each build one arc in model space from different inputs: an
' existing arc, two points with a radius and length, picked points, tangent segments, or
' directions. Each public Sub runs alone. It prompts through SupExtEditor.ActEdt, draws temporary
' markers, does the geometry, and adds the result to model space inside a transaction. Directions
' are worked as azimuths in degrees with Azimuth, PntPolar and AngleInt. They are turned into Arc
' angles with Azimuth2Math or AngleMath. An Arc sweeps counterclockwise from StartAngle to
' EndAngle, so whenever the computed curve turns clockwise the code swaps its begin and end
' angles.
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports DotNetSupp
Imports Gssx

Public Module CrvCmdUtils

#Region "Arc Curves"

    ''' <summary>
    ''' Adds a second arc on the same circle as the picked one, covering the part of the circle the
    ''' original leaves out. The original arc stays unchanged.
    ''' </summary>
    Public Sub Complement()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim arcOpts = New PromptEntityOptions(vbLf & "DS> Select Existing Arc: ")
        arcOpts.SetRejectMessage(vbLf & "DS> Selection Error !")
        ' The True argument lets only Arc entities and classes derived from them be picked, so the
        ' DirectCast below cannot fail on the selected object.
        arcOpts.AddAllowedClass(GetType(Teigha.DatabaseServices.Arc), True)
        Dim arcRes = SupExtEditor.ActEdt.GetEntity(arcOpts)
        If arcRes.Status = PromptStatus.OK Then

            Using objTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                ' Model space is opened for write inside the same transaction that later registers
                ' the clone, so the new entity is committed or discarded together with it.
                Dim objBlkTbl = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

                Dim objComArc = DirectCast(arcRes.ObjectId.GetObject(OpenMode.ForRead), Teigha.DatabaseServices.Arc)
                ' The clone is a new, database-free copy. Swapping its angles makes the
                ' counterclockwise sweep run from the old end to the old start. For example, an
                ' arc from 0 to 90 degrees yields one from 90 back to 0 degrees, which covers the
                ' remaining 270 degrees.
                Dim objArcClone = DirectCast(objComArc.Clone, Teigha.DatabaseServices.Arc)
                With objArcClone
                    SwapWith(.StartAngle, .EndAngle)
                End With

                ' AppendEntity puts the clone in model space, and AddNewlyCreatedDBObject then
                ' hands it to the transaction. Without the second call, the new object would not
                ' be managed by the commit.
                objBlkTbl.AppendEntity(objArcClone)
                objTrans.AddNewlyCreatedDBObject(objArcClone, True)
                objTrans.Commit()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Continues from a picked segment with an arc of given radius and length. The arc starts at
    ''' the segment's ending point, and its center lies square to the segment there, on the chosen
    ''' Left or Right side.
    ''' </summary>
    Public Sub DirRadLen()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' The user's object snap mode is kept here and written back at the end of the method. That
        ' restore runs after every branch, including a cancel at any later prompt.
        Dim sysOsmMod As Short = CShort(Bricscad.ApplicationServices.Application.GetSystemVariable("OSMODE"))
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap Temporarily Set to EndPoint ...", True)
        Application.SetSystemVariable("OSMODE", 1)

        Dim pntBegOpts = New PromptPointOptions(vbCrLf & "DS> Segment Begin Point:")
        Dim pntBegRes = SupExtEditor.ActEdt.GetPoint(pntBegOpts)
        If pntBegRes.Status = PromptStatus.OK Then
            SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntBegRes.Value, 8)

            Dim pntEndOpts = New PromptPointOptions(vbCrLf & "DS> Segment Ending Point:")
            ' Using the begin point as the base point gives a rubber-band line while the ending
            ' point is picked.
            pntEndOpts.UseBasePoint = True
            pntEndOpts.BasePoint = pntBegRes.Value
            Dim pntEndRes = SupExtEditor.ActEdt.GetPoint(pntEndOpts)
            If pntEndRes.Status = PromptStatus.OK Then
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntEndRes.Value, 8)
                SupExtEditor.DrawLine(SupExtEditor.ActEdt, pntBegRes.Value, pntEndRes.Value, 4)

                Dim keyOpts = New PromptKeywordOptions(vbCrLf & "DS> Curve Direction")
                keyOpts.Keywords.Add("Left")
                keyOpts.Keywords.Add("Right")
                Dim keyRes = SupExtEditor.ActEdt.GetKeywords(keyOpts)
                If keyRes.Status = PromptStatus.OK Then

                    Dim radOpts = New PromptDistanceOptions(vbCrLf & "DS> Radius Distance:")
                    Dim radRes = SupExtEditor.ActEdt.GetDistance(radOpts)
                    If radRes.Status = PromptStatus.OK Then

                        Dim lenOpts = New PromptDistanceOptions(vbCrLf & "DS> Arc Length:")
                        Dim lenRes = SupExtEditor.ActEdt.GetDistance(lenOpts)
                        If lenRes.Status = PromptStatus.OK Then

                            ' The arc length over the radius gives the swept angle in radians,
                            ' which is then turned into degrees to match the azimuths. For
                            ' example, a length of 10 on a radius of 20 gives 0.5 rad, which is
                            ' about 28.648 degrees.
                            Dim inaLen As Double = lenRes.Value / radRes.Value
                            Dim degLen As Double = inaLen * (180 / Math.PI)

                            Dim begAzi, endBea, midBea As Double
                            Dim pntBeg, pntCen, pntEnd, pntMid As Point3d

                            If keyRes.StringResult = "Right" Then
                                ' The center sits one radius from the segment's ending point, on
                                ' the azimuth of the segment plus 90 degrees for Right or plus 270
                                ' degrees for Left. begAzi is then the direction from that center
                                ' back to the arc's start.
                                pntCen = PntPolar(pntEndRes.Value, Azimuth(pntBegRes.Value, pntEndRes.Value) + 90, radRes.Value, Double.MinValue)
                                begAzi = Azimuth(pntCen, pntEndRes.Value)
                                ' Right adds the swept angle to begAzi and Left subtracts it. With
                                ' the 28.648 degree example, midBea is begAzi plus or minus 14.324
                                ' degrees and endBea is plus or minus 28.648 degrees.
                                midBea = begAzi + degLen / 2
                                endBea = begAzi + degLen
                            ElseIf keyRes.StringResult = "Left" Then
                                pntCen = PntPolar(pntEndRes.Value, Azimuth(pntBegRes.Value, pntEndRes.Value) + 270, radRes.Value, Double.MinValue)
                                begAzi = Azimuth(pntCen, pntEndRes.Value)
                                midBea = begAzi - degLen / 2
                                endBea = begAzi - degLen
                            End If

                            ' pntBeg is the segment's ending point. pntEnd lands at half the swept
                            ' angle and pntMid at the full swept angle, and the three are passed
                            ' to ExtCurveX in that order.
                            pntBeg = pntEndRes.Value
                            pntEnd = PntPolar(pntCen, midBea, radRes.Value, Double.MinValue)
                            pntMid = PntPolar(pntCen, endBea, radRes.Value, Double.MinValue)

                            Using cx = New ExtCurveX(pntBeg, pntEnd, pntMid)
                                ' Nothing is added when ExtCurveX reports no solution in CrvSol.
                                If cx.CrvSol Then
                                    Using objTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                        Dim objBlkTbl = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

                                        Dim objArcCur = New Teigha.DatabaseServices.Arc
                                        objArcCur.SetDatabaseDefaults()
                                        With objArcCur
                                            .Center = cx.CenPnt
                                            ' A clockwise solution has its azimuths swapped, so
                                            ' the counterclockwise Arc covers the same piece of
                                            ' circle.
                                            If cx.ClkWis Then
                                                .StartAngle = Azimuth2Math(cx.EndAzi)
                                                .EndAngle = Azimuth2Math(cx.BegAzi)
                                            Else
                                                .StartAngle = Azimuth2Math(cx.BegAzi)
                                                .EndAngle = Azimuth2Math(cx.EndAzi)
                                            End If
                                            .Radius = cx.Radius
                                        End With

                                        objBlkTbl.AppendEntity(objArcCur)
                                        objTrans.AddNewlyCreatedDBObject(objArcCur, True)

                                        objTrans.Commit()

                                    End Using

                                End If

                            End Using

                        End If

                    End If

                End If

            End If

            ' The temporary dots and line are cleared only when the first point was accepted,
            ' since no markers exist otherwise.
            SupExtEditor.DrawClear(SupExtEditor.ActEdt)

        End If

        Application.SetSystemVariable("OSMODE", sysOsmMod)

    End Sub

    ''' <summary>
    ''' Continues an existing line or arc with the built-in ARC or LINE command, starting from the
    ''' end of the picked segment nearest the pick point. It works by redrawing the picked segment
    ''' so it becomes the last one drawn, erasing that copy, and then starting the chosen command
    ''' with an empty first response.
    ''' </summary>
    Public Sub DrawTangent()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim keyOpts = New PromptKeywordOptions(vbCrLf & "DS> Draw Tangent:")
        keyOpts.Keywords.Add("Arc")
        keyOpts.Keywords.Add("Line")
        ' The last Arc or Line choice is read from the registry as the default and is saved again
        ' after each accepted answer, so the command remembers it between runs.
        keyOpts.Keywords.Default = CStr(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "CrvDrwTan", "PriOpt", "Arc"))
        Dim keyRes = SupExtEditor.ActEdt.GetKeywords(keyOpts)
        If keyRes.Status = PromptStatus.OK Then
            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "CrvDrwTan", "PriOpt", keyRes.StringResult)

            Dim entOpts = New PromptEntityOptions(vbCrLf & "DS> Pick Segment Near Desired End:")
            Dim entRes = SupExtEditor.ActEdt.GetEntity(entOpts)
            If entRes.Status = PromptStatus.OK Then

                Dim pntBeg, pntMid, pntEnd As Point3d
                Dim cmdKey = ""
                Using objTran = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim objCurve As Teigha.DatabaseServices.Entity
                    objCurve = entRes.ObjectId.GetObject(OpenMode.ForRead)
                    ' The last part of the entity's type name picks the handling. Any type other
                    ' than Arc or Line leaves cmdKey with a name that matches neither redraw
                    ' branch below.
                    cmdKey = DotNetSupp.GenStrings.SplitLast(objCurve.GetType.ToString, ".")
                    Select Case cmdKey
                        Case "Arc"
                            Dim objTheArc = DirectCast(objCurve, Teigha.DatabaseServices.Arc)
                            pntBeg = objTheArc.StartPoint
                            pntMid = objTheArc.Center
                            pntEnd = objTheArc.EndPoint
                            ' This overwrites the center just read, so for an arc pntMid ends up
                            ' as a point halfway along it, ready to be passed as the middle point
                            ' of a three-point ARC.
                            pntMid = SupExtArc.MidPoint(objTheArc)
                        Case "Line"
                            Dim objTheLine = DirectCast(objCurve, Line)
                            pntBeg = objTheLine.StartPoint
                            pntEnd = objTheLine.EndPoint
                    End Select
                    objTran.Commit()
                End Using

                ' The points are only used when both were read. For an entity that is neither an
                ' Arc nor a Line, they keep their default values.
                If SupExtPoint3d.IsValid(pntBeg) And SupExtPoint3d.IsValid(pntEnd) Then

                    ' After this swap, pntEnd is the end nearer the pick point. The redrawn
                    ' segment then finishes there, and that is where the next command continues
                    ' from.
                    If SupExtPoint3d.DistanceTo(entRes.PickedPoint, pntEnd, False) > SupExtPoint3d.DistanceTo(entRes.PickedPoint, pntBeg, False) Then SwapWith(pntBeg, pntEnd)

                    Dim ErrCmd = -1

                    ' Turning CMDECHO off hides the scripted command prompts. It is set back to its
                    ' earlier value afterwards.
                    Dim oCmdEcho As Object = Application.GetSystemVariable("CMDECHO")
                    Application.SetSystemVariable("CMDECHO", 0)
                    Dim rbxCmd As Teigha.DatabaseServices.ResultBuffer
                    ' The segment is redrawn from pntBeg through pntMid to pntEnd with the ARC
                    ' command, or from pntBeg to pntEnd with LINE. The trailing empty text ends
                    ' the command. ErrCmd keeps -1 when neither branch runs.
                    If cmdKey = "Arc" Then
                        rbxCmd = New Teigha.DatabaseServices.ResultBuffer
                        Using rbxCmd
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Text), "_.ARC"))
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Point3d), pntBeg))
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Point3d), pntMid))
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Point3d), pntEnd))
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Text), ""))
                            ErrCmd = SupExtEditor.RunCommand(rbxCmd)
                        End Using
                    ElseIf cmdKey = "Line" Then
                        rbxCmd = New Teigha.DatabaseServices.ResultBuffer
                        Using rbxCmd
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Text), "_.LINE"))
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Point3d), pntBeg))
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Point3d), pntEnd))
                            rbxCmd.Add(New TypedValue(CInt(LispDataType.Text), ""))
                            ErrCmd = SupExtEditor.RunCommand(rbxCmd)
                        End Using
                    End If
                    Application.SetSystemVariable("CMDECHO", oCmdEcho)

                    ' The erase and the tangent command run only when the redraw succeeded. The
                    ' redrawn copy served only to set the last drawn segment and its end
                    ' direction, and the original segment remains.
                    If ErrCmd = PromptStatus.OK Then

                        Application.SetSystemVariable("CMDECHO", 0)
                        Dim rbxEra As Teigha.DatabaseServices.ResultBuffer = New _
                                                                             Teigha.DatabaseServices.ResultBuffer
                        Using rbxEra
                            rbxEra.Add(New TypedValue(CInt(LispDataType.Text), "_.ERASE"))
                            ' "_L" selects the last entity added, which is the copy just redrawn
                            ' by the command above.
                            rbxEra.Add(New TypedValue(CInt(LispDataType.Text), "_L"))
                            rbxEra.Add(New TypedValue(CInt(LispDataType.Text), ""))
                            ErrCmd = SupExtEditor.RunCommand(rbxEra)
                        End Using
                        Application.SetSystemVariable("CMDECHO", oCmdEcho)

                        Dim rbxTan As Teigha.DatabaseServices.ResultBuffer = New _
                                                                             Teigha.DatabaseServices.ResultBuffer
                        Using rbxTan
                            ' The chosen ARC or LINE command is started with an empty first
                            ' response. ARC and LINE take that response to continue from the end
                            ' of the last drawn line or arc, which here is the end chosen above.
                            rbxTan.Add(New TypedValue(CInt(LispDataType.Text), "_." & keyRes.StringResult.ToUpper))
                            rbxTan.Add(New TypedValue(CInt(LispDataType.Text), ""))
                            ErrCmd = SupExtEditor.RunCommand(rbxTan)
                        End Using

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Fits one arc to any number of picked points, each given the same weight of 1, and adds it to
    ''' model space.
    ''' </summary>
    Public Sub QuickFit()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim theList As New List(Of Point3d)
        Dim weiList As New List(Of Double)

        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Pick points along curve in either direction ...", True)

        ' The loop ends only on an empty response (Enter). AllowNone makes that response report
        ' PromptStatus.None. Any other status neither stores a point nor leaves the loop, so the
        ' prompt appears again.
        While 1 = 1
            Dim pntOpts = New PromptPointOptions(vbCrLf & "DS> Point on Curve:")
            pntOpts.AllowNone = True
            Dim pntRes = SupExtEditor.ActEdt.GetPoint(pntOpts)
            If pntRes.Status = PromptStatus.OK Then
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntRes.Value, 8)
                theList.Add(pntRes.Value)
                ' weiList is kept the same length as theList, one weight per picked point, as
                ' SetWeighted receives both lists together.
                weiList.Add(1)
            ElseIf pntRes.Status = PromptStatus.None Then
                Exit While
            End If
        End While

        SupExtEditor.DrawClear(SupExtEditor.ActEdt)

        ' At least three points are needed; with two or fewer, only a message is shown and nothing
        ' is drawn.
        If theList.Count > 2 Then
            Using objTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                Dim objBlkTbl = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

                Dim theArc As CircularArc3d = New CircularArc3d
                ExtCircularArc.SetWeighted(theArc, theList, weiList)
                Dim objArcCur = SupExtBlockRec.AddArc(objBlkTbl, theArc)

                objTrans.Commit()

            End Using
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Insufficient Points Picked !!!", True)
        End If

    End Sub

    ''' <summary>
    ''' Draws an arc between two picked points whose length along the curve is typed in. The chord
    ''' distance is echoed and a marker is shown at the chord's midpoint before the length is asked
    ''' for.
    ''' </summary>
    Public Sub PntPntLen()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' The transaction opens before any prompt and is committed at the end even when a prompt
        ' is cancelled or the length is too short, in which case nothing has been added.
        Using objTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            Dim objBlkTbl = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

            Dim pntCen1 As Points.PickPoint = Points.SelectPoint("DS> Begin Point:", Nothing)
            If pntCen1.ValPik Then
                ' The begin point is passed as the base for the second pick, so the two points are
                ' picked relative to each other.
                Dim pntCen2 As Points.PickPoint = Points.SelectPoint("DS> Ending Point:", pntCen1.PntLoc)
                If pntCen2.ValPik Then
                    Dim chordBea As Double = Azimuth(pntCen1.PntLoc, pntCen2.PntLoc)
                    Dim chordDis As Double = SupExtPoint3d.DistanceTo(pntCen1.PntLoc, pntCen2.PntLoc, False)
                    Dim chordMid As Point3d = SupExtPoint3d.HalfWayTo(pntCen1.PntLoc, pntCen2.PntLoc)
                    ' The marker size follows the editor's text size. For example, a text size of
                    ' 0.2 places the two marker points 0.5 from the chord's midpoint, one on each
                    ' side along the chord's bearing.
                    Dim chordOff As Double = SupExtEditor.TextSize(SupExtEditor.ActEdt) * 2.5
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Chord Distance: " & chordDis.ToString("0.000"), True)
                    Dim pntSnd1 As Point3d = PntPolar(chordMid, chordBea, chordOff, Double.MinValue)
                    Dim pntSnd2 As Point3d = PntPolar(chordMid, chordBea + 180, chordOff, Double.MinValue)
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, chordMid, 8)
                    SupExtEditor.DrawArc(SupExtEditor.ActEdt, pntSnd1, chordMid, pntSnd2, 4)
                    SupExtEditor.DrawArrow(SupExtEditor.ActEdt, pntSnd1, chordBea + 90, 8)
                    SupExtEditor.DrawArrow(SupExtEditor.ActEdt, pntSnd2, chordBea + 90, 8)

                    Dim lenOpts = New PromptDistanceOptions(vbCrLf & "DS> Arc Length:")
                    Dim lenRes = SupExtEditor.ActEdt.GetDistance(lenOpts)
                    If lenRes.Status = PromptStatus.OK Then

                        Dim arcDir = ExtCircularArc.ArcDirection.CounterClockWise
                        ' The arc is built only when the length is greater than the chord. An arc
                        ' can never be shorter than the straight distance between its ends, so an
                        ' equal or smaller length adds nothing.
                        If lenRes.Value > chordDis Then

                            Using objArc = CircularArcBy.ChordLength(pntCen1.PntLoc, pntCen2.PntLoc, lenRes.Value, ExtCircularArc.ArcDirection.ClockWise)
                                ' A flat result is re-created from its start, middle and end
                                ' points, each flattened to an elevation of 0, and added as a true
                                ' arc.
                                If ExtCircularArc.IsFlat(objArc) Then
                                    Using objCirArc As CircularArc3d = New CircularArc3d(SupExtPoint3d.Flattened(objArc.StartPoint, 0), SupExtPoint3d.Flattened(ExtCircularArc.ArcMidPoint(objArc), 0), SupExtPoint3d.Flattened(objArc.EndPoint, 0))
                                        Dim objArcCur = SupExtBlockRec.AddArc(objBlkTbl, objCirArc)
                                    End Using
                                Else
                                    ' Otherwise, the curve is stored as a 3D polyline of points
                                    ' sampled by ExtCircularArc.Points with 0.01. The two picked
                                    ' points are added at its ends so the polyline meets them
                                    ' exactly.
                                    Dim arcPnts As New List(Of Point3d)
                                    arcPnts.Add(pntCen1.PntLoc)
                                    arcPnts.AddRange(ExtCircularArc.Points(objArc, 0.01))
                                    arcPnts.Add(pntCen2.PntLoc)
                                    SupExtBlockRec.Add3dPolyline(objBlkTbl, arcPnts)
                                End If
                            End Using

                        End If

                    End If

                End If

            End If

            objTrans.Commit()

        End Using

        SupExtEditor.DrawClear(SupExtEditor.ActEdt)

    End Sub

    ''' <summary>
    ''' Draws the arc through three picked points, each prompt taking the previous point as its
    ''' base. Dots and a line mark progress and are cleared at the end.
    ''' </summary>
    Public Sub PntPntPnt()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using objTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            Dim objBlkTbl = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

            Dim pntCen1 As Points.PickPoint = Points.SelectPoint("DS> Beginning Point:", Nothing)
            If pntCen1.ValPik Then
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntCen1.PntLoc, 8)

                Dim pntCen2 As Points.PickPoint = Points.SelectPoint("DS> Intermediate Point:", pntCen1.PntLoc)
                If pntCen2.ValPik Then
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntCen2.PntLoc, 8)
                    SupExtEditor.DrawLine(SupExtEditor.ActEdt, pntCen1.PntLoc, pntCen2.PntLoc, 4)

                    Dim pntCen3 As Points.PickPoint = Points.SelectPoint("DS> Ending Point:", pntCen2.PntLoc)
                    If pntCen3.ValPik Then
                        SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntCen3.PntLoc, 8)

                        ' CircularArc3d solves the circle through the three points, and its center
                        ' and radius are copied to the new Arc entity.
                        Using objCirArc As CircularArc3d = New CircularArc3d(pntCen1.PntLoc, pntCen2.PntLoc, pntCen3.PntLoc)

                            Dim objArcCur = New Teigha.DatabaseServices.Arc
                            objArcCur.SetDatabaseDefaults()
                            objArcCur.Center = objCirArc.Center
                            ' A clockwise three-point curve is entered from its end azimuth to its
                            ' begin azimuth, so the counterclockwise Arc covers the same span.
                            If ExtCircularArc.Clockwise(objCirArc) Then
                                objArcCur.StartAngle = Azimuth2Math(ExtCircularArc.EndAzimuth(objCirArc))
                                objArcCur.EndAngle = Azimuth2Math(ExtCircularArc.BeginAzimuth(objCirArc))
                            Else
                                objArcCur.StartAngle = Azimuth2Math(ExtCircularArc.BeginAzimuth(objCirArc))
                                objArcCur.EndAngle = Azimuth2Math(ExtCircularArc.EndAzimuth(objCirArc))
                            End If
                            objArcCur.Radius = objCirArc.Radius

                            objBlkTbl.AppendEntity(objArcCur)
                            objTrans.AddNewlyCreatedDBObject(objArcCur, True)

                        End Using

                    End If

                End If

            End If

            objTrans.Commit()

        End Using

        SupExtEditor.DrawClear(SupExtEditor.ActEdt)

    End Sub

    ''' <summary>
    ''' Draws an arc through a picked point that is tangent to two picked line segments. A trial
    ''' circle tangent to both segment lines is scaled about their intersection until it passes
    ''' through the point. Of the two possible solutions, the code keeps the one whose tangent point
    ''' on the first segment is nearer that segment's pick.
    ''' </summary>
    Public Sub PntTanTan()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using objTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            Dim objBlkTbl = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

            Dim pntPas As Points.PickPoint = Points.SelectPoint("DS> Pass Through Point:", Nothing)
            If pntPas.ValPik Then
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntPas.PntLoc, 8)

                Dim tan1Opts = New PromptEntityOptions(vbLf & "DS> 1st Segment Near Tangent: ")
                tan1Opts.SetRejectMessage(vbLf & "DS> Selection Error !")
                Dim tan1Res = SupExtEditor.ActEdt.GetEntity(tan1Opts)
                If tan1Res.Status = PromptStatus.OK Then
                    SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, tan1Res.PickedPoint, 8)
                    GenSystem.DoEvents()

                    Dim tan2Opts = New PromptEntityOptions(vbLf & "DS> 2nd Segment Near Tangent: ")
                    tan2Opts.SetRejectMessage(vbLf & "DS> Selection Error !")
                    Dim tan2Res = SupExtEditor.ActEdt.GetEntity(tan2Opts)
                    If tan2Res.Status = PromptStatus.OK Then
                        SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, tan2Res.PickedPoint, 8)
                        GenSystem.DoEvents()

                        Dim tan1Int, tan1End, tan2Int, tan2End As Point3d

                        Dim pntThr = pntPas.PntLoc

                        Dim tan1Pnt, tan1Mid As Point3d
                        ' From the pick, a nearest snap finds a point on the segment. From that
                        ' point, a midpoint snap and an endpoint snap give the segment's middle
                        ' and one of its ends.
                        tan1Pnt = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, tan1Res.PickedPoint, "_nea", True)
                        tan1Mid = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, tan1Pnt, "_mid", True)
                        tan1Int = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, tan1Pnt, "_end", True)
                        ' The far end is found by going twice the end-to-middle distance from the
                        ' snapped end toward the middle. For example, an end at (0,0) and a middle
                        ' at (5,0) give a far end of (10,0).
                        tan1End = PntPolar(tan1Int, Azimuth(tan1Int, tan1Mid), Distance(tan1Int, tan1Mid, False) * 2, Double.MinValue)

                        Dim tan2Pnt, tan2Mid As Point3d
                        tan2Pnt = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, tan2Res.PickedPoint, "_nea", True)
                        tan2Mid = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, tan2Pnt, "_mid", True)
                        tan2Int = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, tan2Pnt, "_end", True)
                        tan2End = PntPolar(tan2Int, Azimuth(tan2Int, tan2Mid), Distance(tan2Int, tan2Mid, False) * 2, Double.MinValue)

                        Dim pntTan As Point3d
                        ' A result of 0 from PntIntDirDir is handled as no intersection of the two
                        ' segment lines, which is the parallel case below. Otherwise, pntTan
                        ' receives the point where they cross.
                        Dim TanInt = PntIntDirDir(tan1Int, tan1End, tan2Int, tan2End, pntTan)

                        If TanInt = 0 Then
                            ' For parallel segments, the second one is reversed when its azimuth
                            ' differs from the first by more than 1 degree, so both point the same
                            ' way. pntTan then stands in as the point midway between their far
                            ' ends.
                            If Math.Abs(Azimuth(tan1Int, tan1End) - Azimuth(tan2Int, tan2End)) > 1 Then SwapWith(tan2Int, tan2End)
                            pntTan = SupExtPoint3d.HalfWayTo(tan1End, tan2End)
                        Else
                            ' Each segment is reoriented so its direction points toward the
                            ' intersection point pntTan (a snapped end on pntTan gives no direction).
                            If Distance(tan1Int, pntTan, False) < 0.000001 OrElse Math.Abs(Azimuth(tan1Int, tan1End) - Azimuth(tan1Int, pntTan)) > 1 Then SwapWith(tan1Int, tan1End)
                            If Distance(tan2Int, pntTan, False) < 0.000001 OrElse Math.Abs(Azimuth(tan2Int, tan2End) - Azimuth(tan2Int, pntTan)) > 1 Then SwapWith(tan2Int, tan2End)
                        End If

                        Dim radCen As Point3d
                        If TanInt = 0 Then
                            ' In the parallel case, the trial center is halfway between the two
                            ' near ends.
                            radCen = SupExtPoint3d.HalfWayTo(tan1Int, tan2Int)
                        Else

                            Dim theAng = AngleInt(pntTan, tan1Int, tan2Int)
                            Dim theArc As List(Of Point3d) = New List(Of Point3d)(New Point3d() {pntTan, tan1Int, tan2Int})
                            ' The segments are swapped as whole sets so that pntTan, tan1Int and
                            ' tan2Int always turn clockwise. This keeps the bisector direction
                            ' below on the side between the two segments.
                            If Not SupExtPoint3d.Clockwise(theArc) Then
                                SwapWith(tan1Int, tan2Int)
                                SwapWith(tan1End, tan2End)
                                SwapWith(tan1Pnt, tan2Pnt)
                            End If
                            ' The trial center lies on the bisector of the angle at pntTan, one
                            ' sixth of the way from pntTan to the pass point. For example, a pass
                            ' point 60 away gives a trial center 10 from pntTan.
                            Dim radAzi = Azimuth(pntTan, tan1Int) + theAng / 2
                            Dim radDis = Distance(pntTan, pntThr, False) / 6
                            radCen = PntPolar(pntTan, radAzi, radDis, Double.MinValue)

                        End If

                        ' pntSlo lies on the line through the trial center square to segment 2.
                        ' Where that line meets segment 2 is pntInt1, so the distance from the
                        ' trial center to pntInt1 is the trial radius that touches segment 2.
                        Dim pntSlo = PntPolar(radCen, Azimuth(pntTan, tan2Int) - 90, 4.99, Double.MinValue)
                        Dim pntInt1 As Point3d
                        PntIntDirDir(tan2Int, pntTan, radCen, pntSlo, pntInt1)

                        Dim pntInt2, pntInt3 As Point3d
                        ' The line from pntTan through the pass point is intersected with the
                        ' trial circle. Both intersections are needed, one for each candidate arc;
                        ' any other count only echoes a message.
                        Dim TanCen = PntIntDirDis(pntTan, pntThr, radCen, Distance(radCen, pntInt1, False), pntInt2, pntInt3)

                        If TanCen = 2 Then

                            ' A line through the pass point parallel to the trial radius at
                            ' pntInt2 meets the bisector at pntInt4. By similar triangles, pntInt4
                            ' is the center of the trial circle scaled about pntTan so that it
                            ' passes through the pass point.
                            Dim pnt1 As Point3d = PntPolar(pntThr, Azimuth(pntInt2, radCen), 4.99, Double.MinValue)
                            Dim pntInt4 As Point3d
                            PntIntDirDir(pntThr, pnt1, pntTan, radCen, pntInt4)
                            Dim pnt2 = PntPolar(pntInt4, Azimuth(radCen, pntInt1), 4.99, Double.MinValue)
                            Dim pntInt5 As Point3d
                            ' From the scaled center, a line parallel to the trial radius at
                            ' pntInt1 meets segment 2 at pntInt5, the scaled circle's tangent
                            ' point on that segment. The distance from pntInt4 to pntInt5 is its
                            ' radius.
                            PntIntDirDir(pntInt4, pnt2, tan2Int, tan2End, pntInt5)

                            ' radPnt is found by going from the scaled center by that radius,
                            ' turned from the center-to-pntTan direction by the angle at pntInt4.
                            ' It is the candidate's point on segment 1's side.
                            Dim radPnt As Point3d = PntPolar(pntInt4, Azimuth(radCen, pntTan) + AngleInt(pntInt4, pntInt5, pntTan), Distance(pntInt4, pntInt5, False), Double.MinValue)

                            ' These steps repeat the construction for the second intersection,
                            ' pntInt3, giving center pntInt6, segment 2 point pntInt7 and segment
                            ' 1 point radPn1.
                            Dim pnt3 = PntPolar(pntThr, Azimuth(pntInt3, radCen), 4.99, Double.MinValue)
                            Dim pntInt6 As Point3d
                            PntIntDirDir(pntThr, pnt3, pntTan, radCen, pntInt6)
                            Dim pnt4 = PntPolar(pntInt6, Azimuth(radCen, pntInt1), 4.99, Double.MinValue)
                            Dim pntInt7 As Point3d
                            PntIntDirDir(pntInt6, pnt4, tan2Int, tan2End, pntInt7)
                            Dim radPn1 = PntPolar(pntInt6, Azimuth(radCen, pntTan) + AngleInt(pntInt6, pntInt7, pntTan), Distance(pntInt6, pntInt7, False), Double.MinValue)

                            Dim pntCen4 As Point3d
                            Dim radDis As Double = 0
                            ' The candidate whose segment 1 point is nearer the nearest-snap point
                            ' on segment 1 is kept. Its center, two end points and radius are then
                            ' used for the arc.
                            If Distance(tan1Pnt, radPnt, False) < Distance(tan1Pnt, radPn1, False) Then
                                pntCen4 = pntInt4
                                pntSlo = pntInt5
                                pntInt1 = radPnt
                                radDis = Distance(pntInt4, pntInt5, False)
                            Else
                                pntCen4 = pntInt6
                                pntSlo = radPn1
                                pntInt1 = pntInt7
                                radDis = Distance(pntInt6, pntInt7, False)
                            End If

                            Using objCirArc = New Teigha.DatabaseServices.Arc
                                objCirArc.SetDatabaseDefaults()
                                objCirArc.Center = pntCen4
                                ' The angles come from the chosen pair of points, swept counterclockwise
                                ' from start to end over the part that holds the pass point.
                                objCirArc.StartAngle = AngleMath(pntCen4, pntSlo)
                                objCirArc.EndAngle = AngleMath(pntCen4, pntInt1)
                                ' The pass point's angle, measured from StartAngle and brought
                                ' into 0 to 2π, is compared with the sweep. For example, a start
                                ' of 0 and an end of π/2 give a sweep of π/2; a pass point at π
                                ' gives π, which is more, so the ends swap and the arc runs from
                                ' π/2 around to 0 through π.
                                If (AngleMath(pntCen4, pntThr) - objCirArc.StartAngle + 4 * Math.PI) Mod (2 * Math.PI) > objCirArc.TotalAngle Then
                                    objCirArc.StartAngle = AngleMath(pntCen4, pntInt1)
                                    objCirArc.EndAngle = AngleMath(pntCen4, pntSlo)
                                End If
                                objCirArc.Radius = radDis
                                objBlkTbl.AppendEntity(objCirArc)
                                objTrans.AddNewlyCreatedDBObject(objCirArc, True)
                            End Using

                        Else
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Insufficient Circle Intersections!", True)
                        End If

                    End If

                End If

            End If

            ' The commit runs whether or not an arc was added, so cancelled prompts or a failed
            ' intersection leave the drawing unchanged.
            objTrans.Commit()

        End Using

        SupExtEditor.DrawClear(SupExtEditor.ActEdt)

    End Sub

    ''' <summary>
    ''' Draws an arc of a typed radius from a begin point. The first direction, taken from the begin
    ''' point, places the radius point one radius away. The second direction, taken from the radius
    ''' point, places the end point one radius away on the other side. Both ends are therefore on
    ''' the circle.
    ''' </summary>
    Public Sub RadDirDir()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using objTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            Dim objBlkTbl = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

            Dim pntCen1 As Points.PickPoint = Points.SelectPoint("DS> Beginning Point:", Nothing)
            If pntCen1.ValPik Then
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntCen1.PntLoc, 8)

                Dim radOpts = New PromptDistanceOptions(vbCrLf & "DS> Radius Distance:")
                radOpts.UseBasePoint = True
                radOpts.BasePoint = pntCen1.PntLoc
                Dim radRes = SupExtEditor.ActEdt.GetDistance(radOpts)
                If radRes.Status = PromptStatus.OK Then

                    Dim azi1Opts = New PromptAngleOptions(vbCrLf & "DS> Direction In to Radius Point:")
                    azi1Opts.UseBasePoint = True
                    azi1Opts.BasePoint = pntCen1.PntLoc
                    Dim azi1Res = SupExtEditor.ActEdt.GetAngle(azi1Opts)
                    If azi1Res.Status = PromptStatus.OK Then

                        Dim pntBeg = pntCen1.PntLoc
                        ' GetAngle's value is converted with Math2Azimuth so that PntPolar, which
                        ' works in azimuths, can place the radius point one radius from the begin
                        ' point.
                        Dim pntCen2 = PntPolar(pntBeg, Math2Azimuth(azi1Res.Value), radRes.Value, Double.MinValue)
                        SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntCen2, 8)
                        SupExtEditor.DrawLine(SupExtEditor.ActEdt, pntBeg, pntCen2, 4)

                        Dim azi2Opts = New PromptAngleOptions(vbCrLf & "DS> Direction Out to End Point:")
                        azi2Opts.UseBasePoint = True
                        azi2Opts.BasePoint = pntCen2
                        Dim azi2Res = SupExtEditor.ActEdt.GetAngle(azi2Opts)
                        If azi2Res.Status = PromptStatus.OK Then

                            Dim pntEnd = PntPolar(pntCen2, Math2Azimuth(azi2Res.Value), radRes.Value, Double.MinValue)

                            Using objCirArc = New Teigha.DatabaseServices.Arc
                                objCirArc.SetDatabaseDefaults()
                                objCirArc.Center = pntCen2
                                Dim plyCen2 As List(Of Point3d) = New List(Of Point3d)(New Point3d() {pntBeg, pntEnd, pntCen2})
                                ' The turn of begin point, end point and center decides the order.
                                ' When it is not clockwise, the counterclockwise sweep starts at
                                ' the begin point; otherwise it starts at the end point, so the
                                ' arc covers the span between them on the same side either way.
                                If Not SupExtPoint3d.Clockwise(plyCen2) Then
                                    objCirArc.StartAngle = AngleMath(pntCen2, pntBeg)
                                    objCirArc.EndAngle = AngleMath(pntCen2, pntEnd)
                                Else
                                    objCirArc.StartAngle = AngleMath(pntCen2, pntEnd)
                                    objCirArc.EndAngle = AngleMath(pntCen2, pntBeg)
                                End If
                                objCirArc.Radius = radRes.Value

                                objBlkTbl.AppendEntity(objCirArc)
                                objTrans.AddNewlyCreatedDBObject(objCirArc, True)
                            End Using

                        End If

                    End If

                End If

            End If

            objTrans.Commit()

        End Using

        SupExtEditor.DrawClear(SupExtEditor.ActEdt)

    End Sub

    ''' <summary>
    ''' Draws an arc of a typed radius between two picked end points, named as seen from the radius
    ''' point. ExtCurveX solves the curve from its chord and radius before the points are placed.
    ''' </summary>
    Public Sub RadPntPnt()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using objTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

            Dim objBlkTbl = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Looking at the curve from the radius point ...", True)

            Dim pntEnd1 As Points.PickPoint = Points.SelectPoint("DS> Leftmost EndPoint:", Nothing)
            If pntEnd1.ValPik Then
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntEnd1.PntLoc, 8)

                Dim pntEnd2 As Points.PickPoint = Points.SelectPoint("DS> Rightmost EndPoint:", Nothing)
                If pntEnd2.ValPik Then
                    Dim pntMid = SupExtPoint3d.HalfWayTo(pntEnd1.PntLoc, pntEnd2.PntLoc)
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, pntEnd2.PntLoc, 8)

                    Dim radOpts = New PromptDistanceOptions(vbCrLf & "DS> Radius Distance:")
                    Dim radRes = SupExtEditor.ActEdt.GetDistance(radOpts)
                    If radRes.Status = PromptStatus.OK Then

                        ' The chord is the straight distance between the two picks, and together
                        ' with the radius it is all ExtCurveX gets when solving the curve.
                        Dim theCrd = Distance(pntEnd2.PntLoc, pntEnd1.PntLoc, False)
                        Using cx = New ExtCurveX("CR", theCrd, radRes.Value)
                            If cx.CrvSol Then
                                ' The rightmost pick becomes BegPnt and the leftmost EndPnt. Seen
                                ' from the radius point, turning counterclockwise from the right
                                ' end, as an Arc does from StartAngle, leads toward the left end.
                                cx.BegPnt = pntEnd2.PntLoc
                                cx.EndPnt = pntEnd1.PntLoc
                                ' SolvePoints runs after both points are set so that CenPnt,
                                ' BegAzi and EndAzi are computed for these picks before the Arc
                                ' reads them.
                                cx.SolvePoints()

                                Using objCirArc = New Teigha.DatabaseServices.Arc
                                    objCirArc.SetDatabaseDefaults()
                                    objCirArc.Center = cx.CenPnt
                                    objCirArc.StartAngle = Azimuth2Math(cx.BegAzi)
                                    objCirArc.EndAngle = Azimuth2Math(cx.EndAzi)
                                    objCirArc.Radius = radRes.Value

                                    objBlkTbl.AppendEntity(objCirArc)
                                    objTrans.AddNewlyCreatedDBObject(objCirArc, True)
                                End Using

                            End If

                        End Using

                    End If

                End If

            End If

            objTrans.Commit()

        End Using

        SupExtEditor.DrawClear(SupExtEditor.ActEdt)

    End Sub

#End Region

End Module
