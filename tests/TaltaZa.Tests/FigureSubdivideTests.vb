Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

''' <summary>
''' Figure subdivision by parallel cuts and offset figures linked to their base figure.
''' </summary>
Public Class FigureSubdivideTests

    Private Shared Sub LoadCommands()
        SpineRun.LoadTaltaZa()
    End Sub

    ''' <summary>The LWPOLYLINE lines of a drawing dump, other than the one of handle A0.</summary>
    Private Shared Function PartLines() As List(Of String)
        Return Run("DUMP").Split(CChar(vbLf)).Where(Function(L) L.StartsWith("LWPOLYLINE") AndAlso Not L.Contains("handle=A0 ")).ToList
    End Function

    <Fact>
    Public Sub TriangleSubdividedByCountAndByArea()
        LoadCommands()
        ' * Triangle of area 5000; cuts run north (azimuth 0), so two equal parts meet at
        ' * x = 100 - sqrt(5000) = 29.2893 (100x - x²/2 = 2500)
        Dim RunOut As String = SpineRun.OpenRun("LWPOLYLINE handle=A0 v=0,0 v=100,0 v=0,100 closed=1 layer=LOTS",
            "FigSubDiv" & vbLf & "@SelObj" & vbLf & "#A0" & vbLf & "@DivNum=1" & vbLf & "@CntVal=2" & vbLf & "@CutAzi=0" & vbLf & "@Accept" & vbLf)
        Assert.Contains("DS> Part 2 Area: 2500.0000", RunOut)
        Dim PrtLst As List(Of String) = PartLines()
        Assert.Equal(2, PrtLst.Count)
        Assert.All(PrtLst, Sub(L) Assert.Contains("layer=LOTS", L))
        Assert.Contains("v=29.2893", PrtLst(0))
        ' * By area: parts of 1500 from the west, the last one takes the 500 left
        RunOut = SpineRun.OpenRun("LWPOLYLINE handle=A0 v=0,0 v=100,0 v=0,100 closed=1",
            "FigSubDiv" & vbLf & "@SelObj" & vbLf & "#A0" & vbLf & "@DivAre=1" & vbLf & "@AreVal=1500" & vbLf & "@Accept" & vbLf)
        Assert.Contains("DS> Part 3 Area: 1500.0000", RunOut)
        Assert.Contains("DS> Part 4 Area: 500.0000", RunOut)
        Assert.Equal(4, PartLines().Count)
    End Sub

    <Fact>
    Public Sub OffsetsLinkedToBaseFollowItsUpdate()
        LoadCommands()
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigLnkOfs", "OfsCnt", 0)
        ' * 10 to the right at 2%: z 0.2; -5 to the left at 2%: z 0.1
        Dim RunOut As String = SpineRun.OpenRun("LINE handle=A0 start=0,0,0 end=100,0,0",
            "FigLnkOfs" & vbLf & "@SelObj" & vbLf & "#A0" & vbLf & "@OfsGrd[0,0]=10" & vbLf & "@OfsGrd[0,1]=2" & vbLf &
            "@OfsGrd[1,0]=-5" & vbLf & "@OfsGrd[1,1]=2" & vbLf & "@UseSlp=1" & vbLf & "@FloDir=Normal" & vbLf & "@Accept" & vbLf)
        Dim HndLst As List(Of String) = Text.RegularExpressions.Regex.Matches(RunOut, "Linked: ([0-9A-F]+)").Cast(Of Text.RegularExpressions.Match).Select(Function(M) M.Groups(1).Value).ToList
        Assert.Equal(2, HndLst.Count)
        Dim OfsLin As Line = SpineRun.Obj(Of Line)(HndLst(0))
        Assert.Equal(-10.0, OfsLin.StartPoint.Y, 6)
        Assert.Equal(0.2, OfsLin.StartPoint.Z, 6)
        Assert.Equal(5.0, SpineRun.Obj(Of Line)(HndLst(1)).EndPoint.Y, 6)
        ' * The base moves 3 north; the update redraws both offsets under their handles
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim BasLin As Line = CurDbs.GetObjectId(False, New Handle(&HA0), 0).GetObject(OpenMode.ForWrite)
            BasLin.TransformBy(Matrix3d.Displacement(New Vector3d(0, 3, 0)))
            ActTrn.Commit()
        End Using
        RunOut = Run("UpdSelLnk")
        Assert.Equal(-7.0, SpineRun.Obj(Of Line)(HndLst(0)).StartPoint.Y, 6)
        Assert.Equal(0.2, SpineRun.Obj(Of Line)(HndLst(0)).StartPoint.Z, 6)
        Assert.Equal(8.0, SpineRun.Obj(Of Line)(HndLst(1)).EndPoint.Y, 6)
        ' * Reversed flow puts a positive offset on the left
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "FigLnkOfs", "OfsCnt", 0)
        RunOut = SpineRun.OpenRun("LINE handle=A0 start=0,0,0 end=100,0,0",
            "FigLnkOfs" & vbLf & "@SelObj" & vbLf & "#A0" & vbLf & "@OfsGrd[0,0]=4" & vbLf & "@OfsGrd[0,1]=1" & vbLf &
            "@UseSlp=0" & vbLf & "@FloDir=Reversed" & vbLf & "@Accept" & vbLf)
        Dim RevLin As Line = SpineRun.Obj(Of Line)(Text.RegularExpressions.Regex.Match(RunOut, "Linked: ([0-9A-F]+)").Groups(1).Value)
        Assert.Equal(4.0, RevLin.StartPoint.Y, 6)
        Assert.Equal(1.0, RevLin.StartPoint.Z, 6)
    End Sub

End Class
