Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' A triangulated (TIN) surface built from points and break lines (Delaunay, see Triangulation).
''' Build(True) also writes it into the drawing as a surface: a block definition named Name,
''' marked with AppSupport.AppSurBlk, holding one 3D face per triangle, with a reference to it
''' in model space.
''' </summary>
Public Class TinSurface

    Private TriLst As New List(Of Triangle)
    Private CelSiz As Double
    Private CelMin As Point3d
    Private CelDic As Dictionary(Of Long, List(Of Integer))
    Private ShwPrm As Boolean = True

    ''' <summary>Surface (block) name used by Build(True)</summary>
    Public Property Name As String = ""
    ''' <summary>Source points; equal points in plan keep the first one's elevation</summary>
    Public Property Points As New List(Of Point3d)
    ''' <summary>Break lines: each vertex list becomes a chain of triangle edges</summary>
    Public Property BreakLines As New List(Of List(Of Point3d))

    Public Sub SetPoints(PntLst As List(Of Point3d))
        Points = PntLst
    End Sub

    ''' <summary>Take triangles as they are (those of a surface of the drawing) instead of building them</summary>
    Public Sub SetTriangles(NewLst As List(Of Triangle))
        TriLst = New List(Of Triangle)(NewLst)
        CelDic = Nothing
    End Sub

    ''' <summary>Echo progress messages while building (on by default)</summary>
    Public Sub ShowPrompt(PrmOnn As Boolean)
        ShwPrm = PrmOnn
    End Sub

    ''' <summary>Triangulate the points and break lines; AddDwg writes the surface into the drawing</summary>
    Public Sub Build(AddDwg As Boolean)
        Dim BegTim As Date = Now
        If ShwPrm Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Building Surface ... ", False)
        TriLst = New List(Of Triangle)
        CelDic = Nothing
        If Points IsNot Nothing AndAlso Points.Count + BreakLines.Sum(Function(BrkPnt) BrkPnt.Count) >= 3 Then
            Dim TinMsh As Triangulation.Mesh = Triangulation.BuildMesh(If(Points, New List(Of Point3d)), BreakLines)
            For Each TriV As Integer() In TinMsh.Result
                TriLst.Add(New Triangle(TinMsh.Point(TriV(0)), TinMsh.Point(TriV(1)), TinMsh.Point(TriV(2)), TriLst.Count))
            Next
        End If
        If ShwPrm Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Building Surface ... " & TriLst.Count & " Triangles, " &
            Now.Subtract(BegTim).TotalSeconds.ToString("0.00 Seconds"), True)
        If AddDwg AndAlso TriLst.Count > 0 Then WriteBlock()
    End Sub

    ''' <summary>Write the triangles as the surface block Name and reference it in model space</summary>
    Public Sub WriteBlock()
        Dim ActDbs As Database = SupExtDatabase.ActDbs
        If GenStrings.IsInvalid(Name) Then Name = GenDateTime.DateTimeKey(Nothing)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = ActDbs.BlockTableId.GetObject(OpenMode.ForWrite)
            Dim SurBtr As BlockTableRecord
            Dim NewBlk As Boolean = Not BlkTbl.Has(Name)
            If NewBlk Then
                SurBtr = New BlockTableRecord
                SurBtr.Name = Name
                SurBtr.Comments = AppSupport.AppSurBlk
                BlkTbl.Add(SurBtr)
                ActTrn.AddNewlyCreatedDBObject(SurBtr, True)
            Else
                ' * A rebuilt surface replaces the faces of the old one
                SurBtr = BlkTbl(Name).GetObject(OpenMode.ForWrite)
                For Each EntOid As ObjectId In SurBtr
                    EntOid.GetObject(OpenMode.ForWrite).Erase()
                Next
            End If
            For Each CurTri As Triangle In TriLst
                Dim SurFac As New Face(CurTri.PointA, CurTri.PointB, CurTri.PointC, CurTri.PointC, True, True, True, True)
                SurBtr.AppendEntity(SurFac)
                ActTrn.AddNewlyCreatedDBObject(SurFac, True)
            Next
            If NewBlk Then
                Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
                Dim SurRef As New BlockReference(Point3d.Origin, SurBtr.ObjectId)
                SurRef.SetDatabaseDefaults()
                MdlSpc.AppendEntity(SurRef)
                ActTrn.AddNewlyCreatedDBObject(SurRef, True)
            End If
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>The triangles, leaving out those with a side longer than MaxLen (0 keeps all)</summary>
    Public Function Triangles(MaxLen As Double) As List(Of Triangle)
        If MaxLen <= 0 Then Return New List(Of Triangle)(TriLst)
        Return TriLst.Where(Function(CurTri) CurTri.MaxSide <= MaxLen).ToList
    End Function

    ''' <summary>Index the triangles by the grid cells their extents cover</summary>
    Private Sub IndexCells()
        CelDic = New Dictionary(Of Long, List(Of Integer))
        If TriLst.Count = 0 Then Exit Sub
        Dim AllPnt As List(Of Point3d) = TriLst.SelectMany(Function(CurTri) {CurTri.PointA, CurTri.PointB, CurTri.PointC}).ToList
        Dim AllExt As Extents3d = SupExtPoint3d.Extents(AllPnt)
        CelMin = AllExt.MinPoint
        CelSiz = Math.Max(Math.Max(AllExt.MaxPoint.X - CelMin.X, AllExt.MaxPoint.Y - CelMin.Y) / Math.Max(1.0, Math.Sqrt(TriLst.Count / 2.0)), 0.000001)
        For TriIdx As Integer = 0 To TriLst.Count - 1
            Dim CurTri As Triangle = TriLst(TriIdx)
            Dim ColBeg As Integer = CellOf(Math.Min(CurTri.PointA.X, Math.Min(CurTri.PointB.X, CurTri.PointC.X)) - CelMin.X)
            Dim ColEnd As Integer = CellOf(Math.Max(CurTri.PointA.X, Math.Max(CurTri.PointB.X, CurTri.PointC.X)) - CelMin.X)
            Dim RowBeg As Integer = CellOf(Math.Min(CurTri.PointA.Y, Math.Min(CurTri.PointB.Y, CurTri.PointC.Y)) - CelMin.Y)
            Dim RowEnd As Integer = CellOf(Math.Max(CurTri.PointA.Y, Math.Max(CurTri.PointB.Y, CurTri.PointC.Y)) - CelMin.Y)
            For ColIdx As Integer = ColBeg To ColEnd
                For RowIdx As Integer = RowBeg To RowEnd
                    Dim CelKey As Long = CLng(ColIdx) << 32 Or CLng(CUInt(RowIdx))
                    If Not CelDic.ContainsKey(CelKey) Then CelDic.Add(CelKey, New List(Of Integer))
                    CelDic(CelKey).Add(TriIdx)
                Next
            Next
        Next
    End Sub

    Private Function CellOf(RelVal As Double) As Integer
        Return CInt(Math.Floor(RelVal / CelSiz))
    End Function

    ''' <summary>The triangle under a point, Nothing off the surface</summary>
    Public Function TriangleAt(ChkPnt As Point3d) As Triangle
        If CelDic Is Nothing Then IndexCells()
        If TriLst.Count = 0 Then Return Nothing
        ' * A point below or left of the triangles lies in no cell (and would not fit the key)
        If ChkPnt.X < CelMin.X OrElse ChkPnt.Y < CelMin.Y Then Return Nothing
        Dim CelKey As Long = CLng(CellOf(ChkPnt.X - CelMin.X)) << 32 Or CLng(CUInt(CellOf(ChkPnt.Y - CelMin.Y)))
        If Not CelDic.ContainsKey(CelKey) Then Return Nothing
        For Each TriIdx As Integer In CelDic(CelKey)
            If TriLst(TriIdx).Encloses(ChkPnt, True) Then Return TriLst(TriIdx)
        Next
        Return Nothing
    End Function

    ''' <summary>The surface elevation under a point, Surfaces.OffSur (-9999) off the surface</summary>
    Public Function ElevationAt(ChkPnt As Point3d) As Double
        Dim CurTri As Triangle = TriangleAt(ChkPnt)
        If CurTri Is Nothing Then Return Surfaces.OffSur
        Return CurTri.ElevationAt(ChkPnt)
    End Function

    ''' <summary>
    ''' Contour lines at the given elevations: the crossings of every triangle joined into point
    ''' lists, open or closed (first point repeated at the end). PrgBar, when given, shows the share
    ''' of elevations done.
    ''' </summary>
    Public Function Contours(CntElv As List(Of Double), PrgBar As ProgressBar) As List(Of List(Of Point3d))
        Contours = New List(Of List(Of Point3d))
        For ElvIdx As Integer = 0 To CntElv.Count - 1
            Contours.AddRange(JoinSegments(TriLst.Select(Function(CurTri) LevelCrossing(CurTri, CntElv(ElvIdx))).Where(Function(CurSeg) CurSeg IsNot Nothing).ToList))
            If PrgBar IsNot Nothing Then PrgBar.Value = CInt(PrgBar.Minimum + (PrgBar.Maximum - PrgBar.Minimum) * (ElvIdx + 1) / CntElv.Count)
        Next
    End Function

    ''' <summary>The segment where a level crosses a triangle, Nothing when it does not cross it</summary>
    Friend Shared Function LevelCrossing(CurTri As Triangle, LvlElv As Double) As Segment
        Dim CrsLst As New List(Of Point3d)
        For EdgIdx As Integer = 0 To 2
            Dim EdgBeg As Point3d = CurTri(EdgIdx)
            Dim EdgEnd As Point3d = CurTri((EdgIdx + 1) Mod 3)
            ' * A corner on the level counts for the edge leaving it only
            If (EdgBeg.Z - LvlElv) * (EdgEnd.Z - LvlElv) > 0 OrElse EdgBeg.Z = EdgEnd.Z OrElse EdgEnd.Z = LvlElv Then Continue For
            Dim EdgFac As Double = (LvlElv - EdgBeg.Z) / (EdgEnd.Z - EdgBeg.Z)
            CrsLst.Add(New Point3d(EdgBeg.X + (EdgEnd.X - EdgBeg.X) * EdgFac, EdgBeg.Y + (EdgEnd.Y - EdgBeg.Y) * EdgFac, LvlElv))
        Next
        If CrsLst.Count <> 2 OrElse CrsLst(0).IsEqualTo(CrsLst(1)) Then Return Nothing
        Return New Segment(CrsLst(0), CrsLst(1))
    End Function

    ''' <summary>Join segments end to end into point lists</summary>
    Friend Shared Function JoinSegments(SegLst As List(Of Segment)) As List(Of List(Of Point3d))
        JoinSegments = New List(Of List(Of Point3d))
        Dim PntKey = Function(KeyPnt As Point3d) Math.Round(KeyPnt.X, 6).ToString("R") & "," & Math.Round(KeyPnt.Y, 6).ToString("R")
        Dim EndDic As New Dictionary(Of String, List(Of Integer))
        For SegIdx As Integer = 0 To SegLst.Count - 1
            For Each EndPnt As Point3d In {SegLst(SegIdx).BegPnt, SegLst(SegIdx).EndPnt}
                Dim CurKey As String = PntKey(EndPnt)
                If Not EndDic.ContainsKey(CurKey) Then EndDic.Add(CurKey, New List(Of Integer))
                EndDic(CurKey).Add(SegIdx)
            Next
        Next
        Dim SegUse(SegLst.Count - 1) As Boolean
        Dim NextFrom = Function(FroPnt As Point3d) As Integer
                           For Each SegIdx As Integer In EndDic(PntKey(FroPnt))
                               If Not SegUse(SegIdx) Then Return SegIdx
                           Next
                           Return -1
                       End Function
        For BegIdx As Integer = 0 To SegLst.Count - 1
            If SegUse(BegIdx) Then Continue For
            SegUse(BegIdx) = True
            Dim PntLst As New List(Of Point3d) From {SegLst(BegIdx).BegPnt, SegLst(BegIdx).EndPnt}
            ' * Grow forward from the end, then backward from the start
            For DirIdx As Integer = 0 To 1
                Do
                    Dim TipPnt As Point3d = If(DirIdx = 0, PntLst(PntLst.Count - 1), PntLst(0))
                    Dim NxtIdx As Integer = NextFrom(TipPnt)
                    If NxtIdx < 0 Then Exit Do
                    SegUse(NxtIdx) = True
                    Dim NxtSeg As Segment = SegLst(NxtIdx)
                    Dim NewPnt As Point3d = If(PntKey(NxtSeg.BegPnt) = PntKey(TipPnt), NxtSeg.EndPnt, NxtSeg.BegPnt)
                    If DirIdx = 0 Then PntLst.Add(NewPnt) Else PntLst.Insert(0, NewPnt)
                Loop
            Next
            JoinSegments.Add(PntLst)
        Next
    End Function

End Class
