Imports Teigha.Geometry

''' <summary>
''' Delaunay triangulation in plan (Bowyer-Watson, points inserted one at a time inside a large
''' starting triangle). Both TIN methods of the settings (Delaunay, Dwyer) give this same
''' triangulation. Points with the same X and Y as an earlier point are skipped, so the first of
''' them keeps its elevation.
''' </summary>
Public Module Triangulation

    ''' <summary>
    ''' The working mesh: vertex coordinates taken relative to the first point, triangles as three
    ''' counter-clockwise vertex indices, and for each triangle the neighbour across the edge
    ''' opposite each vertex (-1 none). The last three vertices are the starting triangle's.
    ''' </summary>
    Friend Class Mesh
        Friend PntX As New List(Of Double)
        Friend PntY As New List(Of Double)
        Friend PntZ As New List(Of Double)
        Friend TriVtx As New List(Of Integer())
        Friend TriNei As New List(Of Integer())
        Friend TriLiv As New List(Of Boolean)
        Friend VtxTri As New List(Of Integer)
        Friend OrgX As Double
        Friend OrgY As Double
        Friend SupBeg As Integer
        Private LstTri As Integer = 0

        Friend Function Orient(VtxOne As Integer, VtxTwo As Integer, ChkX As Double, ChkY As Double) As Double
            Return (PntX(VtxTwo) - PntX(VtxOne)) * (ChkY - PntY(VtxOne)) - (PntY(VtxTwo) - PntY(VtxOne)) * (ChkX - PntX(VtxOne))
        End Function

        ''' <summary>True when a point lies strictly inside the circle through a triangle's corners</summary>
        Private Function InCircle(TriIdx As Integer, ChkX As Double, ChkY As Double) As Boolean
            Dim TriV As Integer() = TriVtx(TriIdx)
            Dim AdX As Double = PntX(TriV(0)) - ChkX, AdY As Double = PntY(TriV(0)) - ChkY
            Dim BdX As Double = PntX(TriV(1)) - ChkX, BdY As Double = PntY(TriV(1)) - ChkY
            Dim CdX As Double = PntX(TriV(2)) - ChkX, CdY As Double = PntY(TriV(2)) - ChkY
            Dim DetVal As Double = (AdX * AdX + AdY * AdY) * (BdX * CdY - CdX * BdY) -
                                   (BdX * BdX + BdY * BdY) * (AdX * CdY - CdX * AdY) +
                                   (CdX * CdX + CdY * CdY) * (AdX * BdY - BdX * AdY)
            Return DetVal > 0
        End Function

        Private Function AddTri(VtxOne As Integer, VtxTwo As Integer, VtxThr As Integer) As Integer
            TriVtx.Add(New Integer() {VtxOne, VtxTwo, VtxThr})
            TriNei.Add(New Integer() {-1, -1, -1})
            TriLiv.Add(True)
            Dim TriIdx As Integer = TriVtx.Count - 1
            VtxTri(VtxOne) = TriIdx : VtxTri(VtxTwo) = TriIdx : VtxTri(VtxThr) = TriIdx
            Return TriIdx
        End Function

        Friend Function AddVertex(CrdX As Double, CrdY As Double, CrdZ As Double) As Integer
            PntX.Add(CrdX) : PntY.Add(CrdY) : PntZ.Add(CrdZ) : VtxTri.Add(-1)
            Return PntX.Count - 1
        End Function

        ''' <summary>Start the mesh with a triangle far around the extents (relative coordinates)</summary>
        Friend Sub Start(MinX As Double, MinY As Double, MaxX As Double, MaxY As Double)
            Dim SpnVal As Double = Math.Max(Math.Max(MaxX - MinX, MaxY - MinY), 1.0) * 1000.0
            Dim MidX As Double = (MinX + MaxX) / 2, MidY As Double = (MinY + MaxY) / 2
            SupBeg = PntX.Count
            AddVertex(MidX - 2 * SpnVal, MidY - SpnVal, 0)
            AddVertex(MidX + 2 * SpnVal, MidY - SpnVal, 0)
            AddVertex(MidX, MidY + 2 * SpnVal, 0)
            AddTri(SupBeg, SupBeg + 1, SupBeg + 2)
        End Sub

        ''' <summary>Walk from the last triangle to the one holding a point</summary>
        Private Function Locate(ChkX As Double, ChkY As Double) As Integer
            Dim CurTri As Integer = If(LstTri < TriLiv.Count AndAlso TriLiv(LstTri), LstTri, TriLiv.LastIndexOf(True))
            Dim StpCnt As Integer = 0
            Do
                Dim MovTri As Integer = -1
                Dim TriV As Integer() = TriVtx(CurTri)
                ' * The edge checks start at a rotating corner so a walk cannot circle for ever
                For EdgOff As Integer = 0 To 2
                    Dim EdgIdx As Integer = (EdgOff + StpCnt) Mod 3
                    If Orient(TriV((EdgIdx + 1) Mod 3), TriV((EdgIdx + 2) Mod 3), ChkX, ChkY) < 0 Then
                        MovTri = TriNei(CurTri)(EdgIdx)
                        If MovTri >= 0 Then Exit For
                    End If
                Next
                If MovTri < 0 Then Return CurTri
                CurTri = MovTri
                StpCnt += 1
                If StpCnt > TriVtx.Count + 10 Then Return CurTri
            Loop
        End Function

        ''' <summary>Insert a vertex; returns False when it duplicates a vertex in plan</summary>
        Friend Function Insert(VtxIdx As Integer) As Boolean
            Dim InsX As Double = PntX(VtxIdx), InsY As Double = PntY(VtxIdx)
            Dim BegTri As Integer = Locate(InsX, InsY)
            For Each TriV As Integer In TriVtx(BegTri)
                If Math.Abs(PntX(TriV) - InsX) < 0.0000001 AndAlso Math.Abs(PntY(TriV) - InsY) < 0.0000001 Then Return False
            Next
            ' * The cavity: the triangles whose circle holds the point, grown from the one holding it
            Dim BadSet As New HashSet(Of Integer) From {BegTri}
            Dim BadStk As New Stack(Of Integer)
            BadStk.Push(BegTri)
            While BadStk.Count > 0
                Dim CurTri As Integer = BadStk.Pop
                For Each NeiTri As Integer In TriNei(CurTri)
                    If NeiTri >= 0 AndAlso Not BadSet.Contains(NeiTri) AndAlso InCircle(NeiTri, InsX, InsY) Then
                        BadSet.Add(NeiTri)
                        BadStk.Push(NeiTri)
                    End If
                Next
            End While
            ' * Each cavity edge joins the new vertex in a new triangle
            Dim NewByBeg As New Dictionary(Of Integer, Integer)
            Dim NewLst As New List(Of Integer)
            For Each CurTri As Integer In BadSet
                Dim TriV As Integer() = TriVtx(CurTri)
                For EdgIdx As Integer = 0 To 2
                    Dim OutTri As Integer = TriNei(CurTri)(EdgIdx)
                    If OutTri >= 0 AndAlso BadSet.Contains(OutTri) Then Continue For
                    Dim EdgBeg As Integer = TriV((EdgIdx + 1) Mod 3), EdgEnd As Integer = TriV((EdgIdx + 2) Mod 3)
                    Dim NewTri As Integer = AddTri(EdgBeg, EdgEnd, VtxIdx)
                    ' * Opposite the new vertex lies the old outer neighbour
                    TriNei(NewTri)(2) = OutTri
                    If OutTri >= 0 Then
                        For OutEdg As Integer = 0 To 2
                            If TriNei(OutTri)(OutEdg) = CurTri Then TriNei(OutTri)(OutEdg) = NewTri
                        Next
                    End If
                    NewByBeg(EdgBeg) = NewTri
                    NewLst.Add(NewTri)
                Next
            Next
            For Each CurTri As Integer In BadSet
                TriLiv(CurTri) = False
            Next
            ' * New triangles meet along the spokes: across (EdgEnd, new) lies the one starting at EdgEnd
            For Each NewTri As Integer In NewLst
                Dim TriV As Integer() = TriVtx(NewTri)
                Dim NxtTri As Integer = NewByBeg(TriV(1))
                TriNei(NewTri)(0) = NxtTri
                TriNei(NxtTri)(1) = NewTri
            Next
            For Each NewTri As Integer In NewLst
                For Each TriV As Integer In TriVtx(NewTri)
                    VtxTri(TriV) = NewTri
                Next
            Next
            LstTri = NewLst(0)
            Return True
        End Function

        ''' <summary>True when two vertices are joined by an edge of the mesh</summary>
        Friend Function HasEdge(VtxOne As Integer, VtxTwo As Integer) As Boolean
            Dim BegTri As Integer = VtxTri(VtxOne)
            If BegTri < 0 Then Return False
            Dim CurTri As Integer = BegTri
            ' * Turn around the vertex through the neighbours
            For TrnCnt As Integer = 0 To TriVtx.Count
                Dim TriV As Integer() = TriVtx(CurTri)
                If TriV.Contains(VtxTwo) Then Return True
                Dim VtxPos As Integer = Array.IndexOf(TriV, VtxOne)
                CurTri = TriNei(CurTri)((VtxPos + 1) Mod 3)
                If CurTri < 0 OrElse CurTri = BegTri Then Return False
            Next
            Return False
        End Function

        ''' <summary>The living triangles that use no vertex of the starting triangle</summary>
        Friend Function Result() As List(Of Integer())
            Result = New List(Of Integer())
            For TriIdx As Integer = 0 To TriVtx.Count - 1
                If TriLiv(TriIdx) AndAlso TriVtx(TriIdx).All(Function(TriV) TriV < SupBeg OrElse TriV > SupBeg + 2) Then Result.Add(TriVtx(TriIdx))
            Next
        End Function

        ''' <summary>A vertex as a drawing point</summary>
        Friend Function Point(VtxIdx As Integer) As Point3d
            Return New Point3d(PntX(VtxIdx) + OrgX, PntY(VtxIdx) + OrgY, PntZ(VtxIdx))
        End Function

    End Class

    ''' <summary>
    ''' Build the mesh of points and break lines: every point, then every break line vertex, then
    ''' each break line edge missing from the mesh is split at its middle (elevation interpolated)
    ''' until its parts are edges of the mesh.
    ''' </summary>
    Friend Function BuildMesh(PntLst As List(Of Point3d), BrkLst As List(Of List(Of Point3d))) As Mesh
        Dim TinMsh As New Mesh
        Dim AllPnt As New List(Of Point3d)(PntLst)
        If BrkLst IsNot Nothing Then
            For Each BrkPnt As List(Of Point3d) In BrkLst
                AllPnt.AddRange(BrkPnt)
            Next
        End If
        If AllPnt.Count = 0 Then Return TinMsh
        TinMsh.OrgX = AllPnt(0).X
        TinMsh.OrgY = AllPnt(0).Y
        Dim MinX As Double = AllPnt.Min(Function(CurPnt) CurPnt.X) - TinMsh.OrgX
        Dim MinY As Double = AllPnt.Min(Function(CurPnt) CurPnt.Y) - TinMsh.OrgY
        Dim MaxX As Double = AllPnt.Max(Function(CurPnt) CurPnt.X) - TinMsh.OrgX
        Dim MaxY As Double = AllPnt.Max(Function(CurPnt) CurPnt.Y) - TinMsh.OrgY
        ' * Points go in ordered along rows of cells so each walk starts close to its target
        Dim CelSiz As Double = Math.Max(Math.Max(MaxX - MinX, MaxY - MinY) / Math.Max(1.0, Math.Sqrt(AllPnt.Count / 4.0)), 0.000001)
        Dim OrdLst As List(Of Point3d) = PntLst.OrderBy(Function(CurPnt) Math.Floor((CurPnt.Y - TinMsh.OrgY - MinY) / CelSiz)).
            ThenBy(Function(CurPnt) If(CInt(Math.Floor((CurPnt.Y - TinMsh.OrgY - MinY) / CelSiz)) Mod 2 = 0, CurPnt.X, -CurPnt.X)).ToList
        For Each CurPnt As Point3d In OrdLst
            TinMsh.AddVertex(CurPnt.X - TinMsh.OrgX, CurPnt.Y - TinMsh.OrgY, CurPnt.Z)
        Next
        Dim PntCnt As Integer = TinMsh.PntX.Count
        TinMsh.Start(MinX, MinY, MaxX, MaxY)
        For VtxIdx As Integer = 0 To PntCnt - 1
            TinMsh.Insert(VtxIdx)
        Next
        If BrkLst Is Nothing Then Return TinMsh
        ' * A vertex split into a later break line can flip an earlier one away: pass again until none is added
        Dim OldCnt As Integer, PasIdx As Integer = 0
        Do
            OldCnt = TinMsh.PntX.Count
            For Each BrkPnt As List(Of Point3d) In BrkLst
                For SegIdx As Integer = 0 To BrkPnt.Count - 2
                    InsertSegment(TinMsh, BrkPnt(SegIdx), BrkPnt(SegIdx + 1), 0)
                Next
            Next
            PasIdx += 1
        Loop While TinMsh.PntX.Count > OldCnt AndAlso PasIdx < 8
        Return TinMsh
    End Function

    ''' <summary>Insert a break line edge, splitting it until its parts are mesh edges</summary>
    Private Sub InsertSegment(TinMsh As Mesh, BegPnt As Point3d, EndPnt As Point3d, SplDep As Integer)
        Dim BegIdx As Integer = AddOrFind(TinMsh, BegPnt)
        Dim EndIdx As Integer = AddOrFind(TinMsh, EndPnt)
        If BegIdx = EndIdx OrElse TinMsh.HasEdge(BegIdx, EndIdx) OrElse SplDep > 12 Then Exit Sub
        Dim MidPnt As New Point3d((BegPnt.X + EndPnt.X) / 2, (BegPnt.Y + EndPnt.Y) / 2, (BegPnt.Z + EndPnt.Z) / 2)
        InsertSegment(TinMsh, BegPnt, MidPnt, SplDep + 1)
        InsertSegment(TinMsh, MidPnt, EndPnt, SplDep + 1)
    End Sub

    ''' <summary>Return the vertex at a point, inserting it when the mesh has none there</summary>
    Private Function AddOrFind(TinMsh As Mesh, AddPnt As Point3d) As Integer
        Dim RelX As Double = AddPnt.X - TinMsh.OrgX, RelY As Double = AddPnt.Y - TinMsh.OrgY
        For VtxIdx As Integer = TinMsh.SupBeg - 1 To 0 Step -1
            If TinMsh.VtxTri(VtxIdx) >= 0 AndAlso Math.Abs(TinMsh.PntX(VtxIdx) - RelX) < 0.0000001 AndAlso Math.Abs(TinMsh.PntY(VtxIdx) - RelY) < 0.0000001 Then Return VtxIdx
        Next
        For VtxIdx As Integer = TinMsh.SupBeg + 3 To TinMsh.PntX.Count - 1
            If TinMsh.VtxTri(VtxIdx) >= 0 AndAlso Math.Abs(TinMsh.PntX(VtxIdx) - RelX) < 0.0000001 AndAlso Math.Abs(TinMsh.PntY(VtxIdx) - RelY) < 0.0000001 Then Return VtxIdx
        Next
        Dim NewIdx As Integer = TinMsh.AddVertex(RelX, RelY, AddPnt.Z)
        TinMsh.Insert(NewIdx)
        Return NewIdx
    End Function

    ''' <summary>
    ''' Two sets of break lines cut in plan where a line of one crosses or touches a line of the
    ''' other, so that both can be mesh edges (crossing break lines cannot): every segment becomes
    ''' a line of its own through its cut points, elevations taken along it; the first set's first.
    ''' </summary>
    Friend Function CutLines(OneLst As List(Of List(Of Point3d)), TwoLst As List(Of List(Of Point3d))) As List(Of List(Of Point3d))
        Dim OneSeg As List(Of Point3d()) = OneLst.SelectMany(Function(CurLin) CurLin.Take(CurLin.Count - 1).Select(Function(CurPnt, PntIdx) {CurPnt, CurLin(PntIdx + 1)})).ToList
        ' * The second set ordered by its segments' left ends, so each search stops right of a segment
        Dim TwoSeg As List(Of Point3d()) = TwoLst.SelectMany(Function(CurLin) CurLin.Take(CurLin.Count - 1).Select(Function(CurPnt, PntIdx) {CurPnt, CurLin(PntIdx + 1)})).
            OrderBy(Function(CurSeg) Math.Min(CurSeg(0).X, CurSeg(1).X)).ToList
        Dim OneFac As List(Of List(Of Double)) = OneSeg.Select(Function(CurSeg) New List(Of Double) From {0.0, 1.0}).ToList
        Dim TwoFac As List(Of List(Of Double)) = TwoSeg.Select(Function(CurSeg) New List(Of Double) From {0.0, 1.0}).ToList
        ' * The factor along a segment of a point on its line in plan, -1 when the point lies beside the segment
        Dim FacOf = Function(CurSeg As Point3d(), ChkPnt As Point3d) As Double
                        Dim SegX As Double = CurSeg(1).X - CurSeg(0).X, SegY As Double = CurSeg(1).Y - CurSeg(0).Y
                        Dim LenSqr As Double = SegX * SegX + SegY * SegY
                        If LenSqr = 0 Then Return -1
                        Dim ChkX As Double = ChkPnt.X - CurSeg(0).X, ChkY As Double = ChkPnt.Y - CurSeg(0).Y
                        If Math.Abs(SegX * ChkY - SegY * ChkX) > 0.000000001 * LenSqr Then Return -1
                        Return (SegX * ChkX + SegY * ChkY) / LenSqr
                    End Function
        For OneIdx As Integer = 0 To OneSeg.Count - 1
            Dim OneBeg As Point3d = OneSeg(OneIdx)(0), OneEnd As Point3d = OneSeg(OneIdx)(1)
            For TwoIdx As Integer = 0 To TwoSeg.Count - 1
                Dim TwoBeg As Point3d = TwoSeg(TwoIdx)(0), TwoEnd As Point3d = TwoSeg(TwoIdx)(1)
                If Math.Max(OneBeg.X, OneEnd.X) < Math.Min(TwoBeg.X, TwoEnd.X) Then Exit For
                If Math.Min(OneBeg.X, OneEnd.X) > Math.Max(TwoBeg.X, TwoEnd.X) OrElse
                   Math.Max(OneBeg.Y, OneEnd.Y) < Math.Min(TwoBeg.Y, TwoEnd.Y) OrElse Math.Min(OneBeg.Y, OneEnd.Y) > Math.Max(TwoBeg.Y, TwoEnd.Y) Then Continue For
                Dim OneX As Double = OneEnd.X - OneBeg.X, OneY As Double = OneEnd.Y - OneBeg.Y
                Dim TwoX As Double = TwoEnd.X - TwoBeg.X, TwoY As Double = TwoEnd.Y - TwoBeg.Y
                Dim DenVal As Double = OneX * TwoY - OneY * TwoX
                Dim CrsFac As Double() = {-1, -1, -1, -1}
                If Math.Abs(DenVal) > 0.000000001 * Math.Sqrt((OneX * OneX + OneY * OneY) * (TwoX * TwoX + TwoY * TwoY)) Then
                    ' * Lines that cross: the factor along each
                    Dim DifX As Double = TwoBeg.X - OneBeg.X, DifY As Double = TwoBeg.Y - OneBeg.Y
                    CrsFac(0) = (DifX * TwoY - DifY * TwoX) / DenVal
                    CrsFac(2) = (DifX * OneY - DifY * OneX) / DenVal
                    If CrsFac(0) < -0.000000001 OrElse CrsFac(0) > 1.000000001 OrElse CrsFac(2) < -0.000000001 OrElse CrsFac(2) > 1.000000001 Then Continue For
                Else
                    ' * Lines on one line: each cut where an end of the other lies on it
                    CrsFac = {FacOf(OneSeg(OneIdx), TwoBeg), FacOf(OneSeg(OneIdx), TwoEnd), FacOf(TwoSeg(TwoIdx), OneBeg), FacOf(TwoSeg(TwoIdx), OneEnd)}
                End If
                For FacIdx As Integer = 0 To 3
                    Dim CutLst As List(Of Double) = If(FacIdx < 2, OneFac(OneIdx), TwoFac(TwoIdx))
                    If CrsFac(FacIdx) > 0 AndAlso CrsFac(FacIdx) < 1 Then CutLst.Add(CrsFac(FacIdx))
                Next
            Next
        Next
        Dim CutSeg = Function(CurSeg As Point3d(), CutLst As List(Of Double)) CutLst.Distinct.OrderBy(Function(FacVal) FacVal).Select(Function(FacVal) CurSeg(0) + (CurSeg(1) - CurSeg(0)) * FacVal).ToList
        Return OneSeg.Select(Function(CurSeg, SegIdx) CutSeg(CurSeg, OneFac(SegIdx))).Concat(TwoSeg.Select(Function(CurSeg, SegIdx) CutSeg(CurSeg, TwoFac(SegIdx)))).ToList
    End Function

    ''' <summary>
    ''' Return the Delaunay triangles of points in plan, corners counter-clockwise. ShwPrm echoes
    ''' the point and triangle counts.
    ''' </summary>
    Public Function Triangulate(PntLst As List(Of Point3d), ShwPrm As Boolean) As List(Of Triangle)
        Triangulate = New List(Of Triangle)
        If PntLst Is Nothing OrElse PntLst.Count < 3 Then Exit Function
        Dim TinMsh As Mesh = BuildMesh(PntLst, Nothing)
        For Each TriV As Integer() In TinMsh.Result
            Triangulate.Add(New Triangle(TinMsh.Point(TriV(0)), TinMsh.Point(TriV(1)), TinMsh.Point(TriV(2)), Triangulate.Count))
        Next
        If ShwPrm Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Triangulated " & PntLst.Count & " Points: " & Triangulate.Count & " Triangles", True)
    End Function

End Module
