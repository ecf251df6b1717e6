Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa
Imports DotNetSupp

''' <summary>
''' The survey point commands of AppCommand that PntCmdUtils carries, by their real names, on a
''' drawing of four points (1 at 0,0,10 IP; 2 at 100,0,20 IP; 3 at 100,100,30 TREE; 4 at 0,100,40 TREE).
''' </summary>
Public Class PointCommandTests

    ''' <summary>
    ''' Each INSERT of PNT carries a POINT and a DESC attribute for its number and description. Its
    ''' insertion Z is the point's elevation.
    ''' </summary>
    Private Const PntDwg As String =
        "BLOCK handle=50 name=PNT" & vbLf & "CIRCLE owner=50 center=0,0,0 radius=0.25" & vbLf &
        "ATTDEF owner=50 tag=POINT prompt=Point text=1 position=0.5,0.5,0 height=0.5" & vbLf &
        "ATTDEF owner=50 tag=DESC prompt=Desc text=X position=0.5,-1,0 height=0.5" & vbLf &
        "INSERT handle=2A block=PNT position=0,0,10" & vbLf & "ATTRIB owner=2A tag=POINT text=1 position=0.5,0.5,10 height=0.5" & vbLf &
        "ATTRIB owner=2A tag=DESC text=IP position=0.5,-1,10 height=0.5" & vbLf &
        "INSERT handle=2B block=PNT position=100,0,20" & vbLf & "ATTRIB owner=2B tag=POINT text=2 position=100.5,0.5,20 height=0.5" & vbLf &
        "ATTRIB owner=2B tag=DESC text=IP position=100.5,-1,20 height=0.5" & vbLf &
        "INSERT handle=2C block=PNT position=100,100,30" & vbLf & "ATTRIB owner=2C tag=POINT text=3 position=100.5,100.5,30 height=0.5" & vbLf &
        "ATTRIB owner=2C tag=DESC text=TREE position=100.5,99,30 height=0.5" & vbLf &
        "INSERT handle=2D block=PNT position=0,100,40" & vbLf & "ATTRIB owner=2D tag=POINT text=4 position=0.5,100.5,40 height=0.5" & vbLf &
        "ATTRIB owner=2D tag=DESC text=TREE position=0.5,99,40 height=0.5"

    ''' <summary>Runs script lines on the four points (and extra object lines), no number set ahead, no description or elevation prompts.</summary>
    Private Shared Function RunPnt(Lines As String, Optional ExtDwg As String = "") As String
        ' Zero leaves no number set ahead; the tests then expect new points to be numbered from 5
        ' in this drawing.
        GenRegistry.RegPutValue("TaltaZa", "PntSetNxt", "NxtNum", 0)
        ' Prompts are off so scripts need no answers for description or elevation. The one test
        ' that turns them on sets them back off.
        MapDefault.Current.PntPmtDes = False
        MapDefault.Current.PntPmtElv = False
        ' Each | becomes a line feed and one more is added at the end, so || gives an empty line
        ' that ends a selection. Extra object lines are appended after the four points.
        Return SpineRun.OpenRun(PntDwg & If(ExtDwg = "", "", vbLf & ExtDwg), Lines.Replace("|", vbLf) & vbLf)
    End Function

    ''' <summary>The survey points of the drawing by number (the first of a number).</summary>
    Private Shared Function PntNow() As Dictionary(Of String, SurveyPoint)
        ' Points sharing a number are grouped and the first one kept, so ToDictionary does not
        ' throw when a test adds a duplicate number.
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Return Points.GetAll.GroupBy(Function(SurPnt) SurPnt.Point).ToDictionary(Function(PntGrp) PntGrp.Key, Function(PntGrp) PntGrp.First)
        End Using
    End Function

    ''' <summary>The model-space entities of a type.</summary>
    Private Shared Function Ents(Of T As Entity)() As List(Of T)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' OfType both filters and casts, so an empty list means model space holds nothing of
            ' that type.
            Return SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(EntOid) EntOid.GetObject(OpenMode.ForRead)).OfType(Of T).ToList
        End Using
    End Function

    Private Shared Sub AssertAt(SurPnt As SurveyPoint, X As Double, Y As Double, Z As Double)
        ' Compares within 0.0001 on each axis and shows the actual location on failure.
        Assert.True(SurPnt.Location.IsEqualTo(New Point3d(X, Y, Z), New Tolerance(0.0001, 0.0001)), SurPnt.Location.ToString)
    End Sub

    ' ------------------------------------------------------------------ input

    <Fact>
    Public Sub PntSetNxtNumbersTheNextPointsAndRefusesATakenNumber()
        ' 3 is refused because point 3 exists; 50 is accepted. The single point PntAddInt puts
        ' half way between points 1 and 2 is therefore numbered 50.
        Dim CmdOut As String = RunPnt("PntSetNxt|3|PntSetNxt|50|PntAddInt|1|2|Count|1|")
        Assert.Contains("DS> Point Number 3 Exists !", CmdOut)
        Assert.Contains("DS> Added 1 Point(s): 50", CmdOut)
        ' Half way from 0,0,10 to 100,0,20 is 50,0,15.
        AssertAt(PntNow()("50"), 50, 0, 15)
    End Sub

    <Fact>
    Public Sub Pn2AndPn3AnswerAWaitingPointPromptByNumber()
        ' * Transparent 'PN3 / 'PN2 at LINE's prompts (needs the host's transparent commands)
        Dim CmdOut As String = RunPnt("LINE|'PN3|2|'PN2|3|'PN2|77|*CANCEL*")
        Assert.Contains("DS> Point 77 Not Found !", CmdOut)
        Dim NewLin As Line = Assert.Single(Ents(Of Line)())
        ' 'PN3 keeps point 2's elevation of 20.
        Assert.Equal(New Point3d(100, 0, 20), NewLin.StartPoint)
        ' 'PN2 gives point 3 at 100,100 with z 0 instead of its 30.
        Assert.Equal(New Point3d(100, 100, 0), NewLin.EndPoint)
    End Sub

    <Fact>
    Public Sub HppReportsThePointUnderATypedCursorWhileOn()
        ' Set for this test only. The symbol name and the hover switch are both reset in Finally
        ' so later tests do not inherit them.
        MapDefault.Current.PntSymNam = "PNT"
        Try
            ' Before HPP, a typed 100,100 is an unknown command; after HPP it reports point 3. The
            ' second HPP turns hovering off, so 100,0 is unknown again.
            Dim CmdOut As String = RunPnt("100,100|HPP|100,100|HPP|100,0")
            Assert.Contains("Unknown command ""100,100""", CmdOut)
            Assert.Contains("DS> Hover Point Pump ... Enabled.", CmdOut)
            Assert.Contains("DS> Point: 3  N: 100.000  E: 100.000  Z: 30.000  D: TREE", CmdOut)
            Assert.Contains("Unknown command ""100,0""", CmdOut)
        Finally
            MapDefault.Current.PntSymNam = Nothing
            AppSupport.AppHovPnt = False
        End Try
    End Sub

    ' ------------------------------------------------------------------ add

    <Fact>
    Public Sub PntAddCenAddsPointsAtClosedObjectsOnly()
        ' The extra objects are a closed 20 × 10 rectangle at elevation 5, a circle at z 2, and an
        ' open two-vertex polyline that gets no point.
        Dim CmdOut As String = RunPnt("PntAddCen|ALL||", "LWPOLYLINE v=10,10 v=30,10 v=30,20 v=10,20 closed=1 elevation=5" & vbLf &
                                       "CIRCLE center=50,50,2 radius=3" & vbLf & "LWPOLYLINE v=0,0 v=5,5")
        Assert.Contains("DS> Added 2 Point(s): 5-6", CmdOut)
        Dim PntDic As Dictionary(Of String, SurveyPoint) = PntNow()
        ' The rectangle's centre is 20,15, at its elevation 5.
        AssertAt(PntDic("5"), 20, 15, 5)
        AssertAt(PntDic("6"), 50, 50, 2)
    End Sub

    <Fact>
    Public Sub PntAddIntGradesElevationsBySpacing()
        ' Spacing 40 along a 100-long line gives stations 40 and 80. Z rises from 10 to 20 in
        ' proportion, giving 14 and 18.
        Dim CmdOut As String = RunPnt("PntAddInt|1|2|Spacing|40|")
        Assert.Contains("DS> Added 2 Point(s): 5-6", CmdOut)
        AssertAt(PntNow()("5"), 40, 0, 14)
        AssertAt(PntNow()("6"), 80, 0, 18)
    End Sub

    <Fact>
    Public Sub PntAddLinAddsPointsAtDistancesAlongTheLine()
        RunPnt("PntAddLin|1|3|50|||")
        Dim HlfDst As Double = 50 / Math.Sqrt(2)
        AssertAt(PntNow()("5"), HlfDst, HlfDst, 10 + 20 * 50 / (100 * Math.Sqrt(2)))
    End Sub

    <Fact>
    Public Sub PntAddOfsAddsPointsRightAndLeftOfTheBaseline()
        ' Stations 10 and 20 lie along 1→2, heading east. Offset 5 lands at y = −5, on the right;
        ' offset −5 lands at y = 5, on the left. Z is interpolated as 11 and 12.
        RunPnt("PntAddOfs|1|2|10|5|20|-5||")
        AssertAt(PntNow()("5"), 10, -5, 11)
        AssertAt(PntNow()("6"), 20, 5, 12)
    End Sub

    <Fact>
    Public Sub PntAddSlpRaisesByTheSlopeOverTheDistance()
        ' The point is 50 east of point 1, with −10 taken as a percent: z = 10 − 0.10 × 50 = 5.
        RunPnt("PntAddSlp|1|Azimuth|90|-10|50||")
        AssertAt(PntNow()("5"), 50, 0, 5)
    End Sub

    <Fact>
    Public Sub NewPointsAskDescriptionAndElevationWhenTheSettingsSaySo()
        ' Set here directly, because RunPnt turns both prompts off.
        GenRegistry.RegPutValue("TaltaZa", "PntSetNxt", "NxtNum", 0)
        MapDefault.Current.PntPmtDes = True
        MapDefault.Current.PntPmtElv = True
        Try
            ' * A single new point asks both, a run of points only the description
            SpineRun.OpenRun(PntDwg, "PntIntPts" & vbLf & "1" & vbLf & "3" & vbLf & "2" & vbLf & "4" & vbLf & vbLf & "MH 12" & vbLf & "99.5" & vbLf &
                             "PntAddInt" & vbLf & "1" & vbLf & "2" & vbLf & "Count" & vbLf & "1" & vbLf & vbLf & "EP" & vbLf)
        Finally
            ' Both are set back to False, the state RunPnt gives every other test.
            MapDefault.Current.PntPmtDes = False
            MapDefault.Current.PntPmtElv = False
        End Try
        AssertAt(PntNow()("5"), 50, 50, 99.5)
        Assert.Equal("MH 12", PntNow()("5").RawDescription)
        ' No elevation was asked for this point, so it is interpolated: 15, half way between 10
        ' and 20.
        AssertAt(PntNow()("6"), 50, 0, 15)
        Assert.Equal("EP", PntNow()("6").RawDescription)
    End Sub

    ' ------------------------------------------------------------------ intersections

    <Fact>
    Public Sub PntIntBrgMeetsTwoBearings()
        ' The bearings meet at 50,50, and the new point keeps point 1's elevation of 10.
        RunPnt("PntIntBrg|1|Bearing|145|2|Bearing|445|")
        AssertAt(PntNow()("5"), 50, 50, 10)
    End Sub

    <Fact>
    Public Sub PntIntBrdKeepsTheChosenSolution()
        Dim CmdOut As String = RunPnt("PntIntBrd|1|Azimuth|90|3|100|")
        ' * Azimuth 90 from point 1 meets the circle about point 3 only where it touches it
        Assert.Contains("DS> Added 1 Point(s): 5", CmdOut)
        ' The circle of radius 100 about 100,100 touches y = 0 only at 100,0, so exactly one point
        ' is added.
        AssertAt(PntNow()("5"), 100, 0, 10)
    End Sub

    <Fact>
    Public Sub PntIntDisOffersBothSolutions()
        Dim CmdOut As String = RunPnt("PntIntDis|1|50|2|80|Second|")
        ' For circles of 50 about 0,0 and 80 about 100,0: x = (50² − 80² + 100²) / 200 = 30.5 and
        ' y = ±√(50² − 30.5²) ≈ ±39.620.
        Assert.Contains("DS> First: 30.500,39.620  Second: 30.500,-39.620", CmdOut)
        ' Second picks the negative y, and only that one point is added.
        Assert.Equal(5, PntNow().Count)
        AssertAt(PntNow()("5"), 30.5, -39.62007, 10)
        ' Two circles of radius 10 with centres 100 apart cannot meet.
        Assert.Contains("Do Not Meet", RunPnt("PntIntDis|1|10|2|10"))
    End Sub

    <Fact>
    Public Sub PntIntPtsMeetsTheDiagonals()
        RunPnt("PntIntPts|1|3|2|4|")
        ' z 20 is half way along 1→3 (10 to 30); half way along 2→4 would give 30.
        AssertAt(PntNow()("5"), 50, 50, 20)
    End Sub

    ' ------------------------------------------------------------------ convert

    <Fact>
    Public Sub PntCnvExpLeavesTheSymbolAndTextsInPlaceOfThePoint()
        Dim CmdOut As String = RunPnt("PntCnvExp|#2A||")
        ' The three objects are the symbol's circle and the two texts left by the attributes.
        Assert.Contains("DS> Exploded 1 Points into 3 Objects", CmdOut)
        Assert.False(PntNow().ContainsKey("1"))
        ' Attribute references are filtered out so only the new texts count: the number 1 and the
        ' description IP.
        Assert.Equal({"1", "IP"}, Ents(Of DBText)().Where(Function(CurTxt) Not TypeOf CurTxt Is AttributeReference).Select(Function(CurTxt) CurTxt.TextString).OrderBy(Function(S) S))
    End Sub

    <Fact>
    Public Sub PntCnvLayPutsPointsOnDescriptionLayers()
        ' Each layer is the SRV_ prefix plus the description, so IP and TREE give two layers for
        ' four points.
        Dim CmdOut As String = RunPnt("PntCnvLay|ALL||SRV_")
        Assert.Contains("DS> 4 Points on 2 Layers: SRV_IP,SRV_TREE", CmdOut)
        Assert.Equal("SRV_TREE", Obj(Of BlockReference)("2C").Layer)
    End Sub

    <Fact>
    Public Sub PntCnvLeaAddsPointsAtLeaderArrowsDescribedByTheirText()
        ' * PntLabNea writes the multileaders this converts
        Dim CmdOut As String = RunPnt("PntLabNea|90,90|||PntCnvLea|ALL||9|Yes")
        Assert.Contains("DS> Labelled Point 3", CmdOut)
        Assert.Contains("DS> Added 1 Point(s): 9", CmdOut)
        Dim NewPnt As SurveyPoint = PntNow()("9")
        ' The new point sits at the arrow, which is point 3's location including its elevation.
        AssertAt(NewPnt, 100, 100, 30)
        Assert.Equal("3", NewPnt.RawDescription)
        Assert.Empty(Ents(Of MLeader)())
    End Sub

    <Fact>
    Public Sub PntCnvNodAddsPointsAtNodes()
        ' Points are numbered from 1000. The final No keeps both node objects in the drawing.
        Dim CmdOut As String = RunPnt("PntCnvNod|ALL||1000|No", "POINT position=5,5,1" & vbLf & "POINT position=6,6,2")
        Assert.Contains("DS> Added 2 Point(s): 1000-1001", CmdOut)
        AssertAt(PntNow()("1001"), 6, 6, 2)
        Assert.Equal(2, Ents(Of DBPoint)().Count)
    End Sub

    ' ------------------------------------------------------------------ draw

    <Fact>
    Public Sub PntDrwLinDrawsThroughARangeAndNamesTheMissing()
        ' The range 4-1 is walked downward; 9 is reported missing and skipped.
        Dim CmdOut As String = RunPnt("PntDrwLin|4-1,9|3dpoly")
        Assert.Contains("DS> Points Not Found: 9", CmdOut)
        Assert.Contains("DS> Drew Linework Through 4 Points: 1-4", CmdOut)
        Dim NewPly As Polyline3d = Assert.Single(Ents(Of Polyline3d)())
        ' The polyline starts at point 4 and ends at point 1, the order in which the range was
        ' typed.
        Assert.Equal(New Point3d(0, 100, 40), NewPly.StartPoint)
        Assert.Equal(New Point3d(0, 0, 10), NewPly.EndPoint)
    End Sub

    <Fact>
    Public Sub PntDrwWrpDrawsTheOutlineAroundPoints()
        ' The four points' outline is the 100 × 100 square, area 10000.
        Dim CmdOut As String = RunPnt("PntDrwWrp|ALL||500")
        Assert.Contains("DS> Wrapped 4 Points: 1 Outline(s), 4 Vertices", CmdOut)
        Dim NewPln As Polyline = Assert.Single(Ents(Of Polyline)())
        Assert.True(NewPln.Closed)
        Assert.Equal(10000, NewPln.Area, 6)
    End Sub

    ' ------------------------------------------------------------------ edit

    <Fact>
    Public Sub PntEdtAttSetsTheTagOnSelectedPoints()
        ' The typed tag desc sets DESC. NOTE exists on no point, so the second run changes
        ' nothing.
        Dim CmdOut As String = RunPnt("PntEdtAtt|#2A #2B||desc|FENCE POST|PntEdtAtt|#2C||NOTE|X")
        Assert.Contains("DS> Attribute DESC Set on 2 Points", CmdOut)
        Assert.Contains("DS> No Point Has Attribute NOTE !", CmdOut)
        Assert.Equal("FENCE POST", PntNow()("2").RawDescription)
    End Sub

    <Fact>
    Public Sub PntEdtAvgAddsThePointAtTheAverage()
        Dim CmdOut As String = RunPnt("PntEdtAvg|ALL||")
        ' The mean is x = y = 50 and z = (10 + 20 + 30 + 40) / 4 = 25. Each point lies √(50² +
        ' 50²) ≈ 70.711 from that mean, which is the RMS.
        Assert.Contains("DS> Average of 4 Points: N 50.000  E 50.000  Z 25.000  RMS 70.711", CmdOut)
        AssertAt(PntNow()("5"), 50, 50, 25)
    End Sub

    <Fact>
    Public Sub PntEdtDupErasesTheLaterOfCoincidentPoints()
        ' 2E repeats number 2 and lies 0.0001 from point 3 at 100,100.
        Dim CmdOut As String = RunPnt("PntEdtDup|Yes", "INSERT handle=2E block=PNT position=100,100.0001,5" & vbLf & "ATTRIB owner=2E tag=POINT text=2 position=0,0,0 height=0.5")
        Assert.Contains("DS> Duplicate Numbers: 2", CmdOut)
        Assert.Contains("DS> Coincident Points: 2-3 at 100.000,100.000", CmdOut)
        Assert.Contains("DS> Erased 1 Duplicate Points", CmdOut)
        ' * Point 3 (2C) goes, the coincident point numbered 2 stays
        Assert.False(PntNow().ContainsKey("3"))
        ' Y > 100 counts only 2E, since 2C and 2D sit at exactly 100. So the coincident point kept
        ' is 2E.
        Assert.Equal(1, Ents(Of BlockReference)().Where(Function(BlkRef) BlkRef.Position.Y > 100).Count)
        ' * The erased point's attributes went with it: the saved drawing opens again
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "pntdup_saved.dwg")
        ' The drawing is saved and reopened with no error shown.
        Assert.DoesNotContain("Error", HostRun.Run("SAVEAS " & DwgFil & vbLf & "OPEN " & DwgFil))
        ' After reopening, point 3 is still gone.
        Assert.False(PntNow().ContainsKey("3"))
    End Sub

    <Fact>
    Public Sub PntEdtElvShiftsElevationsAndTheirAttribute()
        ' Relative −2.5 applies to points 1 and 2 only.
        RunPnt("PntEdtElv|#2A #2B||Relative|-2.5")
        AssertAt(PntNow()("1"), 0, 0, 7.5)
        AssertAt(PntNow()("2"), 100, 0, 17.5)
    End Sub

    <Fact>
    Public Sub PntEdtPrpChangesNumberDescriptionElevationButNoTakenNumber()
        ' Renumbering 2B to 3 is refused. The second run sets number 7, the description and
        ' elevation 22.5. In the output N is the y value and E the x value.
        Dim CmdOut As String = RunPnt("PntEdtPrp|#2B|3|PntEdtPrp|#2B|7|NEW DESC|22.5")
        Assert.Contains("DS> Point Number 3 Exists !", CmdOut)
        Assert.Contains("DS> Point: 7  N: 0.000  E: 100.000  Z: 22.500  D: NEW DESC", CmdOut)
        Assert.Equal("NEW DESC", PntNow()("7").RawDescription)
    End Sub

    <Fact>
    Public Sub PntEdtRenRenumbersInNumberOrderAvoidingOtherPoints()
        ' * The second time the previous selection is taken again
        Dim CmdOut As String = RunPnt("PntEdtRen|#2D #2C||1|PntEdtRen|P||3")
        Assert.Contains("DS> Point Number 1 Exists !", CmdOut)
        Assert.Contains("DS> Renumbered 2 Points: 3-4 -> 3-4", CmdOut)
        ' In a fresh drawing, numbering follows point-number order rather than selection order: 2C
        ' (point 3) becomes 30 and 2D (point 4) becomes 31.
        RunPnt("PntEdtRen|#2D #2C||30")
        AssertAt(PntNow()("30"), 100, 100, 30)
        AssertAt(PntNow()("31"), 0, 100, 40)
    End Sub

    <Fact>
    Public Sub PntEdtRotTurnsSymbolAndAttributesAboutTheInsertion()
        RunPnt("PntEdtRot|#2A||90")
        Dim BlkRef As BlockReference = Obj(Of BlockReference)("2A")
        ' 90° is stored as π/2 radians.
        Assert.Equal(Math.PI / 2, BlkRef.Rotation, 6)
        Dim AtrPos As Point3d
        Using ActTrn As Transaction = BlkRef.Database.TransactionManager.StartTransaction
            AtrPos = BlkRef.AttributeCollection.Cast(Of ObjectId).Select(Function(AtrOid) CType(AtrOid.GetObject(OpenMode.ForRead), AttributeReference)).First(Function(CurAtr) CurAtr.Tag = "POINT").Position
        End Using
        ' The POINT attribute at offset 0.5,0.5 from 0,0,10 turns 90° counter-clockwise to
        ' −0.5,0.5.
        Assert.True(AtrPos.IsEqualTo(New Point3d(-0.5, 0.5, 10), New Tolerance(0.0001, 0.0001)), AtrPos.ToString)
    End Sub

    <Fact>
    Public Sub PntEdtSclScalesTheSymbols()
        Dim CmdOut As String = RunPnt("PntEdtScl|#2A #2B||4")
        Assert.Contains("DS> Scaled 2 Points to 4.000", CmdOut)
        Assert.Equal(4.0, Obj(Of BlockReference)("2B").ScaleFactors.X)
        ' Only the chosen symbols change, so 2C keeps scale 1.
        Assert.Equal(1.0, Obj(Of BlockReference)("2C").ScaleFactors.X)
    End Sub

    <Fact>
    Public Sub PntEdtSnpMovesPointsOntoTheCurveKeepingElevations()
        ' Points 3 and 4, both at y = 100, drop onto the line y = 50, each moving 50.
        Dim CmdOut As String = RunPnt("PntEdtSnp|#2C #2D||#40", "LINE handle=40 start=-10,50,0 end=110,50,0")
        Assert.Contains("DS> Snapped 2 Points, Largest Move 50.000", CmdOut)
        ' Point 3 keeps its elevation of 30.
        AssertAt(PntNow()("3"), 100, 50, 30)
    End Sub

    <Fact>
    Public Sub PntGrpCmdAddsRemovesAndListsGroups()
        ' All four points are added to Trees, points 1 and 2 are removed, the groups are listed,
        ' and a removal from a group that does not exist is tried.
        Dim CmdOut As String = RunPnt("PntGrpCmd|Add|Trees|ALL||PntGrpCmd|Remove|Trees|#2A #2B||PntGrpCmd|List|PntGrpCmd|Remove|None")
        Assert.Contains("DS> Group Trees: 4 Points", CmdOut)
        ' After the removal, points 3 and 4 remain.
        Assert.Contains("DS> Group Trees: 2 Points: 3-4", CmdOut)
        Assert.Contains("DS> Group None Not Found !", CmdOut)
    End Sub

    ' ------------------------------------------------------------------ inquire

    <Fact>
    Public Sub PntInqHypShowsThePointsHyperlinks()
        ' RunPnt splits only the script lines on |, so the pipes inside extra object 2E's
        ' hyperlink survive. 2E is numbered 8; point 1 (2A) has no hyperlink.
        Dim CmdOut As String = RunPnt("PntInqHyp|#2E|PntInqHyp|#2A",
                                      "INSERT handle=2E block=PNT position=50,50,0 hyperlink=""photo1.jpg|Photo of IP|""" & vbLf & "ATTRIB owner=2E tag=POINT text=8 position=0,0,0 height=0.5")
        Assert.Contains("DS> Point 8 Hyperlink: photo1.jpg [Photo of IP]", CmdOut)
        Assert.Contains("DS> Point 1 Has No Hyperlink", CmdOut)
    End Sub

    <Fact>
    Public Sub PntInqInvReportsBearingDistancesAndSlopeFromPointToPoint()
        ' The previous azimuth setting is saved and restored in Finally, so this test prints
        ' quadrant bearings without changing other tests.
        Dim OldAzi As Boolean = MapDefault.Current.GenUseAzi
        MapDefault.Current.GenUseAzi = False
        Dim CmdOut As String
        Try
            ' The inverse runs from 1 to 3, then from 3 to 4.
            CmdOut = RunPnt("PntInqInv|1|3|4|")
        Finally
            MapDefault.Current.GenUseAzi = OldAzi
        End Try
        ' From 1 to 3 is 100 east and 100 north: 141.421 at N 45° E. A rise of 20 gives √(141.421²
        ' + 20²) ≈ 142.829 and a slope of 20 / 141.421 ≈ 14.14%.
        Assert.Contains("DS> Bearing: N 45°00'00"" E  Distance: 141.421  Slope Distance: 142.829  Elev Diff: 20.000  Slope: 14.14%", CmdOut)
        ' From 3 to 4 is 100 due west.
        Assert.Contains("DS> Bearing: S 90°00'00"" W  Distance: 100.000", CmdOut)
    End Sub

    <Fact>
    Public Sub PntInqLstListsPointsInNumberOrder()
        Dim CmdOut As String = RunPnt("PntInqLst|#2C #2A||")
        ' The points are selected as 3 then 1, but listed as 1 then 3.
        Assert.Matches("DS> Point: 1  N: 0.000  E: 0.000  Z: 10.000  D: IP\s+DS> Point: 3  N: 100.000  E: 100.000  Z: 30.000  D: TREE\s+DS> 2 Points Listed", CmdOut)
    End Sub

    <Fact>
    Public Sub PntInqSelSelectsByDescriptionPattern()
        ' tr* matches TREE regardless of case, selecting points 3 and 4.
        Dim CmdOut As String = RunPnt("PntInqSel|Description|tr*")
        Assert.Contains("DS> 2 Points Selected: 3-4", CmdOut)
        ' The matched points are left as the editor's implied selection.
        Assert.Equal(2, Application.DocumentManager.MdiActiveDocument.Editor.SelectImplied.Value.Count)
    End Sub

    <Fact>
    Public Sub PntInqStaReportsCountNumbersAndRanges()
        Dim CmdOut As String = RunPnt("PntInqSta")
        Assert.Contains("DS> Points: 4", CmdOut)
        Assert.Contains("DS> Numbers: 1-4", CmdOut)
        Assert.Contains("DS> Next Number: 5", CmdOut)
        Assert.Contains("DS> Elevation: 10.000 to 40.000", CmdOut)
        ' All four points use the PNT block.
        Assert.Contains("DS> Symbol PNT: 4 Points", CmdOut)
    End Sub

    <Fact>
    Public Sub PntInqZomCentresTheViewOnThePoint()
        Dim CmdOut As String = RunPnt("PntInqZom|3|PntInqZom|99")
        Assert.Contains("DS> Point 99 Not Found !", CmdOut)
        ' The view centre is point 3's x and y; the failed zoom to 99 leaves the view there.
        Assert.Equal(New Point3d(100, 100, 0), CType(Application.GetSystemVariable("VIEWCTR"), Point3d))
    End Sub

    <Fact>
    Public Sub PntLabNeaLabelsTheNearestPoint()
        RunPnt("PntLabNea|5,95|")
        Dim NewMld As MLeader = Assert.Single(Ents(Of MLeader)())
        ' The label text is the number, a paragraph break (\P), then the description.
        Assert.Equal("4\PTREE", NewMld.MText.Contents)
        ' The arrow sits on point 4, including its elevation of 40.
        Assert.Equal(New Point3d(0, 100, 40), NewMld.GetFirstVertex(0))
    End Sub

End Class
