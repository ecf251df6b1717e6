Imports System.IO
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

''' <summary>
''' Map grids (lines or ticks with coordinate labels) and slope lines between a top and a bottom line.
''' </summary>
Public Class DrawingToolTests

    ''' <summary>Opens a drawing of the given object lines, runs the lines, returns the new lines and texts.</summary>
    Private Shared Function RunNew(DwgTxt As String, Lines As String, ByRef NewLin As List(Of Line), ByRef NewTxt As List(Of MText)) As String
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "drwtool_test.dwg")
        File.WriteAllText(DwgFil, DwgTxt & vbLf)
        Run("OPEN " & DwgFil)
        RunNew = Run(Lines)
        NewLin = New List(Of Line) : NewTxt = New List(Of MText)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead)
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                ' Handles 2B and 2C are skipped because the slope test puts its top and bottom
                ' lines in the drawing under those handles, so only lines the command drew are
                ' counted. Both lists follow model-space order, and the asserts below index into
                ' them by position.
                If TypeOf CurEnt Is Line AndAlso CurEnt.Handle.Value <> &H2B AndAlso CurEnt.Handle.Value <> &H2C Then NewLin.Add(CurEnt)
                If TypeOf CurEnt Is MText Then NewTxt.Add(CurEnt)
            Next
        End Using
    End Function

    ''' <summary>
    ''' Start and end are checked separately to six decimals, so a line drawn in the opposite
    ''' direction fails.
    ''' </summary>
    Private Shared Sub AssertLine(CurLin As Line, BegX As Double, BegY As Double, EndX As Double, EndY As Double)
        Assert.Equal(BegX, CurLin.StartPoint.X, 6) : Assert.Equal(BegY, CurLin.StartPoint.Y, 6)
        Assert.Equal(EndX, CurLin.EndPoint.X, 6) : Assert.Equal(EndY, CurLin.EndPoint.Y, 6)
    End Sub

    <Fact>
    Public Sub MapGridDrawsLinesOrTicksAtTheIntervalWithLabels()
        Dim NewLin As List(Of Line) = Nothing, NewTxt As List(Of MText) = Nothing
        ' * Lines: eastings 0, 100, 200 and northings 0, 100 inside 0,0 - 250,150
        Dim CmdOut As String = RunNew("", "DrwMapGrd" & vbLf & "@MinX=0" & vbLf & "@MinY=0" & vbLf & "@MaxX=250" & vbLf & "@MaxY=150" & vbLf &
                                      "@IntVal=100" & vbLf & "@GrdLin=1" & vbLf & "@TxtHgt=5" & vbLf & "@DecNum=0" & vbLf & "@Accept", NewLin, NewTxt)
        ' Eastings 0, 100 and 200 give three full-height lines, and northings 0 and 100 give two
        ' full-width lines, for five in all. Index 2 is the last vertical line and index 4 the
        ' last horizontal one.
        Assert.Equal(5, NewLin.Count)
        AssertLine(NewLin(2), 200, 0, 200, 150)
        AssertLine(NewLin(4), 0, 100, 250, 100)
        ' With DecNum 0 the labels carry no decimals, and they come in the same order as the
        ' lines.
        Assert.Equal({"0", "100", "200", "0", "100"}, NewTxt.Select(Function(T) T.Contents).ToArray)
        ' An easting label sits under the box, half the text height below it: 0 - 5 / 2 = -2.5.
        Assert.Equal(New Point3d(200, -2.5, 0), NewTxt(2).Location)
        Assert.Equal(AttachmentPoint.MiddleRight, NewTxt(4).Attachment)
        ' A northing label is right-aligned and sits half the text height left of the box, at x =
        ' -2.5.
        Assert.Equal(New Point3d(-2.5, 100, 0), NewTxt(4).Location)
        Assert.Equal(5.0, NewTxt(4).TextHeight)
        ' * Ticks: a cross of size 4 where 100 and 200 meet 100 inside 10,10 - 210,110
        CmdOut = RunNew("", "DrwMapGrd" & vbLf & "@MinX=210" & vbLf & "@MinY=110" & vbLf & "@MaxX=10" & vbLf & "@MaxY=10" & vbLf &
                        "@IntVal=100" & vbLf & "@GrdTic=1" & vbLf & "@TicSiz=4" & vbLf & "@DecNum=1" & vbLf & "@Accept", NewLin, NewTxt)
        ' Minimum and maximum are given swapped, and the result is still the box 10..210 by
        ' 10..110. Inside it, eastings 100 and 200 cross northing 100 twice, and each cross has
        ' two arms, giving four lines.
        Assert.Equal(4, NewLin.Count)
        ' A tick size of 4 gives arms reaching 2 either side of the crossing: 98 to 102.
        AssertLine(NewLin(0), 98, 100, 102, 100)
        AssertLine(NewLin(3), 200, 98, 200, 102)
        Assert.Equal({"100.0", "200.0", "100.0"}, NewTxt.Select(Function(T) T.Contents).ToArray)
    End Sub

    <Fact>
    Public Sub SlopeLinesRunSquareFromTheTopToTheBottomLongAndShort()
        Dim NewLin As List(Of Line) = Nothing, NewTxt As List(Of MText) = Nothing
        ' * Top along y=10, bottom rising from 0,0 to 10,4: long lines at 0, 5, 10, half ones at 2.5, 7.5
        Dim CmdOut As String = RunNew("LINE handle=2B start=0,10,0 end=10,10,0" & vbLf & "LINE handle=2C start=0,0,0 end=10,4,0",
                                      "DrwSlpLin" & vbLf & "@SelTop" & vbLf & "#2B" & vbLf & "@SelBot" & vbLf & "#2C" & vbLf &
                                      "@SpcVal=2.5" & vbLf & "@ShtPct=50" & vbLf & "@Accept", NewLin, NewTxt)
        ' A spacing of 2.5 over 0..10 gives stations 0, 2.5, 5, 7.5 and 10. The bottom line lies
        ' at y = 0.4 x.
        Assert.Equal(5, NewLin.Count)
        AssertLine(NewLin(0), 0, 10, 0, 0)
        ' At x = 2.5 the bottom is at 1 and the full drop is 9. ShtPct 50 keeps 4.5 of it, so the
        ' line ends at 10 - 4.5 = 5.5.
        AssertLine(NewLin(1), 2.5, 10, 2.5, 5.5)
        ' The lines run square to the horizontal top, so x stays constant and the line stops on
        ' the bottom at 0.4 * 5 = 2.
        AssertLine(NewLin(2), 5, 10, 5, 2)
        AssertLine(NewLin(4), 10, 10, 10, 4)
        Assert.Contains("DS> Slope lines: 5", CmdOut)
    End Sub

End Class
