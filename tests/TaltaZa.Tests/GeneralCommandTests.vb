Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

''' <summary>The general and map-file commands of AppCommand, run by their names in the host.</summary>
Public Class GeneralCommandTests

    ''' <summary>
    ''' Shared temp folder for every test in this class; the fake opener's bin folder and the symbol
    ''' folder sit under it too.
    ''' </summary>
    Private Shared ReadOnly TstFol As String = Path.Combine(Path.GetTempPath, "taltaza_general")

    ''' <summary>
    ''' Makes sure the folder exists and deletes any earlier file, so an assertion can only see what
    ''' the command under test writes; the file itself is not created here.
    ''' </summary>
    Private Shared Function TmpFil(FilNam As String) As String
        Directory.CreateDirectory(TstFol)
        Dim FilPth As String = Path.Combine(TstFol, FilNam)
        If File.Exists(FilPth) Then File.Delete(FilPth)
        Return FilPth
    End Function

    ''' <summary>The model-space entities of the active drawing of one type.</summary>
    Private Shared Function Ents(Of T As Entity)() As List(Of T)
        ' Reads model space of whichever drawing is active after the last OpenRun, in the record's
        ' iteration order, which the tests index into; entities are opened read-only.
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = CType(CType(CurDbs.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace).GetObject(OpenMode.ForRead), BlockTableRecord)
            Return (From EntId As ObjectId In MdlSpc Select EntObj = EntId.GetObject(OpenMode.ForRead) Where TypeOf EntObj Is T Select CType(EntObj, T)).ToList
        End Using
    End Function

    ''' <summary>
    ''' Each coordinate is compared to 6 decimal places, so tiny floating drift in transforms does
    ''' not fail a test.
    ''' </summary>
    Private Shared Sub AssertPnt(ExpX As Double, ExpY As Double, ExpZ As Double, ActPnt As Point3d)
        Assert.Equal(ExpX, ActPnt.X, 6) : Assert.Equal(ExpY, ActPnt.Y, 6) : Assert.Equal(ExpZ, ActPnt.Z, 6)
    End Sub

    <Fact>
    Public Sub GenPntExpWritesPointsThatGenPntImpReadsBack()
        Dim PntFil As String = TmpFil("points.txt")
        ' The line gives its start and end with their own Z; the lightweight polyline's 2D
        ' vertices take its elevation of 5 as Z. ALL picks both entities and the empty line ends
        ' the selection.
        OpenRun("LINE handle=2A start=1,2,3 end=4,6,8" & vbLf & "LWPOLYLINE handle=2B v=10,20 v=30,40 elevation=5",
                "@file=" & PntFil & vbLf & "GenPntExp" & vbLf & "ALL" & vbLf & vbLf)
        ' Line start and end come first, then the polyline vertices in order, e.g. 10,20 with
        ' elevation 5 written as 10,20,5.
        Assert.Equal({"1,2,3", "4,6,8", "10,20,5", "30,40,5"}, File.ReadAllLines(PntFil))
        ' * Read back as X,Y,Z (ENZ): one point per line
        OpenRun("", "@file=" & PntFil & vbLf & "GenPntImp")
        ' The drawing was opened empty, so all four points are imported ones; indexes 1 and 3 are
        ' the second point of each entity.
        Dim PntLst As List(Of DBPoint) = Ents(Of DBPoint)()
        Assert.Equal(4, PntLst.Count)
        AssertPnt(4, 6, 8, PntLst(1).Position)
        AssertPnt(30, 40, 5, PntLst(3).Position)
        ' * A blank line between two point lines adds no point
        File.WriteAllLines(PntFil, {"1,2,3", "", "4,5,6"})
        ' Only two points result from three lines because the empty middle line is skipped, not
        ' read as a point at the origin.
        OpenRun("", "@file=" & PntFil & vbLf & "GenPntImp")
        Assert.Equal(2, Ents(Of DBPoint)().Count)
    End Sub

    <Fact>
    Public Sub GenRotDwgTurnsModelSpaceAboutBasePoint()
        ' * From north to east is a quarter turn clockwise about 10,0
        Dim CmdOut As String = OpenRun("LINE handle=2A start=10,0,0 end=10,5,0",
                                       "GenRotDwg" & vbLf & "North" & vbLf & "Azimuth" & vbLf & "90" & vbLf & "10,0")
        ' The north-to-east answer comes out as a clockwise turn, printed as -90 degrees.
        Assert.Contains("DD:[-90.000000]", CmdOut)
        ' The line was due north from the base point 10,0; its (0,5) direction turned by -90
        ' degrees becomes (5,0), so the end lands at 15,0 while the start, being the base point,
        ' stays put.
        Dim LinObj As Line = Obj(Of Line)("2A")
        AssertPnt(10, 0, 0, LinObj.StartPoint)
        AssertPnt(15, 0, 0, LinObj.EndPoint)
    End Sub

    <Fact>
    Public Sub GenSclXyzScalesEachAxisAboutBasePoint()
        ' Base point 1,1,1, then factors 2, 3 and 0.5 for X, Y and Z. The end 3,2,4 is 2,1,3 from
        ' the base; times the factors that is 4,3,1.5, giving 5,4,2.5.
        OpenRun("LINE handle=2A start=1,1,1 end=3,2,4", "GenSclXyz" & vbLf & "ALL" & vbLf & vbLf & "1,1,1" & vbLf & "2" & vbLf & "3" & vbLf & "0.5")
        Dim LinObj As Line = Obj(Of Line)("2A")
        AssertPnt(1, 1, 1, LinObj.StartPoint)
        AssertPnt(5, 4, 2.5, LinObj.EndPoint)
        ' The second factor typed (3) is what ends up in the registry under VerDef; 1.0 is only
        ' the default when the value is missing.
        Assert.Equal(3.0, CDbl(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "GenSclXyz", "VerDef", 1.0)))
    End Sub

    <Fact>
    Public Sub GenSclUniScalesFeetToMeters()
        ' The two numbers answer the unit menu prompts. ALL and the empty lines select everything
        ' and accept the remaining prompts.
        Dim CmdOut As String = OpenRun("LINE handle=2A start=0,0,0 end=100,50,0", "GenSclUni" & vbLf & "2" & vbLf & "6" & vbLf & "ALL" & vbLf & vbLf & vbLf)
        Assert.Contains("21. US Survey Foot", CmdOut)
        Assert.Contains("Resulting Scale Factor: 0.3048", CmdOut)
        ' The end 100,50 times 0.3048 gives 30.48,15.24.
        AssertPnt(30.48, 15.24, 0, Obj(Of Line)("2A").EndPoint)
    End Sub

    <Fact>
    Public Sub GenVueFrmWorldResetsSnapAngleAndUcsToggleIsKept()
        ' SetUcs is forced False first so the Ucs toggle in the script has to flip it, and the
        ' assertion below proves the flip was written back to the registry.
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "GenFrmVue", "SetUcs", False)
        ' SNAPANG is first set to 0.5 so the World choice has a non-zero snap angle to reset; eXit
        ' ends the command.
        Dim CmdOut As String = OpenRun("LINE start=0,0,0 end=10,10,0", "SNAPANG" & vbLf & "0.5" & vbLf & "GenVueFrm" & vbLf & "World" & vbLf & "Ucs" & vbLf & "eXit")
        Assert.Equal(0.0, CDbl(Application.GetSystemVariable("SNAPANG")))
        Assert.Contains("Ucs:True", CmdOut)
        Assert.True(CBool(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "GenFrmVue", "SetUcs", False)))
        ' * In plan view the rebuilt UCS is right-handed: Z up, Y north
        Dim UcsMtx As Matrix3d = Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem
        ' Transforming the unit Z and Y axes by the UCS matrix shows where the rebuilt UCS points
        ' them.
        AssertPnt(0, 0, 1, Point3d.Origin + UcsMtx * Vector3d.ZAxis)
        AssertPnt(0, 1, 0, Point3d.Origin + UcsMtx * Vector3d.YAxis)
    End Sub

    <Fact>
    Public Sub TrmFxlCmdMakesLayersAndSymbolBlocks()
        ' The feature file holds one layer (TREES, colour FF0000, solid) and one symbol TREE with
        ' a full 360-degree arc, a quarter arc and a line.
        Dim FxlFil As String = TmpFil("features.fxl")
        File.WriteAllText(FxlFil, "<FeatureDefinition><LayerDefinitions><LayerDefinition><Name>TREES</Name><Color>FF0000</Color>" &
                          "<LineStyleName>Solid</LineStyleName></LayerDefinition></LayerDefinitions><SymbolDefinitions>" &
                          "<SymbolDefinition Name=""TREE""><Component><Arc><Location X=""0"" Y=""0""/><Radius>2</Radius>" &
                          "<StartAngle>0</StartAngle><DeltaAngle>360</DeltaAngle></Arc><Arc><Location X=""1"" Y=""1""/><Radius>1</Radius>" &
                          "<StartAngle>0</StartAngle><EndAngle>90</EndAngle></Arc><Line><Point X=""-2"" Y=""0""/><Point X=""2"" Y=""0""/></Line>" &
                          "</Component></SymbolDefinition></SymbolDefinitions></FeatureDefinition>")
        Dim CmdOut As String = OpenRun("", "@file=" & FxlFil & vbLf & "TrmFxlCmd")
        ' One layer and one symbol block were read; the file has no keys.
        Assert.Contains("DS> Imported 1 Layers, 1 Blocks, 0 Keys", CmdOut)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim LyrRec As LayerTableRecord = CType(CType(CurDbs.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)("TREES").GetObject(OpenMode.ForRead), LayerTableRecord)
            ' Hex FF0000 is RGB 255,0,0; both sides are compared as ARGB integers.
            Assert.Equal(System.Drawing.Color.FromArgb(255, 0, 0).ToArgb, LyrRec.Color.ColorValue.ToArgb)
            Dim BlkRec As BlockTableRecord = CType(CType(CurDbs.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)("TREE").GetObject(OpenMode.ForRead), BlockTableRecord)
            Dim EntLst As List(Of Entity) = (From EntId As ObjectId In BlkRec Select CType(EntId.GetObject(OpenMode.ForRead), Entity)).ToList
            ' Block entities come back in definition order; the arc with a 360-degree delta is
            ' stored as a circle of radius 2.
            Assert.Equal(2.0, CType(EntLst(0), Circle).Radius)
            Dim ArcObj As Arc = CType(EntLst(1), Arc)
            ' Centre 1,1 with radius 1 from 0 to 90 degrees starts at 2,1 and ends at 1,2.
            AssertPnt(2, 1, 0, ArcObj.StartPoint)
            AssertPnt(1, 2, 0, ArcObj.EndPoint)
            AssertPnt(2, 0, 0, CType(EntLst(2), Line).EndPoint)
        End Using
    End Sub

    <Fact>
    Public Sub MapFilExtDrawsBoxAndLabelOfGridFile()
        Dim GrdFil As String = TmpFil("tile.asc")
        ' An ASCII grid: 3 columns and 2 rows of 10-unit cells from the lower-left corner 100,200,
        ' so it covers 30 by 20 and holds 6 values.
        File.WriteAllText(GrdFil, "ncols 3" & vbLf & "nrows 2" & vbLf & "xllcorner 100" & vbLf & "yllcorner 200" & vbLf & "cellsize 10" & vbLf & "1 2 3" & vbLf & "4 5 6" & vbLf)
        OpenRun("", "@file=" & GrdFil & vbLf & "MapFilExt")
        ' Single also asserts that exactly one polyline, the box, was drawn.
        Dim BoxPly As Polyline = Ents(Of Polyline)().Single
        Assert.True(BoxPly.Closed)
        ' The corners 100,200 to 130,220 follow from 100 + 3x10 and 200 + 2x10, listed from the
        ' lower-left corner upward.
        Assert.Equal({"100,200", "100,220", "130,220", "130,200"}, Enumerable.Range(0, 4).Select(Function(I) BoxPly.GetPoint2dAt(I).X & "," & BoxPly.GetPoint2dAt(I).Y))
        ' The label may be written as MText or single-line text; joining both kinds lets the
        ' checks pass either way.
        Dim LblTxt As String = String.Join("|", Ents(Of MText)().Select(Function(M) M.Contents) .Concat(Ents(Of DBText)().Select(Function(T) T.TextString)))
        Assert.Contains("tile", LblTxt)
        Assert.Contains("(30.00w 20.00h)", LblTxt)
        Assert.Contains("(6) Items", LblTxt)
    End Sub

    <Fact>
    Public Sub MapFilHtmWritesCanvasPathScaledToExtents()
        ' * The page is opened with the system's opener: a do-nothing xdg-open stands in for it
        Dim BinFol As String = Path.Combine(TstFol, "bin")
        ' The script answers the opener call with exit 0, so the test does not depend on a real
        ' browser.
        Directory.CreateDirectory(BinFol)
        File.WriteAllText(Path.Combine(BinFol, "xdg-open"), "#!/bin/sh" & vbLf & "exit 0" & vbLf)
        ' The script must be executable before the process search on PATH will run it.
        Process.Start("chmod", "+x " & Path.Combine(BinFol, "xdg-open")).WaitForExit()
        ' Prepended only when not already first, so repeated runs in one process do not keep
        ' growing PATH; the colon separator is the Unix form.
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(BinFol) Then Environment.SetEnvironmentVariable("PATH", BinFol & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim HtmFil As String = TmpFil("canvas.htm")
        ' ALL and the empty line select the polyline; the page is written to the path given by
        ' @file.
        OpenRun("LWPOLYLINE v=0,0 v=17.5,2.5 v=200,100", "@file=" & HtmFil & vbLf & "MapFilHtm" & vbLf & "ALL" & vbLf & vbLf)
        Dim HtmTxt As String = File.ReadAllText(HtmFil)
        ' * 200 x 100 extents: height ratio 0.5, offset 2.5; (17.5,2.5) sits at 20/200 and 100/100 of them, times 0.95
        Assert.Contains("hgt = wid * 0.5 * 0.97;", HtmTxt)
        Assert.Contains("ctx.lineTo(wid * 0.0950,hgt * 0.9500);", HtmTxt)
        ' * An open polyline whose last vertex carries a bulge (no segment follows it) is written too
        Dim BlgFil As String = TmpFil("bulge.htm")
        OpenRun("LWPOLYLINE v=0,0 v=10,0 v=10,10,0.5", "@file=" & BlgFil & vbLf & "MapFilHtm" & vbLf & "ALL" & vbLf & vbLf)
        ' Only the existence of the file is checked: the command must get through a bulge with no
        ' following segment.
        Assert.True(File.Exists(BlgFil))
    End Sub

    <Fact>
    Public Sub GenSymManListsSymbolDrawingsOfChosenFolder()
        Dim SymFol As String = Path.Combine(TstFol, "symbols")
        ' Two symbol drawings in a TREES subfolder, written in the host's text drawing format.
        Directory.CreateDirectory(Path.Combine(SymFol, "TREES"))
        File.WriteAllText(Path.Combine(SymFol, "TREES", "oak.dwg"), "CIRCLE center=0,0,0 radius=1" & vbLf)
        File.WriteAllText(Path.Combine(SymFol, "TREES", "pine.dwg"), "CIRCLE center=0,0,0 radius=2" & vbLf)
        ' * The sample library can't be downloaded here: the failure is told on the command line
        Dim CmdOut As String = OpenRun("", "GenSymMan" & vbLf & "@file=" & SymFol & vbLf & "@FolSel" & vbLf & "@WebLod" & vbLf & "@OK")
        ' The message must be followed by some text, the reason the download failed.
        Assert.Matches("DS> Downloading Library \.\.\. .+", CmdOut)
        ' The palette is looked up among open forms by name; hiding it in Finally keeps it from
        ' lingering into later tests.
        Dim PalFrm As Windows.Forms.Form = Windows.Forms.Application.OpenForms("GenSymMan")
        Try
            Dim FilGrd As Windows.Forms.DataGridView = CType(PalFrm.Controls.Find("FilGrd", True).Single, Windows.Forms.DataGridView)
            ' Cell 1 holds the file name without extension; sorted because the grid's order is not
            ' part of the check.
            Assert.Equal({"oak", "pine"}, FilGrd.Rows.Cast(Of Windows.Forms.DataGridViewRow).Select(Function(R) CStr(R.Cells(1).Value)).OrderBy(Function(N) N))
            ' The stored folder may carry a trailing separator of either kind, so both are trimmed
            ' before comparing.
            Assert.Equal(SymFol, MapDefault.GenSymFol.TrimEnd("\"c, "/"c))
        Finally
            PalFrm.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub MapFilGdbGathersSelectionByLayerAndShape()
        ' * The Esri FileGDB exporter is not here: the data set the dialog hands to it is checked
        Dim TmpXml As String = Path.Combine(Path.GetTempPath, "tempfile.xml")
        ' Deleting the old export first means a file left by an earlier run cannot make this test
        ' pass.
        If File.Exists(TmpXml) Then File.Delete(TmpXml)
        OpenRun("CIRCLE layer=Trees center=5,6,0 radius=1.5" & vbLf & "LWPOLYLINE layer=Lots v=0,0 v=10,0 v=10,8",
                "MapFilGdb" & vbLf & "@TabCon=Export" & vbLf & "@ExpSel" & vbLf & "ALL" & vbLf & vbLf & "@FilFol=" & TstFol & vbLf & "@Accept")
        ' The schema is read first so the columns get their types before the data is loaded.
        Dim AppSet As New DataSet
        AppSet.ReadXmlSchema(Path.ChangeExtension(TmpXml, ".xsd"))
        AppSet.ReadXml(TmpXml)
        ' One row per output table keyed by TblNam; ToDictionary would throw on a repeated name,
        ' so this also checks the names are distinct.
        Dim PrjRow As Dictionary(Of String, DataRow) = AppSet.Tables("_ALLPRJ_").Rows.Cast(Of DataRow).ToDictionary(Function(R) CStr(R("TblNam")))
        ' Table names are the layer in upper case plus a shape suffix, CI for the circle and PL
        ' for the polyline.
        Assert.Equal({"LOTS_PL", "TREES_CI"}, PrjRow.Keys.OrderBy(Function(K) K))
        ' The circle goes out as a point shape, its radius kept in a separate column.
        Assert.Equal("Point", PrjRow("TREES_CI")("ShpTyp"))
        Assert.Equal("Polyline", PrjRow("LOTS_PL")("ShpTyp"))
        Dim TreRow As DataRow = AppSet.Tables("TREES_CI").Rows(0)
        Assert.Equal(1.5, CDbl(TreRow("CirRadVal")))
        ' Every coordinate sits in the shared _ALLPTS_ table; a feature row refers to its first
        ' one by _CRDBEG_, matched against column I. The circle's one coordinate is its centre
        ' 5,6.
        Assert.Equal("5,6", AppSet.Tables("_ALLPTS_").Rows.Cast(Of DataRow).Where(Function(R) CInt(R("I")) = CInt(TreRow("_CRDBEG_"))).Select(Function(R) CStr(R("X")) & "," & CStr(R("Y"))).Single)
        Dim LotRow As DataRow = AppSet.Tables("LOTS_PL").Rows(0)
        ' _CRDBEG_ and _CRDEND_ bound the polyline's run of coordinates inclusively, giving its
        ' three vertices in order.
        Dim CrdLst As List(Of String) = AppSet.Tables("_ALLPTS_").Rows.Cast(Of DataRow).Where(Function(R) CInt(R("I")) >= CInt(LotRow("_CRDBEG_")) AndAlso CInt(R("I")) <= CInt(LotRow("_CRDEND_"))).Select(Function(R) CStr(R("X")) & "," & CStr(R("Y"))).ToList
        Assert.Equal({"0,0", "10,0", "10,8"}, CrdLst)
    End Sub

End Class
