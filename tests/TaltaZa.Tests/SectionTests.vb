Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports DotNetSupp
Imports TaltaZa

''' <summary>
''' The section commands of AppCommand by their real names. The alignment Main runs east from
''' 0,0 to 100,0 from station 1000, so right of it is south; the surface EG falls from 20 in the
''' north to 10 in the south with a low point of 12 at 50,0. Sample lines every 50 reach 20 left
''' and 30 right: E1, E3 and E4 at 1000, 1050 and 1100. The edge C1 rises from 11 to 31, C2 is flat at 13.
''' </summary>
Public Class SectionTests

    ''' <summary>
    ''' Object lines for a fresh drawing. A0 carries the alignment in its xdata. The four faces
    ''' owned by block 60 make surface EG, each a triangle that repeats the apex 50,0,12 as its
    ''' fourth corner, fanned out to corners 40 north and south of the alignment.
    ''' </summary>
    Private Const SecDwg As String =
        "HEADER LUPREC=2 TEXTSIZE=1" & vbLf &
        "LWPOLYLINE handle=A0 v=0,0 v=100,0 x1001=DSMW_XDATA x1000=ALINAM¦Main x1000=BEGSTA¦1000" & vbLf &
        "BLOCK handle=60 name=EG comments=""TaltaZa Surface Geometry Block""" & vbLf &
        "3DFACE owner=60 v=-20,-40,10 v=120,-40,10 v=50,0,12 v=50,0,12" & vbLf &
        "3DFACE owner=60 v=120,-40,10 v=120,40,20 v=50,0,12 v=50,0,12" & vbLf &
        "3DFACE owner=60 v=120,40,20 v=-20,40,20 v=50,0,12 v=50,0,12" & vbLf &
        "3DFACE owner=60 v=-20,40,20 v=-20,-40,10 v=50,0,12 v=50,0,12" & vbLf &
        "LINE handle=C1 layer=EOP start=0,-5,11 end=100,-5,31" & vbLf &
        "LINE handle=C2 layer=EOP start=0,5,13 end=100,5,13"

    ''' <summary>Sample lines every 50, 20 left and 30 right, sampled on the surface EG.</summary>
    Private Const SmpSur As String = "SecSmpLin" & vbLf & "@IntVal=50" & vbLf & "@LftVal=20" & vbLf & "@RgtVal=30" & vbLf & "@Accept" & vbLf & "SecSmpSur" & vbLf & "@SurLst=EG" & vbLf & "@Accept" & vbLf

    ''' <summary>Views of those sections at scale 1 from 200,0.</summary>
    Private Const GenVue As String = "SecGenVue" & vbLf & "@HorScl=1" & vbLf & "@VerScl=1" & vbLf & "@GapVal=10" & vbLf & "@Accept" & vbLf & "200,0" & vbLf

    ''' <summary>Runs the lines on the section drawing with stations shown as 10+50.00 and the default view labels.</summary>
    Private Shared Function SecRun(Lines As String) As String
        ' The format and the three label options are reset before every run, so one test's
        ' settings, such as the elevation grid of 2 set through SecLabOpt, stay out of the next.
        ' With offset grid 10 and elevation grid 5, the E1 view spans elevations 10 to 20.
        MapDefault.AliStaFmt = "0+00.00"
        GenRegistry.RegPutValue("TaltaZa", "SecLabOpt", "TxtHgt", "1")
        GenRegistry.RegPutValue("TaltaZa", "SecLabOpt", "OfsInt", "10")
        GenRegistry.RegPutValue("TaltaZa", "SecLabOpt", "ElvInt", "5")
        Return SpineRun.OpenRun(SecDwg, Lines)
    End Function

    ''' <summary>The drawing dump's lines of one object type.</summary>
    Private Shared Function Dumped(TypNam As String) As List(Of String)
        ' The type name is matched with a trailing space, so asking for POLYLINE would not also
        ' pick up POLYLINE3D lines.
        Return HostRun.Run("DUMP").Split(CChar(vbLf)).Where(Function(L) L.StartsWith(TypNam & " ")).ToList
    End Function

    ''' <summary>A section of a sample line (by hex handle) as "offset/elevation/description" texts.</summary>
    Private Shared Function Section(HndStr As String, SrcNam As String) As List(Of String)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' The hex handle is turned into an ObjectId of the active drawing. The points are
            ' rounded to three places so the comparisons stay exact; E1's 16.642857 becomes
            ' 16.643.
            Dim SmpOid As ObjectId = CurDbs.GetObjectId(False, New Handle(System.Convert.ToInt64(HndStr, 16)), 0)
            Return SecCmdUtils.SectionGet(SmpOid, SrcNam).Select(Function(P) Math.Round(P.OfsVal, 3) & "/" & Math.Round(P.ElvVal, 3) & "/" & P.DesStr).ToList
        End Using
    End Function

    <Fact>
    Public Sub SecSmpLinDrawsSampleLinesSkippingStationsThatHaveOne()
        ' The first pass leaves the interval empty and is asked again. The second SecSmpLin, at
        ' 25, finds only 1025 and 1075 free, because 1000, 1050 and 1100 already have lines, hence
        ' 2.
        Dim RunOut As String = SecRun("SecSmpLin" & vbLf & "@IntVal=" & vbLf & "@Accept" & vbLf & "@IntVal=50" & vbLf & "@LftVal=20" & vbLf & "@RgtVal=30" & vbLf & "@Accept" & vbLf &
                                      "SecSmpLin" & vbLf & "@IntVal=25" & vbLf & "@Accept")
        Assert.Contains("DS> Choose an alignment and give an interval and the widths", RunOut)
        Assert.Contains("DS> Sample Lines: 3", RunOut)
        Assert.Contains("DS> Sample Lines: 2", RunOut)
        ' Left is north, so the line at x 50 starts at y 20 and ends 30 south at y -30.
        Assert.Contains("layer=SEC-SAMPLE v=50,20 v=50,-30 x1001=DSMW_SECTION x1000=ALINAM¦Main x1000=STATION¦1050 x1000=LFTWID¦20 x1000=RGTWID¦30", String.Join(vbLf, Dumped("LWPOLYLINE")))
    End Sub

    <Fact>
    Public Sub SecSmpSurKeepsTheSurfaceUnderEachSampleLine()
        ' Each of the three lines gets 3 points, 9 in all.
        Assert.Contains("DS> Sections Sampled: 3  Points: 9", SecRun(SmpSur))
        ' On E3 at x 50 the ends fall on the north and south faces. At y 20, halfway between apex
        ' 12 and edge 20, the elevation is 16; at y -30, three quarters of the way from 12 to 10,
        ' it is 10.5.
        Assert.Equal({"-20/16/", "0/12/", "30/10.5/"}, Section("E3", "EG"))
        ' At x 0 the line crosses the face edge running from -20,-40 to the apex at y -28.571,
        ' where the elevation is 10 plus 2 times 20/70, so 10.571. The left end lies on the west
        ' face, at 16.643.
        Assert.Equal({"-20/16.643/", "28.571/10.571/", "30/10.5/"}, Section("E1", "EG"))
    End Sub

    <Fact>
    Public Sub SecSmpLidKeepsTheLasPointsWithinHalfTheBandBetweenTheEnds()
        Dim LasFil As String = Path.Combine(Path.GetTempPath, "sec_ground.las")
        Using LasWtr As New LidarWriter
            LasWtr.CommandEcho = False
            ' * Beside E3 (x = 50): three within the band, one beyond it, one beyond the right end
            For Each LasPnt As Double() In New Double()() {New Double() {50.2, 10, 15}, New Double() {49.7, 0, 12}, New Double() {50, -10, 11}, New Double() {52, 0, 99}, New Double() {50, -35, 99}}
                ' Offsets are measured across the line at x 50 with north as left, so 50.2,10 sits
                ' 10 left at 15 and 50,-10 sits 10 right at 11.
                LasWtr.SetPoint(LasPnt(0), LasPnt(1), LasPnt(2))
                LasWtr.AddPoint()
            Next
            Assert.True(LasWtr.SaveAs(LasFil))
        End Using
        ' A band of 1 keeps points within 0.5 of the line, so 52,0 is dropped, and 50,-35 lies
        ' past the right width of 30. Only E3 gets points, hence one section sampled.
        Dim RunOut As String = SecRun(SmpSur & "SecSmpLid" & vbLf & "@FilNam=" & LasFil & vbLf & "@BndVal=1" & vbLf & "@Accept")
        Assert.Contains("DS> Sections Sampled: 1  Points: 3", RunOut)
        ' The section is read back under the LAS file's name without its extension.
        Assert.Equal({"-10/15/", "0/12/", "10/11/"}, Section("E3", "sec_ground"))
    End Sub

    <Fact>
    Public Sub SecIntObjKeepsCrossingsAtTheObjectsElevationByLayer()
        ' The first @SecNam is empty and draws the prompt message, so the second, EDGES, is the
        ' one accepted.
        Dim RunOut As String = SecRun(SmpSur & "SecIntObj" & vbLf & "@ObjSel" & vbLf & "#C1 #C2" & vbLf & vbLf & "@SecNam=" & vbLf & "@Accept" & vbLf & "@SecNam=EDGES" & vbLf & "@Accept")
        Assert.Contains("DS> Choose an alignment with sample lines and objects and give a section name", RunOut)
        Assert.Contains("DS> Sections Sampled: 3  Points: 6", RunOut)
        ' At x 100, C2 at y 5 lies 5 left at 13, and C1 at y -5 lies 5 right at its end elevation
        ' 31. The description comes from the layer EOP.
        Assert.Equal({"-5/13/EOP", "5/31/EOP"}, Section("E4", "EDGES"))
    End Sub

    <Fact>
    Public Sub SecConPtsJoinsEachOccurrenceOfADescriptionAcrossSections()
        Dim RunOut As String = SecRun(SmpSur & "SecIntObj" & vbLf & "@ObjSel" & vbLf & "#C1 #C2" & vbLf & vbLf & "@SecNam=EDGES" & vbLf & "@Accept" & vbLf &
                                      "SecConPts" & vbLf & "@SecLst=EDGES" & vbLf & "@Accept")
        Assert.Contains("DS> Section Lines: 2", RunOut)
        Dim PlnLst As List(Of String) = Dumped("POLYLINE3D")
        ' Both crossings share the description EOP, so they are joined by occurrence within each
        ' section. The first, at offset -5, gives C2's flat line; the second gives C1's, rising
        ' 11, 21, 31 across the three stations.
        Assert.EndsWith("layer=EOP v=0,5,13 v=50,5,13 v=100,5,13", PlnLst(0).TrimEnd)
        Assert.EndsWith("layer=EOP v=0,-5,11 v=50,-5,21 v=100,-5,31", PlnLst(1).TrimEnd)
    End Sub

    <Fact>
    Public Sub SecGenVueDrawsAViewPerSampleLineAboveTheLast()
        Assert.Contains("DS> Section Views: 3", SecRun(SmpSur & GenVue))
        Dim PlnTxt As String = String.Join(vbLf, Dumped("LWPOLYLINE"))
        ' The E1 view is 50 wide for offsets -20 to 30 and 10 high, because elevations 10.5 to
        ' 16.643 widen to the grid of 5 as 10 and 20.
        Assert.Contains("layer=SEC-VIEW closed=1 v=200,0 v=250,0 v=250,10 v=200,10 x1001=DSMW_SECTION x1000=SMPHDL¦E1 x1000=HORSCL¦1 x1000=VERSCL¦1 x1000=DATELV¦10 x1000=TOPELV¦20", PlnTxt)
        ' With a gap of 10, the next view starts 20 above the last.
        Assert.Contains("v=200,20 v=250,20 v=250,30 v=200,30 x1001=DSMW_SECTION x1000=SMPHDL¦E3", PlnTxt)
        ' E3's points map into the frame at 200,20: offset -20 at elevation 16 becomes 200,26, and
        ' offset 30 at 10.5 becomes 250,20.5.
        Assert.Contains("layer=SEC-SECTION v=200,26 v=220,22 v=250,20.5 x1001=DSMW_SECTION x1000=VUEHDL¦", PlnTxt)
        ' Stations are written with the format 0+00.00 set in SecRun, so 1050 reads 10+50.00.
        Assert.Contains("text=""Main 10+50.00""", String.Join(vbLf, Dumped("TEXT")))
    End Sub

    <Fact>
    Public Sub SecInsMulLaysTheChosenStationsOutInColumns()
        ' Only the two listed stations, E1 and E4, get views, placed side by side in two columns
        ' from 400,0.
        Dim RunOut As String = SecRun(SmpSur & "SecInsMul" & vbLf & "@StaLst=10+00.00" & vbLf & "@StaLst=11+00.00" & vbLf & "@ColCnt=2" & vbLf &
                                      "@HorScl=1" & vbLf & "@VerScl=1" & vbLf & "@GapVal=10" & vbLf & "@Accept" & vbLf & "400,0")
        Assert.Contains("DS> Section Views: 2", RunOut)
        Dim FrmLst As List(Of String) = Dumped("LWPOLYLINE").Where(Function(L) L.Contains("SEC-VIEW")).ToList
        Assert.Contains("v=400,0 v=450,0 v=450,10 v=400,10 x1001=DSMW_SECTION x1000=SMPHDL¦E1", FrmLst(0))
        ' The second column starts at 450 plus the gap of 10.
        Assert.Contains("v=460,0 v=510,0 v=510,10 v=460,10 x1001=DSMW_SECTION x1000=SMPHDL¦E4", FrmLst(1))
    End Sub

    <Fact>
    Public Sub SecVueSelZoomsToTheViewOfAStation()
        Try
            Assert.Contains("DS> Section View: Main 10+50.00", SecRun(SmpSur & GenVue & "SecVueSel" & vbLf & "@VueStaLst=10+50.00"))
            ' The centre is the middle of E3's frame, 200 to 250 by 20 to 30, as drawn by GenVue.
            Assert.Equal(New Teigha.Geometry.Point3d(225, 25, 0), Application.GetSystemVariable("VIEWCTR"))
            Assert.Equal(12.0, CDbl(Application.GetSystemVariable("VIEWSIZE")), 6)
        Finally
            ' * A palette left open would take the next test's @ lines
            System.Windows.Forms.Application.OpenForms.OfType(Of System.Windows.Forms.Form).First(Function(F) F.Name = "SecVueSel").Hide()
        End Try
    End Sub

    <Fact>
    Public Sub SecPlnPrpReportsASectionPolylineAskingAgainForOthers()
        ' A0 is the alignment and is refused. Handle 103 is E1's section polyline, as the report's
        ' station and values show.
        Dim RunOut As String = SecRun(SmpSur & GenVue & "SecPlnPrp" & vbLf & "#A0" & vbLf & "#103")
        Assert.Contains("DS> Not a Section Polyline !", RunOut)
        Assert.Contains("DS> Source: EG  Alignment: Main  Station: 10+00.00", RunOut)
        Assert.Contains("DS> Points: 3  Offsets: -20.00 > 30.00  Elevations: 10.50 > 16.64", RunOut)
    End Sub

    <Fact>
    Public Sub SecVueSizRedrawsAViewPickedByItsContentAtNewScales()
        ' The scales 2 and 3 come first, then the picks. The view is chosen through its section
        ' polyline 103 rather than through its frame.
        Dim RunOut As String = SecRun(SmpSur & GenVue & "SecVueSiz" & vbLf & "2" & vbLf & "3" & vbLf & "#A0" & vbLf & "#103" & vbLf)
        Assert.Contains("DS> Not a Section View !", RunOut)
        Assert.Contains("DS> Section Views Resized: 1", RunOut)
        Dim PlnTxt As String = String.Join(vbLf, Dumped("LWPOLYLINE"))
        ' Width 50 times 2 and height 10 times 3 give the 100 by 30 frame.
        Assert.Contains("closed=1 v=200,0 v=300,0 v=300,30 v=200,30 x1001=DSMW_SECTION x1000=SMPHDL¦E1 x1000=HORSCL¦2 x1000=VERSCL¦3", PlnTxt)
        ' Handle 103 no longer appears, so the section polyline is replaced rather than kept.
        Assert.DoesNotContain("handle=103 ", PlnTxt)
        ' E1's points are rescaled: 16.643 becomes (16.643 - 10) × 3 = 19.93, and offset 28.571
        ' becomes 200 + (28.571 + 20) × 2 = 297.14.
        Assert.Contains("v=200,19.928571428571427 v=297.142858,1.7142857142857135 v=300,1.5", PlnTxt)
    End Sub

    <Fact>
    Public Sub SecLabOptSetsTheGridTheViewsAreDrawnWith()
        ' The answers are text height 2, then an empty answer that keeps the offset grid at 10,
        ' then elevation grid 2, all before the views are drawn.
        Dim RunOut As String = SecRun(SmpSur & "SecLabOpt" & vbLf & "2" & vbLf & vbLf & "2" & vbLf & GenVue)
        Assert.Contains("DS> Text Height: 2  Offset Grid: 10  Elevation Grid: 2", RunOut)
        ' With a grid of 2, E1's elevations 10.5 to 16.643 widen to 10 and 18, so the frame is 8
        ' high.
        Assert.Contains("v=200,0 v=250,0 v=250,8 v=200,8 x1001=DSMW_SECTION x1000=SMPHDL¦E1 x1000=HORSCL¦1 x1000=VERSCL¦1 x1000=DATELV¦10 x1000=TOPELV¦18", String.Join(vbLf, Dumped("LWPOLYLINE")))
    End Sub

    <Fact>
    Public Sub SecSmpExtWidensSampleLinesThatThenSampleOnlyTheSurface()
        ' A0 is among the picks, but only the two sample lines change. The resample reuses just
        ' the SecSmpSur part of SmpSur, so no new lines are drawn.
        Dim RunOut As String = SecRun(SmpSur & "SecSmpExt" & vbLf & "#E1 #E3 #A0" & vbLf & vbLf & "60" & vbLf & "60" & vbLf & SmpSur.Substring(SmpSur.IndexOf("SecSmpSur")))
        Assert.Contains("DS> Sample Lines Changed: 2", RunOut)
        Assert.Contains("v=50,60 v=50,-60 xdict=E7 x1001=DSMW_SECTION x1000=ALINAM¦Main x1000=STATION¦1050 x1000=LFTWID¦60 x1000=RGTWID¦60", String.Join(vbLf, Dumped("LWPOLYLINE")))
        ' The widened line reaches y 60 and -60, but the surface stops at y 40 and -40, so the
        ' ends fall on the surface's edges at elevations 20 and 10.
        Assert.Equal({"-40/20/", "0/12/", "40/10/"}, Section("E3", "EG"))
    End Sub

    <Fact>
    Public Sub SecSmpExpWritesStationOffsetElevation()
        Dim TxtFil As String = Path.Combine(Path.GetTempPath, "sec_points.txt")
        File.Delete(TxtFil) ' * no overwrite question
        ' The first export asks for section XX and is refused. The second takes the default with
        ' an empty answer.
        Dim RunOut As String = SecRun(SmpSur & "SecSmpExp" & vbLf & "#A0" & vbLf & "XX" & vbLf & "SecSmpExp" & vbLf & "#A0" & vbLf & vbLf & "@file=" & TxtFil)
        Assert.Contains("DS> No Section of XX !", RunOut)
        Assert.Contains("DS> Section Points Written: 9", RunOut)
        ' Skipping three lines lands on the points of station 1050, written as station, offset,
        ' elevation to three places.
        Assert.Equal({"1050.000,-20.000,16.000", "1050.000,0.000,12.000", "1050.000,30.000,10.500"}, File.ReadAllLines(TxtFil).Skip(3).Take(3))
    End Sub

    <Fact>
    Public Sub SecHecExpWritesCutLinesAndSurfaceLines()
        Dim SdfFil As String = Path.Combine(Path.GetTempPath, "sec_export.sdf")
        File.Delete(SdfFil)
        Assert.Contains("DS> Cross-Sections Written: 3", SecRun(SmpSur & "SecHecExp" & vbLf & "#A0" & vbLf & "EG" & vbLf & "@file=" & SdfFil))
        Dim SdfTxt As String = File.ReadAllText(SdfFil).Replace(vbCrLf, vbLf)
        Assert.Contains("  NUMBER OF CROSS-SECTIONS: 3", SdfTxt)
        ' The cut line holds the plan ends of the sample line, and the surface line holds each
        ' point in plan with its elevation. The left end at offset -20 is y 20.
        Assert.Contains("    STATION: 1050.000" & vbLf & "    CUT LINE:" & vbLf & "      50.000, 20.000" & vbLf & "      50.000, -30.000" & vbLf &
                        "    SURFACE LINE:" & vbLf & "      50.000, 20.000, 16.000" & vbLf & "      50.000, 0.000, 12.000" & vbLf & "      50.000, -30.000, 10.500" & vbLf & "  END:", SdfTxt)
    End Sub

    <Fact>
    Public Sub SecHecImpGivesBackTheExportedStationsAndElevations()
        Dim SdfFil As String = Path.Combine(Path.GetTempPath, "sec_trip.sdf")
        Dim OneFil As String = Path.Combine(Path.GetTempPath, "sec_trip1.txt"), TwoFil As String = Path.Combine(Path.GetTempPath, "sec_trip2.txt")
        ' * No overwrite question: the files are new
        For Each OldFil As String In {SdfFil, OneFil, TwoFil}
            File.Delete(OldFil)
        Next
        SecRun(SmpSur & "SecHecExp" & vbLf & "#A0" & vbLf & vbLf & "@file=" & SdfFil & vbLf & "SecSmpExp" & vbLf & "#A0" & vbLf & vbLf & "@file=" & OneFil)
        ' This run reopens the drawing without SmpSur, so the sections exported to TwoFil can come
        ' only from the import. OneFil, read first as cross-sections, holds none and is refused.
        Dim RunOut As String = SecRun("SecHecImp" & vbLf & "@file=" & OneFil & vbLf & "SecHecImp" & vbLf & "@file=" & SdfFil & vbLf &
                                      "SecSmpExp" & vbLf & "#A0" & vbLf & vbLf & "@file=" & TwoFil)
        Assert.Contains("DS> No Cross-Sections in File !", RunOut)
        Assert.Contains("DS> Cross-Sections Read: 3 (EG)", RunOut)
        ' The round trip leaves all 9 exported points unchanged.
        Assert.Equal(File.ReadAllLines(OneFil), File.ReadAllLines(TwoFil))
        Assert.Equal(9, File.ReadAllLines(TwoFil).Length)
    End Sub

    <Fact>
    Public Sub SecQuiRevOnlyEchoesItsNoticeOnBricsCad()
        Assert.Contains("DS> CAD Engine does not support this command !!!", SecRun("SecQuiRev"))
    End Sub

End Class
