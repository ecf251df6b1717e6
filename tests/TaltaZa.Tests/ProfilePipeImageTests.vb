Imports System.Drawing
Imports System.Windows.Forms
Imports Bricscad.ApplicationServices
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa
Imports WebServices

''' <summary>
''' Profiles (PRO), pipe networks (PIP), images (IMG) and the coordinate leader (LAB) of
''' AppCommand through their command names: profile graphs from a polyline, crossing objects
''' and a surface, grade labels and the profile export; networks converted from lines and blocks,
''' their pipes connected, listed and drawn in 3D, structures renamed; the thumbnail palette and
''' the WMS image.
''' </summary>
Public Class ProfilePipeImageTests

    ''' <summary>
    ''' A planar surface GROUND (z = 100 + x/10 + y/10 over 0..100), a path along y = 50, a 3D
    ''' polyline, contours at 102, 106 and 108 across the path and a profile line.
    ''' </summary>
    Private Const ProDwg As String =
        "BLOCK handle=80 name=GROUND comments=""TaltaZa Surface Geometry Block""" & vbLf &
        "3DFACE owner=80 v=0,0,100 v=100,0,110 v=100,100,120 v=100,100,120" & vbLf &
        "3DFACE owner=80 v=0,0,100 v=100,100,120 v=0,100,110 v=0,100,110" & vbLf &
        "LINE handle=2A start=0,50,0 end=100,50,0" & vbLf &
        "POLYLINE3D handle=2B v=0,0,100 v=30,40,104 v=60,80,110" & vbLf &
        "LWPOLYLINE handle=2C elevation=102 v=20,0 v=20,100" & vbLf &
        "LWPOLYLINE handle=2D elevation=106 v=50,0 v=50,100" & vbLf &
        "LWPOLYLINE handle=2E elevation=108 v=80,0 v=80,100" & vbLf &
        "LWPOLYLINE handle=2F v=0,100 v=50,102 v=100,101"

    ''' <summary>Two manholes, a line between them, a polyline on from the second, and a line apart.</summary>
    Private Const PipDwg As String =
        "BLOCK handle=70 name=MH" & vbLf &
        "CIRCLE owner=70 center=0,0 radius=1" & vbLf &
        "INSERT handle=2A block=MH position=0,0,100" & vbLf &
        "INSERT handle=2B block=MH position=100,0,99" & vbLf &
        "LINE handle=2C start=0.2,0,95 end=100,0,94" & vbLf &
        "LWPOLYLINE handle=2D elevation=93 v=100,0 v=100,80 v=150,80" & vbLf &
        "LINE handle=2E start=300,0,90 end=400,0,89"

    ''' <summary>The vertices (X,Y) of the profile line in the graph block the last insert shows.</summary>
    Private Shared Function GraphLine() As String()
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
            Dim GrfRef As BlockReference = ModSpc.Cast(Of ObjectId).Select(Function(EntOid) ActTrn.GetObject(EntOid, OpenMode.ForRead)).OfType(Of BlockReference).Last
            Dim GrfBtr As BlockTableRecord = ActTrn.GetObject(GrfRef.BlockTableRecord, OpenMode.ForRead)
            Dim ProPln As Polyline = GrfBtr.Cast(Of ObjectId).Select(Function(EntOid) ActTrn.GetObject(EntOid, OpenMode.ForRead)).OfType(Of Polyline).Single
            Return Enumerable.Range(0, ProPln.NumberOfVertices).Select(Function(VtxIdx) ProPln.GetPoint2dAt(VtxIdx).X.ToString("0.##") & "," & ProPln.GetPoint2dAt(VtxIdx).Y.ToString("0.##")).ToArray
        End Using
    End Function

    ''' <summary>Converts the pipe drawing's lines and blocks into the network Storm, then runs the lines.</summary>
    Private Shared Function NetRun(Lines As String) As String
        Return SpineRun.OpenRun(PipDwg, "PipNetCnv" & vbLf & "@NetNam=Storm" & vbLf & "@PipSiz=0.3" & vbLf & "@StrDia=1" & vbLf & "@CnvSel" & vbLf &
                                "#2A #2B #2C #2D #2E" & vbLf & vbLf & Lines)
    End Function

    ''' <summary>The handle of the dumped object whose line holds a text, e.g. its name field.</summary>
    Private Shared Function HandleOf(DmpTxt As String) As String
        Dim DmpLin As String = HostRun.Run("DUMP").Split(CChar(vbLf)).First(Function(CurLin) CurLin.Contains(DmpTxt))
        Return System.Text.RegularExpressions.Regex.Match(DmpLin, "handle=([0-9A-F]+)").Groups(1).Value
    End Function

#Region "Profiles"

    <Fact>
    Public Sub ProfileFromPolylineRunsAlongItsPlanLength()
        Dim RunOut As String = SpineRun.OpenRun(ProDwg, "ProFrmPln" & vbLf & "@PthSel" & vbLf & "#2B" & vbLf & "0,-200")
        Assert.Contains("DS> Profile Drawn: 3 Points, Length 100.000", RunOut)
        ' * Graph coordinates from the grid's lower left corner (0, 100)
        Assert.Equal({"0,0", "50,4", "100,10"}, GraphLine())
    End Sub

    <Fact>
    Public Sub ProfileFromCrossingObjectsTakesTheirElevations()
        Dim RunOut As String = SpineRun.OpenRun(ProDwg, "ProIntObj" & vbLf & "@PthSel" & vbLf & "#2A" & vbLf & "#2E #2C #2D" & vbLf & vbLf & "0,-200")
        Assert.Contains("DS> Profile Drawn: 3 Crossings", RunOut)
        ' * Graph coordinates from the grid's lower left corner (20, 100)
        Assert.Equal({"0,2", "30,6", "60,8"}, GraphLine())
    End Sub

    <Fact>
    Public Sub ProfileSampledFromTheSurfaceAtTheInterval()
        Dim RunOut As String = SpineRun.OpenRun(ProDwg, "ProSmpSur" & vbLf & "@SurCmb=GROUND" & vbLf & "@SmpInt=25" & vbLf & "@PthSel" & vbLf & "#2A" & vbLf & "0,-200")
        Assert.Contains("DS> Profile Drawn: 5 Samples", RunOut)
        Assert.Equal({"0,5", "25,7.5", "50,10", "75,12.5", "100,15"}, GraphLine())
        ' * A path off the surface gives no profile
        Assert.Contains("DS> Path Lies Off The Surface !!!", HostRun.Run("ProSmpSur" & vbLf & "@PthSel" & vbLf & "#2F" & vbLf & "@ProCls"))
    End Sub

    <Fact>
    Public Sub GradeLabelsOnEachProfileSegment()
        Dim RunOut As String = SpineRun.OpenRun(ProDwg, "ProLabSlp" & vbLf & "#2F" & vbLf & vbLf)
        Assert.Contains("DS> Grade Labels Added: 2", RunOut)
        Dim LabLst As String() = HostRun.Run("DUMP").Split(CChar(vbLf)).Where(Function(DmpLin) DmpLin.StartsWith("MTEXT")).ToArray
        Assert.Contains("location=25,101,0", LabLst(0)) : Assert.EndsWith("contents=4.00%", LabLst(0).TrimEnd)
        Assert.EndsWith("contents=-2.00%", LabLst(1).TrimEnd)
    End Sub

    <Fact>
    Public Sub ExportWritesTheProfileStationsAndElevations()
        Dim CsvFil As String = Path.Combine(Path.GetTempPath, "profile_export.csv")
        File.Delete(CsvFil)
        RegPutValue("TaltaZa", "ProExpFil", "FilTyp", "Csv")
        SpineRun.OpenRun(ProDwg, "ProExpFil" & vbLf & "Proceed" & vbLf & "#2F" & vbLf & vbLf & "@file=" & CsvFil)
        Assert.Equal({"Station,Elevation", "0,100", "50,102", "100,101"}, File.ReadAllLines(CsvFil))
    End Sub

#End Region

#Region "Pipes"

    <Fact>
    Public Sub NetworkConvertedFromLinesAndBlocks()
        Dim RunOut As String = NetRun("")
        ' * Blocks and line ends make six structures; the polyline gives a pipe per segment
        Assert.Contains("DS> Network Storm: (6) Structures, (4) Pipes Converted.", RunOut)
        Dim DmpTxt As String = HostRun.Run("DUMP")
        Assert.Contains("x1000=NAME¦P1 x1000=DESC¦ x1000=BEGELV¦95 x1000=ENDELV¦94", DmpTxt)
        ' * A structure's sump is the lowest invert of its pipes
        Assert.Contains("position=100,0,0 x1001=DSMW_UPDATE x1000=PS2 x1001=DSMW_XDATA x1000=NAME¦S2 x1000=DESC¦ x1000=INVINN¦93 x1000=INVOUT¦93 x1000=STRMAT¦ x1000=STRTHK¦0 x1000=RIMELV¦99 x1000=SMPELV¦93", DmpTxt)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Assert.Equal({"DSPN_Storm"}, ComPipes.NetworkDictionary.Keys.ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub SegmentPropertiesListEndsLengthAndSlope()
        ' * The network as a saved and reopened drawing keeps it
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "pipe_saved.dwg")
        Assert.DoesNotContain("Error", NetRun("SAVEAS " & DwgFil & vbLf & "OPEN " & DwgFil))
        Dim RunOut As String = HostRun.Run("PipSegPrp" & vbLf & "#" & HandleOf("NAME¦P1"))
        Assert.Contains("DS> From: S1  To: S2", RunOut)
        Assert.Contains("DS> Length: 100.000  Size: 0.300  Type: Cylinder", RunOut)
        Assert.Contains("DS> Inverts: 95.000 / 94.000  Slope: 1.00%", RunOut)
    End Sub

    <Fact>
    Public Sub StructureRenamedUnlessTheNameIsTaken()
        NetRun("")
        Dim OneHnd As String = HandleOf("NAME¦S1"), TwoHnd As String = HandleOf("NAME¦S2")
        Dim RunOut As String = HostRun.Run("PipStrRen" & vbLf & "#" & OneHnd & vbLf & "MH-1" & vbLf & "PipStrRen" & vbLf & "#" & TwoHnd & vbLf & "MH-1")
        Assert.Contains("DS> Structure S1 Renamed MH-1", RunOut)
        Assert.Contains("DS> Structure Name In Use: MH-1", RunOut)
        ' * The pipe reads the new name at its end
        Assert.Contains("DS> From: MH-1  To: S2", HostRun.Run("PipSegPrp" & vbLf & "#" & HandleOf("NAME¦P1")))
    End Sub

    <Fact>
    Public Sub ConnectMovesTheNearerPipeEndOntoTheStructure()
        NetRun("")
        Dim PipHnd As String = HandleOf("NAME¦P3")
        Assert.Contains("DS> Pipe P3 Ends At Structure S5", HostRun.Run("PipConFea" & vbLf & "#" & PipHnd & vbLf & "#" & HandleOf("NAME¦S5")))
        Dim RunOut As String = HostRun.Run("PipSegPrp" & vbLf & "#" & PipHnd)
        Assert.Contains("DS> From: S3  To: S5", RunOut)
        Assert.Contains("DS> Length: 215.407", RunOut)
    End Sub

    <Fact>
    Public Sub SolidsDrawnForEveryPipeAndStructureOnce()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "pipe_solids.dwg")
        Assert.DoesNotContain("Error", NetRun("PipDrwSol" & vbLf & "ALL" & vbLf & vbLf & "SAVEAS " & DwgFil & vbLf & "OPEN " & DwgFil))
        Dim RunOut As String = HostRun.Run("PipDrwSol" & vbLf & "ALL" & vbLf & vbLf)
        Assert.Contains("DS> Solids Drawn: (4) Pipes, (6) Structures", RunOut)
        ' * A second run, in the saved and reopened drawing, replaces the solids of the first
        Assert.Equal(10, HostRun.Run("DUMP").Split(CChar(vbLf)).Count(Function(DmpLin) DmpLin.StartsWith("3DSOLID")))
    End Sub

#End Region

#Region "Images and labels"

    <Fact>
    Public Sub ThumbnailPaletteShowsTheLinkedImages()
        For Each ImgNam As String In {"thumb_a.png", "thumb_b.png"}
            Using ImgBmp As New Bitmap(40, 30) : ImgBmp.Save(Path.Combine(Path.GetTempPath, ImgNam)) : End Using
        Next
        Dim RunOut As String = SpineRun.OpenRun("POINT handle=2A position=0,0 hyperlink=thumb_a.png||" & vbLf &
                                                "POINT handle=2B position=10,0 hyperlink=" & Path.Combine(Path.GetTempPath, "thumb_b.png") & "||" & vbLf &
                                                "POINT handle=2C position=20,0 hyperlink=thumb_missing.png||",
                                                "ImgThmRev" & vbLf & "@ThmRef" & vbLf & "@ThmLst=thumb_b.png")
        Dim PalFrm As Form = System.Windows.Forms.Application.OpenForms.OfType(Of Form).First(Function(CurFrm) CurFrm.Controls.OfType(Of ImgThumbReview).Any)
        PalFrm.Hide()
        ' * A relative link is found beside the drawing; a missing file is left out
        Assert.Contains("DS> Linked Images: 2", RunOut)
        Assert.Contains("DS> Image: " & Path.Combine(Path.GetTempPath, "thumb_b.png"), RunOut)
    End Sub

    <Fact>
    Public Sub WmsImageRequestedForTheViewAndInserted()
        Using WebSrv As StubServer = StubServer.Start()
            RegPutValue("TaltaZa", "ImgWmsGet", "SrvUrl", "")
            Dim RunOut As String = SpineRun.OpenRun("HEADER CGEOCS=TX83-CF" & vbLf & "LINE handle=2A start=0,0 end=1000,500",
                                                    "ZOOM" & vbLf & "W" & vbLf & "0,0" & vbLf & "200,160" & vbLf & "ImgWmsGet" & vbLf & "@LayNam=roads" & vbLf & "@ImgWid=400" & vbLf & "@WmsGet" & vbLf &
                                                    "@SrvUrl=" & WebSrv.BaseUrl & "wms" & vbLf & "@WmsGet")
            Assert.Contains("DS> Server, Layers And Image Width Needed !!!", RunOut)
            Dim ImgFil As String = System.Text.RegularExpressions.Regex.Match(RunOut, "DS> WMS Image Inserted \[(.+)\] 400 x 320").Groups(1).Value
            Assert.True(File.Exists(ImgFil), RunOut)
            Assert.True(File.Exists(Path.ChangeExtension(ImgFil, ".pgw")))
            Using ImgBmp As New Bitmap(ImgFil) : Assert.Equal(400, ImgBmp.Width) : End Using
            Assert.Contains("IMAGE", HostRun.Run("DUMP"))
        End Using
    End Sub

    <Fact>
    Public Sub CoordinateLeaderTextSitsBesideItsEnd()
        MapDefault.LblLeaCrd = "N [NC,2]\PE [EC,2]"
        SpineRun.OpenRun("", "LabCrdLea" & vbLf & "5,5" & vbLf & "15,8")
        Dim TxtLin As String = HostRun.Run("DUMP").Split(CChar(vbLf)).Single(Function(DmpLin) DmpLin.StartsWith("MTEXT"))
        ' * Half a text height east of the end, the leader running east
        Assert.Matches("location=1[56]\.\d+,8,0 ", TxtLin)
        Assert.Contains("contents=""N 5.00\\PE 5.00""", TxtLin)
    End Sub

#End Region

End Class
