Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.GraphicsInterface
Imports TaltaZa

''' <summary>
''' The general, entity-data, figure and image commands of AppCommand and its Lisp function
''' dsmw_maketin, run by their real names in the host.
''' </summary>
Public Class GeneralCommand3Tests

    ''' <summary>
    ''' Every file these tests write goes into this one folder under the system temp path; TmpFil
    ''' creates the folder on first use.
    ''' </summary>
    Private Shared ReadOnly TstFol As String = Path.Combine(Path.GetTempPath, "taltaza_general3")

    ''' <summary>
    ''' Returns a path in the test folder after deleting any file already there under that name, so
    ''' a check on the file cannot pass on a leftover from an earlier run. It does not create the
    ''' file, and it clears only that exact name.
    ''' </summary>
    Private Shared Function TmpFil(FilNam As String) As String
        Directory.CreateDirectory(TstFol)
        Dim FilPth As String = Path.Combine(TstFol, FilNam)
        If File.Exists(FilPth) Then File.Delete(FilPth)
        Return FilPth
    End Function

    ''' <summary>
    ''' Joins script answers with vbLf, one answer per line. An empty argument gives an empty line,
    ''' which is how the scripts end a selection, as in "ALL", "".
    ''' </summary>
    Private Shared Function Lf(ParamArray LinLst As String()) As String
        Return String.Join(vbLf, LinLst)
    End Function

    ''' <summary>The model-space entities of the active drawing of one type.</summary>
    Private Shared Function Ents(Of T As Entity)() As List(Of T)
        ' Reads the active drawing, not a drawing passed in, so it sees whatever the last OpenRun
        ' left open.
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            ' ToList runs inside the Using because GetObject needs the open transaction. The
            ' transaction is disposed without a commit, so the read changes nothing in the
            ' drawing.
            Return SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(EntOid) EntOid.GetObject(OpenMode.ForRead)).OfType(Of T).ToList
        End Using
    End Function

    ''' <summary>The DSMW_XDATA fields of an object.</summary>
    Private Shared Function Fields(HndStr As String) As Dictionary(Of String, String)
        ' The transaction is opened on SupExtDatabase.ActDbs so that SpineRun.Obj can open the
        ' entity. The result maps field names to their text, e.g. LANES to "2" for handle 2A in
        ' LotDwg.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Return SupExtEntity.GetExtended(SpineRun.Obj(Of Entity)(HndStr), "DSMW_XDATA")
        End Using
    End Function

    ''' <summary>Two closed lots with data (NAME, LANES) and a line with data, DSMW_XDATA registered.</summary>
    Private Const LotDwg As String =
        "LWPOLYLINE handle=2A v=0,0 v=10,0 v=10,10 v=0,10 closed=1 x1001=DSMW_XDATA x1000=NAME¦Lot1 x1000=LANES¦2" & vbLf &
        "LWPOLYLINE handle=2B v=20,0 v=30,0 v=30,5 v=20,5 closed=1 x1001=DSMW_XDATA x1000=NAME¦Lot2 x1000=LANES¦3" & vbLf &
        "LINE handle=2C start=0,20 end=10,20 x1001=DSMW_XDATA x1000=NAME¦Road x1000=LANES¦1"

    ' ------------------------------------------------------------------ general

    <Fact>
    Public Sub DsmwMakeTinBuildsASurfaceFromThePointFilesInsideTheWindow()
        ' The window from -1,-1 to 12,12 holds the four corners of a 10 x 10 square plus 5,5. The
        ' point 20,5 falls outside it, leaving five points for the surface.
        Dim OneFil As String = TmpFil("one.xyz"), TwoFil As String = TmpFil("two.xyz")
        File.WriteAllText(OneFil, Lf("0 0 10", "10 0 11", "10 10 12", "0 10 13"))
        File.WriteAllText(TwoFil, Lf("5 5 20", "20 5 14"))
        ' * Files from the second argument on; the corners in either order; 20,5 lies outside
        Dim CmdOut As String = SpineRun.OpenRun("", Lf("(dsmw_maketin ""x"" """ & OneFil & """ """ & TwoFil & """ ""x"" ""Delaunay"" (12 12 0) (-1 -1 0))",
                                                     "(dsmw_maketin ""x"" """ & TmpFil("none.xyz") & """ """ & OneFil & """ ""x"" ""Delaunay"" (50 50 0) (60 60 0))"))
        ' Five points, four on a square and one at its centre, triangulate as a fan of four
        ' triangles around the centre.
        Assert.Contains("DS> Building Surface ... 4 Triangles", CmdOut)
        ' * T for the surface built; nil when no file of the list is there
        Dim OutLin As List(Of String) = CmdOut.Split(CChar(vbLf)).Select(Function(L) L.Trim).ToList
        ' IndexOf finds the first line equal to "T" and the first equal to "nil", so the first
        ' call's result must be printed before the second's. If "T" were absent its index of -1
        ' would still pass this comparison, which is why the next line checks it separately.
        Assert.True(OutLin.IndexOf("T") < OutLin.IndexOf("nil"))
        Assert.Contains("T", OutLin)
        ' The second call found no file to read and added nothing, so the first call's surface is
        ' the only block reference.
        Assert.Single(Ents(Of BlockReference)())
    End Sub

    <Fact>
    Public Sub AppShoHlpSaysSoWhenNoHelpFileIsThere()
        Assert.Contains("DS> Help not available: @support", SpineRun.OpenRun("", "AppShoHlp"))
    End Sub

    <Fact>
    Public Sub AppUpdNowOnlySetsTheCheckOnClose()
        ' AppChkNow is shared state that would carry into later tests, so Finally resets it
        ' whatever the asserts do.
        Try
            Dim CmdOut As String = SpineRun.OpenRun("", "AppUpdNow")
            Assert.Contains("DS> TaltaZa is set to update when the CAD application closes.", CmdOut)
            Assert.True(AppSupport.AppChkNow)
            ' * No updater beside the DLL: the evaluation copy never starts one
            Assert.False(AppSupport.AppDllUpd)
        Finally
            AppSupport.AppChkNow = False
        End Try
    End Sub

    <Fact>
    Public Sub GmClearRemovesTheMarkersAnAuditDrew()
        ' Reads the private DrwLst list of the current TransientManager through reflection. The
        ' test keeps this one list instance and watches it fill after the audit and empty after
        ' GMCLEAR.
        Dim TrnLst As IList = CType(GetType(TransientManager).GetField("DrwLst", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(TransientManager.CurrentTransientManager), IList)
        ' The bow-tie has crossing sides, so the audit draws markers into the list.
        SpineRun.OpenRun("LWPOLYLINE handle=2A v=0,0 v=10,10 v=10,0 v=0,10", Lf("FigGeoAud", "ALL", "", "Intersects"))
        Assert.NotEmpty(TrnLst)
        SpineRun.OpenRun("", "GMCLEAR")
        Assert.Empty(TrnLst)
    End Sub

    <Fact>
    Public Sub GmCuiLoadsThePlugInsMenuAndSaysSoWhenItIsMissing()
        SpineRun.LoadTaltaZa()
        ' MenuGroups is used late-bound through Object, so Count is read at run time.
        Dim MnuGrp As Object = Application.AcadApplication.MenuGroups
        Dim GrpCnt As Integer = MnuGrp.Count
        Assert.DoesNotContain("Error", SpineRun.OpenRun("", "GMCUI"))
        Assert.Equal(GrpCnt + 1, CInt(MnuGrp.Count))
        ' * Without the menu file beside the plug-in
        Dim CuiFil As String = Path.Combine(AppSupport.AppTopFol, "TaltaZa.cui")
        ' The menu file is moved aside and always moved back in Finally, so later tests and runs
        ' still find it.
        File.Move(CuiFil, CuiFil & ".off")
        Try
            Assert.Contains("DS> Menu File Not Found [", SpineRun.OpenRun("", "GMCUI"))
        Finally
            File.Move(CuiFil & ".off", CuiFil)
        End Try
        ' The failed load adds no group, so the count stays one above the starting count.
        Assert.Equal(GrpCnt + 1, CInt(MnuGrp.Count))
    End Sub

    ' ------------------------------------------------------------------ entity data

    <Fact>
    Public Sub EntDatElvSetsElevationsFromThePickedFieldSkippingObjectsWithoutIt()
        ' Only 2A and 2B carry an ELEV field. 2C has no data and must keep elevation 0, giving a
        ' total of 2.
        Dim CmdOut As String = SpineRun.OpenRun("LWPOLYLINE handle=2A v=0,0 v=10,0 x1001=DSMW_XDATA x1000=NAME¦Main x1000=ELEV¦12.5" & vbLf &
                                                "LWPOLYLINE handle=2B v=0,5 v=10,5 x1001=DSMW_XDATA x1000=NAME¦Side x1000=ELEV¦7" & vbLf &
                                                "LWPOLYLINE handle=2C v=0,9 v=10,9",
                                                Lf("EntDatElv", "ALL", "", "@LstVue=ELEV", "@AcpBtn"))
        Assert.Contains("DS> Total of (2) Objects Elevated.", CmdOut)
        Assert.Equal(12.5, SpineRun.Obj(Of Polyline)("2A").Elevation)
        Assert.Equal(7.0, SpineRun.Obj(Of Polyline)("2B").Elevation)
        Assert.Equal(0.0, SpineRun.Obj(Of Polyline)("2C").Elevation)
        ' * A drawing without any object data: the command ends quietly
        Assert.DoesNotContain("Error", SpineRun.OpenRun("LWPOLYLINE handle=2C v=0,9 v=10,9", Lf("EntDatElv", "ALL", "", "")))
    End Sub

    <Fact>
    Public Sub EntDatManWritesBackTheEditedCellOnly()
        ' Row 1 of the grid holds 2B here, so LANES becomes 4 there. 2A staying at 2 shows that
        ' unedited rows are not written back.
        SpineRun.OpenRun(LotDwg, Lf("EntDatMan", "@WrkGrd[1,LANES]=4", "@Accept"))
        Assert.Equal("4", Fields("2B")("LANES"))
        Assert.Equal("2", Fields("2A")("LANES"))
    End Sub

    <Fact>
    Public Sub EntDatManKeepsTheHandleColumnWhenAskedToDeleteIt()
        ' The edit still reaches 2B after the handle column is asked to go, so the rows stay tied
        ' to their objects.
        SpineRun.OpenRun(LotDwg, Lf("EntDatMan", "@FldLst=Handle", "@ColDel", "@WrkGrd[1,LANES]=4", "@Accept"))
        Assert.Equal("4", Fields("2B")("LANES"))
    End Sub

    <Fact>
    Public Sub EntDatManSelectContentOnAColumnSelectsTheObjectOfTheMatchingCell()
        ' * The whole LANES column selected: only the cell holding 3 stays, and its object is selected
        Dim CmdOut As String = SpineRun.OpenRun(LotDwg, Lf("EntDatMan", "@FldLst=LANES", "@ActLst=Select Content", "@ValOne=3", "@CmdBeg", "@Accept"))
        Assert.DoesNotContain("Error", CmdOut)
        ' SelectImplied returns the pickfirst set the command left behind. It must be exactly 2B,
        ' the only object whose LANES is 3.
        Assert.Equal({SpineRun.Obj(Of Entity)("2B").ObjectId}, Application.DocumentManager.MdiActiveDocument.Editor.SelectImplied().Value.GetObjectIds())
    End Sub

    <Fact>
    Public Sub EntDatLabLabelsTheCentroidsOfClosedObjectsFromTheTemplate()
        ' The template replaces [NAME] with each object's NAME field. The trailing empty answers
        ' close the selection and the last prompt.
        SpineRun.OpenRun(LotDwg, Lf("EntDatLab", "@LabMth=Centroids", "@DatTpl=Name [NAME]", "@Accept", "ALL", "", ""))
        Dim LabLst As List(Of MText) = Ents(Of MText)()
        ' * The open line gives no centroid
        Assert.Equal({"Name Lot1", "Name Lot2"}, LabLst.Select(Function(M) M.Contents))
        ' The centroid of the 10 x 10 lot from 0,0 is 5,5.
        Assert.True(LabLst(0).Location.IsEqualTo(New Teigha.Geometry.Point3d(5, 5, 0)))
    End Sub

    <Fact>
    Public Sub EntDatTblFillsTheLinkedTableFromDataAndPropertiesLeavingAColumnWithoutSourceEmpty()
        ' The stored TblUpd setting is cleared first so a value left by another run does not
        ' change how the dialog starts.
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "EntDatTbl", "TblUpd", False)
        SpineRun.OpenRun(LotDwg & vbLf & "ACAD_TABLE handle=50 position=0,50,0 rows=3,3,3 columns=20,20,20 cell.0.0=Lots cell.1.0=Lot cell.1.1=Area cell.1.2=Note",
                         Lf("EntDatTbl", "@TblLod", "#50", "@DxfTyp=LWPOLYLINE", "@WrkGrd[0,ColSrc]=XD¦DSMW_XDATA.NAME",
                            "@WrkGrd[1,ColTyp]=Double", "@WrkGrd[1,ColDec]=1", "@WrkGrd[1,ColSrc]=CP¦Area", "@TblUpd", "@TblSav"))
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim TblObj As Table = SpineRun.Obj(Of Table)("50")
            ' The title and header rows plus one row per lot make 4.
            Assert.Equal(4, TblObj.Rows.Count)
            Assert.Equal({"Lot1", "Lot2"}, {TblObj.Cells(2, 0).TextString, TblObj.Cells(3, 0).TextString})
            ' * The property's text read as a number at the column's decimals (areas 100 and 50)
            Assert.Equal({"100.0", "50.0"}, {TblObj.Cells(2, 1).TextString, TblObj.Cells(3, 1).TextString})
            Assert.Equal("", TblObj.Cells(2, 2).TextString)
        End Using
    End Sub

    ' ------------------------------------------------------------------ figures

    <Fact>
    Public Sub FfvFollowsTheFigureFromEntryToExitInsideARunningCommand()
        ' * At the running LINE's prompt: the exit first in the figure is followed backwards, its vertices
        ' * answering LINE's prompts; a pick off the vertices is refused; the object snaps are put back
        Dim CmdOut As String = SpineRun.OpenRun("POLYLINE3D handle=60 v=0,0,10 v=100,0,20 v=100,100,30",
                                                Lf("OSMODE", "35", "LINE", "'FFV", "#60", "100,100", "0,0", "'FFV", "#60", "0,0", "50,50", "*CANCEL*"))
        ' The script set OSMODE to 35 before FFV ran, so reading 35 afterwards shows the command
        ' restored the value it changed.
        Assert.Equal(35, CInt(Application.GetSystemVariable("OSMODE")))
        Assert.Contains("DS> Following (AcDb3dPolyline) Object (3) Total Points.", CmdOut)
        Assert.Contains("DS> Could not find figure entry/exit points !!!", CmdOut)
        Assert.Equal({"100,100,30 100,0,20", "100,0,20 0,0,10"},
                     Ents(Of Line)().Select(Function(CurLin) String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2} {3},{4},{5}",
                         CurLin.StartPoint.X, CurLin.StartPoint.Y, CurLin.StartPoint.Z, CurLin.EndPoint.X, CurLin.EndPoint.Y, CurLin.EndPoint.Z)).ToArray)
    End Sub

    ' ------------------------------------------------------------------ images

    <Fact>
    Public Sub ImgGpsUpdWritesTheLinkedPhotosOfCameraBlocks()
        Dim PhoFil As String = TmpFil("photo.jpg")
        ' A blank 40 x 30 bitmap saved as JPEG gives a real photo file for the command to write
        ' into.
        Using PhoBmp As New System.Drawing.Bitmap(40, 30)
            PhoBmp.Save(PhoFil, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        ' TmpFil clears only the photo itself, so an old backup is deleted here. The later check
        ' then proves this run made the backup.
        If File.Exists(PhoFil & ".bak") Then File.Delete(PhoFil & ".bak")
        Dim CamDwg As String = "BLOCK handle=50 name=CAM" & vbLf & "CIRCLE owner=50 center=0,0,0 radius=1" & vbLf &
            "INSERT handle=2A block=CAM position=3115000,10071000,0 hyperlink=" & PhoFil & "||" & vbLf &
            "INSERT handle=2B block=CAM position=3115500,10071000,0 hyperlink=" & TmpFil("missing.jpg") & "||"
        ' * Without a drawing system nothing is done
        Assert.Contains("DS> Current Drawing System Not Assigned!", SpineRun.OpenRun(CamDwg, Lf("ImgGpsUpd")))
        ' The header assigns a drawing coordinate system, which the first run lacked.
        Dim CmdOut As String = SpineRun.OpenRun("HEADER CGEOCS=TX83-CF" & vbLf & CamDwg, Lf("ImgGpsUpd", "ALL", "", ""))
        Assert.Contains("missing.jpg) No File Found", CmdOut)
        ' Only 2A links an existing file; 2B's link points at a file TmpFil has just removed.
        Assert.Contains("DS> Total of (1) Images Updated.", CmdOut)
        ' * The photo is kept before it is written over
        Assert.True(File.Exists(PhoFil & ".bak"))
    End Sub

    <Fact>
    Public Sub ImgGeoInsPutsThePhotoOnALeaderAtItsGpsPositionAndLeavesOutOneWithout()
        ' * 30.25 N 97.75 W (30 15 0, 97 45 0), 150.5 up; the plain photo has no position
        Dim GpsFil As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "gps_photo.jpg"))
        Dim PhoFil As String = TmpFil("plain.jpg")
        Using PhoBmp As New System.Drawing.Bitmap(40, 30)
            PhoBmp.Save(PhoFil, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        ' Both photos go in one quoted file answer. The answer "2" shows up as the leader's
        ' landing gap, which the last assert checks.
        Dim CmdOut As String = SpineRun.OpenRun("HEADER CGEOCS=TX83-CF", Lf("ImgGeoIns", "@file=""" & GpsFil & """ """ & PhoFil & """", "2", "No"))
        Assert.Contains("DS> [plain] Ignored, Zero Lat/Long !!!", CmdOut)
        Dim LdrObj As MLeader = Ents(Of MLeader)().Single
        Dim GpsPnt As Teigha.Geometry.Point3d = LdrObj.GetFirstVertex(0)
        ' * In Texas Central (US feet)
        Assert.Equal(3112193.78, GpsPnt.X, 2) : Assert.Equal(10064131.71, GpsPnt.Y, 2) : Assert.Equal(150.5, GpsPnt.Z, 6)
        Assert.Equal(2.0, LdrObj.LandingGap)
    End Sub

End Class
