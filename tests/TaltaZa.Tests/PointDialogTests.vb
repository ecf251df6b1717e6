Imports Bricscad.ApplicationServices
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

''' <summary>
''' The point dialogs of AppCommand that add, convert, draw, edit and exchange survey points,
''' run by their command names and driven through their controls.
''' </summary>
Public Class PointDialogTests

    ''' <summary>The point symbol block: a POINT, a DESC and an ELEV tag.</summary>
    Private Const SymDwg As String =
        "BLOCK handle=50 name=PNT" & vbLf & "ATTDEF owner=50 tag=POINT prompt=P text=0 position=0.5,0.5,0 height=1" & vbLf &
        "ATTDEF owner=50 tag=DESC prompt=D text=0 position=0.5,-0.5,0 height=1"

    ''' <summary>The drawing lines of one survey point.</summary>
    Private Shared Function PntDwg(HndStr As String, PntNam As String, PntX As Double, PntY As Double, PntZ As Double, DesStr As String) As String
        ' The INSERT and both ATTRIBs get the same position string, so each label starts on its
        ' point's insertion point; the spread test depends on this when it expects the POINT label
        ' of 2A to move from 0,0 to 1,0.
        Dim PosStr As String = PntX & "," & PntY & "," & PntZ
        ' The DESC text is quoted so that a description with a space, such as "EP 1", stays one
        ' value; the INSERT handle is reused as the owner of both ATTRIBs.
        Return vbLf & "INSERT handle=" & HndStr & " block=PNT position=" & PosStr & vbLf &
               "ATTRIB owner=" & HndStr & " tag=POINT text=" & PntNam & " position=" & PosStr & " height=1" & vbLf &
               "ATTRIB owner=" & HndStr & " tag=DESC text=""" & DesStr & """ position=" & PosStr & " height=1"
    End Function

    ''' <summary>The survey points of the active drawing by number.</summary>
    Private Shared Function AllPts() As Dictionary(Of String, SurveyPoint)
        ' The points are read inside a transaction on the active document's database, and the
        ' dictionary is keyed by point number. ToDictionary throws on a repeated key, so a command
        ' that left two points with one number fails here.
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Return Points.GetAll.ToDictionary(Function(CurPnt) CurPnt.Point)
        End Using
    End Function

    ''' <summary>
    ''' Each coordinate is compared to 6 decimal places, which leaves room for the rounding that
    ''' comes from the sine and cosine in the radial and traverse cases.
    ''' </summary>
    Private Shared Sub AssertPnt(ExpX As Double, ExpY As Double, ExpZ As Double, ActPnt As Point3d)
        Assert.Equal(ExpX, ActPnt.X, 6) : Assert.Equal(ExpY, ActPnt.Y, 6) : Assert.Equal(ExpZ, ActPnt.Z, 6)
    End Sub

    <Fact>
    Public Sub PntAddSngAddsOnePointButNotOnATakenNumber()
        ' The first Accept tries number 5, which the drawing already holds, so the dialog stays
        ' open. Only the number is changed to 6 before the second Accept, so the coordinates and
        ' description typed first are the ones stored.
        Dim CmdOut As String = OpenRun(SymDwg & PntDwg("2A", "5", 0, 0, 0, "IP"),
            "PntAddSng" & vbLf & "@PntNum=5" & vbLf & "@PntNor=100" & vbLf & "@PntEas=200" & vbLf & "@PntElv=50" & vbLf & "@PntDes=EP 1" & vbLf &
            "@Accept" & vbLf & "@PntNum=6" & vbLf & "@Accept")
        Assert.Contains("DS> Point 5 Exists !!!", CmdOut)
        Dim PntDic As Dictionary(Of String, SurveyPoint) = AllPts()
        ' There are only the original 5 and the new 6, so the rejected Accept added no point.
        Assert.Equal(2, PntDic.Count)
        ' Northing 100 and easting 200 come back as X=200, Y=100: Location is easting, northing,
        ' elevation.
        AssertPnt(200, 100, 50, PntDic("6").Location)
        Assert.Equal("EP 1", PntDic("6").RawDescription)
    End Sub

    <Fact>
    Public Sub PntAddDifAddsTheDifferencesToAnExistingPoint()
        ' Base 9 is not in the drawing, so the first Accept is refused. Base 1 at (10,20,5) plus
        ' N+5, E-5 and Z+1 then gives (5,25,6), stored as number 2 although no number was entered.
        Dim CmdOut As String = OpenRun(SymDwg & PntDwg("2A", "1", 10, 20, 5, "IP"),
            "PntAddDif" & vbLf & "@BasPnt=9" & vbLf & "@Accept" & vbLf & "@BasPnt=1" & vbLf & "@DifNor=5" & vbLf & "@DifEas=-5" & vbLf & "@DifElv=1" & vbLf & "@Accept")
        Assert.Contains("DS> From Point 9 Not Found !!!", CmdOut)
        AssertPnt(5, 25, 6, AllPts()("2").Location)
    End Sub

    <Fact>
    Public Sub PntAddGrdNumbersRowsNorthwardFromTheOrigin()
        ' Zero rows is refused first. Then 2 rows of 3 columns from number 1 give 6 points,
        ' numbered along a row: 1 to 3 at northing 100 with eastings 200, 220 and 240, then 4 to 6
        ' at northing 110.
        Dim CmdOut As String = OpenRun(SymDwg,
            "PntAddGrd" & vbLf & "@CntRow=0" & vbLf & "@Accept" & vbLf & "@OrgNor=100" & vbLf & "@OrgEas=200" & vbLf & "@SpcNor=10" & vbLf & "@SpcEas=20" & vbLf &
            "@CntRow=2" & vbLf & "@CntCol=3" & vbLf & "@PntElv=7" & vbLf & "@BegNum=1" & vbLf & "@Accept")
        Assert.Contains("DS> Rows and Columns Must be at Least One !!!", CmdOut)
        Assert.Contains("DS> (6) Grid Points Added.", CmdOut)
        Dim PntDic As Dictionary(Of String, SurveyPoint) = AllPts()
        AssertPnt(240, 100, 7, PntDic("3").Location)
        AssertPnt(200, 110, 7, PntDic("4").Location)
    End Sub

    <Fact>
    Public Sub PntAddRadTurnsAnglesRightFromTheBacksight()
        ' * Backsight due north: 90 points east, 180.3000 (180°30') just west of south
        OpenRun(SymDwg & PntDwg("2A", "1", 0, 0, 10, "") & PntDwg("2B", "2", 0, 50, 0, ""),
            "PntAddRad" & vbLf & "@OccPnt=1" & vbLf & "@BakPnt=2" & vbLf & "@BegNum=20" & vbLf &
            "@RadGrd[0,0]=90" & vbLf & "@RadGrd[0,1]=10" & vbLf & "@RadGrd[0,2]=1.5" & vbLf & "@RadGrd[0,3]=TREE" & vbLf &
            "@RadGrd[1,0]=180.3000" & vbLf & "@RadGrd[1,1]=5" & vbLf & "@Accept")
        ' Occupied 1 is at (0,0,10) and backsight 2 is at (0,50), so the backsight azimuth is 0.
        ' Ninety degrees right gives azimuth 90, so 10 along it lands at (10,0), and the 1.5
        ' height difference gives Z 11.5.
        Dim PntDic As Dictionary(Of String, SurveyPoint) = AllPts()
        AssertPnt(10, 0, 11.5, PntDic("20").Location)
        Assert.Equal("TREE", PntDic("20").RawDescription)
        ' The entry 180.3000 is degrees and minutes, 180°30', which is 180.5 decimal degrees. The
        ' second row has no height difference, so Z stays at 10. X is distance times the sine of
        ' the azimuth and Y is distance times its cosine, because azimuths turn clockwise from
        ' north.
        Dim AziRad As Double = GenMath.Deg2Rad(180.5)
        AssertPnt(5 * Math.Sin(AziRad), 5 * Math.Cos(AziRad), 10, PntDic("21").Location)
    End Sub

    <Fact>
    Public Sub PntAddTrvRunsLegsFromBearingsAndFromAnglesOffTheLegBehind()
        ' * Angles right: the first from the backsight, the next from the leg just run
        Dim CmdOut As String = OpenRun(SymDwg & PntDwg("2A", "1", 0, 0, 10, "") & PntDwg("2B", "2", 20, 0, 0, ""),
            "PntAddTrv" & vbLf & "@BegPnt=1" & vbLf & "@TrvTyp=Angles Right" & vbLf & "@Accept" & vbLf & "@BakPnt=2" & vbLf & "@BegNum=40" & vbLf &
            "@TrvGrd[0,0]=90" & vbLf & "@TrvGrd[0,1]=10" & vbLf & "@TrvGrd[0,2]=-1" & vbLf & "@TrvGrd[1,0]=270" & vbLf & "@TrvGrd[1,1]=10" & vbLf & "@Accept" & vbLf &
            "PntAddTrv" & vbLf & "@BegPnt=2" & vbLf & "@TrvTyp=Bearings" & vbLf & "@BegNum=50" & vbLf & "@TrvGrd[0,0]=N45E" & vbLf & "@TrvGrd[0,1]=10" & vbLf & "@Accept")
        ' The first Accept has no backsight and is refused. With backsight 2 at (20,0), the
        ' backsight azimuth from 1 is 90, and 90 right makes 180: 10 south gives (0,-10), and Z
        ' 10-1 gives 9.
        Assert.Contains("DS> Start or Backsight Point Not Found !!!", CmdOut)
        Dim PntDic As Dictionary(Of String, SurveyPoint) = AllPts()
        AssertPnt(0, -10, 9, PntDic("40").Location)
        ' The leg behind points from 40 back to 1, which is azimuth 0. Adding 270 gives due west,
        ' so 10 along it reaches (-10,-10); this row has no height difference, so Z stays at 9.
        AssertPnt(-10, -10, 9, PntDic("41").Location)
        ' Bearing N45E from point 2 at (20,0) moves 10·√0.5 both east and north.
        AssertPnt(20 + 10 * Math.Sqrt(0.5), 10 * Math.Sqrt(0.5), 0, PntDic("50").Location)
    End Sub

    <Fact>
    Public Sub PntCnvBlkReplacesBlocksByPointsFromTheirTags()
        ' * The second block has no number: it takes the first free one
        Dim CmdOut As String = OpenRun(SymDwg & PntDwg("29", "1", 0, 0, 0, "") & vbLf &
            "BLOCK handle=51 name=SPOT" & vbLf & "ATTDEF owner=51 tag=NO prompt=N text=0 position=0,0,0 height=1" & vbLf &
            "ATTDEF owner=51 tag=LEVEL prompt=L text=0 position=0,-1,0 height=1" & vbLf &
            "INSERT handle=2A block=SPOT position=10,10,0" & vbLf & "ATTRIB owner=2A tag=NO text=7 position=10,10,0 height=1" & vbLf &
            "ATTRIB owner=2A tag=LEVEL text=12.5 position=10,9,0 height=1" & vbLf &
            "INSERT handle=2B block=SPOT position=20,10,3" & vbLf & "ATTRIB owner=2B tag=NO text="""" position=20,10,0 height=1" & vbLf &
            "ATTRIB owner=2B tag=LEVEL text=x position=20,9,0 height=1",
            "PntCnvBlk" & vbLf & "@BlkSel" & vbLf & "ALL" & vbLf & vbLf & "@NumTag=NO" & vbLf & "@ElvTag=LEVEL" & vbLf & "@BegNum=1" & vbLf & "@Accept" & vbLf & "DUMP")
        ' Both SPOT inserts are converted; the PNT insert is not a SPOT block.
        Assert.Contains("DS> (2) Blocks Converted to Points.", CmdOut)
        Dim PntDic As Dictionary(Of String, SurveyPoint) = AllPts()
        ' There are three points: the existing 1, the tagged 7, and the untagged block, which
        ' takes 2 because 1 is taken.
        Assert.Equal(3, PntDic.Count)
        AssertPnt(10, 10, 12.5, PntDic("7").Location)
        ' The LEVEL text "x" is not a number, so the elevation falls back to the insert's Z of 3.
        AssertPnt(20, 10, 3, PntDic("2").Location)
        ' The dump no longer holds a SPOT insert, so the blocks are replaced, not copied.
        Assert.DoesNotContain("block=SPOT ", CmdOut)
    End Sub

    <Fact>
    Public Sub PntCnvTxtMakesPointsAtTheElevationsTextShows()
        Dim CmdOut As String = OpenRun(SymDwg & vbLf & "TEXT handle=3A position=50,50,0 height=1 text=101.25" & vbLf &
            "MTEXT handle=3C location=70,50,0 height=1 contents=abc",
            "PntCnvTxt" & vbLf & "@TxtSel" & vbLf & "ALL" & vbLf & vbLf & "@TxtElv=1" & vbLf & "@BegNum=50" & vbLf & "@PntDes=SPOT" & vbLf & "@Accept")
        ' Only the TEXT reads as a number. The MTEXT "abc" is passed over, so only one point is
        ' made.
        Assert.Contains("DS> (1) Texts Converted to Points.", CmdOut)
        Dim PntDic As Dictionary(Of String, SurveyPoint) = AllPts()
        Assert.Equal(1, PntDic.Count)
        ' With TxtElv set, the text's value 101.25 becomes the elevation at the text's position
        ' 50,50.
        AssertPnt(50, 50, 101.25, PntDic("50").Location)
        Assert.Equal("SPOT", PntDic("50").RawDescription)
    End Sub

    <Fact>
    Public Sub PntDrwAutJoinsPointsOfOneCodeInNumberOrder()
        Dim CmdOut As String = OpenRun(SymDwg & PntDwg("2A", "3", 20, 0, 2, "EP") & PntDwg("2B", "1", 0, 0, 1, "EP 1") &
            PntDwg("2C", "2", 10, 5, 0, "ep") & PntDwg("2D", "4", 9, 9, 9, "CURB"),
            "PntDrwAut" & vbLf & "@CodLst=" & vbLf & "@Accept" & vbLf & "DUMP")
        ' "EP", "EP 1" and "ep" count as one code, compared by first word without regard to case.
        ' CURB has a single point and draws nothing, so only one line is drawn.
        Assert.Contains("DS> (1) Lines Drawn.", CmdOut)
        Assert.Contains("POLYLINE3D", CmdOut)
        ' The vertices follow the point numbers 1, 2, 3, not the order of the inserts, where 3
        ' comes first.
        Assert.Contains("v=0,0,1 v=10,5,0 v=20,0,2", CmdOut)
    End Sub

    <Fact>
    Public Sub PntEdtSprMovesTheLabelsOfOverlappingPointsApart()
        ' * 1 and 2 overlap, 3 stands alone
        Dim CmdOut As String = OpenRun(SymDwg & PntDwg("2A", "1", 0, 0, 0, "") & PntDwg("2B", "2", 0, 0.2, 0, "") & PntDwg("2C", "3", 50, 0, 0, ""),
            "PntEdtSpr" & vbLf & "@PntSel" & vbLf & "ALL" & vbLf & vbLf & "@SprDis=1" & vbLf & "@Accept")
        ' Only 1 and 2, which are 0.2 apart, are counted; 3 lies 50 away.
        Assert.Contains("DS> (2) Point Labels Spread.", CmdOut)
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Dim AtrOne As AttributeReference = Obj(Of BlockReference)("2A").AttributeCollection(0).GetObject(OpenMode.ForRead)
            Dim AtrTwo As AttributeReference = Obj(Of BlockReference)("2B").AttributeCollection(0).GetObject(OpenMode.ForRead)
            Dim AtrThr As AttributeReference = Obj(Of BlockReference)("2C").AttributeCollection(0).GetObject(OpenMode.ForRead)
            ' The first attribute, the POINT label, of each overlapping point moves SprDis along X
            ' in opposite directions, +1 for 1 and -1 for 2, and its Y is kept.
            AssertPnt(1, 0, 0, AtrOne.Position)
            AssertPnt(-1, 0.2, 0, AtrTwo.Position)
            AssertPnt(50, 0, 0, AtrThr.Position)
        End Using
        ' Only the labels move; the point's own location stays at its insertion point.
        AssertPnt(0, 0.2, 0, AllPts()("2").Location)
    End Sub

    <Fact>
    Public Sub PntEdtTrnMovesByValuesAndFitsPointPairs()
        ' * Values: a quarter turn about 0,0 then 100 east; pairs: 1 onto 0,0 and 2 onto 0,20 (scale 2)
        OpenRun(SymDwg & PntDwg("2A", "1", 10, 0, 5, "") & PntDwg("2B", "2", 20, 0, 5, ""),
            "PntEdtTrn" & vbLf & "@PntSel" & vbLf & "ALL" & vbLf & vbLf & "@TrnVal=1" & vbLf & "@BasPnt=0,0" & vbLf & "@RotAng=90" & vbLf & "@MovX=100" & vbLf & "@MovZ=1" & vbLf & "@Accept")
        Dim PntDic As Dictionary(Of String, SurveyPoint) = AllPts()
        ' Turning (10,0) a quarter turn about 0,0 gives (0,10), and 100 east makes (100,10). MovZ
        ' raises Z from 5 to 6.
        AssertPnt(100, 10, 6, PntDic("1").Location)
        AssertPnt(100, 20, 6, PntDic("2").Location)
        ' This second command runs on the drawing already open, so it starts from the moved
        ' points.
        HostRun.Run("PntEdtTrn" & vbLf & "@PntSel" & vbLf & "ALL" & vbLf & vbLf & "@TrnPts=1" & vbLf & "@SrcOne=1" & vbLf & "@SrcTwo=2" & vbLf &
                    "@DstOne=0,0" & vbLf & "@DstTwo=0,20" & vbLf & "@Accept")
        PntDic = AllPts()
        ' Source 1 at (100,10) and 2 at (100,20) map onto 0,0 and 0,20. The fit leaves elevations
        ' at 6.
        AssertPnt(0, 0, 6, PntDic("1").Location)
        AssertPnt(0, 20, 6, PntDic("2").Location)
    End Sub

    <Fact>
    Public Sub PntShpWrtWritesAPointZRecordPerPoint()
        ' The fixed temp name is reused, so the file may already exist.
        Dim ShpFil As String = Path.Combine(Path.GetTempPath, "pntshpwrt.shp")
        ' * The file there is overwritten (the save dialog's question confirmed)
        File.WriteAllText(ShpFil, "")
        ' * Accept waits for a file: a click on it before does nothing
        Dim CmdOut As String = OpenRun(SymDwg & PntDwg("2A", "1", 10, 20, 5, "EP") & PntDwg("2B", "2", 30, 40, 6, "CURB"),
            "PntShpWrt" & vbLf & "@Accept" & vbLf & "@file=" & ShpFil & vbLf & "@FilSel" & vbLf & "@Accept")
        ' The message names the file without its folder.
        Assert.Contains("DS> (2) Points Written to pntshpwrt.shp.", CmdOut)
        Using ShpDat As New ShapeFile
            ShpDat.Open(ShpFil)
            ' File code 11 is the shapefile PointZ shape type.
            Assert.Equal(11, ShpDat.FileCode)
            Assert.Equal(2, ShpDat.Count)
            ' Records are indexed from zero here, so record 1 is point 2.
            AssertPnt(30, 40, 6, ShpDat.ReadPoint(1))
            Assert.Equal("CURB", ShpDat.ReadData(1)("DESC").Trim)
            Assert.Equal("2", ShpDat.ReadData(1)("POINT").Trim)
        End Using
    End Sub

    <Fact>
    Public Sub PntShpRedMakesPointsFromTheFieldsChosen()
        Dim ShpFil As String = Path.Combine(Path.GetTempPath, "pntshpred.shp")
        Using ShpDat As New ShapeFile
            ShpDat.Create(ShpFil, 11)
            ' There are two character fields, each 8 wide with no decimals; their names are picked
            ' in the dialog below.
            ShpDat.AddFields(New List(Of GenDataTable.DataField) From {New GenDataTable.DataField("PNT", "C", 8, 0), New GenDataTable.DataField("CODE", "C", 8, 0)})
            ShpDat.WritePoint(New Point3d(1, 2, 3))
            ShpDat.WriteData(New Dictionary(Of String, String) From {{"PNT", "7"}, {"CODE", "EP"}})
            ShpDat.WritePoint(New Point3d(4, 5, 6))
            ShpDat.WriteData(New Dictionary(Of String, String) From {{"PNT", "7"}, {"CODE", "TREE"}})
        End Using
        ' * The second record repeats number 7 and takes the first free number
        Dim CmdOut As String = OpenRun(SymDwg,
            "PntShpRed" & vbLf & "@file=" & ShpFil & vbLf & "@FilSel" & vbLf & "@NumFld=PNT" & vbLf & "@DesFld=CODE" & vbLf & "@BegNum=1" & vbLf & "@Accept")
        Assert.Contains("DS> (2) Points Read from pntshpred.shp.", CmdOut)
        Dim PntDic As Dictionary(Of String, SurveyPoint) = AllPts()
        ' The first record keeps number 7 from the PNT field.
        AssertPnt(1, 2, 3, PntDic("7").Location)
        ' Counting from BegNum 1, the first free number is 1.
        AssertPnt(4, 5, 6, PntDic("1").Location)
        Assert.Equal("TREE", PntDic("1").RawDescription)
    End Sub

End Class
