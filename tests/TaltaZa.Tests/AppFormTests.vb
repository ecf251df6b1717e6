Imports System.IO
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

''' <summary>
''' The application settings dialog and the LandXML export and import of survey points and figures.
''' </summary>
Public Class AppFormTests

    Private Sub LoadCommands()
        SpineRun.LoadTaltaZa()
    End Sub

    ''' <summary>Opens a drawing made of the given object lines.</summary>
    Private Sub OpenDrawing(DwgTxt As String)
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "appform_test.dwg")
        ' DSMW_XDATA is registered first because the objects' xdata names that application.
        File.WriteAllText(DwgFil, "APPID name=DSMW_XDATA" & vbLf & DwgTxt & vbLf)
        Run("OPEN " & DwgFil)
    End Sub

    <Fact>
    Public Sub SettingsSavedOnOkDiscardedOnCancel()
        LoadCommands()
        ' The bearing setting and its stored value are kept so that Finally can put both back.
        Dim OldSpc As String = MapDefault.GenBrgSpc
        Dim OldReg As Object = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "Settings", "GenBrgSpc", Nothing)
        Try
            ' Cancel must leave both the setting and the stored value as they were.
            Run("AppSetDia" & vbLf & "@SetGrd[GenBrgSpc]=~" & vbLf & "@Cancel" & vbLf)
            Assert.Equal(OldSpc, MapDefault.GenBrgSpc)
            Assert.Equal(OldReg, DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "Settings", "GenBrgSpc", Nothing))
            Dim RunOut As String = Run("AppSetDia" & vbLf & "@SetGrd[GenBrgSpc]=~" & vbLf & "@SetGrd[UpdChkNow]=True" & vbLf & "@Accept" & vbLf)
            Assert.Contains("DS> Application Settings Saved", RunOut)
            Assert.Equal("~", MapDefault.GenBrgSpc)
            Assert.Equal("~", DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "Settings", "GenBrgSpc", Nothing))
            ' * Check on Close holds for this session only
            Assert.True(MapDefault.Current.UpdChkNow)
            ' Check on Close is held in the current settings but never written to the registry.
            Assert.Null(DotNetSupp.GenRegistry.RegGetValue("TaltaZa", "Settings", "UpdChkNow", Nothing))
            ' * and starts the update check when the CAD program closes, a day after the last of a weekly one (an updating install)
            MapDefault.UpdNumDay = 7 : MapDefault.UpdLstDat = Now.AddDays(-1)
            AppSupport.AppDllUpd = True
            ' Terminate runs the update check, which sets the last check date to now.
            Call New AppStartup().Terminate()
            Assert.True(Now.Subtract(MapDefault.UpdLstDat).TotalMinutes < 1)
        Finally
            AppSupport.AppDllUpd = False
            MapDefault.Current.GenBrgSpc = OldSpc
            MapDefault.Current.UpdChkNow = False
            Using SetKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\AlreMex\TaltaZa\Settings")
                ' DeleteValue with False does not throw when the value is absent.
                If OldReg Is Nothing Then SetKey.DeleteValue("GenBrgSpc", False) Else SetKey.SetValue("GenBrgSpc", OldReg)
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub PointsAndFiguresExportedToLandXml()
        LoadCommands()
        ' The plain LINE has no figure data, so only the 3D polyline counts as a figure.
        OpenDrawing("BLOCK handle=50 name=PNT" & vbLf & "ATTDEF owner=50 tag=POINT prompt=Point text=1 position=0.5,0.5,0 height=1" & vbLf &
                    "INSERT handle=2A block=PNT position=100,200,10.5" & vbLf & "ATTRIB owner=2A tag=POINT text=7 position=100.5,200.5,10.5 height=1" & vbLf &
                    "ATTRIB owner=2A tag=DESC text=IP position=100.5,199.5,10.5 height=1" & vbLf &
                    "POLYLINE3D v=0,0,1 v=10,0,2 v=10,5,3 closed=1 x1001=DSMW_XDATA x1000=NAME¦EP1 x1000=DESC¦Edge" & vbLf &
                    "LINE start=0,0,0 end=5,5,0")
        Dim XmlFil As String = Path.Combine(Path.GetTempPath, "appform_export.xml")
        ' Deleting the old file keeps a previous run's output from passing the test.
        File.Delete(XmlFil)
        Dim RunOut As String = Run("DwgXmlExp" & vbLf & "@FilNam=" & XmlFil & vbLf & "@ExpPnt=1" & vbLf & "@ExpFig=1" & vbLf & "@Accept" & vbLf)
        Assert.Contains("DS> 1 Points, 1 Figures Exported", RunOut)
        Dim XmlDoc As XDocument = XDocument.Load(XmlFil)
        Dim LxmNsp As XNamespace = "http://www.landxml.org/schema/LandXML-1.2"
        ' * Northing easting elevation; the closed figure repeats its first vertex
        Dim CgpElm As XElement = XmlDoc.Descendants(LxmNsp + "CgPoint").Single
        Assert.Equal("7", CgpElm.Attribute("name").Value)
        Assert.Equal("IP", CgpElm.Attribute("desc").Value)
        Assert.Equal("200 100 10.5", CgpElm.Value)
        Dim PlfElm As XElement = XmlDoc.Descendants(LxmNsp + "PlanFeature").Single
        Assert.Equal("EP1", PlfElm.Attribute("name").Value)
        Assert.Equal("Edge", PlfElm.Attribute("desc").Value)
        ' Each vertex is written Y X Z, so 10,0,2 becomes "0 10 2" and 10,5,3 becomes "5 10 3".
        Assert.Equal("0 0 1 0 10 2 5 10 3 0 0 1", PlfElm.Descendants(LxmNsp + "PntList3D").Single.Value)
    End Sub

    <Fact>
    Public Sub PointsAndFiguresImportedFromLandXml()
        LoadCommands()
        OpenDrawing("")
        Dim XmlFil As String = Path.Combine(Path.GetTempPath, "appform_import.xml")
        ' Coordinates are given northing first, so "50 40" is x 40, y 50, with no elevation; point
        ' 13 only refers to 12.
        File.WriteAllText(XmlFil, "<?xml version=""1.0""?>" & vbLf & "<LandXML version=""1.2""><CgPoints>" &
                          "<CgPoint name=""12"" desc=""TREE"">50 40</CgPoint><CgPoint name=""13"" pntRef=""12""/></CgPoints>" &
                          "<PlanFeatures><PlanFeature name=""B1"" desc=""Bldg""><CoordGeom><IrregularLine>" &
                          "<PntList3D>0 0 5 0 8 5 6 8 5 0 0 5</PntList3D></IrregularLine></CoordGeom></PlanFeature></PlanFeatures></LandXML>")
        Assert.Contains("DS> 1 Points, 1 Figures Imported", Run("DwgXmlImp" & vbLf & "@FilNam=" & XmlFil & vbLf & "@Accept" & vbLf))
        ' * A point number the drawing has is not added again; the file dialog refuses a file that is not there
        Assert.Contains("DS> 0 Points, 1 Figures Imported", Run("DwgXmlImp" & vbLf & "@file=" & XmlFil & ".none" & vbLf & "@FilSel" & vbLf & "@Cancel" & vbLf &
                                                               "@FilNam=" & XmlFil & vbLf & "@Accept" & vbLf))
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim SurPnt As SurveyPoint = Points.GetAll().Single
            Assert.Equal("12", SurPnt.Point)
            Assert.Equal("TREE", SurPnt.RawDescription)
            Assert.Equal(New Point3d(40, 50, 0), SurPnt.Location)
            ' The 3D polylines are gathered from model space, and other objects are dropped.
            Dim FigLst As List(Of Polyline3d) = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).
                Select(Function(CurOid) TryCast(CurOid.GetObject(OpenMode.ForRead), Polyline3d)).Where(Function(CurPl3) CurPl3 IsNot Nothing).ToList
            Assert.Equal(2, FigLst.Count)
            ' * The repeated first vertex closes the figure
            Assert.True(FigLst(0).Closed)
            ' The file's list 0 0 5, 0 8 5, 6 8 5 read northing first gives these three vertices,
            ' and the repeated first vertex is dropped.
            Assert.Equal({New Point3d(0, 0, 5), New Point3d(8, 0, 5), New Point3d(8, 6, 5)}, GenFigures.GetData(FigLst(0)).Select(Function(CurVtx) CurVtx.Point))
            Assert.Equal("B1", GenFigures.GetNameDesc(FigLst(0)).Item1)
            Assert.Equal("Bldg", GenFigures.GetNameDesc(FigLst(0)).Item2)
        End Using
    End Sub

End Class
