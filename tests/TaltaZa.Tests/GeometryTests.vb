Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

' The curve commands of AppCommand run under their real names in the host (TaltaZa loaded behind
' its check), then the curve helpers they rest on.

Public Class GeometryTests

    ''' <summary>Two lines along the axes that stop short of their corner at the origin.</summary>
    Private Const AxeDwg As String = "LINE handle=2B start=2,0,0 end=30,0,0" & vbLf & "LINE handle=2C start=0,2,0 end=0,30,0"

    ''' <summary>Runs the lines on a drawing of the given object lines and returns the entities of model space.</summary>
    Private Shared Function RunForEnts(DwgTxt As String, Lines As String, Optional ByRef CmdOut As String = "") As List(Of Entity)
        CmdOut = SpineRun.OpenRun(DwgTxt, Lines)
        Dim ActDbs As Database = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        RunForEnts = New List(Of Entity)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = ActTrn.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(ActDbs), OpenMode.ForRead)
            For Each EntOid As ObjectId In MdlSpc
                RunForEnts.Add(ActTrn.GetObject(EntOid, OpenMode.ForRead))
            Next
            ActTrn.Commit()
        End Using
    End Function

    ''' <summary>Runs the lines on a drawing of the given object lines and returns the last arc of model space.</summary>
    Private Shared Function RunForArc(DwgTxt As String, Lines As String) As Arc
        RunForArc = RunForEnts(DwgTxt, Lines).OfType(Of Arc).LastOrDefault
        Assert.NotNull(RunForArc)
    End Function

    ''' <summary>Checks an arc's centre, radius and stored angles (radians, a turn apart counts as equal).</summary>
    Private Shared Sub AssertArc(CurArc As Arc, CenX As Double, CenY As Double, RadVal As Double, BegAng As Double, EndAng As Double)
        Assert.Equal(CenX, CurArc.Center.X, 6)
        Assert.Equal(CenY, CurArc.Center.Y, 6)
        Assert.Equal(RadVal, CurArc.Radius, 6)
        Assert.Equal(0.0, Math.IEEERemainder(CurArc.StartAngle - BegAng, 2 * Math.PI), 6)
        Assert.Equal(0.0, Math.IEEERemainder(CurArc.EndAngle - EndAng, 2 * Math.PI), 6)
    End Sub

    <Fact>
    Public Sub ThreePointArcClockwiseIsStoredFromItsEnd()
        ' * Over the top from (0,0) to (20,0) turns clockwise: centre 10,0, radius 10, stored 0 to 180
        AssertArc(RunForArc("", "CrvGenPpp" & vbLf & "0,0" & vbLf & "10,10" & vbLf & "20,0"), 10, 0, 10, 0, Math.PI)
    End Sub

    <Fact>
    Public Sub RadiusAndEndsGiveTheShortArcSeenFromTheCentre()
        ' * Leftmost (-6,8), rightmost (6,8), radius 10: the centre is the origin below them
        AssertArc(RunForArc("", "CrvGenRpp" & vbLf & "-6,8" & vbLf & "6,8" & vbLf & "10"), 0, 0, 10, Math.Atan2(8, 6), Math.Atan2(8, -6))
    End Sub

    <Fact>
    Public Sub ArcLengthBetweenTwoPointsGivesItsRadius()
        ' * A half circle over a chord of 20 is 10π long: radius 10, clockwise over the top, stored east to west
        Dim NewArc As Arc = RunForArc("", "CrvGenLpp" & vbLf & "100,0" & vbLf & "120,0" & vbLf & (10 * Math.PI).ToString(Globalization.CultureInfo.InvariantCulture))
        Assert.Equal(10.0, NewArc.Radius, 4)
        Assert.Equal(110.0, NewArc.Center.X, 4)
        Assert.Equal(1.0, Math.Cos(NewArc.StartAngle), 6)
        Assert.Equal(Math.PI, NewArc.EndAngle, 4)
    End Sub

    <Fact>
    Public Sub ComplementAddsTheRestOfTheCircle()
        ' * The quarter from 0 to 90 degrees keeps its place; its complement runs from 90 round to 0
        Dim NewArc As Arc = RunForArc("ARC handle=2A center=0,0,0 radius=10 startangle=0 endangle=1.5707963267948966", "CrvGenCom" & vbLf & "#2A")
        Assert.NotEqual("2A", NewArc.Handle.ToString)
        AssertArc(NewArc, 0, 0, 10, Math.PI / 2, 0)
    End Sub

    <Fact>
    Public Sub DirectionRadiusAndLengthContinueTheSegment()
        ' * East from (10,0), turning right on radius 10 for 5π (90°): centre (10,-10), ends at (20,-10)
        AssertArc(RunForArc("", "CrvGenDrl" & vbLf & "0,0" & vbLf & "10,0" & vbLf & "Right" & vbLf & "10" & vbLf & (5 * Math.PI).ToString(Globalization.CultureInfo.InvariantCulture)),
                  10, -10, 10, 0, Math.PI / 2)
    End Sub

    <Fact>
    Public Sub RadiusAndTwoDirectionsTurnAboutTheCentre()
        ' * From (0,0) east 10 to the centre (10,0), out north to (10,10): the quarter from 90 to 180
        AssertArc(RunForArc("", "CrvGenRdd" & vbLf & "0,0" & vbLf & "10" & vbLf & "0" & vbLf & "90"), 10, 0, 10, Math.PI / 2, Math.PI)
    End Sub

    <Fact>
    Public Sub QuickFitDrawsTheCircleThroughThePicks()
        ' * Three points of the circle of radius 5 about (3,4), picked counter-clockwise from east to west
        AssertArc(RunForArc("", "CrvQuiFit" & vbLf & "8,4" & vbLf & "3,9" & vbLf & "-2,4" & vbLf & vbLf), 3, 4, 5, 0, Math.PI)
    End Sub

    <Fact>
    Public Sub PointAndTwoTangentsPickTheCircleNearTheFirstPick()
        ' * Circles on both axes through (9,2): r² - 22r + 85 = 0, r = 5 or 17; picks near (5,0) and (0,5) take r = 5
        Dim NewArc As Arc = RunForArc(AxeDwg, "CrvGenPtt" & vbLf & "9,2" & vbLf & "5,0" & vbLf & "0,5")
        Assert.Equal(5.0, NewArc.Center.X, 6)
        Assert.Equal(5.0, NewArc.Center.Y, 6)
        Assert.Equal(5.0, NewArc.Radius, 6)
        ' * Its ends are the tangent points (0,5) and (5,0)
        Assert.Equal(Math.PI, Math.Min(NewArc.StartAngle, NewArc.EndAngle), 6)
        Assert.Equal(1.5 * Math.PI, Math.Max(NewArc.StartAngle, NewArc.EndAngle), 6)
    End Sub

    <Fact>
    Public Sub DrawTangentRedrawsToThePickedEndErasesAndContinues()
        ' * Picked near (100,0): the copy runs from 110,0 to 100,0, is erased, and ARC continues from it
        Dim CmdOut As String = ""
        Assert.Single(RunForEnts("LINE handle=2D start=100,0,0 end=110,0,0", "CrvDrwTan" & vbLf & "Arc" & vbLf & "101,0", CmdOut))
        Assert.Contains("Start of line: 110,0,0", CmdOut)
        Assert.Contains("Next point: 100,0,0", CmdOut)
        Assert.Contains("Start point of arc", CmdOut)
    End Sub

    <Fact>
    Public Sub UnitConvertSendsTheValueInDrawingUnits()
        ' * 100 feet in a metre drawing: factor 0.3048, 30.48 typed at the prompt waiting
        Dim CmdOut As String = SpineRun.OpenRun("HEADER INSUNITS=6", "UC" & vbLf & "2" & vbLf & "100")
        Assert.Contains("Resulting Scale Factor: 0.3048", CmdOut)
        Assert.Contains("Command: 30.48", CmdOut)
    End Sub

    <Fact>
    Public Sub BulgeAndChordSolveRadiusMidOrdinateAndMiddle()
        ' * 60° delta (bulge tan 15°) on a chord of 100: radius 100, mid ordinate 13.397
        Using CrvObj As New ExtCurveX("BC", Math.Tan(Math.PI / 12), 100)
            Assert.True(CrvObj.CrvSol)
            Assert.Equal(100.0, CrvObj.Radius, 6)
            Assert.Equal(13.397, CrvObj.MidOrd, 3)
            CrvObj.BegPnt = New Point3d(0, 0, 0)
            CrvObj.EndPnt = New Point3d(100, 0, 0)
            CrvObj.SolvePoints()
            ' * A positive bulge turns counter-clockwise: the middle lies right of the chord
            Assert.Equal(-13.397, CrvObj.ArcMid.Y, 3)
            Assert.Equal(50.0, CrvObj.CenPnt.X, 6)
            Assert.Equal(86.603, CrvObj.CenPnt.Y, 3)
            Assert.False(CrvObj.ClkWis)
            Assert.Equal(100 * Math.PI / 3, CrvObj.ArcLen, 6)
        End Using
        Using CrvObj As New ExtCurveX("CR", 30, 10)
            ' * A chord longer than the diameter has no curve
            Assert.False(CrvObj.CrvSol)
        End Using
    End Sub

    <Fact>
    Public Sub AzimuthsPolarPointsAndLineIntersections()
        Dim OrgPnt As New Point3d(0, 0, 0)
        Assert.Equal(45.0, ExtMath.Azimuth(OrgPnt, New Point3d(1, 1, 0)), 9)
        Assert.Equal(270.0, ExtMath.Azimuth(OrgPnt, New Point3d(-5, 0, 0)), 9)
        Dim PolPnt As Point3d = ExtMath.PntPolar(OrgPnt, 90, 10)
        Assert.Equal(10.0, PolPnt.X, 9)
        Assert.Equal(0.0, PolPnt.Y, 9)
        Dim IntPnt As Point3d
        Assert.Equal(1, ExtMath.PntIntDirDir(New Point3d(0, 0, 0), New Point3d(10, 10, 0), New Point3d(0, 10, 0), New Point3d(10, 0, 0), IntPnt))
        Assert.Equal(5.0, IntPnt.X, 9)
        Assert.Equal(5.0, IntPnt.Y, 9)
        Assert.Equal(0, ExtMath.PntIntDirDir(New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(0, 5, 0), New Point3d(10, 5, 0), IntPnt))
        Dim OneInt As Point3d, TwoInt As Point3d
        Assert.Equal(2, ExtMath.PntIntDirDis(New Point3d(-20, 0, 0), New Point3d(20, 0, 0), OrgPnt, 10, OneInt, TwoInt))
        Assert.Equal(-10.0, OneInt.X, 9)
        Assert.Equal(10.0, TwoInt.X, 9)
        Assert.Equal(0, ExtMath.PntIntDirDis(New Point3d(-20, 20, 0), New Point3d(20, 20, 0), OrgPnt, 10, OneInt, TwoInt))
    End Sub

    <Fact>
    Public Sub WeightedFitFindsTheCircleAndTurn()
        ' * Points on a circle of radius 5 about (3,4), picked clockwise
        Dim PntLst As New List(Of Point3d)
        For Each AngDeg As Double In {150.0, 120.0, 90.0, 60.0, 30.0}
            PntLst.Add(New Point3d(3 + 5 * Math.Cos(AngDeg * Math.PI / 180), 4 + 5 * Math.Sin(AngDeg * Math.PI / 180), 0))
        Next
        Using FitArc As New CircularArc3d
            ExtCircularArc.SetWeighted(FitArc, PntLst, PntLst.Select(Function(P) 1.0).ToList)
            Assert.Equal(3.0, FitArc.Center.X, 6)
            Assert.Equal(4.0, FitArc.Center.Y, 6)
            Assert.Equal(5.0, FitArc.Radius, 6)
            Assert.True(ExtCircularArc.Clockwise(FitArc))
            Assert.Equal(PntLst(0).X, FitArc.StartPoint.X, 6)
            Assert.Equal(PntLst(4).Y, FitArc.EndPoint.Y, 6)
        End Using
    End Sub

End Class
