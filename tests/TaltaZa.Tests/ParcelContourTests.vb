Imports Bricscad.ApplicationServices
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

''' <summary>
''' Parcels (PAR) and contours (PLC) of AppCommand through their command names: the parcel
''' manager, reports, legal descriptions, shapefiles and deed entry; contour deletion, elevation
''' change, index layers, labels, shapefiles and volumes.
''' </summary>
Public Class ParcelContourTests

    ''' <summary>Lot A 100 x 50; lot B a 100 x 100 square with a half circle (radius 50) bowing east; a label inside each.</summary>
    Private Const LotDwg As String =
        "LWPOLYLINE handle=2A v=0,0 v=100,0 v=100,50 v=0,50 closed=1" & vbLf &
        "LWPOLYLINE handle=2B v=200,0 v=300,0,1 v=300,100 v=200,100 closed=1" & vbLf &
        "TEXT handle=30 position=50,25 height=2 text=LotA" & vbLf &
        "TEXT handle=31 position=250,50 height=2 text=LotB"

    ''' <summary>Closed contours at 100, 102, 104 and 110: squares of 100, 80, 60 and 20.</summary>
    Private Const CntDwg As String =
        "LWPOLYLINE handle=2A elevation=100 v=0,0 v=100,0 v=100,100 v=0,100 closed=1" & vbLf &
        "LWPOLYLINE handle=2B elevation=102 v=10,10 v=90,10 v=90,90 v=10,90 closed=1" & vbLf &
        "LWPOLYLINE handle=2C elevation=104 v=20,20 v=80,20 v=80,80 v=20,80 closed=1" & vbLf &
        "LWPOLYLINE handle=2D elevation=110 v=40,40 v=60,40 v=60,60 v=40,60 closed=1"

    ''' <summary>Opens the lots, makes them parcels named by their labels, then runs the lines.</summary>
    Private Shared Function LotRun(Lines As String) As String
        ' Each caller starts from LotDwg with both boundaries already made parcels. ALL picks
        ' everything and the blank line ends the selection, so the test lines that follow act on
        ' parcels LotA and LotB.
        Return SpineRun.OpenRun(LotDwg, "ParCnvObj" & vbLf & "ALL" & vbLf & vbLf & Lines)
    End Function

    ''' <summary>The parcels of the active drawing, sorted.</summary>
    Private Shared Function ParNames() As List(Of String)
        ' Parcels.List is read with a transaction open on the active database. The names are
        ' sorted so assertions can compare them with fixed arrays whatever order the list holds.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return Parcels.List.OrderBy(Function(ParNam) ParNam).ToList
        End Using
    End Function

    ''' <summary>The ACAD_TABLE line of a drawing dump.</summary>
    Private Shared Function TableLine() As String
        ' Single throws if the dump holds no ACAD_TABLE line or more than one, so each caller
        ' expects exactly one table in the drawing.
        Return HostRun.Run("DUMP").Split(CChar(vbLf)).Single(Function(DmpLin) DmpLin.StartsWith("ACAD_TABLE"))
    End Function

    ''' <summary>
    ''' Gives a path in the temp folder for a test file; the file itself is not created.
    ''' </summary>
    Private Shared Function TempFile(FilNam As String) As String
        Dim FilPth As String = Path.Combine(Path.GetTempPath, FilNam)
        ' Deletes every temp file with the same base name under any extension, e.g. lots_out.* for
        ' lots_out.shp. This keeps a shapefile's companion files from an earlier run from being
        ' read back.
        For Each OldFil As String In Directory.GetFiles(Path.GetTempPath, Path.GetFileNameWithoutExtension(FilNam) & ".*") : File.Delete(OldFil) : Next
        Return FilPth
    End Function

#Region "Parcels"

    <Fact>
    Public Sub ManagerRenamesRenumbersAndDeletesParcels()
        ' LotA is renamed to Lot9 first. Renaming LotB to the same Lot9 is then refused, so the
        ' names end as Lot9 and LotB.
        Dim RunOut As String = LotRun("ParManDia" & vbLf & "@ParLst=LotA" & vbLf & "@ParNam=Lot9" & vbLf & "@ParRen" & vbLf &
                                      "@ParLst=LotB" & vbLf & "@ParNam=Lot9" & vbLf & "@ParRen" & vbLf & "@ParCls")
        ' * A name in use is refused
        Assert.Contains("DS> Parcel Name Not Valid Or In Use: Lot9", RunOut)
        ' Lot9 sorts before LotB because the digit 9 comes before the letter B.
        Assert.Equal({"Lot9", "LotB"}, ParNames())
        ' * Renumbered in list order under the prefix; a deleted parcel leaves its boundary
        HostRun.Run("ParManDia" & vbLf & "@ParNam=P-" & vbLf & "@ParNum" & vbLf & "@ParLst=P-2" & vbLf & "@ParDel" & vbLf & "@ParCls")
        ' With prefix P- the two parcels become P-1 (Lot9) and P-2 (LotB) in list order. Deleting
        ' P-2 leaves only P-1.
        Assert.Equal({"P-1"}, ParNames())
        ' Polyline 2B was LotB's boundary. It still opens with its four vertices after its parcel,
        ' P-2, was deleted.
        Assert.Equal(4, SpineRun.Obj(Of Polyline)("2B").NumberOfVertices)
    End Sub

    <Fact>
    Public Sub SummaryReportListsPerimetersAndAreas()
        ' @TbrTbl asks for the table's insertion point: 500,0, clear of both lots. The trailing
        ' blank line ends the prompt.
        Dim RunOut As String = LotRun("ParSumRep" & vbLf & "@RepGen" & vbLf & "@TbrTbl" & vbLf & "500,0" & vbLf)
        Assert.Contains("DS> Parcels: 2", RunOut)
        Dim TblLin As String = TableLine()
        ' LotA's row shows 4 courses, perimeter 2 × (100 + 50) = 300 and area 100 × 50 = 5000.
        ' LotB's three straight sides add up to 300 and its half circle to π × 50 = 157.0796,
        ' hence 457.0796.
        Assert.Contains("cell.1.0=LotA cell.1.1="""" cell.1.2=4 cell.1.3=300 cell.1.4=5000", TblLin)
        ' * The curve counts its arc length in the perimeter
        Assert.Contains("cell.2.0=LotB cell.2.1="""" cell.2.2=4 cell.2.3=457.0796", TblLin)
    End Sub

    <Fact>
    Public Sub DetailReportListsCoursesAndCurves()
        ' Same drawing and table placement as the summary report, but with one row per course.
        LotRun("ParDetRep" & vbLf & "@RepGen" & vbLf & "@TbrTbl" & vbLf & "500,0" & vbLf)
        Dim TblLin As String = TableLine()
        ' LotA's first course runs from 0,0 to 100,0, due east, so its bearing is N 90° E and its
        ' length 100.
        Assert.Contains("cell.1.0=LotA cell.1.1=1 cell.1.2=""N 90°00'00\"" E"" cell.1.3=100 cell.1.4=""""", TblLin)
        ' Rows 1 to 4 are LotA's four courses. Row 5 closes the lot and is blank except for the
        ' area 5000 in its last column. LotB's rows follow, with its curve as course 2 in row 7.
        Assert.Contains("cell.5.0=LotA cell.5.1="""" cell.5.2="""" cell.5.3="""" cell.5.4="""" cell.5.5="""" cell.5.6="""" cell.5.7=5000", TblLin)
        ' * The half circle: chord due north, radius 50, turning left through 180 degrees
        Assert.Contains("cell.7.0=LotB cell.7.1=2 cell.7.2=""N 00°00'00\"" E"" cell.7.3=100 cell.7.4=50 cell.7.5=""180°00'00\"" L"" cell.7.6=157.0796", TblLin)
    End Sub

    <Fact>
    Public Sub LegalDescriptionWrittenFromTheCourses()
        ' Old copies are cleared first, so an old file cannot stand in for a failed save.
        Dim DesFil As String = TempFile("lotb_legal.txt")
        ' LotB is picked in the dialog's list, the description is saved to DesFil, and the dialog
        ' is closed.
        LotRun("ParWrtDes" & vbLf & "@ParCmb=LotB" & vbLf & "@DesSav" & vbLf & "@file=" & DesFil & vbLf & "@DesCls")
        Dim DesTxt As String = File.ReadAllText(DesFil)
        ' The description starts at LotB's first vertex, printed to three decimals.
        Assert.Contains("Beginning at a point having coordinates 200.000,0.000;", DesTxt)
        Assert.Contains("thence N 90°00'00.00"" E a distance of 100.000;", DesTxt)
        ' The curve from 300,0 to 300,100 has a chord due north. The bulge of 1 at 300,0 makes it
        ' a half circle: delta 180°, radius 50, arc length π × 50 ≈ 157.080.
        Assert.Contains("thence along a curve to the left having a radius of 50.000, a delta of 180°00'00.00"", an arc length of 157.080 and a chord bearing N 00°00'00.00"" E a distance of 100.000;", DesTxt)
        ' The closing course runs from 200,100 back down to 200,0, due south.
        Assert.Contains("thence S 00°00'00.00"" E a distance of 100.000;", DesTxt)
    End Sub

    <Fact>
    Public Sub LegalDescriptionReadIntoAParcel()
        ' The courses close on themselves: east 100, the half circle north 100 bowing east, west
        ' 100, then south 100 back to the start.
        Dim DesTxt As String = "Beginning at the corner; thence N 90°00'00"" E a distance of 100.000; " &
            "thence along a curve to the left having a radius of 50.000, a delta of 180°00'00"", an arc length of 157.080 and a chord bearing N 00°00'00"" E a distance of 100.000; " &
            "thence S 90°00'00"" W a distance of 100.000; thence S 00°00'00"" E a distance of 100.000 to the point of beginning."
        ' * A blank point of beginning is refused
        Dim RunOut As String = SpineRun.OpenRun("", "ParRedTxt" & vbLf & "@ParNam=Lot7" & vbLf & "@BegPnt=" & vbLf & "@DesTxt=" & DesTxt & vbLf & "@ParAdd" & vbLf &
                                                "@BegPnt=500,500" & vbLf & "@ParAdd")
        ' The first @ParAdd has an empty point of beginning, so the message ends with nothing
        ' after the colon. The second add, from 500,500, goes through.
        Assert.Contains("DS> Point of Beginning Not Valid: ", RunOut)
        ' The curve counts as one course, so four courses give four vertices.
        Assert.Contains("DS> Parcel Lot7 Created: 4 Courses", RunOut)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Reading the parcel's polyline needs the transaction opened on the line above.
            Dim ParPln As Polyline = Parcels.GetData("Lot7", True).PlnObj
            ' From 500,500 the courses reach 600,500, 600,600 and 500,600. Formatting with "0"
            ' rounds away float error from the bearing arithmetic before the comparison.
            Assert.Equal({"500,500", "600,500", "600,600", "500,600"}, Enumerable.Range(0, 4).Select(Function(VtxIdx) ParPln.GetPoint2dAt(VtxIdx).X.ToString("0") & "," & ParPln.GetPoint2dAt(VtxIdx).Y.ToString("0")).ToArray)
            ' A bulge of 1 is tan(180° / 4), a half circle. Being positive, it runs
            ' counter-clockwise, which is the left turn from 600,500 to 600,600.
            Assert.Equal(1.0, ParPln.GetBulgeAt(1), 6)
        End Using
    End Sub

    <Fact>
    Public Sub ShapefileWrittenWithNameDescriptionAndArea()
        Dim ShpFil As String = TempFile("lots_out.shp")
        ' Both parcels go into the one shapefile.
        Assert.Contains("DS> Parcels Written: 2", LotRun("ParShpWrt" & vbLf & "@ShpFil=" & ShpFil & vbLf & "@ShpWrt"))
        Using CurShp As New ShapeFile
            CurShp.Open(ShpFil)
            Assert.Equal(2, CurShp.Count)
            ' Records are found by their NAME field rather than by position. Single also checks
            ' that LotA appears only once.
            Dim RecDic As Dictionary(Of String, String) = Enumerable.Range(0, 2).Select(Function(RecIdx) CurShp.ReadData(RecIdx)).Single(Function(CurRec) CurRec("NAME") = "LotA")
            ' AREA is parsed with the invariant culture, so a locale using a decimal comma cannot
            ' change the value.
            Assert.Equal(5000.0, Double.Parse(RecDic("AREA"), Globalization.CultureInfo.InvariantCulture))
            ' * LotB's curved course is written along its arc, out to 350,50
            Dim RngPnt As List(Of Point3d) = CurShp.ReadPoints(Enumerable.Range(0, 2).Single(Function(RecIdx) CurShp.ReadData(RecIdx)("NAME") = "LotB"))(0)
            ' The straight corners reach only x = 300. The value 350 is the half circle's
            ' east-most point (centre 300,50 plus radius 50), so the arc was written as points
            ' along it, not as its chord.
            Assert.Equal(350.0, RngPnt.Max(Function(CurPnt) CurPnt.X), 6)
        End Using
    End Sub

    <Fact>
    Public Sub ShapefileReadIntoParcelsNamedByTheField()
        Dim ShpFil As String = TempFile("lots_in.shp")
        Using CurShp As New ShapeFile
            ' The file is built here and closed by the Using block before the command opens it.
            CurShp.Create(ShpFil, 5)
            ' A single PIN text field, 16 wide, holds the parcel names.
            CurShp.AddFields(New List(Of GenDataTable.DataField) From {New GenDataTable.DataField("PIN", "C", 16, 0)})
            For Each PinVal As String In {"P100", ""}
                ' The record with no PIN is moved to x = 100 so the two 40 × 40 squares do not
                ' overlap.
                Dim OrgX As Double = If(PinVal = "", 100, 0)
                CurShp.WritePoints(New List(Of List(Of Point3d)) From {New List(Of Point3d) From {New Point3d(OrgX, 0, 0), New Point3d(OrgX, 40, 0), New Point3d(OrgX + 40, 40, 0), New Point3d(OrgX + 40, 0, 0)}})
                ' Each WriteData follows its WritePoints, so the field values pair with the shape
                ' just written.
                CurShp.WriteData(New Dictionary(Of String, String) From {{"PIN", PinVal}})
            Next
        End Using
        ' @NamFld=PIN names each parcel from that field.
        Assert.Contains("DS> Parcels Read: 2", SpineRun.OpenRun("", "ParShpRed" & vbLf & "@ShpFil=" & ShpFil & vbLf & "@NamFld=PIN" & vbLf & "@ShpRed"))
        ' * An empty name gets a GUID; the fields go to the boundary
        Dim NamLst As List(Of String) = ParNames()
        ' There are two parcels even though one PIN was empty: the record with the empty name is
        ' not dropped.
        Assert.Equal(2, NamLst.Count)
        ' Contains rather than Equal, because the other name is generated and not known in
        ' advance.
        Assert.Contains("P100", NamLst)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim ParPln As Polyline = Parcels.GetData("P100", True).PlnObj
            ' The expected area is 40 × 40 = 1600. Abs removes any sign the vertex order
            ' (clockwise here) might give.
            Assert.Equal(1600.0, Math.Abs(ParPln.Area), 6)
            ' The record's PIN value is stored on the boundary under DSMW_XDATA.
            Assert.Equal("P100", SupExtEntity.GetExtended(ParPln, "DSMW_XDATA")("PIN"))
        End Using
    End Sub

    <Fact>
    Public Sub DeedEntryTakesDeltaTangentCurvesAndChainsAndLinks()
        ' * 1 chain 10 links in feet is 66 + 6.6; a delta of 90 with a tangent of 50 has a radius of 50
        Dim RunOut As String = SpineRun.OpenRun("HEADER INSUNITS=2", "ParDedInp" & vbLf & "Lot7" & vbLf & "0,0" & vbLf & "190.0000" & vbLf & "1C10L" & vbLf &
                                                "Curve" & vbLf & "Right" & vbLf & "DT" & vbLf & "90.0000" & vbLf & "50" & vbLf & "*CANCEL*")
        ' 1C10L is read as 1 chain and 10 links in a drawing in feet (INSUNITS=2).
        Assert.Contains("DS> Converted Distance: 72.600", RunOut)
        ' Single works because the curve is the only arc left once *CANCEL* ends the entry.
        Dim ArcLin As String = HostRun.Run("DUMP").Split(CChar(vbLf)).Single(Function(DmpLin) DmpLin.StartsWith("ARC"))
        ' The centre's x puts the course end at 72.6,0 heading east, so a right-hand curve of
        ' radius 50 has its centre 50 to the south. The pattern accepts 50 or 49.99… to allow for
        ' float error.
        Assert.Matches("center=72\.6,-(49\.99+\d*|50),0 radius=(49\.99+\d*|50) ", ArcLin)
    End Sub

    <Fact>
    Public Sub ReportsWithoutParcelsOpenNoDialog()
        ' In an empty drawing both reports find no parcels.
        Dim RunOut As String = SpineRun.OpenRun("", "ParSumRep" & vbLf & "ParDetRep")
        ' * Only the message box, titled TaltaZa, shows
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(RunOut, "dialog TaltaZa cancelled").Count)
        ' Neither report's dialog title appears, so neither dialog opened.
        Assert.DoesNotContain("Parcel Summary Report", RunOut)
        Assert.DoesNotContain("Parcel Detail Report", RunOut)
    End Sub

#End Region

#Region "Contours"

    <Fact>
    Public Sub IntermediateContoursDeletedOffTheIndexInterval()
        ' @IndInt=0 makes the first selection fail. At 4, the contours at multiples of 4 (100 and
        ' 104) are index contours and stay, while 102 and 110 are deleted.
        Dim RunOut As String = SpineRun.OpenRun(CntDwg, "PlcDelInt" & vbLf & "@IndInt=0" & vbLf & "@CntSel" & vbLf & "@IndInt=4" & vbLf & "@CntSel" & vbLf & "ALL" & vbLf & vbLf & "@CntCls")
        Assert.Contains("DS> Index Interval Must Be Above Zero !!!", RunOut)
        Assert.Contains("DS> Intermediate Contours Deleted: 2 Of 4", RunOut)
        Dim DmpTxt As String = HostRun.Run("DUMP")
        Assert.Contains("handle=2A", DmpTxt) : Assert.Contains("handle=2C", DmpTxt)
        Assert.DoesNotContain("handle=2B", DmpTxt) : Assert.DoesNotContain("handle=2D", DmpTxt)
    End Sub

    <Fact>
    Public Sub ElevationEditChangesTheChosenContours()
        ' The change is relative: −1.5 applies to 2C and 2D only, and the blank line ends the
        ' selection.
        SpineRun.OpenRun(CntDwg, "PlcEdtElv" & vbLf & "@ElvChg=-1.5" & vbLf & "@CntSel" & vbLf & "#2C #2D" & vbLf & vbLf & "@CntCls")
        ' 104 − 1.5 = 102.5 and 110 − 1.5 = 108.5; 2A and 2B keep their elevations.
        Assert.Equal({100.0, 102.0, 102.5, 108.5}, {"2A", "2B", "2C", "2D"}.Select(Function(CntHnd) SpineRun.Obj(Of Polyline)(CntHnd).Elevation).ToArray)
    End Sub

    <Fact>
    Public Sub IndexLayerSplitsContoursByTheInterval()
        ' At interval 10, elevations 100 and 110 are index contours and go to IDX; 102 and 104 go
        ' to INT.
        Dim RunOut As String = SpineRun.OpenRun(CntDwg, "PlcLayInd" & vbLf & "@IndInt=10" & vbLf & "@LayInd=IDX" & vbLf & "@LayInt=INT" & vbLf & "@CntSel" & vbLf & "ALL" & vbLf & vbLf & "@CntCls")
        Assert.Contains("DS> Index Contours: 2  Intermediate: 2", RunOut)
        Assert.Equal({"IDX", "INT", "INT", "IDX"}, {"2A", "2B", "2C", "2D"}.Select(Function(CntHnd) SpineRun.Obj(Of Polyline)(CntHnd).Layer).ToArray)
        ' The chosen index layer name is also written to the registry under PlcSetElv, LayMaj.
        Assert.Equal("IDX", RegGetValue("TaltaZa", "PlcSetElv", "LayMaj", ""))
    End Sub

    <Fact>
    Public Sub ElevationLabelsAlongTheContours()
        ' A zero height makes the first @CntSel fail. The second, with height 2.5 and layer LBL,
        ' labels 2A and 2B.
        Dim RunOut As String = SpineRun.OpenRun(CntDwg, "PlcLabElv" & vbLf & "@TxtHgt=0" & vbLf & "@CntSel" & vbLf & "@TxtHgt=2.5" & vbLf & "@LabLay=LBL" & vbLf &
                                                "@CntSel" & vbLf & "#2A #2B" & vbLf & vbLf & "@CntCls")
        Assert.Contains("DS> Text Height And Layer Needed !!!", RunOut)
        Dim LabLst As String() = HostRun.Run("DUMP").Split(CChar(vbLf)).Where(Function(DmpLin) DmpLin.StartsWith("MTEXT")).ToArray
        ' One label per chosen contour.
        Assert.Equal(2, LabLst.Length)
        ' * Half way round the closed square is its opposite corner
        Assert.Contains("layer=LBL location=100,100,100 height=2.5", LabLst(0))
        ' The second MTEXT in the dump is 2B's, with its elevation 102 as its text.
        Assert.EndsWith("contents=102", LabLst(1).TrimEnd)
    End Sub

    <Fact>
    Public Sub ShapefileContoursTakeTheFieldElevation()
        Dim ShpFil As String = TempFile("contours_in.shp")
        Using CurShp As New ShapeFile
            CurShp.Create(ShpFil, 3)
            ' ELEV is numeric, 12 wide with 2 decimals. Values are written with the invariant
            ' culture so 252.5 keeps its decimal point.
            CurShp.AddFields(New List(Of GenDataTable.DataField) From {New GenDataTable.DataField("ELEV", "N", 12, 2)})
            For Each ElvVal As Double In {250.0, 252.5}
                ' Each line's Y equals its elevation, with a rise of 5 at x = 50, so the output
                ' shows the vertices kept exactly as written.
                CurShp.WritePoints(New List(Of List(Of Point3d)) From {New List(Of Point3d) From {New Point3d(0, ElvVal, 0), New Point3d(50, ElvVal + 5, 0), New Point3d(100, ElvVal, 0)}})
                CurShp.WriteData(New Dictionary(Of String, String) From {{"ELEV", ElvVal.ToString(Globalization.CultureInfo.InvariantCulture)}})
            Next
        End Using
        ' @ElvFld takes each contour's elevation from ELEV, and @CntLay puts the contours on TOPO.
        Assert.Contains("DS> Contours Read: 2", SpineRun.OpenRun("", "PlcShpRed" & vbLf & "@ShpFil=" & ShpFil & vbLf & "@ElvFld=ELEV" & vbLf & "@CntLay=TOPO" & vbLf & "@ShpRed"))
        Dim CntLst As String() = HostRun.Run("DUMP").Split(CChar(vbLf)).Where(Function(DmpLin) DmpLin.StartsWith("LWPOLYLINE")).ToArray
        Assert.Equal(2, CntLst.Length)
        ' The second contour takes 252.5 from its field as its elevation, while its vertices stay
        ' as read.
        Assert.Contains("layer=TOPO elevation=252.5 v=0,252.5 v=50,257.5 v=100,252.5", CntLst(1))
    End Sub

    <Fact>
    Public Sub VolumesByAverageEndAreaBetweenElevations()
        ' All four closed contours are selected and the table is placed at 300,0.
        Dim RunOut As String = SpineRun.OpenRun(CntDwg, "PlcVolCal" & vbLf & "@CntSel" & vbLf & "ALL" & vbLf & vbLf & "@TbrTbl" & vbLf & "300,0" & vbLf & "@CntCls")
        ' * (10000 + 6400) / 2 * 2 + (6400 + 3600) / 2 * 2 + (3600 + 400) / 2 * 6
        Assert.Contains("DS> Elevations 100 To 110  Volume: 38400.000", RunOut)
        ' Row 3 is elevation 104: area 60 × 60 = 3600. The slice from 102 is (6400 + 3600) / 2 × 2
        ' = 10000, and the running total is 16400 + 10000 = 26400.
        Assert.Contains("cell.3.0=104 cell.3.1=3600 cell.3.2=10000 cell.3.3=26400", TableLine())
        ' * One elevation gives no slice
        Assert.Contains("Closed Contours At Two Elevations Or More Needed", HostRun.Run("PlcVolCal" & vbLf & "@CntSel" & vbLf & "#2A" & vbLf & vbLf & "@CntCls"))
    End Sub

#End Region

End Class
