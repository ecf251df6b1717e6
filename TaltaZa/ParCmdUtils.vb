' Provides four interactive editor routines for parcel work: breaking up selected linework,
' turning hatches and polylines with their text labels into parcel records, keying in a deed
' traverse that is drawn and saved as a script file, and building a setback envelope inside a
' parcel. Each routine clears the command help, prompts through the active editor, and writes to
' model space of the active database inside its own transactions. Progress and results are echoed
' to the command line. GenSystem.DoEvents calls let messages and the status bar repaint during
' long loops. The only state kept between runs is the three setback distances, which are read from
' and written back to the registry under the ParSetBak key.
#If DCADCore = "BCAD" Then
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports DotNetSupp
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Teigha.Colors
#End If

Module ParCmdUtils
    ''' <summary>
    ''' Breaks up every selected line, arc and lightweight polyline through SupExtEntity.BreakupAll,
    ''' then leaves the resulting objects selected so a following command can act on them directly.
    ''' Nothing happens if the selection is cancelled or finds no matching types.
    ''' </summary>
    Public Sub BreakAll()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        ' The start code accepts a comma-separated list of DXF names, so one TypedValue admits all
        ' three entity types.
        Dim filCur As New SelectionFilter((New List(Of TypedValue) From {
            New TypedValue(DxfCode.Start, "LINE,ARC,LWPOLYLINE")}).ToArray())
        Dim prdRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(filCur)
        If prdRes.Status = PromptStatus.OK Then
            ' Start time for the elapsed-seconds figure that is echoed after the break, formatted
            ' to four decimals.
            Dim datStr As Date = Now
            Dim idsOld As _
                New List(Of ObjectId)(prdRes.Value.GetObjectIds)
            ' The count reported is the size of the returned list, which is the objects left after
            ' the break, not the number selected.
            Dim idsNew As List(Of ObjectId) = SupExtEntity.BreakupAll(idsOld, False)
            SupExtEditor.EchoString(
                SupExtEditor.ActEdt(), "DS> Total of (" & idsNew.Count & ") Objects Remain ... " &
                Now.Subtract(datStr).TotalSeconds.ToString("0.0000 Seconds"), True)
            ' DoEvents lets the echoed message reach the screen before the new selection is set.
            GenSystem.DoEvents()
            SupExtEditor.SetSelection(SupExtEditor.ActEdt(), idsNew)
        End If
    End Sub

    ''' <summary>
    ''' Turns the selection into parcels in two passes. The first pass replaces each hatch with its
    ''' boundary polyline. The second pass walks every selected id; for each lightweight polyline it
    ''' finds a label lying inside it, names the parcel from that label and registers it through
    ''' Parcels.AddPolyline. Polylines that fail are marked red, highlighted, brought to the front
    ''' and listed by id.
    ''' </summary>
    Public Sub Convert()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Hatches, Polylines, and Mtext/Text ...")

        Dim filCur As New SelectionFilter((New List(Of TypedValue) From {
            New TypedValue(DxfCode.Start, "HATCH,MTEXT,LWPOLYLINE,TEXT")}).ToArray())
        Dim prdRes As PromptSelectionResult = SupExtEditor.ActEdt().GetSelection(filCur)
        If prdRes.Status = PromptStatus.OK Then
            Dim datStr As Date = Now
            Dim idsHat As New List(Of ObjectId)
            Dim idsObj As New List(Of ObjectId)
            ' idsSel is the working list for both passes. Hatch boundaries are appended to it, so
            ' the second pass sees them as ordinary polylines, while the hatches themselves are
            ' skipped there by the DXF name test.
            Dim idsSel As List(Of ObjectId) =
                New List(Of ObjectId)(prdRes.Value.GetObjectIds())

            'Pre-Process Hatches Into Polyline Boundaries
            Dim dbsCur As Database = Application.DocumentManager.MdiActiveDocument.Database
            SupExtEditor.EchoString(SupExtEditor.ActEdt(),
                "DS> PreProcessing Selected Objects ... ", False)
            GenSystem.DoEvents()
            Using traHtc As Transaction = dbsCur.TransactionManager.StartTransaction
                For Each idnCur As ObjectId In idsSel
                    Dim entCur As Object = traHtc.GetObject(idnCur, OpenMode.ForRead)
                    If TypeOf (entCur) Is Hatch Then
                        Dim hatCur As Hatch = CType(entCur, Hatch)
                        ' A hatch is kept only when it yields exactly one boundary, since one
                        ' parcel needs one closed outline. Boundaries from hatches that give any
                        ' other count are erased again, so no stray polylines stay behind.
                        Dim idsCur As List(Of ObjectId) = SupExtHatch.CreateBoundaries(hatCur)
                        If idsCur.Count = 1 Then
                            idsHat.Add(idsCur(0))
                        Else
                            SupExtDatabase.ObjectErase(dbsCur, idsCur)
                        End If
                    End If
                Next
                ' Committing here makes the new boundaries and the erasures final before the
                ' conversion pass starts its own transaction.
                traHtc.Commit()
            End Using
            For Each idnCur As ObjectId In idsHat
                idsSel.Add(idnCur)
            Next
            SupExtEditor.EchoString(SupExtEditor.ActEdt(),
                "DS> PreProcessing Selected Objects ... " &
                Now.Subtract(datStr).TotalSeconds.ToString("0.0000 Seconds"), True)
            GenSystem.DoEvents()

            'Process All Polylines Into Parcel Objects
            Using traCur As Transaction = dbsCur.TransactionManager.StartTransaction
                Dim btrMfc As BlockTableRecord =
                SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                ' Names of existing parcels, used to keep names unique; each new parcel's name is
                ' added after a success.
                Dim larDat As List(Of String) = Parcels.List()

                'Update Progress
                Dim larLab As List(Of SupExtEditor.PntLabType) =
                    SupExtEditor.VisibleLabels(idsSel)
                SupExtEditor.SetStatus(SupExtEditor.ActEdt(), "0% Complete")
                GenSystem.DoEvents()

                datStr = Now
                SupExtEditor.EchoString(SupExtEditor.ActEdt(),
                    "DS> Converting Polyline Objects ... ", False)
                GenSystem.DoEvents()

                ' intCnt counts every id in idsSel, polyline or not, so the percentage reaches 100
                ' at the end of the loop. intLst holds the last percentage shown.
                Dim intCnt As Integer
                Dim intPct As Integer
                Dim intLst As Integer
                For Each idnCur As ObjectId In idsSel
                    ' ObjectClass.DxfName reads the type from the id without opening the object,
                    ' so hatches, text and mtext only advance the progress count.
                    If idnCur.ObjectClass.DxfName = "LWPOLYLINE" Then
                        ' GetObject on an ObjectId works through the top transaction, here traCur.
                        Dim pllCur As Polyline = idnCur.GetObject(OpenMode.ForRead)
                        Dim lstPnt As List(Of Point3d) = SupExtCurve.Points(pllCur, New PointParms())
                        ' Fallback name when no label lies inside: the ObjectId's text with its
                        ' parentheses stripped, leaving only the digits of the id.
                        Dim strCur As String = idnCur.ToString().Replace("(", "").Replace(")", "")
                        Dim labCur As New SupExtEditor.PntLabType
                        ' Labels are matched first-come. The first label point that PntInPoly
                        ' finds inside this polyline's vertices and extents wins. The match is
                        ' then removed from the pool, so the same label cannot also name a second,
                        ' for example enclosing, parcel.
                        For Each pnlCur As SupExtEditor.PntLabType In larLab
                            If ExtMath.PntInPoly(pnlCur.PntLoc, pllCur.GeometricExtents, lstPnt, False) Then
                                labCur = pnlCur
                                Exit For
                            End If
                        Next
                        ' The test relies on a fresh PntLabType having no label string, so LabStr
                        ' stays Nothing when no label point lay inside.
                        If labCur.LabStr IsNot Nothing Then
                            larLab.Remove(labCur)
                            strCur = labCur.LabStr
                            ' Characters < > / \ : ; = | , * ? ` and spaces are stripped before
                            ' the text becomes the name; for example "LOT 12/A" becomes "LOT12A".
                            strCur = GenStrings.RemoveChars(strCur, "<>/\:;=|,*?` ")
                            If larDat.Contains(strCur) = True Then
                                ' A name already in the parcel list is replaced by an upper-case
                                ' GUID, so the new parcel does not take an existing name.
                                strCur = Guid.NewGuid().ToString().ToUpper
                            End If
                        End If

                        Dim strGrp As String = ""
                        ' IIf with the constant False yields the empty string, so the name passed
                        ' on carries no prefix.
                        Dim strTab As String = IIf(False, "Common|", "")
                        Dim idnTmp As ObjectId = Parcels.AddPolyline(strTab & strCur, pllCur.ObjectId, strGrp)
                        ' An invalid id means no parcel was made, and the polyline falls to the
                        ' failure branch instead.
                        If idnTmp.IsValid = True Then
                            larDat.Add(strCur)
                            ' Tables are listed from the new parcel object, but their values are
                            ' read from the source polyline. Only non-empty dictionaries are
                            ' passed to SetExtended.
                            For Each strTbl As String In EntityData.TableList(idnTmp)
                                Dim dicDat As Dictionary(Of String, String) =
                                    EntityData.GetDataDict(idnCur, strTbl)
                                If dicDat.Count > 0 Then
                                    Parcels.SetExtended(strTab & strCur, dicDat, Nothing)
                                End If
                            Next
                            ' Ties the matched label object to the parcel by name; when no label
                            ' matched, labCur is still the fresh structure.
                            Parcels.ObjectAdd(strCur, labCur.LabOid)
                        Else
                            ' The polyline was opened for read, so it is upgraded before its
                            ' colour is changed; colour index 1 is red.
                            If Not pllCur.IsWriteEnabled Then pllCur.UpgradeOpen()
                            pllCur.ColorIndex = 1
                            pllCur.Highlight()
                            idsObj.Add(idnCur)
                        End If
                    End If

                    intCnt += 1
                    ' Example: with 250 ids, after the third one 3 / 250 * 100 = 1.2 rounds to 1.
                    ' The status therefore repaints only when the whole percentage changes, about
                    ' once every two or three ids.
                    intPct = CInt((intCnt / idsSel.Count) * 100)
                    If intPct <> intLst Then
                        SupExtEditor.SetStatus(SupExtEditor.ActEdt(), intPct & "% Complete")
                        GenSystem.DoEvents()
                        intLst = intPct
                        GenSystem.DoEvents()
                    End If
                Next
                SupExtEditor.EchoString(SupExtEditor.ActEdt(),
                    "DS> Converting Polyline Objects ... " &
                    Now.Subtract(datStr).TotalSeconds.ToString("0.0000 Seconds"), True)
                GenSystem.DoEvents()

                'Update Progress
                SupExtEditor.SetStatus(SupExtEditor.ActEdt(), "")
                GenSystem.DoEvents()

                ' Failed polylines are moved to the top of the draw order in model space so their
                ' red outline is not hidden under other objects. Each one is then reported by id.
                If idsObj.Count > 0 Then
                    SupExtBlockRec.MoveToTop(btrMfc, idsObj)
                    For Each idnCur As ObjectId In idsObj
                        SupExtEditor.EchoString(SupExtEditor.ActEdt(),
                            "DS> ObjectId " & CStr(SupExtObjectId.AsString(idnCur)) & " Failed To Produce Parcel !!!", True)
                    Next
                End If
                ' The commit keeps the colour and draw-order changes made in this transaction.
                traCur.Commit()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Lets the user key in a deed traverse call by call: a start point, then bearings or azimuths
    ''' with distances for straight legs, and two-parameter curves, each drawn at once in model
    ''' space. The calls are collected as text in larDat and written to a script named after the
    ''' parcel in the drawing's folder, or to a file the user chooses. Undo removes the last
    ''' segment. End reports the closure back to the start point and saves the file unless it is in
    ''' use.
    ''' </summary>
    Public Sub DeedEntry()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        'Initialize
        Dim dubTot As Double
        Dim dubDis As Double
        ' larTur holds, per segment, how many larDat entries that segment wrote: 2 for a line and
        ' 5 for a curve. larPts holds the start point plus one end point per segment, so it always
        ' has one more entry than larCrv. All three lists must stay in step.
        Dim larTur As New List(Of Integer)
        Dim larPts As New List(Of Point3d)
        Dim larCrv As New List(Of ObjectId)
        ' The script text starts with the marker "ParDedInp", followed by the parcel name and the
        ' start point as "X,Y".
        Dim larDat As New List(Of String)({"ParDedInp"})

        'Set Parcel Name, Start Point
        Dim strNam As String = GenDateTime.DateTimeKey(Nothing)
        Dim strScr As String = SupExtEditor.DwgPath(SupExtEditor.ActEdt) & strNam & ".scr"
        '	Parcel Name
        Dim pdoStr As New PromptStringOptions(vbCrLf & "DS> Parcel Name: ") With {.DefaultValue = strNam}
        Dim pkwStr As PromptResult = SupExtEditor.ActEdt.GetString(pdoStr)
        If pkwStr.Status = PromptStatus.OK Then
            strNam = pkwStr.StringResult
        End If
        strScr = SupExtEditor.DwgPath(SupExtEditor.ActEdt) & strNam & ".scr"
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Default Script [" & strScr & "]", True)
        larDat.Add(strNam)
        '	Starting Point
        Dim pdoPnt As New PromptPointOptions(vbCrLf & "DS> Starting Point: ")
        Dim pkwPnt As PromptPointResult = SupExtEditor.ActEdt.GetPoint(pdoPnt)
        ' Without a start point nothing is drawn or saved, and only the temporary graphics are
        ' cleared.
        If pkwPnt.Status = PromptStatus.OK Then
            Dim vxeStr As Point3d = pkwPnt.Value
            larPts.Add(vxeStr)
            Dim bolTmp As Boolean = False
            ' The temporary dot marks the current end point, where the next call will start.
            ' DrawClear removes these marks before real geometry is drawn.
            SupExtEditor.DrawDot(SupExtEditor.ActEdt, larPts(larPts.Count - 1), 8)
            SupExtEditor.ActEdt.UpDateScreen()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Output File [" & strScr & "]", True)
            larDat.Add(vxeStr.X.ToString & "," & vxeStr.Y.ToString)

            ' Each pass reads one call. The loop ends on End, on an empty or cancelled keyword
            ' prompt, or when the distance prompt is not answered.
            While bolTmp = False

                'Initialize
                Dim strLin As String = ""
                Dim strTxt As String = IIf(MapDefault.GenUseAzi, "DS> Azimuth (DDD.MMSS)", "DS> Bearing (QDD.MMSS)")
                Dim pdoKey As New PromptKeywordOptions(vbCrLf & strTxt)
                ' AllowArbitraryInput lets a typed bearing or azimuth come back as StringResult
                ' with status OK alongside the keywords. AllowNone turns a bare Enter into status
                ' None, which ends the loop.
                pdoKey.AllowNone = True
                pdoKey.AllowArbitraryInput = True
                pdoKey.Keywords.Add("Curve")
                ' End is offered only after at least two segments, when larPts holds the start and
                ' two end points, so a closure is never computed on a single leg.
                If larPts.Count > 2 Then
                    pdoKey.Keywords.Add("End")
                End If
                pdoKey.Keywords.Add("File")
                pdoKey.Keywords.Add("Save")
                pdoKey.Keywords.Add("Undo")
                Dim pkwKey As PromptResult = SupExtEditor.ActEdt.GetKeywords(pdoKey)

                If pkwKey.Status = PromptStatus.OK Then
                    strLin = pkwKey.StringResult
                    Select Case strLin
                        Case "Curve"
                            ' A curve is built from the last two traverse points, so at least one
                            ' segment must exist first.
                            If larTur.Count > 0 Then

                                Dim pdoTur As New PromptKeywordOptions(vbCrLf & "DS> Turning")
                                pdoTur.Keywords.Add("Left")
                                pdoTur.Keywords.Add("Right")
                                Dim pkwTur As PromptResult = SupExtEditor.ActEdt.GetKeywords(pdoTur)
                                ' The turn direction is accepted under either OK or Keyword
                                ' status.
                                If (pkwTur.Status = PromptStatus.OK) Or (pkwTur.Status = PromptStatus.Keyword) Then
                                    Dim strTur As String = pkwTur.StringResult
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt, vbCrLf & "DS> Bulge, Chord, Delta, Length, Radius, Tangent", True)

                                    '	Method
                                    Dim pdoMth As New PromptKeywordOptions(vbCrLf & "DS> Method")
                                    ' Each two-letter code names the pair of parameters entered
                                    ' next, drawn from bulge, chord, delta, length, radius and
                                    ' tangent. For example, CR takes chord then radius and is the
                                    ' default.
                                    Dim larMth As New List(Of String)({"BC", "CD", "CR", "DL", "DR", "DT", "LR", "RT"})
                                    For Each strMth As String In larMth
                                        pdoMth.Keywords.Add(strMth)
                                    Next
                                    pdoMth.Keywords.Default = "CR"
                                    Dim pkwMth As PromptResult = SupExtEditor.ActEdt.GetKeywords(pdoMth)

                                    If pkwMth.Status = PromptStatus.OK Then
                                        Dim pdoOn1 As New PromptDoubleOptions(vbCrLf & "DS> Parameter One:")
                                        Dim prdOn1 As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(pdoOn1)
                                        If prdOn1.Status = PromptStatus.OK Then
                                            Dim pdoOn2 As New PromptDoubleOptions(vbCrLf & "DS> Parameter Two:")
                                            Dim prdOn2 As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(pdoOn2)
                                            If prdOn2.Status = PromptStatus.OK Then
                                                Dim strMth As String = pkwMth.StringResult
                                                Dim dubOn1 As Double = prdOn1.Value
                                                Dim dubOn2 As Double = prdOn2.Value
                                                Dim vxeBeg As Point3d = larPts(larPts.Count - 1)
                                                Dim vxeMid As Point3d = larPts(larPts.Count - 2)
                                                Dim carArc As New CircularArc3d()
                                                ' A delta is typed as DDD.MMSS and converted to
                                                ' decimal degrees before use, so 45.3015 means 45
                                                ' degrees 30 minutes 15 seconds. The delta is the
                                                ' second parameter for CD and the first for DL, DR
                                                ' and DT.
                                                Select Case strMth
                                                    Case "BC"
                                                        carArc = CircularArcBy.BulgeChord(vxeBeg, vxeMid,
                                                                                          dubOn1, dubOn2, ExtCircularArc.TurnFromString(strTur))
                                                    Case "CD"
                                                        dubOn2 = GenConvert.Dms2DD(dubOn2.ToString)
                                                        carArc = CircularArcBy.ChordDelta(vxeBeg, vxeMid,
                                                                                          dubOn1, dubOn2, ExtCircularArc.TurnFromString(strTur))
                                                    Case "CR"
                                                        carArc = CircularArcBy.ChordRadius(vxeBeg, vxeMid,
                                                                                           dubOn1, dubOn2, ExtCircularArc.TurnFromString(strTur))
                                                    Case "DL"
                                                        dubOn1 = GenConvert.Dms2DD(dubOn1.ToString)
                                                        carArc = CircularArcBy.DeltaLength(vxeBeg, vxeMid,
                                                                                           dubOn1, dubOn2, ExtCircularArc.TurnFromString(strTur))
                                                    Case "DR"
                                                        dubOn1 = GenConvert.Dms2DD(dubOn1.ToString)
                                                        carArc = CircularArcBy.DeltaRadius(vxeBeg, vxeMid,
                                                                                           dubOn1, dubOn2, ExtCircularArc.TurnFromString(strTur))
                                                    Case "DT"
                                                        ' For DT, the radius comes from the tangent. For
                                                        ' example, a delta of 90 with a tangent of 100 gives
                                                        ' 100 / tan(90 * PI / 360) = 100 / tan(45°) = 100,
                                                        ' since PI / 360 both converts to radians and halves
                                                        ' the angle.
                                                        dubOn1 = GenConvert.Dms2DD(dubOn1.ToString)
                                                        ' The tangent gives the radius: R = T / tan(delta / 2).
                                                        carArc = CircularArcBy.DeltaRadius(vxeBeg, vxeMid,
                                                                                           dubOn1, dubOn2 / Math.Tan(dubOn1 * Math.PI / 360), ExtCircularArc.TurnFromString(strTur))
                                                    Case "LR"
                                                        carArc = CircularArcBy.LengthRadius(vxeBeg, vxeMid,
                                                                                            dubOn1, dubOn2, ExtCircularArc.TurnFromString(strTur))
                                                    Case "RT"
                                                        carArc = CircularArcBy.RadiusTangent(vxeBeg, vxeMid,
                                                                                             dubOn1, dubOn2, ExtCircularArc.TurnFromString(strTur))
                                                    Case Else
                                                        SupExtEditor.EchoString(SupExtEditor.ActEdt,
                                                            "DS> Curve Parameter Mismatch, Contact AlreMex !!!", True)
                                                End Select
                                                'Draw Curve
                                                SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                                                ' The arc is added and committed at once so its end
                                                ' point and length can be read back. The end point
                                                ' becomes the next traverse point and the length is
                                                ' added to the total.
                                                Using traCur As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                                    Dim btrMfc As BlockTableRecord =
                                                        SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                                                    Dim arcCur As Arc = SupExtBlockRec.AddArc(btrMfc, carArc)
                                                    larCrv.Add(arcCur.ObjectId)
                                                    larPts.Add(arcCur.EndPoint)
                                                    dubTot += arcCur.Length
                                                    arcCur.Dispose()
                                                    traCur.Commit()
                                                End Using
                                                SupExtEditor.DrawDot(SupExtEditor.ActEdt, SupExtPoint3d.Last(larPts), 8)
                                                SupExtEditor.ActEdt.UpDateScreen()
                                                ' Five entries: "C", the first letter of the turn,
                                                ' the method code and the two parameters, with any
                                                ' delta already in decimal degrees. This matches the
                                                ' 5 pushed on larTur.
                                                larDat.Add("C")
                                                larDat.Add(strTur.Substring(0, 1))
                                                larDat.Add(strMth)
                                                larDat.Add(dubOn1)
                                                larDat.Add(dubOn2)
                                                larTur.Add(5)
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> First segment cannot be a curve !!!", True)
                            End If
                        Case "End"
                            ' Closure is measured from the last traverse point back to the first;
                            ' the azimuth and length of that gap become the CloAzi and CloDis
                            ' figures.
                            larDat.Add("E")
                            Dim dubClo As Double = ExtMath.Azimuth(larPts(larPts.Count - 1), larPts(0))
                            Dim dubCls As Double = ExtMath.Distance(larPts(larPts.Count - 1), larPts(0), False)
                            ' Closure ratio is total traversed length over the misclosure. For
                            ' example, 1000.0 travelled with a 0.05 gap back to the start gives
                            ' 1/20000. A closure exact to rounding gives 0.
                            Dim intRat As Integer = If(dubTot / dubCls < Integer.MaxValue, CInt(dubTot / dubCls), 0)
                            Dim strClo As String = "CloAzi: " & GenFormat.FmtDmsAng(dubClo, 0) &
                                " CloDis: " & dubCls.ToString("n4")
                            Dim strDis As String = "TotDis: " & dubTot.ToString("n4") &
                                " CloRat: 1/" & intRat.ToString
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & strClo, True)
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & strDis, True)
                            ' The closure figures follow the "E" marker as lines starting with ";
                            ' ".
                            larDat.Add("; " & strClo)
                            larDat.Add("; " & strDis)
                            ' The file is written only when it is not in use; a locked file is
                            ' left unchanged and the lock is reported.
                            If GenSystem.FileInUse(strScr) = False Then
                                GenStrings.SaveFile(larDat, strScr)
                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Output file created/updated.", True)
                            Else
                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Output file locked, script running?", True)
                            End If
                            ' End finishes entry: the loop exits and the temporary graphics are
                            ' cleared.
                            bolTmp = True
                        Case "File"
                            ' With OverwritePrompt off, picking an existing file raises no
                            ' question. The choice only changes strScr and writes nothing yet.
                            Using svdDlg As New Windows.Forms.SaveFileDialog
                                svdDlg.Filter =
                                    "CAD Script Files (*.scr)|*.scr"
                                svdDlg.Title = "Specify Script File"
                                svdDlg.OverwritePrompt = False
                                svdDlg.FileName = strScr
                                If svdDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                                    strScr = svdDlg.FileName
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Output File [" & strScr & "]", True)
                                End If
                            End Using
                        Case "Save"
                            ' Save writes the calls so far, without closure lines and without the
                            ' in-use check that End makes.
                            GenStrings.SaveFile(larDat, strScr)
                        Case "Undo"
                            ' Undo with no segments does nothing.
                            If larCrv.Count > 0 Then
                                Dim intCnt As Integer = larCrv.Count
                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Removing Segment " & CStr(intCnt) & " ... ", False)
                                SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                                ' The segment leaves the drawing and the total length.
                                Using traCur As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                    ' The length is read from the curve itself, from start to end
                                    ' parameter, so lines and arcs are handled alike.
                                    Dim crvCur As Curve = larCrv(larCrv.Count - 1).GetObject(OpenMode.ForWrite)
                                    dubTot -= crvCur.GetDistanceAtParameter(crvCur.EndParam)
                                    crvCur.Erase()
                                    traCur.Commit()
                                End Using
                                larCrv.RemoveAt(larCrv.Count - 1)
                                ' Removes exactly the entries the last segment wrote. For example,
                                ' after the start, one line and one curve, larDat has 3 + 2 + 5 =
                                ' 10 entries, and undoing the curve cuts the last 5, leaving 5.
                                Dim intRem As Integer = larTur(larTur.Count - 1)
                                larDat.RemoveRange(larDat.Count - intRem, intRem)
                                larTur.RemoveAt(larTur.Count - 1)
                                ' The last point goes with its segment, and the dot is redrawn at
                                ' the new end point, where the next call will start.
                                larPts.RemoveAt(larPts.Count - 1)
                                SupExtEditor.DrawDot(SupExtEditor.ActEdt, larPts(larPts.Count - 1), 8)
                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Removing Segment " & CStr(intCnt) & " ... Done.", True)
                            End If
                        Case Else
                            ' Any other input is taken as the direction. It is read as an azimuth
                            ' in DDD.MMSS when MapDefault.GenUseAzi is set, and otherwise as a
                            ' quadrant bearing turned into an azimuth by BrgQua2Az. IIf evaluates
                            ' both conversions whichever one is used.
                            Dim dubAng As Double =
                                CType(IIf(MapDefault.GenUseAzi,
                                          GenConvert.Dms2DD(strLin), GenConvert.BrgQua2Az(strLin)), Double)
                            SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                            ' A pointer from the current end point along the entered direction
                            ' previews the leg while the distance is asked.
                            SupExtEditor.DrawPointer(SupExtEditor.ActEdt, larPts(larPts.Count - 1), dubAng, 8)
                            '	Distance
                            Dim strDis As String
                            Dim pdoDis As New PromptStringOptions(vbCrLf & "DS> Distance:")
                            Dim pkwDis As PromptResult = SupExtEditor.ActEdt.GetString(pdoDis)
                            If pkwDis.Status = PromptStatus.OK Then
                                strDis = pkwDis.StringResult.ToUpper
                                ' A numeric entry is used directly in drawing units; anything else
                                ' is read as a chain, link and rod call.
                                If IsNumeric(pkwDis.StringResult) = True Then
                                    dubDis = GenStrings.ToDouble(strDis)
                                Else
                                    Using traCur As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                        Dim projData As Project.PrjDatRec = Project.SystemDetails("")
                                        Dim intUnt As Integer = projData.UniVal
                                        Dim strTmp As String = ""
                                        Dim strOn1 As String = ""
                                        Dim strOn2 As String = ""
                                        Dim strOn3 As String = ""
                                        Dim strDif As String
                                        ' The scan gathers characters into strTmp and assigns them
                                        ' when a unit letter follows: text before C is chains,
                                        ' before L links, before R rods. For example "3C12L" gives
                                        ' 3 * 20.1168 + 12 * 0.201168 = 62.764416 before unit
                                        ' scaling. Text after the last letter has no unit and is
                                        ' dropped, and the upper-casing lets lower-case letters
                                        ' work too.
                                        For intInd As Integer = 1 To strDis.Length
                                            strDif = strDis.Substring(intInd - 1, 1)
                                            Select Case strDif
                                                Case "C"
                                                    strOn1 = strTmp
                                                    strTmp = ""
                                                Case "L"
                                                    strOn2 = strTmp
                                                    strTmp = ""
                                                Case "R"
                                                    strOn3 = strTmp
                                                    strTmp = ""
                                                Case Else
                                                    strTmp += strDif
                                            End Select
                                        Next
                                        ' Each present component, chains (20.1168 m), links
                                        ' (0.201168 m) and rods (5.0292 m), is scaled from meters
                                        ' to the project unit and added. Empty components add nothing.
                                        dubDis = 0.0
                                        If GenStrings.IsValid(strOn1) = True Then
                                            dubDis += GenStrings.ToDouble(strOn1) *
                                            20.1168 * SupExtUnits.UnitScale(6, intUnt)
                                        End If
                                        If GenStrings.IsValid(strOn2) = True Then
                                            dubDis += GenStrings.ToDouble(strOn2) *
                                            0.201168 * SupExtUnits.UnitScale(6, intUnt)
                                        End If
                                        If GenStrings.IsValid(strOn3) = True Then
                                            dubDis += GenStrings.ToDouble(strOn3) *
                                            5.0292 * SupExtUnits.UnitScale(6, intUnt)
                                        End If
                                        SupExtEditor.EchoString(SupExtEditor.ActEdt,
                                                         "DS> Converted Distance: " & dubDis.ToString("0.000"), True)
                                        traCur.Commit()
                                    End Using
                                End If

                                SupExtEditor.DrawClear(SupExtEditor.ActEdt)


                                ' The direction is stored as typed and the distance in drawing
                                ' units, so a chain call is saved already converted. These two
                                ' entries match the 2 pushed on larTur.
                                larDat.Add(strLin)
                                larDat.Add(dubDis.ToString)
                                larTur.Add(2)

                                Using traCur As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                    Dim btrMfc As BlockTableRecord =
                                        SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                                    Dim lneCur As New Line
                                    lneCur.SetDatabaseDefaults()
                                    lneCur.StartPoint = larPts(larPts.Count - 1)
                                    ' The end point lies dubDis along dubAng from the current end
                                    ' point and becomes the next traverse point.
                                    lneCur.EndPoint = ExtMath.PntPolar(larPts(larPts.Count - 1), dubAng, dubDis, Double.MinValue)
                                    btrMfc.AppendEntity(lneCur)
                                    traCur.AddNewlyCreatedDBObject(lneCur, True)
                                    larCrv.Add(lneCur.ObjectId)
                                    larPts.Add(lneCur.EndPoint)
                                    lneCur.Dispose()
                                    traCur.Commit()
                                End Using

                                SupExtEditor.DrawDot(SupExtEditor.ActEdt, larPts(larPts.Count - 1), 8)
                                dubTot += dubDis
                            Else
                                bolTmp = True
                            End If
                    End Select
                Else
                    bolTmp = True
                End If
            End While
        End If

        ' Temporary dots and pointers are cleared however the routine ends.
        SupExtEditor.DrawClear(SupExtEditor.ActEdt)
    End Sub

    ''' <summary>
    ''' Builds a setback envelope inside a parcel picked by its MText label. Four picked points
    ''' split the boundary into front, side, rear and side stretches, and each stretch is offset by
    ''' its setback distance. The offsets are trimmed at their corner intersections and joined into
    ''' one closed polyline. Instead of picking, the user can enter Front, Side or Rear to change a
    ''' distance, which is stored in the registry for later runs.
    ''' </summary>
    Public Sub SetbackOffsets()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")

        '	Setups
        Dim strKey As String = "ParSetBak"

        '   Get Parameters
        Dim dubFrt As Double = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", strKey, "FrtOfs", 15.0)
        ' Stored setbacks are read with defaults of 15 front, 5 side and 25 rear when no value has
        ' been saved.
        Dim dubSid As Double = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", strKey, "SidOfs", 5.0)
        Dim dubBak As Double = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", strKey, "BakOfs", 25.0)


        Dim bolOff As Boolean = False
        ' Each pass shows the current distances. A keyword changes one distance and loops, Cancel
        ' leaves, and a finished envelope ends the routine.
        While bolOff = False

            '   Display Current Values
            SupExtEditor.EchoString(SupExtEditor.ActEdt, String.Format("DS> Front:{0}, Side:{1}, Rear:{2}",
                                    dubFrt.ToString("0.0"), dubSid.ToString("0.0"), dubBak.ToString("0.0")), True)
            '   Select Parcel
            Dim pdoEnt As New PromptEntityOptions(vbLf & "DS> Select Parcel: ")
            pdoEnt.SetRejectMessage(vbLf & "DS> Selection Error !")
            pdoEnt.Keywords.Add("Front")
            pdoEnt.Keywords.Add("Side")
            pdoEnt.Keywords.Add("Rear")
            ' Only MText can be picked; the true flag also rejects classes derived from it.
            pdoEnt.AddAllowedClass(GetType(MText), True)
            Dim pkwEnt As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(pdoEnt)

            If (pkwEnt.Status = PromptStatus.OK) Then

                '   Hold OSnap
                Dim shtOsm As Short = CType(Application.GetSystemVariable("OSMODE"), Short)
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Osnap set to EndPoint ...", True)
                Application.SetSystemVariable("OSMODE", 1)

                '   Starting Point
                Dim pdoOn1 As New PromptPointOptions(vbCrLf & "DS> Front Begins: ")
                ' Each point prompt rubber-bands from the label's pick point.
                pdoOn1.UseBasePoint = True
                pdoOn1.BasePoint = pkwEnt.PickedPoint
                Dim pkwOn1 As PromptPointResult = SupExtEditor.ActEdt.GetPoint(pdoOn1)
                If pkwOn1.Status = PromptStatus.OK Then
                    Dim pdoOn2 As New PromptPointOptions(vbCrLf & "DS> Front Ends: ")
                    pdoOn2.UseBasePoint = True
                    pdoOn2.BasePoint = pkwEnt.PickedPoint
                    Dim pkwOn2 As PromptPointResult = SupExtEditor.ActEdt.GetPoint(pdoOn2)
                    If pkwOn2.Status = PromptStatus.OK Then
                        Dim pdoOn3 As New PromptPointOptions(vbCrLf & "DS> Rear Begins: ")
                        pdoOn3.UseBasePoint = True
                        pdoOn3.BasePoint = pkwEnt.PickedPoint
                        Dim pkwOn3 As PromptPointResult = SupExtEditor.ActEdt.GetPoint(pdoOn3)
                        If pkwOn3.Status = PromptStatus.OK Then
                            Dim pdoOn4 As New PromptPointOptions(vbCrLf & "DS> Rear Ends: ")
                            pdoOn4.UseBasePoint = True
                            pdoOn4.BasePoint = pkwEnt.PickedPoint
                            Dim pkwOn4 As PromptPointResult = SupExtEditor.ActEdt.GetPoint(pdoOn4)
                            If pkwOn4.Status = PromptStatus.OK Then
                                Dim parCur As Parcels.ParcelInfo = New Parcels.ParcelInfo
                                Using traCur As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                    Dim btrMfc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                                    Dim mtxCur As MText = CType(pkwEnt.ObjectId.GetObject(OpenMode.ForRead), MText)
                                    Dim lstGrp As List(Of String) = SupExtGroup.GroupOwners(mtxCur.ObjectId)
                                    If lstGrp.Count = 1 Then
                                        ' The parcel is found from the group that owns the label.
                                        ' When exactly one group owns it, that group's name after
                                        ' its first five characters is the parcel name passed to
                                        ' Parcels.GetData.
                                        parCur = Parcels.GetData(lstGrp(0).Substring(5), False)
                                    End If
                                    ' Making the boundary clockwise gives every stretch the same
                                    ' winding, so the positive setback distances passed to
                                    ' GetOffsetCurves move all four stretches to the same side of
                                    ' the boundary.
                                    If SupExtPolyline.Clockwise(parCur.PlnObj) = False Then
                                        SupExtPolyline.Reverse(parCur.PlnObj)
                                    End If
                                    Dim lstCrv As List(Of Curve) = New List(Of Curve)
                                    Dim lstVex As List(Of Vertex3d) = New List(Of Vertex3d)
                                    Dim lstSrc As List(Of Vertex3d) = GenFigures.GetData(parCur.PlnObj)
                                    ' The first point is repeated at the end, so the loop forms
                                    ' four stretches: front begin to front end, front end to rear
                                    ' begin, rear begin to rear end, and rear end back to front
                                    ' begin. These pair with the offsets front, side, rear and
                                    ' side.
                                    Dim lstPnt As List(Of Point3d) =
                                        New List(Of Point3d)(
                                        {pkwOn1.Value, pkwOn2.Value, pkwOn3.Value, pkwOn4.Value, pkwOn1.Value})
                                    Dim lstOff As List(Of Double) =
                                        New List(Of Double)({dubFrt, dubSid, dubBak, dubSid})
                                    Dim vxeBeg As Point3d
                                    Dim vxeEnd As Point3d
                                    For intInd As Integer = 0 To lstPnt.Count - 2
                                        vxeBeg = lstPnt(intInd + 0)
                                        vxeEnd = lstPnt(intInd + 1)
                                        ' Each stretch starts from a fresh copy of the source
                                        ' vertices, with the copy's origin set at the stretch's
                                        ' start point, and a temporary polyline is rebuilt from
                                        ' it. The polyline is split at the start and end points,
                                        ' and only the first split piece is used as the stretch.
                                        lstVex = New List(Of Vertex3d)(lstSrc)
                                        Vertex3dList.SetOrigin(lstVex, vxeBeg)
                                        Dim pllCur As New Polyline()
                                        Using pllCur
                                            pllCur.SetDatabaseDefaults()
                                            For intFct As Integer = 0 To lstVex.Count - 1
                                                pllCur.AddVertexAt(intFct, SupExtPoint3d.To2D(lstVex(intFct).Point), lstVex(intFct).Bulge, 0, 0)
                                            Next
                                            Dim vxeCol As New Point3dCollection()
                                            vxeCol.Add(vxeBeg)
                                            vxeCol.Add(vxeEnd)
                                            Using curSpt As DBObjectCollection = pllCur.GetSplitCurves(vxeCol)
                                                If curSpt.Count > 0 Then
                                                    Dim curCrv As Curve = CType(curSpt(0), Curve)
                                                    Using curCrv
                                                        ' Only the first offset curve is kept. It is cloned
                                                        ' so it outlives the Using block that disposes the
                                                        ' original.
                                                        Dim curOff As DBObjectCollection = curCrv.GetOffsetCurves(lstOff(intInd))
                                                        Dim curOf2 As Curve = CType(curOff(0), Curve)
                                                        Using curOf2
                                                            lstCrv.Add(CType(curOf2.Clone, Curve))
                                                        End Using
                                                    End Using
                                                    For Each curPrt As Curve In curSpt
                                                        curPrt.Dispose()
                                                    Next
                                                End If
                                            End Using
                                        End Using
                                    Next
                                    ' The parcel's polyline object is disposed once all stretches
                                    ' are taken, and parCur is reset.
                                    parCur.PlnObj.Dispose()
                                    parCur = New Parcels.ParcelInfo
                                    ' The envelope is built only when all four stretches produced
                                    ' an offset. Otherwise the transaction commits with nothing
                                    ' added and the routine ends.
                                    If lstCrv.Count = 4 Then
                                        Dim curMf1 As Curve = lstCrv(0)
                                        Dim curMf2 As Curve = lstCrv(1)
                                        Dim curMf3 As Curve = lstCrv(2)
                                        Dim curMf4 As Curve = lstCrv(3)
                                        Dim lstJoi As List(Of ObjectId) = New List(Of ObjectId)
                                        Dim vxeCol As New Point3dCollection()
                                        Dim verLs1 As Point3d
                                        Dim verLs2 As Point3d
                                        Dim verLs3 As Point3d
                                        Dim verLs4 As Point3d
                                        ' Consecutive offsets are intersected with both extended,
                                        ' since offsets of adjoining stretches can fall short of
                                        ' or overrun each other. Of the points found, the one
                                        ' nearest the first curve's end point is taken as the
                                        ' shared corner.
                                        curMf1.IntersectWith(curMf2, Intersect.ExtendBoth, vxeCol, IntPtr.Zero, IntPtr.Zero)
                                        If vxeCol.Count > 0 Then
                                            verLs1 = SupExtPoint3d.ClosestTo(SupExtPntCollection.ToList3D(vxeCol), curMf1.EndPoint, 0)
                                        End If
                                        curMf2.IntersectWith(curMf3, Intersect.ExtendBoth, vxeCol, IntPtr.Zero, IntPtr.Zero)
                                        If vxeCol.Count > 0 Then
                                            verLs2 = SupExtPoint3d.ClosestTo(SupExtPntCollection.ToList3D(vxeCol), curMf2.EndPoint, 0)
                                        End If
                                        curMf3.IntersectWith(curMf4, Intersect.ExtendBoth, vxeCol, IntPtr.Zero, IntPtr.Zero)
                                        If vxeCol.Count > 0 Then
                                            verLs3 = SupExtPoint3d.ClosestTo(SupExtPntCollection.ToList3D(vxeCol), curMf3.EndPoint, 0)
                                        End If
                                        curMf4.IntersectWith(curMf1, Intersect.ExtendBoth, vxeCol, IntPtr.Zero, IntPtr.Zero)
                                        If vxeCol.Count > 0 Then
                                            verLs4 = SupExtPoint3d.ClosestTo(SupExtPntCollection.ToList3D(vxeCol), curMf4.EndPoint, 0)
                                        End If
                                        Dim intCrv As Integer = 0
                                        ' Corner pairs follow stretch order: the front runs from
                                        ' corner 4 to corner 1, the first side from 1 to 2, the
                                        ' rear from 2 to 3, and the second side from 3 to 4.
                                        Dim lstVx2 As List(Of SupExtPoint3d.Point3dPair) = New List(Of SupExtPoint3d.Point3dPair)
                                        lstVx2.Add(New SupExtPoint3d.Point3dPair(verLs4, verLs1))
                                        lstVx2.Add(New SupExtPoint3d.Point3dPair(verLs1, verLs2))
                                        lstVx2.Add(New SupExtPoint3d.Point3dPair(verLs2, verLs3))
                                        lstVx2.Add(New SupExtPoint3d.Point3dPair(verLs3, verLs4))
                                        For Each pr2Cur As SupExtPoint3d.Point3dPair In lstVx2
                                            ' Corners are snapped onto the curve, extended if
                                            ' needed, and ordered by parameter, since
                                            ' GetSplitCurves takes split points in increasing
                                            ' order. Only the piece that starts exactly at the
                                            ' first point and ends exactly at the second is added
                                            ' to model space.
                                            pr2Cur.Item1 = lstCrv(intCrv).GetClosestPointTo(pr2Cur.Item1, True)
                                            pr2Cur.Item2 = lstCrv(intCrv).GetClosestPointTo(pr2Cur.Item2, True)
                                            Dim dubOn1 As Double = lstCrv(intCrv).GetParameterAtPoint(pr2Cur.Item1)
                                            Dim dubOn2 As Double = lstCrv(intCrv).GetParameterAtPoint(pr2Cur.Item2)
                                            Dim vxeTmp As New Point3dCollection()
                                            If dubOn2 > dubOn1 Then
                                                vxeTmp.Add(pr2Cur.Item1)
                                                vxeTmp.Add(pr2Cur.Item2)
                                            Else
                                                vxeTmp.Add(pr2Cur.Item2)
                                                vxeTmp.Add(pr2Cur.Item1)
                                            End If
                                            Using curSpt As DBObjectCollection = lstCrv(intCrv).GetSplitCurves(vxeTmp)
                                                For Each curCrv As Curve In curSpt
                                                    Dim vxeBeg2 As Point3d = curCrv.StartPoint
                                                    If vxeBeg2.Equals(vxeTmp(0)) Then
                                                        Dim vxeEnd2 As Point3d = curCrv.EndPoint
                                                        If vxeEnd2.Equals(vxeTmp(1)) Then
                                                            lstJoi.Add(btrMfc.AppendEntity(curCrv))
                                                            traCur.AddNewlyCreatedDBObject(curCrv, True)
                                                        End If
                                                    End If
                                                Next
                                            End Using
                                            intCrv += 1
                                        Next

                                        'Join Lines
                                        Dim entLin As Entity = CType(lstJoi(0).GetObject(OpenMode.ForWrite), Entity)
                                        lstJoi.RemoveAt(0)
                                        Dim lstLin As List(Of Entity) = New List(Of Entity)
                                        For Each idnLin As ObjectId In lstJoi
                                            lstLin.Add(CType(idnLin.GetObject(OpenMode.ForWrite), Entity))
                                        Next
                                        Dim intJoi As IntegerCollection =
                                            entLin.JoinEntities(lstLin.ToArray())
                                        For intCls As Integer = 0 To intJoi.Count - 1
                                            Dim entDel As Entity = lstLin(intJoi(intCls))
                                            entDel.Erase()
                                        Next
                                        Dim pllCls As Polyline = CType(entLin, Polyline)
                                        pllCls.Closed = True
                                    End If
                                    traCur.Commit()
                                End Using
                                ' bolOff is set only after all four points were answered.
                                ' Cancelling a point prompt restores OSMODE and returns to the
                                ' parcel prompt.
                                bolOff = True
                            End If
                        End If
                    End If
                End If
                '	Reset OSnap
                Application.SetSystemVariable("OSMODE", shtOsm)
            ElseIf pkwEnt.Status = PromptStatus.Keyword Then
                ' Each keyword asks for a new distance. On OK the value is used at once and saved
                ' under the same registry value name read at the start.
                Select Case pkwEnt.StringResult
                    Case "Front"
                        Dim pdoDis As New PromptDistanceOptions(vbCrLf & "DS> Front Setback:")
                        Dim prdDis As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(pdoDis)
                        If prdDis.Status = PromptStatus.OK Then
                            dubFrt = prdDis.Value
                            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", strKey, "FrtOfs", dubFrt)
                        End If
                    Case "Side"
                        Dim pdoDis As New PromptDistanceOptions(vbCrLf & "DS> Side Setback:")
                        Dim prdDis As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(pdoDis)
                        If prdDis.Status = PromptStatus.OK Then
                            dubSid = prdDis.Value
                            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", strKey, "SidOfs", dubSid)
                        End If
                    Case "Rear"
                        Dim pdoDis As New PromptDistanceOptions(vbCrLf & "DS> Rear Setback:")
                        Dim prdDis As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(pdoDis)
                        If prdDis.Status = PromptStatus.OK Then
                            dubBak = prdDis.Value
                            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", strKey, "BakOfs", dubBak)
                        End If
                End Select
            ElseIf pkwEnt.Status = PromptStatus.Cancel Then
                bolOff = True
            End If
        End While
    End Sub

End Module
