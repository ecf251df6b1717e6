' Two drafting commands that prompt the user through a fixed sequence of selections and then work
' inside a database transaction. Difference takes a primary curve, then a remembered Figure or
' Surface choice. For Figure it samples the primary curve, pairs each sample with a point on a
' secondary curve, draws temporary markers, and echoes deviation and elevation statistics. For
' Surface it tabulates station, coordinates, figure elevation and surface elevation per sample.
' DivideNumber takes a figure, a line and a remembered count, then derives the area per part and
' two azimuths perpendicular to the line.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports System.Windows.Forms

Partial Module FigCmdUtils

    ''' <summary>
    ''' Each prompt runs only after the previous one returns OK, so cancelling at any step ends the
    ''' command without opening a transaction.
    ''' </summary>
    Public Sub Difference()
        ' Clears temporary graphics left by an earlier run, so the lines and dots drawn below do
        ' not pile up between runs.
        SupExtEditor.DrawClear(SupExtEditor.ActEdt)
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        ' Registry section name under which the Figure or Surface choice is remembered between
        ' runs.
        Dim strApp As String = "FigDifCmd"
        Dim prpOptFigPrm As New PromptEntityOptions(vbCrLf & "DS> Select Primary Figure:") ' prompt primary figure to be compared from
        Dim resFigPrm As PromptEntityResult = Nothing
        Dim prpOptSnd As PromptKeywordOptions = Nothing
        Dim resSnd As PromptResult = Nothing
        Dim resFigSnd As PromptEntityResult = Nothing
        Dim prpOptFigSnd As PromptEntityOptions = Nothing
        Dim lstObjTypVal As New List(Of TypedValue) From {
                New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
            }

        ' The reject message is set before AddAllowedClass, the order the editor API requires for
        ' entity prompts with class filters.
        prpOptFigPrm.SetRejectMessage(vbCrLf & "DS> Selection Error !")
        ' False means no exact match is needed, so any class derived from Curve is accepted, such
        ' as lines, arcs, polylines and splines.
        prpOptFigPrm.AddAllowedClass(GetType(Curve), False)
        resFigPrm = SupExtEditor.ActEdt.GetEntity(prpOptFigPrm)

        If resFigPrm.Status = PromptStatus.OK Then

            prpOptSnd = New PromptKeywordOptions(vbCrLf & "DS> Compare To:") ' prompt for figure or surface 

            prpOptSnd.Keywords.Add("Figure")
            prpOptSnd.Keywords.Add("Surface")
            ' The default keyword is the last saved choice, falling back to "Figure" the first
            ' time the command runs.
            prpOptSnd.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", strApp, "PrcMth", "Figure")

            resSnd = SupExtEditor.ActEdt.GetKeywords(prpOptSnd)

            If resSnd.Status = PromptStatus.OK Or resSnd.Status = PromptStatus.Keyword Then

                ' The choice is saved before branching, so the next run offers it as the default
                ' even if a later prompt is cancelled.
                GenRegistry.RegPutValue("TaltaZa", strApp, "PrcMth", resSnd.StringResult)

                Select Case resSnd.StringResult

                    Case Is = "Figure"

                        prpOptFigSnd = New PromptEntityOptions(vbCrLf & "DS> Select Secondary Figure:") ' prompt second figure
                        Dim lstObjTypShdVal As New List(Of TypedValue) From {
                    New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
                }
                        prpOptFigSnd.SetRejectMessage(vbCrLf & "DS> Selection Error !")
                        prpOptFigSnd.AddAllowedClass(GetType(Curve), False)
                        resFigSnd = SupExtEditor.ActEdt.GetEntity(prpOptFigSnd)

                        If resFigSnd.Status = PromptStatus.OK Then

                            Dim lstVerDev As New List(Of Double)
                            Dim lstPlnDev As New List(Of Double)
                            Dim lstAllElv As New List(Of Double)

                            ' Both curves are opened inside this transaction, and the temporary
                            ' drawing happens before it commits.
                            Using trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                                Dim cvePrm As Curve = resFigPrm.ObjectId.GetObject(OpenMode.ForWrite)
                                Dim cveSnd As Curve = resFigSnd.ObjectId.GetObject(OpenMode.ForWrite)
                                ' Flattened copies are used only for plan matching; the original
                                ' 3D curves still supply the elevations.
                                Dim cveFltPrm As Curve = SupExtCurve.Flattened(cvePrm)
                                Dim cveFltSnd As Curve = SupExtCurve.Flattened(cveSnd)
                                Dim lstPntCve As List(Of Point3d) = SupExtCurve.Points(cvePrm, New PointParms)

                                For Each pnt3d As Point3d In lstPntCve
                                    ' The sample is dropped to Z 0 and matched to the nearest
                                    ' point on the flat secondary curve. That point's parameter is
                                    ' then evaluated on the 3D secondary curve to recover the same
                                    ' plan position with its real elevation.
                                    Dim pnt3dCLs As Point3d = cveFltSnd.GetClosestPointTo(SupExtPoint3d.Flattened(pnt3d, 0), False)
                                    Dim dblPar As Double = cveFltSnd.GetParameterAtPoint(pnt3dCLs)
                                    Dim pnt3dInf As Point3d = cveSnd.GetPointAtParameter(dblPar)
                                    lstPlnDev.Add(ExtMath.Distance(pnt3d, pnt3dInf, False))
                                    ' Example: a sample at Z 100.000 matched to a point at Z
                                    ' 98.500 adds 1.500 here, and both 100.000 and 98.500 go into
                                    ' the elevation list. That list therefore holds two entries
                                    ' per sample.
                                    lstVerDev.Add(Math.Abs(pnt3d.Z - pnt3dInf.Z))
                                    lstAllElv.Add(pnt3d.Z)
                                    lstAllElv.Add(pnt3dInf.Z)
                                    ' Each pair is shown as a temporary line with dots at both
                                    ' ends; the DrawClear call at the start of the next run
                                    ' removes them.
                                    SupExtEditor.DrawLine(SupExtEditor.ActEdt, pnt3d, pnt3dInf, 1)
                                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, pnt3d, 5)
                                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, pnt3dInf, 5)
                                Next
                                trn.Commit()
                            End Using

                            SupExtEditor.EchoString(SupExtEditor.ActEdt, vbCrLf & "DS> Difference Results:", True)

                            ' Each statistics line is printed only when its list has entries, so a
                            ' primary curve yielding no sample points produces just the heading.
                            If lstPlnDev.Count > 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt,
                                                                                String.Format("DS> Deviation {0} Minimum, {1} Maximum, {2} Average, {3} Median",
                                                                                              GenDouble.Minimum(lstPlnDev).ToString("0.000"),
                                                                                              GenDouble.Maximum(lstPlnDev).ToString("0.000"),
                                                                                              GenDouble.Average(lstPlnDev).ToString("0.000"),
                                                                                              GenDouble.Median(lstPlnDev).ToString("0.000")), True)

                            ' These elevation statistics mix primary and secondary elevations in
                            ' one population.
                            If lstAllElv.Count > 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt,
                                                                            String.Format("DS> Elevation {0} Minimum, {1} Maximum, {2} Average, {3} Median",
                                                                                              GenDouble.Minimum(lstAllElv).ToString("0.000"),
                                                                                              GenDouble.Maximum(lstAllElv).ToString("0.000"),
                                                                                              GenDouble.Average(lstAllElv).ToString("0.000"),
                                                                                              GenDouble.Median(lstAllElv).ToString("0.000")), True)

                            If lstVerDev.Count > 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt,
                                                                            String.Format("DS> VertDiffs {0} Minimum, {1} Maximum, {2} Average, {3} Median",
                                                                                              GenDouble.Minimum(lstVerDev).ToString("0.000"),
                                                                                              GenDouble.Maximum(lstVerDev).ToString("0.000"),
                                                                                              GenDouble.Average(lstVerDev).ToString("0.000"),
                                                                                              GenDouble.Median(lstVerDev).ToString("0.000")), True)

                        End If

                    ' The transaction is opened before the surface prompt. If that selection is
                    ' not valid, nothing is committed and the transaction is discarded when the
                    ' Using block ends.
                    Case Is = "Surface"

                        Using trn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                            Dim surInf As Surfaces.SurfaceInfo = Surfaces.EditorSelect()
                            If surInf.ValRes = True Then
                                ' Unlike the Figure branch, points are taken straight from the 3D
                                ' curve, so each sample's own X and Y locate the surface elevation
                                ' lookup.
                                Dim cveFig As Curve = resFigPrm.ObjectId.GetObject(OpenMode.ForWrite)
                                Dim lstPntFig As List(Of Point3d) = SupExtCurve.Points(cveFig, New PointParms)
                                ' The grid is never placed on a form; it only serves as a table
                                ' for PromptOutput and is disposed right after.
                                Using datTbl As New DataGridView
                                    ' Without this, the grid would hold an extra blank editing row
                                    ' that would appear in the output.
                                    datTbl.AllowUserToAddRows = False
                                    datTbl.RowHeadersVisible = False
                                    datTbl.Columns.Add("COL000", "Station")
                                    datTbl.Columns.Add("COL001", "Northing")
                                    datTbl.Columns.Add("COL002", "Easting")
                                    datTbl.Columns.Add("COL003", "Figure")
                                    datTbl.Columns.Add("COL004", "Surface")
                                    datTbl.Columns.Add("COL005", "Difference")

                                    For Each pntFig As Point3d In lstPntFig
                                        ' Station is the length along the curve from its start to
                                        ' the sample point, so samples are listed in running
                                        ' distance.
                                        Dim dblSta As Double = cveFig.GetDistAtPoint(pntFig)
                                        Dim dblSurElv As Double = Surfaces.ElevAtPoint(pntFig, surInf.SurNam)

                                        ' Column order follows the headers above: Northing is
                                        ' taken from Y and Easting from X. The last value passes
                                        ' figure elevation first and surface elevation second to
                                        ' GenDouble.Subtract.
                                        datTbl.Rows.Add(
                                    dblSta.ToString("0.00"),
                                    pntFig.Y.ToString("0.00"),
                                    pntFig.X.ToString("0.00"),
                                    pntFig.Z.ToString("0.000"),
                                    dblSurElv.ToString("0.00"),
                                    GenDouble.Subtract(pntFig.Z, dblSurElv).ToString("0.000"))
                                    Next
                                    SupExtDataGrid.PromptOutput(datTbl)
                                End Using
                                trn.Commit()
                            End If
                        End Using

                End Select

            End If

        End If

    End Sub

    ''' <summary>
    ''' Gathers a figure, a reference line and a part count in that order, stopping silently if any
    ''' prompt is cancelled.
    ''' </summary>
    Public Sub DivideNumber()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Registry section name used to remember the last subdivide count.
        Dim strCom As String = "FigDivAre"
        Dim objLstTypVals As List(Of TypedValue) = Nothing
        Dim objPrpOptEnt As New PromptEntityOptions(vbCrLf & "DS> Select Figure: ")
        Dim objPrpResEnt As PromptEntityResult = Nothing
        Dim objLinPrp As PromptEntityOptions = Nothing
        Dim objLinRes As PromptEntityResult = Nothing
        Dim objPrpOptInt As PromptIntegerOptions = Nothing
        Dim objPrpResInt As PromptIntegerResult = Nothing

        objLstTypVals = New List(Of TypedValue) From {
                New TypedValue(0, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")
            }

        ' No class filter is set on this prompt, so any entity type can be picked and passed to
        ' SupExtEntity.
        objPrpResEnt = SupExtEditor.ActEdt.GetEntity(objPrpOptEnt)

        If objPrpResEnt.Status = PromptStatus.OK Then

            objLinPrp = New PromptEntityOptions(vbLf & "DS> Select Line: ")
            objLinPrp.SetRejectMessage(vbLf & "DS> Selection Error !")
            ' True demands an exact match, so only Line entities are accepted, not other curve
            ' types.
            objLinPrp.AddAllowedClass(GetType(Line), True)
            objLinRes = SupExtEditor.ActEdt.GetEntity(objLinPrp)

            If objLinRes.Status = PromptStatus.OK Then

                objPrpOptInt = New PromptIntegerOptions(vbCrLf & "DS> Subdivide Count:")
                ' The default count is the last saved value, or 5 when nothing has been stored
                ' yet.
                objPrpOptInt.DefaultValue = GenRegistry.RegGetValue("TaltaZa", strCom, "DivCnt", 5)
                objPrpResInt = SupExtEditor.ActEdt.GetInteger(objPrpOptInt)

                If objPrpResInt.Status = PromptStatus.OK Then

                    ' The count is saved only after a successful entry, so a cancelled prompt
                    ' keeps the previous default.
                    GenRegistry.RegPutValue("TaltaZa", strCom, "DivCnt", objPrpResInt.Value)

                    Dim objIdObj As ObjectId = objPrpResEnt.ObjectId
                    Dim objIdLin As ObjectId = objLinRes.ObjectId
                    Dim objPnt3d As Point3d = Nothing

                    Using objTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                        ' The figure is opened only for reading, since just its points and plan
                        ' area are taken from it.
                        Dim objEntObj As Entity = objIdObj.GetObject(OpenMode.ForRead)
                        Dim lstPnt3dCen As List(Of Point3d) = Nothing
                        Dim dblAreObj As Double = Nothing
                        lstPnt3dCen = SupExtEntity.Points(objEntObj, New PointParms)
                        dblAreObj = SupExtEntity.Area2D(objEntObj)

                        ' Example: a figure of 1000.0 square units with a count of 5 gives 200.0
                        ' per part.
                        Dim dblAreDiv As Double = GenDouble.DivideBy(dblAreObj, GenInteger.ToDouble(objPrpResInt.Value))  ' divide by given integer to get each area value 
                        Dim cveLin As Line = objIdLin.GetObject(OpenMode.ForWrite)
                        Dim dblAziLin As Double = ExtMath.Azimuth(cveLin.StartPoint, cveLin.EndPoint) ' get azimuth from given line 
                        ' Adding 270 and 90 to the line's azimuth gives the two directions
                        ' perpendicular to it. Example: a line at 30 degrees gives 300 and 120,
                        ' neither of which needs normalising.
                        Dim dblAziBeg As Double = dblAziLin + 270
                        dblAziBeg = GenMath.AzimuthNormal(dblAziBeg)
                        Dim dblAziEnd As Double = dblAziLin + 90
                        dblAziEnd = GenMath.AzimuthNormal(dblAziEnd)

                        If SupExtPoint3d.WhichSide(objPnt3d, cveLin.StartPoint, cveLin.EndPoint) = -1 Then


                        End If

                        ' Committing ends the transaction that holds the figure open for reading
                        ' and the line open for writing.
                        objTrn.Commit()
                    End Using

                End If

            End If

        End If

    End Sub

End Module
