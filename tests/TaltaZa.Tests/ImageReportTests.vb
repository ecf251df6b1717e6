Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The image symbol report (ImgSymRep): every INSERT or POINT that carries one hyperlink (PE_URL
''' XData) listed with its image, written beside the drawing as HTML.
''' </summary>
Public Class ImageReportTests

    <Fact>
    Public Sub SymbolReportListsHyperlinkedSymbolsOnce()
        For Each ImgSiz As Size In {New Size(40, 30), New Size(64, 48), New Size(20, 20)}
            Using ImgBmp As New Bitmap(ImgSiz.Width, ImgSiz.Height) : ImgBmp.Save(Path.Combine(Path.GetTempPath, "sym_" & ImgSiz.Width & ".png")) : End Using
        Next
        Dim RepFil As String = Path.Combine(Path.GetTempPath, "spine_test.htm")
        File.Delete(RepFil)
        Dim RunOut As String = SpineRun.OpenRun("BLOCK name=CAM" & vbLf &
                                                "INSERT handle=2A block=CAM position=100,200,5 hyperlink=""sym_40.png|North Face|""" & vbLf &
                                                "INSERT handle=2B block=CAM position=110,210,6 rotation=1.5707963 hyperlink=sym_64.png||" & vbLf &
                                                "POINT handle=2C position=120,220,7 hyperlink=sym_20.png|Tree|" & vbLf &
                                                "INSERT handle=2D block=CAM position=130,230 hyperlink=sym_20.png|Tree|" & vbLf &
                                                "LINE handle=2E start=0,0 end=1,1 hyperlink=sym_40.png||" & vbLf &
                                                "INSERT handle=2F block=CAM position=140,240",
                                                "ImgSymRep" & vbLf & "@NumDec=2" & vbLf & "@NamTog=1" & vbLf & "@CrdTog=1" & vbLf & "@PixTog=1" & vbLf & "@TbrExl")
        ' * A second symbol under the same link name is left out with a message; a line, and an insert without a link, are not found
        Assert.Contains("DS> Link Name [sym_20.png] Already In Dictionary", RunOut)
        Dim RepTxt As String = File.ReadAllText(RepFil)
        Dim RowLst As List(Of String) = Regex.Split(RepTxt, "<tr>").Skip(2).ToList()
        Assert.Equal(3, RowLst.Count)
        ' * Sorted by link name; northing, easting, elevation and the image's pixels
        Assert.Matches("North Face</a>.*&nbsp;200.00&nbsp;.*&nbsp;100.00&nbsp;.*40x30", RowLst(0))
        Assert.Matches("sym_64.png</a>.*&nbsp;210.00&nbsp;.*&nbsp;110.00&nbsp;.*&nbsp;6.00&nbsp;.*64x48", RowLst(1))
        Assert.Matches("Tree</a>.*&nbsp;220.00&nbsp;.*20x20", RowLst(2))
        ' * The report sent to Excel is the one shown
        Dim XlsFil As String = RunOut.Split(CChar(vbLf)).Single(Function(L) L.StartsWith("Excel: ")).Substring(7).Trim
        Assert.Equal(RepTxt, File.ReadAllText(XlsFil))
    End Sub

    <Fact>
    Public Sub LinkedPreviewKeptForNextSession()
        Using ImgBmp As New Bitmap(40, 30) : ImgBmp.Save(Path.Combine(Path.GetTempPath, "sym_40.png")) : End Using
        For Each RegNam As String In {"PrvTog", "PrvBas"} : DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "ImgSymRep", RegNam, True) : Next
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "ImgSymRep", "PrvLnk", False)
        SpineRun.OpenRun("BLOCK name=CAM" & vbLf & "INSERT handle=2A block=CAM position=100,200 hyperlink=sym_40.png||",
                         "ImgSymRep" & vbLf & "@PrvLnk=1" & vbLf & "ImgSymRep")
        ' * The next session opens with Linked checked: its preview links the image file
        Assert.Contains("longdesc=", File.ReadAllText(Path.Combine(Path.GetTempPath, "spine_test.htm")))
    End Sub

End Class
