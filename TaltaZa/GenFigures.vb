Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Figures: survey linework (lines, arcs, polylines) read and written as vertex lists, with a
''' name and description kept in the figure's DSMW_XDATA fields NAME and DESC.
''' </summary>
Public Module GenFigures

    ''' <summary>Return the vertices of a figure; an entity that is not a figure gives an empty list</summary>
    Public Function GetData(FigEnt As Entity) As List(Of Vertex3d)
        GetData = New List(Of Vertex3d)
        If TypeOf FigEnt Is Line Then
            Dim FigLin As Line = FigEnt
            GetData.Add(New Vertex3d(FigLin.StartPoint))
            GetData.Add(New Vertex3d(FigLin.EndPoint))
        ElseIf TypeOf FigEnt Is Arc Then
            Dim FigArc As Arc = FigEnt
            ' * The bulge is the tangent of a quarter of the included angle
            Dim IncAng As Double = FigArc.EndAngle - FigArc.StartAngle
            If IncAng < 0 Then IncAng += 2 * Math.PI
            GetData.Add(New Vertex3d(FigArc.StartPoint, Math.Tan(IncAng / 4)))
            GetData.Add(New Vertex3d(FigArc.EndPoint))
        ElseIf TypeOf FigEnt Is Polyline Then
            Dim FigPln As Polyline = FigEnt
            For VtxIdx As Integer = 0 To FigPln.NumberOfVertices - 1
                GetData.Add(New Vertex3d(FigPln.GetPoint3dAt(VtxIdx), FigPln.GetBulgeAt(VtxIdx)))
            Next
        ElseIf TypeOf FigEnt Is Polyline3d Then
            Dim FigPl3 As Polyline3d = FigEnt
            For Each VtxOid As ObjectId In FigPl3
                Dim CurVtx As PolylineVertex3d = VtxOid.GetObject(OpenMode.ForRead)
                GetData.Add(New Vertex3d(CurVtx.Position))
            Next
        End If
    End Function

    ''' <summary>Replace the vertices of a figure (polylines; a line takes the first and last vertex)</summary>
    Public Sub SetData(FigEnt As Entity, VtxLst As List(Of Vertex3d))
        If VtxLst.Count < 2 Then Exit Sub
        If Not FigEnt.IsWriteEnabled Then FigEnt.UpgradeOpen()
        If TypeOf FigEnt Is Line Then
            Dim FigLin As Line = FigEnt
            FigLin.StartPoint = VtxLst(0).Point
            FigLin.EndPoint = VtxLst(VtxLst.Count - 1).Point
        ElseIf TypeOf FigEnt Is Polyline Then
            Dim FigPln As Polyline = FigEnt
            ' * Add the new vertices after the old ones, then drop the old ones
            Dim OldCnt As Integer = FigPln.NumberOfVertices
            For Each CurVtx As Vertex3d In VtxLst
                FigPln.AddVertexAt(FigPln.NumberOfVertices, SupExtPoint3d.To2D(CurVtx.Point), CurVtx.Bulge, 0, 0)
            Next
            For VtxIdx As Integer = OldCnt - 1 To 0 Step -1
                FigPln.RemoveVertexAt(VtxIdx)
            Next
        ElseIf TypeOf FigEnt Is Polyline3d Then
            Dim FigPl3 As Polyline3d = FigEnt
            Dim OldLst As New List(Of ObjectId)
            For Each VtxOid As ObjectId In FigPl3
                OldLst.Add(VtxOid)
            Next
            For Each CurVtx As Vertex3d In VtxLst
                Using NewVtx As New PolylineVertex3d(CurVtx.Point)
                    FigPl3.AppendVertex(NewVtx)
                    FigPl3.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(NewVtx, True)
                End Using
            Next
            For Each VtxOid As ObjectId In OldLst
                VtxOid.GetObject(OpenMode.ForWrite).Erase()
            Next
        End If
    End Sub

    ''' <summary>Return the figure's name (Item1) and description (Item2)</summary>
    Public Function GetNameDesc(FigEnt As Entity) As GenStrings.StringPair
        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(FigEnt, "DSMW_XDATA")
        Dim FigNam As String = "", FigDes As String = ""
        XdaDic.TryGetValue("NAME", FigNam)
        XdaDic.TryGetValue("DESC", FigDes)
        Return New GenStrings.StringPair(FigNam, FigDes)
    End Function

    ''' <summary>
    ''' Set the elevations of a figure's vertices, one per vertex in GetData order (a light-weight
    ''' polyline, which has one elevation, takes the first; an arc its start's).
    ''' </summary>
    Public Sub SetElevList(FigEnt As Entity, ElvLst As List(Of Double))
        Dim VtxLst As List(Of Vertex3d) = GetData(FigEnt)
        If VtxLst.Count = 0 OrElse ElvLst.Count = 0 Then Exit Sub
        If Not FigEnt.IsWriteEnabled Then FigEnt.UpgradeOpen()
        If TypeOf FigEnt Is Polyline Then
            CType(FigEnt, Polyline).Elevation = ElvLst(0)
        ElseIf TypeOf FigEnt Is Arc Then
            CType(FigEnt, Arc).Center = SupExtPoint3d.Flattened(CType(FigEnt, Arc).Center, ElvLst(0))
        Else
            For VtxIdx As Integer = 0 To Math.Min(VtxLst.Count, ElvLst.Count) - 1
                VtxLst(VtxIdx).Point = SupExtPoint3d.Flattened(VtxLst(VtxIdx).Point, ElvLst(VtxIdx))
            Next
            SetData(FigEnt, VtxLst)
        End If
    End Sub

    ''' <summary>
    ''' Close a figure. A last vertex repeating the first is dropped. For a building (BldCls) the
    ''' closing corner is added square to the last and the first side: where the line from the
    ''' last vertex, square to the last side, meets the line from the first vertex, square to the
    ''' first side (no corner when these run parallel).
    ''' </summary>
    Public Sub FigClose(FigOid As ObjectId, BldCls As Boolean)
        Dim FigEnt As Entity = FigOid.GetObject(OpenMode.ForWrite)
        Dim VtxLst As List(Of Vertex3d) = GetData(FigEnt)
        If VtxLst.Count < 3 Then Exit Sub
        If Vertex3dList.ClosesBad(VtxLst) Then VtxLst.RemoveAt(VtxLst.Count - 1)
        If BldCls AndAlso VtxLst.Count >= 3 Then
            Dim FstPnt As Point3d = VtxLst(0).Point, SecPnt As Point3d = VtxLst(1).Point
            Dim LstPnt As Point3d = VtxLst(VtxLst.Count - 1).Point, PrvPnt As Point3d = VtxLst(VtxLst.Count - 2).Point
            ' * A point square off each end side: its direction turned a quarter
            Dim LstSqr As New Point3d(LstPnt.X - (LstPnt.Y - PrvPnt.Y), LstPnt.Y + (LstPnt.X - PrvPnt.X), LstPnt.Z)
            Dim FstSqr As New Point3d(FstPnt.X - (SecPnt.Y - FstPnt.Y), FstPnt.Y + (SecPnt.X - FstPnt.X), FstPnt.Z)
            Dim CorPnt As Point3d
            If ExtMath.PntIntDirDir(LstPnt, LstSqr, FstPnt, FstSqr, CorPnt) <> 0 Then
                If Not SupExtPoint3d.FuzzEquals(CorPnt, LstPnt, True) AndAlso Not SupExtPoint3d.FuzzEquals(CorPnt, FstPnt, True) Then
                    VtxLst.Add(New Vertex3d(New Point3d(CorPnt.X, CorPnt.Y, LstPnt.Z)))
                End If
            End If
        End If
        SetData(FigEnt, VtxLst)
        If TypeOf FigEnt Is Polyline Then
            CType(FigEnt, Polyline).Closed = True
        ElseIf TypeOf FigEnt Is Polyline3d Then
            CType(FigEnt, Polyline3d).Closed = True
        ElseIf TypeOf FigEnt Is Polyline2d Then
            CType(FigEnt, Polyline2d).Closed = True
        End If
    End Sub

    ''' <summary>
    ''' Join open figures whose ends lie within MaxSep of each other in plan into single figures,
    ''' and return the figures made. The ends meet by JoiMth: "A" at their average point, "I" at
    ''' the crossing of the two end sides (average when parallel), "C" by a connecting side. The
    ''' first figure of each chain takes the vertices; the others are erased.
    ''' </summary>
    Public Function FigJoinSegs(FigLst As List(Of ObjectId), MaxSep As Double, JoiMth As String) As List(Of ObjectId)
        FigJoinSegs = New List(Of ObjectId)
        Dim ChnOid As New List(Of ObjectId), ChnVtx As New List(Of List(Of Vertex3d)), ChnErs As New List(Of List(Of ObjectId))
        For Each FigOid As ObjectId In FigLst
            If FigOid.IsErased Then Continue For
            Dim FigEnt As Entity = FigOid.GetObject(OpenMode.ForRead)
            Dim VtxLst As List(Of Vertex3d) = GetData(FigEnt)
            ' * Closed figures and those that are no vertex figures stay out
            If VtxLst.Count < 2 OrElse SupExtEntity.IsClosed(FigEnt) OrElse TypeOf FigEnt Is Arc Then Continue For
            ChnOid.Add(FigOid) : ChnVtx.Add(VtxLst) : ChnErs.Add(New List(Of ObjectId))
        Next
        Dim JoiFnd As Boolean = True
        Do While JoiFnd
            JoiFnd = False
            For OneIdx As Integer = 0 To ChnVtx.Count - 1
                For TwoIdx As Integer = OneIdx + 1 To ChnVtx.Count - 1
                    Dim OneLst As List(Of Vertex3d) = ChnVtx(OneIdx), TwoLst As List(Of Vertex3d) = ChnVtx(TwoIdx)
                    ' * Turn the chains so the end of the first meets the start of the second
                    Dim EndEnd As Double = ExtMath.Distance(OneLst.Last.Point, TwoLst.Last.Point, False)
                    Dim EndBeg As Double = ExtMath.Distance(OneLst.Last.Point, TwoLst(0).Point, False)
                    Dim BegBeg As Double = ExtMath.Distance(OneLst(0).Point, TwoLst(0).Point, False)
                    Dim BegEnd As Double = ExtMath.Distance(OneLst(0).Point, TwoLst.Last.Point, False)
                    Dim MinSep As Double = Math.Min(Math.Min(EndEnd, EndBeg), Math.Min(BegBeg, BegEnd))
                    If MinSep > MaxSep Then Continue For
                    If MinSep = BegBeg OrElse MinSep = BegEnd Then OneLst = Reversed(OneLst)
                    If MinSep = EndEnd OrElse MinSep = BegEnd Then TwoLst = Reversed(TwoLst)
                    ChnVtx(OneIdx) = JoinEnds(OneLst, TwoLst, JoiMth)
                    ChnErs(OneIdx).Add(ChnOid(TwoIdx))
                    ChnErs(OneIdx).AddRange(ChnErs(TwoIdx))
                    ChnOid.RemoveAt(TwoIdx) : ChnVtx.RemoveAt(TwoIdx) : ChnErs.RemoveAt(TwoIdx)
                    JoiFnd = True
                    Exit For
                Next
                If JoiFnd Then Exit For
            Next
        Loop
        ' * Write the chains back
        For ChnIdx As Integer = 0 To ChnOid.Count - 1
            If ChnErs(ChnIdx).Count > 0 Then
                Dim FigEnt As Entity = ChnOid(ChnIdx).GetObject(OpenMode.ForWrite)
                ' * A line cannot hold more vertices: a 3D polyline with its properties takes its place
                If TypeOf FigEnt Is Line Then
                    Dim NewPl3 As New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection, False)
                    NewPl3.SetPropertiesFrom(FigEnt)
                    Dim OwnBtr As BlockTableRecord = FigEnt.OwnerId.GetObject(OpenMode.ForWrite)
                    OwnBtr.AppendEntity(NewPl3)
                    FigEnt.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(NewPl3, True)
                    If FigEnt.XData IsNot Nothing Then NewPl3.XData = FigEnt.XData
                    FigEnt.Erase()
                    FigEnt = NewPl3
                    ChnOid(ChnIdx) = NewPl3.ObjectId
                End If
                SetData(FigEnt, ChnVtx(ChnIdx))
                For Each ErsOid As ObjectId In ChnErs(ChnIdx)
                    ErsOid.GetObject(OpenMode.ForWrite).Erase()
                Next
            End If
            FigJoinSegs.Add(ChnOid(ChnIdx))
        Next
    End Function

    ''' <summary>The vertices in the other direction, each arc keeping its shape (bulges move to the other end and turn sign)</summary>
    Private Function Reversed(VtxLst As List(Of Vertex3d)) As List(Of Vertex3d)
        Reversed = New List(Of Vertex3d)
        For VtxIdx As Integer = VtxLst.Count - 1 To 0 Step -1
            Dim BulVal As Double = If(VtxIdx > 0, -VtxLst(VtxIdx - 1).Bulge, 0)
            Reversed.Add(New Vertex3d(VtxLst(VtxIdx).Point, BulVal))
        Next
    End Function

    ''' <summary>The vertices of two chains joined where the end of the first meets the start of the second</summary>
    Private Function JoinEnds(OneLst As List(Of Vertex3d), TwoLst As List(Of Vertex3d), JoiMth As String) As List(Of Vertex3d)
        Dim JoiLst As New List(Of Vertex3d)(OneLst)
        Dim OneEnd As Point3d = OneLst.Last.Point, TwoBeg As Point3d = TwoLst(0).Point
        Dim RstLst As List(Of Vertex3d) = TwoLst.Skip(1).ToList
        If JoiMth = "C" AndAlso Not SupExtPoint3d.FuzzEquals(OneEnd, TwoBeg, False) Then
            ' * Both ends stay; the gap becomes a side
            JoiLst.Last.Bulge = 0
            JoiLst.Add(TwoLst(0))
        Else
            Dim MeePnt As Point3d = SupExtPoint3d.HalfWayTo(OneEnd, TwoBeg)
            If JoiMth = "I" AndAlso OneLst.Count > 1 AndAlso TwoLst.Count > 1 Then
                Dim IntPnt As Point3d
                If ExtMath.PntIntDirDir(OneLst(OneLst.Count - 2).Point, OneEnd, TwoBeg, TwoLst(1).Point, IntPnt) <> 0 Then
                    MeePnt = New Point3d(IntPnt.X, IntPnt.Y, MeePnt.Z)
                End If
            End If
            JoiLst(JoiLst.Count - 1) = New Vertex3d(MeePnt, TwoLst(0).Bulge)
        End If
        JoiLst.AddRange(RstLst)
        Return JoiLst
    End Function

    ''' <summary>
    ''' Run a figure the other way: its vertices in reverse order, each arc keeping its shape. A
    ''' closed figure's closing arc becomes the bulge of its new last vertex.
    ''' </summary>
    Public Sub FigReverse(FigOid As ObjectId)
        Dim FigEnt As Entity = FigOid.GetObject(OpenMode.ForWrite)
        Dim VtxLst As List(Of Vertex3d) = GetData(FigEnt)
        If VtxLst.Count < 2 Then Exit Sub
        Dim RevLst As List(Of Vertex3d) = Reversed(VtxLst)
        If SupExtEntity.IsClosed(FigEnt) Then RevLst.Last.Bulge = -VtxLst.Last.Bulge
        SetData(FigEnt, RevLst)
    End Sub

    ''' <summary>
    ''' Let a closed figure start at the vertex at a plan position: the vertices are turned round
    ''' the loop, each keeping its bulge. Nothing changes when no vertex lies there.
    ''' </summary>
    Public Sub FigOrigin(FigOid As ObjectId, OrgPnt As Point3d)
        Dim FigEnt As Entity = FigOid.GetObject(OpenMode.ForWrite)
        Dim VtxLst As List(Of Vertex3d) = GetData(FigEnt)
        Dim OrgIdx As Integer = Vertex3dList.IndexOf(VtxLst, OrgPnt)
        If OrgIdx <= 0 Then Exit Sub
        Dim NewLst As List(Of Vertex3d) = VtxLst.Skip(OrgIdx).Concat(VtxLst.Take(OrgIdx)).ToList
        SetData(FigEnt, NewLst)
    End Sub

    ''' <summary>Set the figure's name (Item1) and description (Item2), keeping its other fields</summary>
    Public Sub SetNameDesc(FigEnt As Entity, NamDes As GenStrings.StringPair)
        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(FigEnt, "DSMW_XDATA")
        XdaDic("NAME") = NamDes.Item1
        XdaDic("DESC") = NamDes.Item2
        SupExtEntity.SetExtended(FigEnt, XdaDic, "DSMW_XDATA")
    End Sub

    ''' <summary>
    ''' Return the ends of the figure's shortest (MinMax -1) or longest (MinMax 1) side, measured
    ''' straight in plan; a closed figure's closing side counts.
    ''' </summary>
    Public Function FigSegMinMax(FigOid As ObjectId, MinMax As Integer) As SupExtPoint3d.Point3dPair
        Dim PntLst As List(Of Point3d) = Vertex3dList.Points(GetData(FigOid.GetObject(OpenMode.ForRead)))
        Dim SegCnt As Integer = If(SupExtEntity.IsClosed(FigOid.GetObject(OpenMode.ForRead)), PntLst.Count, PntLst.Count - 1)
        Dim ResPir As New SupExtPoint3d.Point3dPair
        Dim ResDst As Double = Double.NaN
        For SegIdx As Integer = 0 To SegCnt - 1
            Dim CurPir As New SupExtPoint3d.Point3dPair(PntLst(SegIdx), PntLst((SegIdx + 1) Mod PntLst.Count))
            ' * Keep the side when it beats the best one so far in the asked direction
            If Double.IsNaN(ResDst) OrElse Math.Sign(CurPir.Distance2D - ResDst) = Math.Sign(MinMax) Then
                ResPir = CurPir : ResDst = CurPir.Distance2D
            End If
        Next
        Return ResPir
    End Function

    ''' <summary>
    ''' Return the two vertices of the figure nearest (MinMax -1) or farthest (MinMax 1) apart in
    ''' plan across the figure: vertices not joined by a side. Without such a pair both points are
    ''' the first vertex.
    ''' </summary>
    Public Function FigGapMinMax(FigOid As ObjectId, MinMax As Integer) As SupExtPoint3d.Point3dPair
        Dim PntLst As List(Of Point3d) = Vertex3dList.Points(GetData(FigOid.GetObject(OpenMode.ForRead)))
        Dim FigCls As Boolean = SupExtEntity.IsClosed(FigOid.GetObject(OpenMode.ForRead))
        If PntLst.Count = 0 Then Return New SupExtPoint3d.Point3dPair
        Dim ResPir As New SupExtPoint3d.Point3dPair(PntLst(0), PntLst(0))
        Dim ResDst As Double = Double.NaN
        For OneIdx As Integer = 0 To PntLst.Count - 1
            For TwoIdx As Integer = OneIdx + 2 To PntLst.Count - 1
                ' * First and last vertex of a closed figure are joined by its closing side
                If FigCls AndAlso OneIdx = 0 AndAlso TwoIdx = PntLst.Count - 1 Then Continue For
                Dim CurPir As New SupExtPoint3d.Point3dPair(PntLst(OneIdx), PntLst(TwoIdx))
                If Double.IsNaN(ResDst) OrElse Math.Sign(CurPir.Distance2D - ResDst) = Math.Sign(MinMax) Then
                    ResPir = CurPir : ResDst = CurPir.Distance2D
                End If
            Next
        Next
        Return ResPir
    End Function

    ''' <summary>
    ''' Make the figure run straight between its vertices nearest (in plan) to two points: the
    ''' vertices between them are dropped and the side joining them loses its arc.
    ''' </summary>
    Public Sub FigStraighten(FigOid As ObjectId, BegPnt As Point3d, EndPnt As Point3d)
        Dim FigEnt As Entity = FigOid.GetObject(OpenMode.ForWrite)
        Dim VtxLst As List(Of Vertex3d) = GetData(FigEnt)
        If VtxLst.Count < 3 Then Exit Sub
        Dim BegIdx As Integer = NearestVertex(VtxLst, BegPnt)
        Dim EndIdx As Integer = NearestVertex(VtxLst, EndPnt)
        ' * The vertices are walked in list order, whichever point was picked first
        Dim LowIdx As Integer = Math.Min(BegIdx, EndIdx)
        Dim HigIdx As Integer = Math.Max(BegIdx, EndIdx)
        If HigIdx - LowIdx < 1 Then Exit Sub
        VtxLst(LowIdx).Bulge = 0
        VtxLst.RemoveRange(LowIdx + 1, HigIdx - LowIdx - 1)
        SetData(FigEnt, VtxLst)
    End Sub

    ''' <summary>Return the index of the vertex nearest in plan to a point</summary>
    Private Function NearestVertex(VtxLst As List(Of Vertex3d), RefPnt As Point3d) As Integer
        Dim NeaIdx As Integer = 0
        For VtxIdx As Integer = 1 To VtxLst.Count - 1
            If ExtMath.Distance(VtxLst(VtxIdx).Point, RefPnt, False) < ExtMath.Distance(VtxLst(NeaIdx).Point, RefPnt, False) Then NeaIdx = VtxIdx
        Next
        Return NeaIdx
    End Function

End Module
