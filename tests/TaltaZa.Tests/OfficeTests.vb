Imports TaltaZa

''' <summary>
''' Send to Excel and Send to Word from the grid and report dialogs, through the Excel and Word
''' stand-ins (stubs/Office), which write what they are given and print where.
''' </summary>
Public Class OfficeTests

    ''' <summary>A closed 100 x 50 lot named Lot1, an open polyline.</summary>
    Private Const FigDwg As String =
        "LWPOLYLINE handle=A0 layer=LOTS v=0,0 v=100,0 v=100,50 v=0,50 closed=1 x1001=DSMW_XDATA x1000=NAME¦Lot1" & vbLf &
        "LWPOLYLINE handle=A1 v=0,100 v=50,100"

    ''' <summary>The file a stand-in printed that it wrote (line "PRG: PATH").</summary>
    Private Shared Function Written(RunOut As String, PrgNam As String) As String
        Return RunOut.Split(CChar(vbLf)).Single(Function(L) L.StartsWith(PrgNam & ": ")).Substring(PrgNam.Length + 2).Trim
    End Function

    <Fact>
    Public Sub GridSentToExcelIsWrittenHeadersFirst()
        Dim RunOut As String = SpineRun.OpenRun(FigDwg, "FigConCnt" & vbLf & "@FigSel" & vbLf & "ALL" & vbLf & vbLf & "@TbrExl" & vbLf)
        Dim CsvLin As String() = File.ReadAllLines(Written(RunOut, "Excel"))
        Assert.Equal(3, CsvLin.Length)
        Assert.StartsWith("Name,", CsvLin(0))
        Assert.StartsWith("Lot1,Polyline,LOTS,4,4,4,0", CsvLin.Single(Function(L) L.StartsWith("Lot1")))
    End Sub

    <Fact>
    Public Sub ReportSentToWordIsWritten()
        Dim RunOut As String = SpineRun.OpenRun(FigDwg, "FigSumRep" & vbLf & "@RepGen" & vbLf & "@TbrWrd" & vbLf)
        Dim DocTxt As String = File.ReadAllText(Written(RunOut, "Word"))
        Assert.Contains("Lot1", DocTxt)
        Assert.Contains("5000", DocTxt)
    End Sub

End Class
