Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' TaltaZa Surface Commands Utility Module: surfaces made, read, written, converted and edited
''' from the command line. A surface is what Surfaces keeps (a block of 3D faces named after it);
''' TinSurface triangulates and writes it, TinFile, GridFile and CloudFile read and write files.
''' </summary>
Partial Public Module SurCmdUtils

    ''' <summary>Ask for a surface of the drawing; its name, empty (with a notice) when there is none</summary>
    Private Function SelectSurface() As String
        Dim SurInf As Surfaces.SurfaceInfo = Surfaces.EditorSelect
        If SurInf.ValRes Then Return SurInf.SurNam
        SupExtEditor.EchoString(ActEdt, "DS> Surface Not Found!", True)
        Return ""
    End Function

    ''' <summary>Ask for the name of a surface to write, DefNam on Enter; empty when cancelled</summary>
    Private Function AskName(DefNam As String) As String
        Dim NamOpt As New PromptStringOptions(vbLf & "DS> Surface Name <" & DefNam & ">: ")
        NamOpt.AllowSpaces = True
        Dim NamRes As PromptResult = ActEdt.GetString(NamOpt)
        If NamRes.Status <> PromptStatus.OK Then Return ""
        Return If(GenStrings.IsValid(NamRes.StringResult), NamRes.StringResult.Trim, DefNam)
    End Function

    ''' <summary>Ask for a positive distance, offered and kept per command in the registry</summary>
    Private Function AskDouble(PmtStr As String, CmdKey As String, ValKey As String, DefVal As Double) As Double
        Dim DblOpt As New PromptDoubleOptions(vbLf & "DS> " & PmtStr & ": ")
        DblOpt.DefaultValue = GenRegistry.RegGetValue(AppSupport.AppKey, CmdKey, ValKey, DefVal)
        DblOpt.UseDefaultValue = True
        Dim DblRes As PromptDoubleResult = ActEdt.GetDouble(DblOpt)
        If DblRes.Status <> PromptStatus.OK Then Return Double.NaN
        GenRegistry.RegPutValue(AppSupport.AppKey, CmdKey, ValKey, DblRes.Value)
        Return DblRes.Value
    End Function

    ''' <summary>Return the triangles of a drawing surface</summary>
    Private Function SurfaceTriangles(SurNam As String) As List(Of Triangle)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return Surfaces.Triangles(SurNam)
        End Using
    End Function

    ''' <summary>Return the corners of triangles, each once</summary>
    Private Function CornerPoints(TriLst As List(Of Triangle)) As List(Of Point3d)
        Dim CrnDic As New Dictionary(Of Point3d, Boolean)
        For Each CurTri As Triangle In TriLst
            For Each CrnPnt As Point3d In {CurTri.PointA, CurTri.PointB, CurTri.PointC}
                CrnDic(CrnPnt) = True
            Next
        Next
        Return CrnDic.Keys.ToList
    End Function

    ''' <summary>Triangulate points (and break lines) without writing them</summary>
    Private Function Triangulate(PntLst As List(Of Point3d), BrkLst As List(Of List(Of Point3d))) As List(Of Triangle)
        Dim TinSur As New TinSurface
        TinSur.SetPoints(PntLst)
        If BrkLst IsNot Nothing Then TinSur.BreakLines = BrkLst
        TinSur.Build(False)
        Return TinSur.Triangles(0.0)
    End Function

    ''' <summary>Write triangles as the drawing surface SurNam, replacing the faces of one of that name</summary>
    Private Sub WriteSurface(SurNam As String, TriLst As List(Of Triangle))
        Dim TinSur As New TinSurface
        TinSur.Name = SurNam
        TinSur.SetTriangles(TriLst)
        TinSur.WriteBlock()
        SupExtEditor.EchoString(ActEdt, "DS> Surface " & SurNam & ": " & TriLst.Count & " Triangles", True)
    End Sub

    ''' <summary>
    ''' SurQuiMak: a TIN from selected survey points, nodes and figures. A figure tagged as a
    ''' break line (SurTagBrk) becomes a chain of triangle edges, one tagged as a boundary
    ''' (SurTagBnd) is a break line too and keeps only the triangles inside it; the vertices of
    ''' other figures are taken as points.
    ''' </summary>
    Public Sub QuickMake()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        ' * Select the points and figures
        ActEdt.WriteMessage(vbLf & "DS> Select Points and Figures: ")
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "INSERT,POINT,LINE,ARC,LWPOLYLINE,POLYLINE")})
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PntLst As New List(Of Point3d)
        Dim BrkLst As New List(Of List(Of Point3d))
        Dim BndLst As New List(Of List(Of Point3d))
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                If TypeOf CurEnt Is BlockReference Then
                    ' * Of the blocks only survey point symbols count
                    If Points.Block2Survey(CurEnt) IsNot Nothing Then PntLst.Add(CType(CurEnt, BlockReference).Position)
                ElseIf TypeOf CurEnt Is DBPoint Then
                    PntLst.Add(CType(CurEnt, DBPoint).Position)
                Else
                    Dim FigPts As List(Of Point3d) = SupExtEntity.Points(CurEnt, New PointParms(-1.0#))
                    If CurEnt.GetXDataForApplication(AppSupport.AidBndTag) IsNot Nothing Then
                        BndLst.Add(FigPts)
                        BrkLst.Add(SupExtPoint3d.Closed(FigPts, True, 0.0001))
                    ElseIf CurEnt.GetXDataForApplication(AppSupport.AidBrkTag) IsNot Nothing Then
                        BrkLst.Add(FigPts)
                    Else
                        PntLst.AddRange(FigPts)
                    End If
                End If
            Next
            ActTrn.Commit()
        End Using
        If PntLst.Count + BrkLst.Sum(Function(BrkPts) BrkPts.Count) < 3 Then
            SupExtEditor.EchoString(ActEdt, "DS> At Least Three Points Needed!", True)
            Exit Sub
        End If

        ' * Triangulate, keeping only what lies inside the boundaries
        Dim SurNam As String = AskName(GenDateTime.DateTimeKey(Nothing))
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim TriLst As List(Of Triangle) = Triangulate(PntLst, BrkLst)
        If BndLst.Count > 0 Then
            TriLst = TriLst.Where(Function(CurTri) BndLst.Any(Function(BndPts) SupExtPoint3d.Encloses(BndPts, SupExtPoint3d.Average(CurTri.Points), False))).ToList
        End If
        If TriLst.Count = 0 Then
            SupExtEditor.EchoString(ActEdt, "DS> No Triangles Made!", True)
            Exit Sub
        End If
        WriteSurface(SurNam, TriLst)

    End Sub

    ''' <summary>
    ''' SurFilImp: a surface read from a file: a surface (TIN) file keeps its own triangles, the
    ''' points of a grid or point cloud file are triangulated. It is named after the file.
    ''' </summary>
    Public Sub Import()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim FilLst As New List(Of String)
        FilLst.AddRange(TinSupport.TinImportFilters)
        FilLst.AddRange(GridSupport.GrdImportFilters)
        FilLst.AddRange(CloudSupport.CldImportFilters)
        Dim SrcFil As String
        Using FilDia As New OpenFileDialog
            FilDia.Title = "Select Surface File"
            FilDia.Filter = "All Surface Files|" & String.Join(";", FilLst.Select(Function(FilFlt) FilFlt.Split("|"c)(1))) & "|" & String.Join("|", FilLst)
            If FilDia.ShowDialog <> DialogResult.OK Then Exit Sub
            SrcFil = FilDia.FileName
        End Using

        ' * Read the triangles or the points of the file
        Dim TriLst As New List(Of Triangle)
        Select Case ComSupport.ImportType(SrcFil)
            Case "TIN"
                Dim TinFil As New TinFile
                TinFil.Import(SrcFil, False)
                If TinFil.IsValid Then
                    Dim FilPts As List(Of Point3d) = TinFil.Points
                    For Each FilTri As TinSupport.TinTriangle In TinFil.Triangles
                        TriLst.Add(New Triangle(FilPts(FilTri.Id1), FilPts(FilTri.Id2), FilPts(FilTri.Id3)))
                    Next
                End If
            Case "GRD", "CLD"
                Dim PntLst As List(Of Point3d) = Surfaces.QuickCollect(New List(Of String) From {SrcFil})
                If PntLst.Count >= 3 Then TriLst = Triangulate(PntLst, Nothing)
        End Select
        If TriLst.Count = 0 Then
            SupExtEditor.EchoString(ActEdt, "DS> No Surface Read From " & IO.Path.GetFileName(SrcFil) & "!", True)
            Exit Sub
        End If
        Dim SurNam As String = AskName(IO.Path.GetFileNameWithoutExtension(SrcFil))
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        WriteSurface(SurNam, TriLst)

    End Sub

    ''' <summary>SurExpPts: the points (triangle corners) of a surface written to a point cloud file</summary>
    Public Sub ExportPts()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim PntLst As List(Of Point3d) = CornerPoints(SurfaceTriangles(SurNam))
        Using FilDia As New SaveFileDialog
            FilDia.Title = "Surface Points File"
            FilDia.Filter = String.Join("|", CloudSupport.CldExportFilters)
            FilDia.FileName = SurNam
            If FilDia.ShowDialog <> DialogResult.OK Then Exit Sub
            Using CldFil As New CloudFile
                CldFil.AddList(PntLst)
                CldFil.Export(FilDia.FileName)
            End Using
            SupExtEditor.EchoString(ActEdt, "DS> " & PntLst.Count & " Points Written To " & IO.Path.GetFileName(FilDia.FileName), True)
        End Using

    End Sub

    ''' <summary>SurCnvMes: a surface from selected 3D faces and meshes, each face as one or two triangles</summary>
    Public Sub ConvertMesh()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        ActEdt.WriteMessage(vbLf & "DS> Select 3D Faces and Meshes: ")
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "3DFACE,MESH")})
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim TriLst As New List(Of Triangle)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                Dim FacLst As New List(Of Face)
                If TypeOf CurEnt Is Face Then FacLst.Add(CurEnt)
                If TypeOf CurEnt Is SubDMesh Then FacLst.AddRange(SupExtMesh.ToFaces(CurEnt))
                ' * A quadrilateral splits along its first diagonal
                For Each CurFac As Face In FacLst
                    Dim CrnLst As List(Of Point3d) = SupExtFace.Points(CurFac)
                    CrnLst.RemoveAt(CrnLst.Count - 1)
                    For CrnIdx As Integer = 1 To CrnLst.Count - 2
                        TriLst.Add(New Triangle(CrnLst(0), CrnLst(CrnIdx), CrnLst(CrnIdx + 1)))
                    Next
                    ' * The faces of a mesh are made for the purpose
                    If CurFac IsNot CurEnt Then CurFac.Dispose()
                Next
            Next
            ActTrn.Commit()
        End Using
        If TriLst.Count = 0 Then
            SupExtEditor.EchoString(ActEdt, "DS> No Faces Selected!", True)
            Exit Sub
        End If
        Dim SurNam As String = AskName(GenDateTime.DateTimeKey(Nothing))
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        WriteSurface(SurNam, TriLst)

    End Sub

    ''' <summary>Return the triangles of a regular grid: two per cell whose four nodes have values</summary>
    Private Function GridTriangles(GrdSur As GridSurface) As List(Of Triangle)
        GridTriangles = New List(Of Triangle)
        Dim NodPnt = Function(ColIdx As Integer, RowIdx As Integer) New Point3d(GrdSur.Origin.X + ColIdx * GrdSur.CellSize, GrdSur.Origin.Y + RowIdx * GrdSur.CellSize, GrdSur.NodeValue(ColIdx, RowIdx))
        For ColIdx As Integer = 0 To GrdSur.ColumnCount - 2
            For RowIdx As Integer = 0 To GrdSur.RowCount - 2
                If GrdSur.NodeValue(ColIdx, RowIdx) = GridSurface.NoData OrElse GrdSur.NodeValue(ColIdx + 1, RowIdx) = GridSurface.NoData OrElse
                   GrdSur.NodeValue(ColIdx, RowIdx + 1) = GridSurface.NoData OrElse GrdSur.NodeValue(ColIdx + 1, RowIdx + 1) = GridSurface.NoData Then Continue For
                GridTriangles.Add(New Triangle(NodPnt(ColIdx, RowIdx), NodPnt(ColIdx + 1, RowIdx), NodPnt(ColIdx + 1, RowIdx + 1)))
                GridTriangles.Add(New Triangle(NodPnt(ColIdx, RowIdx), NodPnt(ColIdx + 1, RowIdx + 1), NodPnt(ColIdx, RowIdx + 1)))
            Next
        Next
    End Function

    ''' <summary>Return the grid of a surface: nodes a cell size apart over its extents, valued under it</summary>
    Private Function SurfaceGrid(SurNam As String, TriLst As List(Of Triangle), CelSiz As Double) As GridSurface
        Dim TinSur As New TinSurface
        TinSur.SetTriangles(TriLst)
        Dim GrdSur As New GridSurface(SurNam, TriangleList.Extents(TriLst), CelSiz)
        GrdSur.ApplyTriangulation(TinSur)
        Return GrdSur
    End Function

    ''' <summary>
    ''' SurCnvTyp: a surface turned into a grid (triangles over the nodes of a regular grid, a cell
    ''' size apart) or back into a TIN (its corners triangulated again); it keeps its name.
    ''' </summary>
    Public Sub ConvertType()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim KeyOpt As New PromptKeywordOptions(vbLf & "DS> Convert To [Grid/Tin]: ")
        KeyOpt.Keywords.Add("Grid")
        KeyOpt.Keywords.Add("Tin")
        KeyOpt.Keywords.Default = "Grid"
        KeyOpt.AllowNone = True
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK AndAlso KeyRes.Status <> PromptStatus.None Then Exit Sub
        Dim TriLst As List(Of Triangle) = SurfaceTriangles(SurNam)
        If KeyRes.StringResult = "Tin" Then
            TriLst = Triangulate(CornerPoints(TriLst), Nothing)
        Else
            Dim CelSiz As Double = AskDouble("Grid Cell Size", "SurCnvTyp", "CelSiz", 10.0)
            If Double.IsNaN(CelSiz) Then Exit Sub
            If CelSiz <= 0 Then
                SupExtEditor.EchoString(ActEdt, "DS> Cell Size Must Be Positive!", True)
                Exit Sub
            End If
            TriLst = GridTriangles(SurfaceGrid(SurNam, TriLst, CelSiz))
        End If
        If TriLst.Count = 0 Then
            SupExtEditor.EchoString(ActEdt, "DS> No Triangles Made!", True)
            Exit Sub
        End If
        WriteSurface(SurNam, TriLst)

    End Sub

    ''' <summary>SurTinGrd: a surface written as an elevation grid file, nodes a cell size apart</summary>
    Public Sub TinToGrid()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim SurNam As String = SelectSurface()
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim CelSiz As Double = AskDouble("Grid Cell Size", "SurTinGrd", "CelSiz", 10.0)
        If Double.IsNaN(CelSiz) Then Exit Sub
        If CelSiz <= 0 Then
            SupExtEditor.EchoString(ActEdt, "DS> Cell Size Must Be Positive!", True)
            Exit Sub
        End If
        Using FilDia As New SaveFileDialog
            FilDia.Title = "Grid File"
            FilDia.Filter = String.Join("|", GridSupport.GrdExportFilters)
            FilDia.FileName = SurNam
            If FilDia.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim GrdSur As GridSurface = SurfaceGrid(SurNam, SurfaceTriangles(SurNam), CelSiz)
            GridFile.Export(FilDia.FileName, GrdSur)
            SupExtEditor.EchoString(ActEdt, "DS> Grid " & GrdSur.ColumnCount & " x " & GrdSur.RowCount & " Written To " & IO.Path.GetFileName(FilDia.FileName), True)
        End Using

    End Sub

    ''' <summary>
    ''' SurCnvSec: a plan surface from sections. Per section: its sample line in plan (offset 0 at
    ''' the line's middle, positive toward its end), the section polyline in its view, and the
    ''' view's origin (offset 0 at the datum elevation) with the datum and vertical scale; every
    ''' section vertex is put back on its sample line at its elevation. Enter ends the sections.
    ''' </summary>
    Public Sub SectToPlan()

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim PntLst As New List(Of Point3d)
        Dim SecCnt As Integer = 0
        Do
            ' * The sample line
            Dim SmpOpt As New PromptEntityOptions(vbLf & "DS> Select Sample Line <Done>: ")
            SmpOpt.SetRejectMessage(vbLf & "DS> Lines and Polylines Only!")
            SmpOpt.AddAllowedClass(GetType(Line), True)
            SmpOpt.AddAllowedClass(GetType(Polyline), True)
            SmpOpt.AllowNone = True
            Dim SmpRes As PromptEntityResult = ActEdt.GetEntity(SmpOpt)
            If SmpRes.Status = PromptStatus.None Then Exit Do
            If SmpRes.Status <> PromptStatus.OK Then Exit Sub
            ' * The section polyline and its view
            Dim SecOpt As New PromptEntityOptions(vbLf & "DS> Select Section Polyline: ")
            SecOpt.SetRejectMessage(vbLf & "DS> Polylines Only!")
            SecOpt.AddAllowedClass(GetType(Polyline), True)
            Dim SecRes As PromptEntityResult = ActEdt.GetEntity(SecOpt)
            If SecRes.Status <> PromptStatus.OK Then Exit Sub
            Dim OrgRes As PromptPointResult = ActEdt.GetPoint(vbLf & "DS> Section View Origin (Offset 0 at Datum): ")
            If OrgRes.Status <> PromptStatus.OK Then Exit Sub
            Dim DatElv As Double = AskDouble("Datum Elevation", "SurCnvSec", "DatElv", 0.0)
            If Double.IsNaN(DatElv) Then Exit Sub
            Dim VerScl As Double = AskDouble("Vertical Scale", "SurCnvSec", "VerScl", 1.0)
            If Double.IsNaN(VerScl) Then Exit Sub
            If VerScl <= 0 Then
                SupExtEditor.EchoString(ActEdt, "DS> Vertical Scale Must Be Positive!", True)
                Continue Do
            End If
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim SmpCrv As Curve = SmpRes.ObjectId.GetObject(OpenMode.ForRead)
                Dim SecPln As Polyline = SecRes.ObjectId.GetObject(OpenMode.ForRead)
                Dim SmpBeg As Point3d = SmpCrv.StartPoint, SmpEnd As Point3d = SmpCrv.EndPoint
                Dim SmpMid As Point3d = SupExtPoint3d.HalfWayTo(SmpBeg, SmpEnd)
                Dim SmpDir As Vector3d = New Vector3d(SmpEnd.X - SmpBeg.X, SmpEnd.Y - SmpBeg.Y, 0).GetNormal
                For VtxIdx As Integer = 0 To SecPln.NumberOfVertices - 1
                    Dim SecPnt As Point3d = SecPln.GetPoint3dAt(VtxIdx)
                    Dim OfsVal As Double = SecPnt.X - OrgRes.Value.X
                    Dim ElvVal As Double = DatElv + (SecPnt.Y - OrgRes.Value.Y) / VerScl
                    PntLst.Add(New Point3d(SmpMid.X + SmpDir.X * OfsVal, SmpMid.Y + SmpDir.Y * OfsVal, ElvVal))
                Next
            End Using
            SecCnt += 1
        Loop
        If PntLst.Count < 3 Then
            SupExtEditor.EchoString(ActEdt, "DS> At Least Three Section Points Needed!", True)
            Exit Sub
        End If

        ' * Triangulate the plan points of all sections
        Dim SurNam As String = AskName(GenDateTime.DateTimeKey(Nothing))
        If GenStrings.IsInvalid(SurNam) Then Exit Sub
        Dim TriLst As List(Of Triangle) = Triangulate(PntLst, Nothing)
        If TriLst.Count = 0 Then
            SupExtEditor.EchoString(ActEdt, "DS> No Triangles Made!", True)
            Exit Sub
        End If
        SupExtEditor.EchoString(ActEdt, "DS> " & SecCnt & " Sections, " & PntLst.Count & " Points", True)
        WriteSurface(SurNam, TriLst)

    End Sub

End Module
