Imports Bricscad.ApplicationServices
Imports Bricscad.StandIn
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

' The start-up spine: the start and its evaluation check, the first AppCommand jobs (PickTest,
' FigRemStp, TestGM, UpdSelLnk), ObjectUpdate's update types and the dynamic update the start-up
' events drive (command end, TEXTSIZE).

Public Module SpineRun

    Private IsLod As Boolean

    ''' <summary>Loads TaltaZa.dll once, behind its start-up check.</summary>
    Public Sub LoadTaltaZa()
        If IsLod Then Exit Sub
        ' * xunit loads a shadow copy of TaltaZa.dll: the menu that ships beside it goes beside the DLL as loaded, as installed
        Dim DllFol As String = Path.GetDirectoryName(GetType(AppStartup).Assembly.Location)
        If DllFol <> Path.GetDirectoryName(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaltaZa.dll")) Then
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaltaZa.cui"), Path.Combine(DllFol, "TaltaZa.cui"), True)
        End If
        Dim LodOut As String = ""
        Assert.True(HostRun.Load(GetType(AppStartup).Assembly.Location, True, LodOut))
        Assert.Contains("DS> AlreMex TaltaZa", LodOut)
        IsLod = True
    End Sub

    ''' <summary>Opens a drawing made of the given object lines and runs script lines on it.</summary>
    Public Function OpenRun(DwgTxt As String, Lines As String) As String
        LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "spine_test.dwg")
        File.WriteAllText(DwgFil, "APPID name=DSMW_UPDATE" & vbLf & "APPID name=DSMW_XDATA" & vbLf & DwgTxt & vbLf)
        HostRun.Run("OPEN " & DwgFil)
        Return HostRun.Run(Lines)
    End Function

    ''' <summary>Opens an object of the active drawing by hex handle, for reading.</summary>
    Public Function Obj(Of T As DBObject)(HndStr As String) As T
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Return CType(CurDbs.GetObjectId(False, New Handle(System.Convert.ToInt64(HndStr, 16)), 0).GetObject(OpenMode.ForRead), T)
        End Using
    End Function

End Module

Public Class SpineTests

    ''' <summary>Two point symbols (POINT tags 101, 102) joined by a PLG line, each point linked back to the line.</summary>
    Private Const PntDwg As String =
        "BLOCK handle=50 name=PNT" & vbLf & "CIRCLE owner=50 center=0,0,0 radius=0.5" & vbLf &
        "ATTDEF owner=50 tag=POINT prompt=Point text=1 position=0.5,0.5,0 height=1" & vbLf &
        "INSERT handle=2A block=PNT position=5,5,0 x1001=DSCS_LNKGEOUPD x1005=2C" & vbLf &
        "ATTRIB owner=2A tag=POINT text=101 position=5.5,5.5,0 height=1" & vbLf &
        "INSERT handle=2B block=PNT position=15,8,0 x1001=DSCS_LNKGEOUPD x1005=2C" & vbLf &
        "ATTRIB owner=2B tag=POINT text=102 position=15.5,8.5,0 height=1" & vbLf &
        "LINE handle=2C start=0,0,0 end=1,1,0 x1001=DSMW_UPDATE x1000=PLG x1005=2A x1005=2B"

    <Fact>
    Public Sub NormalStartPrintsLoadMessageThenRefusesAndDropsCommands()
        ' * A normal start, as Bricscad.exe runs it: its own process, so this session keeps its load
        Dim HstExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Bricscad.exe")
        Dim TzaDll As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TaltaZa.dll")
        Dim PrcInf As New ProcessStartInfo(If(Type.GetType("Mono.Runtime") Is Nothing, HstExe, "mono"),
                                           If(Type.GetType("Mono.Runtime") Is Nothing, "", """" & HstExe & """ ") & """" & TzaDll & """")
        PrcInf.UseShellExecute = False : PrcInf.RedirectStandardInput = True : PrcInf.RedirectStandardOutput = True
        ' * A registry of its own, where the start registers the plug-in for autoloading
        Dim HomDir As String = Path.Combine(Path.GetTempPath, "NormalStartHome")
        If Directory.Exists(HomDir) Then Directory.Delete(HomDir, True)
        PrcInf.EnvironmentVariables("HOME") = HomDir
        Using HstPrc As Process = Process.Start(PrcInf)
            HstPrc.StandardInput.Write("PickTest" & vbLf & "QUIT" & vbLf)
            HstPrc.StandardInput.Close()
            Dim HstOut As String = HstPrc.StandardOutput.ReadToEnd
            HstPrc.WaitForExit()
            Assert.Matches("DS> AlreMex TaltaZa [0-9.]+ \((32|64)bit\) Loaded\.", HstOut)
            Assert.Contains("loading of TaltaZa.dll was aborted", HstOut)
            Assert.Contains("Unknown command ""PICKTEST""", HstOut)
        End Using
        ' * The plug-in is registered under its own name and folder, not the host program's
        Dim RegFil As String = Directory.GetFiles(HomDir, "values.xml", SearchOption.AllDirectories).Single(Function(CurFil) CurFil.Contains(Path.Combine("applications", "taltaza")))
        Assert.Contains(Path.GetDirectoryName(TzaDll) & "\TaltaZa.dll", File.ReadAllText(RegFil))
    End Sub

    <Fact>
    Public Sub VersionValidAgainstHostVersion()
        LoadTaltaZa()
        Dim HstVer As Version = Application.Version
        Assert.Equal(CSng(HstVer.Major + HstVer.Minor / 10), SupExtEditor.VersionNum(SupExtEditor.ActEdt))
        Assert.Equal(SupExtEditor.VersionNum(SupExtEditor.ActEdt) <= 24.99, AppSupport.VersionValid())
    End Sub

    <Fact>
    Public Sub PickTestListsExtendedAndTableProperties()
        Dim CmdOut As String = OpenRun("LINE handle=2D layer=0 start=0,0,0 end=10,0,0 x1001=DSMW_XDATA x1000=""NAME¦Fence""",
                                       "PickTest" & vbLf & "#2D")
        Assert.Contains("""AcDbLine"",""LINE""", CmdOut)
        Assert.Contains("Length = 10.0000", CmdOut)
        Assert.Contains("XD¦DSMW_XDATA.NAME = Fence", CmdOut)
    End Sub

    <Fact>
    Public Sub FigRemStpRemovesStepsAndKeepsBothEnds()
        OpenRun("LWPOLYLINE handle=30 v=0,0 v=10,5 v=10,5.5 v=10.5,5.5 v=10.5,6 v=11,6 v=20,10", "FigRemStp" & vbLf & "ALL" & vbLf & vbLf)
        Dim FigPln As Polyline = Obj(Of Polyline)("30")
        Dim VtxLst As New List(Of String)
        For VtxIdx As Integer = 0 To FigPln.NumberOfVertices - 1
            VtxLst.Add(FigPln.GetPoint2dAt(VtxIdx).X & "/" & FigPln.GetPoint2dAt(VtxIdx).Y)
        Next
        Assert.Equal("0/0 10/5 10/5.25 10.75/6 11/6 20/10", String.Join(" ", VtxLst))
    End Sub

    <Fact>
    Public Sub TestGMImportsIfcLoopsPolylinesAndFaces()
        Dim IfcFil As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "spine.ifc"))
        OpenRun("", "@file=" & IfcFil & vbLf & "TestGM" & vbLf & "2")
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim TypLst As New List(Of String)
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead)
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                TypLst.Add(CurEnt.GetType.Name & If(CurEnt.ColorIndex = 256, "", "*"))
            Next
        End Using
        ' * The loop under an outer bound becomes a face; the colour record reaches the polylines after it
        Assert.Equal("Face Polyline3d* Polyline* Face", String.Join(" ", TypLst))
        ' * A face set after a polyline: its three triangles are drawn beside the polyline (#3), not keyed by its id
        OpenRun("", "@file=" & Path.Combine(Path.GetDirectoryName(IfcFil), "spine_faceset.ifc") & vbLf & "TestGM" & vbLf & "2")
        CurDbs = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Assert.Equal("Polyline Face Face Face", String.Join(" ", SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(EntOid) EntOid.GetObject(OpenMode.ForRead).GetType.Name)))
        End Using
    End Sub

    <Fact>
    Public Sub UpdSelLnkUpdatesLinkedObjectsOrSaysNoneFound()
        Assert.Contains("DS> No Updateable Objects Found !!!", OpenRun("LINE handle=2D start=0,0,0 end=1,0,0", "UpdSelLnk"))
        Dim CmdOut As String = OpenRun(PntDwg & vbLf &
            "LINE handle=2D start=0,0,0 end=12.3456,0,0 x1001=DSMW_XDATA x1000=""NAME¦Fence"" x1000=""LENGTH¦12.3456""" & vbLf &
            "MTEXT handle=2E location=0,-5,0 height=2.5 contents=old x1001=DSMW_UPDATE x1000=XDL x1005=2D x1000=""XD¦DSMW_XDATA"" x1000=""[NAME] is [LENGTH,2] long""",
            "UpdSelLnk")
        Assert.Contains("DS> Updating (2) Objects ... Done.", CmdOut)
        ' * PLG: the line runs between its two point symbols; XDL: the template filled from the linked fields
        Assert.Equal(New Point3d(15, 8, 0), Obj(Of Line)("2C").EndPoint)
        Assert.Equal("Fence is 12.35 long", Obj(Of MText)("2E").Contents)
    End Sub

    <Fact>
    Public Sub CommandEndUpdatesObjectsLinkedToWhatItModified()
        AppSupport.AppDynUpd = True
        Try
            OpenRun(PntDwg, "MOVE" & vbLf & "#2B" & vbLf & vbLf & "0,0" & vbLf & "5,2")
            ' * The moved symbol took the line's end with it; the other end stays on its symbol
            Assert.Equal(New Point3d(20, 10, 0), Obj(Of Line)("2C").EndPoint)
            Assert.Equal(New Point3d(5, 5, 0), Obj(Of Line)("2C").StartPoint)
        Finally
            AppSupport.AppDynUpd = False
        End Try
    End Sub

    <Fact>
    Public Sub TextSizeRescalesPointSymbolsAndLinkedLabels()
        AppSupport.AppDynUpd = True
        MapDefault.Current.PntSizUpd = True
        MapDefault.Current.LblSizUpd = True
        Try
            OpenRun(PntDwg & vbLf & "MTEXT handle=2E location=0,-5,0 height=2.5 contents=label x1001=DSMW_UPDATE x1000=CLM", "TEXTSIZE" & vbLf & "5")
            Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
            Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
                Dim PntRef As BlockReference = Obj(Of BlockReference)("2A")
                Assert.Equal(5.0, PntRef.ScaleFactors.X)
                ' * The attribute keeps its place relative to the symbol, scaled about the insertion point
                Dim PntAtr As AttributeReference = PntRef.AttributeCollection(0).GetObject(OpenMode.ForRead)
                Assert.Equal(New Point3d(7.5, 7.5, 0), PntAtr.Position)
            End Using
            Assert.Equal(5.0, Obj(Of MText)("2E").TextHeight)
        Finally
            AppSupport.AppDynUpd = False
            MapDefault.Current.PntSizUpd = False
            MapDefault.Current.LblSizUpd = False
        End Try
    End Sub

    <Fact>
    Public Sub UpdateTypesFollowTheirSources()
        ' * SO1: station and offset of a symbol on an alignment (offset positive to the right);
        ' * PLG arc: through its three point symbols; FL1: forwards to the object it names
        Dim CmdOut As String = OpenRun(
            "BLOCK handle=51 name=SO" & vbLf &
            "ATTDEF owner=51 tag=STATION prompt=S text=? position=0,0,0 height=1" & vbLf &
            "ATTDEF owner=51 tag=OFFSET prompt=O text=? position=0,-1,0 height=1" & vbLf &
            "LINE handle=40 start=0,0,0 end=100,0,0" & vbLf &
            "INSERT handle=41 block=SO position=30,-4,0 x1001=DSMW_UPDATE x1000=SO1 x1000=40" & vbLf &
            "ATTRIB owner=41 tag=STATION text=? position=30,-4,0 height=1" & vbLf &
            "ATTRIB owner=41 tag=OFFSET text=? position=30,-5,0 height=1" & vbLf &
            "BLOCK handle=52 name=PNT" & vbLf &
            "INSERT handle=42 block=PNT position=10,0,0" & vbLf &
            "INSERT handle=43 block=PNT position=0,10,0" & vbLf &
            "INSERT handle=44 block=PNT position=-10,0,0" & vbLf &
            "ARC handle=45 center=0,-50,0 radius=1 startangle=0 endangle=1 x1001=DSMW_UPDATE x1000=PLG x1000=- x1005=42 x1005=43 x1005=44" & vbLf &
            "POINT handle=46 position=0,0,0 x1001=DSMW_UPDATE x1000=FL1 x1000=45",
            "UpdSelLnk")
        Assert.Contains("Updating (3) Objects ... Done.", CmdOut)
        Dim AttDic As Dictionary(Of String, String)
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            AttDic = SupExtBlockRef.GetAttributes(Obj(Of BlockReference)("41"))
        End Using
        Assert.Equal(30.0.ToString(MapDefault.AliStaFmt), AttDic("STATION"))
        Assert.Equal("4.0000", AttDic("OFFSET"))
        Dim PlgArc As Arc = Obj(Of Arc)("45")
        Assert.Equal(10.0, PlgArc.Radius, 6)
        Assert.True(PlgArc.Center.IsEqualTo(Point3d.Origin, New Tolerance(0.000001, 0.000001)))
    End Sub

    <Fact>
    Public Sub HoverOverPointSymbolShowsItsDetails()
        AppSupport.AppHovPnt = True
        MapDefault.Current.PntSymNam = "PNT"
        Try
            ' * Each point given at a prompt is a cursor position the PointMonitor hears about
            Dim CmdOut As String = OpenRun(PntDwg, "MOVE" & vbLf & "#2C" & vbLf & vbLf & "15,8" & vbLf & "*CANCEL*")
            Assert.Contains("DS> Point: 102  N: 8.000  E: 15.000  Z: 0.000", CmdOut)
        Finally
            AppSupport.AppHovPnt = False
            MapDefault.Current.PntSymNam = Nothing
        End Try
    End Sub

End Class
