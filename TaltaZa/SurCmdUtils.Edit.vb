Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

Partial Public Module SurCmdUtils

    ''' <summary>Key of a point in plan, to the sixth decimal</summary>
    Private Function PlanKey(KeyPnt As Point3d) As String
        Return Math.Round(KeyPnt.X, 6).ToString("R") & "," & Math.Round(KeyPnt.Y, 6).ToString("R")
    End Function

    ''' <summary>Key of a triangle edge, the same either way round</summary>
    Private Function EdgeKey(PntOne As Point3d, PntTwo As Point3d) As String
        Dim KeyOne As String = PlanKey(PntOne), KeyTwo As String = PlanKey(PntTwo)
        Return If(String.CompareOrdinal(KeyOne, KeyTwo) < 0, KeyOne & "|" & KeyTwo, KeyTwo & "|" & KeyOne)
    End Function

    ''' <summary>Return the edges that only one triangle has: the outer boundary and the rims of holes</summary>
    Private Function OuterEdges(TriLst As List(Of Triangle)) As List(Of Segment)
        Dim EdgDic As New Dictionary(Of String, Segment)
        Dim EdgCnt As New Dictionary(Of String, Integer)
        For Each CurTri As Triangle In TriLst
            For EdgIdx As Integer = 0 To 2
                Dim CurKey As String = EdgeKey(CurTri(EdgIdx), CurTri((EdgIdx + 1) Mod 3))
                If EdgCnt.ContainsKey(CurKey) Then
                    EdgCnt(CurKey) += 1
                Else
                    EdgCnt.Add(CurKey, 1)
                    EdgDic.Add(CurKey, New Segment(CurTri(EdgIdx), CurTri((EdgIdx + 1) Mod 3)))
                End If
            Next
        Next
        Return EdgCnt.Where(Function(CurEdg) CurEdg.Value = 1).Select(Function(CurEdg) EdgDic(CurEdg.Key)).ToList
    End Function

    ''' <summary>SurDrwBnd: the boundaries of a surface (outside and holes) drawn as closed 3D polylines</summary>
    Public Sub DrawBoundary()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim BndLst As List(Of List(Of Point3d)) = TinSurface.JoinSegments(OuterEdges(SurfaceTriangles(SurNam)))
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            For Each BndPts As List(Of Point3d) In BndLst
                ' * A joined loop repeats its first point at the end
                If BndPts.Count > 2 AndAlso PlanKey(BndPts(0)) = PlanKey(BndPts(BndPts.Count - 1)) Then BndPts.RemoveAt(BndPts.Count - 1)
                Dim BndPl3 As New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(BndPts), True)
                BndPl3.SetDatabaseDefaults()
                MdlSpc.AppendEntity(BndPl3)
                ActTrn.AddNewlyCreatedDBObject(BndPl3, True)
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(ActEdt, "DS> " & BndLst.Count & " Surface Boundaries Drawn", True)

    End Sub

    ''' <summary>
    ''' SurConLab: contours labelled with their elevations where a line picked across them crosses
    ''' them, the text along the contour and centred on it, TEXTSIZE high.
    ''' </summary>
    Public Sub ContourLabels()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        ActEdt.WriteMessage(vbLf & "DS> Select Contours: ")
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "LWPOLYLINE,POLYLINE,LINE,ARC")})
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim BegRes As PromptPointResult = ActEdt.GetPoint(vbLf & "DS> Label Line Start: ")
        If BegRes.Status <> PromptStatus.OK Then Exit Sub
        Dim EndOpt As New PromptPointOptions(vbLf & "DS> Label Line End: ")
        EndOpt.BasePoint = BegRes.Value
        EndOpt.UseBasePoint = True
        Dim EndRes As PromptPointResult = ActEdt.GetPoint(EndOpt)
        If EndRes.Status <> PromptStatus.OK Then Exit Sub
        Dim LabCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Using LabLin As New Line(SupExtPoint3d.Flattened(BegRes.Value, 0), SupExtPoint3d.Flattened(EndRes.Value, 0))
                For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim CntCrv As Curve = EntOid.GetObject(OpenMode.ForRead)
                    Dim IntCol As New Point3dCollection
                    LabLin.IntersectWith(CntCrv, Intersect.OnBothOperands, IntCol, IntPtr.Zero, IntPtr.Zero)
                    ' * A contour is level: its start gives its elevation
                    Dim CntElv As Double = CntCrv.StartPoint.Z
                    For Each IntPnt As Point3d In IntCol
                        Dim CrvPnt As Point3d = CntCrv.GetClosestPointTo(SupExtPoint3d.Flattened(IntPnt, CntElv), False)
                        Dim TanVec As Vector3d = CntCrv.GetFirstDerivative(CrvPnt)
                        ' * Text reads from the left or from below
                        Dim TxtRot As Double = Math.Atan2(TanVec.Y, TanVec.X)
                        If TxtRot > Math.PI / 2 + 0.000001 Then TxtRot -= Math.PI
                        If TxtRot <= -Math.PI / 2 + 0.000001 Then TxtRot += Math.PI
                        Dim LabTxt As New DBText
                        LabTxt.SetDatabaseDefaults()
                        LabTxt.TextString = CntElv.ToString("0.##")
                        LabTxt.Height = SupExtDatabase.ActDbs.Textsize
                        LabTxt.Rotation = TxtRot
                        LabTxt.Position = CrvPnt
                        LabTxt.HorizontalMode = TextHorizontalMode.TextCenter
                        LabTxt.VerticalMode = TextVerticalMode.TextVerticalMid
                        LabTxt.AlignmentPoint = CrvPnt
                        MdlSpc.AppendEntity(LabTxt)
                        ActTrn.AddNewlyCreatedDBObject(LabTxt, True)
                        LabCnt += 1
                    Next
                Next
            End Using
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(ActEdt, "DS> " & LabCnt & " Contour Labels Placed", True)

    End Sub

    ''' <summary>Ask for a point on a surface until Enter; Nothing when ended, a cancel ends the command</summary>
    Private Function PickOnSurface(PmtStr As String, ByRef PckPnt As Point3d) As PromptStatus
        Dim PntOpt As New PromptPointOptions(vbLf & "DS> " & PmtStr & " <Done>: ")
        PntOpt.AllowNone = True
        Dim PntRes As PromptPointResult = ActEdt.GetPoint(PntOpt)
        If PntRes.Status = PromptStatus.OK Then PckPnt = PntRes.Value
        Return PntRes.Status
    End Function

    ''' <summary>
    ''' SurFacCmd: triangles of a surface edited one pick after another: Delete removes the
    ''' triangle picked, Flip turns the edge of the picked triangle nearest the pick, shared with
    ''' another triangle, into the other diagonal of the two (where the two make a convex shape).
    ''' </summary>
    Public Sub FaceCmds()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim KeyOpt As New PromptKeywordOptions(vbLf & "DS> Face Edit [Delete/Flip]: ")
        KeyOpt.Keywords.Add("Delete")
        KeyOpt.Keywords.Add("Flip")
        KeyOpt.Keywords.Default = "Delete"
        KeyOpt.AllowNone = True
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK AndAlso KeyRes.Status <> PromptStatus.None Then Exit Sub
        Dim FlpEdg As Boolean = KeyRes.StringResult = "Flip"
        Dim TriLst As List(Of Triangle) = SurfaceTriangles(SurNam)
        Dim EdtCnt As Integer = 0
        Dim PckPnt As Point3d
        Do
            Dim PckSta As PromptStatus = PickOnSurface(If(FlpEdg, "Pick Near Edge", "Pick Triangle"), PckPnt)
            If PckSta = PromptStatus.None Then Exit Do
            If PckSta <> PromptStatus.OK Then Exit Sub
            Dim CurTri As Triangle = TriLst.FirstOrDefault(Function(ChkTri) ChkTri.Encloses(PckPnt, True))
            If CurTri Is Nothing Then
                SupExtEditor.EchoString(ActEdt, "DS> No Triangle There!", True)
                Continue Do
            End If
            If Not FlpEdg Then
                TriLst.Remove(CurTri)
                EdtCnt += 1
                Continue Do
            End If
            ' * The edge nearest the pick and the triangle across it
            ' * Inside the triangle the nearest edge is the nearest of the three lines
            Dim EdgIdx As Integer = Enumerable.Range(0, 3).OrderBy(Function(ChkIdx) ExtMath.Distance(PckPnt, ExtMath.PntPerpendicular(CurTri(ChkIdx), CurTri((ChkIdx + 1) Mod 3), PckPnt), False)).First
            Dim EdgOne As Point3d = CurTri(EdgIdx), EdgTwo As Point3d = CurTri((EdgIdx + 1) Mod 3)
            Dim CurOpp As Point3d = CurTri((EdgIdx + 2) Mod 3)
            Dim NeiTri As Triangle = TriLst.FirstOrDefault(Function(ChkTri) ChkTri IsNot CurTri AndAlso
                ChkTri.Points.Any(Function(CrnPnt) PlanKey(CrnPnt) = PlanKey(EdgOne)) AndAlso ChkTri.Points.Any(Function(CrnPnt) PlanKey(CrnPnt) = PlanKey(EdgTwo)))
            If NeiTri Is Nothing Then
                SupExtEditor.EchoString(ActEdt, "DS> Edge Has No Neighbor Triangle!", True)
                Continue Do
            End If
            Dim NeiOpp As Point3d = NeiTri.Points.First(Function(CrnPnt) PlanKey(CrnPnt) <> PlanKey(EdgOne) AndAlso PlanKey(CrnPnt) <> PlanKey(EdgTwo))
            ' * The new diagonal must cross the old edge
            If SupExtPoint3d.WhichSide(EdgOne, CurOpp, NeiOpp) * SupExtPoint3d.WhichSide(EdgTwo, CurOpp, NeiOpp) >= 0 Then
                SupExtEditor.EchoString(ActEdt, "DS> Edge Can Not Be Flipped!", True)
                Continue Do
            End If
            TriLst.Remove(CurTri)
            TriLst.Remove(NeiTri)
            TriLst.Add(New Triangle(CurOpp, EdgOne, NeiOpp))
            TriLst.Add(New Triangle(CurOpp, NeiOpp, EdgTwo))
            EdtCnt += 1
        Loop
        If EdtCnt > 0 Then WriteSurface(SurNam, TriLst)

    End Sub

    ''' <summary>
    ''' SurPntEdt: points (triangle corners) of a surface given new elevations one pick after
    ''' another: the corner nearest the pick in plan, in every triangle that has it.
    ''' </summary>
    Public Sub PointEdit()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim TriLst As List(Of Triangle) = SurfaceTriangles(SurNam)
        If TriLst.Count = 0 Then Exit Sub
        Dim EdtCnt As Integer = 0
        Dim PckPnt As Point3d
        Do
            Dim PckSta As PromptStatus = PickOnSurface("Pick Surface Point", PckPnt)
            If PckSta = PromptStatus.None Then Exit Do
            If PckSta <> PromptStatus.OK Then Exit Sub
            Dim OldPnt As Point3d = SupExtPoint3d.ClosestTo(CornerPoints(TriLst), SupExtPoint3d.Flattened(PckPnt, 0), 0)
            Dim ElvOpt As New PromptDoubleOptions(vbLf & "DS> New Elevation <" & OldPnt.Z.ToString("0.000") & ">: ")
            ElvOpt.AllowNone = True
            Dim ElvRes As PromptDoubleResult = ActEdt.GetDouble(ElvOpt)
            If ElvRes.Status = PromptStatus.None Then Continue Do
            If ElvRes.Status <> PromptStatus.OK Then Exit Sub
            Dim NewPnt As New Point3d(OldPnt.X, OldPnt.Y, ElvRes.Value)
            For TriIdx As Integer = 0 To TriLst.Count - 1
                Dim CrnLst As List(Of Point3d) = TriLst(TriIdx).Points.Select(Function(CrnPnt) If(CrnPnt = OldPnt, NewPnt, CrnPnt)).ToList
                TriLst(TriIdx) = New Triangle(CrnLst(0), CrnLst(1), CrnLst(2))
            Next
            SupExtEditor.EchoString(ActEdt, "DS> Point " & SupExtPoint3d.ToStringXY(OldPnt, "0.000") & ": " & OldPnt.Z.ToString("0.000") & " To " & NewPnt.Z.ToString("0.000"), True)
            EdtCnt += 1
        Loop
        If EdtCnt > 0 Then WriteSurface(SurNam, TriLst)

    End Sub

    ''' <summary>
    ''' SurOfsAvg: a new surface, either a surface moved up (or down) by an offset, or the average
    ''' of two surfaces where both have an elevation: the triangle sides of both kept, at the mean of the two.
    ''' </summary>
    Public Sub OffsetAverage()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim KeyOpt As New PromptKeywordOptions(vbLf & "DS> New Surface By [Offset/Average]: ")
        KeyOpt.Keywords.Add("Offset")
        KeyOpt.Keywords.Add("Average")
        KeyOpt.Keywords.Default = "Offset"
        KeyOpt.AllowNone = True
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK AndAlso KeyRes.Status <> PromptStatus.None Then Exit Sub
        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim TriLst As List(Of Triangle) = SurfaceTriangles(SurNam)
        Dim NewTri As List(Of Triangle)
        If KeyRes.StringResult = "Average" Then
            Dim TwoNam As String = SelectSurface()
            If GenStrings.IsInvalid(TwoNam) Then Exit Sub
            Dim TwoTri As List(Of Triangle) = SurfaceTriangles(TwoNam)
            Dim OneSur As New TinSurface, TwoSur As New TinSurface
            OneSur.SetTriangles(TriLst)
            TwoSur.SetTriangles(TwoTri)
            NewTri = SurMultiProc.Process(OneSur, TwoSur, 3)
            If NewTri.Count = 0 Then
                SupExtEditor.EchoString(ActEdt, "DS> Surfaces Do Not Overlap!", True)
                Exit Sub
            End If
        Else
            Dim OfsOpt As New PromptDoubleOptions(vbLf & "DS> Vertical Offset: ")
            Dim OfsRes As PromptDoubleResult = ActEdt.GetDouble(OfsOpt)
            If OfsRes.Status <> PromptStatus.OK Then Exit Sub
            Dim OfsVec As New Vector3d(0, 0, OfsRes.Value)
            NewTri = TriLst.Select(Function(CurTri) New Triangle(CurTri.PointA + OfsVec, CurTri.PointB + OfsVec, CurTri.PointC + OfsVec)).ToList
        End If
        Dim NewNam As String = AskName(SurNam & " " & KeyRes.StringResult)
        If GenStrings.IsInvalid(NewNam) Then Exit Sub
        WriteSurface(NewNam, NewTri)

    End Sub

    ''' <summary>
    ''' SurPndSpl: where a pond around a picked low point spills. From the lowest corner reached
    ''' downhill of the pick, the surface is flooded corner by corner, lowest first; the water
    ''' level rises to each higher corner reached. The pond spills over the corner that set the
    ''' level once a lower corner beyond it is reached, or over a boundary corner it reaches. The
    ''' spill point is echoed and marked with a point.
    ''' </summary>
    Public Sub SpillPoint()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim TriLst As List(Of Triangle) = SurfaceTriangles(SurNam)
        Dim PckRes As PromptPointResult = ActEdt.GetPoint(vbLf & "DS> Pick Pond Low Point: ")
        If PckRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PckTri As Triangle = TriLst.FirstOrDefault(Function(ChkTri) ChkTri.Encloses(PckRes.Value, True))
        If PckTri Is Nothing Then
            SupExtEditor.EchoString(ActEdt, "DS> Point Is Off The Surface!", True)
            Exit Sub
        End If

        ' * Corners and their neighbours along the triangle edges
        Dim NeiDic As New Dictionary(Of String, HashSet(Of String))
        Dim PntDic As New Dictionary(Of String, Point3d)
        For Each CurTri As Triangle In TriLst
            For CrnIdx As Integer = 0 To 2
                Dim CurKey As String = PlanKey(CurTri(CrnIdx))
                If Not NeiDic.ContainsKey(CurKey) Then NeiDic.Add(CurKey, New HashSet(Of String)) : PntDic.Add(CurKey, CurTri(CrnIdx))
                NeiDic(CurKey).Add(PlanKey(CurTri((CrnIdx + 1) Mod 3)))
                NeiDic(CurKey).Add(PlanKey(CurTri((CrnIdx + 2) Mod 3)))
            Next
        Next
        Dim BndSet As New HashSet(Of String)(OuterEdges(TriLst).SelectMany(Function(CurSeg) {PlanKey(CurSeg.BegPnt), PlanKey(CurSeg.EndPnt)}))

        ' * Downhill from the lowest corner of the picked triangle to a low point
        Dim LowKey As String = PlanKey(PckTri.Points.OrderBy(Function(CrnPnt) CrnPnt.Z).First)
        Do
            Dim NxtKey As String = NeiDic(LowKey).OrderBy(Function(NeiKey) PntDic(NeiKey).Z).First
            If PntDic(NxtKey).Z >= PntDic(LowKey).Z Then Exit Do
            LowKey = NxtKey
        Loop

        ' * Flood from the low point, lowest corner first
        Dim VisSet As New HashSet(Of String) From {LowKey}
        Dim FrnLst As New List(Of String)(NeiDic(LowKey))
        VisSet.UnionWith(FrnLst)
        Dim LvlKey As String = LowKey
        Dim SplKey As String = ""
        Do While FrnLst.Count > 0
            Dim CurKey As String = FrnLst.OrderBy(Function(FrnKey) PntDic(FrnKey).Z).First
            FrnLst.Remove(CurKey)
            If PntDic(CurKey).Z < PntDic(LvlKey).Z Then SplKey = LvlKey : Exit Do
            LvlKey = CurKey
            If BndSet.Contains(CurKey) Then SplKey = CurKey : Exit Do
            For Each NeiKey As String In NeiDic(CurKey)
                If VisSet.Add(NeiKey) Then FrnLst.Add(NeiKey)
            Next
        Loop
        If SplKey = "" OrElse SplKey = LowKey Then
            SupExtEditor.EchoString(ActEdt, "DS> No Pond At That Point!", True)
            Exit Sub
        End If
        Dim SplPnt As Point3d = PntDic(SplKey)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            SupExtBlockRec.AddPoint(SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite), SplPnt)
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(ActEdt, "DS> Spill Point: " & SupExtPoint3d.ToStringXYZ(SplPnt, "0.000") & ", Pond Depth: " & (SplPnt.Z - PntDic(LowKey).Z).ToString("0.000"), True)

    End Sub

    ''' <summary>
    ''' SurSolSpl: 3D solids split where a surface passes through them: the surface becomes a
    ''' mesh and the mesh a surface object that slices each solid; a solid keeps its part above
    ''' the surface, the part below is added as a new solid with the same properties.
    ''' </summary>
    Public Sub SplitSolid()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        ActEdt.WriteMessage(vbLf & "DS> Select 3D Solids: ")
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "3DSOLID")})
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub

        ' * The surface triangles as mesh faces over its corners
        Dim VtxDic As New Dictionary(Of Point3d, Integer)
        Dim IdxCol As New Int32Collection
        For Each CurTri As Triangle In SurfaceTriangles(SurNam)
            IdxCol.Add(3)
            For Each CrnPnt As Point3d In CurTri.Points
                If Not VtxDic.ContainsKey(CrnPnt) Then VtxDic.Add(CrnPnt, VtxDic.Count)
                IdxCol.Add(VtxDic(CrnPnt))
            Next
        Next
        Dim SplCnt As Integer = 0
        Using SurMsh As New SubDMesh
            SurMsh.SetSubDMesh(SupExtPntCollection.ToCollection(VtxDic.Keys.ToList), IdxCol, 0)
            Using SlcSur As Surface = SurMsh.ConvertToSurface(False, False)
                Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                    For Each SolOid As ObjectId In SelRes.Value.GetObjectIds
                        Dim CurSol As Solid3d = SolOid.GetObject(OpenMode.ForWrite)
                        Dim LowSol As Solid3d = CurSol.Slice(SlcSur, True)
                        If LowSol Is Nothing Then Continue For
                        LowSol.SetPropertiesFrom(CurSol)
                        MdlSpc.AppendEntity(LowSol)
                        ActTrn.AddNewlyCreatedDBObject(LowSol, True)
                        SplCnt += 1
                    Next
                    ActTrn.Commit()
                End Using
            End Using
        End Using
        SupExtEditor.EchoString(ActEdt, "DS> " & SplCnt & " Of " & SelRes.Value.Count & " Solids Split", True)

    End Sub

    ''' <summary>
    ''' SurTagBnd, SurTagBrk: selected figures tagged as surface boundaries ("BND") or break lines
    ''' ("BRK"), which SurQuiMak honours; a figure carries one of the two tags only.
    ''' </summary>
    Public Sub TagFigures(TagTyp As String)

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim TagApp As String = If(TagTyp = "BND", AppSupport.AidBndTag, AppSupport.AidBrkTag)
        Dim OthApp As String = If(TagTyp = "BND", AppSupport.AidBrkTag, AppSupport.AidBndTag)
        ActEdt.WriteMessage(vbLf & "DS> Select Figures: ")
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "LINE,ARC,LWPOLYLINE,POLYLINE")})
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, TagApp)
        SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, OthApp)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim FigEnt As Entity = EntOid.GetObject(OpenMode.ForWrite)
                ' * An application name alone removes the other tag
                FigEnt.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, OthApp))
                FigEnt.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, TagApp), New TypedValue(DxfCode.ExtendedDataAsciiString, TagTyp))
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(ActEdt, "DS> " & SelRes.Value.Count & " Figures Tagged As " & If(TagTyp = "BND", "Boundaries", "Break Lines"), True)

    End Sub

End Module
