''' <summary>
''' Lets the user pick a line or polyline in the drawing and shows an HTML report in an embedded
''' browser. The report lists the figure's vertices and legs with coordinates, stations, elevations,
''' directions, distances, curve data and slope figures, then totals and closure. FigSel_Click reads
''' the picked entity into FigDat and builds FltCrv, a flattened copy used for stationing, then
''' calls GenReport. GenReport rebuilds the whole page from those fields and the current option
''' controls, and each option handler calls it again, some behind a guard, so the report is
''' regenerated rather than patched. Options are restored from the registry in MainForm_Load and
''' written back in MainForm_FormClosing, and IsInit and FigPik keep some handlers from rendering
''' before loading finishes or before a figure is picked.
''' </summary>
Public Class FigDetReport

    ''' <summary>
    ''' Stays True until MainForm_Load has restored the saved options, so handlers that check it do
    ''' not render while controls are being filled in.
    ''' </summary>
    Private IsInit As Boolean = True
    ''' <summary>
    ''' Set only after a pick succeeds; NumDec_SelectedIndexChanged uses it instead of IsInit, so
    ''' changing decimals before any pick does nothing.
    ''' </summary>
    Private FigPik As Boolean = False

    ''' <summary>
    ''' Flattened copy of the picked curve, owned by this form: it is disposed before being replaced
    ''' and again on close, and GenReport measures stations along it.
    ''' </summary>
    Private FltCrv As Teigha.DatabaseServices.Curve = Nothing
    Private FigCrv As Teigha.DatabaseServices.Curve = Nothing
    ''' <summary>
    ''' Vertex list of the picked figure; for a closed entity the first vertex is appended again at
    ''' the end so the last leg returns to the start. GenReport does nothing while this is Nothing.
    ''' </summary>
    Private FigDat As List(Of Vertex3d)

    ''' <summary>
    ''' Key passed to the help viewer by the toolbar Help button.
    ''' </summary>
    Private ObjKey As String = "FigDetRep"

    Private Sub FigSel_Click(sender As Object, e As EventArgs) Handles FigSel.Click

        '================================================================================
        'Select Figure
        '================================================================================

        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)

        '================================================================================
        'Pre-Select
        '================================================================================

        Dim PtO As New Bricscad.EditorInput.PromptEntityOptions(vbLf & "DS> Select Figure: ")
        ' Only lines, 2D polylines and 3D polylines are offered; anything else is rejected with
        ' this message and the prompt repeats.
        PtO.SetRejectMessage(vbLf & "DS> Selection Error !")
        PtO.AddAllowedClass(GetType(Teigha.DatabaseServices.Line), True)
        PtO.AddAllowedClass(GetType(Teigha.DatabaseServices.Polyline), True)
        PtO.AddAllowedClass(GetType(Teigha.DatabaseServices.Polyline3d), True)
        ' Objects on locked layers may be picked because the figure is only read, never changed.
        PtO.AllowObjectOnLockedLayer = True

        ' The form is hidden above so the user can pick in the drawing; it is shown again below
        ' whether or not the pick succeeds.
        Dim PtR As Bricscad.EditorInput.PromptEntityResult = SupExtEditor.ActEdt.GetEntity(PtO)

        '================================================================================
        'Process Figure
        '================================================================================

        If PtR.Status <> Bricscad.EditorInput.PromptStatus.OK Then
        Else

            ' On cancel or error the branch above is empty, so the previous figure and report stay
            ' as they were.
            Dim crvId As Teigha.DatabaseServices.ObjectId = PtR.ObjectId
            Using Trx As Teigha.DatabaseServices.Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                ' The entity is opened read-only; its geometry is copied into FltCrv and FigDat
                ' inside this transaction.
                Dim crvEn As Teigha.DatabaseServices.Entity = Trx.GetObject(crvId, Teigha.DatabaseServices.OpenMode.ForRead)
                FigCrv = crvEn
                ' The previous flattened copy is disposed first because each pick creates a new
                ' one.
                If (FltCrv IsNot Nothing) Then FltCrv.Dispose()
                FltCrv = SupExtCurve.Flattened(FigCrv)
                FigDat = GenFigures.GetData(crvEn)
                If SupExtEntity.IsClosed(crvEn) Then
                    ' Repeating the first vertex closes the list, so the leg loop in GenReport
                    ' also reports the closing leg and the perimeter includes it.
                    FigDat.Add(FigDat(0))
                End If
                ' FigPik is set after rendering, so a first-time decimals change only re-renders
                ' once a figure exists.
                GenReport()
                FigPik = True
            End Using

        End If

        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
        ' KeyPreview lets MainForm_KeyDown see Escape even when a child control has focus.
        Me.KeyPreview = True

    End Sub
    ''' <summary>
    ''' Builds the full report page in one StringBuilder and loads it into WebWin. Each vertex gets
    ''' a row with its Northing, Easting, Station and Elevation cells; each leg to the next vertex
    ''' gets a second row whose first cells are blank, so its values line up under the later header
    ''' columns. Summary rows for vertices, area, perimeter, elevation range, weighted slopes and
    ''' closure follow in a second table.
    ''' </summary>
    Private Sub GenReport()

        If FigDat IsNot Nothing Then

            Dim haveBulges As Boolean = Vertex3dList.HasBulges(FigDat)
            ' One number format, built from the decimal count and comma option, is used for nearly
            ' every value, with both Format and ToString.
            Dim numFormat0 As String = DotNetSupp.GenFormat.FormatStr(NumDec.Text, UseCom.Checked)
            ' Prefix for the In and Out direction labels in the curve data column.
            Dim aziBrg As String = CStr(IIf(MapDefault.GenUseAzi, "Azi", "Brg"))

            ' Folder plus file name, giving the full drawing path used for the page title and
            ' heading.
            Dim DwgNam As String = Bricscad.ApplicationServices.Application.GetSystemVariable("DWGPREFIX") & Bricscad.ApplicationServices.Application.GetSystemVariable("DWGNAME")
            ' Only the first character of the font size text is kept, so the default "2 (10 pt)"
            ' becomes size='2'.
            Dim FntHdr As String = "<font face='" & FntNam.Text & "' size='" & FntSiz.Text.Substring(0, 1) & "'>"
            Dim FntFtr As String = "</font>"
            Dim TH_Str As String = "<th>" & FntHdr & "&nbsp;"
            Dim TH_End As String = "&nbsp;" & FntFtr & "</th>"
            Dim TD_Str As String = "<td>" & FntHdr & "&nbsp;"
            Dim TD_End As String = "&nbsp;" & FntFtr & "</td>"

            Dim sbHtml As New System.Text.StringBuilder(100000)
            sbHtml.Append("<html><body>")

            sbHtml.Append("<title>" & DwgNam & "</title>")
            sbHtml.Append(FntHdr & "<b>Figure Detail Report</b>" & FntFtr & "<br>")
            sbHtml.Append(FntHdr & "<b>" & DwgNam & "</b>" & FntFtr & "<br>")
            sbHtml.Append(FntHdr & Format(Now, "Long Date") & "  " & Format(Now, "Long Time") & FntFtr & "<br>")
            sbHtml.Append("<table style='border-collapse: collapse' border='0' bordercolor='#000000' cellpadding='0'>")
            sbHtml.Append("<tr>")
            If ShoCrd.Checked Then
                sbHtml.Append(TH_Str & "Northing" & TH_End)
                sbHtml.Append(TH_Str & "Easting" & TH_End)
            End If
            If ShoSta.Checked Then
                sbHtml.Append(TH_Str & "Station" & TH_End)
            End If
            If ShoElv.Checked Then
                sbHtml.Append(TH_Str & "Elevation" & TH_End)
            End If
            If ShoBrg.Checked Then
                sbHtml.Append(TH_Str & IIf(MapDefault.GenUseAzi, "Azimith", "Bearing") & TH_End)
            End If
            If ShoDis.Checked Then
                sbHtml.Append(TH_Str & "Distance" & TH_End)
            End If
            ' The Curve Data column appears only when some vertex has a bulge; the leg rows then
            ' put an empty cell there for straight legs so the columns stay aligned.
            If haveBulges Then
                sbHtml.Append(TH_Str & "Curve&nbsp;Data" & TH_End)
            End If
            If ShoElv.Checked Then
                If SlpTog.Checked Then
                    sbHtml.Append(TH_Str & "Slope" & TH_End)
                End If
                If VerTog.Checked Then
                    sbHtml.Append(TH_Str & "Vert" & TH_End)
                End If
                If GrdTog.Checked Then
                    sbHtml.Append(TH_Str & "Grade" & TH_End)
                End If
                If DegTog.Checked Then
                    sbHtml.Append(TH_Str & "Degree" & TH_End)
                End If
                If RatTog.Checked Then
                    sbHtml.Append(TH_Str & "Ratio" & TH_End)
                End If
            End If
            sbHtml.Append("</tr>")
            ' Header order must match the cell order written in the vertex and leg rows below:
            ' coordinates, station, elevation, then direction, distance, curve data and the slope
            ' columns.
            sbHtml.Append("<br>")

            ' Starting at the extremes lets the first vertex set both the minimum and the maximum
            ' elevation.
            Dim MinElv As Double = Double.MaxValue
            Dim MaxElv As Double = Double.MinValue

            ' ExtLen sums leg lengths along the figure (arc length for solved curves, chord
            ' otherwise) and serves as the divisor for the weighted averages and the closure
            ' ratio; ExtDis sums 3D slope lengths.
            Dim ExtLen As Double = 0.0
            Dim ExtDis As Double = 0.0
            Dim sumGrd As Double = 0.0
            Dim sumRat As Double = 0.0
            Dim sumDeg As Double = 0.0

            ' PntEnd starts at the first vertex and is advanced leg by leg from the printed
            ' direction and distance; its final distance from pntBeg is the closure error.
            Dim pntBeg As Teigha.Geometry.Point3d = FigDat(0).Point
            Dim PntEnd As Teigha.Geometry.Point3d = pntBeg

            For iPnt = 0 To FigDat.Count - 1

                MinElv = Math.Min(MinElv, FigDat(iPnt).Point.Z)
                MaxElv = Math.Max(MaxElv, FigDat(iPnt).Point.Z)

                ' Vertex row, emitted only when at least one vertex column is shown.
                If ShoCrd.Checked Or ShoSta.Checked Or ShoElv.Checked Then
                    sbHtml.Append("<tr>")          'Loop
                    If ShoCrd.Checked Then
                        sbHtml.Append(TD_Str & Format(FigDat(iPnt).Point.Y, numFormat0) & TD_End)
                        sbHtml.Append(TD_Str & Format(FigDat(iPnt).Point.X, numFormat0) & TD_End)
                    End If
                    If ShoSta.Checked Then
                        ' Stations are measured on the flattened curve, so the vertex is dropped
                        ' to Z = 0 before its parameter is looked up.
                        Dim VerPnt As Teigha.Geometry.Point3d = SupExtPoint3d.Flattened(FigDat(iPnt).Point, 0.0)
                        Dim VerPrm As Double = FltCrv.GetParameterAtPoint(VerPnt)
                        ' The repeated first vertex that ends a closed list lies where the
                        ' flattened curve starts, so its parameter can resolve to the start and
                        ' report station zero; forcing EndParam gives the full length instead.
                        If iPnt = FigDat.Count - 1 AndAlso Vertex3dList.IsClosed(FigDat) Then VerPrm = FltCrv.EndParam
                        Dim VerDis As Double = FltCrv.GetDistanceAtParameter(VerPrm)
                        sbHtml.Append(TD_Str & VerDis.ToString(numFormat0) & TD_End)
                    End If
                    If ShoElv.Checked Then
                        sbHtml.Append(TD_Str & Format(FigDat(iPnt).Point.Z, numFormat0) & TD_End)
                    End If
                    sbHtml.Append("</tr>")        'Loop
                    sbHtml.AppendLine()           'Html
                End If

                ' The last vertex has no following vertex, so it gets no leg row.
                If iPnt < FigDat.Count - 1 Then
                    If ShoBrg.Checked Or ShoDis.Checked Or haveBulges Or SlpTog.Checked Or VerTog.Checked Or GrdTog.Checked Or DegTog.Checked Or RatTog.Checked Then

                        sbHtml.Append("<tr>")          'Loop

                        If ShoCrd.Checked Then
                            sbHtml.Append("<td>&nbsp;</td>")
                            sbHtml.Append("<td>&nbsp;</td>")
                        End If
                        If ShoSta.Checked Then
                            sbHtml.Append("<td>&nbsp;</td>")
                        End If
                        If ShoElv.Checked Then
                            sbHtml.Append("<td>&nbsp;</td>")
                        End If

                        ' Leg from this vertex to the next one; the bulge stored on the first
                        ' vertex describes this leg.
                        Dim pnt1 As Teigha.Geometry.Point3d = FigDat(iPnt + 0).Point
                        Dim pnt2 As Teigha.Geometry.Point3d = FigDat(iPnt + 1).Point

                        Dim hwtPnt As Teigha.Geometry.Point3d = SupExtPoint3d.HalfWayTo(pnt1, pnt2)

                        Dim Az12 As Double = ExtMath.Azimuth(pnt1, pnt2)                                '03/19/2021
                        ' Az12 is shown as a DMS azimuth or as a quadrant bearing, depending on
                        ' the map setting.
                        Dim Brg12 As String = IIf(MapDefault.GenUseAzi, DotNetSupp.GenFormat.FmtDmsAng(Az12, 0), DotNetSupp.GenFormat.FmtBearing(Az12, 0, 0))
                        Dim Dis12 As Double = ExtMath.Distance(pnt1, pnt2, False)
                        Dim Ddd12 As String = Format(Dis12, numFormat0)

                        Dim pntHlf As Teigha.Geometry.Point3d = SupExtPoint3d.HalfWayTo(pnt1, pnt2)
                        ' PntEnd is advanced from Brg12 and Ddd12, the formatted text, rather than
                        ' from Az12 and Dis12, so the closure figures follow the values as
                        ' printed.
                        PntEnd = ExtMath.PntPolar(PntEnd, DotNetSupp.GenConvert.Brg2Az(Brg12), DotNetSupp.GenStrings.ToDouble(Ddd12), Double.MinValue)

                        If ShoBrg.Checked Then
                            ' Spaces in the direction become non-breaking and the cell is nowrap
                            ' so the direction stays on one line.
                            sbHtml.Append(TD_Str.Replace("<td>", "<td valign='top' nowrap>") & Brg12.Replace(" ", "&nbsp;") & TD_End)
                        End If

                        If ShoDis.Checked Then
                            sbHtml.Append(TD_Str.Replace("<td>", "<td valign='top' align='right'>") & Ddd12 & TD_End)
                        End If

                        ' Length this leg adds to ExtLen: arc length for a solved curve, chord
                        ' length for a straight leg. A bulged leg whose curve does not solve adds
                        ' nothing.
                        Dim ArcLen As Double = 0.0

                        If haveBulges Then
                            If FigDat(iPnt).Bulge <> 0 Then

                                Dim sArc As String = ""
                                ' The curve is built from the bulge and chord length; only when
                                ' CrvSol is set are the end points assigned and solved, otherwise
                                ' sArc stays empty and an empty cell is written.
                                Dim ExtCrv As New ExtCurveX("BC", FigDat(iPnt).Bulge, Dis12)

                                If ExtCrv.CrvSol Then
                                    ExtCrv.BegPnt = pnt1
                                    ExtCrv.EndPnt = pnt2
                                    ExtCrv.SolvePoints()
                                    ' pntHlf moves from the chord midpoint to the arc midpoint, so
                                    ' the 3-point arc built for the slope figures below follows
                                    ' the real curve.
                                    pntHlf = ExtCrv.ArcMid
                                    ArcLen = ExtCrv.ArcLen
                                    Dim crvCen As Teigha.Geometry.Point3d
                                    ' The center lies on the perpendicular through the chord
                                    ' midpoint at Radius minus middle ordinate, on the side given
                                    ' by the bulge sign. For example, radius 100 and middle
                                    ' ordinate 10 put it 90 from the chord midpoint.
                                    If FigDat(iPnt).Bulge > 0 Then
                                        crvCen = ExtMath.PntPolar(hwtPnt, ExtMath.Azimuth(pnt1, pnt2) + 270.0, ExtCrv.Radius - ExtCrv.MidOrd, Double.MinValue)
                                    Else
                                        crvCen = ExtMath.PntPolar(hwtPnt, ExtMath.Azimuth(pnt1, pnt2) + 90.0, ExtCrv.Radius - ExtCrv.MidOrd, Double.MinValue)
                                    End If

                                    If ShoCrd.Checked Then
                                        sArc += "Center:&nbsp;N:" & Format(crvCen.Y, numFormat0) & "&nbsp;E:" & Format(crvCen.X, numFormat0) & " "
                                    End If

                                    Dim brgInpStr As String
                                    Dim brgOutStr As String
                                    ' The In direction runs from the start point toward the center
                                    ' and the Out direction from the center to the end point, both
                                    ' shown in the same style as the leg direction.
                                    Dim brgInpDub As Double = ExtMath.Azimuth(pnt1, crvCen)               '03/19/2021
                                    Dim brgOutDub As Double = ExtMath.Azimuth(crvCen, pnt2)               '03/19/2021

                                    If MapDefault.GenUseAzi Then
                                        brgInpStr = DotNetSupp.GenFormat.FmtDmsAng(brgInpDub, 0)
                                        brgOutStr = DotNetSupp.GenFormat.FmtDmsAng(brgOutDub, 0)
                                    Else
                                        brgInpStr = DotNetSupp.GenFormat.FmtBearing(brgInpDub, 0, 0)
                                        brgOutStr = DotNetSupp.GenFormat.FmtBearing(brgOutDub, 0, 0)
                                    End If

                                    sArc += aziBrg & "In:&nbsp;" & brgInpStr.Replace(" ", "&nbsp;") : sArc += " "
                                    sArc += aziBrg & "Out:&nbsp;" & brgOutStr.Replace(" ", "&nbsp;") : sArc += " "
                                    sArc += "ArcLen:&nbsp;" & Format(ExtCrv.ArcLen, numFormat0) : sArc += " "
                                    sArc += "ChdLen:&nbsp;" & Format(ExtCrv.ChdDis, numFormat0) : sArc += " "
                                    sArc += "Delta:&nbsp;" & DotNetSupp.GenFormat.FmtDmsAng(ExtCrv.TotDeg, 0) : sArc += " "
                                    sArc += "Radius:&nbsp;" & Format(ExtCrv.Radius, numFormat0) : sArc += " "
                                    sArc += "Tangent:&nbsp;" & Format(ExtCrv.TanLen, numFormat0)
                                End If

                                ' The padding spaces are removed from this cell only, and the
                                ' parts of sArc are joined with ordinary spaces so the long curve
                                ' text can wrap between items.
                                sbHtml.Append(TD_Str.Replace("&nbsp;", "") & sArc & TD_End.Replace("&nbsp;", ""))
                            Else
                                sbHtml.Append("<td>&nbsp;</td>")
                                ArcLen = Dis12
                            End If
                        Else
                            ArcLen = Dis12
                        End If

                        ExtLen += ArcLen                                ' Used for weighted slope and grade calcs


                        If ShoElv.Checked Then                  'Loop

                            Dim ArcLen2D As Double    'Returned
                            Dim ArcLen3D As Double    'Returned
                            Dim hgtDif12 As Double    'Returned
                            Dim grdPct12 As Double    'Returned
                            Dim degPct12 As Double    'Returned
                            Dim ratPct12 As Double    'Returned
                            Dim useDat As Boolean     'Returned

                            ' A bulged leg is measured along a 3-point arc through its ends and
                            ' pntHlf; a straight leg uses the plain 2D and 3D distances.
                            If FigDat(iPnt).Bulge <> 0 Then
                                Using objArc As New Teigha.Geometry.CircularArc3d(pnt1, pntHlf, pnt2)
                                    ArcLen2D = ExtCircularArc.ArcLength2D(objArc)
                                    ArcLen3D = ExtCircularArc.ArcLength3D(objArc)
                                End Using
                            Else
                                ArcLen2D = ExtMath.Distance(pnt1, pnt2, False)
                                ArcLen3D = ExtMath.Distance(pnt1, pnt2, True)
                            End If

                            ExtDis += ArcLen3D
                            hgtDif12 = pnt2.Z - pnt1.Z
                            ' Grade is rise over horizontal length in percent, its angle in
                            ' degrees, and the ratio is run over rise. For example, a rise of 2
                            ' over 50 gives 4%, about 2.29° and 25 (shown as 25:1 in the summary).
                            ' Zero length gives zero grade and angle, and zero rise gives ratio 0.
                            grdPct12 = IIf(ArcLen2D > 0.0, hgtDif12 / ArcLen2D * 100.0, 0.0)
                            degPct12 = IIf(ArcLen2D > 0.0, DotNetSupp.GenMath.Rad2Deg(Math.Atan(hgtDif12 / ArcLen2D)), 0.0)
                            ratPct12 = IIf(hgtDif12 <> 0.0, Math.Abs(ArcLen2D) / Math.Abs(hgtDif12), 0.0)

                            useDat = True

                            ' OutMin and OutMax bound the grade percent (default -45 and 45); text
                            ' that fails IsValid disables that bound. A leg outside them is left
                            ' out of the weighted sums but its row is still shown.
                            If DotNetSupp.GenStrings.IsValid(OutMin.Text) Then
                                If grdPct12 < DotNetSupp.GenStrings.ToDouble(OutMin.Text) Then
                                    useDat = False
                                End If
                            End If

                            If DotNetSupp.GenStrings.IsValid(OutMax.Text) Then
                                If grdPct12 > DotNetSupp.GenStrings.ToDouble(OutMax.Text) Then
                                    useDat = False
                                End If
                            End If

                            If useDat Then
                                ' Each value is weighted by horizontal length. The sums are later
                                ' divided by ExtLen, which includes every leg, also those left out
                                ' here.
                                sumDeg += degPct12 * ArcLen2D
                                sumGrd += grdPct12 * ArcLen2D
                                sumRat += ratPct12 * ArcLen2D
                            End If

                            If SlpTog.Checked Then
                                sbHtml.Append(TD_Str & ArcLen3D.ToString(numFormat0) & TD_End)
                            End If

                            If VerTog.Checked Then
                                sbHtml.Append(TD_Str & hgtDif12.ToString(numFormat0) & TD_End)
                            End If

                            If GrdTog.Checked Then
                                sbHtml.Append(TD_Str & grdPct12.ToString(numFormat0) & TD_End)
                            End If

                            If DegTog.Checked Then
                                sbHtml.Append(TD_Str & degPct12.ToString(numFormat0) & TD_End)
                            End If

                            If RatTog.Checked Then
                                sbHtml.Append(TD_Str & ratPct12.ToString(numFormat0) & TD_End)
                            End If

                        End If                                  'Loop

                        sbHtml.Append("</tr>")        'Loop
                        sbHtml.AppendLine()           'Html
                    End If
                End If
            Next

            sbHtml.Append("</table>")
            sbHtml.Append("<table style='border-collapse: collapse' border='0' bordercolor='#000000' cellpadding='0'>")
            sbHtml.Append("<tr>")
            sbHtml.Append(TD_Str & "Vertices:" & TD_End)
            ' The count includes the repeated first vertex on a closed figure, so a closed square
            ' reports 5.
            sbHtml.Append(TD_Str & FigDat.Count.ToString & TD_End)
            sbHtml.Append("</tr>")

            If Vertex3dList.IsClosed(FigDat) Then
                sbHtml.Append("<tr>")
                sbHtml.Append(TD_Str & "Area:" & TD_End)
                sbHtml.Append(TD_Str & Vertex3dList.Area(FigDat).ToString(numFormat0) & TD_End)
                sbHtml.Append("</tr>")
                ' INSUNITS 2 means feet, so the area is in square feet and 43560 square feet make
                ' one acre; 87120 square feet shows as 2 acres.
                If DotNetSupp.GenStrings.ToInteger(Bricscad.ApplicationServices.Application.GetSystemVariable("INSUNITS").ToString) = 2 Then    ' Feet
                    sbHtml.Append("<tr>")
                    sbHtml.Append(TD_Str & "Acres:" & TD_End)
                    sbHtml.Append(TD_Str & DotNetSupp.GenDouble.DivideBy(Vertex3dList.Area(FigDat), 43560.0).ToString(numFormat0) & TD_End)
                    sbHtml.Append("</tr>")
                End If
            End If

            sbHtml.Append("<tr>")
            sbHtml.Append(TD_Str & "Perimeter:" & TD_End)
            sbHtml.Append(TD_Str & Vertex3dList.Length(FigDat).ToString(numFormat0) & TD_End)
            sbHtml.Append("</tr>")

            If ShoElv.Checked Then
                sbHtml.Append("<tr>")
                sbHtml.Append(TD_Str & "Min Elev:" & TD_End)
                sbHtml.Append(TD_Str & MinElv.ToString(numFormat0) & TD_End)
                sbHtml.Append("</tr>")
                sbHtml.Append("<tr>")
                sbHtml.Append(TD_Str & "Max Elev:" & TD_End)
                sbHtml.Append(TD_Str & MaxElv.ToString(numFormat0) & TD_End)
                sbHtml.Append("</tr>")

                If SlpTog.Checked Then
                    sbHtml.Append("<tr>")
                    sbHtml.Append(TD_Str & "Slope Dist:" & TD_End)
                    sbHtml.Append(TD_Str & ExtDis.ToString(numFormat0) & TD_End)
                    sbHtml.Append("</tr>")
                End If

                If GrdTog.Checked Then
                    sbHtml.Append("<tr>")
                    sbHtml.Append(TD_Str & "Weighted (Grd):" & TD_End)
                    ' The weighted grade is sum of grade times length over total length. For
                    ' example, legs of 100 at 2% and 50 at 8% give (200 + 400) / 150 = 4%.
                    sbHtml.Append(TD_Str & DotNetSupp.GenDouble.DivideBy(sumGrd, ExtLen).ToString(numFormat0) & "%" & TD_End)
                    sbHtml.Append("</tr>")
                End If

                If DegTog.Checked Then
                    sbHtml.Append("<tr>")
                    sbHtml.Append(TD_Str & "Weighted (Deg):" & TD_End)
                    sbHtml.Append(TD_Str & DotNetSupp.GenDouble.DivideBy(sumDeg, ExtLen).ToString(numFormat0) & "°" & TD_End)
                    sbHtml.Append("</tr>")
                End If

                If RatTog.Checked Then
                    sbHtml.Append("<tr>")
                    sbHtml.Append(TD_Str & "Weighted (Rat):" & TD_End)
                    ' The weighted ratio is always shown with no decimals, whatever the decimal
                    ' setting.
                    sbHtml.Append(TD_Str & DotNetSupp.GenDouble.DivideBy(sumRat, ExtLen).ToString("F0") & ":1" & TD_End)
                    sbHtml.Append("</tr>")
                End If
            End If

            sbHtml.Append("<tr>")
            If Vertex3dList.IsClosed(FigDat) Then
                sbHtml.Append("<tr>")
                sbHtml.Append(TD_Str & "Closing Direction:" & TD_End)
                ' The closing direction always uses bearing style, whichever style the map setting
                ' chooses, and points from where the traverse ended back to the start.
                sbHtml.Append(TD_Str & DotNetSupp.GenFormat.FmtBearing(ExtMath.Azimuth(PntEnd, pntBeg), 0, 0) & TD_End)
                sbHtml.Append("</tr>")
                sbHtml.Append("<tr>")
                sbHtml.Append(TD_Str & "Closure Error:" & TD_End)
                ' Closure error is the horizontal distance between the traverse end and the first
                ' vertex, with three fixed decimals.
                sbHtml.Append(TD_Str & ExtMath.Distance(PntEnd, pntBeg, False).ToString("0.000") & TD_End)
                sbHtml.Append("</tr>")
                Dim ProPnt As Double = ExtMath.Distance(PntEnd, pntBeg, False)
                Dim Ratio As String = "1/Infinity"
                If ProPnt > 0 Then
                    ' The ratio is total leg length over misclosure; for example, 1500 over 0.05
                    ' gives 1/30000. A zero misclosure keeps "1/Infinity", and anything above one
                    ' million is capped as "1/1000000+".
                    Dim Ration As Double = ExtLen / ProPnt
                    If Ration > 1000000 Then
                        Ratio = "1/1000000+"
                    Else
                        Ratio = "1/" & Ration.ToString("0")
                    End If
                End If
                sbHtml.Append("<tr>")
                sbHtml.Append(TD_Str & "Closure Ratio:" & TD_End)
                sbHtml.Append(TD_Str & Ratio & TD_End)
                sbHtml.Append("</tr>")
            Else
                ' For an open figure, the gap is the straight horizontal distance from the last
                ' vertex back to the first, with four fixed decimals.
                Dim GapDis As Double = ExtMath.Distance(FigDat(FigDat.Count - 1).Point, FigDat(0).Point, False)
                sbHtml.Append("<tr>")
                sbHtml.Append(TD_Str & "Open Gap:" & TD_End)
                sbHtml.Append(TD_Str & GapDis.ToString("F4") & TD_End)
                sbHtml.Append("</tr>")
            End If

            sbHtml.Append("</tr>")
            sbHtml.Append("<br>")
            sbHtml.Append("</table>")

            sbHtml.Append("</body></html>")
            WebWin.SuspendLayout()
            ' The same HTML is also handed to ReportKeep, and the export buttons below all work
            ' from WebWin's contents.
            WebWin.DocumentText = sbHtml.ToString
            DotNetSupp.GenBrowser.ReportKeep(WebWin, sbHtml.ToString)
            ' Messages are pumped until the browser finishes loading, so the layout resumes and
            ' focus moves only once the new page is in place.
            While WebWin.IsBusy
                DotNetSupp.GenSystem.DoEvents()
            End While
            WebWin.ResumeLayout()
            WebWin.Focus()
            DotNetSupp.GenSystem.DoEvents()

        End If

    End Sub
    ''' <summary>
    ''' Saves every report option under the same keys MainForm_Load reads, so both lists must change
    ''' together, and then releases both curves held by the form.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "ShoBrg", ShoBrg.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "ShoCrd", ShoCrd.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "ShoDis", ShoDis.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "ShoElv", ShoElv.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "ShoSta", ShoSta.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "FntNam", FntNam.Text)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "FntSiz", FntSiz.Text)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "NumDec", NumDec.Text)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "UseCom", UseCom.Checked)

        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "SlpTog", SlpTog.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "VerTog", VerTog.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "GrdTog", GrdTog.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "DegTog", DegTog.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "RatTog", RatTog.Checked)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "OutMin", OutMin.Text)
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "OutMax", OutMax.Text)

        If (FigCrv IsNot Nothing) Then FigCrv.Dispose()
        If (FltCrv IsNot Nothing) Then FltCrv.Dispose()

    End Sub
    Private Sub MainForm_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form, which runs MainForm_FormClosing and saves the options.
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The form switches to dark colors when the editor uses a dark theme.
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then DotNetSupp.GenForms.SetDark(Me, Not AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text

        ' The font list is filled before the saved font name is restored, so the saved name can
        ' match an entry.
        For Each fml In Drawing.FontFamily.Families
            FntNam.Items.Add(fml.Name)
        Next

        ' Each saved option is read with a default used when nothing is stored: bearings,
        ' distances and grade-related columns are on, coordinates, stations, elevations, degrees
        ' and ratios are off.
        ShoBrg.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "ShoBrg", True)
        ShoCrd.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "ShoCrd", False)
        ShoDis.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "ShoDis", True)
        ShoElv.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "ShoElv", False)
        ShoSta.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "ShoSta", False)

        FntNam.Text = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "FntNam", "Arial")
        FntSiz.Text = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "FntSiz", "2 (10 pt)")
        NumDec.Text = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "NumDec", "3")
        UseCom.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "UseCom", False)

        SlpTog.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "SlpTog", True)
        VerTog.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "VerTog", True)
        GrdTog.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "GrdTog", True)
        DegTog.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "DegTog", False)
        RatTog.Checked = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "RatTog", False)

        OutMin.Text = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "OutMin", "-45.0")
        OutMax.Text = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "OutMax", "45.0")

        ' The slope controls bar is visible only while elevations are shown, because the slope
        ' columns and sums exist only in that case; ShoTog_Click keeps this in step.
        LowBar.Visible = ShoElv.Checked

        Me.KeyPreview = True

        ' Only from here on do the font and slope toggle handlers regenerate the report.
        IsInit = False

    End Sub
    Private Sub FntNam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FntNam.SelectedIndexChanged
        If IsInit = False Then GenReport()
    End Sub
    Private Sub FntSiz_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FntSiz.SelectedIndexChanged
        If IsInit = False Then GenReport()
    End Sub
    Private Sub NumDec_SelectedIndexChanged(sender As Object, e As EventArgs) Handles NumDec.SelectedIndexChanged
        If FigPik Then GenReport()
    End Sub
    ''' <summary>
    ''' One handler serves all five column checkboxes; GenReport itself returns early when no figure
    ''' has been picked.
    ''' </summary>
    Private Sub ShoTog_Click(sender As Object, e As EventArgs) Handles ShoDis.Click, ShoBrg.Click, ShoSta.Click, ShoCrd.Click, ShoElv.Click
        LowBar.Visible = ShoElv.Checked
        GenReport()
    End Sub
    Private Sub TbrBro_Click(sender As Object, e As EventArgs) Handles TbrBro.Click      ' Send to Browser
        DotNetSupp.GenBrowser.SendToBrowser(WebWin)
    End Sub
    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click      ' Copy to Clipboard
        DotNetSupp.GenBrowser.SendToClipboard(WebWin)
    End Sub
    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click      ' Send to Excel
        DotNetSupp.GenBrowser.SendToExcel(WebWin)
    End Sub
    Private Sub TbrHlp_Click(sender As Object, e As EventArgs) Handles TbrHlp.Click      ' Help ObjKey
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub
    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click      ' Save to File
        ' The browser's own Save As dialog writes the currently loaded page.
        WebWin.ShowSaveAsDialog()
    End Sub
    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click      ' Send to Word
        DotNetSupp.GenBrowser.SendToWord(WebWin)
    End Sub
    Private Sub UseCom_Click(sender As Object, e As EventArgs) Handles UseCom.Click
        GenReport()
    End Sub
    Private Sub SlpTog_Click(sender As Object, e As EventArgs) Handles SlpTog.Click
        If IsInit = False Then GenReport()
    End Sub
    Private Sub VerTog_Click(sender As Object, e As EventArgs) Handles VerTog.Click
        If IsInit = False Then GenReport()
    End Sub
    Private Sub GrdTog_Click(sender As Object, e As EventArgs) Handles GrdTog.Click
        If IsInit = False Then GenReport()
    End Sub
    Private Sub DegTog_Click(sender As Object, e As EventArgs) Handles DegTog.Click
        If IsInit = False Then GenReport()
    End Sub
    Private Sub RatTog_Click(sender As Object, e As EventArgs) Handles RatTog.Click
        If IsInit = False Then GenReport()
    End Sub

End Class
