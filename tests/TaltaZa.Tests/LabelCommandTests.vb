Imports System.Drawing
Imports System.Drawing.Imaging
Imports Bricscad.ApplicationServices
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

' The label (LAB) commands of AppCommand on the label block files shipped beside the add-in
' (Support\*.dwg), and the point compare, image link and image symbol commands beside them.

Public Class LabelCommandTests

    ''' <summary>Runs script lines on a drawing with the label settings the LAB jobs read; settings go back after.</summary>
    Private Shared Function RunLab(DwgTxt As String, Lines As String) As String
        ' TaltaZa must be loaded before MapDefault.Current can be read.
        SpineRun.LoadTaltaZa()
        ' Every settings property is snapshotted so the Finally block can restore them; otherwise
        ' these label settings would leak into later tests.
        Dim OldSet As New Dictionary(Of String, Object)
        For Each SetPrp In GetType(AppSetClass).GetProperties
            OldSet(SetPrp.Name) = SetPrp.GetValue(MapDefault.Current)
        Next
        Try
            With MapDefault.Current
                ' Points the data folder at Support beside the add-in assembly; CodeBase is a URI,
                ' so LocalPath turns it into a file path.
                .GenDatFol = Path.Combine(Path.GetDirectoryName(New Uri(GetType(AppSetClass).Assembly.CodeBase).LocalPath), "Support")
                ' The tests below read the bearing from TOPLINE and a two-decimal distance from
                ' BOTLINE.
                .LblLinBlk = "LabLinBlk" : .LblLinTop = "[BR,0]" : .LblLinBot = "[HD,2]" : .LblTxtOri = False
                ' The area template puts " SF" after the value; with LblLinMin at 5, the 2-unit
                ' side in the LabLinObj test gets a tag instead of a label.
                .LblLinMin = "5" : .LblCrvMin = "5" : .LblAreTpl = "[AC,2] SF" : .LblLeaLin = "[BR,0]\P[HD,2]"
            End With
            ' Each bar becomes a line feed and one more is added so the last answer is entered;
            ' two bars in a row give an empty line that ends a selection or a loop.
            Return SpineRun.OpenRun(DwgTxt, Lines.Replace("|", vbLf) & vbLf)
        Finally
            For Each SetPrp In GetType(AppSetClass).GetProperties
                SetPrp.SetValue(MapDefault.Current, OldSet(SetPrp.Name))
            Next
        End Try
    End Function

    ''' <summary>The model space entities of a type, in drawing order.</summary>
    Private Shared Function Ents(Of T As Entity)() As List(Of T)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' Erased entities are still listed in model space, so they are filtered out; tests
            ' index the list in drawing order.
            Return SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(CurOid) CurOid.GetObject(OpenMode.ForRead)).OfType(Of T).Where(Function(CurEnt) Not CurEnt.IsErased).ToList
        End Using
    End Function

    ''' <summary>The attribute texts of a block reference by tag.</summary>
    Private Shared Function Atts(BlkRef As BlockReference) As Dictionary(Of String, String)
        Using ActTrn As Transaction = BlkRef.Database.TransactionManager.StartTransaction
            ' Attributes are opened through the transaction, so the lookup has to run inside one.
            Return SupExtBlockRef.GetAttributes(BlkRef)
        End Using
    End Function

    ''' <summary>The segment tags (a table is a block reference too).</summary>
    Private Shared Function Tags() As List(Of BlockReference)
        ' Tables are block references too, so only references to LabTagBlk count as tags.
        Return Ents(Of BlockReference)().Where(Function(BlkRef) BlkRef.Name = "LabTagBlk").ToList
    End Function

    Private Shared Sub AssertAt(ExpX As Double, ExpY As Double, ActPnt As Point3d)
        ' Only X and Y are compared, to 0.0001, because Z is taken from the actual point; the
        ' point is shown if the check fails.
        Assert.True(ActPnt.IsEqualTo(New Point3d(ExpX, ExpY, ActPnt.Z), New Tolerance(0.0001, 0.0001)), ActPnt.ToString)
    End Sub

    <Fact>
    Public Sub LabDirTwoLabelsBearingAndDistanceBetweenTwoPicks()
        ' Two pairs of picks: 0,0 to 30,40 (length 50) and 50,0 to 50,20 (length 20); the trailing
        ' bar ends the loop.
        RunLab("", "LabDirTwo|0,0|30,40|50,0|50,20|")
        Dim LabLst As List(Of BlockReference) = Ents(Of BlockReference)()
        Assert.Equal({"LabLinBlk", "LabLinBlk"}, LabLst.Select(Function(BlkRef) BlkRef.Name).ToArray)
        ' * Placed at the midpoint along the segment, the bearing above and the distance below
        AssertAt(15, 20, LabLst(0).Position)
        ' Bearing from north is atan(30/40) = 36.8699 degrees, which rounds to 36°52'12" east of
        ' north.
        Assert.Equal("N 36°52'12"" E", Atts(LabLst(0))("TOPLINE"))
        Assert.Equal("50.00", Atts(LabLst(0))("BOTLINE"))
        Assert.Equal("20.00", Atts(LabLst(1))("BOTLINE"))
    End Sub

    <Fact>
    Public Sub LabDirOneLabelsThePickedSegmentTowardsTheNearEnd()
        ' The first pick lies on the line near its 0,0 end; the second on the polyline's first
        ' segment, nearer its 50,20 end.
        RunLab("LINE handle=2A start=0,0 end=30,40" & vbLf & "LWPOLYLINE handle=2B v=50,0 v=50,20 v=70,20",
               "LabDirOne|5,6.67|50,15|")
        Dim LabLst As List(Of BlockReference) = Ents(Of BlockReference)()
        AssertAt(15, 20, LabLst(0).Position)
        Assert.Equal("S 36°52'12"" W", Atts(LabLst(0))("TOPLINE"))
        ' * A polyline gives the segment under the pick
        AssertAt(50, 10, LabLst(1).Position)
        Assert.Equal({"N 00°00'00"" E", "20.00"}, {Atts(LabLst(1))("TOPLINE"), Atts(LabLst(1))("BOTLINE")})
    End Sub

    <Fact>
    Public Sub LabCrvOneMarksThePickedArcsAtTheirMidpoints()
        ' Picks hit the middle of the quarter arc, the top of the half arc, empty space at
        ' 200,200, and the middle of the polyline's arc segment between 210,0 and 220,10, whose
        ' bulge makes a quarter circle about 210,10.
        Dim RunOut As String = RunLab("ARC handle=2A center=0,0,0 radius=10 startangle=0 endangle=1.5707963267948966" & vbLf &
                                      "ARC handle=2B center=50,0,0 radius=20 startangle=0 endangle=3.141592653589793" & vbLf &
                                      "LWPOLYLINE handle=2C v=200,0 v=210,0,0.41421356 v=220,10",
                                      "LabCrvOne|7.0710678,7.0710678|50,20|200,200|217.0710678,2.9289322|")
        ' * A miss is said and the loop goes on
        Assert.Contains("Nothing selected.", RunOut)
        ' Three labels result, one per hit; the miss adds none.
        Dim LabLst As List(Of BlockReference) = Ents(Of BlockReference)()
        Using ActTrn As Transaction = LabLst(0).Database.TransactionManager.StartTransaction
            ' Dynamic labels get anonymous block names, so the defining block is read through
            ' DynamicBlockTableRecord.
            Assert.Equal({"LabCrvBlk", "LabCrvBlk", "LabCrvBlk"}, LabLst.Select(Function(BlkRef) CType(BlkRef.DynamicBlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord).Name).ToArray)
            ' * A dynamic label's label point (its offset from the insert) is the pick
            Dim PikPnt As Point3d() = {New Point3d(7.0710678, 7.0710678, 0), New Point3d(50, 20, 0), New Point3d(217.0710678, 2.9289322, 0)}
            For LabIdx As Integer = 0 To 2
                Dim PrpDic As Dictionary(Of String, String) = SupExtBlockRef.GetProperties(LabLst(LabIdx))
                ' The LabPnt X and Y properties are an offset from the insertion point; adding
                ' them to Position must give back each pick.
                AssertAt(PikPnt(LabIdx).X, PikPnt(LabIdx).Y, LabLst(LabIdx).Position + New Vector3d(GenStrings.ToDouble(PrpDic("LabPnt X")), GenStrings.ToDouble(PrpDic("LabPnt Y")), 0))
            Next
            ' * A polyline's arc segment takes its own centre: the texts of an arc of the same shape
            Assert.Equal("R=10.00 L=15.71D=90°00'00"" CH=14.14", String.Concat(CType(LabLst(2).BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Select(Function(TxtOid) CType(TxtOid.GetObject(OpenMode.ForRead), DBText).TextString)))
        End Using
    End Sub

    <Fact>
    Public Sub LabCrvOneOfANewUserTakesItsBlockFromTheSupportFolder()
        ' * A new user's first session (its own application domain): no data folder was ever stored
        Dim NewDom As AppDomain = AppDomain.CreateDomain("NewUser", Nothing, AppDomain.CurrentDomain.BaseDirectory, "", False)
        Try
            ' DoCallBack needs a shared method; the result comes back through the domain's data,
            ' not a return value.
            NewDom.DoCallBack(AddressOf NewUserCurveLabel)
            ' Only one label is placed, so the joined block name must be exactly LabCrvBlk.
            Assert.Equal("LabCrvBlk", NewDom.GetData("BlkNam"))
        Finally
            ' Unloaded in Finally so a failing callback does not leave the domain alive.
            AppDomain.Unload(NewDom)
        End Try
    End Sub

    ''' <summary>In a fresh session: the stored data folder removed, then an arc labelled.</summary>
    Private Shared Sub NewUserCurveLabel()
        ' Deletes the stored data folder for the current user; False means no error when the value
        ' is already absent.
        Using SetKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\AlreMex\TaltaZa\Settings")
            SetKey.DeleteValue("GenDatFol", False)
        End Using
        ' RunLab is not used here, so no folder is set and the label block must be found without a
        ' stored path.
        CurveLabelRun()
    End Sub

    ''' <summary>The curve label's run (after the stored folder is gone): the name of the block placed.</summary>
    Private Shared Sub CurveLabelRun()
        ' One pick on the quarter arc, then an empty line ends the loop.
        SpineRun.OpenRun("ARC handle=2A center=0,0,0 radius=10 startangle=0 endangle=1.5707963267948966", "LabCrvOne" & vbLf & "7.0710678,7.0710678" & vbLf & vbLf)
        Dim LabLst As List(Of BlockReference) = Ents(Of BlockReference)()
        Using ActTrn As Transaction = LabLst(0).Database.TransactionManager.StartTransaction
            ' Names of all placed labels joined with commas; more than one label would fail the
            ' equality in the caller.
            AppDomain.CurrentDomain.SetData("BlkNam", String.Join(",", LabLst.Select(Function(BlkRef) CType(BlkRef.DynamicBlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord).Name)))
        End Using
    End Sub

    <Fact>
    Public Sub LabCrvPikPlacesTheCurveLabelAtTheLabelPoint()
        RunLab("ARC handle=2A center=0,0,0 radius=10 startangle=0 endangle=1.5707963267948966",
               "LabCrvPik|10,0|0,10|6,8|0,10|-10,0|-6,8|")
        ' * Saved and reopened, each dynamic label keeps its start point, properties and own block of curve texts
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "labcrv_saved.dwg")
        ' The drawing is saved and reopened through the host; the entities below are read from the
        ' reopened drawing.
        Assert.DoesNotContain("Error", HostRun.Run("SAVEAS " & DwgFil & vbLf & "OPEN " & DwgFil))
        Dim LabLst As List(Of BlockReference) = Ents(Of BlockReference)()
        Assert.Equal(2, LabLst.Count)
        AssertAt(10, 0, LabLst(0).Position)
        AssertAt(0, 10, LabLst(1).Position)
        Assert.Equal(2.5, LabLst(0).ScaleFactors.X)
        Using ActTrn As Transaction = LabLst(0).Database.TransactionManager.StartTransaction
            Dim PrpDic As Dictionary(Of String, String) = SupExtBlockRef.GetProperties(LabLst(0))
            ' Offset of the label point 6,8 from the insert 10,0: 6 - 10 = -4 and 8 - 0 = 8.
            Assert.Equal({"-4", "8"}, {PrpDic("LabPnt X"), PrpDic("LabPnt Y")})
            Dim TxtLst As IEnumerable(Of String) = LabLst.Select(Function(BlkRef) String.Concat(CType(BlkRef.BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Select(Function(TxtOid) CType(TxtOid.GetObject(OpenMode.ForRead), DBText).TextString)))
            ' Each label still has its own block of curve texts, with the same values as the
            ' arc's.
            Assert.Equal({"R=10.00 L=15.71D=90°00'00"" CH=14.14", "R=10.00 L=15.71D=90°00'00"" CH=14.14"}, TxtLst.ToArray)
        End Using
    End Sub

    ''' <summary>Two lines and an arc for the tag tables.</summary>
    Private Const TagDwg As String =
        "LINE handle=2A start=0,0 end=3,4" & vbLf & "LINE handle=2B start=10,0 end=10,2" & vbLf &
        "ARC handle=2C center=50,0,0 radius=2 startangle=0 endangle=1.5707963267948966" & vbLf &
        "LWPOLYLINE handle=2D v=20,0 v=22,0,0.41421356 v=24,2"

    <Fact>
    Public Sub LabLinTblTagsLinesAndFillsTheLineTable()
        ' Picks on 2A (length 5), on 2B (length 2) and on the arc 2C, which is refused. The table
        ' goes at 0,-10; the second Table request is refused before any point is asked.
        Dim RunOut As String = RunLab(TagDwg, "LabLinTbl|Add|1.5,2|10,1|50,2||LabLinTbl|Table|0,-10|LabLinTbl|Table")
        ' * An arc is refused for the line table, and a second table is refused
        Assert.Contains("DS> Invalid Segment (Arc) for Line Table !!!", RunOut)
        Assert.Contains("DS> Table Already Exists!", RunOut)
        Assert.Equal({"L1", "L2"}, Tags().Select(Function(BlkRef) Atts(BlkRef)("TAGATT")).ToArray)
        Dim TblObj As Table = Ents(Of Table)().Single
        AssertAt(0, -10, TblObj.Position)
        ' Column headers are in row 1, and data starts in row 2 in tag order.
        Assert.Equal({"LINE", "BEARING", "DISTANCE"}, {TblObj.Cells(1, 0).TextString, TblObj.Cells(1, 1).TextString, TblObj.Cells(1, 2).TextString})
        ' 2A runs 3,4 from 0,0: bearing atan(3/4) gives 36°52'12" and length 5, with four decimals
        ' in the table.
        Assert.Equal({"L1", "N 36°52'12"" E", "5.0000"}, {TblObj.Cells(2, 0).TextString, TblObj.Cells(2, 1).TextString, TblObj.Cells(2, 2).TextString})
        Assert.Equal({"L2", "N 00°00'00"" E", "2.0000"}, {TblObj.Cells(3, 0).TextString, TblObj.Cells(3, 1).TextString, TblObj.Cells(3, 2).TextString})
    End Sub

    <Fact>
    Public Sub LabCrvTblTagsArcsAndPolylineArcsAndFillsTheCurveTable()
        ' 51.4142,1.4142 is at 45 degrees on the radius-2 arc about 50,0. The polyline arc from
        ' 22,0 to 24,2 has its centre at 22,2, and the second pick lies at -45 degrees on it.
        RunLab(TagDwg, "LabCrvTbl|Add|51.4142,1.4142|23.41421,0.58579||LabCrvTbl|Table|40,-10")
        Dim TagLst As List(Of BlockReference) = Tags()
        Assert.Equal({"C1", "C2"}, TagLst.Select(Function(BlkRef) Atts(BlkRef)("TAGATT")).ToArray)
        ' * The tag on a polyline arc turns along its chord (vertex 1 to vertex 2)
        Assert.Equal(Math.PI / 4, TagLst(1).Rotation, 6)
        Dim TblObj As Table = Ents(Of Table)().Single
        ' Radius 2 over 90 degrees gives a length of pi, 3.1416. The chord from 52,0 to 50,2 is 2
        ' times root 2, 2.8284, and runs north-west.
        Assert.Equal({"C1", "2.0000", "3.1416", "90°00'00""", "2.8284", "N 45°00'00"" W"},
                     Enumerable.Range(0, 6).Select(Function(ColIdx) TblObj.Cells(2, ColIdx).TextString).ToArray)
        ' The polyline arc's chord from 22,0 to 24,2 runs north-east.
        Assert.Equal("N 45°00'00"" E", TblObj.Cells(3, 5).TextString)
    End Sub

    <Fact>
    Public Sub LabCrvTblNumbersOnPastATagWhoseTextIsNotANumber()
        ' LabTagBlk is defined in the drawing with two tags, CX and C4, already placed; then one
        ' arc is added.
        RunLab("BLOCK handle=10 name=LabTagBlk" & vbLf & "ATTDEF owner=10 tag=TAGATT prompt=Tag text=TAG position=0,0,0 height=1" & vbLf &
               "INSERT handle=3A block=LabTagBlk position=0,-5" & vbLf & "ATTRIB owner=3A tag=TAGATT text=CX position=0,-5,0 height=1" & vbLf &
               "INSERT handle=3B block=LabTagBlk position=0,-8" & vbLf & "ATTRIB owner=3B tag=TAGATT text=C4 position=0,-8,0 height=1" & vbLf & TagDwg, "LabCrvTbl|Add|51.4142,1.4142||")
        ' The new tag becomes C5: CX is not a number and is passed over, and numbering goes on
        ' after C4.
        Assert.Equal({"CX", "C4", "C5"}, Tags().Select(Function(BlkRef) Atts(BlkRef)("TAGATT")).ToArray)
    End Sub

    <Fact>
    Public Sub LabLinObjLabelsLongSidesTagsShortOnesAndLabelsTheArea()
        ' Sides: 40, 30, an arc from 40,30 to 10,60, 10, 58, and the closing side of 2 from 0,2 to
        ' 0,0.
        RunLab("LWPOLYLINE handle=2A v=0,0 v=40,0 v=40,30,0.41421356 v=10,60 v=0,60 v=0,2 closed=1", "LabLinObj|#2A|")
        Dim LabLst As List(Of BlockReference) = Ents(Of BlockReference)()
        ' *U1 is the anonymous block of the arc side's dynamic label; the tag comes last, after
        ' all the side labels.
        Assert.Equal({"LabLinBlk", "LabLinBlk", "*U1", "LabLinBlk", "LabLinBlk", "LabTagBlk"}, LabLst.Select(Function(BlkRef) BlkRef.Name).ToArray)
        Assert.Equal({"40.00", "30.00", "10.00", "58.00"}, LabLst.Where(Function(BlkRef) BlkRef.Name = "LabLinBlk").Select(Function(BlkRef) Atts(BlkRef)("BOTLINE")).ToArray)
        ' * The closing side of 2 is under the shortest labelled length: a tag for the line table
        Assert.Equal("L1", Atts(LabLst(5))("TAGATT"))
        ' Midpoint of the closing side from 0,2 to 0,0.
        AssertAt(0, 1, LabLst(5).Position)
        Assert.Contains(" SF", Ents(Of MText)().Single.Contents)
    End Sub

    <Fact>
    Public Sub LabFigDimDimensionsEverySegmentOfTheFigures()
        ' Both figures are chosen by handle in one selection: two polyline segments plus the line
        ' make three dimensions.
        RunLab("LWPOLYLINE handle=2A v=70,10 v=80,10 v=80,40" & vbLf & "LINE handle=2B start=60,0 end=60,50", "LabFigDim|#2A #2B|")
        Dim DimLst As List(Of AlignedDimension) = Ents(Of AlignedDimension)()
        Assert.Equal(3, DimLst.Count)
        AssertAt(80, 40, DimLst(1).XLine2Point)
        ' The dimension line point of the first segment, 70,10 to 80,10, is its midpoint 75,10.
        AssertAt(75, 10, DimLst(0).DimLinePoint)
        Using ActTrn As Transaction = DimLst(0).Database.TransactionManager.StartTransaction
            Assert.Equal("MapFigDis", CType(DimLst(0).DimensionStyle.GetObject(OpenMode.ForRead), DimStyleTableRecord).Name)
        End Using
    End Sub

    <Fact>
    Public Sub LabPerOfsDimensionsEachVertexSquareToTheTarget()
        ' The first answer picks the target line at x = 60, the second the figure; its three
        ' vertices give three dimensions.
        RunLab("LINE handle=2A start=60,0,10 end=60,50,15" & vbLf & "LWPOLYLINE handle=2B v=70,10 v=80,10 v=80,40", "LabPerOfs|#2A|#2B|")
        Dim DimLst As List(Of AlignedDimension) = Ents(Of AlignedDimension)()
        Assert.Equal(3, DimLst.Count)
        ' * From each figure vertex to its foot on the target line
        AssertAt(80, 40, DimLst(2).XLine1Point)
        ' The foot of 80,40 on the vertical line x = 60 is 60,40; AssertAt ignores the target's
        ' rising Z.
        AssertAt(60, 40, DimLst(2).XLine2Point)
    End Sub

    <Fact>
    Public Sub LabPlnPrmLabelsTheAreaOfClosedFiguresOnly()
        ' Only the closed 50 by 40 figure is labelled: area 2000 at its centre 25,20. The open
        ' polyline gets nothing.
        RunLab("LWPOLYLINE handle=2A v=0,0 v=50,0 v=50,40 v=0,40 closed=1" & vbLf & "LWPOLYLINE handle=2B v=70,10 v=80,10 v=80,40", "LabPlnPrm|#2A #2B|")
        Dim LabTxt As MText = Ents(Of MText)().Single
        Assert.Equal("2000.00 SF", LabTxt.Contents)
        AssertAt(25, 20, LabTxt.Location)
        ' * Label and figure are linked both ways
        Assert.Equal("FL1", SpineRun.Obj(Of Polyline)("2A").GetXDataForApplication("DSMW_UPDATE").AsArray(1).Value)
    End Sub

    <Fact>
    Public Sub LabSegLeaWritesTheSegmentUnderTheLeaderStart()
        ' Picks at 60,20 on the line and at 80,25 on the polyline's second segment, each followed
        ' by a leader end; the third LabSegLea is cancelled.
        RunLab("LINE handle=2A start=60,0,10 end=60,50,15" & vbLf & "LWPOLYLINE handle=2B v=70,10 v=80,10 v=80,40",
               "LabSegLea|60,20|70,25|LabSegLea|80,25|90,20|LabSegLea|*CANCEL*")
        ' The line reads 50.00 though its Z rises from 10 to 15, which would make a 3D length of
        ' about 50.25: the plan length is shown.
        Assert.Equal({"S 00°00'00"" E\P50.00", "N 00°00'00"" E\P30.00"}, Ents(Of MText)().Select(Function(LabTxt) LabTxt.Contents).ToArray)
        Assert.Equal(2, Ents(Of Leader)().Count)
    End Sub

    <Fact>
    Public Sub PntInqCmpMarksTheSecondaryPointsNearThePrimaries()
        ' The PNT block carries POINT and DESC attributes. Inserts 2A and 2B become the Old group
        ' and 2C to 2E the New group.
        Dim PntDwg As String = "BLOCK handle=50 name=PNT" & vbLf & "ATTDEF owner=50 tag=POINT prompt=P text=0 position=0.5,0.5,0 height=1" & vbLf &
                               "ATTDEF owner=50 tag=DESC prompt=D text=0 position=0.5,-0.5,0 height=1"
        For Each PntRow As String() In {({"2A", "1", "0,0,10"}), ({"2B", "2", "100,0,20"}), ({"2C", "11", "1.2,0.9,10.5"}), ({"2D", "12", "100.3,0.4,20.5"}), ({"2E", "13", "50,50,20"})}
            PntDwg &= vbLf & "INSERT handle=" & PntRow(0) & " block=PNT position=" & PntRow(2) & vbLf &
                      "ATTRIB owner=" & PntRow(0) & " tag=POINT text=" & PntRow(1) & " position=" & PntRow(2) & " height=1" & vbLf &
                      "ATTRIB owner=" & PntRow(0) & " tag=DESC text=IP position=" & PntRow(2) & " height=1"
        Next
        ' The groups are made first, then compared with a 2-unit search radius; the report is
        ' labelled and sent to Excel.
        Dim RunOut As String = RunLab(PntDwg, "PntGrpCmd|Add|Old|#2A #2B||PntGrpCmd|Add|New|#2C #2D #2E||PntInqCmp|@PriLst=Old|@SecLst=New|@FndRad=2|@TbrGap=1|@TbrOld=1|@GenRep|@TbrLab|@TbrExl")
        Dim MrkRef As BlockReference = Ents(Of BlockReference)().Single(Function(BlkRef) BlkRef.Name = "PntInqCmp")
        ' * Point 12 lies 0.5 from point 2 (13 is beyond the radius): one marker halfway; 11, 1.5 from point 1, is dimensioned
        AssertAt(100.15, 0.2, MrkRef.Position)
        ' From point 2 (100,0,20) to point 12 (100.3,0.4,20.5): 0.4 north, 0.3 east, 0.5 up.
        Assert.Equal({"0.400 N", "0.300 E", "0.500 +"}, {Atts(MrkRef)("VERT"), Atts(MrkRef)("HORZ"), Atts(MrkRef)("ELEV")})
        ' * Labelling leaves each pair's direction and distance in its own row of the report
        Dim CsvLin As String() = File.ReadAllLines(RunOut.Split(CChar(vbLf)).Single(Function(L) L.StartsWith("Excel: ")).Substring(7).Trim)
        ' From 0,0 to 1.2,0.9 the bearing is atan(1.2/0.9) = 53°07'48" and the distance 1.5; the
        ' CSV doubles the seconds quote.
        Assert.EndsWith("53°07'48"""""",1.500", CsvLin(2))
        ' From 100,0 to 100.3,0.4: atan(0.3/0.4) = 36°52'12", distance 0.5.
        Assert.EndsWith("36°52'12"""""",0.500", CsvLin(4))
    End Sub

    <Fact>
    Public Sub ImgLnkInsShowsTheImageLinkedToTheObjectUnderTheCursor()
        For Each ImgNam As String In {"lnk_a.png", "lnk_b.png"}
            Using ImgBmp As New Bitmap(40, 30) : ImgBmp.Save(Path.Combine(Path.GetTempPath, ImgNam), ImageFormat.Png) : End Using
        Next
        ' * The cursor passes over b, then over a note (not an image: b stays), then over a
        Dim RunOut As String = RunLab("POINT handle=2A position=0,0 hyperlink=" & Path.Combine(Path.GetTempPath, "lnk_a.png") & "||" & vbLf &
                                      "POINT handle=2B position=10,0 hyperlink=" & Path.Combine(Path.GetTempPath, "lnk_b.png") & "||" & vbLf &
                                      "POINT handle=2C position=20,0 hyperlink=notes.txt||",
                                      "ImgLnkIns|LabSegLea|10,0|*CANCEL*|@FilLbl|LabSegLea|20,0|*CANCEL*|@FilLbl|LabSegLea|0,0|*CANCEL*|@FilLbl")
        ' The inspector palette is found by the ImgLinkInspect control it hosts, then hidden so it
        ' does not carry into later tests.
        Dim PalFrm As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms.OfType(Of System.Windows.Forms.Form).First(Function(CurFrm) CurFrm.Controls.OfType(Of ImgLinkInspect).Any)
        PalFrm.Hide()
        ' Splitting on the message gives one more piece than the number of times it occurs: lnk_b
        ' is copied twice, over b and again over the note.
        Assert.Equal(2, RunOut.Split({"DS> [lnk_b] Copied to Clipboard !!!"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("DS> [lnk_a] Copied to Clipboard !!!", RunOut)
    End Sub

    <Fact>
    Public Sub ImgPltRasSaysTheEngineDoesNotSupportIt()
        Assert.Contains("DS> CAD Engine does not support this command !!!", RunLab("", "ImgPltRas"))
    End Sub

    <Fact>
    Public Sub ImgSymPlcPlacesACameraPerImageOfTheFolder()
        Dim ImgFol As String = Path.Combine(Path.GetTempPath, "symplc")
        Directory.CreateDirectory(ImgFol)
        For Each ImgNam As String In {"cam_a.jpg", "cam_b.jpg"}
            Using ImgBmp As New Bitmap(40, 30) : ImgBmp.Save(Path.Combine(ImgFol, ImgNam), ImageFormat.Jpeg) : End Using
        Next
        File.WriteAllText(Path.Combine(ImgFol, "notes.txt"), "x")
        ' * No drawing system: refused
        Assert.Contains("DS> Current Drawing System Not Assigned!", RunLab("", "ImgSymPlc"))
        ' The header sets the drawing system. @NonCrd with northing 5000 and easting 2000 gives
        ' the place for images without a position.
        RunLab("HEADER CGEOCS=TX83-CF", "ImgSymPlc|@NonCrd=1|@NonNor=5000|@NonEas=2000|@file=" & ImgFol & "|@TbrFol|@Accept")
        ' * Images without a GPS position go to the given point; the note is not an image
        Dim CamLst As List(Of BlockReference) = Ents(Of BlockReference)()
        ' Each camera's hyperlink description is its image name without extension; sorted because
        ' placing order is not checked.
        Assert.Equal({"cam_a", "cam_b"}, CamLst.Select(Function(BlkRef) BlkRef.Hyperlinks(0).Description).OrderBy(Function(DesStr) DesStr).ToArray)
        Assert.True(CamLst.All(Function(BlkRef) BlkRef.Name = "GpsCamera"))
        ' Easting 2000 becomes X and northing 5000 becomes Y.
        AssertAt(2000, 5000, CamLst(0).Position)
    End Sub

    <Fact>
    Public Sub ParDrwSetDrawsTheSetbacksInsideTheLot()
        ' The front offset is not typed in the script, so it is preset in the registry; side and
        ' rear are answered at the prompts.
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "ParSetBak", "FrtOfs", 15.0)
        ' * A 100 x 45 lot; front 15 along the south side, sides 6, rear 20, picked in clockwise order
        RunLab("LWPOLYLINE handle=2A v=0,0 v=100,0 v=100,45 v=0,45 closed=1" & vbLf & "MTEXT handle=30 location=50,22 height=2 contents=""LOT 1""",
               "ParCnvObj|ALL||ParDrwSet|Side|6|Rear|20|#30|100,0|0,0|0,45|100,45")
        Dim SetPln As Polyline = Ents(Of Polyline)().Last
        Assert.True(SetPln.Closed)
        ' Front 15 in from y = 0 gives y = 15, rear 20 in from y = 45 gives y = 25, and sides 6 in
        ' give x = 6 and x = 94; the setback starts at the corner by the first pick.
        AssertAt(94, 15, SetPln.GetPoint3dAt(0))
        AssertAt(6, 15, SetPln.GetPoint3dAt(1))
        AssertAt(6, 25, SetPln.GetPoint3dAt(2))
        AssertAt(94, 25, SetPln.GetPoint3dAt(3))
    End Sub

End Class
