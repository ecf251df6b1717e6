Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa
Imports WebServices

''' <summary>Surface volumes (SurVolCal) and surfaces from the web elevation service (SurWebElv).</summary>
Public Class SurVolumeTests

    ''' <summary>A surface block of 3D faces, each given as its three corners.</summary>
    Private Shared Function SurfaceBlock(BlkHnd As String, SurNam As String, ParamArray FacLst As String()) As String
        Dim BlkTxt As String = "BLOCK handle=" & BlkHnd & " name=" & SurNam & " comments=""" & AppSupport.AppSurBlk & """" & vbLf
        For Each FacTxt As String In FacLst
            Dim CrnLst As String() = FacTxt.Split(" "c)
            BlkTxt &= "3DFACE owner=" & BlkHnd & " v=" & CrnLst(0) & " v=" & CrnLst(1) & " v=" & CrnLst(2) & " v=" & CrnLst(2) & vbLf
        Next
        Return BlkTxt
    End Function

    <Fact>
    Public Sub CutAndFillBetweenSurfacesAndToAnElevationInsideABoundary()
        ' * EG: flat at 2 over 10 x 10; FG: a pyramid 3 high over the same square, triangulated otherwise.
        ' * Above 2 the pyramid holds 1/3 * (10/3)^2 * 1 = 3.704; below 2 the gap holds 200 - 100 + 3.704.
        Dim DwgTxt As String = SurfaceBlock("50", "EG", "0,0,2 10,0,2 10,10,2", "0,0,2 10,10,2 0,10,2") &
            SurfaceBlock("60", "FG", "0,0,0 10,0,0 5,5,3", "10,0,0 10,10,0 5,5,3", "10,10,0 0,10,0 5,5,3", "0,10,0 0,0,0 5,5,3") &
            "LWPOLYLINE handle=70 v=0,0 v=10,0 v=10,5 v=5,5 v=5,10 v=0,10 closed=1"
        Dim SurOut As String = OpenRun(DwgTxt, "SurVolCal" & vbLf & "@BasNam=EG" & vbLf & "@CmpSur=1" & vbLf & "@CmpNam=FG" & vbLf & "@BndUse=0" & vbLf & "@Accept")
        Assert.Contains("DS> Cut: 103.704, Fill: 3.704, Net (Fill - Cut): -100.000, Area: 100.000", SurOut)
        ' * FG against the level 2 inside an L-shaped boundary: three quarters of the square, fill and cut swapped
        Dim ElvOut As String = HostRun.Run("SurVolCal" & vbLf & "@BasNam=FG" & vbLf & "@CmpElv=1" & vbLf & "@ElvVal=2" & vbLf &
                                           "@BndUse=1" & vbLf & "@SelBnd" & vbLf & "#70" & vbLf & "@Accept")
        Assert.Contains("DS> Cut: 2.778, Fill: 77.778, Net (Fill - Cut): 75.000, Area: 75.000", ElvOut)
    End Sub

    <Fact>
    Public Sub WebElevationSurfaceFollowsTheServiceInDrawingUnits()
        Using WebSrv As StubServer = StubServer.Start()
            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "ComWebElev", "SrvUrl", WebSrv.BaseUrl & "terrarium/[z]/[x]/[y].png")
            ' * A window near Austin in Texas Central (US feet), sampled on a 250 ft grid
            Dim WebOut As String = OpenRun("HEADER CGEOCS=TX83-CF INSUNITS=2",
                                           "SurWebElv" & vbLf & "@SelAre" & vbLf & "3115000,10071000" & vbLf & "3116000,10072000" & vbLf &
                                           "@ZomLev=15" & vbLf & "@GrdSpc=250" & vbLf & "@OutSur=1" & vbLf & "@SurNam=WEB" & vbLf & "@Accept")
            Assert.Contains("DS> Total of (25) Web Elevation Points Obtained.", WebOut)
            Dim ChkPnt As New Point3d(3115600, 10071300, 0)
            Dim GeoPnt As Point3d = Project.TransformPoint("TX83-CF", "LL84", ChkPnt)
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                ' * Metres from the service become feet
                Assert.InRange(Surfaces.ElevAtPoint(ChkPnt, "WEB") - StubServer.Elevation(GeoPnt.X, GeoPnt.Y) / 0.3048, -0.2, 0.2)
            End Using
        End Using
    End Sub

End Class
