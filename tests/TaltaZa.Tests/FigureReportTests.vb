Imports Bricscad.ApplicationServices
Imports Teigha.Runtime
Imports TaltaZa

''' <summary>
''' Figure reports: vertices, segments and arcs counted per figure; lengths, areas and elevations
''' summed over figures.
''' </summary>
Public Class FigureReportTests

    ''' <summary>A named closed 100 x 50 lot, an open polyline with a half circle of radius 25, a sloped line.</summary>
    Private Const FigDwg As String =
        "LWPOLYLINE handle=A0 layer=LOTS v=0,0 v=100,0 v=100,50 v=0,50 closed=1 x1001=DSMW_XDATA x1000=NAME¦Lot1 x1000=DESC¦Yard" & vbLf &
        "LWPOLYLINE handle=A1 v=0,100 v=50,100,1 v=100,100" & vbLf &
        "LINE handle=A2 start=0,0,5 end=30,40,9"

    Private Shared Function OpenRun(Lines As String) As String
        SpineRun.LoadTaltaZa()
        Return SpineRun.OpenRun(FigDwg, Lines)
    End Function

    ''' <summary>The ACAD_TABLE line of a drawing dump.</summary>
    Private Shared Function TableLine() As String
        Return Run("DUMP").Split(CChar(vbLf)).Single(Function(L) L.StartsWith("ACAD_TABLE"))
    End Function

    <Fact>
    Public Sub ContentCountCountsClosingLegAndArcs()
        Dim RunOut As String = OpenRun("FigConCnt" & vbLf & "@FigSel" & vbLf & "ALL" & vbLf & vbLf & "@TbrTbl" & vbLf & "200,0" & vbLf)
        ' * The closed lot has 4 segments from 4 vertices; the half circle is the only arc
        Assert.Contains("DS> Figures: 3  Vertices: 9  Segments: 7  Lines: 6  Arcs: 1", RunOut)
        ' * The grid goes to a drawing table, one row per figure
        Dim TblLin As String = TableLine()
        Assert.Contains("cell.1.0=Lot1 cell.1.1=Polyline cell.1.2=LOTS cell.1.3=4 cell.1.4=4 cell.1.5=4 cell.1.6=0 cell.1.7=Yes", TblLin)
        Assert.Contains("cell.2.0=A1 cell.2.1=Polyline cell.2.2=0 cell.2.3=3 cell.2.4=2 cell.2.5=1 cell.2.6=1 cell.2.7=No", TblLin)
    End Sub

    <Fact>
    Public Sub SummaryReportSumsLengthsAreasAndElevations()
        OpenRun("FigSumRep" & vbLf & "@RepGen" & vbLf & "@TbrTbl" & vbLf & "200,0" & vbLf)
        Dim TblLin As String = TableLine()
        ' * Listed by name, by handle without one; plan length 50 + 25 pi; only the closed lot has an area
        Assert.Contains("cell.1.0=A1 cell.1.1=0 cell.1.2=3 cell.1.3=128.5398", TblLin)
        Assert.Contains("cell.1.4=""""", TblLin)
        Assert.Contains("cell.2.0=A2 cell.2.1=0 cell.2.2=2 cell.2.3=50 cell.2.4="""" cell.2.5=5 cell.2.6=9", TblLin)
        Assert.Contains("cell.3.0=Lot1 cell.3.1=LOTS cell.3.2=4 cell.3.3=300 cell.3.4=5000 cell.3.5=0 cell.3.6=0 cell.3.7=Yard", TblLin)
    End Sub

End Class
