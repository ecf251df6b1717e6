Imports System.IO
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

''' <summary>
''' Best-fit lines, buffer zones, Thiessen polygons and wrapping outlines drawn from points and curves.
''' </summary>
Public Class DrawingCommandTests

    ''' <summary>Opens a drawing of the given object lines, runs the lines, returns the entities added by them.</summary>
    Private Shared Function RunNew(DwgTxt As String, Lines As String, ByRef NewEnt As List(Of Entity)) As String
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "drwcmd_test.dwg")
        File.WriteAllText(DwgFil, DwgTxt & vbLf)
        Run("OPEN " & DwgFil)
        Dim OldOid As New HashSet(Of ObjectId)(AllIds())
        RunNew = Run(Lines)
        NewEnt = New List(Of Entity)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In AllIds()
                If Not OldOid.Contains(EntOid) Then NewEnt.Add(EntOid.GetObject(OpenMode.ForRead))
            Next
        End Using
    End Function

    Private Shared Function AllIds() As List(Of ObjectId)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Return SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).ToList
        End Using
    End Function

    ''' <summary>POINT lines of a drawing at the given x,y pairs</summary>
    Private Shared Function PointLines(ParamArray CrdLst As Double()) As String
        PointLines = ""
        For CrdIdx As Integer = 0 To CrdLst.Length - 1 Step 2
            PointLines &= "POINT position=" & CrdLst(CrdIdx) & "," & CrdLst(CrdIdx + 1) & ",0" & vbLf
        Next
    End Function

    <Fact>
    Public Sub BestFitLineRunsAlongTheSpreadBetweenTheEndProjections()
        Dim NewEnt As List(Of Entity) = Nothing
        ' * Three pairs across a north-south line: a y-on-x regression could not give it
        Dim CmdOut As String = RunNew(PointLines(1, 0, -1, 0, 1, 10, -1, 10, 1, 20, -1, 20), "DrwFitLin" & vbLf & "Select" & vbLf & "ALL" & vbLf & vbLf, NewEnt)
        Assert.Contains("Best-Fit Line Through 6 Points, RMS Offset 1.0000", CmdOut)
        Dim NewLin As Line = Assert.IsType(Of Line)(Assert.Single(NewEnt))
        Dim EndPts As List(Of Point3d) = {NewLin.StartPoint, NewLin.EndPoint}.OrderBy(Function(P) P.Y).ToList
        Assert.True(EndPts(0).IsEqualTo(New Point3d(0, 0, 0), New Tolerance(0.000001, 0.000001)), EndPts(0).ToString)
        Assert.True(EndPts(1).IsEqualTo(New Point3d(0, 20, 0), New Tolerance(0.000001, 0.000001)), EndPts(1).ToString)
        ' * Picked points; one alone draws nothing
        CmdOut = RunNew("", "DrwFitLin" & vbLf & "Pick" & vbLf & "0,0" & vbLf & "10,10" & vbLf & "20,20" & vbLf & vbLf, NewEnt)
        NewLin = Assert.IsType(Of Line)(Assert.Single(NewEnt))
        Assert.Equal(20 * Math.Sqrt(2), NewLin.Length, 6)
        CmdOut = RunNew("", "DrwFitLin" & vbLf & "Pick" & vbLf & "5,5" & vbLf & vbLf, NewEnt)
        Assert.Contains("At Least Two Points Needed", CmdOut)
        Assert.Empty(NewEnt)
    End Sub

    <Fact>
    Public Sub BufferZoneJoinsRoundEndedLinesAndPointsAndFillsClosedOutlines()
        Dim NewEnt As List(Of Entity) = Nothing
        ' * A line 100 long buffered by 10: a 100 x 20 band and two half circles
        Dim CmdOut As String = RunNew("LINE start=0,0,0 end=100,0,0", "DrwBufZon" & vbLf & "ALL" & vbLf & vbLf & "10", NewEnt)
        Dim BufPln As Polyline = Assert.IsType(Of Polyline)(Assert.Single(NewEnt))
        Assert.True(BufPln.Closed)
        Assert.InRange(BufPln.Area, 2000 + Math.PI * 100 - 1, 2000 + Math.PI * 100 + 0.1)
        ' * A closed square and a point 30 away: the square grows by 5 with round corners, the point gives a circle apart
        CmdOut = RunNew("LWPOLYLINE v=0,0 v=10,0 v=10,10 v=0,10 closed=1" & vbLf & "POINT position=40,5,0", "DrwBufZon" & vbLf & "ALL" & vbLf & vbLf & "5", NewEnt)
        Assert.Equal(2, NewEnt.Count)
        Dim AreLst As List(Of Double) = NewEnt.Cast(Of Polyline).Select(Function(P) P.Area).OrderBy(Function(A) A).ToList
        Assert.InRange(AreLst(0), Math.PI * 25 - 0.5, Math.PI * 25 + 0.01)
        Assert.InRange(AreLst(1), 100 + 4 * 50 + Math.PI * 25 - 0.5, 100 + 4 * 50 + Math.PI * 25 + 0.01)
        Assert.Contains("2 Outline(s)", CmdOut)
    End Sub

    <Fact>
    Public Sub ThiessenCellsSplitTheExtentsBoxAtTheBisectors()
        Dim NewEnt As List(Of Entity) = Nothing
        ' * Four corners and the middle of a 10 x 10 square: a diamond around the middle, triangles at the corners
        Dim CmdOut As String = RunNew(PointLines(0, 0, 10, 0, 0, 10, 10, 10, 5, 5), "DrwThiPol" & vbLf & "ALL" & vbLf & vbLf, NewEnt)
        Assert.Contains("5 Cell(s)", CmdOut)
        Dim CelLst As List(Of Polyline) = NewEnt.Cast(Of Polyline).ToList
        Assert.Equal({12.5, 12.5, 12.5, 12.5, 50.0}, CelLst.Select(Function(P) Math.Round(P.Area, 6)).OrderBy(Function(A) A).ToArray)
        Dim MidCel As Polyline = CelLst.Single(Function(P) Math.Round(P.Area, 6) = 50)
        Assert.True(Enumerable.Range(0, 4).All(Function(I) MidCel.GetPoint3dAt(I).DistanceTo(New Point3d(5, 5, 0)) < 5.000001))
        ' * Points in a row (no triangles): cells are bands between the bisectors
        CmdOut = RunNew(PointLines(0, 0, 10, 4, 30, 12), "DrwThiPol" & vbLf & "ALL" & vbLf & vbLf, NewEnt)
        Assert.Equal(3, NewEnt.Count)
        Assert.Equal(30 * 12, NewEnt.Cast(Of Polyline).Sum(Function(P) P.Area), 6)
    End Sub

    <Fact>
    Public Sub WrapDrawsTheConvexHullOfThePoints()
        Dim NewEnt As List(Of Entity) = Nothing
        Dim CmdOut As String = RunNew(PointLines(0, 0, 10, 0, 10, 10, 0, 10, 5, 5, 5, 2, 5, 0), "DrwWrpPts" & vbLf & "ALL" & vbLf & vbLf, NewEnt)
        Assert.Contains("Wrapped 7 Points: 4 Vertices", CmdOut)
        Dim HulPln As Polyline = Assert.IsType(Of Polyline)(Assert.Single(NewEnt))
        Assert.True(HulPln.Closed)
        Assert.Equal(100.0, HulPln.Area, 6)
        CmdOut = RunNew(PointLines(0, 0, 5, 5, 10, 10), "DrwWrpPts" & vbLf & "ALL" & vbLf & vbLf, NewEnt)
        Assert.Contains("No Outline", CmdOut)
        Assert.Empty(NewEnt)
    End Sub

End Class
