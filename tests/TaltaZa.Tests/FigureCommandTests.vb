Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa
Imports DotNetSupp

''' <summary>
''' The figure (FIG) commands of AppCommand that FigCmdUtils, its Vertex class and the figure
''' dialogs carry, through their real names.
''' </summary>
Public Class FigureCommandTests

    ''' <summary>A surface G of two triangles over 100 x 100: flat at 10, or the plane z = x.</summary>
    Private Shared Function SurDwg(Optional Sloped As Boolean = False) As String
        ' Corners run 0,0 then 100,0 then 100,100 then 0,100, so the sloped list 0, 100, 100, 0
        ' puts each corner's elevation equal to its x and gives the plane z = x.
        Dim ElvTxt As String() = If(Sloped, {"0", "100", "100", "0"}, {"10", "10", "10", "10"})
        ' The block's comments field carries AppSupport.AppSurBlk, and each 3DFACE repeats its
        ' third vertex as its fourth, so the two faces are triangles split along the diagonal from
        ' 0,0 to 100,100.
        Return "BLOCK handle=50 name=G comments=""" & AppSupport.AppSurBlk & """" & vbLf &
               "3DFACE owner=50 v=0,0," & ElvTxt(0) & " v=100,0," & ElvTxt(1) & " v=100,100," & ElvTxt(2) & " v=100,100," & ElvTxt(2) & vbLf &
               "3DFACE owner=50 v=0,0," & ElvTxt(0) & " v=100,100," & ElvTxt(2) & " v=0,100," & ElvTxt(3) & " v=0,100," & ElvTxt(3)
    End Function

    ''' <summary>Survey point blocks: number, position and description each.</summary>
    Private Shared Function PntDwg(ParamArray PntLst As String()) As String
        Dim DwgTxt As String = "BLOCK handle=51 name=PNT" & vbLf & "CIRCLE owner=51 center=0,0,0 radius=0.25" & vbLf &
                               "ATTDEF owner=51 tag=POINT prompt=Point text=1 position=0.5,0.5,0 height=0.5" & vbLf &
                               "ATTDEF owner=51 tag=DESC prompt=Desc text=X position=0.5,-1,0 height=0.5"
        ' Each entry is "number x,y,z description" split on single spaces, so none of its three
        ' parts may hold a space.
        For PntIdx As Integer = 0 To PntLst.Length - 1
            Dim PrtLst As String() = PntLst(PntIdx).Split(" "c)
            ' Inserts take hex handles from 30 upward (the third point gets 32), clear of the 2A
            ' to 2C figures; a figure added by hand at 3A stays clear only while there are fewer
            ' than eleven points.
            Dim InsHnd As String = (&H30 + PntIdx).ToString("X")
            DwgTxt &= vbLf & "INSERT handle=" & InsHnd & " block=PNT position=" & PrtLst(1) & vbLf &
                      "ATTRIB owner=" & InsHnd & " tag=POINT text=" & PrtLst(0) & " position=0,0,0 height=0.5" & vbLf &
                      "ATTRIB owner=" & InsHnd & " tag=DESC text=" & PrtLst(2) & " position=0,0,0 height=0.5"
        Next
        Return DwgTxt
    End Function

    ''' <summary>Opens a drawing of the object lines and runs script lines ("|" for a new line).</summary>
    Private Shared Function OpenRun(DwgTxt As String, Lines As String) As String
        ' The trailing line feed submits the last answer, and an empty field such as "||" becomes
        ' an empty line that answers a prompt with Enter.
        Return SpineRun.OpenRun(DwgTxt, Lines.Replace("|", vbLf) & vbLf)
    End Function

    ''' <summary>The vertices of a figure by hex handle, as GenFigures reads them.</summary>
    Private Shared Function Vtx(HndStr As String) As List(Of Point3d)
        ' The transaction is there only so GenFigures can open the entity; nothing is written, so
        ' it ends with the Using block without Commit.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return Vertex3dList.Points(GenFigures.GetData(SpineRun.Obj(Of Entity)(HndStr)))
        End Using
    End Function

    ''' <summary>The live entities of a type in model space.</summary>
    Private Shared Function AllOf(Of T As Entity)() As List(Of T)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Erased ids are skipped and TryCast drops entities of other types, so only live
            ' entities of type T come back.
            Return SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead).Cast(Of ObjectId).Where(Function(EntOid) Not EntOid.IsErased).
                   Select(Function(EntOid) TryCast(EntOid.GetObject(OpenMode.ForRead), T)).Where(Function(CurEnt) CurEnt IsNot Nothing).ToList
        End Using
    End Function

    ''' <summary>Vertex lists of the live 3D polylines, in handle order.</summary>
    Private Shared Function Poly3d() As List(Of List(Of Point3d))
        ' Each polyline is read again by its handle through Vtx, because the entities from AllOf
        ' were opened in a transaction that has already ended.
        Return AllOf(Of Polyline3d).Select(Function(CurPln) Vtx(CurPln.Handle.ToString)).ToList
    End Function

    ''' <summary>
    ''' Points within 0.0001 count as equal; the actual point goes into the failure message.
    ''' </summary>
    Private Shared Sub Near(ExpPnt As Point3d, ActPnt As Point3d)
        Assert.True(ExpPnt.IsEqualTo(ActPnt, New Tolerance(0.0001, 0.0001)), ActPnt.ToString)
    End Sub

    ''' <summary>A closed 10 x 10 lot with a half circle on its north side, a 3D edge, a line.</summary>
    Private Const FigDwg As String =
        "LWPOLYLINE handle=2A v=0,0 v=10,0 v=10,10,1 v=0,10 closed=1 x1001=DSMW_XDATA x1000=NAME¦BLD" & vbLf &
        "POLYLINE3D handle=2B v=0,20,5 v=20,20,7 v=40,20,9 x1001=DSMW_XDATA x1000=NAME¦EP" & vbLf &
        "LINE handle=2C start=0,30,0 end=30,30,0"

    ''' <summary>A road edge at 12 above the flat ground, a closed triangle at 0, a rising edge.</summary>
    Private Shared ReadOnly RoaDwg As String = SurDwg() & vbLf &
        "POLYLINE3D handle=2A v=20,50,12 v=50,50,12 v=80,50,12" & vbLf &
        "LWPOLYLINE handle=2B v=0,0 v=10,0 v=10,10 closed=1" & vbLf &
        "POLYLINE3D handle=2C v=20,52,11 v=80,53,14"

    ''' <summary>A grade from 0 to 30 over 40, a flat 3D edge, a 20 x 20 square.</summary>
    Private Const SegDwg As String =
        "POLYLINE3D handle=2A v=10,0,0 v=50,0,30" & vbLf &
        "POLYLINE3D handle=2B v=10,10,5 v=50,10,5" & vbLf &
        "LWPOLYLINE handle=2C v=0,20 v=20,20 v=20,40 v=0,40 closed=1"

    <Fact>
    Public Sub AutoConnectWalksNearestMatchingPointsPerPattern()
        ' From -5,0 the nearest EP point is 0,0, and from there 50,0 (50 away) comes before 100,0,
        ' so the EP line runs 1, 3, 2 rather than in number order; the TREE points make a line of
        ' their own.
        OpenRun(PntDwg("1 0,0,10 EP", "2 100,0,20 EP", "3 50,0,30 EP", "4 0,100,40 TREE", "5 10,100,40 TREE"),
                "FigAutCon|ALL||-5,0|EP,TREE")
        Dim PlnLst As List(Of List(Of Point3d)) = Poly3d()
        Assert.Equal({New Point3d(0, 0, 10), New Point3d(50, 0, 30), New Point3d(100, 0, 20)}, PlnLst(0).ToArray)
        Assert.Equal({New Point3d(0, 100, 40), New Point3d(10, 100, 40)}, PlnLst(1).ToArray)
    End Sub

    <Fact>
    Public Sub ChangeOriginOnlyOnClosedFigure()
        ' The open 3D edge 2B is refused; the closed lot 2A restarts at 10,10, so 0,0 10,0 10,10
        ' 0,10 becomes 10,10 0,10 0,0 10,0, which puts 10,0 at index 3.
        Dim RunOut As String = OpenRun(FigDwg, "FigChgOrg|#2B|FigChgOrg|#2A|10,10")
        Assert.Contains("DS> Selected Figure is Not Closed !!!", RunOut)
        Assert.Equal(New Point3d(10, 10, 0), Vtx("2A")(0))
        Assert.Equal(New Point3d(10, 0, 0), Vtx("2A")(3))
    End Sub

    <Fact>
    Public Sub ConvertToThreeDPolylinesKeepsNameAndSkipsThoseAlreadyThree()
        ' The line, the 2D polyline and the arc are each turned into a 3D polyline, while the
        ' existing 3D polyline 2C keeps its handle and comes first in the list.
        OpenRun("LINE handle=2A start=0,0,5 end=10,0,6 x1001=DSMW_XDATA x1000=NAME¦EP" & vbLf & "LWPOLYLINE handle=2B v=0,10 v=10,10 v=10,20" & vbLf &
                "POLYLINE3D handle=2C v=0,30,1 v=5,30,2" & vbLf & "ARC handle=2D center=0,50 radius=10 startangle=0 endangle=1.5707963267949", "FigCnvTyp|ALL||3dPoly")
        Assert.Empty(AllOf(Of Line)) : Assert.Empty(AllOf(Of Polyline)) : Assert.Empty(AllOf(Of Arc))
        Dim PlnLst As List(Of Polyline3d) = AllOf(Of Polyline3d)()
        Assert.Equal(4, PlnLst.Count)
        Assert.Equal("2C", PlnLst(0).Handle.ToString)
        Assert.Equal("EP", GenFigures.GetNameDesc(PlnLst(1)).Item1)
        Assert.Equal({New Point3d(0, 0, 5), New Point3d(10, 0, 6)}, Vtx(PlnLst(1).Handle.ToString).ToArray)
        ' * The quarter arc in six chords within the default middle ordinate 0.1 of radius 10
        Assert.Equal(7, Vtx(PlnLst(3).Handle.ToString).Count)
    End Sub

    <Fact>
    Public Sub DeleteLabelsErasesLabelsTiedToSelectedFigure()
        OpenRun("BLOCK handle=50 name=TIC" & vbLf & "LINE owner=50 start=0,0,0 end=1,0,0" & vbLf &
                "LWPOLYLINE handle=2A v=0,0 v=10,0 v=10,10" & vbLf & "LWPOLYLINE handle=2B v=0,20 v=10,20" & vbLf &
                "TEXT handle=30 position=5,1 height=1 text=10.00 x1001=DSMW_UPDATE x1005=2A" & vbLf &
                "TEXT handle=31 position=5,21 height=1 text=10.00 x1001=DSMW_UPDATE x1005=2B" & vbLf &
                "INSERT handle=32 block=TIC position=10,10 x1001=DSMW_UPDATE x1000=TIC" & vbLf &
                "INSERT handle=33 block=TIC position=10,20 x1001=DSMW_UPDATE x1000=TIC", "FigDelLbl|#2A|")
        ' * The text by its handle, the tick by standing on a vertex; the other figure's keep
        Assert.Equal({"31"}, AllOf(Of DBText).Select(Function(CurTxt) CurTxt.Handle.ToString))
        Assert.Equal({"33"}, AllOf(Of BlockReference).Select(Function(CurRef) CurRef.Handle.ToString))
    End Sub

    <Fact>
    Public Sub DataOutputListsStationsAndArcRadius()
        ' With bulge 1 on 10,10, the north side is a half circle of radius 5 and length 15.708, so
        ' the station at 0,10 is 20 + 15.708; Northing is y and Easting is x.
        Dim RunOut As String = OpenRun(FigDwg, "FigDatOut|#2A||")
        ' Carriage returns are removed so the expected text can use line feeds only.
        Assert.Contains("Name,Station,Northing,Easting,Elevation,Radius" & vbLf & "BLD,,,,," & vbLf & ",0,0,0,0," & vbLf & ",10,0,10,0," & vbLf &
                        ",20,10,10,0," & vbLf & ",,,,,5" & vbLf & ",35.707963267949,10,0,0,", RunOut.Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub DifferenceToFigureGivesPlanAndHeightGaps()
        ' The rising edge sits 2 north of the road edge at x 20 and 3 north at x 80, which gives
        ' the plan gaps of 2 to 3, averaging 2.5.
        Dim RunOut As String = OpenRun(RoaDwg, "FigDifCmd|#2A|Figure|#2C")
        Assert.Contains("DS> Deviation 2.000 Minimum, 3.000 Maximum, 2.500 Average, 2.500 Median", RunOut)
        Assert.Contains("DS> VertDiffs 0.498 Minimum, 1.998 Maximum, 1.165 Average, 1.000 Median", RunOut)
    End Sub

    <Fact>
    Public Sub DaylightDropsAtFillSlopeToGroundOnPickedSide()
        ' The closed triangle 2B is refused first; the 2A run answers Override and None, takes
        ' surface G and picks 50,70 on the north side.
        Dim RunOut As String = OpenRun(RoaDwg, "FigDrwDay|#2B|G|FigDrwDay|Override|None|#2A|G|50,70")
        Assert.Contains("DS> Selected Figure Closed !!!", RunOut)
        ' * 2 above ground, 25% fill: the ground is met 8 out to the left (north)
        Assert.Equal(3, AllOf(Of Line).Count)
        Near(New Point3d(20, 58, 10), AllOf(Of Line)(0).EndPoint)
        ' The last 3D polyline joins the three slope ends; its third point lies 8 north of 80,50.
        Dim CatPts As List(Of Point3d) = Poly3d().Last
        Assert.Equal(3, CatPts.Count)
        Near(New Point3d(80, 58, 10), CatPts(2))
    End Sub

    <Fact>
    Public Sub DetailReportOfAPickedFigureIsMadeAndSentToWord()
        ' * The report waits for its page: the dialog must come back to take the next line
        Dim CmdOut As String = OpenRun(FigDwg, "FigDetRep|@FigSel|#2A|@ShoDis|@TbrWrd")
        Assert.Contains("DS> Select Figure: #2A", CmdOut)
        Assert.DoesNotContain("Error", CmdOut)
        ' The report's file path follows the six characters of "Word: " on the one output line
        ' that starts with them.
        Dim DocFil As String = CmdOut.Split(CChar(vbLf)).Single(Function(L) L.StartsWith("Word: ")).Substring(6).Trim
        Assert.Contains("139.270", File.ReadAllText(DocFil))
        ' * With stations shown, the closed figure's last row is back at the start: its station is the perimeter
        RegPutValue("TaltaZa", "AppGenSet", "ShoSta", True)
        CmdOut = OpenRun(FigDwg, "FigDetRep|@FigSel|#2A|@TbrWrd")
        Dim DocTxt As String = File.ReadAllText(CmdOut.Split(CChar(vbLf)).Single(Function(L) L.StartsWith("Word: ")).Substring(6).Trim)
        ' 10 + 10 + 15.708 + 10 = 45.708 around the lot; only the text before "Vertices:" is
        ' searched, so a match further down cannot pass the test.
        Assert.Contains("&nbsp;45.708&nbsp;", DocTxt.Substring(0, DocTxt.IndexOf("Vertices:")))
    End Sub

    <Fact>
    Public Sub DrawOffsetsBothSidesRaised()
        OpenRun(FigDwg, "FigDrwOfs|#2C||2|1|Both")
        Dim LinLst As List(Of Line) = AllOf(Of Line)()
        Assert.Equal(3, LinLst.Count)
        Assert.Equal({New Point3d(0, 28, 1), New Point3d(0, 32, 1)}, LinLst.Skip(1).Select(Function(CurLin) CurLin.StartPoint).ToArray)
    End Sub

    <Fact>
    Public Sub TraverseByBearingsUndoAndClose()
        ' After East 10 to 110,100 and the Left leg of 5, Undo takes that leg back and 7 redraws
        ' it, ending at 110,107; West 10 reaches 100,107 and Close joins it back to the start.
        OpenRun("", "FigDrwTrv|100,100|East|10|Left|5|Undo|7|West|10|Close")
        Dim TrvPln As Polyline = AllOf(Of Polyline).Single
        Assert.True(TrvPln.Closed)
        ' Coordinates are rounded to 9 places to absorb trigonometric noise from the bearings, and
        ' z is set to 0.
        Assert.Equal({New Point3d(100, 100, 0), New Point3d(110, 100, 0), New Point3d(110, 107, 0), New Point3d(100, 107, 0)},
                     Vtx(TrvPln.Handle.ToString).Select(Function(P) New Point3d(Math.Round(P.X, 9), Math.Round(P.Y, 9), 0)).ToArray)
    End Sub

    <Fact>
    Public Sub ElevationsFlattenToMaximumAndCancelledValueChangesNothing()
        ' Flatten maximum sets every vertex to 12, the highest of 5, 7 and 12; then Points lifts
        ' the vertex at 20,20 to the 33 of the survey point standing on it.
        OpenRun(PntDwg("1 20,20,33 IP") & vbLf & "POLYLINE3D handle=2A v=10,10,5 v=20,20,7 v=30,10,12",
                "FigElvOpt|#2A||Flatten|maXimum|FigElvOpt|#2A||Points")
        Assert.Equal({12.0, 33.0, 12.0}, Vtx("2A").Select(Function(P) P.Z).ToArray)
        ' * Esc at the value prompt leaves the figure as it was
        OpenRun("POLYLINE3D handle=2A v=10,10,5 v=20,20,7", "FigElvOpt|#2A||Flatten|Value|*CANCEL*")
        Assert.Equal({5.0, 7.0}, Vtx("2A").Select(Function(P) P.Z).ToArray)
    End Sub

    <Fact>
    Public Sub GradeElevationsProratedAlongFigureBetweenPickedVertices()
        ' From the start at 100 to the vertex picked at 130, elevations 100 to 110 are prorated by
        ' distance: 110 lies 10 of 30 along, so 100 + 10/3 = 103.333; the vertex at 140 is left at
        ' 0, and the Grade pick 105,0 is not a vertex.
        Dim RunOut As String = OpenRun("POLYLINE3D handle=2A v=100,0,0 v=110,0,0 v=130,0,0 v=140,0,0",
                                       "FigGrdElv|#2A|Elevations||130,0|100|110|FigGrdElv|#2A|Grade|105,0|")
        Assert.Equal({100.0, 103.333, 110.0, 0.0}, Vtx("2A").Select(Function(P) Math.Round(P.Z, 3)).ToArray)
        Assert.Contains("DS> One or more picked points are not vertices of selected figure !!!", RunOut)
    End Sub

    <Fact>
    Public Sub LabelOverrulesToggleOnWithSettingsAndOff()
        ' Settings the dialog accepts reach both the overrule object and the registry; running the
        ' command again with no dialog input turns the overrules off.
        Dim RunOut As String = OpenRun(FigDwg, "FigLabInf|@LabPln=1|@MinLen=2|@Accept")
        Assert.True(AppSupport.AppOvrObj.PrcPlnObj)
        Assert.Equal(2.0, AppSupport.AppOvrObj.PrmMinLen)
        Assert.True(CBool(GenRegistry.RegGetValue("TaltaZa", "FigLabInf", "LabPln", False)))
        Assert.Contains("DS> Overrule Labels Turned Off", OpenRun(FigDwg, "FigLabInf"))
        Assert.False(AppSupport.AppOvrObj.PrcActTog)
    End Sub

    <Fact>
    Public Sub LabelOverrulesRangeOfZeroIntervalBuildsNothing()
        ' An interval of 0 is tried before building a range; the dialog stays open for the next
        ' answers, and no error may appear.
        Dim RunOut As String = OpenRun(FigDwg, "FigLabInf|@IntVal=0|@RngBld|@IntVal=5.0|@Cancel")
        Assert.DoesNotContain("Error:", RunOut)
    End Sub

    <Fact>
    Public Sub MarkElevationCrossingsWithDots()
        ' Dot markers 300 across are set first, then the crossings at elevation 10 are marked.
        OpenRun("POLYLINE3D handle=2A v=10,10,5 v=20,10,15 v=30,10,5" & vbLf & "POLYLINE3D handle=2B v=30,10,5 v=30,30,5 v=10,30,25",
                "FigMrkOpt|ALL||Type|Dot|300|FigMrkOpt|ALL||Elevation|10")
        ' * The markers SupExtEditor keeps until GMCLEAR, 300 across
        Dim MrkLst As List(Of Entity) = GetType(SupExtEditor).GetField("DrwLst", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        ' 2A rises from 5 to 15 between x 10 and 20, crossing 10 at x 15, and falls back by x 25;
        ' on 2B the last side climbs 20 over 20, reaching 10 a quarter of the way along, at x 25.
        Assert.Equal({New Point3d(15, 10, 10), New Point3d(25, 10, 10), New Point3d(25, 30, 10)}, MrkLst.Cast(Of Circle).Select(Function(CurCir) CurCir.Center).ToArray)
        ' The radius is half the 300 diameter.
        Assert.True(MrkLst.Cast(Of Circle).All(Function(CurCir) CurCir.Radius = 150))
    End Sub

    <Fact>
    Public Sub PointReportListsPointsNearFigureAndDrawsLines()
        ' The figure runs from 10,0 to 40,0, so point 1 at 12,1 lies at station 2 and offset 1;
        ' point 3 at 20,10 is 10 off the line, beyond the 5 answered, and is not listed.
        Dim RunOut As String = OpenRun(PntDwg("1 12,1,10 EP", "2 30,-0.5,20 EP", "3 20,10,30 TREE") & vbLf &
                                       "LWPOLYLINE handle=3A v=10,0 v=40,0 x1001=DSMW_XDATA x1000=NAME¦EP",
                                       "FigPntRep|#3A||ALL||0|5|Yes")
        Assert.Contains(",1,1.000,12.000,10.00,2.000,1.000,0.000,12.000,EP", RunOut)
        Assert.Contains(",2,-0.500,30.000,20.00,20.000,0.500,0.000,30.000,EP", RunOut)
        Assert.DoesNotContain(",3,", RunOut)
        ' One line is drawn for each of the two listed points.
        Assert.Equal(2, AllOf(Of Line).Count)
    End Sub

    <Fact>
    Public Sub ProjectToSurfaceTriesOtherSlopeWhenFirstMisses()
        ' "XX" is not a surface, so the first run only reports it.
        Dim RunOut As String = OpenRun(RoaDwg, "FigPrjSur|XX|FigPrjSur|G|#2A|10|50,80|")
        Assert.Contains("DS> No Surfaces or Invalid Surface Selected !!!", RunOut)
        ' * Rising 10% from 12 never meets the ground at 10; falling 10% does, 20 out
        Near(New Point3d(50, 70, 10), Poly3d().Last.Last)
    End Sub

    <Fact>
    Public Sub RemoveArcsByMiddleOrdinate()
        ' On a radius of 5, three 60 degree chords would leave a middle ordinate of 0.67, over
        ' 0.5, so four chords are used; the lot's 4 vertices plus 3 on the arc make 7, and the
        ' middle one is the top of the arc at 5,15.
        OpenRun(FigDwg, "FigRemArc|#2A||0.5")
        ' * A half circle of radius 5 in four 45 degree chords (middle ordinate 0.38)
        Dim FigPts As List(Of Point3d) = Vtx("2A")
        Assert.Equal(7, FigPts.Count)
        Near(New Point3d(5, 15, 0), FigPts(4))
    End Sub

    <Fact>
    Public Sub SelectByAreaAndLengthRangesAndSurface()
        ' The 10 x 10 triangle has area 50, meeting the minimum of 50 with no maximum given; the
        ' edges are about 60 long and the triangle's perimeter about 34, so none falls within 100
        ' to 200.
        Dim RunOut As String = OpenRun(RoaDwg, "FigSelCmd|ALL||Area|50||FigSelCmd|ALL||Length|100|200")
        Assert.Contains("DS> Total of (1) Figures Selected", RunOut)
        Assert.Contains("DS> No Qualifying Figures Found !!!", RunOut)
        ' * The road edge and the rising edge lie above the ground, the triangle under it
        Assert.Contains("DS> Total of (2) Figures Selected", OpenRun(RoaDwg, "FigSelCmd|ALL||Surface|G|Above"))
        ' * Of two edges falling toward the ground only the one reaching it crosses it
        Assert.Contains("DS> Total of (1) Figures Selected", OpenRun(SurDwg() & vbLf & "POLYLINE3D handle=2A v=20,60,14 v=50,60,11.5" & vbLf &
                                                                     "POLYLINE3D handle=2B v=20,70,12 v=50,70,9", "FigSelCmd|ALL||Surface|G|Intersect"))
    End Sub

    <Fact>
    Public Sub SegmentAdjustToThreeDDistanceAlongGradeAndFlatRefused()
        ' * The pick is 5/8 along the grade in plan (3D nearest point 2/5 along): its end vertex moves
        Dim RunOut As String = OpenRun(SegDwg, "FigSegAdj|35,0|Distance|100|FigSegAdj|45,10|Elevation|FigSegAdj|10,0|Distance|50")
        ' The grade runs 40 in plan and 30 up, 50 in 3D; lengthening it to 100 moves the end to 10
        ' + 80, 0, 60, and then the run of 50 from the first vertex pulls that vertex to 90 - 40,
        ' 0, 60 - 30.
        Near(New Point3d(90, 0, 60), Vtx("2A")(1))
        ' * A pick on the first vertex moves it, vertex 1 stays
        Near(New Point3d(50, 0, 30), Vtx("2A")(0))
        Assert.Contains("DS> Flat Segment, Elevation Option Not Applicable !!!", RunOut)
    End Sub

    <Fact>
    Public Sub ReverseKeepsStartOfClosedFigure()
        ' Open figures start at their old end; the closed square keeps 0,20 as its start and runs
        ' its other vertices in reverse order.
        OpenRun(SegDwg, "FigSegRev|ALL|")
        Assert.Equal(New Point3d(50, 10, 5), Vtx("2B")(0))
        Assert.Equal({New Point3d(0, 20, 0), New Point3d(0, 40, 0), New Point3d(20, 40, 0), New Point3d(20, 20, 0)}, Vtx("2C").ToArray)
    End Sub

    <Fact>
    Public Sub StraightenDropsVerticesBetweenPicks()
        ' The middle vertex 20,20,7 is dropped, and the end vertices keep their own elevations.
        OpenRun(FigDwg, "FigSegStr|#2B|0,20|40,20")
        Assert.Equal({New Point3d(0, 20, 5), New Point3d(40, 20, 9)}, Vtx("2B").ToArray)
    End Sub

    <Fact>
    Public Sub ScaleToTargetAreaAboutBasePoint()
        ' The 20 x 20 square has area 400; reaching 1600 takes a scale factor of the square root
        ' of 4, which is 2, about 0,20, so 20,40 moves to 40,60.
        Dim RunOut As String = OpenRun(SegDwg, "FigSclOpt|#2C|0,20|Area|1600")
        Assert.Contains("DS> Applying Scale Factor: 2", RunOut)
        Assert.Equal(New Point3d(40, 60, 0), Vtx("2C")(2))
    End Sub

    <Fact>
    Public Sub SurfaceCutsSummaryPerClosedFigure()
        ' On z = x the lot spans x 40 to 60, so its elevations run from 40 to 60 with a mean of
        ' 50; the table is placed at 200,0.
        OpenRun(SurDwg(True) & vbLf & "LWPOLYLINE handle=2A v=40,40 v=60,40 v=60,60 v=40,60 closed=1 x1001=DSMW_XDATA x1000=NAME¦LotA x1000=DESC¦Pad",
                "FigSurCut|@SurLst=G|@RepLst=Elevation Summary|@SpcVal=5|@FigAll|@RepGen|@TbrTbl|200,0")
        ' Only the one ACAD_TABLE line of the DUMP output is checked.
        Dim TblLin As String = HostRun.Run("DUMP").Split(CChar(vbLf)).Single(Function(L) L.StartsWith("ACAD_TABLE"))
        Assert.Contains("cell.1.0=LotA cell.1.1=40 cell.1.2=60 cell.1.3=50 cell.1.4=50 cell.1.5=Pad", TblLin)
    End Sub

    <Fact>
    Public Sub CommitTurnsSmoothedPolylinesSimpleKeepingHandles()
        ' The spline-fit 3D polyline and the fit-curve closed 2D polyline are both committed.
        OpenRun("POLYLINE3D handle=2A type=CubicSplinePoly v=0,0,1 v=10,5,2 v=20,0,3 x1001=DSMW_XDATA x1000=NAME¦EP" & vbLf &
                "POLYLINE2D handle=2B type=FitCurvePoly v=0,20,0 v=10,25,0 v=20,20,0 closed=1", "FigVtxCom|ALL|")
        Assert.Equal(Poly3dType.SimplePoly, SpineRun.Obj(Of Polyline3d)("2A").PolyType)
        Assert.Equal("EP", GenFigures.GetNameDesc(SpineRun.Obj(Of Polyline3d)("2A")).Item1)
        Assert.True(SpineRun.Obj(Of Polyline)("2B").Closed)
        ' Only the three control vertices remain.
        Assert.Equal(3, Vtx("2B").Count)
    End Sub

    <Fact>
    Public Sub VertexEditRaisesBetweenPicksZeroLeavesFigureAndDeleteRemovesPickedVertexKeepingTwo()
        ' * A positive distance raises the vertices from the first pick to the second
        OpenRun(FigDwg, "FigVtxEdt|#2B|20,20,7|40,20,9|Vertical|2")
        Assert.Equal({5.0, 9.0, 11.0}, Vtx("2B").Select(Function(P) P.Z).ToArray)
        ' A distance of 0 is refused; deleting 20,20 from the square leaves three vertices, and
        ' 2A, having only two, is kept whole.
        Dim RunOut As String = OpenRun(SegDwg, "FigVtxEdt|#2A|10,0,0|50,0,30|Vertical|0|FigVtxDel|#2C|20,20||FigVtxDel|#2A|10,0|")
        Assert.Contains("DS> Value Zero, Nothing to Do !!!", RunOut)
        Assert.Equal({New Point3d(10, 0, 0), New Point3d(50, 0, 30)}, Vtx("2A").ToArray)
        Assert.Contains("DS> Figure keeps two Vertices at least !!!", RunOut)
        Assert.Equal({New Point3d(0, 20, 0), New Point3d(20, 40, 0), New Point3d(0, 40, 0)}, Vtx("2C").ToArray)
    End Sub

    <Fact>
    Public Sub DensifyAddsVerticesAtTargetDistance()
        ' A step of 15 along the 3D grade of 4 in plan to 3 up is 12 in plan, giving x 22, 34 and
        ' 46, with the end at 50; each 20 side of the square gains a vertex 15 along, making 8.
        OpenRun(SegDwg, "FigVtxDen|#2A #2C||15")
        ' * 15 along the 3D grade (12 across, 9 up); the square's 20 sides split at 15
        Assert.Equal({10.0, 22.0, 34.0, 46.0, 50.0}, Vtx("2A").Select(Function(P) Math.Round(P.X, 9)).ToArray)
        Assert.Equal(8, Vtx("2C").Count)
        Assert.Equal(New Point3d(15, 20, 0), Vtx("2C")(1))
    End Sub

    <Fact>
    Public Sub FilletRoundsPolylineCornersAndThreeDCornerByArcPoints()
        ' Each corner is rounded with radius 2, and each arc is split into chords within a middle
        ' ordinate of 0.1.
        OpenRun("POLYLINE3D handle=2A v=0,0,5 v=20,0,5 v=20,20,5" & vbLf & "LWPOLYLINE handle=2B v=0,40 v=20,40 v=20,60 v=0,60 closed=1",
                "FigVtxFil|ALL||2|0.1")
        ' * Each square corner 2 back along both sides, a quarter circle between (bulge tan 22.5)
        Assert.Equal(8, Vtx("2B").Count)
        Assert.Equal(Math.Tan(Math.PI / 8), SpineRun.Obj(Of Polyline)("2B").GetBulgeAt(0), 9)
        ' * The 3D corner's arc of radius 2 about 18,2 in three chords within the middle ordinate 0.1;
        ' * helper lines and arc are gone
        Dim FigPts As List(Of Point3d) = Vtx("2A")
        ' Two 45 degree chords would leave 2(1 - cos 22.5) = 0.15, over 0.1, while three of 30
        ' degrees leave 0.07; the 4 arc points plus the two ends make 6.
        Assert.Equal(6, FigPts.Count)
        Assert.Equal(New Point3d(18, 0, 5), FigPts(1))
        Assert.True(FigPts.Skip(1).Take(FigPts.Count - 2).All(Function(P) Math.Abs(P.DistanceTo(New Point3d(18, 2, 5)) - 2) < 0.000001))
        Assert.Equal(New Point3d(20, 20, 5), FigPts.Last)
        Assert.Empty(AllOf(Of Line)) : Assert.Empty(AllOf(Of Arc))
    End Sub

    <Fact>
    Public Sub InsertVerticesByDistancePickAndRelative()
        ' Distances 10 and 25 from 10,10 put vertices at x 20 and 35; on the square 10,20 is
        ' inserted after the start, and Relative 5 from 20,20 adds 20,25.
        OpenRun(SegDwg, "FigVtxIns|#2B|Distance|10|25||FigVtxIns|#2C|Picked|10,20|0,20||FigVtxIns|#2C|Relative|20,20|5|")
        Assert.Equal({10.0, 20.0, 35.0, 50.0}, Vtx("2B").Select(Function(P) P.X).ToArray)
        Assert.Equal({New Point3d(0, 20, 0), New Point3d(10, 20, 0), New Point3d(20, 20, 0), New Point3d(20, 25, 0)}, Vtx("2C").Take(4).ToArray)
    End Sub

    <Fact>
    Public Sub LinearRemovesVerticesWithinDeflection()
        ' 10,0 and 20,0.001 lie within the 0.05 deflection of the straight run from 0,0 to 30,0
        ' and are removed, while the corner at 30,0 stays.
        OpenRun("POLYLINE3D handle=2A v=0,0,1 v=10,0,2 v=20,0.001,3 v=30,0,4 v=30,10,5", "FigVtxLin|ALL||0.05")
        Assert.Equal({New Point3d(0, 0, 1), New Point3d(30, 0, 4), New Point3d(30, 10, 5)}, Vtx("2A").ToArray)
    End Sub

    <Fact>
    Public Sub SnapMovesVerticesOntoPointsWithinTolerance()
        ' Point 1 is about 0.006 from vertex 10,0, within 0.01, so the vertex takes the point's
        ' full position, elevation 7 included; point 2 is 0.5 away and is not used.
        OpenRun(PntDwg("1 10.005,0.003,7 IP", "2 30,0.5,9 IP") & vbLf & "POLYLINE3D handle=2A v=0,0,1 v=10,0,2 v=30,0,4 v=30,10,5",
                "FigSnpPts|#2A||0.01|No")
        Assert.Equal({New Point3d(0, 0, 1), New Point3d(10.005, 0.003, 7), New Point3d(30, 0, 4), New Point3d(30, 10, 5)}, Vtx("2A").ToArray)
    End Sub

    <Fact>
    Public Sub TagEditSetsVertexElevationAndRemovesTags()
        ' The pick 31,9 gives vertex 30,10 the elevation 12.5, and the tags are removed
        ' afterwards.
        OpenRun("POLYLINE3D handle=2A v=0,0,1 v=30,0,4 v=30,10,5", "FigVtxTag|#2A||31,9|12.5|")
        Assert.Equal({1.0, 4.0, 12.5}, Vtx("2A").Select(Function(P) P.Z).ToArray)
        Assert.Empty(AllOf(Of MText))
    End Sub

    <Fact>
    Public Sub WeedCountsFiguresItCannotWeedAsKept()
        Dim RunOut As String = OpenRun("LWPOLYLINE handle=2A v=0,0 v=2,0 v=6,0.05 v=12,0 v=20,0 v=20,10" & vbLf & "LINE handle=2B start=0,20 end=10,20",
                                       "FigVtxWed|ALL||2|5|10")
        ' 2,0 and 6,0.05 are removed from 2A, taking its 6 vertices down to 4.
        Assert.Equal({New Point3d(0, 0, 0), New Point3d(12, 0, 0), New Point3d(20, 0, 0), New Point3d(20, 10, 0)}, Vtx("2A").ToArray)
        ' The line's 2 vertices count as kept, so the total goes from 8 to 6, and (8 - 6) / 8 is
        ' 25%.
        Assert.Contains("DS> Weeded 8 vertices to 6 vertices ... 25.0% Reduction", RunOut)
    End Sub

End Class
