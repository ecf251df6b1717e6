Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa
Imports WinApp = System.Windows.Forms.Application
Imports WinFrm = System.Windows.Forms.Form

' The other AppCommand jobs: the project tree palette, the About box, parking
' stalls, text along a curve, and entity data copied without the source's handle.

Public Class ProjectTreeTests

    ''' <summary>The controls of an open form by name.</summary>
    Private Shared Function FormControl(Of T As System.Windows.Forms.Control)(FrmVal As WinFrm, CtlNam As String) As T
        ' Controls.Find with True searches nested containers too, so a control inside a panel is
        ' still found; Single throws unless exactly one control has the name, and CType throws
        ' when that control is not a T.
        Return CType(FrmVal.Controls.Find(CtlNam, True).Single, T)
    End Function

    ''' <summary>The model space entities of a type.</summary>
    Private Shared Function Ents(Of T As Entity)() As List(Of T)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' ToList runs the query before the Using block ends, so every entity is fetched while
            ' the transaction is open; OfType drops entities of other types.
            Return SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(CurOid) CurOid.GetObject(OpenMode.ForRead)).OfType(Of T).ToList
        End Using
    End Function

    <Fact>
    Public Sub DwgPrjTreListsWhatTheDrawingHolds()
        ' The borehole block and tag are set to the BORE block and its BORE attribute in the
        ' drawing below, so its one insert counts as a borehole named by the attribute text BH7.
        MapDefault.GeoBorBlk = "BORE" : MapDefault.GeoBorTag = "BORE"
        SpineRun.OpenRun("BLOCK handle=50 name=BORE" & vbLf & "ATTDEF owner=50 tag=BORE prompt=Bore text=? position=0,0,0 height=1" & vbLf &
                         "INSERT handle=2A block=BORE position=5,5,0" & vbLf & "ATTRIB owner=2A tag=BORE text=BH7 position=5,5,0 height=1" & vbLf &
                         "LINE handle=2B start=0,0,0 end=1,0,0 x1001=DSMW_XDATA x1000=""NAME¦Fence""", "DwgPrjTre" & vbLf & "@PrjRef")
        Dim PalFrm As WinFrm = WinApp.OpenForms.OfType(Of WinFrm).First(Function(F) F.Name = "DwgPrjTre")
        Dim PrjTre As System.Windows.Forms.TreeView = FormControl(Of System.Windows.Forms.TreeView)(PalFrm, "PrjTre")
        Assert.Equal("Boreholes (1)", PrjTre.Nodes("Boreholes").Text)
        Assert.Equal("BH7", PrjTre.Nodes("Boreholes").Nodes(0).Text)
        Assert.Equal("Points (0)", PrjTre.Nodes("Points").Text)
        ' Only the line carries DSMW_XDATA, so the node for that application counts one.
        Assert.Equal("XD¦DSMW_XDATA (1)", PrjTre.Nodes("Entity Data").Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub AboutTaltaZaShowsTheEvaluationStatus()
        ' An empty drawing and an empty script give a document for the About command to run in.
        SpineRun.OpenRun("", "")
        ' * The box closes at the end of the script: its form is caught while it is shown
        Dim AboFrm As WinFrm = Nothing, StaTxt As String = Nothing
        Dim IdlHdl As EventHandler = Sub(S, E)
                                         ' Each idle pass looks for the About form until it is
                                         ' found, then reads its status label once; later passes
                                         ' keep the first text.
                                         If AboFrm Is Nothing Then AboFrm = WinApp.OpenForms.OfType(Of WinFrm).FirstOrDefault(Function(F) F.Name = "AppAbout")
                                         If AboFrm IsNot Nothing AndAlso StaTxt Is Nothing Then StaTxt = FormControl(Of System.Windows.Forms.Label)(AboFrm, "AppSta").Text
                                     End Sub
        AddHandler WinApp.Idle, IdlHdl
        Try
            HostRun.Run("AboutTaltaZa" & vbLf & "@AppSta")
        Finally
            ' Removed even when the run throws, so the handler does not go on running in later
            ' tests.
            RemoveHandler WinApp.Idle, IdlHdl
        End Try
        Assert.Equal("Limited Time Evaluation Build", StaTxt)
    End Sub

    <Fact>
    Public Sub DrwPrkGeoDrawsSlantedStallsOnThePickedSideOrRefusesABadAngle()
        ' The first run picks the side at y 5, width 2.5, depth 5 and angle 60; the second picks
        ' the other side, answers width and depth empty and gives 180. Curb per stall is 2.5 /
        ' 0.866 = 2.887, and 30 / 2.887 = 10.39, so 10 whole stalls fit.
        Dim CmdOut As String = SpineRun.OpenRun("LINE handle=2A start=0,0,0 end=30,0,0",
                                                "DrwPrkGeo" & vbLf & "#2A" & vbLf & "10,5" & vbLf & "2.5" & vbLf & "5" & vbLf & "60" & vbLf &
                                                "DrwPrkGeo" & vbLf & "#2A" & vbLf & "10,-5" & vbLf & vbLf & vbLf & "180")
        ' * At 60 degrees a stall takes 2.5 / sin 60 of curb: 10 stalls, 11 separators 5 deep
        Assert.Contains("DS> 10 Stalls Drawn.", CmdOut)
        ' 180 itself is refused, so the bound is excluded and the second run draws nothing.
        Assert.Contains("DS> Stall Angle must be between 0 and 180 !", CmdOut)
        Dim NewLin As List(Of Line) = Ents(Of Line)().Where(Function(CurLin) CurLin.Handle.Value <> &H2A).ToList
        Assert.Equal(11, NewLin.Count)
        ' The second separator starts one stall width along the curb, at x 2.887.
        Assert.Equal(2.5 / Math.Sin(Math.PI / 3), NewLin(1).StartPoint.X, 6)
        ' Its far end lies 5 deep on the picked side (y 5) and leans 5 / tan 60 = 2.887 further
        ' along the curb, so it lands at (5.774, 5).
        Assert.Equal(New Point3d(2.5 / Math.Sin(Math.PI / 3) + 5 / Math.Tan(Math.PI / 3), 5, 0).DistanceTo(NewLin(1).EndPoint), 0.0, 6)
        Assert.Equal(11, Ents(Of Polyline)().Single.NumberOfVertices)
    End Sub

    <Fact>
    Public Sub DrwTxtAloLaysTheTextOnTheCurveAndKeepsItThereWhenMoved()
        SpineRun.OpenRun("LINE handle=2A start=0,0,0 end=30,0,0", "DrwTxtAlo" & vbLf & "15,0" & vbLf & "HELLO" & vbLf & "1" & vbLf & "Above")
        Dim TxtRef As BlockReference = Ents(Of BlockReference)().Single
        Assert.Equal(New Point3d(15, 0, 0), TxtRef.Position)
        ' Index 0 of the xdata holds the application name, so the value after it is the first
        ' field the command stores.
        Assert.Equal("TAO", CStr(TxtRef.XData.AsArray(1).Value))
        ' * Moved a little off the curve, the text is laid again on the curve point nearest the insert
        AppSupport.AppDynUpd = True
        Try
            ' Last object, base 0,0, displacement 5,0.1: the insert goes to 20,0.1, whose nearest
            ' point on the curve is 20,0.
            HostRun.Run("MOVE" & vbLf & "L" & vbLf & vbLf & "0,0" & vbLf & "5,0.1")
        Finally
            ' Reset even on failure, so dynamic updates stay off in later tests.
            AppSupport.AppDynUpd = False
        End Try
        TxtRef = Ents(Of BlockReference)().Single
        Using ActTrn As Transaction = TxtRef.Database.TransactionManager.StartTransaction
            Dim TxtLst As List(Of DBText) = CType(TxtRef.BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Select(Function(CurOid) CType(CurOid.GetObject(OpenMode.ForRead), DBText)).ToList
            Assert.Equal("HELLO", String.Concat(TxtLst.Select(Function(CurTxt) CurTxt.TextString)))
            ' * The middle letter stands 0.75 above the curve at x 20
            Assert.Equal(New Point3d(20, 0.75, 0), TxtLst(2).Position + TxtRef.Position.GetAsVector)
        End Using
        ' * A second text gets an anonymous block of its own
        Assert.Contains("DS> Text Placed along Curve.", HostRun.Run("DrwTxtAlo" & vbLf & "25,0" & vbLf & "BYE" & vbLf & "1" & vbLf & "Below"))
        Assert.Equal(2, Ents(Of BlockReference)().Select(Function(CurRef) CurRef.Name).Distinct.Count)
    End Sub

    <Fact>
    Public Sub EntDatCpyCopiesTheFieldsButNotTheSourceHandle()
        SpineRun.OpenRun("LINE handle=2A start=0,0,0 end=10,0,0 x1001=DSMW_XDATA x1000=""NAME¦Main""" & vbLf & "LINE handle=2B start=0,5,0 end=10,5,0",
                         "EntDatCpy" & vbLf & "#2A" & vbLf & "#2B" & vbLf & vbLf)
        ' The target's DSMW_XDATA holds NAME alone, so no field besides the copied name reached
        ' it.
        Dim TarDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(SpineRun.Obj(Of Line)("2B"), "DSMW_XDATA")
        Assert.Equal({"NAME"}, TarDic.Keys.ToArray)
        Assert.Equal("Main", TarDic("NAME"))
    End Sub

End Class
