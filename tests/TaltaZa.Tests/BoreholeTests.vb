Imports System.IO
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

' The borehole (GEO) jobs of AppCommand: logs imported from and exported to a file, edited,
' turned into points, strata columns and cylinders, zoomed to from a modeless list; strata
' definitions edited into the strata file.

Public Class BoreholeTests

    ''' <summary>A drawing holding the borehole block: a circle with the tag attribute BORE.</summary>
    Private Const BorDwg As String =
        "BLOCK handle=50 name=BORE" & vbLf & "CIRCLE owner=50 center=0,0,0 radius=0.5" & vbLf &
        "ATTDEF owner=50 tag=BORE prompt=Bore text=? position=0.6,0.6,0 height=1"

    ''' <summary>Two boreholes, a header and a line whose X does not read.</summary>
    Private Const LogTxt As String =
        "Tag,X,Y,Z,Top,Bottom,Code" & vbLf & "BH1,10,20,100,0,2,TOP" & vbLf & "BH1,10,20,100,2,5.5,CLAY" & vbLf &
        "BH2,40,25,98,0,1.5,TOP" & vbLf & "BH2,40,25,98,1.5,4,SAND" & vbLf & "BH2,40,25,98,4,7,CLAY" & vbLf & "BH3,x,1,1,0,1,BAD"

    ''' <summary>
    ''' Every file goes to the system temp folder under a fixed name, so a later run writing the
    ''' same name overwrites it.
    ''' </summary>
    Private Shared Function TmpFile(FilNam As String) As String
        Return Path.Combine(Path.GetTempPath, FilNam)
    End Function

    ''' <summary>Sets the borehole settings, opens the drawing with BH1 and BH2 imported and runs the lines.</summary>
    Private Shared Function RunBores(Lines As String) As String
        ' The settings and the strata file are in place before OpenRun, so the import inside it
        ' finds the block, tag, layer and strata; CLAY gets colour 30 and SAND colour 2, which the
        ' column and cylinder tests read back.
        SpineRun.LoadTaltaZa()
        MapDefault.GeoBorBlk = "BORE" : MapDefault.GeoBorTag = "BORE" : MapDefault.GeoBorLay = "BOREHOLES" : MapDefault.GeoBorScl = 1
        File.WriteAllText(TmpFile("bore_strata.csv"), "CLAY,Clay,30" & vbLf & "SAND,Sand,2")
        MapDefault.GeoCstFil = TmpFile("bore_strata.csv")
        File.WriteAllText(TmpFile("bore_logs.csv"), LogTxt)
        ' OpenRun runs first and imports LogTxt, and only then does HostRun.Run send the test's
        ' own lines; the two outputs are joined, so callers see the import's messages ahead of
        ' their own.
        Return SpineRun.OpenRun(BorDwg, "GeoBorImp" & vbLf & "@FilNam=" & TmpFile("bore_logs.csv") & vbLf & "@Accept") & HostRun.Run(Lines)
    End Function

    ''' <summary>The drawing's boreholes.</summary>
    Private Shared Function Bores() As List(Of BoreLog)
        ' GetAll reads drawing objects, so it runs inside a transaction; the transaction is
        ' disposed without a commit since nothing is written.
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            Return GeoBoreholes.GetAll()
        End Using
    End Function

    ''' <summary>The model space entities of a type.</summary>
    Private Shared Function Ents(Of T As Entity)() As List(Of T)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' Each model space id is opened for read and only objects of type T are kept, in model
            ' space order, which is the order the tests index into.
            Return SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(CurOid) CurOid.GetObject(OpenMode.ForRead)).OfType(Of T).ToList
        End Using
    End Function

    ''' <summary>
    ''' The second file replaces BH1 whole: its location becomes 12,21,101 and its two strata give
    ''' way to a single FILL stratum, while BH2 keeps its three.
    ''' </summary>
    <Fact>
    Public Sub GeoBorImpInsertsBoreholesWithLogsAndUpdatesTagsItHas()
        ' * The bad line is skipped (RunBores imports the file); a second import updates BH1 in place
        File.WriteAllText(TmpFile("bore_logs2.csv"), "BH1,12,21,101,0,3,FILL")
        Dim CmdOut As String = RunBores("GeoBorImp" & vbLf & "@FilNam=" & TmpFile("bore_logs2.csv") & vbLf & "@Accept")
        ' This count comes from RunBores' own import: BH1 and BH2 are read, and the BH3 line,
        ' whose X is "x", is skipped.
        Assert.Contains("DS> 2 Boreholes Imported, 1 Lines Skipped.", CmdOut)
        Assert.Contains("DS> 1 Boreholes Imported, 0 Lines Skipped.", CmdOut)
        Dim LogLst As List(Of BoreLog) = Bores()
        Assert.Equal({"BH1", "BH2"}, LogLst.Select(Function(BorLog) BorLog.Tag).ToArray)
        Assert.Equal(New Point3d(40, 25, 98), LogLst(1).Location)
        Assert.Equal({"TOP", "SAND", "CLAY"}, LogLst(1).Strata.Select(Function(CurStr) CurStr.StrCod).ToArray)
        ' BH2's CLAY line reads from 4 to 7, so its top depth is 4.
        Assert.Equal(4.0, LogLst(1).Strata(2).TopDep)
        Assert.Equal(New Point3d(12, 21, 101), LogLst(0).Location)
        Assert.Equal("FILL", LogLst(0).Strata.Single.StrCod)
        Assert.All(Ents(Of BlockReference)(), Sub(BlkRef) Assert.Equal("BOREHOLES", BlkRef.Layer))
        ' * The tag moved with its borehole
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            ' The first attribute is the BORE tag; its ATTDEF sits 0.6,0.6 off the block origin,
            ' so a block at 12,21,101 puts it at 12.6,21.6,101.
            Dim TagAtr As AttributeReference = CType(LogLst(0).ObjectId.GetObject(OpenMode.ForRead), BlockReference).AttributeCollection(0).GetObject(OpenMode.ForRead)
            Assert.Equal(New Point3d(12.6, 21.6, 101), TagAtr.Position)
        End Using
    End Sub

    <Fact>
    Public Sub GeoBorExpWritesTheLogFileImportReads()
        Assert.Contains("DS> 2 Boreholes Exported", RunBores("GeoBorExp" & vbLf & "@FilNam=" & TmpFile("bore_out.csv") & vbLf & "@Accept"))
        ' The export gives back the header and the five good lines of LogTxt in order; the BH3
        ' line, skipped on import, is not there.
        Assert.Equal(LogTxt.Split(CChar(vbLf)).Take(6).ToArray, File.ReadAllLines(TmpFile("bore_out.csv")))
    End Sub

    <Fact>
    Public Sub GeoBorEdtRefusesAnUpsideDownStratumThenSavesTheLog()
        ' The first Accept is refused because GRAVEL runs from 7 down to 6; the bottom is then set
        ' to 9, and the second Accept saves TOP, SAND, ROCK (row 2 replacing CLAY) and GRAVEL,
        ' with the ground set to 99.
        Dim CmdOut As String = RunBores("GeoBorEdt" & vbLf & "@BorLst=BH2" & vbLf & "@BorElv=99" & vbLf & "@LogGrd[2,2]=ROCK" & vbLf &
                                        "@LogGrd[3,0]=7" & vbLf & "@LogGrd[3,1]=6" & vbLf & "@LogGrd[3,2]=GRAVEL" & vbLf & "@Accept" & vbLf &
                                        "@LogGrd[3,1]=9" & vbLf & "@Accept")
        Assert.Contains("DS> Stratum GRAVEL: Bottom Depth must be below Top Depth !", CmdOut)
        Assert.Contains("DS> Borehole BH2: 4 Strata Saved.", CmdOut)
        Dim BorLog As BoreLog = Bores()(1)
        Assert.Equal(99.0, BorLog.Location.Z)
        Assert.Equal({"TOP", "SAND", "ROCK", "GRAVEL"}, BorLog.Strata.Select(Function(CurStr) CurStr.StrCod).ToArray)
        Assert.Equal(9.0, BorLog.Strata(3).BotDep)
    End Sub

    <Fact>
    Public Sub GeoBorPtsPutsPointsAtTheTopOfAStratum()
        ' CLAY tops: BH1's ground 100 less depth 2 gives 98, and BH2's ground 98 less depth 4
        ' gives 94; numbering starts at 10 with BH1.
        Assert.Contains("DS> 2 Borehole Points Added.", RunBores("GeoBorPts" & vbLf & "@StrCod=CLAY" & vbLf & "@PntNum=10" & vbLf & "@Accept"))
        Dim PntLst As List(Of SurveyPoint)
        Using ActTrn As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
            PntLst = Points.GetAll().OrderBy(Function(SurPnt) SurPnt.Point).ToList
        End Using
        Assert.Equal({"10", "11"}, PntLst.Select(Function(SurPnt) SurPnt.Point).ToArray)
        Assert.Equal(New Point3d(10, 20, 98), PntLst(0).Location)
        Assert.Equal(New Point3d(40, 25, 94), PntLst(1).Location)
        Assert.Equal("BH2 CLAY", PntLst(1).RawDescription)
    End Sub

    <Fact>
    Public Sub GeoBorColDrawsColumnsByElevationInStrataColours()
        ' The last line "0,0" answers the prompt for where the columns go.
        Assert.Contains("DS> 2 Strata Columns Drawn.", RunBores("GeoBorCol" & vbLf & "@ColWid=2" & vbLf & "@VerScl=2" & vbLf & "@Accept" & vbLf & "0,0"))
        Dim BoxLst As List(Of Polyline) = Ents(Of Polyline)()
        ' There is one box per stratum, two for BH1 and three for BH2, so index 3 is BH2's SAND.
        Assert.Equal(5, BoxLst.Count)
        ' * BH2's ground is 2 below BH1's: its SAND box (1.5 to 4 deep) runs from y -7 to -12, column 6 to the right
        Dim SndBox As Polyline = BoxLst(3)
        Assert.Equal(2S, SndBox.ColorIndex)
        ' With vertical scale 2 and BH1's ground at y 0, SAND's top at elevation 96.5 gives (100 -
        ' 96.5) × 2 = 7 below, and its bottom at 94 gives 12 below; colour 2 is SAND's from the
        ' strata file.
        Assert.Equal(New Point2d(6, -7), SndBox.GetPoint2dAt(0))
        Assert.Equal(New Point2d(8, -12), SndBox.GetPoint2dAt(2))
    End Sub

    <Fact>
    Public Sub GeoBorCylMakesASolidPerStratumBetweenItsElevations()
        Assert.Contains("DS> 5 Strata Cylinders Drawn.", RunBores("GeoBorCyl" & vbLf & "@CylRad=0.5" & vbLf & "@Accept"))
        ' Index 1 is BH1's CLAY, 2 to 5.5 deep under ground 100, so the solid spans elevation 98
        ' down to 94.5; its X starts at 10 less the radius 0.5, and colour 30 comes from the
        ' strata file.
        Dim ClySol As Solid3d = Ents(Of Solid3d)()(1)
        Assert.Equal(30S, ClySol.ColorIndex)
        Assert.Equal(94.5, ClySol.GeometricExtents.MinPoint.Z, 6)
        Assert.Equal(98.0, ClySol.GeometricExtents.MaxPoint.Z, 6)
        Assert.Equal(9.5, ClySol.GeometricExtents.MinPoint.X, 6)
    End Sub

    <Fact>
    Public Sub GeoBorZomStaysOpenWhileCommandsGoOnAndCentresOnTheChosenBorehole()
        RunBores("GeoBorZom")
        ' The list form is found by name among the open forms; finding it shows the command
        ' returned while the list stayed open.
        Dim ZomFrm As Windows.Forms.Form = Windows.Forms.Application.OpenForms.OfType(Of Windows.Forms.Form).First(Function(F) F.Name = "GeoBoreZoom")
        Try
            ' Picking BH2 centres the view on its X and Y with Z 0 and sets a view height of 20.
            Assert.Contains("DS> Borehole BH2 at 40,25", HostRun.Run("@BorLst=BH2"))
            Assert.Equal(New Point3d(40, 25, 0), Application.GetSystemVariable("VIEWCTR"))
            Assert.Equal(20.0, CDbl(Application.GetSystemVariable("VIEWSIZE")))
            ' * A command runs while the list is open
            Assert.Contains("DS> 2 Boreholes Exported", HostRun.Run("GeoBorExp" & vbLf & "@FilNam=" & TmpFile("bore_out.csv") & vbLf & "@Accept"))
            Assert.True(ZomFrm.Visible)
        Finally
            ' Cancel sits in Finally so the list closes even when an assertion fails, leaving no
            ' open form to take later @ lines.
            HostRun.Run("@Cancel")
        End Try
        Assert.False(ZomFrm.Visible)
    End Sub

    <Fact>
    Public Sub GeoStrEdtRefusesABadColourThenWritesTheStrataFile()
        ' The first Accept is refused on colour "x"; the second, with colour 8, writes the new
        ' file with the new row after the two rows loaded from the current strata file.
        Dim CmdOut As String = RunBores("GeoStrEdt" & vbLf & "@FilNam=" & TmpFile("bore_strata2.csv") & vbLf & "@StrGrd[2,0]=ROCK" & vbLf &
                                        "@StrGrd[2,1]=Bed, rock" & vbLf & "@StrGrd[2,2]=x" & vbLf & "@Accept" & vbLf & "@StrGrd[2,2]=8" & vbLf & "@Accept")
        Assert.Contains("DS> Stratum ROCK: Color must be an index from 0 to 256 !", CmdOut)
        ' The comma in "Bed, rock" is written as a space, which keeps every line at three
        ' comma-separated fields.
        Assert.Equal({"CLAY,Clay,30", "SAND,Sand,2", "ROCK,Bed  rock,8"}, File.ReadAllLines(TmpFile("bore_strata2.csv")))
        ' Saving under a new name also makes that file the current strata file.
        Assert.Equal(TmpFile("bore_strata2.csv"), MapDefault.GeoCstFil)
    End Sub

End Class
