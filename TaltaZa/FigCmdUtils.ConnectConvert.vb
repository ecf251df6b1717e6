' Provides two drafting commands that turn existing geometry into new figures in model space.
' Connect asks for survey points, a start location and comma-separated description patterns; for
' each pattern it chains the matching points by repeatedly taking the nearest unused one, then
' draws a 3D polyline through them. Convert asks for arcs, lines, multilines, polylines and
' splines, reports their types, and then asks for a target kind. The chosen kind is stored in the
' registry and becomes the next default. Convert rebuilds each entity as that kind from its vertex
' data, copies entity data onto the result and erases converted originals when DELOBJ is set.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

Partial Module FigCmdUtils

    Public Sub Connect()
        Call SupExtEditor.SetCommandHelp(ActEdt, "")
        ' Connect does nothing more unless at least one point is selected.
        Dim pts As List(Of SurveyPoint) = Points.SelectPoints("")
        If pts.Count > 0 Then
            Dim PNOS As New Bricscad.EditorInput.PromptPointOptions(vbCrLf + "DS> Pick Near Starting Point: ")
            Dim PNOR As Bricscad.EditorInput.PromptPointResult = ActEdt.GetPoint(PNOS)
            If PNOR.Status = Bricscad.EditorInput.PromptStatus.OK Then
                Dim XtrInp As New List(Of String)
                Dim UsrOpt As New PromptStringOptions(vbCrLf + "DS> Description Match(s):")
                Dim UsrRes As PromptResult = ActEdt.GetString(UsrOpt)
                If UsrRes.Status = PromptStatus.OK Then
                    ' Each comma-separated piece becomes its own pattern, so "KERB,FENCE" produces
                    ' two independent polylines.
                    XtrInp.AddRange(UsrRes.StringResult.Split(","c))
                Else
                    ' When the prompt is not completed, the single pattern "?" is used; inside the
                    ' Like test it becomes "*?*", which matches any description with at least one
                    ' character.
                    XtrInp.Add("?")
                End If
                Dim nllObjs As New List(Of ObjectId)
                Dim TrxMgr As TransactionManager = ActDbs.TransactionManager
                Using Trx As Transaction = TrxMgr.StartTransaction
                    Dim btr As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
                    ' gotIdx is reset for every pattern, so a point matching several patterns can
                    ' appear in several polylines.
                    For Each Ext As String In XtrInp
                        Dim vrts As New List(Of Point3d)
                        Dim tmpLoc As Point3d = PNOR.Value
                        Dim maxRep As Boolean = False
                        Dim gotIdx As New List(Of Integer)
                        ' Greedy nearest-neighbour chaining from the picked location: starting at
                        ' (0,0) with matches A(1,0), B(5,0) and C(2,0), the order is A (distance
                        ' 1), C (1 from A), then B (3 from C).
                        Do While Not maxRep
                            Dim nxtIdx As Integer = -1
                            Dim nxtLoc As Point3d
                            Dim nxtDst As Double = Double.MaxValue
                            For i As Integer = 0 To pts.Count - 1
                                If Not gotIdx.Contains(i) Then
                                    Dim ptn As SurveyPoint = pts(i)
                                    ' This is a VB Like pattern, so characters such as ?, #, * and
                                    ' [ in the typed text act as wildcards rather than literals.
                                    If ptn.FullDescription Like ("*" & Ext & "*") Then
                                        Dim nwDst As Double = SupExtPoint3d.DistanceTo(tmpLoc, ptn.Location, False)
                                        ' The strict comparison keeps the lower index when two
                                        ' candidates are equally distant.
                                        If nwDst < nxtDst Then
                                            nxtLoc = ptn.Location
                                            nxtIdx = i
                                            nxtDst = nwDst
                                        End If
                                    End If
                                End If
                            Next
                            If nxtIdx > -1 Then
                                gotIdx.Add(nxtIdx)
                                vrts.Add(nxtLoc)
                                tmpLoc = nxtLoc
                            Else
                                ' The loop ends once no unused matching point is left, so every
                                ' matching point ends up in the chain.
                                maxRep = True
                            End If
                        Loop
                        ' A single match or no match gives no polyline, because a polyline needs
                        ' at least two vertices.
                        If vrts.Count > 1 Then
                            Using nwp3d As New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(vrts), False)
                                nwp3d.SetDatabaseDefaults()
                                btr.AppendEntity(nwp3d)
                                Trx.AddNewlyCreatedDBObject(nwp3d, True)
                                nllObjs.Add(nwp3d.ObjectId)
                            End Using
                        End If
                    Next
                    Trx.Commit()
                End Using
            End If
        End If
    End Sub

    Public Sub Convert()
        Call SupExtEditor.SetCommandHelp(ActEdt, "")
        ' Registry section name under which the last chosen conversion type is kept.
        Dim CnvTyp As String = "FigCnvTyp"
        ActEdt.WriteMessage(vbLf + "DS> Select Figures ...")
        ' The filter limits the selection to the entity types the conversion can read vertex data
        ' from.
        Dim Flt As New SelectionFilter(New List(Of TypedValue)(New TypedValue() {New TypedValue(DxfCode.Start, "ARC,LINE,MLINE,POLYLINE,LWPOLYLINE,SPLINE")}).ToArray)
        Dim slr As PromptSelectionResult = ActEdt.GetSelection(Flt)
        If slr.Status = PromptStatus.OK Then
            Dim bnmObjs As New List(Of String)
            Dim slcCls As New List(Of String)
            Dim slcIds As New ObjectIdCollection(slr.Value.GetObjectIds)
            Dim TrxMgr As TransactionManager = ActDbs.TransactionManager
            ' This first transaction only reads the selection to list the distinct type names in
            ' the echo; nothing is changed.
            Using Trx As Transaction = TrxMgr.StartTransaction
                For Each slcId As ObjectId In slcIds
                    Dim bnmObj As Entity = Trx.GetObject(slcId, OpenMode.ForRead)
                    GenStrings.CheckAdd(bnmObjs, GenStrings.SplitLast(bnmObj.GetType.ToString, ""))
                Next
                Trx.Commit()
            End Using
            SupExtEditor.EchoString(ActEdt, "DS> Selected Types: " & GenStrings.Joined(bnmObjs, ","), True)
            Dim PtnOps As New PromptKeywordOptions(vbCrLf + "DS> Convert to ")
            PtnOps.Keywords.Add("2dPoly")
            PtnOps.Keywords.Add("3dPoly")
            PtnOps.Keywords.Add("Mline")
            PtnOps.Keywords.Add("Spline")
            ' The default keyword is the last saved choice, or 2dPoly the first time.
            PtnOps.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", CnvTyp, "CnvOpt", "2dPoly")
            Dim PtnRes As PromptResult = ActEdt.GetKeywords(PtnOps)
            ' Both statuses are accepted so that either route to a keyword answer reaches the
            ' conversion.
            If PtnRes.Status = PromptStatus.OK Or PtnRes.Status = Bricscad.EditorInput.PromptStatus.Keyword Then
                Dim cnvObjs As New List(Of ObjectId)
                ' This value is passed to the arc subdivision below and controls how many
                ' intermediate points an arc gets.
                Dim arcPpd As Double = MapDefault.GenMidOrd
                GenRegistry.RegPutValue("TaltaZa", CnvTyp, "CnvOpt", PtnRes.StringResult)
                Using Trx As Transaction = ActDbs.TransactionManager.StartTransaction
                    Dim btr As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
                    For Each slcId As ObjectId In slcIds
                        Dim objId As ObjectId = slcId
                        Dim cnvId As ObjectId = ObjectId.Null
                        Dim prtEnt As Entity = Trx.GetObject(objId, OpenMode.ForWrite)
                        Dim vxLst As List(Of Vertex3d) = GenFigures.GetData(prtEnt)
                        ' An arc's vertex list is replaced by its start point, the intermediate
                        ' points from ExtCircularArc.Points and its end point, giving straight
                        ' segments that approximate the curve.
                        If objId.ObjectClass.Name = "AcDbArc" Then  ' Need to sub- divide Arc
                            Dim prtArc As Arc = prtEnt
                            Using cvfArc As New CircularArc3d(prtArc.StartPoint, SupExtArc.MidPoint(prtArc), prtArc.EndPoint)
                                vxLst = New List(Of Vertex3d)
                                vxLst.Add(New Vertex3d(cvfArc.StartPoint))
                                For Each tmpPnt As Point3d In ExtCircularArc.Points(cvfArc, arcPpd)
                                    vxLst.Add(New Vertex3d(tmpPnt))
                                Next
                                vxLst.Add(New Vertex3d(cvfArc.EndPoint))
                            End Using
                        End If
                        ' The closed state is read from the source entity and applied to each
                        ' result type.
                        Dim ClsPly As Boolean = SupExtEntity.IsClosed(prtEnt)
                        ' Matching on the upper-cased keyword makes the comparison independent of
                        ' its case.
                        Select Case PtnRes.StringResult.ToUpper
                            Case "2DPOLY"
                                ' Entities already of the target class are skipped; cnvId then
                                ' stays ObjectId.Null and the entity is not added to cnvObjs, so
                                ' it is not erased.
                                If objId.ObjectClass.Name <> "AcDbPolyline" Then
                                    Using nwPly As New Polyline(vxLst.Count)
                                        nwPly.SetPropertiesFrom(prtEnt)
                                        For ilk As Integer = 0 To vxLst.Count - 1
                                            ' To2D drops the Z value, while each vertex keeps its
                                            ' bulge so curved segments survive the conversion.
                                            Call nwPly.AddVertexAt(ilk, SupExtPoint3d.To2D(vxLst(ilk).Point), vxLst(ilk).Bulge, 0, 0)
                                        Next
                                        nwPly.Closed = ClsPly
                                        ' Plinegen keeps linetype patterns continuous across
                                        ' vertices instead of restarting at each one.
                                        nwPly.Plinegen = True
                                        Call btr.AppendEntity(nwPly)
                                        Call Trx.AddNewlyCreatedDBObject(nwPly, True)
                                        cnvId = nwPly.ObjectId
                                    End Using
                                    cnvObjs.Add(objId)
                                End If
                            Case "3DPOLY"
                                If objId.ObjectClass.Name <> "AcDb3dPolyline" Then
                                    Using nwPl3 As New Polyline3d(Poly3dType.SimplePoly, Vertex3dList.ToCollection(vxLst), ClsPly)
                                        nwPl3.SetPropertiesFrom(prtEnt)
                                        Call btr.AppendEntity(nwPl3)
                                        Call Trx.AddNewlyCreatedDBObject(nwPl3, True)
                                        ' Vertex data is applied only after the polyline has been
                                        ' added to model space and the transaction.
                                        Call GenFigures.SetData(nwPl3, vxLst)
                                        cnvId = nwPl3.ObjectId
                                    End Using
                                    cnvObjs.Add(objId)
                                End If
                            Case "MLINE"
                                If objId.ObjectClass.Name <> "AcDbMline" Then
                                    Using nwMln As New Mline
                                        nwMln.SetPropertiesFrom(prtEnt)
                                        ' A multiline takes the current multiline style and the
                                        ' CMLSCALE scale with a Z-axis normal, and uses only
                                        ' vertex points, so bulges are lost.
                                        nwMln.Style = ActDbs.CmlstyleID
                                        nwMln.Scale = Application.GetSystemVariable("CMLSCALE")
                                        nwMln.Normal = Vector3d.ZAxis
                                        For ilk As Integer = 0 To vxLst.Count - 1
                                            Call nwMln.AppendSegment(vxLst(ilk).Point)
                                        Next
                                        nwMln.IsClosed = ClsPly
                                        Call btr.AppendEntity(nwMln)
                                        Call Trx.AddNewlyCreatedDBObject(nwMln, True)
                                        cnvId = nwMln.ObjectId
                                    End Using
                                    cnvObjs.Add(objId)
                                End If
                            Case "SPLINE"
                                If objId.ObjectClass.Name <> "AcDbSpline" Then
                                    ' The spline is built through the vertex points, with 4 and 0
                                    ' passed as order and fit tolerance; only points are passed,
                                    ' so bulges are not used.
                                    Using nwSpn As New Spline(Vertex3dList.ToCollection(vxLst), 4, 0)
                                        nwSpn.SetPropertiesFrom(prtEnt)
                                        Call btr.AppendEntity(nwSpn)
                                        Call Trx.AddNewlyCreatedDBObject(nwSpn, True)
                                        cnvId = nwSpn.ObjectId
                                    End Using
                                    cnvObjs.Add(objId)
                                End If
                        End Select
                        ' Entity data goes from the source to the new entity for every selected
                        ' item, including skipped ones.
                        Call EntityData.CopyData(objId, cnvId)
                    Next
                    ' Originals are erased only when DELOBJ is positive, and the erasure covers
                    ' only items that were actually converted; it runs inside the same transaction
                    ' before the commit.
                    If Application.GetSystemVariable("DELOBJ") > 0 Then
                        Call SupExtDatabase.ObjectErase(ActDbs, cnvObjs)
                    End If
                    Trx.Commit()
                End Using
            End If
        End If
    End Sub

End Module
