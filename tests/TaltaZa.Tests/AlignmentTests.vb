Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports TaltaZa

''' <summary>
''' The alignment commands of AppCommand by their real names: AliCmdUtils from the command line,
''' the alignment dialogs, and the transparent station/offset points SO2/SO3. The alignment A0 runs
''' east 100 then north 100 from station 1000, so right of it is south, then east.
''' </summary>
Public Class AlignmentTests

    Private Const AliDwg As String =
        "HEADER LUPREC=2 TEXTSIZE=1" & vbLf &
        "BLOCK handle=50 name=PNT" & vbLf & "CIRCLE owner=50 center=0,0,0 radius=0.5" & vbLf &
        "ATTDEF owner=50 tag=POINT prompt=Point text=1 position=0.5,0.5,0 height=1" & vbLf &
        "BLOCK handle=51 name=SOTAG" & vbLf &
        "ATTDEF owner=51 tag=STATION prompt=Sta text=x position=0,1,0 height=1" & vbLf &
        "ATTDEF owner=51 tag=OFFSET prompt=Ofs text=x position=0,-1,0 height=1" & vbLf &
        "LWPOLYLINE handle=A0 v=0,0 v=100,0 v=100,100 x1001=DSMW_XDATA x1000=ALINAM¦Main x1000=BEGSTA¦1000" & vbLf &
        "LINE handle=A1 start=0,-20,0 end=0,20,0" & vbLf &
        "INSERT handle=B1 block=PNT position=30,5,2" & vbLf & "ATTRIB owner=B1 tag=POINT text=101 position=30.5,5.5,0 height=1" & vbLf &
        "INSERT handle=B2 block=PNT position=104,50,3" & vbLf & "ATTRIB owner=B2 tag=POINT text=102 position=104.5,50.5,0 height=1" & vbLf &
        "INSERT handle=B3 block=SOTAG position=50,10,0" & vbLf &
        "ATTRIB owner=B3 tag=STATION text=x position=50,11,0 height=1" & vbLf & "ATTRIB owner=B3 tag=OFFSET text=x position=50,9,0 height=1" & vbLf &
        "POLYLINE3D handle=C1 v=0,5,10 v=100,5,20 x1001=DSMW_XDATA x1000=NAME¦EdgeL" & vbLf &
        "LINE handle=C2 layer=EOP start=0,-5,1 end=100,-5,1"

    ''' <summary>Runs the lines on the alignment drawing with stations shown as 10+50.00; returns what the host printed.</summary>
    Private Shared Function AliRun(Lines As String) As String
        ' Both formats are set before every run, so each test sees stations as 10+50.00 whatever
        ' ran before; with this pattern station 1050 prints as 10+50.00, the + being a literal
        ' between the digit groups.
        MapDefault.AliStaFmt = "0+00.00"
        ' In the leader text [ST,2] and [OF,2] take the station and the offset to two decimals,
        ' and \P is the MText paragraph break, which gives the contents checked in the leader
        ' test.
        MapDefault.AliLeaFmt = "STA [ST,2]\POFF [OF,2]"
        Return SpineRun.OpenRun(AliDwg, Lines)
    End Function

    ''' <summary>The drawing dump's lines of one object type.</summary>
    Private Shared Function Dumped(TypNam As String) As List(Of String)
        ' The type name must be followed by a space, so asking for LINE does not also return
        ' LWPOLYLINE lines. The list keeps dump order, which is why the tests index it: the
        ' drawing's own objects come first and new ones follow.
        Return HostRun.Run("DUMP").Split(CChar(vbLf)).Where(Function(L) L.StartsWith(TypNam & " ")).ToList
    End Function

    <Fact>
    Public Sub AliCnvEntNamesACurveAskingAgainForANameInUse()
        ' A1 is picked, then the name Main is refused because A0 already carries it, so Axis is
        ' given and then the begin station 5.
        Dim RunOut As String = AliRun("AliCnvEnt" & vbLf & "#A1" & vbLf & vbLf & "Main" & vbLf & "Axis" & vbLf & "5")
        Assert.Contains("DS> Alignment Main Exists !", RunOut)
        Assert.Contains("start=0,-20,0 end=0,20,0 x1001=DSMW_XDATA x1000=ALINAM¦Axis x1000=BEGSTA¦5", Dumped("LINE")(0))
    End Sub

    <Fact>
    Public Sub AliMakPolDrawsOffsetsRightPositiveWithoutTheAlignmentFields()
        ' A1 is refused first because it has no alignment data; A0 then gets offsets 10 and -10.
        Dim RunOut As String = AliRun("AliMakPol" & vbLf & "#A1" & vbLf & "#A0" & vbLf & "10" & vbLf & "-10" & vbLf)
        Assert.Contains("DS> Not an Alignment !", RunOut)
        Assert.Contains("DS> Offsets Created: 2", RunOut)
        Dim PlnLst As List(Of String) = Dumped("LWPOLYLINE")
        ' Right is positive: 10 to the right of the east-running leg is y=-10, and 10 to the right
        ' of the north-running leg is x=110, so the offsets meet at corner 110,-10. EndsWith
        ' proves no alignment fields follow the vertices; index 0 is A0 itself.
        Assert.EndsWith("v=0,-10 v=110,-10 v=110,100", PlnLst(1).TrimEnd)
        ' The -10 offset lies to the left, so it runs north of the first leg (y=10) and west of
        ' the second (x=90).
        Assert.EndsWith("v=0,10 v=90,10 v=90,100", PlnLst(2).TrimEnd)
    End Sub

    <Fact>
    Public Sub AliLabOfsLeavesLinkedLeadersSkippingPointsBeyond()
        ' -50,0 lies before station 1000 and is refused. Point 101 is B1 at 30,5, which is station
        ' 1000+30=1030 and offset -5, because north of an east-running leg is left.
        Dim RunOut As String = AliRun("AliLabOfs" & vbLf & "#A0" & vbLf & "-50,0" & vbLf & "101" & vbLf & "40,10" & vbLf)
        Assert.Contains("DS> Point Beyond the Alignment !", RunOut)
        Assert.Contains("DS> Station: 10+30.00  Offset: -5.00", RunOut)
        Dim LeaLin As String = Dumped("MULTILEADER").Single
        Assert.Contains("x1000=SO1 x1005=A0", LeaLin)
        ' The second word of the dump line is handle=…, and dropping its 7 characters leaves the
        ' handle.
        Dim LeaHnd As String = LeaLin.Split(" "c)(1).Substring(7)
        Assert.Equal("STA 10+30.00\POFF -5.00", SpineRun.Obj(Of MLeader)(LeaHnd).MText.Contents)
    End Sub

    <Fact>
    Public Sub AliPntInvGivesStationOffsetAndElevationOfPointsAndPicks()
        ' B2 at 104,50,3 lies on the north leg: station 1000+100+50=1150, offset +4 to the east
        ' (right), elevation 3. The pick 30,5 has no Z, so its elevation is 0.
        Dim RunOut As String = AliRun("AliPntInv" & vbLf & "#A0" & vbLf & "102" & vbLf & "30,5" & vbLf)
        Assert.Contains("DS> Station: 11+50.00  Offset: 4.00  Elevation: 3.00", RunOut)
        Assert.Contains("DS> Station: 10+30.00  Offset: -5.00  Elevation: 0.00", RunOut)
    End Sub

    <Fact>
    Public Sub AliPntRotTurnsPointsToTheAlignmentsDirection()
        ' The empty line ends the point selection.
        Assert.Contains("DS> Points Rotated: 1", AliRun("AliPntRot" & vbLf & "#A0" & vbLf & "#B2" & vbLf & vbLf))
        ' B2 is on the north-running leg, so it is turned by π/2.
        Assert.Contains("position=104,50,3 rotation=1.5707963267948966", Dumped("INSERT")(1))
    End Sub

    <Fact>
    Public Sub AliSnpPtsMovesPointsOntoTheAlignmentKeepingElevation()
        ' Each point drops to its foot on the nearest leg: B1 at 30,5,2 goes to 30,0,2, and B2 at
        ' 104,50,3 goes to 100,50,3. Z is unchanged.
        Assert.Contains("DS> Points Snapped: 2", AliRun("AliSnpPts" & vbLf & "#A0" & vbLf & "#B1 #B2" & vbLf & vbLf))
        Dim InsLst As List(Of String) = Dumped("INSERT")
        Assert.Contains("position=30,0,2", InsLst(0))
        Assert.Contains("position=100,50,3", InsLst(1))
    End Sub

    <Fact>
    Public Sub AliTagRelLinksStationOffsetBlocksAndFillsThem()
        ' Only B3 is a SOTAG block, so one object is tagged out of the two selected. B3 at 50,10
        ' is station 1050 and offset -10 (left).
        Assert.Contains("DS> Objects Tagged: 1", AliRun("AliTagRel" & vbLf & "#A0" & vbLf & "#B1 #B3" & vbLf & vbLf))
        Assert.Contains("x1000=SO1 x1005=A0", Dumped("INSERT")(2))
        ' Attribute values are written as ATTRIB lines, so the whole dump is searched rather than
        ' the INSERT lines.
        Dim AtrLst As String = HostRun.Run("DUMP")
        Assert.Contains("text=10+50.00 tag=STATION", AtrLst)
        Assert.Contains("text=-10.00 tag=OFFSET", AtrLst)
    End Sub

    <Fact>
    Public Sub AliZomStaCentresTheStationAskingAgainBeyondTheEnd()
        ' Station 2000 is past the end at 1200 and is asked again. 1150 is the point 100,50,
        ' reported as N (y) 50 and E (x) 100.
        Dim RunOut As String = AliRun("AliZomSta" & vbLf & "#A0" & vbLf & "2000" & vbLf & "1150")
        Assert.Contains("DS> Station Beyond the Alignment !", RunOut)
        Assert.Contains("DS> Station: 11+50.00  N: 50.00  E: 100.00", RunOut)
    End Sub

    <Fact>
    Public Sub So2AndSo3TypeThePointAtStationOffsetAndElevation()
        ' * With no command waiting, the typed-ahead point reaches the command line
        Assert.Contains("Command: 50,-5", AliRun("SO2" & vbLf & "#A0" & vbLf & "1050" & vbLf & "5"))
        ' An offset of -5 is to the left of the east leg, so it lands north at y=5, with 9 as the
        ' elevation.
        Assert.Contains("Command: 50,5,9", AliRun("SO3" & vbLf & "#A0" & vbLf & "1050" & vbLf & "-5" & vbLf & "9"))
    End Sub

    <Fact>
    Public Sub AliBlkPlcPlacesTurnedLinkedBlocksAtTheInterval()
        ' @name=value sets a dialog control and @Accept presses OK.
        Dim RunOut As String = AliRun("AliBlkPlc" & vbLf & "@BlkLst=SOTAG" & vbLf & "@IntVal=75" & vbLf & "@OfsVal=-3" & vbLf & "@Accept")
        ' * The start 1000, the multiples 1050 and 1125, the end 1200
        Assert.Contains("DS> Blocks Placed: 4", RunOut)
        Dim InsLst As List(Of String) = Dumped("INSERT")
        ' The dump holds B1 to B3 and then the four placed blocks, so index 5 is station 1125.
        ' That is 25 up the north leg; offset -3 to the left of north is west, giving 97,25. The
        ' block is turned to the leg and linked to A0.
        Assert.Contains("block=SOTAG position=97,25,0 rotation=1.5707963267948966 x1001=DSMW_UPDATE x1000=SO1 x1005=A0", InsLst(5))
        Assert.Contains("text=11+25.00 tag=STATION", HostRun.Run("DUMP"))
    End Sub

    <Fact>
    Public Sub AliDetRepTablesTheSegments()
        ' The table is inserted at 500,0, and @Cancel then closes the dialog.
        AliRun("AliDetRep" & vbLf & "@TbrTbl" & vbLf & "500,0" & vbLf & "@Cancel")
        Dim TblLin As String = Dumped("ACAD_TABLE").Single
        ' Row 1 is the first leg, from 10+00.00 to 11+00.00, 100 long and bearing due east; each
        ' quote is doubled inside the VB string.
        Assert.Contains("cell.1.0=1 cell.1.1=Line cell.1.2=10+00.00 cell.1.3=11+00.00 cell.1.4=100.00 cell.1.5=""N 90°00'00\"" E""", TblLin)
        Assert.Contains("cell.2.2=11+00.00 cell.2.3=12+00.00", TblLin)
    End Sub

    <Fact>
    Public Sub AliLabEdgWritesEdgeOffsetsWhereSectionsCrossThem()
        Dim RunOut As String = AliRun("AliLabEdg" & vbLf & "@Accept" & vbLf & "@EdgSel" & vbLf & "#C1 #C2" & vbLf & vbLf &
                                      "@IntVal=40" & vbLf & "@WidVal=20" & vbLf & "@Accept")
        Assert.Contains("DS> Choose an alignment and edges", RunOut)
        ' * Stations 1000, 1040, 1080 cross both edges; past the corner the sections run east-west
        Assert.Contains("DS> Edge Labels: 6", RunOut)
        Dim TxtLst As List(Of String) = Dumped("MTEXT")
        ' Station 1040 is the third section, so its labels are texts 2 and 3. C1 is crossed at
        ' 40,5, where Z is 10+0.4×10=14 and the offset is -5 (left); C2 is crossed at 40,-5,1 with
        ' offset 5.
        Assert.Contains("location=40,5,14 height=1 attachment=BottomCenter contents=-5.00", TxtLst(2))
        Assert.Contains("location=40,-5,1 height=1 attachment=BottomCenter contents=5.00", TxtLst(3))
    End Sub

    <Fact>
    Public Sub AliPntAddAddsPointsByStationOffsetRefusingBeyondAndTaken()
        ' Station 1050 with offset 5 to the right of the east leg is 50,-5, and it takes number
        ' 103 after 101 and 102. Station 5000 is refused, and then number 101 is refused because
        ' B1 holds it.
        Dim RunOut As String = AliRun("AliPntAdd" & vbLf & "@StaVal=1050" & vbLf & "@OfsVal=5" & vbLf & "@ElvVal=7" & vbLf & "@DesVal=CL" & vbLf & "@AddPnt" & vbLf &
                                      "@StaVal=5000" & vbLf & "@AddPnt" & vbLf & "@PntNum=101" & vbLf & "@StaVal=1060" & vbLf & "@AddPnt" & vbLf & "@Cancel")
        Assert.Contains("DS> Point: 103  N: -5.00  E: 50.00  Z: 7.00", RunOut)
        Assert.Contains("DS> Station Beyond the Alignment !", RunOut)
        Assert.Contains("DS> Point 101 Exists !", RunOut)
        ' The three drawing inserts plus the one point added.
        Assert.Equal(4, Dumped("INSERT").Count)
    End Sub

    <Fact>
    Public Sub AliPntImpReadsStationOffsetLinesSkippingBadBeyondAndTaken()
        Dim FilNam As String = Path.Combine(Path.GetTempPath, "ali_import.txt")
        ' Fields may be split by commas, spaces or tabs. The bad line, station 5000 (beyond the
        ' end) and the taken number 101 make up the three lines skipped.
        File.WriteAllText(FilNam, "301,1010,5,12.5,TOP" & vbLf & "302 1150" & vbTab & "-2 13" & vbLf & "bad,line,x,y" & vbLf & "303,5000,0,1" & vbLf & "101,1000,0,0")
        Dim RunOut As String = AliRun("AliPntImp" & vbLf & "@FilNam=" & FilNam & vbLf & "@GrpNam=SO" & vbLf & "@Accept")
        Assert.Contains("DS> Points Imported: 2  Lines Skipped: 3", RunOut)
        Dim InsLst As List(Of String) = Dumped("INSERT")
        ' Point 301: station 1010 with offset 5 is 10,-5 at Z 12.5. Point 302: station 1150 with
        ' offset -2 is west of the north leg, 98,50.
        Assert.Contains("position=10,-5,12.5", InsLst(3))
        Assert.Contains("position=98,50,13", InsLst(4))
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        ' The group is read inside a transaction on the active drawing.
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Assert.Equal(2, Points.GetGroup("SO").Count)
        End Using
    End Sub

    <Fact>
    Public Sub AliSetPrpRenamesAndRestationsRefusingAnEmptyName()
        ' The first Accept with an empty name is refused with the message; the second renames to
        ' Road A with begin station 2000.
        Dim RunOut As String = AliRun("AliSetPrp" & vbLf & "@AliNam=" & vbLf & "@Accept" & vbLf & "@AliNam=Road A" & vbLf & "@BegSta=2000" & vbLf & "@Accept")
        Assert.Contains("DS> Choose an alignment and give it a name", RunOut)
        ' The dump quotes a value that contains a space.
        Assert.Contains("x1000=""ALINAM¦Road A"" x1000=BEGSTA¦2000", Dumped("LWPOLYLINE").Single)
    End Sub

    <Fact>
    Public Sub AliSmpFigAddsPointsOnFiguresAtTheirElevationNamedByFigure()
        Dim RunOut As String = AliRun("AliSmpFig" & vbLf & "@FigSel" & vbLf & "#C1 #C2" & vbLf & vbLf & "@IntVal=50" & vbLf & "@WidVal=20" & vbLf & "@Accept")
        Assert.Contains("DS> Sample Points: 4", RunOut)
        Dim DmpTxt As String = HostRun.Run("DUMP")
        ' * At station 1050 the 3D figure rises from 10 to 20 halfway: 15; the line without a name gives its layer
        Assert.Contains("position=50,5,15", DmpTxt)
        Assert.Contains("text=EdgeL tag=DESC", DmpTxt)
        Assert.Contains("text=EOP tag=DESC", DmpTxt)
    End Sub

    <Fact>
    Public Sub AliStaCenTicksAndWritesTheStations()
        ' Interval 50 over stations 1000 to 1200 gives 1000, 1050, 1100, 1150 and 1200.
        Assert.Contains("DS> Stations: 5", AliRun("AliStaCen" & vbLf & "@IntVal=50" & vbLf & "@TikLen=4" & vbLf & "@Accept"))
        Assert.Contains("start=50,-2,0 end=50,2,0", Dumped("LINE")(3))
        ' The label sits at the tick's end, turned π/2; text 0 is station 1000.
        Assert.Contains("location=50,2,0 height=1 rotation=1.5707963267948966 attachment=MiddleLeft contents=10+50.00", Dumped("MTEXT")(1))
    End Sub

End Class
