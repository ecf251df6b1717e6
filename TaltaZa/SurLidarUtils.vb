' Holds the lidar point-cloud commands as separate public procedures that keep no state between
' runs. Most follow one flow: a file dialog picks LAS or LAZ input, and editor prompts gather
' parameters. Prompt defaults are read from the registry under "TaltaZa" and a per-command
' section, and saved back after the prompts succeed. A LidarReader then steps through the points
' with GetPoint, and chosen points are copied field by field into a LidarWriter, which SaveAs
' writes as a new LAZ file. Long loops drive ProgressInit, ProgressBump and ProgressStop, and call
' DoEvents so the host keeps repainting.
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Teigha

''' <summary>
''' The module has no fields, so the only thing that carries over between commands is what each one
''' stores in its own registry section.
''' </summary>
Public Module SurLidarUtils
    ''' <summary>
    ''' Outlines ground areas from one lidar file as closed polylines in model space. Only points
    ''' with classification 2 are gathered. ComSupport.WrapPoints turns them into lists of vertices,
    ''' using the current text size as its tolerance. Each list becomes a closed polyline, and it is
    ''' kept only when its area reaches the entered minimum area. The minimum length and minimum
    ''' area answers are remembered in the SurLidPad registry section.
    ''' </summary>
    Public Sub BuildingPads()
        ' Registry section for this command's remembered answers; every command uses its own
        ' section name, so their defaults do not collide.
        Dim locStr As String = "SurLidPad"

        SupExtEditor.SetCommandHelp(ActEdt, "")

        ' The Using block disposes the dialog when the command ends, whichever branch it leaves
        ' by.
        Using locFileDiag As New OpenFileDialog
            With locFileDiag
                ' The first filter entry lists both extensions, so either kind shows by default;
                ' the other two entries narrow the list to one kind.
                .Filter = "All Supported Formats|*.las;*.laz|" &
                    "Lidar Format File (*.las)|*.las|" &
                    "Lidar Compressed File (*.laz)|*.laz"
                .Title = "Select Lidar File"
                ' Single selection, so FileName below holds the one chosen path.
                .Multiselect = False
            End With

            If locFileDiag.ShowDialog = DialogResult.OK Then
                Dim locPromptDoubleOptions As Bricscad.EditorInput.PromptDoubleOptions
                Dim locPromptDoubleResult As Bricscad.EditorInput.PromptDoubleResult
                Dim InpFile As String = locFileDiag.FileName

                locPromptDoubleOptions = New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Minimum Length:")
                ' A stored value is offered as the default; 5.0 is used until one has been saved.
                locPromptDoubleOptions.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa",
                    locStr, "MinLen", 5.0)
                locPromptDoubleResult = SupExtEditor.ActEdt.GetDouble(locPromptDoubleOptions)
                ' Cancelling either prompt ends the command before the registry is written or the
                ' file is read.
                If locPromptDoubleResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                    Dim MinLen As Double = locPromptDoubleResult.Value
                    locPromptDoubleOptions = New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Minimum Area:")
                    locPromptDoubleOptions.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa",
                        locStr, "MinAre", 100.0)
                    locPromptDoubleResult = SupExtEditor.ActEdt.GetDouble(locPromptDoubleOptions)
                    If locPromptDoubleResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        Dim BegTim As Date
                        Dim MinAre As Double = locPromptDoubleResult.Value
                        Dim PntLst As New List(Of Point3d)
                        Dim PlyLst As List(Of List(Of Point3d))
                        Dim Tolrnc As Double
                        Dim PntTotl As UInteger
                        ' Both answers are saved only after both prompts succeed, so an abandoned
                        ' run keeps the previous defaults.
                        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "MinLen", MinLen)
                        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "MinAre", MinAre)
                        BegTim = Now
                        SupExtEditor.EchoString(ActEdt, "DS> Reading Lidar File ... ", False)
                        ' Lets the "Reading" message appear on the command line before the long
                        ' read blocks the host.
                        DotNetSupp.GenSystem.DoEvents()
                        Using LasRdr As New LidarReader
                            ' If Open fails, no points are gathered and an empty list is passed on
                            ' to WrapPoints.
                            If LasRdr.Open(InpFile) Then
                                ' The last index is stored because the For bound below is
                                ' inclusive: a count of 500 gives indexes 0 to 499.
                                PntTotl = LasRdr.PointCount - 1
                                For PntCntr As UInteger = 0 To PntTotl
                                    ' GetPoint advances the reader to the next record, and the
                                    ' Classification, Easting, Northing and Elevation properties
                                    ' then describe that record. They must therefore be read after
                                    ' this call and before the next one.
                                    LasRdr.GetPoint()
                                    ' Points of any other class are skipped; only class 2 points
                                    ' go into PntLst.
                                    If LasRdr.Classification = 2 Then
                                        PntLst.Add(New Point3d(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation))
                                    End If
                                Next
                            End If
                            LasRdr.Close()
                        End Using
                        SupExtEditor.EchoString(ActEdt, "DS> Reading Lidar File ... " &
                            Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                        DotNetSupp.GenSystem.DoEvents()
                        BegTim = Now
                        ' The current text size is the spacing tolerance handed to WrapPoints, so
                        ' the grouping scale follows the drawing's text height setting.
                        Tolrnc = SupExtEditor.TextSize(ActEdt)
                        SupExtEditor.EchoString(ActEdt, "DS> Polygon Analysis/Drawing ... ", False)
                        DotNetSupp.GenSystem.DoEvents()
                        ' Returns one list of vertices per outline; each list is turned into one
                        ' polyline below.
                        PlyLst = ComSupport.WrapPoints(PntLst, Tolrnc)
                        ' When no outlines come back, no transaction is opened and nothing is
                        ' drawn; only the timing line is echoed.
                        If PlyLst.Count > 0 Then
                            Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                                ' Model space is opened for write once, and every kept polyline is
                                ' appended to it.
                                Dim TmpBlk As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
                                For Each ThsPnt3dLst As List(Of Point3d) In PlyLst
                                    Dim ThsPlyLin As New Polyline

                                    With ThsPlyLin
                                        Call .SetDatabaseDefaults()
                                        ' Vertices are added in list order at consecutive indexes;
                                        ' To2D drops each point's elevation because the polyline
                                        ' is planar.
                                        For VerNdx As Integer = 0 To ThsPnt3dLst.Count - 1
                                            .AddVertexAt(VerNdx, SupExtPoint3d.To2D(ThsPnt3dLst(VerNdx)),
                                                0.0, 0.0, 0.0)
                                        Next
                                        .Closed = True
                                        ' locPromptDoubleResult still holds the minimum-area
                                        ' answer, so this compares against MinAre. A ring of area
                                        ' 80 with a minimum of 100 is discarded; one of exactly
                                        ' 100 is kept.
                                        If .Area >= locPromptDoubleResult.Value Then
                                            Call .SetDatabaseDefaults()
                                            ' The entity is appended to the block first and then
                                            ' registered with the transaction, so that the commit
                                            ' adds it to the database.
                                            Call TmpBlk.AppendEntity(ThsPlyLin)
                                            Call TmpTrn.AddNewlyCreatedDBObject(ThsPlyLin, True)
                                        Else
                                            ' A polyline that never joins the database has no
                                            ' transaction owning it, so it is disposed here.
                                            Call .Dispose()
                                        End If
                                    End With
                                Next
                                Call TmpTrn.Commit()
                            End Using
                        End If
                        SupExtEditor.EchoString(ActEdt, "DS> Polygon Analysis/Drawing ... " &
                            Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                        DotNetSupp.GenSystem.DoEvents()
                    End If
                End If
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Writes a new file for each selected lidar file, keeping only points near or below a
    ''' reference surface built from web elevations. For each file, web points around its extents
    ''' are triangulated and sampled onto a grid. A point is written as class 2 when its height
    ''' above the grid is under the tolerance. Points inside selected closed polylines, and points
    ''' where the grid has no value, are left out. The height differences of the kept points are
    ''' summarised as minimum, maximum, average and median.
    ''' </summary>
    Public Sub ClassGround()
        Dim locFileDiag As OpenFileDialog
        Dim locStr As String = "SurLidGnd"

        SupExtEditor.SetCommandHelp(ActEdt, "")

        locFileDiag = New OpenFileDialog
        With locFileDiag
            .Filter = "All Supported Formats|*.las;*.laz|" &
                "Lidar Format File (*.las)|*.las|" &
                "Lidar Compressed File (*.laz)|*.laz"
            .Title = "Select Lidar Files"
            .Multiselect = True
        End With

        If locFileDiag.ShowDialog = DialogResult.OK Then
            Dim locPromptDoubleOptions As Bricscad.EditorInput.PromptDoubleOptions
            Dim locPromptDoubleResult As Bricscad.EditorInput.PromptDoubleResult
            ' Vertex lists of the selected closed outlines; every lidar point is tested against
            ' each of them.
            Dim ExcLst As New List(Of List(Of Point3d))
            Dim locPromptSelectionResult As Bricscad.EditorInput.PromptSelectionResult
            Dim locSelectionFilter As Bricscad.EditorInput.SelectionFilter
            Dim SlfFilFil As New List(Of TypedValue)

            ' The filter admits only lightweight polylines, so each id in the selection set can be
            ' read as a Polyline.
            SlfFilFil.Add(New TypedValue(DxfCode.Start, "LwPolyline"))
            locSelectionFilter = New Bricscad.EditorInput.SelectionFilter(SlfFilFil.ToArray)
            SupExtEditor.EchoString(ActEdt, "DS> Class 0 (Buildings) Closed Figures <Enter for None>...", True)
            ' Pressing Enter here gives a non-OK status, which leaves ExcLst empty so that no
            ' point is excluded.
            locPromptSelectionResult = SupExtEditor.ActEdt.GetSelection(locSelectionFilter)
            If locPromptSelectionResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                    For Each ObjIdn As ObjectId In locPromptSelectionResult.Value.GetObjectIds
                        Dim ThsPln As Polyline = ObjIdn.GetObject(OpenMode.ForRead)
                        ' The outline's vertices become a plain point list, so the enclosure test
                        ' later needs no database access.
                        Dim ThsPnt3dLst As List(Of Point3d) = SupExtCurve.Points(ThsPln, New PointParms())

                        ExcLst.Add(ThsPnt3dLst)
                    Next
                    Call TmpTrn.Commit()
                End Using
            End If

            ' The tolerance prompt appears whether or not outlines were selected.
            locPromptDoubleOptions = New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Elevation Tolerance:")
            locPromptDoubleOptions.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa",
                locStr, "ElvTol", 1.0)
            locPromptDoubleResult = SupExtEditor.ActEdt.GetDouble(locPromptDoubleOptions)
            If locPromptDoubleResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                Dim ElvTol As Double = locPromptDoubleResult.Value
                Dim PrvPrc As Integer

                ' The tolerance is saved before any file is processed, so it is kept even if
                ' processing fails partway.
                DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "ElvTol", ElvTol)
                ' Each file gets its own web lookup, surfaces and output; nothing computed for one
                ' file is reused for the next.
                For Each InpFil As String In locFileDiag.FileNames
                    Dim BegTim As Date = Now
                    SupExtEditor.EchoString(ActEdt, "DS> Processing [" &
                        System.IO.Path.GetFileNameWithoutExtension(InpFil) & "] ... ", False)
                    DotNetSupp.GenSystem.DoEvents()
                    ' The output goes beside the input, with " (Grounded)" added to the name and a
                    ' .laz extension.
                    Dim OutFil As String = DotNetSupp.GenSystem.FileNameAppended(InpFil, " (Grounded)", ".laz")
                    ' File.Delete raises no error when the file is absent, so this clears any
                    ' output from an earlier run before this one writes.
                    System.IO.File.Delete(OutFil)

                    Using LasRdr As New LidarReader
                        Dim AveBuf As Point = Nothing

                        ' A file that fails to open produces no output and no summary lines, and
                        ' the loop moves on to the next file.
                        If LasRdr.Open(InpFil) Then
                            Dim RefExt As Extents3d
                            Dim RefTim As Date
                            Dim WebTyp As String
                            Dim WebXtn As Extents3d
                            Dim RefPnt As List(Of Point3d)
                            Dim WebDtm As ComWebElev

                            RefExt = LasRdr.Extents
                            ' The extents are grown on every side by 20 passed through
                            ' SupExtUnits.UnitScale(2, -1), so reference points are fetched beyond
                            ' the file's edges too.
                            RefExt = SupExtExtents3d.ExpandBy(RefExt, 20 / SupExtUnits.UnitScale(2, -1))
                            RefTim = Now
                            SupExtEditor.EchoString(ActEdt, "DS> Obtaining Web Elevations ... ", False)
                            DotNetSupp.GenSystem.DoEvents()
                            WebDtm = New ComWebElev(ComWebElev.WebProvider.None)
                            WebTyp = Project.DwgCodeGet
                            ' The expanded extents are converted from the drawing's system code to
                            ' LL84, because the web lookup is given a latitude/longitude box.
                            WebXtn = Project.TransformExtents(WebTyp, "LL84", RefExt)
                            RefPnt = WebDtm.TilePoints(WebXtn, 15)
                            ' The returned points are mapped back from latitude/longitude, so they
                            ' share the lidar's easting and northing frame.
                            RefPnt = Project.FromLatLon(RefPnt, 2)
                            ' * The web elevations are metres: taken to drawing units like the lidar's
                            RefPnt = RefPnt.Select(Function(CurPnt) New Point3d(CurPnt.X, CurPnt.Y, CurPnt.Z * SupExtUnits.UnitScale(6, -1))).ToList
                            SupExtEditor.EchoString(ActEdt, "DS> Obtaining Web Elevations ... " &
                                Now.Subtract(RefTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                            DotNetSupp.GenSystem.DoEvents()
                            SupExtEditor.EchoString(ActEdt, "DS> Total of (" & RefPnt.Count & ") Reference Surface Points Obtained.", True)
                            WebDtm = Nothing
                            ' More than three reference points are required; with three or fewer,
                            ' this file gets no output and no summary.
                            If RefPnt.Count > 3 Then
                                Dim TmpKey As String = DotNetSupp.GenDateTime.DateTimeKey(Nothing)
                                ' The transaction wraps the temporary surfaces and is aborted at
                                ' the end rather than committed.
                                Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                                    Dim TinSur As TinSurface

                                    TinSur = New TinSurface
                                    ' The reference points become a triangulated surface, which is
                                    ' then built before the grid samples it.
                                    Call TinSur.SetPoints(RefPnt)
                                    Call TinSur.Build(True)
                                    Dim PrcRct As Project.PrjDatRec = Project.SystemDetails("")
                                    ' The third GridSurface argument is 2 when the project's unit
                                    ' value is 6, and 5 otherwise. IIf returns Object, so the
                                    ' choice is converted to Double on assignment.
                                    Dim Divisr As Double = IIf(PrcRct.UniVal = 6, 2, 5)
                                    Dim GrdSur As GridSurface
                                    ' The grid spans the lidar file's own extents, not the
                                    ' expanded area used to fetch reference points.
                                    GrdSur = New GridSurface(DotNetSupp.GenDateTime.DateTimeKey(Nothing),
                                        LasRdr.Extents, Divisr)
                                    ' The grid takes its elevations from the triangulation;
                                    ' ElevationAt below reads from the grid, not from the TIN.
                                    Call GrdSur.ApplyTriangulation(TinSur)
                                    Dim GndCnt As UInteger = 0
                                    Dim DifVlu As Double = 0
                                    Dim GrdVlu As Double = 0
                                    Dim RefTim2 As Date = Now
                                    ' Height differences of written points only, kept for the
                                    ' statistics line.
                                    Dim LstVls As New List(Of Double)
                                    Dim PntTot As UInteger = LasRdr.PointCount

                                    SupExtEditor.EchoString(ActEdt, "DS> Comparing Lidar Elevations ... ", False)
                                    DotNetSupp.GenSystem.DoEvents()
                                    Using LasWtr As New LidarWriter
                                        ' The writer carries intensity and colour fields, which
                                        ' are filled from the reader for every written point.
                                        LasWtr.HasIntensity = True
                                        LasWtr.HasColor = True
                                        ' The bar is sized at 100 steps to match the whole-percent
                                        ' values computed inside the loop.
                                        SupExtEditor.ProgressInit(ActEdt, "Analyzing: ", 100)
                                        For PntCntr As UInteger = 0 To PntTot - 1
                                            Dim GndPnt As Boolean
                                            Dim TmpPnt3d As Point3d

                                            Call LasRdr.GetPoint()
                                            GndPnt = False
                                            TmpPnt3d = New Point3d(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                            ' The outline loop is skipped entirely when no
                                            ' outlines were selected.
                                            If ExcLst.Count > 0 Then
                                                For Each ThsLst As List(Of Point3d) In ExcLst
                                                    ' The first outline that contains the point ends the
                                                    ' search. GndPnt set True here means the point is
                                                    ' left out of the output.
                                                    If SupExtPoint3d.Encloses(ThsLst, TmpPnt3d) Then
                                                        GndPnt = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If

                                            If GndPnt = False Then
                                                GrdVlu = GrdSur.ElevationAt(TmpPnt3d)
                                                ' A value at or below -32000 means the grid has no
                                                ' elevation there, so the point is dropped.
                                                If GrdVlu > -32000 Then
                                                    ' DifVlu is the point's height above the reference
                                                    ' surface. With a tolerance of 1.0, a point 0.4
                                                    ' above is kept, while one 1.0 or more above is
                                                    ' dropped. Points lying below the surface pass by
                                                    ' any amount.
                                                    DifVlu = TmpPnt3d.Z - GrdVlu
                                                    If DifVlu < ElvTol Then
                                                        ' Every written point is given class 2 whatever its
                                                        ' original class; intensity and colour are copied
                                                        ' from the source.
                                                        LasWtr.SetPoint(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                                        LasWtr.SetClass(2)
                                                        LasWtr.SetIntensity(LasRdr.Intensity)
                                                        LasWtr.SetColor(LasRdr.Color)
                                                        LasWtr.AddPoint()
                                                        ' Only the differences of written points feed the
                                                        ' statistics.
                                                        LstVls.Add(DifVlu)
                                                        GndCnt += 1
                                                    End If
                                                End If
                                            End If


                                            ' Nevigation/Progress
                                            Dim NewPrc As Integer = (PntCntr / PntTot) * 100 ' Percent Complete
                                            ' NewPrc is the whole percent done. The / operator
                                            ' yields a Double, which is rounded to the nearest
                                            ' integer, with halves going to even, on assignment.
                                            ' With 1000 points, index 5 gives 0.5, which becomes
                                            ' 0, and index 15 gives 1.5, which becomes 2. The bar
                                            ' is bumped only when the percent changes, about 100
                                            ' times per file. PrvPrc is declared outside the file
                                            ' loop, so each later file starts by comparing against
                                            ' the last percent of the file before it.
                                            If NewPrc <> PrvPrc Then
                                                SupExtEditor.ProgressBump(ActEdt)
                                                PrvPrc = NewPrc
                                                DotNetSupp.GenSystem.DoEvents()
                                            End If
                                        Next
                                        ' Nevigation/Progress
                                        SupExtEditor.ProgressStop(ActEdt)

                                        ' A failed save shows a message and processing continues
                                        ' with the next file.
                                        If Not LasWtr.SaveAs(OutFil) Then
                                            MsgBox("DS> Error Creating File [" &
                                                System.IO.Path.GetFileNameWithoutExtension(InpFil).ToUpper() & "]",
                                                MsgBoxStyle.Critical)
                                        End If
                                    End Using
                                    SupExtEditor.EchoString(ActEdt, "DS> Comparing Lidar Elevations ... " &
                                        Now.Subtract(RefTim2).TotalSeconds.ToString("0.0000 Seconds"), True)
                                    DotNetSupp.GenSystem.DoEvents()
                                    ' "Other" counts every point that was not written: excluded,
                                    ' off-grid and too-high points together.
                                    SupExtEditor.EchoString(ActEdt, "DS> File: [" &
                                        System.IO.Path.GetFileNameWithoutExtension(InpFil) & "]" &
                                        String.Format(" Ground: {0}, Other: {1}",
                                        GndCnt, PntTot - GndCnt), True)
                                    DotNetSupp.GenSystem.DoEvents()

                                    ' The four figures are computed from LstVls, the differences
                                    ' of written points, and formatted to two decimals.
                                    SupExtEditor.EchoString(ActEdt, "DS> Stats: " & String.Format(
                                        "Min: {0}, Max: {1}, Avg: {2}, Med: {3}",
                                        {
                                            DotNetSupp.GenDouble.Minimum(LstVls).ToString("0.00"),
                                            DotNetSupp.GenDouble.Maximum(LstVls).ToString("0.00"),
                                            DotNetSupp.GenDouble.Average(LstVls).ToString("0.00"),
                                            DotNetSupp.GenDouble.Median(LstVls).ToString("0.00")
                                        }), True)
                                    DotNetSupp.GenSystem.DoEvents()

                                    SupExtEditor.EchoString(ActEdt, "DS> Processing [" &
                                        System.IO.Path.GetFileNameWithoutExtension(InpFil) & "] ... " &
                                        Now.Subtract(BegTim).TotalSeconds.ToString("0.00 Seconds"), True)
                                    DotNetSupp.GenSystem.DoEvents()

                                    GrdSur = Nothing
                                    TinSur = Nothing
                                    ' Aborting discards any database changes made under this
                                    ' transaction; the surfaces were needed only for elevation
                                    ' lookups.
                                    TmpTrn.Abort()
                                End Using

                            End If
                        End If
                        LasRdr.Close()
                    End Using
                Next
            End If

        End If
    End Sub
    ''' <summary>
    ''' Recolours lidar points from a raster image in the drawing. The chosen image's corners
    ''' outline its footprint. Each point inside the footprint takes the colour of the bitmap pixel
    ''' that SupExtRasterRef.PixelCoord gives for it, and points outside keep their own colour. All
    ''' other fields are copied unchanged into a "(Colored)" LAZ file beside each source.
    ''' </summary>
    Public Sub ColorByImage()
        Dim PrvPrc As Integer

        SupExtEditor.SetCommandHelp(ActEdt, "")
        ' Without an image in the drawing, no dialog is shown; only the message in the Else branch
        ' appears.
        If SupExtEditor.HasImages(ActEdt) Then
            Dim locFileDiag As OpenFileDialog

            locFileDiag = New OpenFileDialog
            With locFileDiag
                .Filter = "All Supported Formats|*.las;*.laz|" &
                    "Lidar Format File (*.las)|*.las|" &
                    "Lidar Compressed File (*.laz)|*.laz"
                .Title = "Select Lidar Files"
                .Multiselect = True
            End With

            If locFileDiag.ShowDialog = DialogResult.OK Then
                Dim EntOpts As New PromptEntityOptions(vbLf & "Select Image:")
                Dim EntRslt As PromptEntityResult

                EntOpts.SetRejectMessage(vbLf & "DS> Selection Error !")
                ' Picks are limited to RasterImage entities; the True argument asks for an exact
                ' class match.
                EntOpts.AddAllowedClass(GetType(RasterImage), True)
                EntRslt = SupExtEditor.ActEdt.GetEntity(EntOpts)
                If EntRslt.Status = PromptStatus.OK Then
                    Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                        Dim TmpBlk As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
                        Dim RasImg As RasterImage = EntRslt.ObjectId.GetObject(OpenMode.ForRead)
                        Dim ImgDef As RasterImageDef = RasImg.ImageDefId.GetObject(OpenMode.ForRead)
                        Dim xyzCrn As List(Of Point3d)
                        Dim ImgFil As String
                        Dim RasFil As Bitmap

                        ' The image's corner points, in drawing coordinates, are used below as the
                        ' footprint polygon for every lidar point.
                        xyzCrn = SupExtRasterRef.Corners(RasImg)
                        ImgFil = ImgDef.SourceFileName
                        ' The bitmap is loaded from the image definition's source file path and
                        ' then serves every selected lidar file.
                        RasFil = DotNetSupp.GenImage.LoadByStream(ImgFil)

                        ' The same image, corners and bitmap are applied to each selected file in
                        ' turn.
                        For Each SrcFil As String In locFileDiag.FileNames
                            Dim TgtFil As String = DotNetSupp.GenSystem.FileNameAppended(SrcFil, " (Colored)", ".laz")
                            Using LasRdr As New LidarReader
                                Dim PixPnt As Point = Nothing
                                If LasRdr.Open(SrcFil) Then
                                    Using LasWtr As New LidarWriter
                                        LasWtr.HasIntensity = True
                                        LasWtr.HasColor = True
                                        SupExtEditor.ProgressInit(ActEdt, "Analyzing: ", 100)
                                        Dim PntTot As UInteger = LasRdr.PointCount
                                        For PntCntr As UInteger = 0 To PntTot - 1
                                            Dim PixCol As System.Drawing.Color
                                            Dim TmpPnt As Point3d

                                            Call LasRdr.GetPoint()
                                            ' The point's own colour is the default, so points
                                            ' outside the image keep it.
                                            PixCol = LasRdr.Color
                                            TmpPnt = New Point3d(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                            ' Each point is tested against the corner polygon
                                            ' before any pixel lookup, so GetPixel is called only
                                            ' for points on the image.
                                            If SupExtPoint3d.Encloses(xyzCrn, TmpPnt) Then
                                                PixPnt = SupExtRasterRef.PixelCoord(RasImg, TmpPnt)
                                                ' PixelCoord converts the drawing position to the
                                                ' pixel column and row read from the bitmap.
                                                PixCol = RasFil.GetPixel(PixPnt.X, PixPnt.Y)
                                            End If
                                            LasWtr.SetPoint(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                            ' Class and intensity are copied unchanged; only the
                                            ' colour can differ from the source.
                                            LasWtr.SetClass(LasRdr.Classification)
                                            LasWtr.SetIntensity(LasRdr.Intensity)
                                            LasWtr.SetColor(PixCol)
                                            LasWtr.AddPoint()

                                            ' Nevigation/Progress
                                            Dim NewPrc As Integer = (PntCntr / PntTot) * 100 ' Percent Complete
                                            If NewPrc <> PrvPrc Then
                                                SupExtEditor.ProgressBump(ActEdt)
                                                PrvPrc = NewPrc
                                                DotNetSupp.GenSystem.DoEvents()
                                            End If
                                        Next
                                        ' Nevigation/Progress
                                        SupExtEditor.ProgressStop(ActEdt)
                                        If Not LasWtr.SaveAs(TgtFil) Then
                                            MsgBox("DS> Error Creating File [" &
                                                System.IO.Path.GetFileNameWithoutExtension(SrcFil).ToUpper() & "]",
                                                MsgBoxStyle.Critical)
                                        End If
                                    End Using
                                End If
                                LasRdr.Close()
                            End Using
                        Next
                        RasFil = Nothing
                        ' No entity is created by this command; the transaction was used only to
                        ' read the image and its definition.
                        Call TmpTrn.Commit()
                    End Using
                End If
            End If
        Else
            SupExtEditor.EchoString(ActEdt, "DS> Current Drawing Contains No Images !!!", True)
        End If
    End Sub
    ''' <summary>
    ''' Merges several lidar files into one LAZ file chosen by the user. A single writer receives
    ''' every point of every selected file, in selection order, with coordinates, class, intensity
    ''' and colour copied unchanged. Files that fail to open add nothing. Progress advances once per
    ''' file rather than once per point.
    ''' </summary>
    Public Sub CombineFiles()
        Dim locStr As String = "SurLidCom"

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Using locFileDiag As New OpenFileDialog
            With locFileDiag
                .Filter = "All Supported Formats|*.las;*.laz|" &
                    "Lidar Format File (*.las)|*.las|" &
                    "Lidar Compressed File (*.laz)|*.laz"
                .Title = "Select Source Lidar Files"
                .Multiselect = True
            End With

            If locFileDiag.ShowDialog = DialogResult.OK Then

                ' The output path is asked for only after the sources have been chosen, and only
                ' LAZ output is offered.
                Using locSaveFileDiag As New SaveFileDialog
                    With locSaveFileDiag
                        .Filter = "Lidar Compressed File (*.laz)|*.laz"
                        .Title = "Output Lidar File"
                    End With

                    If locSaveFileDiag.ShowDialog = DialogResult.OK Then
                        ' One writer spans all input files, so SaveAs runs once, after the last
                        ' file has been read.
                        Using LasWtr As New LidarWriter
                            LasWtr.HasIntensity = True
                            LasWtr.HasColor = True
                            SupExtEditor.ProgressInit(ActEdt, "Processing: ", locFileDiag.FileNames.Length)
                            For Each InpFil As String In locFileDiag.FileNames
                                Using LasRdr As New LidarReader
                                    If LasRdr.Open(InpFil) Then
                                        ' The inclusive bound is the last index, so a file of 1000
                                        ' points reads indexes 0 to 999.
                                        Dim PntTot As UInteger = LasRdr.PointCount - 1
                                        For PntCntr As UInteger = 0 To PntTot
                                            Call LasRdr.GetPoint()
                                            LasWtr.SetPoint(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                            LasWtr.SetClass(LasRdr.Classification)
                                            LasWtr.SetIntensity(LasRdr.Intensity)
                                            LasWtr.SetColor(LasRdr.Color)
                                            LasWtr.AddPoint()
                                        Next
                                    End If
                                    LasRdr.Close()
                                End Using
                                ' Progress is bumped per input file, matching the file count given
                                ' to ProgressInit.
                                SupExtEditor.ProgressBump(ActEdt)
                                DotNetSupp.GenSystem.DoEvents()
                            Next
                            SupExtEditor.ProgressStop(ActEdt)
                            ' A failed save is reported with the output file's name in upper case.
                            If Not LasWtr.SaveAs(locSaveFileDiag.FileName) Then
                                MsgBox("DS> Error Creating File [" &
                                    System.IO.Path.GetFileNameWithoutExtension(locSaveFileDiag.FileName).ToUpper() & "]",
                                    MsgBoxStyle.Critical)
                            End If
                        End Using
                    End If
                End Using
            End If
        End Using

    End Sub
    ''' <summary>
    ''' Converts surface and point files of several kinds into LAZ files beside their sources. The
    ''' dialog filter is built from the cloud, grid and TIN import filters. If any chosen file is a
    ''' grid, one step value is asked for and used for all grid files. Each file is then dispatched
    ''' by extension: LAS goes through LidarConverter, other cloud formats through
    ''' CloudFile.Convert, and grid and TIN files are imported and their points exported through a
    ''' CloudFile as class 2.
    ''' </summary>
    Public Sub ConvertFiles()
        Dim locStr As String = "SurLidCnv"
        Dim locFileDiag As OpenFileDialog
        Dim TmpLst As New List(Of String)
        Dim DwgCrdSys As String

        SupExtEditor.SetCommandHelp(ActEdt, "")

        locFileDiag = New OpenFileDialog
        ' The three filter lists are merged and sorted alphabetically before ExtFilters turns them
        ' into one dialog filter string.
        TmpLst.AddRange(CloudSupport.CldImportFilters.ToArray)
        TmpLst.AddRange(GridSupport.GrdImportFilters.ToArray)
        TmpLst.AddRange(TinSupport.TinImportFilters.ToArray)
        TmpLst.Sort()

        With locFileDiag
            .Filter = DotNetSupp.GenSystem.ExtFilters(TmpLst)
            .Title = "Select Surface Files"
            .Multiselect = True
        End With
        DwgCrdSys = Project.DwgCodeGet

        If locFileDiag.ShowDialog = DialogResult.OK Then
            Dim GrdFnd As Boolean = False
            ' The step remembered from an earlier run, or 1 if none was stored.
            Dim GrdVly As Integer = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", locStr, "IntVal", 1)

            ' One grid file among the selection is enough to set GrdFnd. The inner Exit For only
            ' stops scanning filters for the current file; later files are still checked.
            For Each InpFil As String In locFileDiag.FileNames
                ' The extension without its dot, in upper case: "a.asc" gives "ASC".
                Dim PstFix As String = IO.Path.GetExtension(InpFil).Replace(".", "").ToUpper
                For Each ThsFil As String In GridSupport.GrdImportFilters
                    ' A file is treated as a grid when some grid filter entry lists its
                    ' extension. For example, a file "a.asc" matches "ESRI ASCII Grid (*.asc)|*.asc".
                    If DotNetSupp.GenSystem.ExtContains({ThsFil}, PstFix) Then
                        GrdFnd = True : Exit For
                    End If
                Next
            Next

            ' The step prompt appears only when a grid file was chosen; other inputs need no step.
            If GrdFnd Then
                Dim locPromptIntegerOptions As PromptIntegerOptions
                Dim locPromptIntegerResult As PromptIntegerResult

                locPromptIntegerOptions = New PromptIntegerOptions(vbCrLf & "DS> Grid Step Value:")
                With locPromptIntegerOptions
                    ' Zero and negative answers are refused by the prompt, so an entered step is
                    ' at least 1.
                    .AllowZero = False
                    .AllowNegative = False
                    .DefaultValue = GrdVly
                End With
                locPromptIntegerResult = SupExtEditor.ActEdt.GetInteger(locPromptIntegerOptions)
                ' Cancelling the step prompt does not stop the conversion; the remembered step is
                ' used instead.
                If locPromptIntegerResult.Status = PromptStatus.OK Then
                    GrdVly = locPromptIntegerResult.Value
                    DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "IntVal", locPromptIntegerResult.Value)
                End If
            End If

            ' GetUpperBound(0) is the last array index, one less than the file count, so three
            ' files give a bar size of 2.
            SupExtEditor.ProgressInit(ActEdt, "Processing:", locFileDiag.FileNames.GetUpperBound(0))
            For Each InpFil As String In locFileDiag.FileNames
                Dim OutFil As String = System.IO.Path.ChangeExtension(InpFil, ".laz")
                ' The output is the input path with a .laz extension. An input that already is
                ' .laz yields the same name ignoring case, and is skipped without echo or
                ' progress.
                If Not InpFil.ToUpper.Equals(OutFil.ToUpper) Then
                    Dim TmpTim As Date = Now
                    Dim TmpNam As String = System.IO.Path.GetFileNameWithoutExtension(InpFil)
                    SupExtEditor.EchoString(ActEdt, "DS> Converting [" & TmpNam & "] ... ", False)
                    DotNetSupp.GenSystem.DoEvents()
                    ' LAS is tested first, so a .las file goes to LidarConverter even if the cloud
                    ' filters also list that extension.
                    If System.IO.Path.GetExtension(InpFil).ToUpper = ".LAS" Then
                        LidarConverter.ProcessFile(InpFil, OutFil)
                    ElseIf DotNetSupp.GenSystem.ExtContains(CloudSupport.CldImportFilters, System.IO.Path.GetExtension(InpFil)) Then
                        Using FilTmp As New CloudFile
                            Call FilTmp.Convert(InpFil, OutFil)
                        End Using
                    ElseIf DotNetSupp.GenSystem.ExtContains(GridSupport.GrdImportFilters, System.IO.Path.GetExtension(InpFil)) Then
                        Dim GrdFil As New GridFile
                        GrdFil.Import(InpFil, False)
                        Using FilTmp As New CloudFile
                            ' A step above 1 adds the step count to the output name, so runs with
                            ' different steps give different files; a step of 1 keeps the plain
                            ' .laz name.
                            OutFil = IIf(GrdVly > 1, DotNetSupp.GenSystem.FileNameAppended(OutFil, " (" & GrdVly & " Steps)", ""), OutFil)
                            ' The grid is indexed with the step value, and the points it returns
                            ' are loaded into the cloud.
                            Call FilTmp.AddList(GrdFil(GrdVly))
                            ' All points converted from grids and TINs are set to class 2.
                            Call FilTmp.SetClassValue(2)
                            Call FilTmp.Export(OutFil)
                        End Using
                        GrdFil = Nothing
                    ElseIf DotNetSupp.GenSystem.ExtContains(TinSupport.TinImportFilters, System.IO.Path.GetExtension(InpFil)) Then
                        Dim TinFil As New TinFile
                        TinFil.Import(InpFil, False)
                        Using FilTmp As New CloudFile
                            Call FilTmp.AddList(TinFil.Points)
                            Call FilTmp.SetClassValue(2)
                            Call FilTmp.Export(OutFil)
                        End Using
                        TinFil = Nothing
                    End If
                    ' Reached for every non-LAZ input, whichever branch ran or if none matched, so
                    ' an unrecognised file still echoes a time and advances the bar.
                    SupExtEditor.EchoString(ActEdt, "DS> Converting [" & TmpNam & "] ... " &
                        Now.Subtract(TmpTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                    DotNetSupp.GenSystem.DoEvents()
                    SupExtEditor.ProgressBump(ActEdt)
                End If
            Next
            SupExtEditor.ProgressStop(ActEdt)
        End If
    End Sub
    ''' <summary>
    ''' Keeps only the lidar points that fall inside a selected closed object. The object's points
    ''' form a polygon. Each lidar point is first tested against the polygon's bounding box and only
    ''' then against the polygon itself. Kept points are copied unchanged into a "(Cropped)" LAZ
    ''' file.
    ''' </summary>
    Public Sub CropBoundary()
        Dim locStr As String = "SurLidCrp"

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Using locFileDiag As New OpenFileDialog
            With locFileDiag
                .Filter = "All Supported Formats|*.las;*.laz|" &
                    "Lidar Format File (*.las)|*.las|" &
                    "Lidar Compressed File (*.laz)|*.laz"
                .Title = "Select Lidar File"
                .Multiselect = False
            End With

            If locFileDiag.ShowDialog = DialogResult.OK Then
                Dim InpFil As String = locFileDiag.FileName
                ' The output name is fixed and echoed before the boundary is picked, so the target
                ' path is known up front.
                Dim OutFil As String = DotNetSupp.GenSystem.FileNameAppended(InpFil, " (Cropped)", ".laz")
                SupExtEditor.EchoString(ActEdt, "DS> Target File: " & OutFil, True)
                DotNetSupp.GenSystem.DoEvents()
                ' Any entity may be picked; whether it gives enough points to enclose an area is
                ' checked below.
                Dim EntOpts As New PromptEntityOptions(vbLf & "DS> Select Closed Object: ")
                EntOpts.SetRejectMessage(vbLf & "DS> Selection Error !")
                Dim EntRslt As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpts)
                If EntRslt.Status = PromptStatus.OK Then
                    Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                        Dim TmpEnt As Entity = EntRslt.ObjectId.GetObject(OpenMode.ForRead)
                        Dim PntLst As List(Of Point3d)
                        PntLst = SupExtEntity.Points(TmpEnt, New PointParms(-1.0))
                        ' At least three points are needed to enclose an area; with fewer, a
                        ' message is shown and no file is written.
                        If PntLst.Count > 2 Then
                            ' The bounding box of the outline, used as a fast first test for every
                            ' lidar point.
                            Dim TmpExt As Extents3d = SupExtPoint3d.Extents(PntLst)
                            Using LasRdr As New LidarReader
                                Dim PrcVal As Point = Nothing
                                Dim NewPrc As Integer ' Percent Complet
                                Dim PrvPrc As Integer
                                If LasRdr.Open(InpFil) Then
                                    Using LasWtr As New LidarWriter
                                        Dim TmpClr As System.Drawing.Color
                                        LasWtr.HasIntensity = True
                                        LasWtr.HasColor = True
                                        SupExtEditor.ProgressInit(ActEdt, "Analyzing: ", 100)
                                        Dim PntTot As UInteger = LasRdr.PointCount
                                        For PntCntr As UInteger = 0 To PntTot - 1
                                            Dim TmpPnt3d As Point3d

                                            Call LasRdr.GetPoint()
                                            TmpClr = LasRdr.Color
                                            TmpPnt3d = New Point3d(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                            ' Points outside the box are rejected without running
                                            ' the polygon test; only points inside the box reach
                                            ' the full enclosure check.
                                            If SupExtExtents3d.Encloses(TmpExt, TmpPnt3d, True) Then
                                                If SupExtPoint3d.Encloses(PntLst, TmpPnt3d) Then
                                                    LasWtr.SetPoint(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                                    LasWtr.SetClass(LasRdr.Classification)
                                                    LasWtr.SetIntensity(LasRdr.Intensity)
                                                    LasWtr.SetColor(TmpClr)
                                                    LasWtr.AddPoint()
                                                End If
                                            End If

                                            ' Nevigation/Progress
                                            NewPrc = (PntCntr / PntTot) * 100 ' Percent Complete
                                            If NewPrc <> PrvPrc Then
                                                SupExtEditor.ProgressBump(ActEdt)
                                                PrvPrc = NewPrc
                                                DotNetSupp.GenSystem.DoEvents()
                                            End If
                                        Next
                                        ' Nevigation/Progress
                                        SupExtEditor.ProgressStop(ActEdt)
                                        If Not LasWtr.SaveAs(OutFil) Then
                                            MsgBox("DS> Error Creating File [" &
                                                System.IO.Path.GetFileNameWithoutExtension(InpFil).ToUpper() & "]",
                                                MsgBoxStyle.Critical)
                                        End If
                                    End Using
                                End If
                                LasRdr.Close()
                            End Using
                        Else
                            SupExtEditor.EchoString(ActEdt, "DS> Insufficient Points in Selected Object !!!", True)
                        End If
                        ' The boundary was only read, so committing leaves the drawing unchanged.
                        Call TmpTrn.Commit()
                    End Using
                End If

            End If
        End Using

    End Sub
    ''' <summary>
    ''' Exports points gathered from selected drawing objects into a new LAZ file. Once the output
    ''' path is chosen, the only data-source keyword offered is Objects. Each selected entity
    ''' contributes its points through SupExtEntity.Points. Duplicate and zero points are purged,
    ''' and the remaining points are written through a CloudFile with every point set to class 2.
    ''' </summary>
    Public Sub DrawingMake()
        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim locSaveFileDiag As New SaveFileDialog
        With locSaveFileDiag
            .Filter = "Lidar Compressed File (*.laz)|*.laz"
            .Title = "Output Lidar File"
        End With

        If locSaveFileDiag.ShowDialog = DialogResult.OK Then
            SupExtEditor.EchoString(ActEdt, "DS> NOTE: All Points Export with Classification 2 (Ground)", True)
            Dim locKeywdOptions As PromptKeywordOptions
            Dim locKeywdResult As PromptResult
            locKeywdOptions = New PromptKeywordOptions(vbCrLf & "DS> Data Source:")
            locKeywdOptions.Keywords.Add("Objects")
            locKeywdOptions.Keywords.Default = "Objects"
            locKeywdOptions.AllowNone = True

            locKeywdResult = SupExtEditor.ActEdt.GetKeywords(locKeywdOptions)
            ' Both OK and Keyword statuses proceed, so typing the keyword and accepting the
            ' default both lead to the Objects branch.
            If locKeywdResult.Status = PromptStatus.OK Or locKeywdResult.Status = PromptStatus.Keyword Then
                Dim LstPnt3d As New List(Of Point3d)
                Select Case locKeywdResult.StringResult
                    Case "Objects"
                        Dim ObjSel As PromptSelectionResult
                        Dim SurIdnLst As List(Of ObjectId)

                        SupExtEditor.EchoString(ActEdt, "DS> Select Surface Objects ...", True)
                        ObjSel = SupExtEditor.ActEdt.GetSelection
                        If ObjSel.Status = PromptStatus.OK Then
                            SurIdnLst = New List(Of ObjectId)(ObjSel.Value.GetObjectIds)
                            Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                                Dim ThsEnt As Entity

                                For Each ObjIdn As ObjectId In ObjSel.Value.GetObjectIds
                                    ThsEnt = ObjIdn.GetObject(OpenMode.ForRead)
                                    ' Points of all selected entities go into one list, in
                                    ' selection order.
                                    LstPnt3d.AddRange(SupExtEntity.Points(ThsEnt, New PointParms(-1.0)))
                                Next
                                Call TmpTrn.Commit()
                            End Using
                            ' Duplicates are purged first and zero points after, on the combined
                            ' list from all entities.
                            SupExtPoint3d.PurgeDups(LstPnt3d, False)
                            SupExtPoint3d.PurgeZero(LstPnt3d)
                        End If
                End Select
                ' When the selection was cancelled or gave no points, no file is written and a
                ' message is shown, although an output path was already chosen.
                If LstPnt3d.Count > 0 Then
                    Dim BegTim As Date

                    BegTim = Now
                    SupExtEditor.EchoString(ActEdt, "DS> Creating Lidar File ... ", False)
                    DotNetSupp.GenSystem.DoEvents()

                    ' CloudFile handles the export here; the output name comes straight from the
                    ' save dialog.
                    Using LasWtr As New CloudFile
                        LasWtr.AddList(LstPnt3d)
                        LasWtr.SetClassValue(2)
                        LasWtr.Export(locSaveFileDiag.FileName)
                    End Using

                    SupExtEditor.EchoString(ActEdt, "DS> Creating Lidar File ... " &
                        Now.Subtract(BegTim).TotalSeconds.ToString("0.00 Seconds"), True)
                    DotNetSupp.GenSystem.DoEvents()
                Else
                    SupExtEditor.EchoString(ActEdt, "DS> No Points Collected !!!", True)
                    DotNetSupp.GenSystem.DoEvents()
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Draws a labelled box for each selected lidar file, showing its footprint and a summary. Each
    ''' file's header is read through LASzip for its bounds, format version, creation day and point
    ''' count. When the file's and the drawing's coordinate systems are both known and differ, the
    ''' corner points used for the label's size figures are transformed. Optionally every point is
    ''' read to count classes and coloured points. Project.DrawTileBox draws the box and label, and
    ''' the view is zoomed to the combined extents of all boxes.
    ''' </summary>
    Public Sub DrawTiles()
        Dim locStr As String = "SurLidTil"
        Dim locFileDiag As OpenFileDialog

        SupExtEditor.SetCommandHelp(ActEdt, "")

        locFileDiag = New OpenFileDialog
        With locFileDiag
            .Filter = "All Supported Formats|*.las;*.laz|" &
                "Lidar Format File (*.las)|*.las|" &
                "Lidar Compressed File (*.laz)|*.laz"
            .Title = "Select Lidar Files"
            .Multiselect = True
            ' The dialog opens in the drawing's folder.
            .InitialDirectory = SupExtEditor.DwgPath(ActEdt)
        End With

        If locFileDiag.ShowDialog = DialogResult.OK Then
            Dim locDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
            Dim locPrpFld As PromptKeywordOptions
            Dim locPrpRet As PromptResult

            locPrpFld = New PromptKeywordOptions(vbCrLf & "DS> Include Point Class Counts (Slower)")
            locPrpFld.Keywords.Add("Yes")
            locPrpFld.Keywords.Add("No")
            ' The last Yes/No answer is offered as the default, with Yes until one has been
            ' stored.
            locPrpFld.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", locStr, "IncCls", "Yes")
            locPrpFld.AllowNone = True
            locPrpRet = SupExtEditor.ActEdt.GetKeywords(locPrpFld)

            If locPrpRet.Status = PromptStatus.OK Or locPrpRet.Status = PromptStatus.Keyword Then
                Dim GrdTotPnt As UInteger = 0
                Dim GrdTotExt As New Extents3d
                Dim GrpIdnLst As New List(Of ObjectId)
                Dim MdlSpcXmin As Double = Double.MaxValue
                Dim BxdLdXMin As Double
                Dim BxdLdXMax As Double
                Dim BxdLdYMin As Double
                Dim BxdLdYMax As Double
                ' One LASzip object serves all files; each file is opened with open_reader and
                ' closed with close_reader before the next.
                Dim LstWrkLvl As New LASzip.Net.laszip
                Dim HasClrCnt As Boolean

                DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "IncCls", locPrpRet.StringResult)

                HasClrCnt = IIf(locPrpRet.StringResult = "Yes", True, False)

                ' All boxes are drawn under a single transaction, committed after the last file.
                Using TmpTrn As Transaction = locDbs.TransactionManager.StartTransaction
                    Dim ModHnl As ObjectId = SymbolUtilityServices.GetBlockModelSpaceId(locDbs)
                    Dim ModBlk As BlockTableRecord = ModHnl.GetObject(OpenMode.ForWrite)
                    Dim locPntTotl As UInteger
                    Dim BegTim As Date = Now
                    Dim DwgCrdSys As String = Project.DwgCodeGet
                    Dim FilCnt As Integer = 1
                    Dim FilTot As Integer = locFileDiag.FileNames.Length

                    ' FilCnt starts at 1, so the status line reads "File 1 of N" for the first
                    ' file.
                    For Each InpFil As String In locFileDiag.FileNames
                        SupExtEditor.SetStatus(ActEdt, "DS> File " & FilCnt & " of " & FilTot)
                        DotNetSupp.GenSystem.DoEvents()
                        Dim SrcCrdSys As String = Project.FindProjection(InpFil)
                        SupExtEditor.EchoString(ActEdt, "DS> Processing: [" & IO.Path.GetFileName(InpFil) & "]  CGEOCS: [" & SrcCrdSys & "]", True)

                        LstWrkLvl.open_reader(InpFil, True)
                        Dim ThsMin As New Point3d(LstWrkLvl.header.min_x, LstWrkLvl.header.min_y,
                                    LstWrkLvl.header.min_z)
                        Dim ThsMax As New Point3d(LstWrkLvl.header.max_x, LstWrkLvl.header.max_y,
                                    LstWrkLvl.header.max_z)
                        Dim LasExt As New Extents3d
                        Dim ThsLst As List(Of Point3d)
                        LasExt.AddPoint(ThsMin)
                        LasExt.AddPoint(ThsMax)
                        ThsLst = SupExtExtents3d.Points2D(LasExt, False)
                        ' [PNT]-Total Points in File
                        locPntTotl = LstWrkLvl.header.number_of_point_records
                        ' A zero legacy count falls back to the extended count that newer LAS
                        ' headers carry, narrowed to UInteger.
                        If locPntTotl = 0 Then locPntTotl = CType(LstWrkLvl.header.extended_number_of_point_records, UInteger)

                        ' The transform runs only when both system codes are valid and differ
                        ' ignoring case; otherwise the header coordinates are used as read.
                        If DotNetSupp.GenStrings.IsValid(DwgCrdSys) And DotNetSupp.GenStrings.IsValid(SrcCrdSys) Then
                            If Not DwgCrdSys.ToUpper.Equals(SrcCrdSys.ToUpper) Then
                                ThsMin = Project.TransformPoint(SrcCrdSys, DwgCrdSys, ThsMin)
                                ThsMax = Project.TransformPoint(SrcCrdSys, DwgCrdSys, ThsMax)
                                ThsLst = Project.TransformPoints(SrcCrdSys, DwgCrdSys, ThsLst)
                            End If
                        End If

                        Dim LstStrVal As String
                        LstStrVal = System.IO.Path.GetFileNameWithoutExtension(InpFil) & System.IO.Path.GetExtension(InpFil)
                        LstStrVal &= vbCrLf & "LAS " & LstWrkLvl.header.version_major & "." & LstWrkLvl.header.version_minor & " Format"
                        If LstWrkLvl.header.file_creation_year > 0 Then
                            ' The header stores a year and a day of the year; day 1 maps to the
                            ' year's first day, hence AddDays with one less than the stored day.
                            LstStrVal &= vbCrLf & "DATE: " & New Date(LstWrkLvl.header.file_creation_year, 1, 1).AddDays(LstWrkLvl.header.file_creation_day - 1)
                        End If
                        If DotNetSupp.GenStrings.IsValid(SrcCrdSys) Then
                            LstStrVal &= vbCrLf & "PROJ: " & SrcCrdSys
                        End If
                        ' The ranges come from the possibly transformed corners. The X range is
                        ' labelled "w", the Y range "h" and the elevation range "d".
                        Dim WidVal As String = Format(ThsMax.X - ThsMin.X, "0.00")
                        Dim DepVal As String = Format(ThsMax.Y - ThsMin.Y, "0.00")
                        Dim ElvVal As String = Format(ThsMax.Z - ThsMin.Z, "0.00")
                        LstStrVal &= vbCrLf & "(" & WidVal & "w " & DepVal & "h " & ElvVal & "d)"
                        ' The elevation span line is added only when the elevations actually vary.
                        If ThsMax.Z - ThsMin.Z > 0 Then
                            LstStrVal &= vbCrLf & Format(ThsMin.Z, "0.00") & " to " & Format(ThsMax.Z, "0.00")
                        End If
                        If locPntTotl > 0 Then
                            LstStrVal &= vbCrLf & Format(locPntTotl, "0") & " Total Points"
                            If HasClrCnt = True Then
                                Dim ClsTyp As New SortedDictionary(Of Byte, UInteger)
                                Dim PrvPrc As Integer
                                Dim NewPrc As Integer ' Percent Complet
                                Dim ClrTot As UInteger = 0
                                SupExtEditor.ProgressInit(ActEdt, "Analyzing: ", 100)
                                ' Points are read in file order after the header. The counts go
                                ' into a SortedDictionary, so the label lists classes in ascending
                                ' class number.
                                For PntCntr As Integer = 0 To locPntTotl - 1
                                    Dim ClsAsc As Byte
                                    LstWrkLvl.read_point()
                                    ClsAsc = LstWrkLvl.point.classification
                                    If Not ClsTyp.ContainsKey(ClsAsc) Then
                                        ClsTyp.Add(ClsAsc, 1)
                                    Else
                                        ClsTyp(ClsAsc) += 1
                                    End If
                                    ' A point counts as coloured when its red, green and blue sum
                                    ' is not zero. CLng widens the first term, so adding three
                                    ' 16-bit channels cannot overflow.
                                    If Not (CLng(LstWrkLvl.point.rgb(0)) + LstWrkLvl.point.rgb(1) + LstWrkLvl.point.rgb(2) = 0) Then
                                        ClrTot += 1
                                    End If

                                    ' Nevigation/Progress
                                    NewPrc = (PntCntr / locPntTotl) * 100 ' Percent Complete
                                    If NewPrc <> PrvPrc Then
                                        SupExtEditor.ProgressBump(ActEdt)
                                        PrvPrc = NewPrc
                                        DotNetSupp.GenSystem.DoEvents()
                                    End If
                                Next
                                ' Nevigation/Progress
                                SupExtEditor.ProgressStop(ActEdt)
                                ' One label line per class found: count, class name from
                                ' CldClassString, and the class number in parentheses.
                                For Each ThsCls As KeyValuePair(Of Byte, UInteger) In ClsTyp
                                    LstStrVal &= vbCrLf & ThsCls.Value & " " & CloudSupport.CldClassString(ThsCls.Key) & " (" & ThsCls.Key & ")"
                                Next
                                LstStrVal &= vbCrLf & "(" & Format(ClrTot, "0") & ") Colored Points"
                            End If
                        End If
                        ' DrawTileBox receives the header extents as read, not the transformed
                        ' corners, together with the file's system code and the label text. It
                        ' returns the id of the group holding the drawn box.
                        Dim LidBlk As ObjectId = Project.DrawTileBox(InpFil, SrcCrdSys, LasExt, LstStrVal)
                        ' An invalid id means nothing was drawn, so that file adds nothing to the
                        ' zoom extents.
                        If LidBlk.IsValid Then
                            Dim LstGrp As Group = LidBlk.GetObject(OpenMode.ForRead)
                            GrdTotExt.AddExtents(SupExtGroup.Extents(LstGrp))
                        End If
                        LstWrkLvl.close_reader()
                        ' The grand total adds this file's point count whether or not a box was
                        ' drawn.
                        GrdTotPnt += locPntTotl
                        FilCnt += 1
                    Next
                    SupExtEditor.SetStatus(ActEdt, "")
                    Call TmpTrn.Commit()
                End Using
                BxdLdXMin = GrdTotExt.MinPoint.X - ((GrdTotExt.MaxPoint.X - GrdTotExt.MinPoint.X) * 0.05)
                BxdLdYMin = GrdTotExt.MinPoint.Y - ((GrdTotExt.MaxPoint.Y - GrdTotExt.MinPoint.Y) * 0.05)
                BxdLdXMax = GrdTotExt.MaxPoint.X + ((GrdTotExt.MaxPoint.X - GrdTotExt.MinPoint.X) * 0.05)
                BxdLdYMax = GrdTotExt.MaxPoint.Y + ((GrdTotExt.MaxPoint.Y - GrdTotExt.MinPoint.Y) * 0.05)
                ' The view is zoomed to the union of all drawn boxes.
                SupExtEditor.ZoomWindow(ActEdt, GrdTotExt.MinPoint, GrdTotExt.MaxPoint, 0.05F)
                SupExtEditor.EchoString(ActEdt, "DS> Grand Total (All Files) = " & GrdTotPnt.ToString & " Points", True)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Interactive tool for taking elevations from one lidar file. The file's coordinates and
    ''' classes are loaded into an IndexedPointList that is cached beside the source. A keyword loop
    ''' then offers Class to set the searched class, Drape to move object vertices onto lidar
    ''' elevations, Profile to sample and draw an elevation graph along a line, and Spots to place
    ''' elevation markers. The loop repeats until eXit, the default eXit, or a cancel.
    ''' </summary>
    Public Sub ExtractOpts()
        Dim locStr As String = "SurLidExt"
        Dim locFileNam As String
        ' Class 2 is searched until the Class option changes it; the value is not stored in the
        ' registry.
        Dim LasCls As Integer = 2

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Using locFileDiag As New OpenFileDialog
            With locFileDiag
                .Filter = "All Supported Formats|*.las;*.laz|" &
                    "Lidar Format File (*.las)|*.las|" &
                    "Lidar Compressed File (*.laz)|*.laz"
                .Title = "Select Lidar File"
            End With

            If locFileDiag.ShowDialog = DialogResult.OK Then
                locFileNam = locFileDiag.FileName
                Using LasIdx As New IndexedPointList
                    ' The cache sits beside the source with the extension swapped to .tmp, so
                    ' "x.laz" caches to "x.tmp". Whether the cache is used depends only on whether
                    ' that file exists.
                    Dim AxIdxFil As String = System.IO.Path.ChangeExtension(locFileNam, ".tmp")
                    If System.IO.File.Exists(AxIdxFil) Then
                        Dim BegTim As Date = Now
                        SupExtEditor.EchoString(ActEdt, "DS> Loading Cached Data ... ", False)
                        DotNetSupp.GenSystem.DoEvents()
                        LasIdx.FileLoad(AxIdxFil)
                        SupExtEditor.EchoString(ActEdt, "DS> Loading Cached Data ... " &
                            Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                    Else
                        Dim BegTim As Date = Now
                        SupExtEditor.EchoString(ActEdt, "DS> Building Data Index ... ", False)
                        DotNetSupp.GenSystem.DoEvents()
                        Using LasRdr As New LidarReader
                            If LasRdr.Open(locFileNam) Then
                                ' All coordinates are added first, then the matching classes are
                                ' attached; Audit runs once both are in place.
                                LasIdx.AddList(LasRdr.AllPointCoords)
                                LasIdx.SetTypeData(LasRdr.AllPointClass)
                                LasIdx.Audit()
                            End If
                            LasRdr.Close()
                        End Using
                        ' The new index is written to the cache so later runs load it instead of
                        ' rebuilding.
                        LasIdx.FileSave(AxIdxFil)
                        SupExtEditor.EchoString(ActEdt, "DS> Building Data Index ... " &
                            Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                    End If

                    Dim ExtCmd As Boolean = False
                    While Not ExtCmd
                        ' PointType is set from LasCls at the top of each pass, so a class chosen
                        ' through the Class option applies to every later lookup.
                        LasIdx.PointType = LasCls
                        SupExtEditor.EchoString(ActEdt, String.Format("DS> Current Class: {0}", LasCls), True)

                        Dim LasClsOptr As New PromptKeywordOptions(vbCrLf & "DS> Primary Option:")
                        Dim LasClsRslt As PromptResult
                        LasClsOptr.AllowNone = True
                        LasClsOptr.Keywords.Add("Class")
                        LasClsOptr.Keywords.Add("Drape")
                        LasClsOptr.Keywords.Add("Profile")
                        LasClsOptr.Keywords.Add("Spots")
                        LasClsOptr.Keywords.Add("eXit")
                        ' eXit is the default, so accepting the default ends the loop.
                        LasClsOptr.Keywords.Default = "eXit"
                        LasClsRslt = SupExtEditor.ActEdt.GetKeywords(LasClsOptr)

                        If LasClsRslt.Status = PromptStatus.OK Or LasClsRslt.Status = PromptStatus.Keyword Then
                            Dim KeyStr As String = LasClsRslt.StringResult
                            Select Case KeyStr
                                Case "Class"
                                    Dim locPromptIntegerOptions As PromptIntegerOptions
                                    Dim locPromptIntegerResult As PromptIntegerResult

                                    locPromptIntegerOptions = New PromptIntegerOptions(vbCrLf & "DS> Active Class:")
                                    With locPromptIntegerOptions
                                        ' Zero and negative classes are refused, so class 0 cannot
                                        ' be chosen here.
                                        .AllowZero = False
                                        .AllowNegative = False
                                        .DefaultValue = LasCls
                                    End With
                                    locPromptIntegerResult = SupExtEditor.ActEdt.GetInteger(locPromptIntegerOptions)
                                    If locPromptIntegerResult.Status = PromptStatus.OK Then
                                        LasCls = locPromptIntegerResult.Value
                                    End If
                                Case "Drape"
                                    Dim usrSlcRsp As PromptSelectionResult

                                    SupExtEditor.ActEdt.WriteMessage("DS> Select Objects ...")
                                    usrSlcRsp = SupExtEditor.ActEdt.GetSelection()
                                    If usrSlcRsp.Status = PromptStatus.OK Then
                                        Dim locPromptDoubleOptions As Bricscad.EditorInput.PromptDoubleOptions
                                        Dim locPromptDoubleResult As Bricscad.EditorInput.PromptDoubleResult
                                        locPromptDoubleOptions = New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Search Radius:")
                                        locPromptDoubleOptions.AllowNone = True
                                        locPromptDoubleOptions.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa",
                                            locStr, "SrcRad", 20.0)
                                        locPromptDoubleResult = SupExtEditor.ActEdt.GetDouble(locPromptDoubleOptions)
                                        If locPromptDoubleResult.Status = PromptStatus.OK Then
                                            Dim BegTim As Date = Now
                                            DotNetSupp.GenRegistry.RegPutValue("TaltaZa",
                                                locStr, "SrcRad", locPromptDoubleResult.Value)
                                            SupExtEditor.EchoString(ActEdt, "DS> Draping Objects ... ", False)
                                            DotNetSupp.GenSystem.DoEvents()
                                            Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                                                Dim ObjLst As New List(Of ObjectId)(usrSlcRsp.Value.GetObjectIds)
                                                Dim ThsEnt As Entity
                                                Dim ThsLst As List(Of Point3d)
                                                Dim TrnLst As List(Of Point3d)
                                                Dim ThsPnt As Point3d

                                                SupExtEditor.ProgressInit(ActEdt, "Evaluating:", ObjLst.Count)
                                                ' Each selected object is opened for write, and its
                                                ' vertices are replaced in place.
                                                For Each SldIdn As ObjectId In ObjLst
                                                    ThsEnt = SldIdn.GetObject(OpenMode.ForWrite)
                                                    ThsLst = SupExtTransform.GetPoints(ThsEnt.ObjectId)
                                                    TrnLst = New List(Of Point3d)(ThsLst.Count)
                                                    ' Each vertex becomes the lidar point found within
                                                    ' the search radius; a vertex with no point nearby
                                                    ' keeps its position. TrnLst therefore holds exactly
                                                    ' one point per vertex, in the same order, which
                                                    ' SetPoints writes back.
                                                    For Each TmpPnt As Point3d In ThsLst
                                                        ThsPnt = LasIdx.PointAt(TmpPnt, locPromptDoubleResult.Value)
                                                        If SupExtPoint3d.IsValid(ThsPnt) Then
                                                            TrnLst.Add(ThsPnt)
                                                        Else
                                                            TrnLst.Add(TmpPnt)
                                                        End If
                                                    Next
                                                    SupExtTransform.SetPoints(ThsEnt.ObjectId, TrnLst, 1.0)
                                                    SupExtEditor.ProgressBump(ActEdt)    ' Progress Switch/Loop
                                                Next
                                                SupExtEditor.ProgressStop(ActEdt)
                                                Call TmpTrn.Commit()
                                            End Using
                                            SupExtEditor.EchoString(ActEdt, "DS> Draping Objects ... " &
                                                Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                                            DotNetSupp.GenSystem.DoEvents()
                                        End If
                                    End If
                                Case "Profile"
                                    Dim Loc1Rsp As PromptPointOptions
                                    Dim Loc1Oprt As PromptPointResult

                                    Loc1Rsp = New PromptPointOptions(vbCrLf & "DS> First Point:")
                                    Loc1Oprt = SupExtEditor.ActEdt.GetPoint(Loc1Rsp)
                                    If Loc1Oprt.Status = PromptStatus.OK Then
                                        Dim CrnRsp As PromptPointOptions
                                        Dim CrnOprt As PromptPointResult

                                        CrnRsp = New PromptPointOptions(vbCrLf & "DS> First Point:")
                                        CrnRsp.BasePoint = Loc1Oprt.Value
                                        CrnRsp.UseBasePoint = True
                                        CrnOprt = SupExtEditor.ActEdt.GetPoint(CrnRsp)
                                        If CrnOprt.Status = PromptStatus.OK Then
                                            Dim locPromptDoubleOptions As Bricscad.EditorInput.PromptDoubleOptions
                                            Dim locPromptDoubleResult As Bricscad.EditorInput.PromptDoubleResult

                                            locPromptDoubleOptions = New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Sample Interval:")
                                            locPromptDoubleOptions.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa",
                                                locStr, "ProInt", 50.0)
                                            locPromptDoubleResult = SupExtEditor.ActEdt.GetDouble(locPromptDoubleOptions)
                                            If locPromptDoubleResult.Status = PromptStatus.OK Then
                                                Dim locPromptDistanceOptions As Bricscad.EditorInput.PromptDistanceOptions
                                                Dim locPromptDistanceResult As Bricscad.EditorInput.PromptDoubleResult

                                                locPromptDistanceOptions = New Bricscad.EditorInput.PromptDistanceOptions(vbCrLf & "DS> Search Radius:")
                                                locPromptDistanceOptions.AllowNone = True
                                                locPromptDistanceOptions.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa",
                                                    locStr, "SrcRad", 20.0)
                                                locPromptDistanceResult = SupExtEditor.ActEdt.GetDistance(locPromptDistanceOptions)
                                                If locPromptDistanceResult.Status = PromptStatus.OK Then
                                                    DotNetSupp.GenRegistry.RegPutValue("TaltaZa",
                                                        locStr, "SrcRad", locPromptDistanceResult.Value)
                                                    DotNetSupp.GenRegistry.RegPutValue("TaltaZa",
                                                        locStr, "ProInt", locPromptDoubleResult.Value)
                                                    Dim ProLst As New List(Of Point2d)
                                                    Dim Persent As Double
                                                    Dim TotLan As Double
                                                    Dim ThsPnt As Point3d
                                                    Dim TrnPnt As Point3d
                                                    Dim TrnPt2 As Point2d

                                                    ' Persent is the azimuth from the first point to the
                                                    ' second, and every sample is stepped along it.
                                                    Persent = ExtMath.Azimuth(Loc1Oprt.Value, CrnOprt.Value)
                                                    ' The line length is rounded by the sample interval
                                                    ' so that stations fall on whole multiples of it.
                                                    ' With an interval of 50, the loop visits 0, 50, 100
                                                    ' and so on up to the rounded length.
                                                    TotLan = DotNetSupp.GenDouble.RoundBy(ExtMath.Distance(Loc1Oprt.Value, CrnOprt.Value, False), locPromptDoubleResult.Value)
                                                    For LenStp As Double = 0 To TotLan Step locPromptDoubleResult.Value
                                                        TrnPnt = ExtMath.PntPolar(Loc1Oprt.Value, Persent, LenStp, 0.0)
                                                        ThsPnt = LasIdx.PointAt(TrnPnt, locPromptDistanceResult.Value)
                                                        If SupExtPoint3d.IsValid(ThsPnt) Then
                                                            ' Each profile vertex is (station, elevation): X is
                                                            ' the distance along the line and Y is the lidar
                                                            ' elevation found near that station.
                                                            TrnPt2 = New Point2d(LenStp, ThsPnt.Z)
                                                            ' A station and elevation pair already in the list
                                                            ' is skipped, so duplicate vertices never reach the
                                                            ' graph.
                                                            If Not ProLst.Contains(TrnPt2) Then
                                                                ' The dot is temporary feedback in the view; it is
                                                                ' not a database entity.
                                                                SupExtEditor.DrawDot(ActEdt, ThsPnt, 5)
                                                                ProLst.Add(TrnPt2)
                                                            End If
                                                        End If
                                                    Next
                                                    Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                                                        Dim TmpBlk As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
                                                        Dim GrfKey As String
                                                        Dim ProMinX As Double
                                                        Dim ProMaxX As Double
                                                        Dim ProMinY As Double
                                                        Dim ProMaxY As Double
                                                        Dim GrdStp As Double
                                                        Dim GrdMin As Point3d
                                                        Dim GrdMax As Point3d

                                                        SupExtDatabase.BlockAudit(ActDbs)
                                                        ' A time-based key names the graph's block and its
                                                        ' two layers, so repeated profiles do not collide.
                                                        GrfKey = DotNetSupp.GenDateTime.DateTimeKey(Nothing)
                                                        ' The bounds start at opposite extremes so that the
                                                        ' first profile point sets all four.
                                                        ProMinX = Double.MaxValue
                                                        ProMaxX = Double.MinValue
                                                        ProMinY = Double.MaxValue
                                                        ProMaxY = Double.MinValue
                                                        For Each ProPnt As Point2d In ProLst
                                                            ProMinX = System.Math.Min(ProMinX, ProPnt.X)
                                                            ProMaxX = System.Math.Max(ProMaxX, ProPnt.X)
                                                            ProMinY = System.Math.Min(ProMinY, ProPnt.Y)
                                                            ProMaxY = System.Math.Max(ProMaxY, ProPnt.Y)
                                                        Next
                                                        ' Grid lines and text go on two layers named from
                                                        ' the key, with colour indexes 8 and 7.
                                                        SupExtDatabase.LayerAdd(ActDbs, GrfKey & "-GRID", 8)
                                                        SupExtDatabase.LayerAdd(ActDbs, GrfKey & "-TEXT", 7)
                                                        ' Grid lines are spaced at twice the sample
                                                        ' interval: an interval of 50 gives a grid step of
                                                        ' 100 on both axes.
                                                        GrdStp = locPromptDoubleResult.Value * 2
                                                        ' The minimum bounds are rounded with the negated
                                                        ' step and the maximum bounds with the positive
                                                        ' step, so the grid frame is set in whole steps
                                                        ' around the profile's span.
                                                        GrdMin = New Point3d(DotNetSupp.GenDouble.RoundBy(ProMinX, -GrdStp), DotNetSupp.GenDouble.RoundBy(ProMinY, -GrdStp), 0)
                                                        GrdMax = New Point3d(DotNetSupp.GenDouble.RoundBy(ProMaxX, GrdStp), DotNetSupp.GenDouble.RoundBy(ProMaxY, GrdStp), 0)
                                                        ComDrawing.DrawInit(GrfKey, 1.0)
                                                        ComDrawing.DrawSetParms(GrfKey & "-GRID", GrfKey & "-TEXT", SupExtEditor.TextSize(ActEdt))
                                                        ComDrawing.DrawGrid(GrfKey, GrdMin, GrdMax, New Point3d(10, 10, 0))
                                                        ' The profile line uses the current colour index and
                                                        ' the Continuous linetype.
                                                        ComDrawing.DrawView(GrfKey, ProLst, ActDbs.Cecolor.ColorIndex, ObjectId.Null, "Continuous")
                                                        DotNetSupp.GenSystem.DoEvents()
                                                        Dim InsRsp As New PromptPointOptions(vbCrLf & "DS> Pick Lower Left Point:")
                                                        Dim InsOprt As PromptPointResult = SupExtEditor.ActEdt.GetPoint(InsRsp)
                                                        If InsOprt.Status = PromptStatus.OK Then
                                                            Dim BlkTbl As BlockTable = ActDbs.BlockTableId.GetObject(OpenMode.ForRead)
                                                            Dim GrfBlk As BlockTableRecord = BlkTbl(GrfKey).GetObject(OpenMode.ForRead, False)
                                                            ' The graph exists as a block definition named by
                                                            ' the key, and it appears in model space only
                                                            ' through this reference placed at the picked point.
                                                            Using GrfRef As New BlockReference(InsOprt.Value, BlkTbl(GrfKey))
                                                                GrfRef.SetDatabaseDefaults()
                                                                GrfRef.ScaleFactors = New Scale3d(1, 1, 1)
                                                                TmpBlk.AppendEntity(GrfRef)
                                                                TmpTrn.AddNewlyCreatedDBObject(GrfRef, True)
                                                            End Using
                                                        End If
                                                        ' The commit runs even when the insertion pick is
                                                        ' cancelled; the block definition and layers are
                                                        ' then kept without a reference.
                                                        Call TmpTrn.Commit()
                                                    End Using
                                                End If
                                            End If
                                        End If
                                    End If
                                Case "Spots"
                                    Dim SpotRsp As PromptKeywordOptions
                                    Dim SpotOprt As PromptResult
                                    Dim SpotOpt1 As String

                                    SpotRsp = New PromptKeywordOptions(vbCrLf & "DS> Secondary Option:")
                                    SpotRsp.AllowNone = True
                                    SpotRsp.Keywords.Add("Nearest")
                                    SpotRsp.Keywords.Add("Picked")
                                    SpotRsp.Keywords.Default = "Picked"
                                    SpotOprt = SupExtEditor.ActEdt.GetKeywords(SpotRsp)


                                    If SpotOprt.Status = PromptStatus.OK Or SpotOprt.Status = PromptStatus.Keyword Then
                                        SpotOpt1 = SpotOprt.StringResult
                                        Select Case SpotOpt1
                                            ' Nearest needs no radius: PointNear returns the
                                            ' indexed point closest to each pick, and the loop
                                            ' runs until a pick returns a non-OK status.
                                            Case "Nearest"
                                                Dim SpotLop As Boolean
                                                Dim SpotLst As List(Of Point3d)
                                                SpotLop = False
                                                SpotLst = New List(Of Point3d)
                                                While Not SpotLop
                                                    Dim Sps1Rsp As PromptPointOptions
                                                    Dim Sps1Oprt As PromptPointResult
                                                    Dim PntNer As Point3d
                                                    Sps1Rsp = New PromptPointOptions(vbCrLf & "DS> Near Point")
                                                    Sps1Rsp.AllowNone = True
                                                    Sps1Oprt = SupExtEditor.ActEdt.GetPoint(Sps1Rsp)
                                                    If Sps1Oprt.Status = PromptStatus.OK Then
                                                        PntNer = LasIdx.PointNear(Sps1Oprt.Value)
                                                        If SupExtPoint3d.IsValid(PntNer) Then
                                                            ' A point picked twice is drawn and stored only
                                                            ' once, because Point3d equality compares
                                                            ' coordinates.
                                                            If Not SpotLst.Contains(PntNer) Then
                                                                SupExtEditor.DrawDot(ActEdt, PntNer, 5)
                                                                SpotLst.Add(PntNer)
                                                            End If
                                                        End If
                                                    Else
                                                        SpotLop = True
                                                    End If
                                                End While
                                                If SpotLst.Count > 0 Then
                                                    ' The temporary dots are cleared before the
                                                    ' permanent markers are added.
                                                    SupExtEditor.DrawClear(ActEdt)
                                                    Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                                                        Dim TmpBlk As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
                                                        For Each UsrPt0 As Point3d In SpotLst
                                                            Dim TxtIdn As ObjectId
                                                            ' Each marker is labelled with the point's elevation
                                                            ' to three decimals: 123.4567 becomes "123.457".
                                                            TxtIdn = GeoMarker.Add(New GeoMarker.MarkerData With {
                                                                .InsPnt = UsrPt0,
                                                                .TxtStr = UsrPt0.Z.ToString("0.000"),
                                                                .NotStr = ""
                                                            })
                                                        Next
                                                        Call TmpTrn.Commit()
                                                    End Using
                                                End If
                                            ' Picked uses a search radius around the exact picked
                                            ' location, and that radius is stored under the same
                                            ' registry value as Drape and Profile.
                                            Case "Picked"
                                                Dim locPromptDistanceOptions As Bricscad.EditorInput.PromptDistanceOptions
                                                Dim locPromptDistanceResult As Bricscad.EditorInput.PromptDoubleResult
                                                locPromptDistanceOptions = New Bricscad.EditorInput.PromptDistanceOptions(vbCrLf & "DS> Search Radius:")
                                                locPromptDistanceOptions.AllowNone = True
                                                locPromptDistanceOptions.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa",
                                                    locStr, "SrcRad", 20.0)
                                                locPromptDistanceResult = SupExtEditor.ActEdt.GetDistance(locPromptDistanceOptions)
                                                If locPromptDistanceResult.Status = PromptStatus.OK Then
                                                    DotNetSupp.GenRegistry.RegPutValue("TaltaZa",
                                                        locStr, "SrcRad", locPromptDistanceResult.Value)
                                                    Dim SpotLop As Boolean
                                                    Dim SpotLst As List(Of Point3d)
                                                    SpotLop = False
                                                    SpotLst = New List(Of Point3d)
                                                    While Not SpotLop
                                                        Dim Sps1Rsp As PromptPointOptions
                                                        Dim Sps1Oprt As PromptPointResult
                                                        Dim SpotPnt As Point3d

                                                        Sps1Rsp = New PromptPointOptions(vbCrLf & "DS> Exact Point")
                                                        Sps1Rsp.AllowNone = True
                                                        Sps1Oprt = SupExtEditor.ActEdt.GetPoint(Sps1Rsp)
                                                        If Sps1Oprt.Status = PromptStatus.OK Then
                                                            ' PointAt returns a point that fails IsValid when
                                                            ' nothing lies within the radius, so that pick adds
                                                            ' nothing.
                                                            SpotPnt = LasIdx.PointAt(Sps1Oprt.Value, locPromptDistanceResult.Value)
                                                            If SupExtPoint3d.IsValid(SpotPnt) Then
                                                                If Not SpotLst.Contains(SpotPnt) Then
                                                                    SupExtEditor.DrawDot(ActEdt, SpotPnt, 5)
                                                                    SpotLst.Add(SpotPnt)
                                                                End If
                                                            End If
                                                        Else
                                                            SpotLop = True
                                                        End If
                                                    End While
                                                    If SpotLst.Count > 0 Then
                                                        SupExtEditor.DrawClear(ActEdt)
                                                        Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                                                            Dim TmpBlk As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
                                                            For Each UsrPt0 As Point3d In SpotLst
                                                                Dim TxtIdn As ObjectId
                                                                TxtIdn = GeoMarker.Add(New GeoMarker.MarkerData With {
                                                                    .InsPnt = UsrPt0,
                                                                    .TxtStr = UsrPt0.Z.ToString("0.000"),
                                                                    .NotStr = ""
                                                                })
                                                            Next
                                                            Call TmpTrn.Commit()
                                                        End Using
                                                    End If
                                                End If
                                        End Select
                                    End If
                                Case "eXit"
                                    ExtCmd = True
                            End Select
                        ElseIf LasClsRslt.Status = Bricscad.EditorInput.PromptStatus.Cancel Then
                            ' Cancel ends the loop; a status other than OK, Keyword or Cancel
                            ' leaves ExtCmd False, so the menu is shown again.
                            ExtCmd = True
                        End If
                    End While
                End Using
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Writes an HTML report on the selected lidar files and opens it. A header table gives the
    ''' folder of the first selected file and the report time. The main table has one row per file,
    ''' sorted by path, with size, modification time, LAS version, flight, point count, coordinate
    ''' system and bounds, plus per-class counts read point by point when asked for. A closing row
    ''' totals size, points, combined bounds and class counts, and the page is saved as
    ''' LidarReport.htm in that folder.
    ''' </summary>
    Public Sub ListReport()
        Dim locStr As String = "SurLidLst"
        Dim locFileDiag As OpenFileDialog

        SupExtEditor.SetCommandHelp(ActEdt, "")

        locFileDiag = New OpenFileDialog
        With locFileDiag
            .Filter = "All Supported Formats|*.las;*.laz|" &
                    "Lidar Format File (*.las)|*.las|" &
                    "Lidar Compressed File (*.laz)|*.laz"
            .Title = "Select Lidar Files"
            .Multiselect = True
        End With

        If locFileDiag.ShowDialog = DialogResult.OK Then
            Dim locPromptKeyWordOptions As PromptKeywordOptions
            Dim locPromptResult As PromptResult
            locPromptKeyWordOptions = New PromptKeywordOptions(vbCrLf & "DS> Include Point Class Counts (Slower)")
            locPromptKeyWordOptions.AllowNone = True
            locPromptKeyWordOptions.Keywords.Add("Yes")
            locPromptKeyWordOptions.Keywords.Add("No")
            locPromptKeyWordOptions.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", locStr, "IncCls", "Yes")
            locPromptResult = SupExtEditor.ActEdt.GetKeywords(locPromptKeyWordOptions)
            If locPromptResult.Status = PromptStatus.OK Or locPromptResult.Status = PromptStatus.Keyword Then
                Dim GrdTotExt As New Extents3d
                Dim HasClrCnt As Boolean
                Dim BegTim As Date
                Dim GrdTotPnt As ULong
                Dim GrdTotFSz As ULong
                Dim LasFilLst As List(Of String)

                HasClrCnt = IIf(locPromptResult.StringResult = "Yes", True, False)
                BegTim = Now
                DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "IncCls", locPromptResult.StringResult)

                Dim BrwSetDir As String

                ' The folder is taken from the first name as returned by the dialog, before
                ' sorting; files picked in one dialog share a single folder.
                BrwSetDir = IO.Path.GetDirectoryName(locFileDiag.FileNames(0))

                ' Every header and data cell is wrapped in the same font tag and &nbsp; padding,
                ' built once here.
                Dim txtFntDat As String = "<font face='" & MapDefault.HtmFntNam & "' size='" & MapDefault.HtmFntSiz & "'>"
                Dim txtFntEnd As String = "</font>"
                Dim tblLftCel As String = "<th>" & txtFntDat & "&nbsp;"
                Dim tblRgtCel As String = "&nbsp;" & txtFntEnd & "</th>"
                Dim datLftCel As String = "<td>" & txtFntDat & "&nbsp;"
                Dim datRgtCel As String = "&nbsp;" & txtFntEnd & "</td>"
                ' The builder starts with room for 100000 characters and grows beyond that as
                ' needed.
                Dim locStrBld As New System.Text.StringBuilder(100000)

                With locStrBld
                    .Append("<html><body style='background-color: " & MapDefault.HtmBakCol &
                        "; color: " & MapDefault.HtmForCol & ";'>")
                    .Append("<title>Lidar File Report</title>")
                    .Append(txtFntDat & "<b>Lidar File Report</b>" & txtFntEnd & "<br><br>")
                    .Append("<table style='border-collapse: collapse' border='1' bordercolor='" &
                        MapDefault.HtmBdrCol & "' cellpadding='2'>")
                    .Append("<tr>")
                    ' The Replace inserts an alignment attribute into the shared cell opening for
                    ' this cell only.
                    .Append(datLftCel.Replace("<td>", "<td align='right'>") & "Path:" & datRgtCel)
                    .Append(datLftCel & BrwSetDir & datRgtCel)
                    .Append("</tr>")
                    .Append("<tr>")
                    .Append(datLftCel.Replace("<td>", "<td align='right'>") & "Date:" & datRgtCel)
                    .Append(datLftCel & Now.ToString & datRgtCel)
                    .Append("</tr>")
                    .Append("</table>")
                    .Append("<br>")
                    .Append("<table style='border-collapse: collapse' border='1' bordercolor='" &
                        MapDefault.HtmBdrCol & "' cellspacing='0' cellpadding='2'>")

                    .Append("<tr>")
                    .Append(tblLftCel & "Name" & tblRgtCel)
                    .Append(tblLftCel & "Size" & tblRgtCel)
                    .Append(tblLftCel & "Date" & tblRgtCel)
                    .Append(tblLftCel & "Vers" & tblRgtCel)
                    .Append(tblLftCel & "Flight" & tblRgtCel)
                    .Append(tblLftCel & "Points" & tblRgtCel)
                    .Append(tblLftCel & "CrdSys" & tblRgtCel)
                    .Append(tblLftCel & "NorMin" & tblRgtCel)
                    .Append(tblLftCel & "EasMin" & tblRgtCel)
                    .Append(tblLftCel & "NorMax" & tblRgtCel)
                    .Append(tblLftCel & "EasMax" & tblRgtCel)
                    .Append(tblLftCel & "ElvMin" & tblRgtCel)
                    .Append(tblLftCel & "ElvMax" & tblRgtCel)
                    If HasClrCnt = True Then
                        .Append(tblLftCel & "Classifications" & tblRgtCel)
                    End If
                    .Append("</tr>")
                End With

                ' Class counts summed over all files, for the totals row.
                Dim GrdTypDct As New SortedDictionary(Of Byte, UInteger)
                SupExtEditor.EchoString(ActEdt, "DS> Evaluating Selected Files ... ", False)
                DotNetSupp.GenSystem.DoEvents()
                SupExtEditor.ProgressInit(ActEdt, "Evaluating:", locFileDiag.FileNames.Length)
                LasFilLst = New List(Of String)(locFileDiag.FileNames)
                ' Rows follow the full paths sorted with the default string comparison, not the
                ' selection order.
                LasFilLst.Sort()
                For Each ThsFil As String In LasFilLst
                    Dim ThsInf As New IO.FileInfo(ThsFil)
                    Dim FilCrs As String = Project.FindProjection(ThsFil)
                    Using LidRdr As New LidarReader
                        Dim ClsCnt As String = ""
                        If LidRdr.Open(ThsFil) Then
                            Dim FilExt As Extents3d = LidRdr.Extents
                            GrdTotExt.AddExtents(FilExt)
                            ' Class counting is skipped for files with no points, which get an
                            ' empty classification cell.
                            If LidRdr.PointCount > 0 Then
                                If HasClrCnt = True Then
                                    Dim ClsTyp As New SortedDictionary(Of Byte, UInteger)
                                    For PntCntr As Integer = 0 To LidRdr.PointCount - 1
                                        LidRdr.GetPoint()
                                        ' Each point's class is tallied; the SortedDictionary
                                        ' keeps classes in ascending order for the cell text.
                                        If Not ClsTyp.ContainsKey(LidRdr.Classification) Then
                                            ClsTyp.Add(LidRdr.Classification, 1)
                                        Else
                                            ClsTyp(LidRdr.Classification) += 1
                                        End If
                                    Next
                                    For Each ThsCls As KeyValuePair(Of Byte, UInteger) In ClsTyp
                                        ' Spaces in class names become &nbsp; and entries are
                                        ' joined with <br>, so each class reads as one unbroken
                                        ' line: count, name, then the class number in parentheses.
                                        ClsCnt &= IIf(ClsCnt.Length > 0, "<br>", "") & ThsCls.Value & "&nbsp;" & CloudSupport.CldClassString(ThsCls.Key).Replace(" ", "&nbsp;") & "&nbsp;(" & ThsCls.Key & ")"
                                        ' The file's counts are added into the totals dictionary
                                        ' class by class.
                                        If Not GrdTypDct.ContainsKey(ThsCls.Key) Then
                                            GrdTypDct.Add(ThsCls.Key, ThsCls.Value)
                                        Else
                                            GrdTypDct(ThsCls.Key) += ThsCls.Value
                                        End If
                                    Next
                                End If
                            End If
                            With locStrBld
                                .Append("<tr>")
                                .Append(datLftCel.Replace("<td>", "<td valign='top'>") & IO.Path.GetFileName(ThsFil) & datRgtCel)
                                ' The size is shown in kilobytes with thousands separators: a
                                ' 2,560,000-byte file shows as 2,500KB.
                                .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & (ThsInf.Length / 1024).ToString("N0") & "KB" & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td valign='top'>") & ThsInf.LastWriteTime.ToString() & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td valign='top'>") & LidRdr.Version.Major & "." & LidRdr.Version.Minor & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td valign='top'>") & LidRdr.Flight & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & LidRdr.PointCount.ToString("N0") & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td valign='top'>") & FilCrs & datRgtCel)
                                ' The northing columns show Y and the easting columns X, in the
                                ' header order NorMin, EasMin, NorMax, EasMax.
                                .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & FilExt.MinPoint.Y.ToString("0.00") & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & FilExt.MinPoint.X.ToString("0.00") & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & FilExt.MaxPoint.Y.ToString("0.00") & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & FilExt.MaxPoint.X.ToString("0.00") & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & FilExt.MinPoint.Z.ToString("0.00") & datRgtCel)
                                .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & FilExt.MaxPoint.Z.ToString("0.00") & datRgtCel)
                                If HasClrCnt = True Then
                                    ' The padding is removed from this cell only. The class lines
                                    ' keep their own &nbsp; separators, so each entry stays on one
                                    ' line.
                                    .Append(datLftCel.Replace("<td>", "<td valign='top'>").Replace("&nbsp;", "") & ClsCnt & datRgtCel.Replace("&nbsp;", ""))
                                End If
                                .Append("</tr>")
                            End With
                            ' Size and points are added to the totals only for files that opened.
                            GrdTotFSz = GrdTotFSz + ThsInf.Length
                            GrdTotPnt += LidRdr.PointCount
                        Else
                            ' A file that fails to open gets an error echo and no table row.
                            SupExtEditor.EchoString(ActEdt, "DS> Error Reading [" & ThsFil & "] !!!", True)
                        End If
                        LidRdr.Close()
                    End Using
                    SupExtEditor.ProgressBump(ActEdt)
                    DotNetSupp.GenSystem.DoEvents()
                Next
                SupExtEditor.ProgressStop(ActEdt)
                With locStrBld
                    .Append("<tr>")
                    ' Blank cells keep the totals row aligned with the header: Name, Date, Vers,
                    ' Flight and CrdSys have no total.
                    .Append("<td>&nbsp;</td>")
                    .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & (GrdTotFSz / 1024).ToString("N0") & "KB" & datRgtCel)
                    .Append("<td>&nbsp;</td>")
                    .Append("<td>&nbsp;</td>")
                    .Append("<td>&nbsp;</td>")
                    .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & GrdTotPnt.ToString("N0") & datRgtCel)
                    .Append("<td>&nbsp;</td>")
                    .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & GrdTotExt.MinPoint.Y.ToString("0.00") & datRgtCel)
                    .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & GrdTotExt.MinPoint.X.ToString("0.00") & datRgtCel)
                    .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & GrdTotExt.MaxPoint.Y.ToString("0.00") & datRgtCel)
                    .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & GrdTotExt.MaxPoint.X.ToString("0.00") & datRgtCel)
                    .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & GrdTotExt.MinPoint.Z.ToString("0.00") & datRgtCel)
                    .Append(datLftCel.Replace("<td>", "<td align='right' valign='top'>") & GrdTotExt.MaxPoint.Z.ToString("0.00") & datRgtCel)
                    If HasClrCnt = True Then
                        Dim locClsCnt As String = ""
                        ' Built the same way as the per-file cells, but from the counts summed
                        ' over all files.
                        For Each ThsCls As KeyValuePair(Of Byte, UInteger) In GrdTypDct
                            locClsCnt &= IIf(locClsCnt.Length > 0, "<br>", "") & ThsCls.Value & "&nbsp;" & CloudSupport.CldClassString(ThsCls.Key).Replace(" ", "&nbsp;") & "&nbsp;(" & ThsCls.Key & ")"
                        Next
                        .Append(datLftCel.Replace("<td>", "<td valign='top'>").Replace("&nbsp;", "") & locClsCnt & datRgtCel.Replace("&nbsp;", ""))
                    End If
                    .Append("</tr>")
                    .Append("</table>")
                    .Append("</body></html>")
                End With

                SupExtEditor.EchoString(ActEdt, "DS> Evaluating Selected Files ... " & Now.Subtract(BegTim).TotalSeconds.ToString("0.00 Seconds"), True)
                DotNetSupp.GenSystem.DoEvents()

                Dim FilNamStr As String = BrwSetDir & "\LidarReport.htm"
                ' Any earlier report is overwritten (append is False), and the text is written in
                ' the system's default encoding.
                Using SR As New System.IO.StreamWriter(FilNamStr, False, System.Text.Encoding.Default)
                    SR.Write(locStrBld.ToString())
                    SR.Close()
                End Using
                ' The finished report is opened through FileLaunch.
                DotNetSupp.GenSystem.FileLaunch(FilNamStr)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds lidar points of chosen classes that lie inside a picked window to model space as point
    ''' entities. A warning must be confirmed, then files, a comma-separated class list and a window
    ''' are requested. Each file's header extents are transformed to the drawing's system when both
    ''' systems are known and differ. Files that overlap the window are read fully, and listed-class
    ''' points inside the window are collected with their colour or class. All collected points are
    ''' then created in one transaction.
    ''' </summary>
    Public Sub PlotPoints()
        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim UsrRspMsg As MsgBoxResult
        Dim TxtLst As String = ""
        TxtLst &= "Beware that CAD engines tend to slow down significantly and/or become unresponsive or unstable with massive amounts of points.  A separate session is highly recommended." & vbCrLf & vbCrLf
        TxtLst &= "Are you sure you want to continue?"
        ' Only a Yes answer continues; No ends the command before any file is chosen.
        UsrRspMsg = MsgBox(TxtLst, MsgBoxStyle.YesNo, "Lidar Tools")
        If UsrRspMsg = MsgBoxResult.Yes Then
            Dim FileDiag As OpenFileDialog

            FileDiag = New OpenFileDialog
            With FileDiag
                .Filter = "All Supported Formats|*.las;*.laz|" &
                    "Lidar Format File (*.las)|*.las|" &
                    "Lidar Compressed File (*.laz)|*.laz"
                .Title = "Select Lidar Files"
                .Multiselect = True
            End With

            If FileDiag.ShowDialog = DialogResult.OK Then
                Dim BlkDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
                Dim PrpFld As PromptStringOptions
                Dim PrpRet As PromptResult
                Dim locLst As List(Of String)
                Dim PrmPnt As PromptPointOptions
                Dim PrmRsp As PromptPointResult
                Dim PrmCrn As PromptCornerOptions
                Dim CrnRsp As PromptPointResult
                Dim WndCor As Extents3d

                PrpFld = New PromptStringOptions(vbCrLf & "DS> Classes (Comma Separated):")
                ' Class 2 is offered by default.
                PrpFld.DefaultValue = "2"
                PrpRet = SupExtEditor.ActEdt.GetString(PrpFld)
                locLst = New List(Of String)

                ' An asterisk fills the list with every number from 0 through 256 as text, so any
                ' class value matches.
                If PrpRet.StringResult = "*" Then
                    For Cntr As Integer = 0 To 256
                        locLst.Add(Cntr)
                    Next
                Else
                    ' Otherwise the answer is split on commas and each piece is kept exactly as
                    ' typed, without trimming; matching below compares these strings with the
                    ' class value's text.
                    locLst.AddRange(PrpRet.StringResult.Split(","c))
                End If

                WndCor = New Extents3d
                PrmPnt = New PromptPointOptions(vbCrLf & "DS> First Corner:")
                PrmRsp = SupExtEditor.ActEdt.GetPoint(PrmPnt)

                If PrmRsp.Status = PromptStatus.OK Then
                    PrmCrn = New Bricscad.EditorInput.PromptCornerOptions(vbCrLf & "DS> Other Corner:", PrmRsp.Value)
                    CrnRsp = SupExtEditor.ActEdt.GetCorner(PrmCrn)
                    If CrnRsp.Status = PromptStatus.OK Then
                        Dim BegTim As Date
                        Dim LasPrtLst As New List(Of Point3d)
                        Dim PrtClsDct As New Dictionary(Of Integer, Integer)
                        Dim TmpClrDct As New Dictionary(Of Integer, System.Drawing.Color)
                        Dim DwgCrdSys As String

                        WndCor.AddPoint(PrmRsp.Value)
                        WndCor.AddPoint(CrnRsp.Value)
                        BegTim = Now

                        DwgCrdSys = Project.DwgCodeGet

                        SupExtEditor.EchoString(ActEdt, "DS> Collecting Qualifying Points ... ", False)
                        DotNetSupp.GenSystem.DoEvents()

                        For Each ThsLasFil As String In FileDiag.FileNames
                            Dim SrcCrs As String
                            Dim CrsPrj As ProjectX = Nothing
                            Dim ThsMin As Point3d
                            Dim ThsMax As Point3d
                            Dim LstExt As Extents3d

                            SrcCrs = Project.FindProjection(ThsLasFil)
                            ' A transform is built only when both codes are valid and differ
                            ' ignoring case; otherwise CrsPrj stays Nothing and coordinates are
                            ' used as read.
                            If DotNetSupp.GenStrings.IsValid(SrcCrs) AndAlso DotNetSupp.GenStrings.IsValid(DwgCrdSys) Then
                                If Not SrcCrs.ToUpper.Equals(DwgCrdSys.ToUpper) Then
                                    CrsPrj = New ProjectX(SrcCrs, DwgCrdSys)
                                End If
                            End If

                            ' A fresh LASzip reader is created for each file and closed at the end
                            ' of the iteration.
                            Dim LidLst As New LASzip.Net.laszip
                            LidLst.open_reader(ThsLasFil, True)
                            ThsMin = New Point3d(LidLst.header.min_x, LidLst.header.min_y, LidLst.header.min_z)
                            ThsMax = New Point3d(LidLst.header.max_x, LidLst.header.max_y, LidLst.header.max_z)
                            If Not CrsPrj Is Nothing Then
                                Call CrsPrj.TransformPoint(ThsMin)
                                Call CrsPrj.TransformPoint(ThsMax)
                            End If
                            LstExt = New Extents3d(ThsMin, ThsMax)

                            ' Check Lidar File vs Window Extents
                            If SupExtExtents3d.Overlaps(LstExt, WndCor, True) Then
                                ' Reached only for files whose extents overlap the window; other
                                ' files are skipped without reading any points.
                                Dim Classes As Byte = 0
                                Dim XyzArr(2) As Double
                                Dim LidTot As UInteger = LidLst.header.number_of_point_records
                                ' A zero legacy count falls back to the extended count, as in
                                ' DrawTiles.
                                If LidTot = 0 Then LidTot = CType(LidLst.header.extended_number_of_point_records, UInteger)
                                For LidCnt As Integer = 0 To LidTot - 1
                                    LidLst.read_point()
                                    ' The coordinates are fetched into XyzArr in X, Y, Z order.
                                    LidLst.get_coordinates(XyzArr)
                                    ' CloudSupport.ClassValue turns the raw classification byte
                                    ' into the class number that is matched against the list.
                                    Classes = CloudSupport.ClassValue(LidLst.point.classification)
                                    If locLst.Contains(Classes.ToString) Then
                                        If Not CrsPrj Is Nothing Then
                                            ' Points are transformed before the window test, so
                                            ' the window is compared in drawing coordinates.
                                            Call CrsPrj.TransformXYZ(XyzArr(0), XyzArr(1), XyzArr(2))
                                        End If
                                        ' The window test covers X and Y only, with bounds
                                        ' included on all four sides; elevation is not tested.
                                        If XyzArr(0) >= WndCor.MinPoint.X Then
                                            If XyzArr(0) <= WndCor.MaxPoint.X Then
                                                If XyzArr(1) >= WndCor.MinPoint.Y Then
                                                    If XyzArr(1) <= WndCor.MaxPoint.Y Then
                                                        LasPrtLst.Add(New Point3d(XyzArr(0), XyzArr(1), XyzArr(2)))
                                                        Dim rgbasc As UInt16() = LidLst.point.rgb
                                                        ' A channel above 256 marks 16-bit colour, so all
                                                        ' three channels are divided by 256. 65535 gives
                                                        ' 255.996, which CType rounds to 256, and the clamp
                                                        ' below lowers it to 255.
                                                        If rgbasc(0) > 256 OrElse rgbasc(1) > 256 OrElse rgbasc(2) > 256 Then
                                                            rgbasc(0) = CType(rgbasc(0) / 256, UInt16)
                                                            rgbasc(1) = CType(rgbasc(1) / 256, UInt16)
                                                            rgbasc(2) = CType(rgbasc(2) / 256, UInt16)
                                                        End If
                                                        ' A point with a non-zero channel sum is stored with
                                                        ' its colour; a point whose sum is zero is stored
                                                        ' with its class instead.
                                                        If CLng(rgbasc(0)) + rgbasc(1) + rgbasc(2) + rgbasc(3) > 0 Then
                                                            rgbasc(0) = CType(System.Math.Min(CInt(rgbasc(0)), 255), UInt16)
                                                            rgbasc(1) = CType(System.Math.Min(CInt(rgbasc(1)), 255), UInt16)
                                                            rgbasc(2) = CType(System.Math.Min(CInt(rgbasc(2)), 255), UInt16)
                                                            ' The dictionaries are keyed by the point's index in
                                                            ' LasPrtLst, so the plotting loop can look each
                                                            ' point up by position.
                                                            TmpClrDct.Add(LasPrtLst.Count - 1, System.Drawing.Color.FromArgb(rgbasc(0), rgbasc(1), rgbasc(2)))
                                                        Else
                                                            PrtClsDct.Add(LasPrtLst.Count - 1, Classes)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            LidLst.close_reader()
                            LidLst = Nothing
                            If Not CrsPrj Is Nothing Then
                                CrsPrj.Dispose()
                                CrsPrj = Nothing
                            End If
                        Next
                        SupExtEditor.EchoString(ActEdt, "DS> Collecting Qualifying Points ... " & Now.Subtract(BegTim).TotalSeconds.ToString("0.00 Seconds"), True)
                        DotNetSupp.GenSystem.DoEvents()

                        If LasPrtLst.Count > 0 Then
                            Dim PstBeg As Date = Now
                            Dim NewKey As String = DotNetSupp.GenDateTime.DateTimeKey(Nothing)
                            SupExtEditor.EchoString(ActEdt, "DS> Plotting (" & LasPrtLst.Count & " Points) ... ", False)
                            DotNetSupp.GenSystem.DoEvents()

                            Dim TrnDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
                            Using TmpTrn As Transaction = TrnDbs.TransactionManager.StartTransaction
                                ' Both database variables refer to the active document's database,
                                ' so model space and the transaction belong to the same database.
                                Dim TmpBlk As BlockTableRecord = SymbolUtilityServices.GetBlockModelSpaceId(BlkDbs).GetObject(OpenMode.ForWrite)
                                For Cnt01 As Integer = 0 To LasPrtLst.Count - 1
                                    Dim TmpPnt As New DBPoint(LasPrtLst(Cnt01))
                                    TmpPnt.SetDatabaseDefaults()
                                    ' When any collected point has colour, only colour is applied,
                                    ' and points stored by class keep the default colour. Class
                                    ' colours are used only when no point in the whole run had
                                    ' colour.
                                    If TmpClrDct.Count > 0 Then
                                        If TmpClrDct.ContainsKey(Cnt01) Then
                                            TmpPnt.Color = SupExtColor.System2Color(TmpClrDct(Cnt01))
                                        End If
                                    ElseIf PrtClsDct.Count > 0 Then
                                        If PrtClsDct.ContainsKey(Cnt01) Then
                                            ' The class number is used directly as the colour
                                            ' index, so a class 2 point gets colour index 2.
                                            TmpPnt.ColorIndex = PrtClsDct(Cnt01)
                                        End If
                                    End If
                                    TmpBlk.AppendEntity(TmpPnt)
                                    TmpTrn.AddNewlyCreatedDBObject(TmpPnt, True)
                                Next
                                TmpTrn.Commit()
                            End Using
                            SupExtEditor.EchoString(ActEdt, "DS> Plotting (" & LasPrtLst.Count & " Points) ... " &
                                Now.Subtract(PstBeg).TotalSeconds.ToString("0.00 Seconds"), True)
                            DotNetSupp.GenSystem.DoEvents()
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reprojects lidar files from one coordinate system code to another. Both codes are typed in,
    ''' and one ProjectX transform converts every point's X, Y and Z. Class, intensity and colour
    ''' are copied unchanged. The output name drops a "(source)" tag from the input name and appends
    ''' the target code in parentheses.
    ''' </summary>
    Public Sub ProjectTo()
        Dim PrvPrc As Integer

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim locFileDiag As New OpenFileDialog
        With locFileDiag
            .Filter = "All Supported Formats|*.las;*.laz|" &
            "Lidar Format File (*.las)|*.las|" &
            "Lidar Compressed File (*.laz)|*.laz"
            .Title = "Select Lidar Files"
            .Multiselect = True
        End With

        If locFileDiag.ShowDialog = DialogResult.OK Then
            Dim PrtSrc As PromptStringOptions
            Dim RetSrc As PromptResult
            Dim PrtTrg As PromptStringOptions
            Dim RetTrg As PromptResult
            PrtSrc = New PromptStringOptions(vbCrLf & "DS> Source File(s) System Code:")
            RetSrc = SupExtEditor.ActEdt.GetString(PrtSrc)
            If RetSrc.Status = PromptStatus.OK Then
                PrtTrg = New PromptStringOptions(vbCrLf & "DS> Target File(s) System Code:")
                RetTrg = SupExtEditor.ActEdt.GetString(PrtTrg)
                If RetTrg.Status = PromptStatus.OK Then
                    ' Both codes are upper-cased before the transform is built and before the name
                    ' tag is searched.
                    Dim SrcCrdSys As String = RetSrc.StringResult.ToUpper
                    Dim TrnCrdSys As String = RetTrg.StringResult.ToUpper
                    ' One transform serves all files and is disposed when the last file is done.
                    Using PrjXfm As New ProjectX(SrcCrdSys, TrnCrdSys)
                        Dim NewLasNam As String
                        For Each InpFil As String In locFileDiag.FileNames
                            NewLasNam = IO.Path.GetDirectoryName(InpFil) & "\" & IO.Path.GetFileNameWithoutExtension(InpFil)
                            ' For source A and target B, "tile (A).las" becomes "tile (B).laz",
                            ' and a name without the tag simply gains " (B)". The tag is searched
                            ' in upper case, while the target tag keeps the casing the user typed.
                            If NewLasNam.Contains("(" & SrcCrdSys & ")") Then NewLasNam = NewLasNam.Replace("(" & SrcCrdSys & ")", "").Trim
                            Dim TgtFil As String = NewLasNam & " (" & RetTrg.StringResult & ").laz"

                            Using LasRdr As New LidarReader
                                Dim PrcVal As Point = Nothing
                                Dim NewPrc As Integer ' Percent Complet
                                Dim locPntTotl As UInteger
                                Dim LidX As Double
                                Dim LidY As Double
                                Dim LidZ As Double
                                If LasRdr.Open(InpFil) Then
                                    Using LasWtr As New LidarWriter
                                        LasWtr.HasIntensity = True
                                        LasWtr.HasColor = True
                                        SupExtEditor.ProgressInit(ActEdt, "Analyzing: ", 100)
                                        locPntTotl = LasRdr.PointCount
                                        For PntCntr As UInteger = 0 To locPntTotl - 1
                                            LasRdr.GetPoint()
                                            LidX = LasRdr.Easting : LidY = LasRdr.Northing : LidZ = LasRdr.Elevation
                                            ' TransformXYZ updates the three variables in place,
                                            ' which is why the coordinates are first copied out of
                                            ' the reader.
                                            PrjXfm.TransformXYZ(LidX, LidY, LidZ)
                                            LasWtr.SetPoint(LidX, LidY, LidZ)
                                            LasWtr.SetClass(LasRdr.Classification)
                                            LasWtr.SetIntensity(LasRdr.Intensity)
                                            LasWtr.SetColor(LasRdr.Color)
                                            LasWtr.AddPoint()

                                            ' Nevigation/Progress
                                            NewPrc = (PntCntr / locPntTotl) * 100 ' Percent Complete
                                            If NewPrc <> PrvPrc Then
                                                SupExtEditor.ProgressBump(ActEdt)
                                                PrvPrc = NewPrc
                                                DotNetSupp.GenSystem.DoEvents()
                                            End If
                                        Next
                                        ' Nevigation/Progress
                                        SupExtEditor.ProgressStop(ActEdt)
                                        If Not LasWtr.SaveAs(TgtFil) Then
                                            MsgBox("DS> Error Creating File [" &
                                                System.IO.Path.GetFileNameWithoutExtension(InpFil).ToUpper() & "]",
                                                MsgBoxStyle.Critical)
                                        End If
                                    End Using
                                End If
                                LasRdr.Close()
                            End Using
                        Next
                    End Using
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rotates the points of lidar files about a picked base point by an entered angle. For each
    ''' point, its azimuth and distance from the base point are found, and the angle is added to the
    ''' azimuth. The point is rebuilt at the same distance with its original elevation. Results go
    ''' to "(Rotated)" LAZ files; an angle of exactly zero ends without writing.
    ''' </summary>
    Public Sub Rotate()
        Dim PrvPrc As Integer

        SupExtEditor.SetCommandHelp(ActEdt, "")
        Dim locFileDiag = New OpenFileDialog 'A class for prompting the user to select a file from a list
        Dim RotOpt As String

        With locFileDiag
            .Filter = "All Supported Formats|*.las;*.laz|" &
                "Lidar Format File (*.las)|*.las|" &
                "Lidar Compressed File (*.laz)|*.laz"
            .Title = "Select Lidar Files"
            .Multiselect = True
        End With

        RotOpt = "All"
        If locFileDiag.ShowDialog = DialogResult.OK Then
            Dim BasPnt As PromptPointOptions
            Dim PntRslt As PromptPointResult
            Dim PrpFld As PromptDoubleOptions
            Dim PrpRet As PromptDoubleResult
            Dim locFileNam As String
            Dim NewFilNam As String

            BasPnt = New PromptPointOptions(vbCrLf & "DS> Base Point:")
            PntRslt = SupExtEditor.ActEdt.GetPoint(BasPnt)

            If PntRslt.Status = Bricscad.EditorInput.PromptStatus.OK Then
                PrpFld = New PromptDoubleOptions(vbCrLf & "DS> Clockwise Rotation:")
                PrpRet = SupExtEditor.ActEdt.GetDouble(PrpFld)

                If PrpRet.Status = Bricscad.EditorInput.PromptStatus.OK Then
                    ' Only an exact zero is treated as no rotation; any other value, however
                    ' small, rewrites every file.
                    If Not PrpRet.Value.Equals(0.0) Then
                        For Each locFileNam In locFileDiag.FileNames
                            NewFilNam = DotNetSupp.GenSystem.FileNameAppended(locFileNam, " (Rotated)", ".laz")
                            Using LasRdr As New LidarReader
                                Dim PrcVal As Point = Nothing
                                Dim NewPrc As Integer ' Percent Complet
                                If LasRdr.Open(locFileNam) Then
                                    Using LasWtr As New LidarWriter
                                        LasWtr.HasIntensity = True
                                        LasWtr.HasColor = True
                                        SupExtEditor.ProgressInit(ActEdt, "Analyzing: ", 100)
                                        Dim PntTot As UInteger = LasRdr.PointCount
                                        For PntCntr As UInteger = 0 To PntTot - 1
                                            Dim NewAng As Double
                                            Dim CurNrt As Point3d
                                            Dim CurAzm As Double
                                            Dim CurLen As Double

                                            Call LasRdr.GetPoint()
                                            CurNrt = New Point3d(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                            ' The azimuth and distance are measured from the base
                                            ' point to the lidar point.
                                            CurAzm = ExtMath.Azimuth(PntRslt.Value, CurNrt)
                                            CurLen = ExtMath.Distance(PntRslt.Value, CurNrt, False)

                                            ' The entered angle is added straight to the azimuth,
                                            ' so a point at azimuth 0 from the base moves to an
                                            ' azimuth equal to the entered angle.
                                            NewAng = CurAzm + PrpRet.Value
                                            ' The elevation is passed as the new point's Z, so
                                            ' heights are unchanged by the rotation.
                                            CurNrt = ExtMath.PntPolar(PntRslt.Value, NewAng, CurLen, LasRdr.Elevation)

                                            LasWtr.SetPoint(CurNrt.X, CurNrt.Y, CurNrt.Z)
                                            LasWtr.SetClass(LasRdr.Classification)
                                            LasWtr.SetIntensity(LasRdr.Intensity)
                                            LasWtr.SetColor(LasRdr.Color)
                                            LasWtr.AddPoint()

                                            ' Nevigation/Progress
                                            NewPrc = (PntCntr / PntTot) * 100 ' Percent Complete
                                            If NewPrc <> PrvPrc Then
                                                SupExtEditor.ProgressBump(ActEdt)
                                                PrvPrc = NewPrc
                                                DotNetSupp.GenSystem.DoEvents()
                                            End If
                                        Next
                                        ' Nevigation/Progress
                                        SupExtEditor.ProgressStop(ActEdt)

                                        If Not LasWtr.SaveAs(NewFilNam) Then
                                            MsgBox("DS> Error Creating File [" &
                                                System.IO.Path.GetFileNameWithoutExtension(locFileNam).ToUpper() & "]",
                                                MsgBoxStyle.Critical)
                                        End If
                                    End Using
                                End If
                                LasRdr.Close()
                            End Using
                        Next
                    Else
                        SupExtEditor.EchoString(ActEdt, "DS> Rotation Angle = 0.0, Nothing to Do !!!", True)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scales lidar files about a picked base point. With All or XY, each point's distance from the
    ''' base point is multiplied by the factor along its own azimuth. With All or Z, the elevation
    ''' is multiplied by the factor, measured from zero rather than from the base point. Results go
    ''' to "(Scaled)" LAZ files; a factor of exactly 1 ends without writing.
    ''' </summary>
    Public Sub Scale()
        Dim PrvPrc As Integer

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Dim locFileDiag = New OpenFileDialog 'A class for prompting the user to select a file from a list
        Dim SclOpt As String

        With locFileDiag
            .Filter = "All Supported Formats|*.las;*.laz|" &
                "Lidar Format File (*.las)|*.las|" &
                "Lidar Compressed File (*.laz)|*.laz"
            .Title = "Select Lidar Files"
            .Multiselect = True
        End With

        SclOpt = "All"
        If locFileDiag.ShowDialog = DialogResult.OK Then
            Dim BasPnt As PromptPointOptions
            Dim PntRslt As PromptPointResult
            Dim PrpFld As PromptDoubleOptions
            Dim PrpRet As PromptDoubleResult
            Dim KeyOpt As PromptKeywordOptions
            Dim KeyRsp As PromptResult
            Dim locFileNam As String
            Dim NewFilNam As String

            BasPnt = New PromptPointOptions(vbCrLf & "DS> Base Point:")
            PntRslt = SupExtEditor.ActEdt.GetPoint(BasPnt)

            If PntRslt.Status = Bricscad.EditorInput.PromptStatus.OK Then
                PrpFld = New PromptDoubleOptions(vbCrLf & "DS> Scale Factor:")
                PrpFld.DefaultValue = 1.0
                PrpRet = SupExtEditor.ActEdt.GetDouble(PrpFld)

                If PrpRet.Status = Bricscad.EditorInput.PromptStatus.OK Then
                    ' Only an exact 1.0 is treated as no scaling; the dimension prompt follows for
                    ' any other value.
                    If Not PrpRet.Value.Equals(1.0) Then
                        KeyOpt = New PromptKeywordOptions(vbCrLf & "DS> Scale Dimension:")
                        KeyOpt.Keywords.Add("All")
                        KeyOpt.Keywords.Add("XY")
                        KeyOpt.Keywords.Add("Z")
                        KeyOpt.Keywords.Default = "All"
                        KeyOpt.AllowNone = True
                        KeyRsp = SupExtEditor.ActEdt.GetKeywords(KeyOpt)

                        If KeyRsp.Status = PromptStatus.OK Or KeyRsp.Status = PromptStatus.Keyword Then
                            SclOpt = KeyRsp.StringResult
                            For Each locFileNam In locFileDiag.FileNames
                                NewFilNam = DotNetSupp.GenSystem.FileNameAppended(locFileNam, " (Scaled)", ".laz")
                                Using LasRdr As New LidarReader
                                    Dim PrcVal As Point = Nothing
                                    Dim NewPrc As Integer ' Percent Complet
                                    If LasRdr.Open(locFileNam) Then
                                        Using LasWtr As New LidarWriter
                                            LasWtr.HasIntensity = True
                                            LasWtr.HasColor = True

                                            SupExtEditor.ProgressInit(ActEdt, "Analyzing: ", 100)
                                            Dim PntTot As UInteger = LasRdr.PointCount
                                            For PntCntr As UInteger = 0 To PntTot - 1
                                                Dim LidX As Double
                                                Dim LidY As Double
                                                Dim LidZ As Double
                                                Dim NewNrt As Point3d
                                                Dim NewAzm As Double
                                                Dim CurNrt As Point3d
                                                Dim CurAzm As Double
                                                Dim CurLen As Double

                                                Call LasRdr.GetPoint()
                                                If SclOpt = "All" Or SclOpt = "XY" Then
                                                    ' Z is set to zero so the azimuth and distance are
                                                    ' taken in plan.
                                                    CurNrt = New Point3d(LasRdr.Easting, LasRdr.Northing, 0)
                                                    CurAzm = ExtMath.Azimuth(PntRslt.Value, CurNrt)
                                                    CurLen = ExtMath.Distance(PntRslt.Value, CurNrt, False)
                                                    ' Scaling the distance along an unchanged azimuth
                                                    ' moves the point outward or inward: with a factor
                                                    ' of 2, a point 10 units east of the base ends 20
                                                    ' units east. Only X and Y of the result are used.
                                                    NewNrt = ExtMath.PntPolar(PntRslt.Value, CurAzm, CurLen * PrpRet.Value, Double.MinValue)
                                                    LidY = NewNrt.Y
                                                    LidX = NewNrt.X
                                                    ' The original elevation is written here and may be
                                                    ' overwritten by the Z step below.
                                                    LasWtr.SetPoint(LidX, LidY, LasRdr.Elevation)
                                                Else
                                                    LasWtr.SetPoint(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                                End If

                                                ' Z scaling replaces the elevation after SetPoint:
                                                ' with a factor of 2, an elevation of 100 becomes
                                                ' 200 whatever the base point's elevation.
                                                If SclOpt = "All" Or SclOpt = "Z" Then
                                                    LidZ = LasRdr.Elevation
                                                    NewAzm = LidZ * PrpRet.Value
                                                    LasWtr.SetElevation(NewAzm)
                                                End If

                                                LasWtr.SetClass(LasRdr.Classification)
                                                LasWtr.SetIntensity(LasRdr.Intensity)
                                                LasWtr.SetColor(LasRdr.Color)
                                                LasWtr.AddPoint()

                                                ' Nevigation/Progress
                                                NewPrc = (PntCntr / PntTot) * 100 ' Percent Complete
                                                If NewPrc <> PrvPrc Then
                                                    SupExtEditor.ProgressBump(ActEdt)
                                                    PrvPrc = NewPrc
                                                    DotNetSupp.GenSystem.DoEvents()
                                                End If
                                            Next
                                            ' Nevigation/Progress
                                            SupExtEditor.ProgressStop(ActEdt)

                                            If Not LasWtr.SaveAs(NewFilNam) Then
                                                MsgBox("DS> Error Creating File [" &
                                                    System.IO.Path.GetFileNameWithoutExtension(locFileNam).ToUpper() & "]",
                                                    MsgBoxStyle.Critical)
                                            End If
                                        End Using
                                    End If
                                    LasRdr.Close()
                                End Using
                            Next
                        End If
                    Else
                        SupExtEditor.EchoString(ActEdt, "DS> Scale Factor = 1.00, Nothing to Do !!!", True)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Splits one lidar file either by class or into rectangular tiles. Classes reads the file once
    ''' to list its classes, then rewinds and rereads it once per class, writing each class to its
    ''' own "(Class nnn)" file. Tiles rounds the extents out to whole tiles and loads every record
    ''' into memory. It then walks the tiles from the top row down, writing each tile's points to an
    ''' "R row C column" file. Empty outputs are aborted instead of saved.
    ''' </summary>
    Public Sub SplitFile()
        Dim locStr As String = "SurLidSpl"

        SupExtEditor.SetCommandHelp(ActEdt, "")

        Using locFileDiag As New OpenFileDialog
            With locFileDiag
                .Filter = "All Supported Formats|*.las;*.laz|" &
                        "Lidar Format File (*.las)|*.las|" &
                        "Lidar Compressed File (*.laz)|*.laz"
                .Title = "Select Source Lidar File"
                .Multiselect = False
            End With

            If locFileDiag.ShowDialog = DialogResult.OK Then
                Dim locPromptKeywordOptions As PromptKeywordOptions
                Dim locPromptResult As PromptResult

                locPromptKeywordOptions = New PromptKeywordOptions(vbCrLf & "DS> Split Method:")
                locPromptKeywordOptions.Keywords.Add("Classes")
                locPromptKeywordOptions.Keywords.Add("Tiles")
                ' The last chosen method is offered as the default, with Classes until one has
                ' been stored.
                locPromptKeywordOptions.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", locStr, "PriOpt", "Classes")
                locPromptKeywordOptions.AllowNone = True
                locPromptResult = SupExtEditor.ActEdt.GetKeywords(locPromptKeywordOptions)

                ' Only an OK status proceeds here; the answer is saved before either method runs.
                If locPromptResult.Status = PromptStatus.OK Then
                    DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "PriOpt", locPromptResult.StringResult)

                    Select Case locPromptResult.StringResult
                        Case "Classes"
                            Dim InpFil As String
                            InpFil = locFileDiag.FileName
                            Using LasRdr As New LidarReader
                                If LasRdr.Open(InpFil) Then
                                    Dim BegTim As Date = Now
                                    Dim CldCls As New List(Of Integer)
                                    Dim PntTot As UInteger
                                    Dim NewPrc As Integer ' Percent Complet
                                    Dim PrvPrc As Integer
                                    Dim SavCnt As UInteger
                                    PntTot = LasRdr.PointCount
                                    SupExtEditor.EchoString(ActEdt, "DS> Determining Classes (" & PntTot & ") Records ... ", False)
                                    DotNetSupp.GenSystem.DoEvents()
                                    ' The first pass only records classes; nothing is written.
                                    For PntCntr As UInteger = 0 To PntTot - 1
                                        LasRdr.GetPoint()
                                        ' CheckAdd records the class in CldCls, and the list is
                                        ' then treated as the set of classes found.
                                        DotNetSupp.GenInteger.CheckAdd(CldCls, LasRdr.Classification)
                                    Next
                                    SupExtEditor.EchoString(ActEdt, "DS> Determining Classes (" & PntTot & ") Records ... " &
                                            Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                                    DotNetSupp.GenSystem.DoEvents()
                                    ' A file with a single class has nothing to split, so a
                                    ' message is shown instead.
                                    If CldCls.Count > 1 Then
                                        CldCls.Sort()
                                        For Each ThsCls As Integer In CldCls
                                            ' Rewinding restarts the reader for each class, so a
                                            ' file with four classes is read five times in all.
                                            LasRdr.Rewind()
                                            SavCnt = 0
                                            BegTim = Now
                                            SupExtEditor.ProgressInit(ActEdt, "Analyzing: ", 100)
                                            SupExtEditor.EchoString(ActEdt, "DS> Processing Class (" & ThsCls & ") Points ... ", False)
                                            DotNetSupp.GenSystem.DoEvents()
                                            ' The class is padded to three digits: class 2 becomes
                                            ' " (Class 002)".
                                            Dim SavFil As String = DotNetSupp.GenSystem.FileNameAppended(InpFil, " (Class " & ThsCls.ToString("000") & ")", ".laz")
                                            Using LasWtr As New LidarWriter
                                                LasWtr.CommandEcho = False
                                                LasWtr.HasIntensity = True
                                                LasWtr.HasColor = True
                                                Dim PntCnt As UInteger = LasRdr.PointCount
                                                For PntCntr As UInteger = 0 To PntTot - 1
                                                    LasRdr.GetPoint()
                                                    If LasRdr.Classification = ThsCls Then
                                                        LasWtr.SetPoint(LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation)
                                                        LasWtr.SetClass(ThsCls)
                                                        LasWtr.SetIntensity(LasRdr.Intensity)
                                                        LasWtr.SetColor(LasRdr.Color)
                                                        LasWtr.AddPoint()
                                                        SavCnt += 1
                                                    End If
                                                    ' Nevigation/Progress
                                                    NewPrc = (PntCntr / PntCnt) * 100 ' Percent Complete
                                                    If NewPrc <> PrvPrc Then
                                                        SupExtEditor.ProgressBump(ActEdt)
                                                        PrvPrc = NewPrc
                                                        DotNetSupp.GenSystem.DoEvents()
                                                    End If
                                                Next
                                                ' A writer that received no points is aborted, so no
                                                ' empty class file is created.
                                                If SavCnt > 0 Then
                                                    If Not LasWtr.SaveAs(SavFil) Then
                                                        MsgBox("DS> Error Creating File [" &
                                                            System.IO.Path.GetFileNameWithoutExtension(SavFil).ToUpper() & "]",
                                                            MsgBoxStyle.Critical)
                                                    End If
                                                Else
                                                    LasWtr.Abort()
                                                End If
                                            End Using
                                            SupExtEditor.EchoString(ActEdt, "DS> Processing Class (" & ThsCls & ") Points ... " &
                                                Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                                            DotNetSupp.GenSystem.DoEvents()
                                            ' The bar is stopped after each class and initialised
                                            ' again for the next one.
                                            SupExtEditor.ProgressStop(ActEdt)
                                        Next
                                    Else
                                        SupExtEditor.EchoString(ActEdt, "DS> Only One (1) Class Found ... Nothing To Do !!!", True)
                                    End If
                                End If
                                LasRdr.Close()
                            End Using
                        Case "Tiles"
                            Dim InpFil As String
                            InpFil = locFileDiag.FileName
                            Dim locWidPro As PromptDoubleOptions
                            Dim locWidRet As PromptDoubleResult
                            Dim locHgtPro As PromptDoubleOptions
                            Dim locHgtRet As PromptDoubleResult
                            locWidPro = New PromptDoubleOptions(vbCrLf & "DS> Tile Width: ")
                            locWidPro.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", locStr, "TilWid", 1000.0)
                            locWidRet = SupExtEditor.ActEdt.GetDouble(locWidPro)
                            If locWidRet.Status = PromptStatus.OK Then
                                locHgtPro = New PromptDoubleOptions(vbCrLf & "DS> Tile Height: ")
                                locHgtPro.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", locStr, "TilHgt", 1000.0)
                                locHgtRet = SupExtEditor.ActEdt.GetDouble(locHgtPro)
                                If locHgtRet.Status = PromptStatus.OK Then
                                    DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "TilWid", locWidRet.Value)
                                    DotNetSupp.GenRegistry.RegPutValue("TaltaZa", locStr, "TilHgt", locHgtRet.Value)
                                    ' Every record is held in memory, because each tile scans the
                                    ' full list.
                                    Dim LidPar As New List(Of CloudSupport.CloudPoint)
                                    Using LasRdr As New LidarReader
                                        If LasRdr.Open(InpFil) Then
                                            Dim SrcExt As Extents3d
                                            Dim PntTot As UInteger
                                            Dim MinY As Double
                                            Dim MinX As Double
                                            Dim MaxY As Double
                                            Dim MaxX As Double
                                            Dim TilCnt As Integer
                                            Dim TilRow As Integer
                                            Dim BegTim As DateTime
                                            SrcExt = LasRdr.Extents
                                            PntTot = LasRdr.PointCount
                                            ' The minimum bounds are rounded with the negated tile
                                            ' size and the maximum bounds with the positive size,
                                            ' so the tile frame is set in whole tiles.
                                            MinY = DotNetSupp.GenDouble.RoundBy(SrcExt.MinPoint.Y, DotNetSupp.GenDouble.Negative(locHgtRet.Value))
                                            MinX = DotNetSupp.GenDouble.RoundBy(SrcExt.MinPoint.X, DotNetSupp.GenDouble.Negative(locWidRet.Value))
                                            MaxY = DotNetSupp.GenDouble.RoundBy(SrcExt.MaxPoint.Y, locHgtRet.Value)
                                            MaxX = DotNetSupp.GenDouble.RoundBy(SrcExt.MaxPoint.X, locWidRet.Value)
                                            ' * Tiles exclude their upper edges: a point on the last one takes one tile more
                                            If MaxY <= SrcExt.MaxPoint.Y Then MaxY += locHgtRet.Value
                                            ' The same widening applies along X, so a point on the
                                            ' rounded east edge still falls inside the last
                                            ' column.
                                            If MaxX <= SrcExt.MaxPoint.X Then MaxX += locWidRet.Value
                                            ' TilCnt counts tiles along Y and TilRow along X: with
                                            ' MinY 0, MaxY 3000 and a height of 1000, TilCnt is 3.
                                            TilCnt = (MaxY - MinY) / locHgtRet.Value
                                            TilRow = (MaxX - MinX) / locWidRet.Value
                                            BegTim = Now
                                            SupExtEditor.EchoString(ActEdt, "DS> Collecting (" & PntTot & ") Records ... ", False)
                                            DotNetSupp.GenSystem.DoEvents()
                                            For PntCntr As UInteger = 0 To PntTot - 1
                                                ' GetRecord returns the full record, so class,
                                                ' intensity and colour are kept alongside the
                                                ' coordinates.
                                                LidPar.Add(LasRdr.GetRecord)
                                            Next
                                            SupExtEditor.EchoString(ActEdt, "DS> Collecting (" & PntTot & ") Records ... " &
                                                    Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                                            DotNetSupp.GenSystem.DoEvents()
                                            BegTim = Now
                                            SupExtEditor.EchoString(ActEdt, "DS> Evaluaing (" & TilCnt * TilRow & ") Cells ... ", False)
                                            DotNetSupp.GenSystem.DoEvents()
                                            SupExtEditor.ProgressInit(ActEdt, "Processing:", TilCnt * TilRow)
                                            ' Rows run from the top: with MaxY 3000, MinY 0 and a
                                            ' height of 1000, the row bottoms are 2000, 1000 and
                                            ' 0.
                                            For TilYCur As Double = MaxY - locHgtRet.Value To MinY Step -locHgtRet.Value
                                                ' Row numbers start at 1 at the top: (3000 - 2000) /
                                                ' 1000 gives row 1. Assigning to Integer rounds to
                                                ' the nearest whole number, which absorbs small
                                                ' drift in the stepped TilYCur.
                                                Dim TilRowNum As Integer = (MaxY - TilYCur) / locHgtRet.Value
                                                For TilXCur As Double = MinX To MaxX - locWidRet.Value Step locWidRet.Value
                                                    ' Column numbers start at 1 at the west edge:
                                                    ' TilXCur equal to MinX gives column 1.
                                                    Dim TilCol As Integer = (TilXCur - MinX) / locWidRet.Value + 1
                                                    ' Row and column are padded to three digits, as in "
                                                    ' R001 C002".
                                                    Dim SavFil As String = DotNetSupp.GenSystem.FileNameAppended(InpFil, " R" & TilRowNum.ToString("000") & " C" & TilCol.ToString("000"), ".laz")

                                                    Using LasWtr As New LidarWriter
                                                        LasWtr.CommandEcho = False
                                                        LasWtr.HasIntensity = True
                                                        LasWtr.HasColor = True
                                                        Dim OutPnt As UInteger = 0
                                                        For PntCnt As UInteger = 0 To LidPar.Count - 1
                                                            ' Each tile includes its lower and left edges and
                                                            ' excludes its upper and right edges, so a point on
                                                            ' a shared edge goes to exactly one tile.
                                                            If LidPar(PntCnt).Y >= TilYCur Then
                                                                If LidPar(PntCnt).Y < TilYCur + locHgtRet.Value Then
                                                                    If LidPar(PntCnt).X >= TilXCur Then
                                                                        If LidPar(PntCnt).X < TilXCur + locWidRet.Value Then
                                                                            LasWtr.SetPoint(LidPar(PntCnt).X, LidPar(PntCnt).Y, LidPar(PntCnt).Z)
                                                                            LasWtr.SetClass(LidPar(PntCnt).C)
                                                                            LasWtr.SetIntensity(LidPar(PntCnt).I)
                                                                            LasWtr.SetColor(LidPar(PntCnt).R, LidPar(PntCnt).G, LidPar(PntCnt).B)
                                                                            LasWtr.AddPoint()
                                                                            OutPnt += 1
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                        ' Tiles with no points are aborted, so only
                                                        ' non-empty tiles produce files.
                                                        If OutPnt > 0 Then
                                                            If Not LasWtr.SaveAs(SavFil) Then
                                                                MsgBox("DS> Error Creating File [" &
                                                                    System.IO.Path.GetFileNameWithoutExtension(SavFil).ToUpper() & "]",
                                                                    MsgBoxStyle.Critical)
                                                            End If
                                                        Else
                                                            LasWtr.Abort()
                                                        End If
                                                    End Using
                                                    ' The bar advances once per tile, matching the
                                                    ' TilCnt times TilRow size given to ProgressInit.
                                                    SupExtEditor.ProgressBump(ActEdt)
                                                    DotNetSupp.GenSystem.DoEvents()
                                                Next
                                            Next
                                            SupExtEditor.EchoString(ActEdt, "DS> Evaluaing (" & TilCnt * TilRow & ") Cells ... " &
                                                    Now.Subtract(BegTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                                            DotNetSupp.GenSystem.DoEvents()
                                            SupExtEditor.ProgressStop(ActEdt)
                                        End If
                                        LasRdr.Close()
                                    End Using
                                End If
                            End If
                    End Select
                End If
            End If
        End Using
    End Sub

End Module
