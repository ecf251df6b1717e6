' Provides three figure-editing commands that each begin by selecting arcs, lines, mlines,
' polylines and splines, read every figure's vertices through GenFigures.GetData, and write
' changes back with GenFigures.SetData or SetElevList. Linear drops interior vertices where the
' path keeps nearly the same direction, Snap moves vertices onto nearby survey points, and TagEdit
' places temporary elevation labels at vertices and then loops on prompts for editing them. The
' prompt defaults for Linear and Snap are kept under the TaltaZa registry key between runs.
' TagEdit links each label to its figure and vertex through extended data, and it removes the
' labels and their registered application name when its loop ends.
Imports System.Drawing
Imports System.Windows.Forms

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports DotNetSupp

Partial Module FigCmdUtils

#Region "Vertex"

    Partial Public Class Vertex

        ''' <summary>
        ''' Removes every interior vertex whose incoming and outgoing directions differ by no more
        ''' than the entered tolerance, so the figure keeps its shape with fewer vertices.
        ''' </summary>
        Public Shared Sub Linear()
            SetCommandHelp(ActEdt, "")

            ' Registry section that holds this command's last tolerance, so the next run offers it
            ' as the default.
            Dim strRegSec As String = "FigVtxLin"

            ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
            Dim selFilter As SelectionFilter
            Dim crsFilter As New List(Of TypedValue)
            Dim selSet As PromptSelectionResult
            Dim psDopt As PromptDoubleOptions
            Dim psDres As PromptDoubleResult

            crsFilter.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE," &
                                         "LWPOLYLINE,SPLINE"))
            selFilter = New SelectionFilter(crsFilter.ToArray)
            selSet = ActEdt.GetSelection(selFilter)
            If selSet.Status = PromptStatus.OK Then
                psDopt = New PromptDoubleOptions(vbCrLf & "DS> Deflection Tolerance:")
                ' The default is 0.05 on first use. The new value is stored only after the prompt
                ' succeeds, so a cancelled prompt keeps the old default.
                psDopt.DefaultValue = RegGetValue("TaltaZa", strRegSec, "DefTol", 0.05)
                psDres = ActEdt.GetDouble(psDopt)
                If psDres.Status = PromptStatus.OK Then
                    RegPutValue("TaltaZa", strRegSec, "DefTol", psDres.Value)
                    Dim oIds As New List(Of ObjectId)(selSet.Value.GetObjectIds)
                    ' One transaction covers all selected figures, so an exception before Commit
                    ' leaves every figure unchanged, and Finally still disposes it.
                    Dim trans As Transaction = ActDbs.TransactionManager.StartTransaction
                    Try
                        Dim dblAzmPrv, dblAzmCur As Double
                        Dim ptePrv As New Point3d, pteCur As Point3d

                        Dim lstDelHit As List(Of Integer)
                        Dim ptsFig As List(Of Vertex3d)
                        Dim ctyObj As Entity
                        Dim idFig As ObjectId

                        For Each idFig In selSet.Value.GetObjectIds
                            lstDelHit = New List(Of Integer)
                            ctyObj = trans.GetObject(idFig, OpenMode.ForRead)
                            ptsFig = GenFigures.GetData(ctyObj)
                            ' The condition below skips the first and last vertex, so endpoints
                            ' are never removed and a figure with fewer than three vertices is
                            ' left as it is.
                            For iK As Integer = 0 To ptsFig.Count - 1
                                pteCur = ptsFig(iK).Point
                                If iK > 0 AndAlso iK < ptsFig.Count - 1 Then
                                    Dim pteNxt As Point3d = ptsFig(iK + 1).Point
                                    ' The azimuth back to the previous vertex is turned by 180
                                    ' degrees, which gives the direction the path would keep if it
                                    ' ran straight on. For example, 270 becomes 90, and if the
                                    ' azimuth to the next vertex is 90.03 with a tolerance of
                                    ' 0.05, the vertex is marked.
                                    dblAzmPrv = ExtMath.Azimuth(pteCur, ptePrv)
                                    Dim dblAzmRev As Double = GenMath.AzimuthNormal(
                                                              GenDouble.Add(dblAzmPrv, 180.0))
                                    dblAzmCur = ExtMath.Azimuth(pteCur, pteNxt)
                                    If GenDouble.FuzzEqual(dblAzmRev, dblAzmCur, psDres.Value) Then
                                        lstDelHit.Add(item:=iK)
                                    End If
                                End If
                                ' ptePrv comes from the unmodified list, so each test uses the
                                ' real neighbours even when the previous vertex is itself marked.
                                ' A straight run of five points therefore marks all three interior
                                ' points.
                                ptePrv = pteCur
                            Next

                            If lstDelHit.Count > 0 Then
                                ' When DisGlyTog is set, the removed vertices are shown as
                                ' temporary dots that stay on screen until GMCLEAR is used.
                                If DisGlyTog = True Then
                                    For Each iJ As Integer In lstDelHit
                                        DrawDot(ActEdt, ptsFig(iJ).Point, 4)
                                    Next
                                    EchoString(ActEdt, "DS> Use GMCLEAR to remove temporary markers !!!", True)
                                End If

                                ' Indices are removed from highest to lowest so earlier removals
                                ' do not shift later ones. With marks at 2 and 4, removing 2 first
                                ' would move the intended vertex from 4 to 3.
                                lstDelHit.Reverse()
                                For Each iJ As Integer In lstDelHit
                                    ptsFig.RemoveAt(iJ)
                                Next
                                GenFigures.SetData(ctyObj, ptsFig)
                            End If
                        Next

                        trans.Commit()
                    Finally
                        If trans IsNot Nothing Then trans.Dispose()
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Moves figure vertices onto the nearest survey point found within the snap tolerance, and
        ''' can also write each figure back unchanged when the Yes option is chosen.
        ''' </summary>
        Public Shared Sub Snap()
            SetCommandHelp(ActEdt, "")

            Dim strRegSec As String = "FigSnpPts"

            ' All figures share this one transaction. Commit runs even when a prompt is cancelled,
            ' and in that case nothing has been changed.
            Using trans As Transaction = ActDbs.TransactionManager.StartTransaction
                ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
                Dim selFilter As SelectionFilter
                Dim selSet As PromptSelectionResult
                Dim ssFilter As New List(Of TypedValue)
                ssFilter.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE," &
                                            "LWPOLYLINE,SPLINE"))
                selFilter = New SelectionFilter(ssFilter.ToArray)
                selSet = ActEdt.GetSelection(selFilter)
                If selSet.Status = PromptStatus.OK Then
                    Dim psDops As New PromptDistanceOptions(vbCrLf & "DS> Snap Tolerance:")
                    ' A zero tolerance is allowed, and then only vertices that lie exactly on a
                    ' survey point are moved.
                    psDops.AllowZero = True
                    psDops.DefaultValue = RegGetValue("TaltaZa", strRegSec, "TolVal", 0.01)
                    Dim psDblRes As PromptDoubleResult = ActEdt.GetDistance(psDops)
                    If psDblRes.Status = PromptStatus.OK Then
                        Dim psKeyOpt As _
                            PromptKeywordOptions = New PromptKeywordOptions(vbCrLf &
                                                   "DS> Grade Remaining Points:")
                        psKeyOpt.Keywords.Add("Yes")
                        psKeyOpt.Keywords.Add("No")
                        psKeyOpt.Keywords.Default = RegGetValue("TaltaZa", strRegSec, "GrdOpt", "No")
                        Dim psResult As PromptResult = ActEdt.GetKeywords(psKeyOpt)
                        If psResult.Status = PromptStatus.OK Or
                           psResult.Status = PromptStatus.Keyword Then
                            ' Both defaults are stored only once all three prompts have succeeded.
                            RegPutValue("TaltaZa", strRegSec, "TolVal", psDblRes.Value)
                            RegPutValue("TaltaZa", strRegSec, "GrdOpt", psResult.StringResult)
                            Dim olsFigs() As ObjectId = selSet.Value.GetObjectIds
                            For Each oId As ObjectId In olsFigs
                                Dim blAlter As Boolean = False
                                Dim objFig As Entity = trans.GetObject(oId, OpenMode.ForWrite)
                                ' The extents are grown by 1.1 times the tolerance so survey
                                ' points near an edge vertex are still gathered. With a tolerance
                                ' of 0.01, the box grows by 0.011.
                                Dim xtRange As Extents3d = objFig.GeometricExtents.ExpandBy(psDblRes.Value * 1.1)
                                Dim ptsList As List(Of SurveyPoint) = Points.GetCrossing(xtRange)

                                Dim lstFigp As List(Of Vertex3d) = GenFigures.GetData(objFig)
                                For Each figp As Vertex3d In lstFigp
                                    Dim pteFnd As New Point3d
                                    ' If no survey point lies in the box, dblMin stays at
                                    ' MaxValue, the tolerance test below fails, and the vertex
                                    ' keeps its position.
                                    Dim dblMin As Double = Double.MaxValue
                                    For Each surPnt As SurveyPoint In ptsList
                                        Dim dblPdp As Double = SupExtPoint3d.DistanceTo(figp.Point, surPnt.Location, False)
                                        ' The strict comparison means that when two points are
                                        ' equally close, the first one found is kept.
                                        If dblPdp < dblMin Then
                                            pteFnd = surPnt.Location
                                            dblMin = dblPdp
                                        End If
                                    Next
                                    If dblMin <= psDblRes.Value Then
                                        figp.Point = pteFnd
                                        blAlter = True
                                    End If
                                Next

                                ' With Yes, the vertex list is written back even when no vertex
                                ' moved. If a vertex did move, the blAlter test below writes it a
                                ' second time.
                                If psResult.StringResult = "Yes" Then
                                    GenFigures.SetData(objFig, lstFigp)
                                End If

                                If blAlter Then GenFigures.SetData(objFig, lstFigp)
                            Next
                        End If
                    End If
                End If
                trans.Commit()
            End Using
        End Sub

#End Region

        ''' <summary>
        ''' Labels every vertex of the selected figures with its elevation, then loops so the user
        ''' can edit elevations by picking labels or use the keywords to copy, reformat, move or
        ''' rotate labels. All labels are erased when the loop ends.
        ''' </summary>
        Public Shared Sub TagEdit()
            SetCommandHelp(ActEdt, "")

            ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
            Dim selFilter As SelectionFilter
            Dim crsFilter As New List(Of TypedValue)
            crsFilter.Add(New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE," &
                                         "LWPOLYLINE,SPLINE"))
            selFilter = New SelectionFilter(crsFilter.ToArray)
            Dim selSet As PromptSelectionResult = ActEdt.GetSelection(selFilter)
            If selSet.Status = PromptStatus.OK Then
                ' Registered application name under which each label's extended data is stored.
                ' The Move and Rotate filters also use it to accept only labels.
                Dim strAppNam As String = "DSMW_TEMPTAG"
                Dim ssTags As New List(Of ObjectId)
                ' The drawing's LUPREC setting supplies the starting number of decimals for the
                ' label text.
                Dim iPrec As Integer = Bricscad.ApplicationServices.Application.GetSystemVariable("LUPREC")
                Dim dbTrans As Transaction = ActDbs.TransactionManager.StartTransaction
                Try
                    Dim mtsPt0 As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
                    ' The application name must be registered before extended data can be attached
                    ' under it.
                    RegAppAdd(ActDbs, strAppNam)
                    For Each olsFig As ObjectId In selSet.Value.GetObjectIds
                        Dim entFig As Entity = olsFig.GetObject(OpenMode.ForRead)
                        Dim ltsVert As List(Of Point3d) = Vertex3dList.Points(GenFigures.GetData(entFig))
                        For iJ As Integer = 0 To ltsVert.Count - 1
                            Using txtMt01 As New MText
                                txtMt01.SetDatabaseDefaults()
                                txtMt01.Location = ltsVert(iJ)
                                ' Shows Z with iPrec decimals. For example, with LUPREC 3 an
                                ' elevation of 12.5 is shown as "12.500".
                                txtMt01.Contents = ltsVert(iJ).Z.ToString("F" & iPrec.ToString)
                                mtsPt0.AppendEntity(txtMt01)
                                dbTrans.AddNewlyCreatedDBObject(txtMt01, True)
                                Dim iVals(2) As Short
                                Dim vVals(2) As Object
                                ' Extended data layout: the application name, the figure's handle,
                                ' and the vertex index. The pick branch reads these back as
                                ' vObjs(1) and vObjs(2).
                                iVals(0) = 1001 : vVals(0) = strAppNam
                                iVals(1) = 1005 : vVals(1) = olsFig.Handle
                                iVals(2) = 1071 : vVals(2) = iJ
                                XdataSet(txtMt01, iVals, vVals)
                                ' Keeps every label id so the Decimals keyword can rewrite the
                                ' labels and the cleanup can erase them.
                                ssTags.Add(txtMt01.ObjectId)
                            End Using
                        Next
                    Next
                    dbTrans.Commit()
                Finally
                    If dbTrans IsNot Nothing Then dbTrans.Dispose()
                End Try

                ' The outer Finally runs the cleanup even if the prompt loop throws, so labels are
                ' not left in the drawing.
                Try
                Dim blNocont As Boolean = False
                While blNocont = False
                    Dim psEopt As New PromptEntityOptions(vbLf & "DS> Select Tag or :")
                    psEopt.Keywords.Add("Copy")
                    psEopt.Keywords.Add("Decimals")
                    psEopt.Keywords.Add("Move")
                    psEopt.Keywords.Add("Rotate")
                    psEopt.Keywords.Add("eXit")
                    psEopt.Keywords.Default = "eXit"
                    psEopt.SetRejectMessage("DS> Selected Object Was Not Mtext !!!")
                    ' Only MText can be picked. Other objects are rejected with the message set
                    ' above, and the prompt repeats.
                    psEopt.AddAllowedClass(GetType(MText), True)
                    psEopt.AllowNone = True
                    ' Any status other than OK or Keyword, such as a cancel, reaches the Else
                    ' branch and ends the loop.
                    Dim psEres As PromptEntityResult = ActEdt.GetEntity(psEopt)

                    If psEres.Status = PromptStatus.OK Then
                        Dim dbTrns As Transaction = ActDbs.TransactionManager.StartTransaction
                        Try
                            Dim oIdTxt As ObjectId = psEres.ObjectId
                            Dim txtObj As MText = oIdTxt.GetObject(OpenMode.ForWrite)
                            Dim iValT() As Short = Nothing
                            Dim vObjs() As Object = Nothing
                            txtObj.XdataGet(strAppNam, iValT, vObjs)
                            ' A picked MText without this extended data leaves the transaction
                            ' uncommitted. It is disposed in Finally, and the loop asks again.
                            If vObjs Is Nothing Then Exit Try
                            ' The stored handle is turned back into the figure's ObjectId, and the
                            ' stored index selects which elevation to change.
                            Dim oIdFig As ObjectId = ObjMix2Oid(vObjs(1))
                            Dim ctyFig As Entity = oIdFig.GetObject(OpenMode.ForRead)
                            Dim lstElev As List(Of Double) = Vertex3dList.Elevations(GenFigures.GetData(ctyFig))
                            Dim iPos As Integer = vObjs(2)
                            Dim psDopt As New PromptDoubleOptions(vbCrLf & "DS> New Elevation:")
                            ' The prompt offers the figure's current elevation at that vertex, so
                            ' pressing Enter keeps it.
                            psDopt.DefaultValue = lstElev(iPos)
                            Dim psDres As PromptDoubleResult = ActEdt.GetDouble(psDopt)
                            If psDres.Status = PromptStatus.OK Then
                                lstElev(iPos) = psDres.Value
                                ' The whole elevation list is written back with only the entry at
                                ' iPos replaced.
                                GenFigures.SetElevList(ctyFig, lstElev)
                                txtObj.Contents = psDres.Value.ToString("F" & iPrec.ToString)
                                txtObj.Location.SetElevAbsolute(psDres.Value)
                            End If
                            dbTrns.Commit()
                        Finally
                            If dbTrns IsNot Nothing Then dbTrns.Dispose()
                        End Try
                    ElseIf psEres.Status = PromptStatus.Keyword Then
                        Select Case psEres.StringResult
                            Case "Copy"
                                Dim psPopt As New PromptPointOptions(vbCrLf & "DS> Copy Point Elev:")
                                Dim psPres As PromptPointResult = ActEdt.GetPoint(psPopt)
                                If psPres.Status = PromptStatus.OK Then
                                    Clipboard.Clear()
                                    ' Puts the picked point's Z on the Windows clipboard so it can
                                    ' be pasted elsewhere.
                                    Clipboard.SetText(psPres.Value.Z)
                                    EchoString(ActEdt, "DS> Value of (" & psPres.Value.Z &
                                               ") copyied to clipboard", True)
                                End If

                            Case "Decimals"
                                Dim psIopt As New PromptIntegerOptions(vbCrLf & "DS> Decimal Places:")
                                psIopt.DefaultValue = iPrec
                                Dim psIres As PromptIntegerResult = ActEdt.GetInteger(psIopt)
                                If psIres.Status = PromptStatus.OK Then
                                    ' The labels are rewritten only when the count changes. The
                                    ' new iPrec also applies to later elevation edits in this
                                    ' loop.
                                    If psIres.Value <> iPrec Then
                                        iPrec = psIres.Value
                                        Dim txtTrans As Transaction = ActDbs.TransactionManager.StartTransaction
                                        Try
                                            For Each oIdTxt As ObjectId In ssTags
                                                Dim txtEnt As MText = oIdTxt.GetObject(OpenMode.ForWrite)
                                                ' Each label's text is rebuilt from the Z of its own
                                                ' location, not from the figure.
                                                txtEnt.Contents = txtEnt.Location.Z.ToString("F" &
                                                                                             iPrec.ToString)
                                            Next
                                            txtTrans.Commit()
                                        Finally
                                            If txtTrans IsNot Nothing Then txtTrans.Dispose()
                                        End Try
                                    End If
                                End If

                            Case "Move"
                                Dim crsFom As New List(Of TypedValue)
                                ' Accepts only MText carrying this command's extended data, so
                                ' only labels can be moved.
                                crsFom.Add(New TypedValue(DxfCode.Start, "MTEXT"))
                                crsFom.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, strAppNam))
                                Dim ssFom As New SelectionFilter(crsFom.ToArray)
                                Dim ssRes As PromptSelectionResult = ActEdt.GetSelection(ssFom)
                                If ssRes.Status = PromptStatus.OK Then
                                    Dim psPop1 As New PromptPointOptions(vbCrLf & "DS> Starting Point:")
                                    Dim psPre1 As PromptPointResult = ActEdt.GetPoint(psPop1)
                                    If psPre1.Status = PromptStatus.OK Then
                                        Dim mvTran As Transaction = ActDbs.TransactionManager.StartTransaction
                                        Try
                                            ' DragMove moves the selected labels from the starting
                                            ' point while the user drags, inside the transaction
                                            ' that is committed next.
                                            DragMove(ActEdt, ssRes.Value, psPre1.Value)
                                            mvTran.Commit()
                                        Finally
                                            If mvTran IsNot Nothing Then mvTran.Dispose()
                                        End Try
                                    End If
                                End If

                            Case "Rotate"
                                Dim crsRot As New List(Of TypedValue)
                                crsRot.Add(New TypedValue(DxfCode.Start, "MTEXT"))
                                crsRot.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, strAppNam))
                                Dim ssRot As New SelectionFilter(crsRot.ToArray)
                                Dim ssRes As PromptSelectionResult = ActEdt.GetSelection(ssRot)
                                If ssRes.Status = PromptStatus.OK Then
                                    Dim pdRot As New PromptDoubleOptions(vbCrLf & "DS> New Angle (Azimuth):")
                                    Dim dbRot As PromptDoubleResult = ActEdt.GetDouble(pdRot)
                                    If dbRot.Status = PromptStatus.OK Then
                                        ' The entered value is an azimuth and is converted with
                                        ' GenMath.Azimuth2Math before it is applied as the MText
                                        ' rotation.
                                        Dim dblAng As Double = GenMath.Azimuth2Math(dbRot.Value)
                                        Dim rtTran As Transaction = ActDbs.TransactionManager.StartTransaction
                                        Try
                                            For Each oIds As ObjectId In ssRes.Value.GetObjectIds
                                                Dim mtxObj As MText = oIds.GetObject(OpenMode.ForWrite)
                                                mtxObj.Rotation = dblAng
                                            Next
                                            rtTran.Commit()
                                        Finally
                                            If rtTran IsNot Nothing Then rtTran.Dispose()
                                        End Try
                                    End If
                                End If

                            Case "eXit"
                                blNocont = True
                        End Select
                    Else
                        blNocont = True
                    End If
                End While
                Finally

                ' Erases every label created by this run in its own transaction.
                Dim dbTran As Transaction = ActDbs.TransactionManager.StartTransaction
                Try
                    ObjectErase(ActDbs, ssTags)
                    dbTran.Commit()
                Finally
                    If dbTran IsNot Nothing Then dbTran.Dispose()
                End Try
                ' Runs after the erase is committed, so the application name is deleted only once
                ' the labels carrying it are gone.
                Dim tnTran As Transaction = ActDbs.TransactionManager.StartTransaction
                Try
                    RegAppDel(ActDbs, strAppNam)
                    tnTran.Commit()
                Finally
                    If tnTran IsNot Nothing Then tnTran.Dispose()
                End Try
                End Try
            End If
        End Sub

    End Class

End Module
