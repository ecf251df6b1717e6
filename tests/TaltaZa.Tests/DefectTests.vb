Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

' Defects seen when the built commands were tried as a new user would (plug-in code): one
' test per mend, each run through the command's real name in the host.

Public Class DefectTests

    Private Shared ReadOnly TstFol As String = Path.Combine(Path.GetTempPath, "taltaza_defects")

    Private Shared Function TmpFil(FilNam As String) As String
        Directory.CreateDirectory(TstFol)
        Dim FilPth As String = Path.Combine(TstFol, FilNam)
        If File.Exists(FilPth) Then File.Delete(FilPth)
        Return FilPth
    End Function

    ''' <summary>The entities of model space (or of a named block) of the active drawing of one type.</summary>
    Private Shared Function Ents(Of T As Entity)(Optional BlkNam As String = "*Model_Space") As List(Of T)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim BlkRec As BlockTableRecord = CType(CType(CurDbs.BlockTableId.GetObject(OpenMode.ForRead), BlockTable)(BlkNam).GetObject(OpenMode.ForRead), BlockTableRecord)
            Return (From EntId As ObjectId In BlkRec Select EntObj = EntId.GetObject(OpenMode.ForRead) Where TypeOf EntObj Is T Select CType(EntObj, T)).ToList
        End Using
    End Function

    ''' <summary>Checks an arc's centre, radius and stored angles in degrees (a turn apart counts as equal).</summary>
    Private Shared Sub AssertArc(CurArc As Arc, CenX As Double, CenY As Double, RadVal As Double, BegDeg As Double, EndDeg As Double)
        Assert.Equal(CenX, CurArc.Center.X, 4)
        Assert.Equal(CenY, CurArc.Center.Y, 4)
        Assert.Equal(RadVal, CurArc.Radius, 4)
        Assert.Equal(0.0, Math.IEEERemainder(CurArc.StartAngle - BegDeg * Math.PI / 180, 2 * Math.PI), 4)
        Assert.Equal(0.0, Math.IEEERemainder(CurArc.EndAngle - EndDeg * Math.PI / 180, 2 * Math.PI), 4)
    End Sub

    <Fact>
    Public Sub PointAndTwoTangentsDrawThePartThroughThePassPoint()
        ' * The circle about 30,30 of radius 30 touches both lines; the pass point at 200° lies on the part from 180 to 270
        OpenRun("LINE handle=2B start=20,0,0 end=100,0,0" & vbLf & "LINE handle=2C start=0,20,0 end=0,100,0",
                "CrvGenPtt" & vbLf & "1.809221,19.739396" & vbLf & "50,0" & vbLf & "0,50")
        AssertArc(Ents(Of Arc).Single, 30, 30, 30, 180, 270)
    End Sub

    <Fact>
    Public Sub PointAndTwoTangentsOnLinesMeetingAtTheirEnds()
        ' * West and north from the origin, through (-4,1): r² - 10r + 17 = 0, the pick nearer the corner takes r = 5 - √8
        OpenRun("LINE handle=2B start=0,0,0 end=-10,0,0" & vbLf & "LINE handle=2C start=0,0,0 end=0,10,0",
                "CrvGenPtt" & vbLf & "-4,1" & vbLf & "-2,0" & vbLf & "0,2")
        Dim RadVal As Double = 5 - Math.Sqrt(8)
        AssertArc(Ents(Of Arc).Single, -RadVal, RadVal, RadVal, 0, 270)
    End Sub

    <Fact>
    Public Sub FxlArcByDeltaRunsFromItsStartAngle()
        Dim FxlFil As String = TmpFil("delta.fxl")
        File.WriteAllText(FxlFil, "<FeatureDefinition><SymbolDefinitions><SymbolDefinition Name=""BUSH""><Component><Arc><Location X=""0"" Y=""0""/>" &
                          "<Radius>1</Radius><StartAngle>30</StartAngle><DeltaAngle>90</DeltaAngle></Arc></Component></SymbolDefinition></SymbolDefinitions></FeatureDefinition>")
        OpenRun("", "@file=" & FxlFil & vbLf & "TrmFxlCmd")
        AssertArc(Ents(Of Arc)("BUSH").Single, 0, 0, 1, 30, 120)
    End Sub

    <Fact>
    Public Sub ProjectedWgs84ShapefileIsNotTakenForLatLong()
        Dim ShpFil As String = TmpFil("utm.shp")
        Using ShpObj As New ShapeFile
            ShpObj.Create(ShpFil, 13)
            ShpObj.WritePoints(New List(Of List(Of Point3d)) From {New List(Of Point3d) From {New Point3d(500000, 4000000, 0), New Point3d(500300, 4000200, 0)}})
        End Using
        File.WriteAllText(Path.ChangeExtension(ShpFil, ".prj"), "PROJCS[""WGS_1984_UTM_Zone_33N"",GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]]," &
                          "PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""Central_Meridian"",15.0],UNIT[""Meter"",1.0]]")
        OpenRun("", "@file=" & ShpFil & vbLf & "MapFilExt")
        Dim LblTxt As String = String.Join("|", Ents(Of MText).Select(Function(M) M.Contents).Concat(Ents(Of DBText).Select(Function(T) T.TextString)))
        Assert.Contains("(300.00w 200.00h)", LblTxt)
        Assert.DoesNotContain("LL84", LblTxt)
    End Sub

    <Fact>
    Public Sub ShapefileExportKeepsLongFieldNames()
        ' * LinetypeScale (13 letters) is stored as LinetypeSc, with its value
        Dim ExpFol As String = Path.Combine(TstFol, "ShpExp")
        If Directory.Exists(ExpFol) Then Directory.Delete(ExpFol, True)
        OpenRun("LWPOLYLINE v=10,20 v=30,20 ltscale=2.5 layer=ROADS",
                "MapShpMan" & vbLf & "@TabCon=Export" & vbLf & "@ExpFol=" & ExpFol & vbLf & "@ExpSrc=Object Type" & vbLf & "@ExpChp=1" & vbLf & "@ExpCol" & vbLf & "@ExpPrc" & vbLf)
        Using ShpObj As New ShapeFile
            ShpObj.Open(Directory.GetFiles(ExpFol, "*.shp").Single)
            Assert.Equal(2.5, Double.Parse(ShpObj.ReadData(0)("LinetypeSc"), Globalization.CultureInfo.InvariantCulture))
        End Using
    End Sub

    <Fact>
    Public Sub OffsetLinkOfAHighHandleFollowsItsBase()
        ' * The offset 10 to the right has handle 80000001 (over 7FFFFFFF); the base moves 3 north
        OpenRun("LINE handle=A0 start=0,3,0 end=100,3,0 x1001=DSMW_UPDATE x1000=FLO x1001=DSMW_FEALNKOFS x1000=1.0 x1000=N x1070=1 x1040=10 x1040=0 x1000=80000001" & vbLf &
                "LINE handle=80000001 start=0,-10,0 end=100,-10,0", "UpdSelLnk")
        Assert.Equal(-7.0, Obj(Of Line)("80000001").StartPoint.Y, 6)
    End Sub

    <Fact>
    Public Sub ClosedLotIsPublishedAsAClosedPolygon()
        ' * A closed 3-vertex lot in Texas Central (US feet): its ring ends on its first point
        Dim KmlFil As String = TmpFil("lot.kml")
        OpenRun("HEADER CGEOCS=TX83-CF" & vbLf & "LWPOLYLINE v=3115000,10071000 v=3116000,10071000 v=3116000,10072000 closed=1 layer=LOTS",
                "MapFilPub" & vbLf & "@OutKml=1" & vbLf & "@PrgFor" & vbLf & "@GeoUsl=1" & vbLf & "@PrgFor" & vbLf &
                "@KmlAsc=1" & vbLf & "@PrgFor" & vbLf & "@FilNam=" & KmlFil & vbLf & "@ShoNow=0" & vbLf & "@PrgFor" & vbLf)
        Dim KmlTxt As String = File.ReadAllText(KmlFil)
        Assert.Contains("<Polygon>", KmlTxt)
        Dim CrdLst As List(Of String) = Text.RegularExpressions.Regex.Matches(KmlTxt, "-9\d\.\d+,\d\d\.\d+").Cast(Of Text.RegularExpressions.Match).Select(Function(M) M.Value).ToList
        Assert.Equal(4, CrdLst.Count)
        Assert.Equal(CrdLst(0), CrdLst(3))
    End Sub

    <Fact>
    Public Sub SymbolManagerKeepsItsScaleAndInsertsTheDoubleClickedSymbol()
        Dim SymFol As String = Path.Combine(TstFol, "Symbols")
        Directory.CreateDirectory(Path.Combine(SymFol, "Trees"))
        File.WriteAllText(Path.Combine(SymFol, "Trees", "oak.dwg"), "CIRCLE center=0,0,0 radius=1" & vbLf)
        ' * The palette (one per session) shows this folder; the thumbnail scale ends on 0.5, then the oak is placed at 5,5
        OpenRun("", "GenSymMan" & vbLf & "@file=" & SymFol & vbLf & "@FolSel" & vbLf & "@SclFac=0.3" & vbLf & "@SclFac=0.5" & vbLf &
                "@FilGrd[0,0]" & vbLf & "5,5" & vbLf & vbLf & vbLf)
        Assert.Equal("0.5", DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "GenSymMan", "SclFac", ""))
        Dim SymRef As BlockReference = Ents(Of BlockReference).Single
        Assert.Equal("oak", SymRef.Name)
        Assert.Equal(New Point3d(5, 5, 0), SymRef.Position)
    End Sub

    <Fact>
    Public Sub ViewFramesMakeViewsThatNextAndRestoreShow()
        ' * VF-2 stands on end: its first side runs north, so its view turns the UCS X axis north
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "GenFrmVue", "SetUcs", True)
        Dim CmdOut As String = OpenRun("AECC_VIEWFRAME handle=2A name=VF-1 v=0,0 v=100,0 v=100,50 v=0,50" & vbLf &
                                       "AECC_VIEWFRAME handle=2B name=VF-2 v=300,0 v=300,100 v=250,100 v=250,0",
                                       "GenVueFrm" & vbLf & "Set" & vbLf & "ALL" & vbLf & vbLf & "Next" & vbLf & "Restore" & vbLf & "#2B" & vbLf & "eXit")
        Assert.Contains("DS> Total of (2) Views Created/Updated.", CmdOut)
        Assert.Contains("DS> Moving From [VF-2]." & vbLf & "DS> View [VF-1] Restored.", CmdOut)
        Assert.Contains("DS> Select ViewFrame: #2B" & vbLf & "DS> View [VF-2] Restored.", CmdOut)
        Assert.Equal(New Point3d(275, 50, 0), CType(Application.GetSystemVariable("VIEWCTR"), Point3d))
        Dim UcsXax As Vector3d = Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem * Vector3d.XAxis
        Assert.Equal(0.0, UcsXax.X, 9)
        Assert.Equal(1.0, UcsXax.Y, 9)
    End Sub

    <Fact>
    Public Sub CoordinateLeaderOfANewUserFollowsItsMove()
        ' * A new user's first session (its own application domain): no leader template was ever stored
        Dim NewDom As AppDomain = AppDomain.CreateDomain("NewUser", Nothing, AppDomain.CurrentDomain.BaseDirectory, "", False)
        Try
            NewDom.DoCallBack(AddressOf NewUserLeaderMove)
            Assert.Equal("N: 15.000\PE: 15.000", NewDom.GetData("LabTxt"))
        Finally
            AppDomain.Unload(NewDom)
        End Try
    End Sub

    ''' <summary>In a fresh session: a coordinate leader (LC1) at 10,20 moved by 5,-5 with dynamic updates on.</summary>
    Private Shared Sub NewUserLeaderMove()
        Using SetKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\AlreMex\TaltaZa\Settings")
            SetKey.DeleteValue("LblLeaCrd", False)
        End Using
        LeaderMoveRun()
    End Sub

    ''' <summary>The leader's run, compiled only after the stored template is gone (the settings load with it).</summary>
    Private Shared Sub LeaderMoveRun()
        OpenRun("", "")
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim LeaHnd As String
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = CType(ActTrn.GetObject(CurDbs.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            Dim LabTxt As New MText With {.Contents = "???"}
            MdlSpc.AppendEntity(LabTxt) : ActTrn.AddNewlyCreatedDBObject(LabTxt, True)
            Dim LabLea As New Leader
            LabLea.AppendVertex(New Point3d(10, 20, 0)) : LabLea.AppendVertex(New Point3d(15, 25, 0))
            MdlSpc.AppendEntity(LabLea) : ActTrn.AddNewlyCreatedDBObject(LabLea, True)
            LabLea.Annotation = LabTxt.ObjectId
            LabLea.XData = New ResultBuffer(New TypedValue(1001, "DSMW_UPDATE"), New TypedValue(1000, "LC1"))
            LeaHnd = LabLea.Handle.ToString
            ActTrn.Commit()
        End Using
        AppSupport.AppDynUpd = True
        HostRun.Run("MOVE" & vbLf & "#" & LeaHnd & vbLf & vbLf & "0,0" & vbLf & "5,-5")
        AppDomain.CurrentDomain.SetData("LabTxt", Ents(Of MText).Single.Contents)
    End Sub

End Class
