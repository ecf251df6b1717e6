Imports Bricscad.Runtime
Imports Bricscad.StandIn
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

''' <summary>
''' The curve commands as AppCommand.6 joins them (its lines call CrvCmdUtils; AppCommand.6 is not
''' in the build yet), so the host can run them from a script.
''' </summary>
Public Class CurveCommands

    <CommandMethod("TstCrvPpp")>
    Public Shared Sub CrvGenPpp()
        CrvCmdUtils.PntPntPnt()
    End Sub

    <CommandMethod("TstCrvRpp")>
    Public Shared Sub CrvGenRpp()
        CrvCmdUtils.RadPntPnt()
    End Sub

    <CommandMethod("TstCrvLpp")>
    Public Shared Sub CrvGenLpp()
        CrvCmdUtils.PntPntLen()
    End Sub

End Class

Public Class GeometryTests

    ''' <summary>Loads the test commands and returns the last arc of model space after running the lines.</summary>
    Private Shared Function RunForArc(Lines As String) As Arc
        SamplePlugin.Refuse = False
        Dim LodOut As String = ""
        Assert.True(HostRun.Load(GetType(CurveCommands).Assembly.Location, True, LodOut))
        HostRun.Run(Lines)
        Dim ActDbs As Database = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = ActTrn.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(ActDbs), OpenMode.ForRead)
            RunForArc = Nothing
            For Each EntOid As ObjectId In MdlSpc
                Dim CurEnt As Entity = ActTrn.GetObject(EntOid, OpenMode.ForRead)
                If TypeOf CurEnt Is Arc Then RunForArc = CurEnt
            Next
            ActTrn.Commit()
        End Using
    End Function

    <Fact>
    Public Sub ThreePointArcClockwiseIsStoredFromItsEnd()
        ' * Over the top from (0,0) to (20,0) turns clockwise: centre 10,0, radius 10, stored 0 to 180
        Dim NewArc As Arc = RunForArc("TstCrvPpp" & vbLf & "0,0" & vbLf & "10,10" & vbLf & "20,0")
        Assert.NotNull(NewArc)
        Assert.Equal(10.0, NewArc.Center.X, 6)
        Assert.Equal(0.0, NewArc.Center.Y, 6)
        Assert.Equal(10.0, NewArc.Radius, 6)
        Assert.Equal(0.0, NewArc.StartAngle, 6)
        Assert.Equal(Math.PI, NewArc.EndAngle, 6)
    End Sub

    <Fact>
    Public Sub RadiusAndEndsGiveTheShortArcSeenFromTheCentre()
        ' * Leftmost (-6,8), rightmost (6,8), radius 10: the centre is the origin below them
        Dim NewArc As Arc = RunForArc("TstCrvRpp" & vbLf & "-6,8" & vbLf & "6,8" & vbLf & "10")
        Assert.NotNull(NewArc)
        Assert.Equal(0.0, NewArc.Center.X, 6)
        Assert.Equal(0.0, NewArc.Center.Y, 6)
        Assert.Equal(Math.Atan2(8, 6), NewArc.StartAngle, 6)
        Assert.Equal(Math.Atan2(8, -6), NewArc.EndAngle, 6)
    End Sub

    <Fact>
    Public Sub ArcLengthBetweenTwoPointsGivesItsRadius()
        ' * A half circle over a chord of 20 is 10π long: radius 10
        Dim NewArc As Arc = RunForArc("TstCrvLpp" & vbLf & "100,0" & vbLf & "120,0" & vbLf & (10 * Math.PI).ToString(Globalization.CultureInfo.InvariantCulture))
        Assert.NotNull(NewArc)
        Assert.Equal(10.0, NewArc.Radius, 4)
        Assert.Equal(110.0, NewArc.Center.X, 4)
        ' * Clockwise from 100,0 to 120,0 over the top: stored counter-clockwise from east to west
        Assert.Equal(1.0, Math.Cos(NewArc.StartAngle), 6)
        Assert.Equal(Math.PI, NewArc.EndAngle, 4)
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
