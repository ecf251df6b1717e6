Imports System.IO
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports TaltaZa

' The EPA SWMM jobs: an input file made from the drawing (EpaSwmMak) and subcatchment properties
' from outlines and a surface (EpaSwmSur).

Public Class EpaSwmmTests

    ''' <summary>Loads TaltaZa and opens a drawing of the given object lines (DSMW_XDATA registered).</summary>
    Private Shared Sub OpenDrawing(ObjLin As String)
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "swmm_test.dwg")
        File.WriteAllText(DwgFil, "APPID name=DSMW_UPDATE" & vbLf & "APPID name=DSMW_XDATA" & vbLf & ObjLin & vbLf)
        Run("OPEN " & DwgFil)
    End Sub

    Private Shared Function DataFile(FilNam As String) As String
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", FilNam))
    End Function

    ''' <summary>Runs EpaSwmMak into a fresh file and returns its lines, the command output on failure.</summary>
    Private Shared Function MakeInput(FilNam As String) As String()
        Dim OutFil As String = Path.Combine(Path.GetTempPath, FilNam)
        If File.Exists(OutFil) Then File.Delete(OutFil)
        Dim CmdOut As String = Run("@file=" & OutFil & vbLf & "EpaSwmMak")
        Assert.True(File.Exists(OutFil), CmdOut)
        Return File.ReadAllLines(OutFil)
    End Function

    ''' <summary>The data rows of a section, blanks collapsed.</summary>
    Private Shared Function Rows(InpLin As String(), SecNam As String) As String()
        Return InpLin.SkipWhile(Function(L) L <> SecNam).Skip(1).TakeWhile(Function(L) L.Length > 0).Where(Function(L) Not L.StartsWith(";")).
            Select(Function(L) Text.RegularExpressions.Regex.Replace(L, " +", " ")).ToArray
    End Function

    <Fact>
    Public Sub InputMadeFromImportedDrawingReadsBackTheSame()
        OpenDrawing("")
        Run("EpaSwmImp" & vbLf & "@FilSel" & vbLf & "@file=" & DataFile("round_trip.inp") & vbLf & "@Accept")
        Dim OneLin As String() = MakeInput("swmm_one.inp")
        ' * The node types come back from the conduit directions, the vertex from the polyline
        Assert.Equal({"J1 0 0 0 0 0"}, Rows(OneLin, "[JUNCTIONS]"))
        Assert.Equal({"O1 0 FREE NO"}, Rows(OneLin, "[OUTFALLS]"))
        Assert.Equal({"C1 J1 O1 70 0.01 0 0 0 0"}, Rows(OneLin, "[CONDUITS]"))
        Assert.Equal({"C1 1030 2000"}, Rows(OneLin, "[VERTICES]"))
        Assert.Equal({"S1 RG1 J1 0.5 25 50 1.5 0"}, Rows(OneLin, "[SUBCATCHMENTS]"))
        Assert.Equal(4, Rows(OneLin, "[POLYGONS]").Length)
        Assert.Equal({"RG1 950 2100"}, Rows(OneLin, "[SYMBOLS]"))
        ' * The import reads the file made, and the drawing it makes gives the same file
        OpenDrawing("")
        Run("EpaSwmImp" & vbLf & "@FilSel" & vbLf & "@file=" & Path.Combine(Path.GetTempPath, "swmm_one.inp") & vbLf & "@Accept")
        Assert.Equal(OneLin, MakeInput("swmm_two.inp"))
    End Sub

    <Fact>
    Public Sub InputMadeFromPipeNetworkKeepsInvertsOffsetsAndSizes()
        OpenDrawing("")
        Run("@file=" & DataFile("two_nodes.inp") & vbLf & "PipNetImp")
        Dim InpLin As String() = MakeInput("swmm_net.inp")
        ' * J2 ends the conduit but stays a junction: its section is kept with the structure
        Assert.Equal({"J1 100 5 0 0 0", "J2 98 4 0 0 0"}, Rows(InpLin, "[JUNCTIONS]"))
        Assert.Empty(Rows(InpLin, "[OUTFALLS]"))
        Assert.Equal({"C1 J1 J2 50 0.01 0.5 0 0 0"}, Rows(InpLin, "[CONDUITS]"))
        Assert.Equal({"C1 CIRCULAR 0.6 0 0 0 1"}, Rows(InpLin, "[XSECTIONS]"))
        Assert.Equal({"J1 1000 2000", "J2 1030 2040"}, Rows(InpLin, "[COORDINATES]"))
    End Sub

    <Fact>
    Public Sub SubcatchmentPropertiesFromOutlineSurfaceAndRoofs()
        ' * A 100 m square on a plane rising 2 in 100 along X, a roof covering a quarter of it
        OpenDrawing("BLOCK handle=100 name=Ground comments=""TaltaZa Surface Geometry Block""" & vbLf &
                    "3DFACE owner=100 v=0,0,0 v=200,0,4 v=200,200,4 v=200,200,4" & vbLf &
                    "3DFACE owner=100 v=0,0,0 v=200,200,4 v=0,200,0 v=0,200,0" & vbLf &
                    "LWPOLYLINE handle=2A v=0,0 v=100,0 v=100,100 v=0,100 closed=1 layer=Polygons" & vbLf &
                    "LWPOLYLINE handle=2B v=50,0 v=150,0 v=150,50 v=50,50 closed=1 layer=ROOFS")
        Dim CmdOut As String = Run("EpaSwmSur" & vbLf & "@SelObj" & vbLf & "#2A" & vbLf & vbLf & "@SurNam=Ground" & vbLf & "@ImpLay=ROOFS" & vbLf & "@Accept")
        Assert.Contains("DS> (1) Subcatchments Updated.", CmdOut)
        ' * Hectares, width over the diagonal, slope in percent, roof share
        Dim InpLin As String() = MakeInput("swmm_sur.inp")
        Assert.Equal({"S2A * * 1 25 70.7107 2 0"}, Rows(InpLin, "[SUBCATCHMENTS]"))
    End Sub

End Class
