Imports Bricscad.ApplicationServices
Imports Bricscad.StandIn
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

' The label (LAB), parcel (PAR), contour (PLC) and profile (PRO) jobs: contour elevations from a
' picked line or from labels, contour groups, the profile export.

Public Class LabelParcelTests

    ''' <summary>Three contours along X at Y 10, 20 and 30.</summary>
    Private Const CntDwg As String =
        "LWPOLYLINE handle=2A v=0,10 v=100,10" & vbLf &
        "LWPOLYLINE handle=2B v=0,20 v=100,20" & vbLf &
        "LWPOLYLINE handle=2C v=0,30 v=100,30"

    ''' <summary>Loads the commands and opens a drawing of the given object lines, then runs the script lines.</summary>
    Private Shared Function OpenRun(DwgTxt As String, Lines As String) As String
        ' Each call rewrites the same temporary drawing file from the object lines and opens it,
        ' so every run starts from a fresh drawing, and only the script's own output is returned,
        ' not that of the OPEN step.
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "labpar_test.dwg")
        File.WriteAllText(DwgFil, DwgTxt & vbLf)
        Run("OPEN " & DwgFil)
        Return Run(Lines)
    End Function

    ''' <summary>
    ''' The expected layers agree with a contour being major when its elevation is a multiple of
    ''' five intervals: with an interval of 2, 100 is a multiple of 10 but 102 and 104 are not.
    ''' </summary>
    <Fact>
    Public Sub SetElevationsNumbersContoursAlongThePickedLineAndSplitsMajorMinor()
        RegPutValue("TaltaZa", "PlcSetElv", "PrcDir", "Up")
        RegPutValue("TaltaZa", "PlcSetElv", "LayMaj", "CONTMAJ")
        RegPutValue("TaltaZa", "PlcSetElv", "LayMin", "CONTMIN")
        ' * Picked from the top down: the first contour crossed takes the first elevation
        OpenRun(CntDwg, "PlcSetElv" & vbLf & "Interval" & vbLf & "2" & vbLf & "50,40" & vbLf & "50,0" & vbLf & "100")
        ' The pick goes from 50,40 down to 50,0 and crosses Y 30, 20 and 10 in turn, so 2C gets
        ' 100, 2B gets 102 and 2A gets 104 when stepping up by 2.
        Dim TopPly As Polyline = SpineRun.Obj(Of Polyline)("2C"), MidPly As Polyline = SpineRun.Obj(Of Polyline)("2B"), LowPly As Polyline = SpineRun.Obj(Of Polyline)("2A")
        Assert.Equal({100.0, 102.0, 104.0}, {TopPly.Elevation, MidPly.Elevation, LowPly.Elevation})
        ' * Every fifth interval is major
        Assert.Equal({"CONTMAJ", "CONTMIN", "CONTMIN"}, {TopPly.Layer, MidPly.Layer, LowPly.Layer})
        ' * Down counts the other way; a run ends with its settings saved
        RegPutValue("TaltaZa", "PlcSetElv", "PrcDir", "Down")
        ' No Interval option is given here, so the run reuses the interval of 2 saved by the
        ' previous run; picked upward, 2A is crossed first and takes 110, then 108 and 106.
        OpenRun(CntDwg, "PlcSetElv" & vbLf & "50,0" & vbLf & "50,40" & vbLf & "110")
        Assert.Equal({110.0, 108.0, 106.0}, {SpineRun.Obj(Of Polyline)("2A").Elevation, SpineRun.Obj(Of Polyline)("2B").Elevation, SpineRun.Obj(Of Polyline)("2C").Elevation})
        Assert.Equal("2.00", CDbl(RegGetValue("TaltaZa", "PlcSetElv", "PrcInt", 0.0)).ToString("0.00"))
        ' * Stepped by 0.2 from 50.6, the third contour is 51.0 and major
        RegPutValue("TaltaZa", "PlcSetElv", "PrcDir", "Up")
        ' Stepping up from 50.6 by 0.2 gives 2C 50.6, 2B 50.8 and 2A 51.0; only 51.0 is a multiple
        ' of 1.0, five intervals.
        OpenRun(CntDwg, "PlcSetElv" & vbLf & "Interval" & vbLf & "0.2" & vbLf & "50,40" & vbLf & "50,0" & vbLf & "50.6")
        Assert.Equal({"CONTMIN", "CONTMIN", "CONTMAJ"}, {SpineRun.Obj(Of Polyline)("2C").Layer, SpineRun.Obj(Of Polyline)("2B").Layer, SpineRun.Obj(Of Polyline)("2A").Layer})
        ' The elevation is compared to 9 decimals because adding 0.2 twice to 50.6 need not give
        ' exactly 51.0 in floating point.
        Assert.Equal(51.0, SpineRun.Obj(Of Polyline)("2A").Elevation, 9)
        ' * An interval of 0 gives every contour the first elevation, on the minor layer
        OpenRun(CntDwg, "PlcSetElv" & vbLf & "Interval" & vbLf & "0" & vbLf & "50,40" & vbLf & "50,0" & vbLf & "100")
        ' With a zero step, no contour moves off the first elevation, and none of them is marked
        ' major.
        Assert.Equal({100.0, 100.0, 100.0}, {SpineRun.Obj(Of Polyline)("2C").Elevation, SpineRun.Obj(Of Polyline)("2B").Elevation, SpineRun.Obj(Of Polyline)("2A").Elevation})
        Assert.Equal({"CONTMIN", "CONTMIN", "CONTMIN"}, {SpineRun.Obj(Of Polyline)("2C").Layer, SpineRun.Obj(Of Polyline)("2B").Layer, SpineRun.Obj(Of Polyline)("2A").Layer})
    End Sub

    <Fact>
    Public Sub SetElevationsFromLabelsGivesContoursUnderTheLabelItsValue()
        RegPutValue("TaltaZa", "PlcSetElv", "PrcInt", 2.0)
        RegPutValue("TaltaZa", "PlcSetElv", "LayMaj", "CONTMAJ")
        RegPutValue("TaltaZa", "PlcSetElv", "LayMin", "CONTMIN")
        ' The text at Y 19 lies nearest contour 2B at Y 20, and the mtext at Y 31 lies nearest 2C
        ' at Y 30; no label lies near 2A at Y 10.
        OpenRun(CntDwg & vbLf & "TEXT handle=30 position=40,19 height=2 text=110" & vbLf & "MTEXT handle=31 location=60,31 height=2 width=8 contents=""\\A1;{\\C1;112}""",
                "PlcSetElv" & vbLf & "Text" & vbLf & "#30 #31" & vbLf & vbLf & "*CANCEL*")
        ' 110 is a multiple of 10, five saved intervals of 2, so 2B goes on the major layer; 112
        ' is not, so 2C stays minor.
        Assert.Equal(110.0, SpineRun.Obj(Of Polyline)("2B").Elevation)
        Assert.Equal("CONTMAJ", SpineRun.Obj(Of Polyline)("2B").Layer)
        ' * An mtext label is read without its format codes
        Assert.Equal(112.0, SpineRun.Obj(Of Polyline)("2C").Elevation)
        Assert.Equal("CONTMIN", SpineRun.Obj(Of Polyline)("2C").Layer)
        ' The unlabelled contour keeps the default elevation of 0.
        Assert.Equal(0.0, SpineRun.Obj(Of Polyline)("2A").Elevation)
    End Sub

    <Fact>
    Public Sub ContourGroupAddReportAndUngroup()
        ' Only 2A (elevation 5) and 2C (elevation 9) go into the group, so the report should hold
        ' exactly these two rows.
        Dim RunOut As String = OpenRun(CntDwg.Replace("v=0,10", "elevation=5 v=0,10").Replace("v=0,30", "elevation=9 v=0,30"),
                                       "PlcGrpCmd" & vbLf & "Add" & vbLf & "Hill" & vbLf & "#2A #2C" & vbLf & vbLf &
                                       "PlcGrpCmd" & vbLf & "Report" & vbLf & "Hill")
        ' * Kept under the DSCG_ prefix; the report lists the highest contour first
        Assert.Contains("DSCG_Hill", SupExtGroup.GroupList(""))
        ' The search starts at the report header, so contour handles echoed earlier in the output
        ' cannot match.
        Dim RptIdx As Integer = RunOut.IndexOf("Handle,Elevation,Area")
        Assert.True(RptIdx >= 0, RunOut)
        ' 2C at elevation 9 must appear before 2A at elevation 5.
        Assert.True(RunOut.IndexOf("2C,9", RptIdx) < RunOut.IndexOf("2A,5", RptIdx), RunOut)
        ' * A name without the prefix is unknown to the command
        Run("PlcGrpCmd" & vbLf & "Ungroup" & vbLf & "DSCG_Hill")
        ' The group still exists after asking to ungroup by its full stored name.
        Assert.Contains("DSCG_Hill", SupExtGroup.GroupList(""))
        ' The lower-case short name removes the group, so the command adds the prefix itself and
        ' does not care about case here.
        Run("PlcGrpCmd" & vbLf & "Ungroup" & vbLf & "hill")
        Assert.DoesNotContain("DSCG_Hill", SupExtGroup.GroupList(""))
        ' Ungrouping leaves the member contours and their elevations in place.
        Assert.Equal(5.0, SpineRun.Obj(Of Polyline)("2A").Elevation)
    End Sub

    Private Shared Function DataFolder() As String
        ' Resolves three folders up from the test output directory to a data folder next to the
        ' test sources.
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data"))
    End Function

    <Fact>
    Public Sub CoordinateLabelShowsTheInsertPointThroughItsBlockFields()
        ' The commands are loaded first, so the default data folder can be changed before OpenRun.
        SpineRun.LoadTaltaZa()
        Dim OldFol As String = MapDefault.GenDatFol
        Try
            ' The data folder is swapped only for the run and restored in Finally, so other tests
            ' see the previous value even if the run fails.
            MapDefault.GenDatFol = DataFolder()
            ' The APPID entry registers the xdata application name that the label's xdata is later
            ' read under.
            OpenRun("APPID name=DSMW_UPDATE", "LabCrdPnt" & vbLf & "123.456,78.9" & vbLf & vbLf)
        Finally
            MapDefault.GenDatFol = OldFol
        End Try
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' Single fails the test unless the run inserted exactly one block reference into model
            ' space.
            Dim LabRef As BlockReference = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(CurOid) CurOid.GetObject(OpenMode.ForRead)).OfType(Of BlockReference).Single
            Assert.Equal("LabCrdBlk", LabRef.Name)
            Dim AtrTxt As New Dictionary(Of String, String)
            For Each AtrOid As ObjectId In LabRef.AttributeCollection
                Dim CurAtr As AttributeReference = AtrOid.GetObject(OpenMode.ForRead)
                AtrTxt(CurAtr.Tag) = CurAtr.TextString
            Next
            ' * The block's fields were pointed at the new insert
            Assert.Equal("123.46", AtrTxt("EAST"))
            Assert.Equal("N 78.90", AtrTxt("NORTH"))
            ' Index 1 is the value that follows the application name in the xdata list.
            Assert.Equal("FU1", LabRef.GetXDataForApplication("DSMW_UPDATE").AsArray(1).Value)
        End Using
    End Sub

    <Fact>
    Public Sub SlopeLabelsFollowTheTemplateOnStraightSegmentsOnly()
        SpineRun.LoadTaltaZa()
        Dim OldTpl As String = MapDefault.LblSlpTpl
        Try
            ' With this template, the segment from 0,0,0 to 100,0,2 rises 2 over 100, giving 2.0%
            ' slope, 100.00 horizontal distance and a ratio of 100/2 = 50.
            MapDefault.LblSlpTpl = "[SP,1]% [HD,2] [SR,0]:1"
            ' The 3D polyline has a sloped segment and a flat one; the second polyline has a bulge
            ' of 0.5 on its only segment, making it an arc.
            OpenRun("APPID name=DSMW_UPDATE" & vbLf & "POLYLINE3D handle=2A v=0,0,0 v=100,0,2 v=100,50,2" & vbLf &
                    "LWPOLYLINE handle=2B v=0,80,0.5 v=20,80 elevation=3",
                    "LabSlpPrm" & vbLf & "All" & vbLf & "#2A #2B" & vbLf & vbLf)
        Finally
            MapDefault.LblSlpTpl = OldTpl
        End Try
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim LabLst As List(Of AlignedDimension) = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(CurOid) CurOid.GetObject(OpenMode.ForRead)).OfType(Of AlignedDimension).ToList
            ' * A flat segment has no slope ratio; the arc of the polyline gets no label
            Assert.Equal({"2.0% 100.00 50:1", "0.0% 50.00 -:1"}, LabLst.Select(Function(CurDim) CurDim.DimensionText).ToArray)
            Assert.Equal("MapSlpLab", CType(LabLst(0).DimensionStyle.GetObject(OpenMode.ForRead), DimStyleTableRecord).Name)
        End Using
    End Sub

    <Fact>
    Public Sub DeedEntryTraversesCoursesAndCurvesAndReportsTheClosure()
        SpineRun.LoadTaltaZa()
        Dim OldAzi As Boolean = MapDefault.GenUseAzi
        Dim RunOut As String
        Try
            ' Azimuth mode makes the plain numbers 0, 90, 180 and 270 directions clockwise from
            ' north.
            MapDefault.GenUseAzi = True
            ' * North 100, a right curve of 90 degrees and radius 50, east 50, south 150, west 99.99 (north 10 undone)
            RunOut = OpenRun("", "ParDedInp" & vbLf & "LotA" & vbLf & "0,0" & vbLf & "0" & vbLf & "100" & vbLf &
                             "Curve" & vbLf & "Right" & vbLf & "DR" & vbLf & "90" & vbLf & "50" & vbLf &
                             "90" & vbLf & "50" & vbLf & "180" & vbLf & "150" & vbLf & "270" & vbLf & "99.99" & vbLf & "0" & vbLf & "10" & vbLf & "Undo" & vbLf & "End")
        Finally
            MapDefault.GenUseAzi = OldAzi
        End Try
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim CrvArc As Arc = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(CurOid) CurOid.GetObject(OpenMode.ForRead)).OfType(Of Arc).Single
            ' Heading north at 0,100 and turning right with radius 50 puts the centre 50 to the
            ' east; 90 degrees of turn ends at 50,150, heading east.
            Assert.True(CrvArc.Center.IsEqualTo(New Point3d(50, 100, 0), New Tolerance(0.000001, 0.000001)), CrvArc.Center.ToString)
            Assert.True(CrvArc.EndPoint.IsEqualTo(New Point3d(50, 150, 0), New Tolerance(0.000001, 0.000001)) OrElse CrvArc.StartPoint.IsEqualTo(New Point3d(50, 150, 0), New Tolerance(0.000001, 0.000001)))
            ' The four straight courses are 100, 50, 150 and 99.99; the undone north 10 leaves no
            ' line.
            Assert.Equal(4, SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Count(Function(CurOid) TypeOf CurOid.GetObject(OpenMode.ForRead) Is Line))
        End Using
        ' The last course ends at 0.01,0, so the gap back to 0,0 is 0.01 toward azimuth 270.
        Assert.Contains("CloAzi: 270°00'00"" CloDis: 0.0100", RunOut)
        ' Total length is 100 + 78.5398 (50 × π/2) + 50 + 150 + 99.99 = 478.5298, and 478.5298 /
        ' 0.01 rounds to 47853.
        Assert.Contains("TotDis: 478.5298 CloRat: 1/47853", RunOut)
        ' * The script holds the courses to draw the parcel again
        Dim ScrLin As String() = File.ReadAllLines(Path.Combine(Path.GetTempPath, "LotA.scr"))
        ' The script writes the Curve and Right keywords shortened to C and R.
        Assert.Equal({"ParDedInp", "LotA", "0,0", "0", "100", "C", "R", "DR", "90", "50"}, ScrLin.Take(10).ToArray)
        ' The closure line is written as a comment, second to last in the script.
        Assert.StartsWith("; CloAzi: ", ScrLin(ScrLin.Length - 2))
    End Sub

    <Fact>
    Public Sub DeedEntryClosingExactlyReportsTheClosure()
        ' * A 60 x 100 rectangle by bearings
        Dim RunOut As String = OpenRun("", "ParDedInp" & vbLf & "LotB" & vbLf & "0,0" & vbLf & "N00.0000E" & vbLf & "100" & vbLf & "N90.0000E" & vbLf & "60" & vbLf &
                                       "S00.0000E" & vbLf & "100" & vbLf & "N90.0000W" & vbLf & "60" & vbLf & "End")
        Assert.Contains("CloDis: 0.0000", RunOut)
        ' With a zero closure distance, the ratio is reported as 1/0.
        Assert.Contains("TotDis: 320.0000 CloRat: 1/0", RunOut)
    End Sub

    <Fact>
    Public Sub ConvertMakesParcelsNamedByTheLabelsInside()
        ' 2A is a 50 x 40 closed square holding the text at 20,20 and carrying OWNER xdata; 2B is
        ' closed but holds no text; 2C is open with two points.
        OpenRun("APPID name=DSMW_XDATA" & vbLf &
                "LWPOLYLINE handle=2A v=0,0 v=50,0 v=50,40 v=0,40 closed=1 x1001=DSMW_XDATA x1000=OWNER¦Ann" & vbLf &
                "LWPOLYLINE handle=2B v=50,0 v=90,0 v=90,40 v=50,40 closed=1" & vbLf &
                "LWPOLYLINE handle=2C v=0,60 v=20,60" & vbLf &
                "TEXT handle=30 position=20,20 height=2 text=""LOT 1""",
                "ParCnvObj" & vbLf & "ALL" & vbLf & vbLf)
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            ' * A label's text without blanks names its parcel; an unlabelled one takes its id
            Assert.Equal({"2B", "LOT1"}, Parcels.List.OrderBy(Function(ParNam) ParNam).ToArray)
            Dim LotGrp As Group = SupExtGroup.GroupByName("DSPG_LOT1")
            Assert.Equal({"2A", "30"}, LotGrp.GetAllEntityIds.Select(Function(CurOid) CurOid.Handle.ToString).OrderBy(Function(HndStr) HndStr).ToArray)
            Dim LotPln As Polyline = Parcels.GetData("LOT1", False).PlnObj
            ' 50 x 40 gives the expected 2000 square units.
            Assert.Equal(2000.0, LotPln.Area, 6)
            ' The xdata on the source polyline is carried onto the parcel polyline.
            Assert.Equal("Ann", SupExtEntity.GetExtended(LotPln, "DSMW_XDATA")("OWNER"))
            ' * An open two-point polyline gives no parcel and is marked
            Assert.Equal(1, SpineRun.Obj(Of Polyline)("2C").ColorIndex)
        End Using
    End Sub

    <Fact>
    Public Sub BreakAllSplitsCrossingCurvesIntoPieces()
        ' 2A and 2B cross at 5,5, and 2C touches neither.
        Dim RunOut As String = OpenRun("LINE handle=2A start=0,0 end=10,10" & vbLf & "LINE handle=2B start=0,10 end=10,0" & vbLf & "LINE handle=2C start=20,0 end=30,0",
                                       "ParBrkAll" & vbLf & "ALL" & vbLf & vbLf)
        ' Each crossing line is split in two, giving four pieces, plus the untouched 2C makes
        ' five.
        Assert.Contains("DS> Total of (5) Objects Remain", RunOut)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim LinLst As List(Of Line) = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(CurOid) CurOid.GetObject(OpenMode.ForRead)).OfType(Of Line).ToList
            Assert.Equal(5, LinLst.Count)
            ' All four pieces from the crossing end at the intersection point 5,5.
            Assert.Equal(4, LinLst.Where(Function(CurLin) CurLin.StartPoint.IsEqualTo(New Point3d(5, 5, 0)) OrElse CurLin.EndPoint.IsEqualTo(New Point3d(5, 5, 0))).Count)
        End Using
    End Sub

    <Fact>
    Public Sub TransformFitsHelmertFromThreePointPairsAndMovesTheSelection()
        ' * Old to new: turned 90 degrees left, scaled by 2, moved to 100,100
        Dim RunOut As String = OpenRun("LINE handle=2A start=0,0 end=10,0",
                                       "ObjCrdTrn" & vbLf & "Helmert" & vbLf & "Points" & vbLf & "0,0" & vbLf & "10,0" & vbLf & "0,10" & vbLf &
                                       "100,100" & vbLf & "100,120" & vbLf & "80,100" & vbLf & "#2A" & vbLf & vbLf & vbLf)
        Dim CurLin As Line = SpineRun.Obj(Of Line)("2A")
        Assert.True(CurLin.StartPoint.IsEqualTo(New Point3d(100, 100, 0), New Tolerance(0.000001, 0.000001)), CurLin.StartPoint.ToString)
        Assert.True(CurLin.EndPoint.IsEqualTo(New Point3d(100, 120, 0), New Tolerance(0.000001, 0.000001)), CurLin.EndPoint.ToString)
        Assert.Contains("Scale X Axis,2", RunOut)
        Assert.Contains("Rotate Z Axis,90", RunOut)
    End Sub

    <Fact>
    Public Sub ProfileExportKeepsItsSettingsAndSkipsObjectsWithoutProfilePoints()
        Dim OutFil As String = Path.Combine(Path.GetTempPath, "labpar_profile.csv")
        ' Any earlier output is deleted, so the final absence check means this run wrote nothing.
        If File.Exists(OutFil) Then File.Delete(OutFil)
        ' The stored format is seeded in mixed case before the run changes it.
        RegPutValue("TaltaZa", "ProExpFil", "FilTyp", "dXf")
        ' The second Type prompt is answered with Enter only, so it must keep Csv; the last line
        ' supplies the output path.
        Dim RunOut As String = OpenRun(CntDwg, "ProExpFil" & vbLf & "Type" & vbLf & "Csv" & vbLf & "Type" & vbLf & vbLf &
                                       "Proceed" & vbLf & "#2A" & vbLf & vbLf & "@file=" & OutFil)
        ' * The format prompt offers the saved format, so Enter keeps Csv
        Assert.Equal("Csv", RegGetValue("TaltaZa", "ProExpFil", "FilTyp", ""))
        Assert.Contains("DS> Type: [Csv]", RunOut)
        Assert.Contains("No Profile Points Found", RunOut)
        ' 2A is a plain contour with no profile points, so no file is written.
        Assert.False(File.Exists(OutFil))
    End Sub

End Class
