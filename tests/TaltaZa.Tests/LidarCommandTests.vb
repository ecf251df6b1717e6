Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

' The LiDAR commands of AppCommand (SurLid*) by their command names, on small LAS files written
' here, and the surface dialogs SurDrpObj and SurMasPts.

Public Class LidarCommandTests

    ''' <summary>
    ''' Joins script lines with line feeds, one answer per line for the host scripts.
    ''' </summary>
    Private Shared Function Lf(ParamArray LinLst As String()) As String
        Return String.Join(vbLf, LinLst)
    End Function

    Private Shared Function TmpFile(FilNam As String) As String
        ' The name is prefixed with lidcmd_ in the temp folder, and a file left by an earlier run
        ' is deleted so a test cannot pass on stale output.
        Dim TmpPth As String = Path.Combine(Path.GetTempPath, "lidcmd_" & FilNam)
        If File.Exists(TmpPth) Then File.Delete(TmpPth)
        Return TmpPth
    End Function

    ''' <summary>A LAS file of points given as "x,y,z,class", the outputs of earlier runs made from it deleted</summary>
    Private Shared Function LasFile(FilNam As String, ParamArray PntLst As String()) As String
        Dim FilStm As String = "lidcmd_" & Path.GetFileNameWithoutExtension(FilNam)
        ' Outputs are named from the input's stem plus either a space and a suffix (lidcmd_rot
        ' (Rotated).laz) or a new extension (lidcmd_cnv.laz). Both patterns are cleared before the
        ' input is rewritten.
        For Each OldFil As String In Directory.GetFiles(Path.GetTempPath, FilStm & " *").Concat(Directory.GetFiles(Path.GetTempPath, FilStm & ".*"))
            File.Delete(OldFil)
        Next
        Dim LasFil As String = TmpFile(FilNam)
        Using LasWtr As New LidarWriter
            LasWtr.CommandEcho = False
            LasWtr.HasIntensity = True
            LasWtr.HasColor = True
            For Each PntTxt As String In PntLst
                ' Invariant culture keeps the decimal point a dot whatever the locale. The fourth
                ' value is the class, converted with CInt.
                Dim ValLst As Double() = PntTxt.Split(","c).Select(Function(ValTxt) Double.Parse(ValTxt, Globalization.CultureInfo.InvariantCulture)).ToArray
                LasWtr.SetPoint(ValLst(0), ValLst(1), ValLst(2))
                LasWtr.SetClass(CInt(ValLst(3)))
                LasWtr.AddPoint()
            Next
            Assert.True(LasWtr.SaveAs(LasFil))
        End Using
        Return LasFil
    End Function

    ''' <summary>The points of a LAS file as "x,y,z,class", rounded to 0.01</summary>
    Private Shared Function LasPoints(LasFil As String) As List(Of String)
        Dim PntLst As New List(Of String)
        Using LasRdr As New LidarReader
            Assert.True(LasRdr.Open(LasFil))
            ' GetPoint advances to the next record and fills Easting, Northing, Elevation and
            ' Classification, so it runs once for each of the PointCount records.
            For PntIdx As Integer = 1 To CInt(LasRdr.PointCount)
                LasRdr.GetPoint()
                ' The 0.## format drops zero decimals, so 10.00 becomes 10 and 12.50 becomes 12.5,
                ' matching the short strings the tests expect.
                PntLst.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.##},{1:0.##},{2:0.##},{3}",
                                         LasRdr.Easting, LasRdr.Northing, LasRdr.Elevation, LasRdr.Classification))
            Next
        End Using
        Return PntLst
    End Function

    Private Shared Function Ents(Of T As Entity)() As List(Of T)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead).Cast(Of ObjectId).
                Select(Function(EntOid) TryCast(EntOid.GetObject(OpenMode.ForRead), T)).Where(Function(CurEnt) CurEnt IsNot Nothing).ToList
        End Using
    End Function

    ''' <summary>
    ''' Two ground points (class 2) and one building point (class 6), shared by most of the tests
    ''' below.
    ''' </summary>
    Private Shared ReadOnly ThrPnt As String() = {"0,0,10,2", "10,0,11,2", "10,10,12,6"}

    <Fact>
    Public Sub SurLidComAppendsTheFilesPoints()
        Dim LasFil As String = LasFile("com.las", ThrPnt)
        Dim OutFil As String = TmpFile("com_out.laz")
        SpineRun.OpenRun("", Lf("SurLidCom", "@file=" & LasFil, "@file=" & OutFil))
        Assert.Equal({"0,0,10,2", "10,0,11,2", "10,10,12,6"}, LasPoints(OutFil))
    End Sub

    <Fact>
    Public Sub SurLidCnvWritesTheLasFileAsLaz()
        Dim LasFil As String = LasFile("cnv.las", ThrPnt)
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurLidCnv", "@file=" & LasFil))
        Assert.Contains("DS> Converting [lidcmd_cnv] ... ", CmdOut)
        Assert.Equal({"0,0,10,2", "10,0,11,2", "10,10,12,6"}, LasPoints(Path.ChangeExtension(LasFil, ".laz")))
        ' * A grid asks for its step: every second node of a 3 x 3 grid, as ground
        Dim GrdFil As String = TmpFile("cnv.asc")
        File.WriteAllText(GrdFil, Lf("ncols 3", "nrows 3", "xllcenter 0", "yllcenter 0", "cellsize 10", "nodata_value -32767", "10 15 20", "10 15 20", "10 15 20"))
        ' HostRun continues in the drawing that OpenRun opened. Step 2 over the 3 x 3 grid keeps
        ' rows and columns 0 and 2, that is X and Y of 0 and 20. Each row reads 10 15 20, so Z
        ' follows X: 10 at X 0 and 20 at X 20.
        Assert.Contains("DS> Grid Step Value:", HostRun.Run(Lf("SurLidCnv", "@file=" & GrdFil, "2")))
        Assert.Equal({"0,0,10,2", "0,20,10,2", "20,0,20,2", "20,20,20,2"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_cnv (2 Steps).laz")).OrderBy(Function(PntTxt) PntTxt).ToArray)
    End Sub

    <Fact>
    Public Sub SurLidCrpKeepsThePointsInsideTheOutline()
        Dim LasFil As String = LasFile("crp.las", ThrPnt)
        Dim OutFil As String = TmpFile("crp (Cropped).laz")
        Dim CmdOut As String = SpineRun.OpenRun("LINE handle=A0 start=0,0,0 end=5,5,0" & vbLf & "LWPOLYLINE handle=A1 v=-1,-1 v=11,-1 v=11,5 v=-1,5 closed=1",
                                                Lf("SurLidCrp", "@file=" & LasFil, "#A0", "SurLidCrp", "@file=" & LasFil, "#A1"))
        ' The first run picks a two-point line, which is rejected as an outline. The second picks
        ' the closed polyline from -1,-1 to 11,5, which holds 0,0 and 10,0 but not 10,10.
        Assert.Contains("DS> Insufficient Points in Selected Object !!!", CmdOut)
        Assert.Equal({"0,0,10,2", "10,0,11,2"}, LasPoints(OutFil))
    End Sub

    <Fact>
    Public Sub SurLidLstReportsTheFileAndItsClasses()
        Dim LasFil As String = LasFile("lst.las", ThrPnt)
        Dim RepFil As String = Path.Combine(Path.GetDirectoryName(LasFil), "LidarReport.htm")
        If File.Exists(RepFil) Then File.Delete(RepFil)
        Dim BinFol As String = Path.Combine(Path.GetTempPath, "bin")
        Directory.CreateDirectory(BinFol)
        ' An xdg-open script that exits at once, placed first on PATH, takes the place of the
        ' desktop opener when the Yes answer opens the report.
        File.WriteAllText(Path.Combine(BinFol, "xdg-open"), "#!/bin/sh" & vbLf & "exit 0" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(BinFol, "xdg-open")).WaitForExit()
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(BinFol) Then Environment.SetEnvironmentVariable("PATH", BinFol & ":" & Environment.GetEnvironmentVariable("PATH"))
        SpineRun.OpenRun("", Lf("SurLidLst", "@file=" & LasFil, "Yes"))
        Dim RepTxt As String = File.ReadAllText(RepFil)
        Assert.Contains("lidcmd_lst", RepTxt)
        ' HTML non-breaking spaces join the class number, name and count: class 2, named Ground,
        ' with its two points.
        Assert.Contains("2&nbsp;Ground&nbsp;(2)", RepTxt)
    End Sub

    <Fact>
    Public Sub SurLidMakWritesTheSelectedPointsAsGround()
        Dim OutFil As String = TmpFile("mak.laz")
        ' Objects then ALL selects the two points and the line, and the two empty answers end the
        ' remaining prompts.
        Dim CmdOut As String = SpineRun.OpenRun(Lf("POINT position=1,2,3", "POINT position=4,5,6", "LINE start=7,8,9 end=10,11,12"),
                                                Lf("SurLidMak", "@file=" & OutFil, "Objects", "ALL", "", ""))
        Assert.Contains("DS> NOTE: All Points Export with Classification 2 (Ground)", CmdOut)
        ' Each point object gives one point and the line gives its two ends, all written as class
        ' 2. Sorting by length and then text puts 10,11,12,2 last, giving a fixed comparison.
        Assert.Equal({"1,2,3,2", "4,5,6,2", "7,8,9,2", "10,11,12,2"}, LasPoints(OutFil).OrderBy(Function(PntTxt) PntTxt.Length).ThenBy(Function(PntTxt) PntTxt).ToArray)
    End Sub

    <Fact>
    Public Sub SurLidRotTurnsThePointsClockwiseAboutTheBase()
        Dim LasFil As String = LasFile("rot.las", ThrPnt)
        ' The first run's angle of 0 is turned away. The second turns 90 degrees clockwise about
        ' 0,0, which maps x,y to y,-x: 10,0 goes to 0,-10 and 10,10 to 10,-10.
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurLidRot", "@file=" & LasFil, "0,0", "0", "SurLidRot", "@file=" & LasFil, "0,0", "90"))
        Assert.Contains("DS> Rotation Angle = 0.0, Nothing to Do !!!", CmdOut)
        Assert.Equal({"0,0,10,2", "0,-10,11,2", "10,-10,12,6"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_rot (Rotated).laz")))
    End Sub

    <Fact>
    Public Sub SurLidSclScalesThePlanAboutTheBase()
        Dim LasFil As String = LasFile("scl.las", ThrPnt)
        ' Scale 2 about 10,0 in plan only: x becomes 10 + 2 × (x - 10) and y becomes 2 × y. So 0,0
        ' goes to -10,0 and 10,10 to 10,20, while Z stays.
        SpineRun.OpenRun("", Lf("SurLidScl", "@file=" & LasFil, "10,0", "2", "XY"))
        Assert.Equal({"-10,0,10,2", "10,0,11,2", "10,20,12,6"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_scl (Scaled).laz")))
    End Sub

    <Fact>
    Public Sub SurLidSplWritesOneFilePerClass()
        Dim LasFil As String = LasFile("spl.las", ThrPnt)
        SpineRun.OpenRun("", Lf("SurLidSpl", "@file=" & LasFil, "Classes"))
        Assert.Equal({"0,0,10,2", "10,0,11,2"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_spl (Class 002).laz")))
        Assert.Equal({"10,10,12,6"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_spl (Class 006).laz")))
    End Sub

    <Fact>
    Public Sub SurLidSplTilesKeepThePointsOnTheFarEdges()
        ' * Extents 0..20 split into 10 x 10 tiles: the points at 20 go to a third row and column
        Dim LasFil As String = LasFile("til2.las", "0,0,1,2", "20,0,2,2", "20,20,3,2", "5,15,4,2")
        Assert.Contains("DS> Evaluaing (9) Cells ... ", SpineRun.OpenRun("", Lf("SurLidSpl", "@file=" & LasFil, "Tiles", "10", "10")))
        ' Rows count down from the top: Y 20 is row 1, Y 15 row 2 and Y 0 row 3. Columns count up
        ' from the left, so X 5 is column 1 and X 20 column 3.
        Assert.Equal({"20,20,3,2"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_til2 R001 C003.laz")))
        Assert.Equal({"5,15,4,2"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_til2 R002 C001.laz")))
        Assert.Equal({"20,0,2,2"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_til2 R003 C003.laz")))
    End Sub

    <Fact>
    Public Sub SurLidTilDrawsTheFileBox()
        Dim LasFil As String = LasFile("til.las", ThrPnt)
        ' * The header made on day 32 of 2024
        Using LasStm As New FileStream(LasFil, FileMode.Open)
            ' Offset 90 of a LAS header holds the file creation day of year, followed by the year,
            ' each a little-endian unsigned short. Writing in place changes only those four bytes.
            LasStm.Position = 90
            LasStm.Write({32, 0, 232, 7}, 0, 4)
        End Using
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurLidTil", "@file=" & LasFil, "Yes"))
        Assert.Contains("DS> Grand Total (All Files) = 3 Points", CmdOut)
        Assert.Contains(Ents(Of Entity)(), Function(CurEnt) TypeOf CurEnt Is Polyline)
        ' The label's date line must equal the date of that day and year. It is concatenated as a
        ' Date, so it is formatted in the current culture.
        Assert.Contains("DATE: " & New Date(2024, 2, 1) & vbCrLf, Ents(Of MText)().Single.Contents)
    End Sub

    <Fact>
    Public Sub SurLidPadOutlinesTheGroundClustersOfEnoughArea()
        ' * A 6 x 6 block of ground points 2 apart, a 2 x 2 one and a building point; edges up to the text size 3
        Dim PntLst As New List(Of String) From {"30,30,5,6", "20,0,1,2", "22,0,1,2", "20,2,1,2", "22,2,1,2"}
        ' A 4 x 4 grid of ground points at 0, 2, 4 and 6 each way, whose outline is the 6 x 6
        ' square of area 36.
        For PntX As Integer = 0 To 6 Step 2
            For PntY As Integer = 0 To 6 Step 2
                PntLst.Add(PntX & "," & PntY & ",1,2")
            Next
        Next
        Dim LasFil As String = LasFile("pad.las", PntLst.ToArray)
        SpineRun.OpenRun("HEADER TEXTSIZE=3", Lf("SurLidPad", "@file=" & LasFil, "1", "20"))
        ' Only one outline is drawn: the small 2 x 2 block at 20..22 (area 4) and the lone class 6
        ' point give none.
        Assert.Equal(36.0, Ents(Of Polyline)().Single.Area, 6)
    End Sub

    <Fact>
    Public Sub SurLidPltDrawsTheWindowsPointsOfTheClasses()
        Dim LasFil As String = LasFile("plt.las", "0,0,10,2", "10,0,11,2", "30,0,12,2", "5,5,13,6")
        ' The window from -1,-1 to 20,20 and class 2 keep 0,0 and 10,0. The point at 30,0 lies
        ' outside and 5,5 is class 6, so only Z 10 and 11 are drawn.
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurLidPlt", "@Yes", "@file=" & LasFil, "2", "-1,-1", "20,20"))
        Assert.Contains("DS> Plotting (2 Points) ... ", CmdOut)
        Assert.Equal({10.0, 11.0}, Ents(Of DBPoint)().Select(Function(CurPnt) CurPnt.Position.Z).OrderBy(Function(PntZ) PntZ).ToArray)
    End Sub

    <Fact>
    Public Sub SurLidPltTakesPointsWithALargeNearInfrared()
        ' * Point format 8 (LAS 1.4) keeps the near infrared in rgb(3); the LidarWriter writes format 2 only
        Dim LasFil As String = TmpFile("nir.las"), LasZip As New LASzip.Net.laszip
        ' Format 8 needs the LAS 1.4 header version, and open_writer returns 0 on success.
        LasZip.header.version_minor = 4 : LasZip.header.point_data_format = 8
        Assert.Equal(0, LasZip.open_writer(LasFil, False))
        LasZip.set_coordinates({5.0, 5.0, 10.0})
        ' The fourth rgb entry is the near infrared, here 65535, the largest unsigned 16-bit
        ' value.
        LasZip.point.classification = 2 : LasZip.point.rgb = {65280US, 0US, 0US, 65535US}
        ' update_inventory brings the header's point counts and bounds up to date before
        ' close_writer writes it.
        LasZip.write_point() : LasZip.update_inventory() : LasZip.close_writer()
        Assert.Contains("DS> Plotting (1 Points) ... ", SpineRun.OpenRun("", Lf("SurLidPlt", "@Yes", "@file=" & LasFil, "2", "-1,-1", "20,20")))
    End Sub

    <Fact>
    Public Sub SurLidPrjProjectsTheFileToTheTargetSystem()
        Dim LasFil As String = LasFile("prj.las", "-97.74,30.27,150,2", "-97.73,30.28,160,6")
        SpineRun.OpenRun("", Lf("SurLidPrj", "@file=" & LasFil, "LL84", "TX83-CF"))
        ' The expected position comes from the same transform the command uses, so only X and Y
        ' are compared, at two decimals. Elevation 160 and class 6 pass through unchanged.
        Dim ChkPnt As Point3d = Project.TransformPoint("LL84", "TX83-CF", New Point3d(-97.73, 30.28, 160))
        Assert.Equal(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.##},{1:0.##},160,6", ChkPnt.X, ChkPnt.Y),
                     LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_prj (TX83-CF).laz"))(1))
    End Sub

    <Fact>
    Public Sub SurLidExtDrapesObjectsAndMarksSpotsOfTheActiveClass()
        ' * Ground on the plane z = 100 + x / 2 over 0..20, a building point at its centre
        Dim PntLst As New List(Of String) From {"10,10,200,6"}
        For PntX As Integer = 0 To 20 Step 10
            For PntY As Integer = 0 To 20 Step 10
                ' Z = 100 + x / 2 over a 3 x 3 set at 0, 10 and 20, so x 5 gives 102.5 and x 15
                ' gives 107.5.
                PntLst.Add(PntX & "," & PntY & "," & (100 + PntX / 2) & ",2")
            Next
        Next
        Dim LasFil As String = LasFile("ext.las", PntLst.ToArray)
        ' Drape sets the line's ends on the ground, and the first Spots pick near 10,0 marks 105.
        ' The class answer 0 is refused with the nonzero message and 6 is taken, so the second
        ' pick near 10,10 marks the building point at 200.
        Dim CmdOut As String = SpineRun.OpenRun("LINE handle=A0 start=5,5,0 end=15,4,0",
                                                Lf("SurLidExt", "@file=" & LasFil, "Drape", "#A0", "", "20", "Spots", "Nearest", "10.01,0.01", "",
                                                   "Class", "0", "6", "Spots", "Nearest", "10.01,10.01", "", ""))
        Assert.Contains("Value must be nonzero.", CmdOut)
        Dim DrpLin As Line = SpineRun.Obj(Of Line)("A0")
        Assert.Equal(102.5, DrpLin.StartPoint.Z, 6)
        Assert.Equal(107.5, DrpLin.EndPoint.Z, 6)
        Assert.Equal({"105.000", "200.000"}, Ents(Of GeoPositionMarker)().Select(Function(CurMrk) CurMrk.Text).ToArray)
    End Sub

    <Fact>
    Public Sub SurLidColTakesTheColoursOfTheImagePixels()
        Assert.Contains("DS> Current Drawing Contains No Images !!!", SpineRun.OpenRun("", "SurLidCol"))
        ' * A 2 x 2 pixel image over 0..20 x 0..10: red, blue on top, green, white below
        Dim ImgFil As String = TmpFile("colimg.png")
        Using ImgBmp As New System.Drawing.Bitmap(2, 2)
            ' SetPixel takes the column and then the row from the top left: red top left, blue top
            ' right, lime bottom left, white bottom right.
            ImgBmp.SetPixel(0, 0, System.Drawing.Color.Red) : ImgBmp.SetPixel(1, 0, System.Drawing.Color.Blue)
            ImgBmp.SetPixel(0, 1, System.Drawing.Color.Lime) : ImgBmp.SetPixel(1, 1, System.Drawing.Color.White)
            ImgBmp.Save(ImgFil, System.Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim LasFil As String = LasFile("col.las", "5,7.5,1,2", "15,2.5,1,2", "30,5,1,2")
        ' The image definition sits in the named objects dictionary under ACAD_IMAGE_DICT. The u
        ' and v vectors make each pixel 10 wide and 5 high.
        SpineRun.OpenRun(Lf("DICTIONARY handle=A0 root=1", "DICTIONARY handle=A1 owner=A0 key=ACAD_IMAGE_DICT",
                            "IMAGEDEF handle=A2 owner=A1 key=photo source=" & ImgFil & " width=2 height=2",
                            "IMAGE handle=A3 imagedef=A2 origin=0,0,0 u=20,0,0 v=0,10,0"), Lf("SurLidCol", "@file=" & LasFil, "#A3"))
        Dim ClrLst As New List(Of String)
        Using LasRdr As New LidarReader
            Assert.True(LasRdr.Open(Path.Combine(Path.GetTempPath, "lidcmd_col (Colored).laz")))
            For PntIdx As Integer = 1 To 3
                LasRdr.GetPoint()
                ClrLst.Add(LasRdr.Color.R & " " & LasRdr.Color.G & " " & LasRdr.Color.B)
            Next
        End Using
        ' 5,7.5 lies in the top left pixel (red) and 15,2.5 in the bottom right one (white). 30,5
        ' falls outside the image and gets 0 0 0.
        Assert.Equal({"255 0 0", "255 255 255", "0 0 0"}, ClrLst)
    End Sub

    <Fact>
    Public Sub SurLidGndKeepsThePointsNearOrBelowTheWebGround()
        Using WebSrv As WebServices.StubServer = WebServices.StubServer.Start()
            ' Elevation tiles come from the stub server. Its URL template is stored in the
            ' registry, with [z], [x] and [y] left for the command to fill.
            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "ComWebElev", "SrvUrl", WebSrv.BaseUrl & "terrarium/[z]/[x]/[y].png")
            Assert.Contains("DS> Current Drawing System Not Assigned!", SpineRun.OpenRun("", "SurLidGnd"))
            ' * Points over 1000 ft in Texas Central (US feet): on the ground + 0.2, 5 below it, 40 above it (also the
            ' * two corners: the web samples, 16 pixels apart, reach 20 ft beyond the file and cover its inside only)
            Dim PntLst As New List(Of String)
            For Each OffTxt As String In {"0 0 40", "1000 1000 40", "300 300 0.2", "700 300 0.2", "500 800 0.2", "500 500 -5", "300 600 40"}
                Dim PntOff As Double() = OffTxt.Split(" "c).Select(Function(ValTxt) Double.Parse(ValTxt, Globalization.CultureInfo.InvariantCulture)).ToArray
                ' Each plan position is turned into longitude and latitude to ask the stub for its
                ' ground height in metres. Dividing by 0.3048 gives feet before the offset is
                ' added.
                Dim GeoPnt As Point3d = Project.TransformPoint("TX83-CF", "LL84", New Point3d(3115000 + PntOff(0), 10071000 + PntOff(1), 0))
                PntLst.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2},1", 3115000 + PntOff(0), 10071000 + PntOff(1),
                                         WebServices.StubServer.Elevation(GeoPnt.X, GeoPnt.Y) / 0.3048 + PntOff(2)))
            Next
            Dim LasFil As String = LasFile("gnd.las", PntLst.ToArray)
            ' This run assigns TX83-CF and INSUNITS 2, which is feet.
            Dim CmdOut As String = SpineRun.OpenRun("HEADER CGEOCS=TX83-CF INSUNITS=2", Lf("SurLidGnd", "@file=" & LasFil, "", "1"))
            ' * Samples about 216 ft apart over the file's extents grown by 20 ft, their metres taken to feet
            Assert.Contains("DS> Total of (25) Reference Surface Points Obtained.", CmdOut)
            ' Ground means the three points 0.2 above and the one 5 below; other means the three
            ' points 40 above.
            Assert.Contains("DS> File: [lidcmd_gnd] Ground: 4, Other: 3", CmdOut)
            ' Only the ground points are written, all as class 2, though they were read as class
            ' 1.
            Assert.Equal({"2", "2", "2", "2"}, LasPoints(Path.Combine(Path.GetTempPath, "lidcmd_gnd (Grounded).laz")).Select(Function(PntTxt) PntTxt.Split(","c)(3)).ToArray)
        End Using
    End Sub

    ''' <summary>PLN: the plane z = 10 + x / 2 over 0..20</summary>
    Private Const PlnSur As String =
        "BLOCK handle=50 name=PLN comments=""TaltaZa Surface Geometry Block""" & vbLf &
        "3DFACE owner=50 v=0,0,10 v=20,0,20 v=20,20,20 v=20,20,20" & vbLf &
        "3DFACE owner=50 v=0,0,10 v=20,20,20 v=0,20,10 v=0,20,10"

    <Fact>
    Public Sub SurDrpObjSetsTheVerticesOnTheSurface()
        ' * At 4 unit intervals each object becomes a 3D polyline on the surface; the second line runs off the
        ' * surface, where its points keep the elevation of its flattened copy
        SpineRun.OpenRun(Lf(PlnSur, "LINE handle=A0 start=2,5,0 end=18,5,0", "LINE handle=A1 start=10,10,3 end=30,10,3", "LWPOLYLINE handle=A2 v=1,1 v=19,1 v=19,19 closed=1"),
                         Lf("SurDrpObj", "@SurNam=PLN", "@IntSpc=1", "@IntVal=4", "@VerNon=1", "@SelObj", "#A0 #A1 #A2", "", "@Accept"))
        Dim ElvLst As List(Of String) = Ents(Of Polyline3d)().Select(Function(CurPl3) String.Join(" ",
            SupExtEntity.Points(CurPl3, New PointParms(-1.0#)).Select(Function(CurPnt) CurPnt.Z.ToString("0.#")))).ToList
        ' On z = 10 + x / 2, A0's points at x 2, 6, 10, 14 and 18 give 11 to 19. A1 gets 15, 17
        ' and 19 at x 10, 14 and 18, and 0 at x 22, 26 and 30, which lie off the surface.
        Assert.Equal({"11 13 15 17 19", "15 17 19 0 0 0"}, ElvLst.Take(2).ToArray)
        ' The closed polyline also keeps its vertices: every 4 units from 1,1 gives 10.5 to 18.5,
        ' then the corner at x 19 gives 19.5.
        Assert.StartsWith("10.5 12.5 14.5 16.5 18.5 19.5", ElvLst(2))
    End Sub

    <Fact>
    Public Sub SurDrpObjSpacingTurnsOffKeepingTheVertexHeights()
        ' * Resampled points come from the flattened object, so they have no heights of their own to keep
        SpineRun.OpenRun(PlnSur, Lf("SurDrpObj", "@VerExi=1", "@IntSpc=1", "@Cancel"))
        Assert.Equal("False", CStr(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "SurDrpObj", "VerExi", "")))
    End Sub

    <Fact>
    Public Sub SurMasPtsBuildsTheSurfaceOfTheKeptPoints()
        ' * Ground on the plane z = 100 + x / 2, a building point and a ground point too high for the elevation filter
        Dim LasFil As String = LasFile("mas.las", "0,0,100,2", "20,0,110,2", "20,20,110,2", "0,20,100,2", "10,10,200,6", "10,5,500,2")
        ' Class 2 is kept and class 6 dropped, and elevations 0..150 drop the class 2 point at
        ' 500; the other filters are off. The first process runs with an empty surface name, its
        ' prompt is answered with OK, then MAS is set and processing runs again.
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("SurMasPts", "@TbrOpn", "@file=" & LasFil, "@ClaGrd[2,0]=1", "@ClaGrd[6,0]=0",
                                                   "@ElvApp=1", "@ElvMin=0", "@ElvMax=150", "@BndApp=0", "@DisApp=0", "@FacApp=0", "@IntApp=0",
                                                   "@OutTin=1", "@TinNam=", "@PrcTog", "@OK", "@TinNam=MAS", "@PrcTog"))
        ' The run's output would carry this text for any @ name in the script that matches no
        ' dialog control.
        Assert.DoesNotContain("No control named", CmdOut)
        Assert.Contains("DS> Mass Points: 4 Points Kept", CmdOut)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' ElevAtPoint reads the surface inside a transaction. The point 15,12 lies on the
            ' plane z = 100 + x / 2, giving 107.5.
            Assert.Equal(107.5, Surfaces.ElevAtPoint(New Point3d(15, 12, 0), "MAS"), 6)
        End Using
    End Sub

End Class
