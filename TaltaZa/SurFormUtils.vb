Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' What the surface dialogs share: the surface names of a pick list, the points and break lines
''' of a selection, a TIN rebuilt from a surface, and the contours, outlines and polylines they
''' draw into model space.
''' </summary>
Friend Module SurFormUtils

    ''' <summary>
    ''' Fill a pick list with the drawing's surfaces and choose the one last used (kept under the
    ''' dialog's key) when the drawing still has it, else the first. False when there is none.
    ''' </summary>
    Public Function FillNames(SurCmb As ComboBox, ObjKey As String) As Boolean
        SurCmb.Items.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SurCmb.Items.AddRange(KeyArray(Surfaces.GetNameDict))
        End Using
        If SurCmb.Items.Count = 0 Then Return False
        Dim OldNam As String = RegGetValue("TaltaZa", ObjKey, SurCmb.Name, "")
        SurCmb.Text = If(SurCmb.Items.Contains(OldNam), OldNam, SurCmb.Items.Item(0))
        Return True
    End Function

    ''' <summary>
    ''' Ask for a selection and split it into surface points (survey points, point objects) and
    ''' break lines (the vertices of curves). The number of objects used is returned.
    ''' </summary>
    Public Function SelectSources(PmtStr As String, PntLst As List(Of Point3d), BrkLst As List(Of List(Of Point3d))) As Integer
        ActEdt.WriteMessage(vbLf & PmtStr)
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection()
        If SelRes.Status <> PromptStatus.OK Then Return 0
        Dim UseCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                If TypeOf CurEnt Is DBPoint Then
                    PntLst.Add(DirectCast(CurEnt, DBPoint).Position)
                ElseIf TypeOf CurEnt Is BlockReference Then
                    ' * Only survey points: a surface's own insertion is no source
                    Dim SurPnt As SurveyPoint = Points.Block2Survey(CurEnt)
                    If SurPnt Is Nothing Then Continue For
                    PntLst.Add(SurPnt.Location)
                ElseIf TypeOf CurEnt Is Curve Then
                    Dim CrvPts As List(Of Point3d) = SupExtCurve.DeCurved(CurEnt)
                    If CrvPts.Count < 2 Then Continue For
                    If DirectCast(CurEnt, Curve).Closed AndAlso Not CrvPts.First.IsEqualTo(CrvPts.Last) Then CrvPts.Add(CrvPts.First)
                    BrkLst.Add(CrvPts)
                Else
                    Continue For
                End If
                UseCnt += 1
            Next
            ActTrn.Commit()
        End Using
        Return UseCnt
    End Function

    ''' <summary>The corners of a surface's triangles, each once</summary>
    Public Function SurfacePoints(SurNam As String) As List(Of Point3d)
        Dim CrnLst As New List(Of Point3d)
        Dim KeySet As New HashSet(Of String)
        For Each CurTri As Triangle In Surfaces.Triangles(SurNam)
            For Each CrnPnt As Point3d In CurTri.Points
                If KeySet.Add(CrnPnt.X.ToString("R") & "," & CrnPnt.Y.ToString("R")) Then CrnLst.Add(CrnPnt)
            Next
        Next
        Return CrnLst
    End Function

    ''' <summary>A TIN of points, built quietly and kept out of the drawing</summary>
    Public Function MakeTin(PntLst As List(Of Point3d)) As TinSurface
        Dim TinSur As New TinSurface
        TinSur.ShowPrompt(False)
        TinSur.SetPoints(PntLst)
        TinSur.Build(False)
        Return TinSur
    End Function

    ''' <summary>A surface of the drawing as a TIN of its own triangles, for fast elevations and triangles under points</summary>
    Public Function SurfaceTin(SurNam As String) As TinSurface
        Dim TinSur As New TinSurface
        TinSur.Name = SurNam
        TinSur.SetTriangles(Surfaces.Triangles(SurNam))
        Return TinSur
    End Function

    ''' <summary>A layer's ObjectId, the layer made with a colour index when the drawing lacks it</summary>
    Public Function LayerId(ActTrn As Transaction, LayNam As String, ColIdx As Integer) As ObjectId
        Return SupExtDatabase.LayerAdd(ActDbs, LayNam, If(ColIdx > 0 AndAlso ColIdx < 256, ColIdx, -1))
    End Function

    ''' <summary>Append an entity to model space on a layer and return its ObjectId</summary>
    Public Function AddEntity(ActTrn As Transaction, CurEnt As Entity, LayNam As String, Optional ColIdx As Integer = -1) As ObjectId
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
        CurEnt.SetDatabaseDefaults()
        If GenStrings.IsValid(LayNam) Then
            LayerId(ActTrn, LayNam, ColIdx)
            CurEnt.Layer = LayNam
        End If
        AddEntity = MdlSpc.AppendEntity(CurEnt)
        ActTrn.AddNewlyCreatedDBObject(CurEnt, True)
    End Function

    ''' <summary>A 3D polyline through points, open or closed, appended on a layer</summary>
    Public Function AddPoly3d(ActTrn As Transaction, PntLst As List(Of Point3d), IsClosed As Boolean, LayNam As String) As ObjectId
        Dim NewPly As New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection(PntLst.ToArray), IsClosed)
        Return AddEntity(ActTrn, NewPly, LayNam)
    End Function

    ''' <summary>
    ''' Draw the contours of triangles every ConInt from the lowest multiple up, as polylines at
    ''' their elevation; every MajMul-th one (by elevation) is a major contour on the MAJ layer
    ''' in SurColMaj, the others on the MIN layer in SurColMin. Returns the number drawn.
    ''' </summary>
    Public Function DrawContours(ActTrn As Transaction, TriLst As List(Of Triangle), ConInt As Double, MajMul As Integer, LayPre As String) As Integer
        If TriLst.Count = 0 OrElse ConInt <= 0 Then Return 0
        Dim SurExt As Extents3d = TriangleList.Extents(TriLst)
        Dim ConCnt As Integer = 0
        Dim ElvIdx As Long = CLng(Math.Ceiling(SurExt.MinPoint.Z / ConInt))
        Do While ElvIdx * ConInt <= SurExt.MaxPoint.Z
            Dim ConElv As Double = Math.Round(ElvIdx * ConInt, 8)
            Dim IsMaj As Boolean = MajMul > 0 AndAlso ElvIdx Mod MajMul = 0
            Dim SegLst As List(Of Segment) = TriLst.Select(Function(CurTri) TinSurface.LevelCrossing(CurTri, ConElv)).Where(Function(CurSeg) CurSeg IsNot Nothing).ToList
            For Each ConPts As List(Of Point3d) In TinSurface.JoinSegments(SegLst)
                Dim IsCls As Boolean = ConPts.Count > 3 AndAlso ConPts.First.IsEqualTo(ConPts.Last)
                If IsCls Then ConPts.RemoveAt(ConPts.Count - 1)
                Dim ConPln As New Polyline
                For PntIdx As Integer = 0 To ConPts.Count - 1
                    ConPln.AddVertexAt(PntIdx, SupExtPoint3d.To2D(ConPts(PntIdx)), 0, 0, 0)
                Next
                ConPln.Closed = IsCls
                ConPln.Elevation = ConElv
                If IsMaj Then
                    AddEntity(ActTrn, ConPln, LayPre & "-MAJ", MapDefault.Current.SurColMaj)
                Else
                    AddEntity(ActTrn, ConPln, LayPre & "-MIN", MapDefault.Current.SurColMin)
                End If
                ConCnt += 1
            Next
            ElvIdx += 1
        Loop
        Return ConCnt
    End Function

    ''' <summary>Draw the outlines of triangles as closed 3D polylines on a layer; returns the number drawn</summary>
    Public Function DrawOutline(ActTrn As Transaction, TriLst As List(Of Triangle), LayNam As String) As Integer
        If TriLst.Count = 0 Then Return 0
        Dim BndLst As List(Of List(Of Point3d)) = ComSupport.WrapTriangles(TriLst, Double.MaxValue)
        Dim TinSur As New TinSurface
        TinSur.SetTriangles(TriLst)
        For Each BndPts As List(Of Point3d) In BndLst
            ' * The outline comes flat; its corners take the surface elevation
            Dim ElvPts As List(Of Point3d) = BndPts.Select(Function(BndPnt) New Point3d(BndPnt.X, BndPnt.Y, TinSur.ElevationAt(BndPnt))).ToList
            AddPoly3d(ActTrn, ElvPts, True, LayNam)
        Next
        Return BndLst.Count
    End Function

    ''' <summary>
    ''' Draw what the surface settings ask for after a surface is made: its outline (SurDrwBnd) and
    ''' its contours at SurDrwInt, major every fifth (SurDrwCon).
    ''' </summary>
    Public Sub DrawSettings(SurNam As String)
        If Not (MapDefault.Current.SurDrwBnd OrElse MapDefault.Current.SurDrwCon) Then Exit Sub
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim TriLst As List(Of Triangle) = Surfaces.Triangles(SurNam)
            If MapDefault.Current.SurDrwBnd Then DrawOutline(ActTrn, TriLst, SurNam & "-BND")
            If MapDefault.Current.SurDrwCon Then DrawContours(ActTrn, TriLst, MapDefault.Current.SurDrwInt, 5, SurNam & "-CON")
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Read an ESRI ASCII grid file into a grid surface whose nodes are the file's cell centres;
    ''' Nothing when the file holds no grid.
    ''' </summary>
    Public Function GridRead(FilNam As String) As GridSurface
        Dim GrdFil As New GridFile
        GrdFil.Import(FilNam, False)
        If Not GrdFil.IsValid OrElse GrdFil.ColumnCount < 1 OrElse GrdFil.RowCount < 1 Then Return Nothing
        Dim CelSiz As Double = (GrdFil.Extents.MaxPoint.X - GrdFil.Extents.MinPoint.X) / GrdFil.ColumnCount
        Dim OrgPnt As New Point3d(GrdFil.Extents.MinPoint.X + CelSiz / 2, GrdFil.Extents.MinPoint.Y + CelSiz / 2, 0)
        Dim EndPnt As New Point3d(OrgPnt.X + (GrdFil.ColumnCount - 1) * CelSiz, OrgPnt.Y + (GrdFil.RowCount - 1) * CelSiz, 0)
        Dim GrdSur As New GridSurface(IO.Path.GetFileNameWithoutExtension(FilNam), New Extents3d(OrgPnt, EndPnt), CelSiz)
        For Each CelPnt As Point3d In GrdFil(1)
            GrdSur.SetNodeValue(CInt(Math.Round((CelPnt.X - OrgPnt.X) / CelSiz)), CInt(Math.Round((CelPnt.Y - OrgPnt.Y) / CelSiz)), CelPnt.Z)
        Next
        Return GrdSur
    End Function

    ''' <summary>
    ''' A surface file of triangles: the corners as points (each once), the triangles and their
    ''' edges as indices into them, the extents, and a description.
    ''' </summary>
    Public Function TinFileOf(TriLst As List(Of Triangle), DesStr As String) As TinFile
        Dim TinFil As New TinFile
        Dim PntLst As New List(Of Point3d), IdxDic As New Dictionary(Of String, Integer)
        Dim TriIdx As New List(Of TinSupport.TinTriangle), EdgLst As New List(Of TinSupport.TinEdge), EdgSet As New HashSet(Of Long)
        Dim PntIdx = Function(CurPnt As Point3d) As Integer
                         Dim CurKey As String = CurPnt.X.ToString("R") & "," & CurPnt.Y.ToString("R")
                         If Not IdxDic.ContainsKey(CurKey) Then IdxDic.Add(CurKey, PntLst.Count) : PntLst.Add(CurPnt)
                         Return IdxDic(CurKey)
                     End Function
        For Each CurTri As Triangle In TriLst
            Dim NewTri As New TinSupport.TinTriangle With {.Id1 = PntIdx(CurTri.PointA), .Id2 = PntIdx(CurTri.PointB), .Id3 = PntIdx(CurTri.PointC)}
            TriIdx.Add(NewTri)
            For Each EdgEnd As Integer() In {New Integer() {NewTri.Id1, NewTri.Id2}, New Integer() {NewTri.Id2, NewTri.Id3}, New Integer() {NewTri.Id3, NewTri.Id1}}
                If EdgSet.Add(CLng(Math.Min(EdgEnd(0), EdgEnd(1))) << 32 Or CLng(Math.Max(EdgEnd(0), EdgEnd(1)))) Then
                    EdgLst.Add(New TinSupport.TinEdge With {.Id1 = EdgEnd(0), .Id2 = EdgEnd(1)})
                End If
            Next
        Next
        TinFil.Points = PntLst
        TinFil.Triangles = TriIdx
        TinFil.Edges = EdgLst
        If PntLst.Count > 0 Then TinFil.Extents = SupExtPoint3d.Extents(PntLst)
        TinFil.Description = DesStr
        Return TinFil
    End Function

    ''' <summary>The triangles of a surface file, read through TinFile</summary>
    Public Function TinFileTriangles(FilNam As String) As List(Of Triangle)
        Dim TinFil As New TinFile
        TinFil.EchoOutput = False
        TinFil.Import(FilNam, False)
        Dim PntLst As List(Of Point3d) = TinFil.Points
        Return TinFil.Triangles.Select(Function(CurTri) New Triangle(PntLst(CurTri.Id1), PntLst(CurTri.Id2), PntLst(CurTri.Id3))).ToList
    End Function

    ''' <summary>
    ''' Write triangles to a file of the type its extension names: a grid file sampled every cell
    ''' size, a point cloud of the corners, or a surface (TIN) file. False for another type.
    ''' </summary>
    Public Function WriteSurface(TriLst As List(Of Triangle), OutFil As String, CelSiz As Double, DesStr As String) As Boolean
        Select Case GridSupport.GrdOutputOption(OutFil)
            Case 1
                Dim GrdSur As New GridSurface(DesStr, TriangleList.Extents(TriLst), CelSiz)
                GrdSur.ApplyTriangulation(TriLst)
                GridFile.Export(OutFil, GrdSur)
            Case 2
                Using CldFil As New CloudFile
                    CldFil.AddList(TinFileOf(TriLst, DesStr).Points)
                    CldFil.Export(OutFil)
                End Using
            Case 3
                Dim TinFil As TinFile = TinFileOf(TriLst, DesStr)
                TinFil.EchoOutput = False
                Return TinFil.Export(OutFil)
            Case Else
                EchoString(ActEdt, "DS> File Type Not Supported [" & IO.Path.GetExtension(OutFil) & "]", True)
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' The downhill direction of a triangle in plan, its length the fall per unit of distance;
    ''' zero on a level triangle.
    ''' </summary>
    Public Function Downhill(CurTri As Triangle) As Vector3d
        Dim CtrPnt As New Point3d((CurTri.PointA.X + CurTri.PointB.X + CurTri.PointC.X) / 3, (CurTri.PointA.Y + CurTri.PointB.Y + CurTri.PointC.Y) / 3, 0)
        Dim CtrElv As Double = CurTri.ElevationAt(CtrPnt)
        Return New Vector3d(CtrElv - CurTri.ElevationAt(CtrPnt + Vector3d.XAxis), CtrElv - CurTri.ElevationAt(CtrPnt + Vector3d.YAxis), 0)
    End Function

    ''' <summary>The surface file of a name: True when the name is filled in and, when it must exist, exists</summary>
    Public Function FileValid(FilNam As String, MstExi As Boolean) As Boolean
        If GenStrings.IsInvalid(FilNam) Then
            EchoString(ActEdt, "DS> No File Name Given!", True)
            Return False
        End If
        If MstExi AndAlso Not IO.File.Exists(FilNam) Then
            EchoString(ActEdt, "DS> File Not Found [" & FilNam & "]", True)
            Return False
        End If
        Return True
    End Function

    ''' <summary>Ask for a file through a dialog; the file name, or the old one when cancelled</summary>
    Public Function BrowseFile(OldNam As String, FltLst As List(Of String), SavFil As Boolean) As String
        Using FilDlg As FileDialog = If(SavFil, CType(New SaveFileDialog, FileDialog), New OpenFileDialog)
            FilDlg.Filter = String.Join("|", FltLst)
            If GenStrings.IsValid(OldNam) Then FilDlg.FileName = OldNam
            If FilDlg.ShowDialog = DialogResult.OK Then Return FilDlg.FileName
        End Using
        Return OldNam
    End Function

End Module
