' Interactive AutoCAD commands that build circular arcs in model space from the user's picks,
' distances, angles and selected entities; one command makes a 3D polyline when its arc is not
' flat. Most commands run the same way: prompt through the active editor, stop silently at the
' first prompt that is not OK, solve the geometry with the ExtMath, ExtCurveX and ExtCircularArc
' helpers, then append the result inside a transaction on the active database. Markers drawn with
' SupExtEditor while prompting are removed by DrawClear near the end. An Arc entity always sweeps
' counterclockwise from its start angle to its end angle. For that reason, several commands test
' the solved curve's direction and swap its begin and end azimuths before converting them with
' Azimuth2Math.
#Region " Imports "

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

#End Region ' Imports

Public Module CrvCmdUtils

#Region " Complement Command "

	''' <summary>
	''' Adds a second arc on the same circle that covers the part the selected arc leaves out. The
	''' selected arc itself is not changed.
	''' </summary>
	Public Sub Complement()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

		Dim ComArcEnt As Arc

		' Select the existing arc.
		Dim ArcEntOpt As New PromptEntityOptions(vbLf & "DS> Select Existing Arc: ")
		ArcEntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
		' Passing True matches Arc and any class derived from it; other entities get the reject
		' message.
		ArcEntOpt.AddAllowedClass(GetType(Arc), True)
		Dim ArcEntPtr As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(ArcEntOpt)

		Select Case ArcEntPtr.Status

			Case PromptStatus.OK

				' The transaction is only opened once a valid arc has been picked, so a cancelled
				' selection touches nothing in the database.
				Using ArcTransaction As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

					Dim BTR As BlockTableRecord

					BTR = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

					' Complemented Arc.
					ComArcEnt = ArcTransaction.GetObject(ArcEntPtr.ObjectId, OpenMode.ForRead, False)

					' Open New.
					ComArcEnt = ComArcEnt.Clone

					' Complement
					With ComArcEnt
						' An arc runs counterclockwise from its start angle to its end angle.
						' Exchanging the two angles makes the clone cover the rest of the circle.
						' Example: 30° to 120° becomes 120° to 30°, which spans 270°.
						DotNetSupp.GenSystem.SwapWith(.StartAngle, .EndAngle)
					End With

					' Complemented Arc on Screen and Database
					BTR.AppendEntity(ComArcEnt)
					' The clone is not yet in the database, so it must be appended and registered
					' with the transaction before Commit to show on screen.
					ArcTransaction.AddNewlyCreatedDBObject(ComArcEnt, True)

					' Save the changes
					ArcTransaction.Commit()

				End Using

		End Select

	End Sub

#End Region ' Complement Command

#Region " RadLen Command "

	''' <summary>
	''' Continues a picked segment with an arc of given radius and length. The arc starts at the
	''' segment's end point and turns left or right of the segment's direction.
	''' </summary>
	Sub DirRadLen()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
		' Save system variables values.
		Dim OldOsmode As Int16
		' The user's object snap mode is kept here and written back at the end of the method. That
		' line runs whatever the later prompts return, because it sits after every Select Case
		' branch.
		OldOsmode = Application.GetSystemVariable("OSMODE")

		' Set system variables values.
		SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap Temporarily Set to EndPoint ...", True)
		Application.SetSystemVariable("OSMODE", 1)

		' Get 1st. Point
		Dim BegPntOpt As New PromptPointOptions(vbCrLf & "DS> Segment Begin Point:")
		Dim BegPoint As PromptPointResult = SupExtEditor.ActEdt.GetPoint(BegPntOpt)

		' Test if we got a valid point
		Select Case BegPoint.Status

			Case PromptStatus.OK
				SupExtEditor.DrawDot(SupExtEditor.ActEdt, BegPoint.Value, 8)

				' Get 2nd. Point
				Dim EndPntOpt As New PromptPointOptions(vbCrLf & "DS> Segment Ending Point:")
				' Anchoring the second prompt at the first point shows a rubber band line from the
				' begin point.
				EndPntOpt.UseBasePoint = True
				EndPntOpt.BasePoint = BegPoint.Value
				Dim EndPoint As PromptPointResult = SupExtEditor.ActEdt.GetPoint(EndPntOpt)

				' Test if we got a valid point
				Select Case EndPoint.Status

					Case PromptStatus.OK
						SupExtEditor.DrawDot(SupExtEditor.ActEdt, EndPoint.Value, 8)
						SupExtEditor.DrawLine(SupExtEditor.ActEdt, BegPoint.Value, EndPoint.Value, 4)

						' Get Direction
						Dim DirKeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Curve Direction")
						DirKeyOpt.Keywords.Add("Left")
						DirKeyOpt.Keywords.Add("Right")
						Dim DirKey As PromptResult
						DirKey = SupExtEditor.ActEdt.GetKeywords(DirKeyOpt)

						' Test if we got a valid keyword
						If DirKey.Status = PromptStatus.OK Then

							' Get radius
							Dim RadDisOpt As New PromptDistanceOptions(vbCrLf & "DS> Radius Distance:")
							Dim RadDis As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(RadDisOpt)

							' Test if we got a valid radius
							Select Case RadDis.Status

								Case PromptStatus.OK

									' Get arc length
									Dim LenDisOpt As New PromptDistanceOptions(vbCrLf & "DS> Arc Length:")
									Dim LenDis As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(LenDisOpt)

									' Test if we got a valid arc length
									Select Case LenDis.Status

										Case PromptStatus.OK
											Dim CurInc As Double

											' Arc length divided by radius gives the central angle
											' in radians, which is then turned into degrees for
											' the azimuth arithmetic below. Example: length 50 and
											' radius 100 give 0.5 rad, about 28.648°.
											CurInc = LenDis.Value / RadDis.Value
											Dim DltAngDeg = CurInc * (180 / Math.PI)
											Dim BegAngRad As Double
											Dim MidAngRad As Double
											Dim EndAngRad As Double

											Dim CrvCen As Point3d

											If DirKey.StringResult = "Right" Then
												' For Right, the center lies one radius away from
												' the segment's end point, perpendicular to the
												' segment at azimuth plus 90. The arc then sweeps by
												' adding the angle, so its mid and end azimuths are
												' the start plus half and the start plus the full
												' angle.
												CrvCen = ExtMath.PntPolar(EndPoint.Value, ExtMath.Azimuth(BegPoint.Value, EndPoint.Value) + 90, RadDis.Value, Double.MinValue)
												BegAngRad = ExtMath.Azimuth(CrvCen, EndPoint.Value)
												MidAngRad = BegAngRad + DltAngDeg / 2
												EndAngRad = BegAngRad + DltAngDeg
											ElseIf DirKey.StringResult = "Left" Then
												' For Left, the center sits on the opposite side
												' (azimuth plus 270) and the sweep subtracts the
												' angle instead.
												CrvCen = ExtMath.PntPolar(EndPoint.Value, ExtMath.Azimuth(BegPoint.Value, EndPoint.Value) + 270, RadDis.Value, Double.MinValue)
												BegAngRad = ExtMath.Azimuth(CrvCen, EndPoint.Value)
												MidAngRad = BegAngRad - DltAngDeg / 2
												EndAngRad = BegAngRad - DltAngDeg
											End If

											' Curve points.
											Dim CrvBegPnt As Point3d = EndPoint.Value
											Dim CrvMidPnt As Point3d = ExtMath.PntPolar(CrvCen, MidAngRad, RadDis.Value, Double.MinValue)
											Dim CrvEndPnt As Point3d = ExtMath.PntPolar(CrvCen, EndAngRad, RadDis.Value, Double.MinValue)

											Using PlnArc As New ExtCurveX(CrvBegPnt, CrvMidPnt, CrvEndPnt)
												If PlnArc.CrvSol Then
													Using ArcTransaction As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
														Dim BTR As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
														Dim CirArc As New Arc
														CirArc.SetDatabaseDefaults()
														CirArc.Center = PlnArc.CenPnt
														' A clockwise solution is stored with its end and
														' begin azimuths exchanged, because the Arc entity
														' can only run counterclockwise.
														If PlnArc.ClkWis Then
															CirArc.StartAngle = DotNetSupp.GenMath.Azimuth2Math(PlnArc.EndAzi)
															CirArc.EndAngle = DotNetSupp.GenMath.Azimuth2Math(PlnArc.BegAzi)
														Else
															CirArc.StartAngle = DotNetSupp.GenMath.Azimuth2Math(PlnArc.BegAzi)
															CirArc.EndAngle = DotNetSupp.GenMath.Azimuth2Math(PlnArc.EndAzi)
														End If
														CirArc.Radius = PlnArc.Radius

														' Draw the accepted arc
														BTR.AppendEntity(CirArc)
														ArcTransaction.AddNewlyCreatedDBObject(CirArc, True)
														ArcTransaction.Commit()
													End Using
												End If
											End Using

									End Select
							End Select

						End If

				End Select

				' The dots and the segment line drawn above are cleared once the first point was
				' accepted, whatever happened at the later prompts.
				SupExtEditor.DrawClear(SupExtEditor.ActEdt)

		End Select

		' Reset System variables
		Application.SetSystemVariable("OSMODE", OldOsmode)
	End Sub

#End Region ' RadLen Command

#Region " DrwTan Command "

	''' <summary>
	''' Draws a tangent arc or line off the end of a picked arc or line. It does this by running
	''' AutoCAD's own ARC or LINE command. The last chosen type is kept in the registry and offered
	''' as the default next time.
	''' </summary>
	Public Sub DrawTangent()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

		' Choose the type of tangent.
		Dim TypKeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Draw Tangent:")
		TypKeyOpt.Keywords.Add("Arc")
		TypKeyOpt.Keywords.Add("Line")
		' The default keyword comes from the registry value written below, with Arc when none is
		' stored yet.
		TypKeyOpt.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "CrvDrwTan", "PriOpt", "Arc")
		Dim TypKey As PromptResult
		TypKey = SupExtEditor.ActEdt.GetKeywords(TypKeyOpt)

		' Test if we got a valid keyword
		If TypKey.Status = PromptStatus.OK Then

			DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "CrvDrwTan", "PriOpt", TypKey.StringResult)

			' Pick the entity near the end you want to join
			Dim EntPnt As PromptEntityOptions
			EntPnt = New PromptEntityOptions(vbCrLf & "DS> Pick Segment Near Desired End:")
			Dim EntPic As PromptEntityResult
			EntPic = SupExtEditor.ActEdt.GetEntity(EntPnt)

			' Test if an entity was picked
			If EntPic.Status = PromptStatus.OK Then

				' Get the entity
				Dim Ent As Entity
				Dim EntBegPnt As Point3d
				Dim EntCenPnt As Point3d
				Dim EntEndPnt As Point3d
				Dim EntMidPnt As Point3d
				Dim EntTypStr As String

				' Get Entity Begging midlle and end Points.
				' Get entity.
				EntTypStr = ""
				Using Trx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
					Ent = Trx.GetObject(EntPic.ObjectId, OpenMode.ForRead, False)
					' The short type name picks the branch below. Entities other than Arc or Line
					' leave the points at their defaults, and the IsValid test further down then
					' decides whether to go on.
					EntTypStr = DotNetSupp.GenStrings.SplitLast(Ent.GetType.ToString, "")
					Select Case EntTypStr
						Case "Arc"
							Dim ObjArc As Arc = CType(Ent, Arc)
							EntBegPnt = ObjArc.StartPoint
							EntCenPnt = ObjArc.Center
							EntEndPnt = ObjArc.EndPoint
							' Only arcs need a middle point, since the three-point ARC command
							' below uses it; for lines it stays unset and unused.
							EntMidPnt = SupExtArc.MidPoint(ObjArc)
						Case "Line"
							Dim ObjLine As Line = CType(Ent, Line)
							EntBegPnt = ObjLine.StartPoint
							EntEndPnt = ObjLine.EndPoint
					End Select
					Trx.Commit()
				End Using

				If SupExtPoint3d.IsValid(EntBegPnt) And
				   SupExtPoint3d.IsValid(EntEndPnt) Then

					' Swap ends acording to the one picked.
					If SupExtPoint3d.DistanceTo(EntPic.PickedPoint, EntEndPnt, False) > SupExtPoint3d.DistanceTo(EntPic.PickedPoint, EntBegPnt, False) Then
						DotNetSupp.GenSystem.SwapWith(EntBegPnt, EntEndPnt)
					End If

					Dim Result As Int32 = -1

					' Command echo is turned off while the scripted commands run and set back to 1
					' afterwards.
					Application.SetSystemVariable("CMDECHO", 0)

					If EntTypStr = "Arc" Then
						Using CmdAcad As New ResultBuffer
							' Entries tagged 5005 carry the command strings and 5009 entries carry
							' the points. The empty string ends the command the way Enter does.
							CmdAcad.Add(New TypedValue(5005, "_.ARC"))
							CmdAcad.Add(New TypedValue(5009, EntBegPnt))
							CmdAcad.Add(New TypedValue(5009, EntMidPnt))
							CmdAcad.Add(New TypedValue(5009, EntEndPnt))
							CmdAcad.Add(New TypedValue(5005, ""))
							' The arc is redrawn through begin, middle and end so that its last
							' point and direction are the picked end. The later ARC or LINE call
							' continues from there.
							Result = SupExtEditor.RunCommand(CmdAcad)
						End Using
					ElseIf EntTypStr = "Line" Then
						Using CmdAcad As New ResultBuffer
							CmdAcad.Add(New TypedValue(5005, "_.LINE"))
							CmdAcad.Add(New TypedValue(5009, EntBegPnt))
							CmdAcad.Add(New TypedValue(5009, EntEndPnt))
							CmdAcad.Add(New TypedValue(5005, ""))
							Result = SupExtEditor.RunCommand(CmdAcad)
						End Using
					End If

					Application.SetSystemVariable("CMDECHO", 1)

					' If we were able to execute the sequence.
					If Result = 5100 Then

						Application.SetSystemVariable("CMDECHO", 0)

						' Erase Last Object.
						Using CmdAcad As New ResultBuffer
							CmdAcad.Add(New TypedValue(5005, "_.ERASE"))
							' ERASE with Last removes the copy just drawn, so the drawing keeps
							' only the original entity plus the new tangent piece.
							CmdAcad.Add(New TypedValue(5005, "_L"))
							CmdAcad.Add(New TypedValue(5005, ""))
							Result = SupExtEditor.RunCommand(CmdAcad)
						End Using

						Application.SetSystemVariable("CMDECHO", 1)

						' Get Tangent Arc or Line To Join Entities
						Using CmdAcad As New ResultBuffer
							' Answering the first prompt of ARC or LINE with Enter makes AutoCAD
							' start at the end of the last drawn line or arc. For ARC it also
							' starts tangent to it, which is why the erased copy was drawn first.
							CmdAcad.Add(New TypedValue(LispDataType.Text, "_." & TypKey.StringResult.ToUpper))
							CmdAcad.Add(New TypedValue(5005, ""))
							Result = SupExtEditor.RunCommand(CmdAcad)
						End Using

					End If

				End If
			End If
		End If

	End Sub

#End Region ' DrwTan Command

#Region " QKFit Command "

	''' <summary>
	''' Fits one arc through any number of picked points, all weighted equally, using
	''' ExtCircularArc.SetWeighted.
	''' </summary>
	Public Sub QuickFit()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

		Dim PntLst As New Generic.List(Of Point3d)
		Dim WgtLst As New Generic.List(Of Double)

		SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Pick points along curve in either direction ...", True)

		' Pick Points Along the Arc.
		Do
			' Collect a point on the curve.
			Dim PntCrv As New PromptPointOptions(vbCrLf & "DS> Point on Curve:")
			' AllowNone lets an empty Enter finish the picking; that returns None and leaves the
			' loop.
			PntCrv.AllowNone = True
			Dim CrvPnt As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PntCrv)
			Select Case CrvPnt.Status
				Case PromptStatus.None
					Exit Do
				Case PromptStatus.OK
					SupExtEditor.DrawDot(SupExtEditor.ActEdt, CrvPnt.Value, 8)
					PntLst.Add(CrvPnt.Value)
					' Each point gets weight 1, so the two lists stay the same length and
					' index-aligned for SetWeighted.
					WgtLst.Add(1)
			End Select
		Loop

		SupExtEditor.DrawClear(SupExtEditor.ActEdt)

		' At least three points are needed for a fit; with two or fewer only the message is shown.
		If PntLst.Count > 2 Then
			' Draw the weighted arc through the specified points.
			Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
				Dim ArcEnt As Arc
				Dim CirArc As CircularArc3d
				Dim Bt As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
				CirArc = New CircularArc3d
				ExtCircularArc.SetWeighted(CirArc, PntLst, WgtLst)
				ArcEnt = SupExtBlockRec.AddArc(Bt, CirArc)
				Trans.Commit()
			End Using

		Else
			SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Insufficient Points Picked !!!", True)

		End If

	End Sub

#End Region ' QKFit Command

#Region " PNT-PNT-Len Command "

	''' <summary>
	''' Draws a curve between two picked points whose length along the curve is given. It turns
	''' clockwise from the first point to the second, and is added as an arc when flat or as a 3D
	''' polyline otherwise.
	''' </summary>
	Public Sub PntPntLen()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

		Dim CtlPick As Points.PickPoint

		' The transaction spans all the prompts and is committed even when nothing was added.
		Using PolTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
			Dim BTR As BlockTableRecord
			BTR = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

			' Get 1st. Point
			CtlPick = Points.SelectPoint("DS> Begin Point:")

			' Test if a valid point was obtained.
			If CtlPick.ValPik Then
				Dim BegPnt As Point3d = CtlPick.PntLoc

				' Get 2nd. Point.
				CtlPick = Points.SelectPoint("DS> Ending Point:", CtlPick.PntLoc)

				' Test if a valid point was obtained.
				If CtlPick.ValPik Then
					Dim EndPnt As Point3d = CtlPick.PntLoc

					' Draw the temporary arc
					Dim P1A, P2A As Point3d

					Dim CurAzi As Double = ExtMath.Azimuth(BegPnt, EndPnt)
					Dim CurCrd As Double = SupExtPoint3d.DistanceTo(BegPnt, EndPnt, False)
					Dim CurMid As Point3d = SupExtPoint3d.HalfWayTo(BegPnt, EndPnt)
					' The preview marker scales with 2.5 times the current text size, so it stays
					' readable at any zoom or drawing scale.
					Dim CurTxtSiz As Double = SupExtEditor.TextSize(SupExtEditor.ActEdt) * 2.5
					SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Chord Distance: " & CurCrd.ToString("0.000"), True)

					' The two marker ends sit on the chord line on either side of the midpoint. A
					' small arc joins them and arrows point perpendicular to the chord.
					P1A = ExtMath.PntPolar(CurMid, CurAzi + 0, CurTxtSiz, Double.MinValue)
					P2A = ExtMath.PntPolar(CurMid, CurAzi + 180, CurTxtSiz, Double.MinValue)
					SupExtEditor.DrawDot(SupExtEditor.ActEdt, CurMid, 8)
					SupExtEditor.DrawArc(SupExtEditor.ActEdt, P1A, CurMid, P2A, 4)
					SupExtEditor.DrawArrow(SupExtEditor.ActEdt, P1A, CurAzi + 90, 8)
					SupExtEditor.DrawArrow(SupExtEditor.ActEdt, P2A, CurAzi + 90, 8)

					Dim ArcLenOpt As New PromptDistanceOptions(vbCrLf & "DS> Arc Length:")
					Dim ArcLenDis As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(ArcLenOpt)

					If ArcLenDis.Status = PromptStatus.OK Then
						' An arc must be longer than its chord; an equal or shorter length would
						' be a straight line or impossible, so such input draws nothing. Example:
						' chord 100.000 accepts 110 but not 100.
						If ArcLenDis.Value > CurCrd Then

							' The arc is solved between the two picked points in 3D, so the ends
							' may have different elevations.
							Dim PolArc As CircularArc3d = CircularArcBy.ChordLength(BegPnt, EndPnt, ArcLenDis.Value, ExtCircularArc.ArcDirection.ClockWise)

							Try
								If ExtCircularArc.IsFlat(PolArc) Then
									' A flat arc is rebuilt through its start, middle and end
									' projected onto Z = 0, so the new Arc entity lies in the XY
									' plane.
									Dim MapArc As New CircularArc3d(SupExtPoint3d.Flattened(PolArc.StartPoint, 0), SupExtPoint3d.Flattened(ExtCircularArc.ArcMidPoint(PolArc), 0), SupExtPoint3d.Flattened(PolArc.EndPoint, 0))
									Try

										Dim MapEnt As Arc = SupExtBlockRec.AddArc(BTR, MapArc)

									Finally
										' Each temporary CircularArc3d is disposed in a Finally,
										' so it is released even if adding the entity throws.
										If MapArc IsNot Nothing Then MapArc.Dispose()
									End Try

								Else

									Dim PntLst As Generic.List(Of Point3d)
									PntLst = New Generic.List(Of Point3d)
									PntLst.Add(BegPnt)
									' A non-flat arc cannot be an Arc entity. It is sampled with
									' ExtCircularArc.Points at 0.01 and framed by the exact picked
									' ends, giving a 3D polyline that starts and stops on them.
									PntLst.AddRange(ExtCircularArc.Points(PolArc, 0.01))
									PntLst.Add(EndPnt)
									SupExtBlockRec.Add3dPolyline(BTR, PntLst)
								End If

							Finally
								If PolArc IsNot Nothing Then PolArc.Dispose()
							End Try

						End If
					End If

				End If
			End If
			PolTrans.Commit()

		End Using

		SupExtEditor.DrawClear(SupExtEditor.ActEdt)

	End Sub

#End Region ' PNT-PNT-Len Command

#Region " PNT-PNT-PNT Command "

	''' <summary>
	''' Draws an arc through three picked points in order; each pick rubber-bands from the previous
	''' point.
	''' </summary>
	Public Sub PntPntPnt()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

		Using PolTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
			Dim BTR As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

			' Pick 1st Point
			Dim BegPick As Points.PickPoint = Points.SelectPoint("DS> Beginning Point:")
			If BegPick.ValPik Then
				SupExtEditor.DrawDot(SupExtEditor.ActEdt, BegPick.PntLoc, 8)

				' Pick Intermediate Point
				Dim MidPick As Points.PickPoint = Points.SelectPoint("DS> Intermediate Point:", BegPick.PntLoc)
				If MidPick.ValPik Then
					SupExtEditor.DrawDot(SupExtEditor.ActEdt, MidPick.PntLoc, 8)
					SupExtEditor.DrawLine(SupExtEditor.ActEdt, BegPick.PntLoc, MidPick.PntLoc, 4)

					' Pick Ending Point
					Dim EndPick As Points.PickPoint = Points.SelectPoint("DS> Ending Point:", MidPick.PntLoc)
					If EndPick.ValPik Then
						SupExtEditor.DrawDot(SupExtEditor.ActEdt, EndPick.PntLoc, 8)

						' Arc through the three points.
						Using CirArc3D As New CircularArc3d(BegPick.PntLoc, MidPick.PntLoc, EndPick.PntLoc)
							Dim CirArc As New Arc
							CirArc.SetDatabaseDefaults()
							CirArc.Center = CirArc3D.Center
							' A clockwise pick order is stored with begin and end swapped, so the
							' counterclockwise Arc still covers the stretch between the first and
							' last picks.
							If ExtCircularArc.Clockwise(CirArc3D) Then
								CirArc.StartAngle = DotNetSupp.GenMath.Azimuth2Math(ExtCircularArc.EndAzimuth(CirArc3D))
								CirArc.EndAngle = DotNetSupp.GenMath.Azimuth2Math(ExtCircularArc.BeginAzimuth(CirArc3D))
							Else
								CirArc.StartAngle = DotNetSupp.GenMath.Azimuth2Math(ExtCircularArc.BeginAzimuth(CirArc3D))
								CirArc.EndAngle = DotNetSupp.GenMath.Azimuth2Math(ExtCircularArc.EndAzimuth(CirArc3D))
							End If
							CirArc.Radius = CirArc3D.Radius

							' Add arc to drawing.
							BTR.AppendEntity(CirArc)
							PolTrans.AddNewlyCreatedDBObject(CirArc, True)
						End Using

					End If
				End If
			End If
			PolTrans.Commit()

		End Using

		SupExtEditor.DrawClear(SupExtEditor.ActEdt)

	End Sub

#End Region ' PNT-PNT-PNT Command

#Region " PNT-TAN-TAN Command "

	''' <summary>
	''' Draws an arc that passes through a picked point and is tangent to two picked segments. It
	''' scales a small circle fitted between the segments' lines until that circle passes through
	''' the pick, and gives two candidate arcs of which the one nearer the first segment is kept.
	''' </summary>
	Public Sub PntTanTan()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

		Using PolTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
			Dim BTR As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
			Dim CtlPnt As Point3d
			Dim CtlPea As Point3d
			Dim CtlPed As Point3d
			Dim CtlPos As Point3d

			' Pick a point that the curve will go through
			Dim CtlPick As Points.PickPoint = Points.SelectPoint("DS> Pass Through Point:", CtlPos)
			If CtlPick.ValPik Then
				SupExtEditor.DrawDot(SupExtEditor.ActEdt, CtlPick.PntLoc, 8)
				CtlPnt = CtlPick.PntLoc

				' Select first entity tangent through the pass through point.
				Dim TanEntOption As New PromptEntityOptions(vbLf & "DS> 1st Segment Near Tangent: ")
				TanEntOption.SetRejectMessage(vbLf & "DS> Selection Error !")
				Dim TanEntPick1 As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(TanEntOption)
				If TanEntPick1.Status = PromptStatus.OK Then

					' Select the second curve where we want to end up.
					SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, TanEntPick1.PickedPoint, 8)
					DotNetSupp.GenSystem.DoEvents()
					TanEntOption = New PromptEntityOptions(vbLf & "DS> 2nd Segment Near Tangent: ")
					TanEntOption.SetRejectMessage(vbLf & "DS> Selection Error !")
					Dim TanEntPick2 As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(TanEntOption)
					If TanEntPick2.Status = PromptStatus.OK Then
						SupExtEditor.DrawTriangle(SupExtEditor.ActEdt, TanEntPick2.PickedPoint, 8)
						DotNetSupp.GenSystem.DoEvents()

						' Get curve Ends and mid points near
						CtlPea = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, TanEntPick1.PickedPoint, "_nea", True)
						CtlPed = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, TanEntPick2.PickedPoint, "_nea", True)

						' Get offsets to sides.
						Dim CtlPmd As Point3d
						Dim CtlPb1 As Point3d
						Dim CtlPb2 As Point3d
						Dim CtlPb3 As Point3d
						Dim CtlPpp As Point3d
						Dim CtlPao As Point3d

						CtlPmd = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, CtlPea, "_mid", True)
						CtlPb1 = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, CtlPea, "_end", True)
						' Each segment's span runs from the end nearest the pick to a point twice
						' as far along the direction to its midpoint. For a line that point is the
						' opposite end, so Pb1–Pb2 and Pb3–Pb4 cover the two segments.
						CtlPb2 = ExtMath.PntPolar(CtlPb1, ExtMath.Azimuth(CtlPb1, CtlPmd), ExtMath.Distance(CtlPb1, CtlPmd, False) * 2, Double.MinValue)

						CtlPmd = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, CtlPed, "_mid", True)
						CtlPb3 = SupExtEditor.GetOsnap(SupExtEditor.ActEdt, CtlPed, "_end", True)
						Dim CtlPb4 = ExtMath.PntPolar(CtlPb3, ExtMath.Azimuth(CtlPb3, CtlPmd), ExtMath.Distance(CtlPb3, CtlPmd, False) * 2, Double.MinValue)

						' Get intersection.
						Dim IO1 As Integer
						' Intersects the two segment lines into CtlPpp; a return of 0 is treated
						' as the parallel case.
						IO1 = ExtMath.PntIntDirDir(CtlPb1, CtlPb2, CtlPb3, CtlPb4, CtlPpp)

						If IO1 = 0 Then
							' Is Parallel select mid points and calculate center.
							' Points are close to caracole box. Sort points.
							If Math.Abs(ExtMath.Azimuth(CtlPb1, CtlPb2) - ExtMath.Azimuth(CtlPb3, CtlPb4)) > 1 Then
								DotNetSupp.GenSystem.SwapWith(CtlPb3, CtlPb4)
							End If

							' Get Intersection.
							CtlPpp = SupExtPoint3d.HalfWayTo(CtlPb2, CtlPb4)

							' Calculate center.
							CtlPao = SupExtPoint3d.HalfWayTo(CtlPb1, CtlPb3)

						Else
							' Points are in a circle at angle.

							' Points are close to caracole box. Sort points.
							If Math.Abs(ExtMath.Azimuth(CtlPb1, CtlPb2) - ExtMath.Azimuth(CtlPb1, CtlPpp)) > 1 Then
								' Each pair is ordered so that its first point looks toward the
								' corner CtlPpp. A difference over 1° between the pair's azimuth
								' and the azimuth to the corner means it was backwards.
								DotNetSupp.GenSystem.SwapWith(CtlPb1, CtlPb2)
							End If

							' Points are close to caracole box. Sort points.
							If Math.Abs(ExtMath.Azimuth(CtlPb3, CtlPb4) - ExtMath.Azimuth(CtlPb3, CtlPpp)) > 1 Then
								DotNetSupp.GenSystem.SwapWith(CtlPb3, CtlPb4)
							End If

							' Angle at the corner between the two segment lines, used to place the
							' start center on the bisector.
							Dim DeltaDegrees As Double = ExtMath.AngleInt(CtlPpp, CtlPb1, CtlPb3)

							' Change direction if clockwise.
							Dim PolList As Generic.List(Of Point3d)
							PolList = New Generic.List(Of Point3d)({CtlPpp, CtlPb1, CtlPb3})
							' When the corner, Pb1 and Pb3 are not clockwise, both segments and
							' their snapped points are exchanged. The rest of the construction
							' then always sees the same winding.
							If Not SupExtPoint3d.Clockwise(PolList) Then
								DotNetSupp.GenSystem.SwapWith(CtlPb1, CtlPb3)
								DotNetSupp.GenSystem.SwapWith(CtlPb2, CtlPb4)
								DotNetSupp.GenSystem.SwapWith(CtlPea, CtlPed)
							End If

							' Calculate center.
							CtlPao = ExtMath.PntPolar(CtlPpp, ExtMath.Azimuth(CtlPpp, CtlPb1) + DeltaDegrees / 2, ExtMath.Distance(CtlPpp, CtlPnt, False) / 6, Double.MinValue)
						End If

						' Get radius points.
						CtlPmd = ExtMath.PntPolar(CtlPao, ExtMath.Azimuth(CtlPpp, CtlPb3) - 90, 4.99, Double.MinValue)
						Dim CtlPbr As Point3d
						ExtMath.PntIntDirDir(CtlPb3, CtlPpp, CtlPao, CtlPmd, CtlPbr)

						' Get perpendicular side of radiuspoint line.
						Dim CtlPrd5 As Point3d
						Dim CtlPrd6 As Point3d
						' Intersects the line from the corner through the pass point with the
						' start circle. Exactly two crossings (IO1 = 2) give the two scaling
						' solutions; any other count only prints a message.
						IO1 = ExtMath.PntIntDirDis(CtlPpp, CtlPnt, CtlPao, ExtMath.Distance(CtlPao, CtlPbr, False), CtlPrd5, CtlPrd6)

						If IO1 = 2 Then

							' First possible solution.
							CtlPmd = ExtMath.PntPolar(CtlPnt, ExtMath.Azimuth(CtlPrd5, CtlPao), 4.99, Double.MinValue)
							Dim CtlPrd1 As Point3d
							ExtMath.PntIntDirDir(CtlPnt, CtlPmd, CtlPpp, CtlPao, CtlPrd1)
							CtlPmd = ExtMath.PntPolar(CtlPrd1, ExtMath.Azimuth(CtlPao, CtlPbr), 4.99, Double.MinValue)
							Dim CtlPrd2 As Point3d
							' The perpendicular from the scaled center meets the second segment's
							' line at the tangent point CtlPrd2, and the distance between them is
							' the radius.
							ExtMath.PntIntDirDir(CtlPrd1, CtlPmd, CtlPb3, CtlPb4, CtlPrd2)
							Dim CtlPrd3 As Point3d
							' The third point lies one radius from the center. It is turned from
							' the center-to-corner direction by the angle at the center between
							' the tangent point and the corner, giving the tangent point on the
							' other segment.
							CtlPrd3 = ExtMath.PntPolar(CtlPrd1, ExtMath.Azimuth(CtlPao, CtlPpp) + ExtMath.AngleInt(CtlPrd1, CtlPrd2, CtlPpp), ExtMath.Distance(CtlPrd1, CtlPrd2, False), Double.MinValue)

							' Second possible solution.
							CtlPmd = ExtMath.PntPolar(CtlPnt, ExtMath.Azimuth(CtlPrd6, CtlPao), 4.99, Double.MinValue)
							Dim CtlPrd4 As Point3d
							ExtMath.PntIntDirDir(CtlPnt, CtlPmd, CtlPpp, CtlPao, CtlPrd4)
							CtlPmd = ExtMath.PntPolar(CtlPrd4, ExtMath.Azimuth(CtlPao, CtlPbr), 4.99, Double.MinValue)
							Dim CtlPrd5a As Point3d
							ExtMath.PntIntDirDir(CtlPrd4, CtlPmd, CtlPb3, CtlPb4, CtlPrd5a)
							Dim CtlPrd6a As Point3d
							CtlPrd6a = ExtMath.PntPolar(CtlPrd4, ExtMath.Azimuth(CtlPao, CtlPpp) + ExtMath.AngleInt(CtlPrd4, CtlPrd5a, CtlPpp), ExtMath.Distance(CtlPrd4, CtlPrd5a, False), Double.MinValue)

							' Get solution naerest to the initial point.
							' Find Closest Solution
							Dim CuvPnt1, CuvPnt2, CuvPnt3 As Point3d
							Dim LnoRds As Double = 0
							' The solution whose tangent point lies nearer the snapped point on
							' the first segment is kept. Its center, end points and radius feed
							' the Arc below.
							If ExtMath.Distance(CtlPea, CtlPrd3, False) < ExtMath.Distance(CtlPea, CtlPrd6a, False) Then
								CuvPnt1 = CtlPrd1
								CuvPnt2 = CtlPrd2
								CuvPnt3 = CtlPrd3
								LnoRds = ExtMath.Distance(CtlPrd1, CtlPrd2, False)
							Else
								CuvPnt1 = CtlPrd4
								CuvPnt2 = CtlPrd6a
								CuvPnt3 = CtlPrd5a
								LnoRds = ExtMath.Distance(CtlPrd4, CtlPrd5a, False)
							End If

							Using CtlArc As New Arc
								' Arc
								CtlArc.SetDatabaseDefaults()
								CtlArc.Center = CuvPnt1
								' Start and end angles are taken straight from the center toward
								' the two chosen tangent points, with no clockwise test. Note that
								' the second solution is filled in as CtlPrd6a then CtlPrd5a.
								CtlArc.StartAngle = ExtMath.AngleMath(CuvPnt1, CuvPnt2)
								CtlArc.EndAngle = ExtMath.AngleMath(CuvPnt1, CuvPnt3)
								CtlArc.Radius = LnoRds

								' Add arc to drawing.
								BTR.AppendEntity(CtlArc)
								PolTrans.AddNewlyCreatedDBObject(CtlArc, True)
							End Using


						Else
							SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Insufficient Circle Intersections!", True)
						End If
					End If
				End If
			End If
			PolTrans.Commit()

		End Using

		SupExtEditor.DrawClear(SupExtEditor.ActEdt)

	End Sub

#End Region ' PNT-TAN-TAN Command

#Region " RAD-DIR-DIR Command "

	''' <summary>
	''' Draws an arc from a start point, a radius and two directions. The first direction goes from
	''' the start point to the center, and the second goes from the center to the arc's end point.
	''' </summary>
	Public Sub RadDirDir()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

		' Pick Beginning Point
		Dim CtlPntLoc1 As Point3d
		Dim CtlPntLoc2 As Point3d
		Dim CtlPntLoc3 As Point3d

		Using PolTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
			Dim BTR As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
			Dim CtlPick As Points.PickPoint = Points.SelectPoint("DS> Beginning Point:")

			If CtlPick.ValPik Then
				CtlPntLoc1 = CtlPick.PntLoc
				SupExtEditor.DrawDot(SupExtEditor.ActEdt, CtlPntLoc1, 8)

				' Collect radius
				Dim RadDisOpt As New PromptDistanceOptions(vbCrLf & "DS> Radius Distance:")
				RadDisOpt.UseBasePoint = True
				RadDisOpt.BasePoint = CtlPntLoc1
				Dim RadDis As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(RadDisOpt)
				' Test if we got a valid radius
				If RadDis.Status = PromptStatus.OK Then

					' Get 1st Direction
					Dim DirAngOpt1 As New PromptAngleOptions(vbCrLf & "DS> Direction In to Radius Point:")
					DirAngOpt1.UseBasePoint = True
					DirAngOpt1.BasePoint = CtlPntLoc1
					Dim DirAng1 As PromptDoubleResult = SupExtEditor.ActEdt.GetAngle(DirAngOpt1)
					If DirAng1.Status = PromptStatus.OK Then
						' The center is one radius from the start point along the first angle.
						' Math2Azimuth converts the editor's angle into the azimuth PntPolar
						' takes.
						CtlPntLoc2 = ExtMath.PntPolar(CtlPntLoc1, DotNetSupp.GenMath.Math2Azimuth(DirAng1.Value), RadDis.Value, Double.MinValue)
						SupExtEditor.DrawDot(SupExtEditor.ActEdt, CtlPntLoc2, 8)
						SupExtEditor.DrawLine(SupExtEditor.ActEdt, CtlPntLoc1, CtlPntLoc2, 4)

						' Get 2nd Direction
						Dim DirAngOpt2 As New PromptAngleOptions(vbCrLf & "DS> Direction Out to End Point:")
						DirAngOpt2.UseBasePoint = True
						DirAngOpt2.BasePoint = CtlPntLoc2
						Dim DirAng2 As PromptDoubleResult = SupExtEditor.ActEdt.GetAngle(DirAngOpt2)
						If DirAng2.Status = PromptStatus.OK Then
							' The end point is one radius from the center, so start and end both
							' lie on the circle the Arc is built on.
							CtlPntLoc3 = ExtMath.PntPolar(CtlPntLoc2, DotNetSupp.GenMath.Math2Azimuth(DirAng2.Value), RadDis.Value, Double.MinValue)

							' Draw the arc
							Using CirArc3D As New Arc
								' Arc
								CirArc3D.SetDatabaseDefaults()
								CirArc3D.Center = CtlPntLoc2
								' Draw clockwise.
								Dim PolLst As Generic.List(Of Point3d)
								PolLst = New Generic.List(Of Point3d)({CtlPntLoc1, CtlPntLoc3, CtlPntLoc2})
								' The winding of start, end and center picks the angle order, so
								' the Arc sweeps counterclockwise from the correct end.
								If Not SupExtPoint3d.Clockwise(PolLst) Then
									CirArc3D.StartAngle = ExtMath.AngleMath(CtlPntLoc2, CtlPntLoc1)
									CirArc3D.EndAngle = ExtMath.AngleMath(CtlPntLoc2, CtlPntLoc3)
								Else
									CirArc3D.StartAngle = ExtMath.AngleMath(CtlPntLoc2, CtlPntLoc3)
									CirArc3D.EndAngle = ExtMath.AngleMath(CtlPntLoc2, CtlPntLoc1)
								End If
								CirArc3D.Radius = RadDis.Value
								BTR.AppendEntity(CirArc3D)
								PolTrans.AddNewlyCreatedDBObject(CirArc3D, True)
							End Using

						End If
					End If
				End If
			End If
			PolTrans.Commit()

		End Using

		SupExtEditor.DrawClear(SupExtEditor.ActEdt)

	End Sub

#End Region ' RAD-DIR-DIR Command

#Region " RAD-PNT-PNT Command "

	''' <summary>
	''' Draws an arc of given radius between two picked end points. ExtCurveX solves the curve from
	''' the chord and radius, and the Arc is built from its center and azimuths.
	''' </summary>
	Public Sub RadPntPnt()

		SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

		Dim CtlPntLoc1 As Point3d
		Dim CtlPntLoc2 As Point3d

		Using PolTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
			Dim BTR As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

			' Seen from the center, a counterclockwise sweep goes from the rightmost end to the
			' leftmost. That pick order is why the arc needs no clockwise test below.
			SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Looking at the curve from the radius point ...", True)
			' Pick 1st Point
			Dim CtlPick As Points.PickPoint = Points.SelectPoint("DS> Leftmost EndPoint:", CtlPntLoc1)
			If CtlPick.ValPik Then
				CtlPntLoc1 = CtlPick.PntLoc
				SupExtEditor.DrawDot(SupExtEditor.ActEdt, CtlPntLoc1, 8)

				' Pick 2ndPoint
				CtlPick = Points.SelectPoint("DS> Rightmost EndPoint:", New Point3d)
				If CtlPick.ValPik Then
					CtlPntLoc2 = CtlPick.PntLoc

					SupExtEditor.DrawDot(SupExtEditor.ActEdt, CtlPntLoc2, 8)

					Dim RadDisOpt As New PromptDistanceOptions(vbCrLf & "DS> Radius Distance:")
					Dim RadDis As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(RadDisOpt)
					If RadDis.Status = PromptStatus.OK Then

						' The chord length between the two picks is what the "CR" solve uses
						' together with the radius.
						Dim AstVal As Double = ExtMath.Distance(CtlPntLoc2, CtlPntLoc1, False)
						Using PlnArc As New ExtCurveX("CR", AstVal, RadDis.Value)
							If PlnArc.CrvSol Then
								' The rightmost pick is set as the curve's begin and the leftmost
								' as its end. SolvePoints then places the center and azimuths for
								' those ends, matching the Arc's counterclockwise start and end.
								PlnArc.BegPnt = CtlPntLoc2
								PlnArc.EndPnt = CtlPntLoc1
								PlnArc.SolvePoints()

								Using CirArc As New Arc

									' Get Plane Curve Center.
									CirArc.SetDatabaseDefaults()

									CirArc.Center = PlnArc.CenPnt
									CirArc.StartAngle = DotNetSupp.GenMath.Azimuth2Math(PlnArc.BegAzi)
									CirArc.EndAngle = DotNetSupp.GenMath.Azimuth2Math(PlnArc.EndAzi)
									CirArc.Radius = RadDis.Value

									' Draw the accepted arc
									BTR.AppendEntity(CirArc)
									PolTrans.AddNewlyCreatedDBObject(CirArc, True)
								End Using

							End If
						End Using
					End If
				End If
			End If
			PolTrans.Commit()

		End Using

		SupExtEditor.DrawClear(SupExtEditor.ActEdt)

	End Sub

#End Region ' RAD-PNT-PNT Command

End Module
