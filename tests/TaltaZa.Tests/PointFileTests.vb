Imports System.IO
Imports TaltaZa

''' <summary>
''' The point file, point group and point report dialogs of AppCommand, run by their command
''' names in the host: point text files read and written in column orders and delimiters.
''' </summary>
Public Class PointFileTests

    ''' <summary>Three survey points (POINT and DESC tags): 1 and 2 ten north apart, 3 ten east of 2.</summary>
    Private Const PntDwg As String =
        "BLOCK handle=50 name=PNT" & vbLf &
        "ATTDEF owner=50 tag=POINT prompt=Point text="""" position=0.5,0.5,0 height=1" & vbLf &
        "ATTDEF owner=50 tag=DESC prompt=Desc text="""" position=0.5,-1,0 height=1" & vbLf &
        "INSERT handle=2A block=PNT position=5000,1000,100" & vbLf &
        "ATTRIB owner=2A tag=POINT text=1 position=5000.5,1000.5,100 height=1" & vbLf &
        "ATTRIB owner=2A tag=DESC text=""CP IRON"" position=5000.5,999,100 height=1" & vbLf &
        "INSERT handle=2B block=PNT position=5000,1010,101.5" & vbLf &
        "ATTRIB owner=2B tag=POINT text=2 position=5000.5,1010.5,101.5 height=1" & vbLf &
        "ATTRIB owner=2B tag=DESC text=TREE position=5000.5,1009,101.5 height=1" & vbLf &
        "INSERT handle=2C block=PNT position=5010,1010,99.25" & vbLf &
        "ATTRIB owner=2C tag=POINT text=3 position=5010.5,1010.5,99.25 height=1" & vbLf &
        "ATTRIB owner=2C tag=DESC text=FH position=5010.5,1009,99.25 height=1"

    ''' <summary>The same three points as a PNEZD comma file with a heading line.</summary>
    Private Const PntTxt As String = "P,N,E,Z,D" & vbLf & "1,1000.000,5000.000,100.000,CP IRON" & vbLf &
        "2,1010.000,5000.000,101.500,TREE" & vbLf & "3,1010.000,5010.000,99.250,FH" & vbLf

    ''' <summary>A file of the test folder, written with a text when one is given, else deleted.</summary>
    Private Shared Function TmpFil(FilNam As String, Optional FilTxt As String = Nothing) As String
        ' All files go in one subfolder of the temp folder. CreateDirectory does nothing when the
        ' folder exists and also makes nested folders such as "har".
        Dim FilPth As String = Path.Combine(Path.GetTempPath, "taltaza_pntfile", FilNam)
        Directory.CreateDirectory(Path.GetDirectoryName(FilPth))
        ' File.Delete does not throw on a missing file, so an output path always starts absent and
        ' holds only what the command writes.
        If FilTxt Is Nothing Then File.Delete(FilPth) Else File.WriteAllText(FilPth, FilTxt)
        Return FilPth
    End Function

    ''' <summary>The object lines of the active drawing, saved to a file (groups included, which DUMP leaves out).</summary>
    Private Shared Function SavedLines() As String
        ' The saved drawing is read back as text lines.
        Dim DwgFil As String = TmpFil("saved.dwg")
        HostRun.Run("SAVEAS " & DwgFil)
        Return File.ReadAllText(DwgFil)
    End Function

    ''' <summary>The command line run on the point drawing, or on an empty one.</summary>
    Private Shared Function RunPnt(Lines As String, Optional DwgTxt As String = PntDwg) As String
        Return SpineRun.OpenRun(DwgTxt, Lines)
    End Function

    <Fact>
    Public Sub PntFilImpAddsPointsIntoGroupSkippingHeading()
        Dim PntFil As String = TmpFil("imp.csv", PntTxt)
        Dim RunOut As String = RunPnt("PntFilImp" & vbLf & "@FilSel" & vbLf & "@file=" & PntFil & vbLf & "@FilFmt=PNEZD" & vbLf & "@FilDel=Comma" & vbLf &
                                      "@GrpNam=CTRL" & vbLf & "@Accept" & vbLf & "DUMP", "")
        ' The heading "P,N,E,Z,D" is counted as a skipped line, and the three data lines are
        ' imported.
        Assert.Contains("DS> (3) Points Imported from [" & PntFil & "], (1) Lines Skipped", RunOut)
        ' The file's N 1010 and E 5010 become Y and X of the insert.
        Assert.Contains("position=5010,1010,99.25", RunOut)
        Assert.Contains("text=""CP IRON"" tag=DESC", RunOut)
        ' The saved file lists the CTRL group with at least three entities.
        Assert.Matches("GROUP .*key=CTRL .*entity=.*entity=.*entity=", SavedLines)
    End Sub

    <Fact>
    Public Sub PntFilImpNumbersUnnamedPointsAndSkipsTakenNumbers()
        ' * NEZ points take the numbers after 3; a PNEZD point 2 the drawing has is left out
        Dim NezFil As String = TmpFil("imp.nez", "1020 5020 98" & vbLf & "1030  5030  97" & vbLf)
        ' With ChkNum the drawing's points 1 to 3 are taken. The NEZ lines get 4 and 5, even with
        ' the doubled spaces in the second line, and the PNEZD point 2 is dropped while 9 is
        ' added.
        Dim PnzFil As String = TmpFil("imp.pnz", "2,1,1,1,X" & vbLf & "9,1040,5040,96,MH" & vbLf)
        Dim RunOut As String = RunPnt("PntFilImp" & vbLf & "@FilNam=" & NezFil & vbLf & "@FilFmt=NEZ" & vbLf & "@FilDel=Space" & vbLf & "@ChkNum=1" & vbLf & "@Accept" & vbLf &
                                      "PntFilImp" & vbLf & "@FilNam=" & PnzFil & vbLf & "@FilFmt=PNEZD" & vbLf & "@FilDel=Comma" & vbLf & "@ChkNum=1" & vbLf & "@Accept" & vbLf & "DUMP")
        Assert.Contains("DS> (2) Points Imported", RunOut)
        Assert.Contains("DS> (1) Points Imported", RunOut)
        ' The second NEZ line became number 5.
        Assert.Contains("text=5 tag=POINT", RunOut)
        Assert.Contains("text=MH tag=DESC", RunOut)
        Assert.DoesNotContain("text=X tag=DESC", RunOut)
    End Sub

    <Fact>
    Public Sub PntFilExpWritesColumnOrderAndDelimiter()
        Dim OutFil As String = TmpFil("exp.txt")
        ' The file prompt comes after Accept.
        RunPnt("PntFilExp" & vbLf & "@PntSrc=All Points" & vbLf & "@FilFmt=PENZ" & vbLf & "@FilDel=Space" & vbLf & "@Accept" & vbLf & "@file=" & OutFil)
        ' PENZ with Space writes number, easting, northing and elevation to three decimals, with
        ' no heading and no description.
        Assert.Equal({"1 5000.000 1000.000 100.000", "2 5000.000 1010.000 101.500", "3 5010.000 1010.000 99.250"}, File.ReadAllLines(OutFil))
    End Sub

    <Fact>
    Public Sub PntFilCmbJoinsFilesInListOrder()
        Dim OneFil As String = TmpFil("cmb1.csv", PntTxt), TwoFil As String = TmpFil("cmb2.csv", "4,1020,5020,98,MH" & vbLf)
        Dim OutFil As String = TmpFil("cmb.csv")
        ' The first Accept, with one file in the list, is refused. The second, with two, asks for
        ' the output file.
        Dim RunOut As String = RunPnt("PntFilCmb" & vbLf & "@FilFmt=PNEZD" & vbLf & "@FilDel=Comma" & vbLf & "@FilAdd" & vbLf & "@file=" & OneFil & vbLf & "@Accept" & vbLf &
                                      "@FilAdd" & vbLf & "@file=" & TwoFil & vbLf & "@Accept" & vbLf & "@file=" & OutFil, "")
        ' * One file is too few to combine
        Assert.Contains("DS> Add Two or More Point Files to Combine !", RunOut)
        ' The lines follow the list order, and the numbers are rewritten to three decimals: 1020
        ' becomes 1020.000.
        Assert.Equal({"1,1000.000,5000.000,100.000,CP IRON", "2,1010.000,5000.000,101.500,TREE", "3,1010.000,5010.000,99.250,FH", "4,1020.000,5020.000,98.000,MH"},
                     File.ReadAllLines(OutFil))
    End Sub

    <Fact>
    Public Sub PntFilCmpListsPointsBeyondToleranceAndMissing()
        Dim OneFil As String = TmpFil("cmp1.csv", PntTxt)
        Dim TwoFil As String = TmpFil("cmp2.csv", "1,1000.005,5000,100,CP" & vbLf & "2,1010,5000,101.2,TREE" & vbLf & "4,1020,5020,98,MH" & vbLf)
        Dim OutFil As String = TmpFil("cmp.csv")
        ' An empty tolerance is refused before 0.01 is accepted; TbrSav then saves the result
        ' table.
        Dim RunOut As String = RunPnt("PntFilCmp" & vbLf & "@FilOne=" & OneFil & vbLf & "@TwoSel" & vbLf & "@file=" & TwoFil & vbLf & "@FilFmt=PNEZD" & vbLf & "@FilDel=Comma" & vbLf &
                                      "@CmpTol=" & vbLf & "@Accept" & vbLf & "@CmpTol=0.01" & vbLf & "@Accept" & vbLf & "@TbrSav" & vbLf & "@file=" & OutFil, "")
        Assert.Contains("DS> Invalid Tolerance !", RunOut)
        ' The count includes the missing points: 2 moved, 3 is only in the first file and 4 only
        ' in the second.
        Assert.Contains("DS> (3) Points Differ Beyond 0.010", RunOut)
        ' * 1 moved 0.005 only: within the tolerance
        Assert.Equal({"Point,DeltaN,DeltaE,DeltaZ,Distance,Remark", "2,0.000,0.000,-0.300,0.000,Moved", "3,,,,,Only in First", "4,,,,,Only in Second"}, File.ReadAllLines(OutFil))
    End Sub

    ''' <summary>
    ''' PNEZD comma input is rewritten as ENZD tab-separated output.
    ''' </summary>
    <Fact>
    Public Sub PntFilCnvRewritesInOtherFormat()
        Dim InpFil As String = TmpFil("cnv.csv", PntTxt), OutFil As String = TmpFil("cnv.txt")
        Dim RunOut As String = RunPnt("PntFilCnv" & vbLf & "@FilSel" & vbLf & "@file=" & InpFil & vbLf & "@InpFmt=PNEZD" & vbLf & "@InpDel=Comma" & vbLf &
                                      "@OutFmt=ENZD" & vbLf & "@OutDel=Tab" & vbLf & "@Accept" & vbLf & "@file=" & OutFil, "")
        Assert.Contains("DS> (3) Points Converted from PNEZD to ENZD", RunOut)
        ' Line index 2 holds point 3, so no heading is written and the input heading is not
        ' carried over.
        Assert.Equal("5010.000" & vbTab & "1010.000" & vbTab & "99.250" & vbTab & "FH", File.ReadAllLines(OutFil)(2))
    End Sub

    <Fact>
    Public Sub PntFilHarReadsPointsOfEveryDrawingInFolder()
        ' In this host a drawing file is text. The folder holds a.dwg with the three points.
        Dim HarFol As String = Path.GetDirectoryName(TmpFil(Path.Combine("har", "a.dwg"), "APPID name=DSMW_XDATA" & vbLf & PntDwg & vbLf))
        ' b.dwg is the same, except that point 3 becomes 33; the trailing space limits the replace
        ' to the POINT text of 2C.
        TmpFil(Path.Combine("har", "b.dwg"), "APPID name=DSMW_XDATA" & vbLf & PntDwg.Replace("text=3 ", "text=33 ") & vbLf)
        Dim OutFil As String = TmpFil("har.csv")
        Dim RunOut As String = RunPnt("PntFilHar" & vbLf & "@FilFmt=PNEZD" & vbLf & "@FilDel=Comma" & vbLf & "@FolSel" & vbLf & "@file=" & HarFol & vbLf & "@Accept" & vbLf & "@file=" & OutFil, "")
        ' Three points are read from each of the two drawings.
        Assert.Contains("DS> (6) Points Harvested from (2) Drawings", RunOut)
        ' The last line, index 5, is b's point 33, so a is read before b and no heading is
        ' written.
        Assert.Equal("33,1010.000,5010.000,99.250,FH", File.ReadAllLines(OutFil)(5))
    End Sub

    <Fact>
    Public Sub PntFilTxtChecksLinesAndSaves()
        Dim TxtFil As String = TmpFil("txt.csv", "P,N,E,Z,D" & vbLf & "1,1000,5000,100,CP" & vbLf & "2,abc,5000,101,TREE" & vbLf & "3,1010,5010" & vbLf)
        Dim RunOut As String = RunPnt("PntFilTxt" & vbLf & "@FilFmt=PNEZD" & vbLf & "@FilDel=Comma" & vbLf & "@FilSel" & vbLf & "@file=" & TxtFil & vbLf &
                                      "@TxtChk" & vbLf & "@Accept", "")
        ' * A heading, text in a number column and a short line are not read
        Assert.Contains("DS> (1) Points Read in Format PNEZD, Lines Not Read: 1,3,4", RunOut)
        ' The file is saved back to the path it was read from.
        Assert.Contains("DS> Point File Saved [" & TxtFil & "]", RunOut)
    End Sub

    <Fact>
    Public Sub PntFilVueShowsPointsOfFile()
        Dim PntFil As String = TmpFil("vue.csv", PntTxt)
        Dim RunOut As String = RunPnt("PntFilVue" & vbLf & "@FilFmt=PNEZD" & vbLf & "@FilDel=Comma" & vbLf & "@FilSel" & vbLf & "@file=" & PntFil & vbLf & "@Cancel", "")
        ' The numbers read are shown as the range 1-3.
        Assert.Contains("DS> (3) Points Read in Format PNEZD: 1-3, (1) Lines Skipped", RunOut)
    End Sub

    <Fact>
    Public Sub PntGrpMgrMakesRenamesAndEditsGroup()
        ' The empty name is refused. Then EAST is made from handles 2A and 2B and renamed WEST, 2C
        ' is added, giving 1-3, and 2A is removed, giving 2-3.
        Dim RunOut As String = RunPnt("PntGrpMgr" & vbLf & "@GrpNam=" & vbLf & "@GrpNew" & vbLf & "@GrpNam=EAST" & vbLf & "@GrpNew" & vbLf & "#2A #2B" & vbLf & vbLf &
                                      "@GrpNam=WEST" & vbLf & "@GrpRen" & vbLf & "@MemAdd" & vbLf & "#2C" & vbLf & vbLf & "@MemRem" & vbLf & "#2A" & vbLf & vbLf & "@Cancel")
        Assert.Contains("DS> Group Name Required !", RunOut)
        Assert.Contains("DS> Group [EAST] Made with (2) Points", RunOut)
        Assert.Contains("DS> Group [EAST] Renamed to [WEST]", RunOut)
        Assert.Contains("DS> Group [WEST] Points: 1-3", RunOut)
        Assert.Contains("DS> Group [WEST] Points: 2-3", RunOut)
        ' The saved file lists WEST with only 2B and 2C.
        Assert.Matches("GROUP .*key=WEST .*entity=2B entity=2C", SavedLines)
        ' * Deleting the group leaves its points
        Assert.Contains("DS> Group [WEST] Deleted", HostRun.Run("PntGrpMgr" & vbLf & "@GrpLst=WEST" & vbLf & "@GrpDel" & vbLf & "@Cancel"))
        ' The group is gone from the saved file, but its insert 2B is still there.
        Dim DwgTxt As String = SavedLines()
        Assert.DoesNotContain("key=WEST", DwgTxt)
        Assert.Contains("INSERT handle=2B", DwgTxt)
    End Sub

    <Fact>
    Public Sub PntInqRepSavesPointReport()
        Dim OutFil As String = TmpFil("rep.csv")
        Dim RunOut As String = RunPnt("PntInqRep" & vbLf & "@PntSrc=All Points" & vbLf & "@Accept" & vbLf & "@TbrSav" & vbLf & "@file=" & OutFil & vbLf & "@Cancel")
        Assert.Contains("DS> (3) Points Reported", RunOut)
        ' The report has a heading row and the points in number order, to three decimals.
        Assert.Equal({"Point,Northing,Easting,Elevation,Description", "1,1000.000,5000.000,100.000,CP IRON", "2,1010.000,5000.000,101.500,TREE", "3,1010.000,5010.000,99.250,FH"},
                     File.ReadAllLines(OutFil))
    End Sub

    <Fact>
    Public Sub PntInqStkTurnsAnglesFromBacksight()
        Dim OutFil As String = TmpFil("stk.csv")
        ' * From 2 sighting 3 (east): 1 is south, a right angle of 90 degrees
        Dim RunOut As String = RunPnt("PntInqStk" & vbLf & "@OccPnt=2" & vbLf & "@BakPnt=9" & vbLf & "@Accept" & vbLf & "@BakPnt=3" & vbLf & "@Accept" & vbLf &
                                      "@TbrSav" & vbLf & "@file=" & OutFil & vbLf & "@Cancel")
        ' Backsight 9 does not exist, so the first Accept is refused.
        Assert.Contains("DS> Occupied and Backsight Points Not Found !", RunOut)
        Assert.Contains("DS> Occupied 2, Backsight 3 (90°00'00""): (1) Points", RunOut)
        ' From 2 at (5000,1010), point 3 lies at azimuth 90 and point 1 at 180, so the angle right
        ' is 90. The distance is 10 and the height difference is 100-101.5=-1.5. The seconds sign
        ' inside each angle is doubled because the field is quoted.
        Assert.Equal("1,""90°00'00"""""",""180°00'00"""""",10.000,-1.500,CP IRON", File.ReadAllLines(OutFil)(1))
    End Sub

    <Fact>
    Public Sub PntInqTblDrawsTableOfPoints()
        ' "100,100" answers the prompt for the table's insertion point.
        Dim RunOut As String = RunPnt("PntInqTbl" & vbLf & "@PntSrc=All Points" & vbLf & "@Accept" & vbLf & "100,100" & vbLf & "DUMP")
        Assert.Contains("DS> Table of (3) Points", RunOut)
        ' Single fails unless exactly one table line is dumped.
        Dim TblLin As String = RunOut.Split(CChar(vbLf)).Single(Function(L) L.StartsWith("ACAD_TABLE"))
        Assert.Contains("cell.0.0=Point cell.0.1=Northing", TblLin)
        ' Row 0 is the heading, so row 3 is point 3 with its N, E, Z and description.
        Assert.Contains("cell.3.0=3 cell.3.1=1010.000 cell.3.2=5010.000 cell.3.3=99.250 cell.3.4=FH", TblLin)
    End Sub

End Class
