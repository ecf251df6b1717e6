Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Surfaces: a surface is a block definition named after it, marked with the comment
''' AppSupport.AppSurBlk, whose 3D faces are the surface triangles.
''' </summary>
Public Module Surfaces

    ''' <summary>Elevation returned for a point off the surface</summary>
    Public Const OffSur As Double = -9999

    ''' <summary>A surface chosen by the user: its name and whether the choice is valid</summary>
    Public Structure SurfaceInfo
        Public SurNam As String
        Public ValRes As Boolean
    End Structure

    ''' <summary>Return the triangles of a surface; an unknown surface gives none</summary>
    Public Function Triangles(SurNam As String) As List(Of Triangle)
        Triangles = New List(Of Triangle)
        If GenStrings.IsInvalid(SurNam) Then Exit Function
        Dim SurBtr As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, SurNam, OpenMode.ForRead)
        If SurBtr Is Nothing OrElse SurBtr.Comments <> AppSupport.AppSurBlk Then Exit Function
        For Each EntOid As ObjectId In SurBtr
            Dim SurFac As Face = TryCast(EntOid.GetObject(OpenMode.ForRead), Face)
            If SurFac IsNot Nothing Then Triangles.Add(New Triangle(SurFac.GetVertexAt(0), SurFac.GetVertexAt(1), SurFac.GetVertexAt(2)))
        Next
    End Function

    ''' <summary>Return the names of the drawing's surfaces, name to name</summary>
    Public Function GetNameDict() As Dictionary(Of String, String)
        Dim NamDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim BlkTbl As BlockTable = SupExtDatabase.ActDbs.BlockTableId.GetObject(OpenMode.ForRead)
        For Each BlkOid As ObjectId In BlkTbl
            Dim BlkRec As BlockTableRecord = BlkOid.GetObject(OpenMode.ForRead)
            If BlkRec.Comments = AppSupport.AppSurBlk Then NamDic(BlkRec.Name) = BlkRec.Name
        Next
        Return NamDic
    End Function

    ''' <summary>Return the surface triangle under a point, Nothing off the surface</summary>
    Public Function GetTriangleAt(ChkPnt As Point3d, SurNam As String) As Triangle
        For Each CurTri As Triangle In Triangles(SurNam)
            If CurTri.Encloses(ChkPnt, True) Then Return CurTri
        Next
        Return Nothing
    End Function

    ''' <summary>Return the surface elevation under a point, OffSur (-9999) off the surface</summary>
    Public Function ElevAtPoint(ChkPnt As Point3d, SurNam As String) As Double
        Dim CurTri As Triangle = GetTriangleAt(ChkPnt, SurNam)
        If CurTri Is Nothing Then Return OffSur
        Return CurTri.ElevationAt(ChkPnt)
    End Function

    ''' <summary>
    ''' Return where the segment from one point to another first meets the surface; the origin
    ''' when it does not.
    ''' </summary>
    Public Function Intersection(SurNam As String, BegPnt As Point3d, EndPnt As Point3d) As Point3d
        Const StpCnt As Integer = 200
        Dim PrvDif As Double = Double.NaN
        Dim PrvPnt As Point3d = BegPnt
        For StpIdx As Integer = 0 To StpCnt
            Dim StpFac As Double = StpIdx / StpCnt
            Dim CurPnt As Point3d = BegPnt + (EndPnt - BegPnt) * StpFac
            Dim SurElv As Double = ElevAtPoint(CurPnt, SurNam)
            If SurElv <= OffSur Then PrvDif = Double.NaN : Continue For
            Dim CurDif As Double = CurPnt.Z - SurElv
            If CurDif = 0 Then Return New Point3d(CurPnt.X, CurPnt.Y, SurElv)
            ' * A change of side brackets the crossing; interpolate inside the step
            If Not Double.IsNaN(PrvDif) AndAlso Math.Sign(CurDif) <> Math.Sign(PrvDif) Then
                Dim CrsPnt As Point3d = PrvPnt + (CurPnt - PrvPnt) * (PrvDif / (PrvDif - CurDif))
                Return New Point3d(CrsPnt.X, CrsPnt.Y, ElevAtPoint(CrsPnt, SurNam))
            End If
            PrvDif = CurDif
            PrvPnt = CurPnt
        Next
        Return New Point3d
    End Function

    ''' <summary>Ask for a surface by name; the answer is valid when the drawing has that surface</summary>
    Public Function EditorSelect() As SurfaceInfo
        Dim SurInf As New SurfaceInfo
        Dim SurDic As Dictionary(Of String, String) = GetNameDict()
        If SurDic.Count = 0 Then Return SurInf
        Dim SurOpt As New PromptStringOptions(vbLf & "DS> Surface Name <" & SurDic.Keys.First & ">: ")
        SurOpt.AllowSpaces = True
        Dim SurRes As PromptResult = SupExtEditor.ActEdt.GetString(SurOpt)
        If SurRes.Status <> PromptStatus.OK Then Return SurInf
        SurInf.SurNam = If(GenStrings.IsValid(SurRes.StringResult), SurRes.StringResult, SurDic.Keys.First)
        SurInf.ValRes = SurDic.ContainsKey(SurInf.SurNam)
        Return SurInf
    End Function

    ''' <summary>Return the points of surface source files: point clouds, grids (every cell) and TIN files</summary>
    Public Function QuickCollect(FilLst As List(Of String)) As List(Of Point3d)
        QuickCollect = New List(Of Point3d)
        For Each SrcFil As String In FilLst
            Select Case ComSupport.ImportType(SrcFil)
                Case "CLD"
                    Using CldFil As New CloudFile
                        CldFil.Import(SrcFil, False)
                        QuickCollect.AddRange(CldFil.Points)
                    End Using
                Case "GRD"
                    Dim GrdFil As New GridFile
                    GrdFil.Import(SrcFil, False)
                    QuickCollect.AddRange(GrdFil(1))
                Case "TIN"
                    Dim TinFil As New TinFile
                    TinFil.EchoOutput = False
                    TinFil.Import(SrcFil, False)
                    QuickCollect.AddRange(TinFil.Points)
            End Select
        Next
    End Function

    ''' <summary>
    ''' Triangulate points into a new surface of the drawing, named by the date and time; SurTyp
    ''' names the TIN method (Delaunay or Dwyer, both give the Delaunay triangulation). True when
    ''' the surface has triangles.
    ''' </summary>
    Public Function QuickMakeTin(PntLst As List(Of Point3d), SurTyp As String) As Boolean
        Dim TinSur As New TinSurface
        TinSur.Name = GenDateTime.DateTimeKey(Nothing)
        TinSur.SetPoints(PntLst)
        TinSur.Build(True)
        Return TinSur.Triangles(0.0).Count > 0
    End Function

    ''' <summary>Set the points' elevations to a surface's; points off the surface keep theirs</summary>
    Public Sub ElevatePoints(PntLst As List(Of Point3d), SurNam As String)
        Dim TriLst As List(Of Triangle) = Triangles(SurNam)
        For PntIdx As Integer = 0 To PntLst.Count - 1
            For Each CurTri As Triangle In TriLst
                If CurTri.Encloses(PntLst(PntIdx), True) Then
                    PntLst(PntIdx) = New Point3d(PntLst(PntIdx).X, PntLst(PntIdx).Y, CurTri.ElevationAt(PntLst(PntIdx)))
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>The points (triangle corners) of a surface</summary>
    Public Class Points

        ''' <summary>Return the corners of a surface's triangles that lie inside extents in plan, each once</summary>
        Public Shared Function InExtents(SurNam As String, LimExt As Extents3d) As List(Of Point3d)
            Dim CrnLst As New List(Of Point3d)
            For Each CurTri As Triangle In Triangles(SurNam)
                For Each CrnPnt As Point3d In {CurTri.PointA, CurTri.PointB, CurTri.PointC}
                    SupExtPoint3d.CheckAdd(CrnLst, CrnPnt)
                Next
            Next
            Return SupExtPoint3d.InteriorPts(CrnLst, LimExt)
        End Function

        ''' <summary>
        ''' Return, per boundary (closed point list by name), the surface points inside it: a grid
        ''' of points a spacing apart over the boundary's extents, with the surface elevation, and
        ''' the surface's own corners. Boundaries without a point on the surface are left out.
        ''' </summary>
        Public Shared Function InBoundaries(SurNam As String, BndDic As Dictionary(Of String, List(Of Point3d)), GrdSpc As Double) As Dictionary(Of String, List(Of Point3d))
            Dim PntDic As New Dictionary(Of String, List(Of Point3d))
            For Each BndKvp As KeyValuePair(Of String, List(Of Point3d)) In BndDic
                If BndKvp.Value.Count < 3 Then Continue For
                Dim BndExt As Extents3d = SupExtPoint3d.Extents(BndKvp.Value)
                Dim InsLst As List(Of Point3d) = InExtents(SurNam, BndExt).Where(Function(CurPnt) SupExtPoint3d.Encloses(BndKvp.Value, CurPnt)).ToList
                If GrdSpc > 0 Then
                    For GrdX As Double = BndExt.MinPoint.X To BndExt.MaxPoint.X Step GrdSpc
                        For GrdY As Double = BndExt.MinPoint.Y To BndExt.MaxPoint.Y Step GrdSpc
                            Dim GrdPnt As New Point3d(GrdX, GrdY, 0)
                            If Not SupExtPoint3d.Encloses(BndKvp.Value, GrdPnt) Then Continue For
                            Dim GrdElv As Double = ElevAtPoint(GrdPnt, SurNam)
                            If GrdElv <> OffSur Then InsLst.Add(New Point3d(GrdX, GrdY, GrdElv))
                        Next
                    Next
                End If
                If InsLst.Count > 0 Then PntDic.Add(BndKvp.Key, InsLst)
            Next
            Return PntDic
        End Function

    End Class

End Module
