#Region "Imports"
Imports System.Drawing.Imaging
Imports System.IO

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports DotNetSupp
#Region "Custom"
Imports TaltaZa.ExtEnd
#End Region
#End Region

''' <summary>
''' Lets the user pick a drawing window, converts it to longitude/latitude, and works out which map
''' tiles cover it at a chosen zoom level. It then downloads or reuses those tiles and pastes them
''' into one composite image, which it inserts into model space as a scaled, rotated raster. Load
''' reads saved settings and the current view into WldExt and GeoExt, WindowCalcLatLong and ZomLev
''' turn them into TilWin, the tile buttons resize TilWin, TileGenerate builds the temporary file
''' TmpFil, and ImgIns_Click places it. IsInit mutes the zoom handler while lists are rebuilt, and
''' settings are saved on close only after an insert.
''' </summary>
Public Class ImgTmsTiles

#Region "Declarations"
    ''' <summary>
    ''' Drawing coordinate system code read on load, used as the source system for every transform
    ''' to LL84.
    ''' </summary>
    Private DwgSys As String = ""
    ''' <summary>
    ''' Path of the last composite image written by TileGenerate, which ImgIns_Click copies from and
    ''' the close handler deletes.
    ''' </summary>
    Private TmpFil As String = ""
    ''' <summary>
    ''' True while the form or the zoom list is being rebuilt, so ZomLev_SelectedIndexChanged
    ''' ignores the index changes caused by ZoomReset.
    ''' </summary>
    Private IsInit As Boolean = True
    ''' <summary>
    ''' Set only after a successful insert, and tells the close handler to save the current settings
    ''' to the registry.
    ''' </summary>
    Private PrcPas As Boolean = False
    Private DatChg As Boolean = False

    Private SelChg As Boolean = False
#Disable Warning CA2213 ' Disposable fields should be disposed
    ''' <summary>
    ''' Window extents in longitude/latitude, always derived from WldExt through TransformExtents.
    ''' </summary>
    Private GeoExt As New Extents3d
    ''' <summary>
    ''' Window extents in drawing coordinates, taken from the current view on load or from the two
    ''' corners picked in WinPik_Click.
    ''' </summary>
    Private WldExt As New Extents3d
    ''' <summary>
    ''' Tile row and column range for the current zoom level, read by the preview, the grid drawing,
    ''' the tile buttons and the insert.
    ''' </summary>
    Private TilWin As RowColWind

    ''' <summary>
    ''' Tile files downloaded in this session, so they can be deleted on close when caching is
    ''' turned off.
    ''' </summary>
    Private CacLst As New List(Of String)
    ''' <summary>
    ''' Brush for the placeholder message, switched to white by SetIcons in the dark theme.
    ''' </summary>
    Private MsgCol As Brush = Brushes.Black
    ''' <summary>
    ''' Registry key for the saved settings and the help topic name.
    ''' </summary>
    Private ObjKey As String = "ImgTmsTil"
#Enable Warning CA2213 ' Disposable fields should be disposed
#End Region

    Private Sub CacDel_Click(sender As Object, e As EventArgs) Handles CacDel.Click
        If MsgBox("Purge ALL Cached Images?", MsgBoxStyle.OkCancel, "TMS Purge") = MsgBoxResult.Ok Then
            Dim Edt As Editor = ActEdt()
            ' The pattern matches the cache names built in TileGenerate
            ' (code-zoom-column-row.ext), which contain three hyphens.
            Dim CacFls() As String = Directory.GetFiles(GenWebFol, "*-*-*-*.*")
            ProgressInit(Edt, "Purging:", CacFls.Length)
            For Each Fil As String In CacFls
                File.Delete(Fil)
                ProgressBump(Edt)
            Next
            ProgressStop(Edt)
        End If
    End Sub

    Private Sub GrdCol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GrdCol.SelectedIndexChanged
        ZomLev_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub GrdWgt_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GrdWgt.SelectedIndexChanged
        ZomLev_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Stores the composite image next to the drawing, named from the service code, the zoom and
    ''' the row/column range, so each tile window gets its own file name.
    ''' </summary>
    Private Sub ImgIns_Click(sender As Object, e As EventArgs) Handles ImgIns.Click
        Dim Pth As String = Path.GetDirectoryName(ActDbs.Filename) & "\"
        Dim Tag As String = SrvCod.Text
        Dim Fnm As String = Tag & " " & ZomLev.Text & " " & TilWin.RowMin & "-" & TilWin.ColMin & " " & TilWin.RowMax & "-" & TilWin.ColMax
        Dim SvFlP As String = Pth & Fnm & Path.GetExtension(TmpFil).ToLower

        ' Any image definition already in the drawing under the same name is purged in a separate,
        ' committed transaction before the new one is loaded.
        Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction()
            If ActDbs.HasImage(Fnm) Then ExtRasterDef.PurgeByName(Fnm)
            Trans.Commit()
        End Using

        Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim Btr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            ' FromLatLon returns the four tile-window corners in drawing units, and the sides 0-3
            ' and 1-2 run along the image width while 0-1 and 2-3 run along its height.
            Dim VerLst As List(Of Point3d) = FromLatLon(TileExtents(TilWin, CInt(ZomLev.Text)), -1)
            ' Averaging the two opposite sides evens out the distortion from the projection, and
            ' the same averaging gives the width and height below.
            Dim AviAng As Double = (Azimuth(VerLst(0), VerLst(3)) + Azimuth(VerLst(1), VerLst(2))) * 0.5
            Dim ImgWid As Double = (Distance(VerLst(0), VerLst(3), False) + Distance(VerLst(1), VerLst(2), False)) * 0.5
            Dim ImgHgt As Double = (Distance(VerLst(0), VerLst(1), False) + Distance(VerLst(2), VerLst(3), False)) * 0.5
            ' The temp file is copied and overwritten, so inserting the same window again replaces
            ' the earlier image file.
            File.Copy(TmpFil, SvFlP, True)
            Dim Ird As RasterImageDef = ImageLoad(ActDbs, SvFlP, "")
            Dim Img As RasterImage = Btr.AddImage(Ird, VerLst(0), ImgWid, ImgHgt)
            ' Turns the averaged azimuth into a raster rotation; for example, an averaged azimuth
            ' of 90 gives 90 - 90 = 0 radians, so the image lies unrotated.
            Img.Rotation = Deg2Rad(90 - AviAng)
            If MakWld.Checked Then
                ' The world file is built from the inserted image's own placement, so it must be
                ' written after the image is added and rotated.
                Dim Rsp As Tuple(Of String, List(Of Double)) = WorldFileParms(Img.ObjectId)
                Dim WldNam As String = WorldFileName(Rsp.Item1)
                Dim WldPrm As List(Of Double) = Rsp.Item2
                WorldFileWrite(WldNam, WldPrm)
            End If
            ' Sends the raster to the back of the draw order so existing drawing geometry stays
            ' visible above it.
            Btr.MoveToBottom(Img.ObjectId)
            Trans.Commit()
        End Using
        EchoString(ActEdt, "The imported image(s) should be used for general reference", True)
        EchoString(ActEdt, "only.  Use extreme caution when tracing geometry onto images", True)
        EchoString(ActEdt, "especially if the image represents a large scale area!", True)
        File.Delete(TmpFil)
        ' Marks the run as complete so that closing the form saves the settings.
        PrcPas = True
        Close()
    End Sub

    ''' <summary>
    ''' Settings are saved only when PrcPas shows an image was inserted; cancelled sessions leave
    ''' the registry unchanged.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If PrcPas Then
            RegPutValue("TaltaZa", ObjKey, "CacSto", CacSto.Checked)
            RegPutValue("TaltaZa", ObjKey, "GrdCol", GrdCol.Text)
            RegPutValue("TaltaZa", ObjKey, "GrdWgt", GrdWgt.Text)
            RegPutValue("TaltaZa", ObjKey, "MakWld", MakWld.Checked)
            RegPutValue("TaltaZa", ObjKey, "SrvKey", SrvKey.Text)
            RegPutValue("TaltaZa", ObjKey, "SrvCod", SrvCod.Text)
            RegPutValue("TaltaZa", ObjKey, "SrvDes", SrvDes.Text)
            RegPutValue("TaltaZa", ObjKey, "SrvUrl", SrvUrl.Text)
            RegPutValue("TaltaZa", ObjKey, "SecPro", SecPro.Text)
            RegPutValue("TaltaZa", ObjKey, "FilExt", FilExt.Text)
            RegPutValue("TaltaZa", ObjKey, "ZomMin", ZomMin.Text)
            RegPutValue("TaltaZa", ObjKey, "ZomMax", ZomMax.Text)
            RegPutValue("TaltaZa", ObjKey, "RefUrl", RefUrl.Text)
            RegPutValue("TaltaZa", ObjKey, "LonMin", LonMin.Text)
            RegPutValue("TaltaZa", ObjKey, "LatMin", LatMin.Text)
            RegPutValue("TaltaZa", ObjKey, "LonMax", LonMax.Text)
            RegPutValue("TaltaZa", ObjKey, "LatMax", LatMax.Text)
            RegPutValue("TaltaZa", ObjKey, "UsrNam", UsrNam.Text)
            RegPutValue("TaltaZa", ObjKey, "PasWrd", PasWrd.Text)
            RegPutValue("TaltaZa", ObjKey, "ApiKey", ApiKey.Text)
        End If
        ' With caching off, only the tiles downloaded in this session are removed, and tiles
        ' already cached before are kept.
        If Not CacSto.Checked Then
            For Each Itm As String In CacLst
                File.Delete(Itm)
            Next
        End If
        ' The composite temp file is removed here if the form closes without an insert.
        If File.Exists(TmpFil) Then File.Delete(TmpFil)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then
            Dim FrmCls As Control = Me
            SetDark(FrmCls, AppUseBlu)
            SetIcons()
        End If
        If Not Debugger.IsAttached Then Text = "TaltaZa " & Text
        ' Each setting falls back to the given default when the registry has no value.
        CacSto.Checked = CBool(RegGetValue("TaltaZa", ObjKey, "CacSto", True))
        GrdCol.Text = CStr(RegGetValue("TaltaZa", ObjKey, "GrdCol", "Red"))
        GrdWgt.Text = CStr(RegGetValue("TaltaZa", ObjKey, "GrdWgt", "2"))
        MakWld.Checked = CBool(RegGetValue("TaltaZa", ObjKey, "MakWld", True))
        SrvKey.Text = CStr(RegGetValue("TaltaZa", ObjKey, "SrvKey", "ESRI World Imagery"))
        SrvCod.Text = CStr(RegGetValue("TaltaZa", ObjKey, "SrvCod", "EWI"))
        SrvDes.Text = CStr(RegGetValue("TaltaZa", ObjKey, "SrvDes", "ESRI ArcGIS World Imagery (Copyright Esri, DigitalGlobe, GeoEye, i-cubed, USDA FSA, USGS, AEX, Getmapping, Aerogrid, IGN, IGP, swisstopo, and the GIS User Community)"))
        SrvUrl.Text = CStr(RegGetValue("TaltaZa", ObjKey, "SrvUrl", "http://server.arcgisonline.com/arcgis/rest/services/World_Imagery/MapServer/tile/[z]/[y]/[x].jpg"))
        SecPro.Text = CStr(RegGetValue("TaltaZa", ObjKey, "SecPro", "TLS1.2"))
        FilExt.Text = CStr(RegGetValue("TaltaZa", ObjKey, "FilExt", "JPG"))
        ZomMin.Text = CStr(RegGetValue("TaltaZa", ObjKey, "ZomMin", "10"))
        ZomMax.Text = CStr(RegGetValue("TaltaZa", ObjKey, "ZomMax", "19"))
        RefUrl.Text = CStr(RegGetValue("TaltaZa", ObjKey, "RefUrl", "http://links.esri.com/agol_tou"))
        LonMin.Text = CStr(RegGetValue("TaltaZa", ObjKey, "LonMin", "-180.0"))
        LatMin.Text = CStr(RegGetValue("TaltaZa", ObjKey, "LatMin", "-90.0"))
        LonMax.Text = CStr(RegGetValue("TaltaZa", ObjKey, "LonMax", "180.0"))
        LatMax.Text = CStr(RegGetValue("TaltaZa", ObjKey, "LatMax", "90.0"))
        UsrNam.Text = CStr(RegGetValue("TaltaZa", ObjKey, "UsrNam", ""))
        PasWrd.Text = CStr(RegGetValue("TaltaZa", ObjKey, "PasWrd", ""))
        ApiKey.Text = CStr(RegGetValue("TaltaZa", ObjKey, "ApiKey", ""))
        ' The drawing code and its projection details are read inside a transaction, and the
        ' projection description is appended to the title.
        Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction()
            DwgSys = DwgCodeGet()
            Dim PrjRec As PrjDatRec = SystemDetails(DwgSys)
            Text &= " - " & DisplayDescription(PrjRec)
            Trans.Commit()
        End Using
        ' The initial window is the current view, converted to LL84 so the tile window can be
        ' computed once a zoom level is picked.
        WldExt = Extents(CurrWindow(ActEdt))
        GeoExt = TransformExtents(DwgSys, "LL84", WldExt)
        WindowCalcLatLong()
        WindowViewReset()
        ' ZoomReset clears and refills the zoom list, and IsInit stays True until after it so the
        ' resulting index change does not trigger a tile calculation.
        ZoomReset()
        KeyPreview = True
        IsInit = False
    End Sub

    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        TilLbl.Width = Width - 600
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt(), ObjKey)
    End Sub

    Private Sub StaNot_Click(sender As Object, e As EventArgs) Handles StaNot.Click
        If StaNot.Tag IsNot Nothing AndAlso StaNot.Tag.ToString.Length > 0 Then FileLaunch(CStr(StaNot.Tag))
    End Sub

    Private Sub StaLbl_MouseEnter(sender As Object, e As EventArgs) Handles StaNot.MouseEnter
        Cursor = Cursors.Hand
    End Sub

    Private Sub StaLbl_MouseLeave(sender As Object, e As EventArgs) Handles StaNot.MouseLeave
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Going back to the first tab sets the tile count to zero so the preview shows the
    ''' placeholder, and IsInit mutes the zoom handler while the zoom list is rebuilt.
    ''' </summary>
    Private Sub TabCon_Selected(sender As Object, e As TabControlEventArgs) Handles TabCon.Selected
        If e.TabPageIndex = 0 Then
            IsInit = True
            TilWin.TotCnt = 0
            WindowViewReset()
            ZoomReset()
            IsInit = False
        End If
    End Sub

    ''' <summary>
    ''' Hides the form while the user picks two corners, and the window is replaced only if both
    ''' picks succeed.
    ''' </summary>
    Private Sub WinPik_Click(sender As Object, e As EventArgs) Handles WinPik.Click
        Dim Edt As Editor = ActEdt()
        FormHide(Edt, Me, False)
        Dim PntOpt As PromptPointOptions = New PromptPointOptions(vbCrLf & "DS> First Corner:")
        Dim PntRes As PromptPointResult = Edt.GetPoint(PntOpt)
        If PntRes.Status = PromptStatus.OK Then
            Dim CofOpt As PromptCornerOptions = New PromptCornerOptions(vbCrLf & "DS> Other Corner:", PntRes.Value)
            Dim CofRes As PromptPointResult = Edt.GetCorner(CofOpt)
            If CofRes.Status = PromptStatus.OK Then
                ' A new Extents3d is created so the previous window does not grow to include the
                ' new corners.
                WldExt = New Extents3d
                WldExt.AddPoint(PntRes.Value)
                WldExt.AddPoint(CofRes.Value)
                WindowCalcLatLong()
                WindowViewReset()
            End If
        End If
        FormShow(Edt, Me, False)
    End Sub

    ''' <summary>
    ''' Updates the geographic window, and recomputes the tile window only when a zoom level has
    ''' been chosen.
    ''' </summary>
    Private Sub WindowCalcLatLong()
        GeoExt = TransformExtents(DwgSys, "LL84", WldExt)
        If IsValid(ZomLev.Text) Then
            Dim Edt As Editor = ActEdt()
            EchoString(Edt, "DS> Lat/Long Window (" & GeoExt.MinPoint.X.ToString("N4") & "," & GeoExt.MinPoint.Y.ToString("N4") & ")-(" & GeoExt.MaxPoint.X.ToString("N4") & "," & GeoExt.MaxPoint.Y.ToString("N4") & ")", True)
            TilWin = TileWindow(GeoExt, CInt(ZomLev.Text))
            WindowViewReset()
        End If
    End Sub

    ''' <summary>
    ''' Shows the tile grid when the window has tiles, or a placeholder message sized to the panel
    ''' when it has none.
    ''' </summary>
    Private Sub WindowViewReset()
        If TilWin.TotCnt > 0 Then
            Try
                ' Each tile is 256 pixels square, so 3 columns by 2 rows gives a 768 by 512
                ' preview.
                VuePic.Image = New Bitmap(TilWin.ColCnt * 256, TilWin.RowCnt * 256)
                TileDrawGrid()
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        Else
            VuePic.Image = New Bitmap(VuePan.Width, VuePan.Height)
            Dim MsgRec As New Rectangle(New Point(0, 0), New Size(VuePan.Width, VuePan.Height))
            Dim InfTxt As String = "Confirm configuration and" & vbCrLf & "select desired zoom level !"
            Dim InfFnt As New Font("Arial", 16)
            Using Grp As Graphics = Graphics.FromImage(VuePic.Image)
                Using Fmt As New StringFormat()
                    Fmt.Alignment = StringAlignment.Center
                    Fmt.LineAlignment = StringAlignment.Center
                    Grp.DrawString(InfTxt, InfFnt, MsgCol, MsgRec, Fmt)
                End Using
            End Using
            TilLbl.Text = SrvCod.Text & " 0 Rows, 0 Columns, 0 Tiles"
            VuePic.Refresh()
        End If
        ' The service labels and the reference link are refreshed in both cases.
        SrvLbl.Text = SrvKey.Text & ":"
        StaNot.Text = SrvDes.Text
        StaNot.Tag = RefUrl.Text

    End Sub

    ''' <summary>
    ''' Index -1 is set before clearing so the list has no stale selection, and the list is then
    ''' filled with every integer from ZomMin to ZomMax inclusive.
    ''' </summary>
    Private Sub ZoomReset()
        ZomLev.SelectedIndex = -1
        ZomLev.Items.Clear()
        If IsValid(ZomMin.Text) AndAlso IsValid(ZomMax.Text) Then
            Dim MinSpf As Integer = CInt(ZomMin.Text)
            Dim MaxSpf As Integer = CInt(ZomMax.Text)
            ' With ZomMin 10 and ZomMax 19 this adds 10 levels, and if ZomMin is greater than
            ' ZomMax no levels are added.
            For Idx As Integer = MinSpf To MaxSpf
                ZomLev.Items.Add(Idx)
            Next
        End If

    End Sub

    Private Sub TmsLod_Click(sender As Object, e As EventArgs) Handles TmsLod.Click
        Using Fbd As New OpenFileDialog()
            Fbd.Filter = "TMS Configuration Files (*.tms)|*.tms"
            Fbd.Title = "Select Config File"
            Fbd.InitialDirectory = GenDatFol
            If Fbd.ShowDialog() = DialogResult.OK Then
                Dim ValTbl As New Dictionary(Of String, String)()
                ' Each of the 16 keys below is read with Item, which throws if the file does not
                ' contain that key.
                ReadIniFile(ValTbl, Fbd.FileName, "TMS Config 9.0")
                SrvKey.Text = ValTbl.Item("SrvKey")
                SrvCod.Text = ValTbl.Item("SrvCod")
                SrvDes.Text = ValTbl.Item("SrvDes")
                SrvUrl.Text = ValTbl.Item("SrvUrl")
                SecPro.Text = ValTbl.Item("SecPro")
                FilExt.Text = ValTbl.Item("FilExt")
                ZomMin.Text = ValTbl.Item("ZomMin")
                ZomMax.Text = ValTbl.Item("ZomMax")
                RefUrl.Text = ValTbl.Item("RefUrl")
                LonMin.Text = ValTbl.Item("LonMin")
                LatMin.Text = ValTbl.Item("LatMin")
                LonMax.Text = ValTbl.Item("LonMax")
                LatMax.Text = ValTbl.Item("LatMax")
                UsrNam.Text = ValTbl.Item("UsrNam")
                PasWrd.Text = ValTbl.Item("PasWrd")
                ApiKey.Text = ValTbl.Item("ApiKey")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Clears the service fields for a new configuration, setting the protocol to Default and
    ''' leaving the lists unselected.
    ''' </summary>
    Private Sub TmsNew_Click(sender As Object, e As EventArgs) Handles TmsNew.Click
        SrvKey.Text = ""
        SrvCod.Text = ""
        SrvDes.Text = ""
        SrvUrl.Text = ""
        SecPro.Text = "Default"
        FilExt.SelectedIndex = -1
        ZomMin.SelectedIndex = -1
        ZomMax.SelectedIndex = -1
        RefUrl.Text = ""
        LonMin.Text = ""
        LatMin.Text = ""
        LonMax.Text = ""
        LatMax.Text = ""
        UsrNam.Text = ""
        PasWrd.Text = ""
        ApiKey.Text = ""
    End Sub

    Private Sub TmsRef_Click(sender As Object, e As EventArgs) Handles TmsRef.Click
        If IsValid(RefUrl.Text) Then FileLaunch(RefUrl.Text)
    End Sub

    Private Sub TmsSav_Click(sender As Object, e As EventArgs) Handles TmsSav.Click
        Using Fbd As New SaveFileDialog()
            Fbd.Filter = "TMS Configuration Files (*.tms)|*.tms"
            Fbd.Title = "Select Config File"
            Fbd.InitialDirectory = GenDatFol
            If Fbd.ShowDialog() = DialogResult.OK Then
                ' Writes the same 16 keys that TmsLod_Click reads, so a saved file can be loaded
                ' back.
                Dim ValTbl As New Dictionary(Of String, String) From {
                    {"SrvKey", SrvKey.Text},
                    {"SrvCod", SrvCod.Text},
                    {"SrvDes", SrvDes.Text},
                    {"SrvUrl", SrvUrl.Text},
                    {"SecPro", SecPro.Text},
                    {"FilExt", FilExt.Text},
                    {"ZomMin", ZomMin.Text},
                    {"ZomMax", ZomMax.Text},
                    {"RefUrl", RefUrl.Text},
                    {"LonMin", LonMin.Text},
                    {"LatMin", LatMin.Text},
                    {"LonMax", LonMax.Text},
                    {"LatMax", LatMax.Text},
                    {"UsrNam", UsrNam.Text},
                    {"PasWrd", PasWrd.Text},
                    {"ApiKey", ApiKey.Text}}
                WriteIniFile(ValTbl, Fbd.FileName, "TMS Config 9.0")
            End If
        End Using
    End Sub

    Private Sub TmsWeb_Click(sender As Object, e As EventArgs) Handles TmsWeb.Click
        FileLaunch("http://www.tilelist.example/tmslist.htm")
    End Sub

    ''' <summary>
    ''' Uses the light icon variants and white message text on dark backgrounds.
    ''' </summary>
    Private Sub SetIcons()
        TilRat.Image = ImgLst.Images("RowAddTop-LT")
        TilRab.Image = ImgLst.Images("RowAddBot-LT")
        TilRrt.Image = ImgLst.Images("RowDelTop-LT")
        TilRrb.Image = ImgLst.Images("RowDelBot-LT")
        TilCal.Image = ImgLst.Images("ColAddLft-LT")
        TilCar.Image = ImgLst.Images("ColAddRgt-LT")
        TilCrl.Image = ImgLst.Images("ColDelLft-LT")
        TilCrr.Image = ImgLst.Images("ColDelRgt-LT")
        MsgCol = Brushes.White
    End Sub

    ''' <summary>
    ''' Each tile button widens or narrows TilWin by one row or column and then rebuilds the
    ''' composite image.
    ''' </summary>
    Private Sub TilCal_Click(sender As Object, e As EventArgs) Handles TilCal.Click
        TilWin.ColMin -= 1
        TileGenerate()
    End Sub

    Private Sub TilCar_Click(sender As Object, e As EventArgs) Handles TilCar.Click
        TilWin.ColMax += 1
        TileGenerate()
    End Sub

    Private Sub TilCrl_Click(sender As Object, e As EventArgs) Handles TilCrl.Click
        ' The narrowing buttons need at least two columns (or rows), so the window never shrinks
        ' below one tile; with ColMin and ColMax both 5 the difference is 0 and nothing changes.
        If TilWin.ColMax - TilWin.ColMin > 0 Then
            TilWin.ColMin += 1
            TileGenerate()
        End If
    End Sub

    Private Sub TilCrr_Click(sender As Object, e As EventArgs) Handles TilCrr.Click
        If TilWin.ColMax - TilWin.ColMin > 0 Then
            TilWin.ColMax -= 1
            TileGenerate()
        End If
    End Sub

    Private Sub TilRab_Click(sender As Object, e As EventArgs) Handles TilRab.Click
        TilWin.RowMax += 1
        TileGenerate()
    End Sub

    Private Sub TilRat_Click(sender As Object, e As EventArgs) Handles TilRat.Click
        TilWin.RowMin -= 1
        TileGenerate()
    End Sub

    Private Sub TilRrb_Click(sender As Object, e As EventArgs) Handles TilRrb.Click
        If TilWin.RowMax - TilWin.RowMin > 0 Then
            TilWin.RowMax -= 1
            TileGenerate()
        End If
    End Sub

    Private Sub TilRrt_Click(sender As Object, e As EventArgs) Handles TilRrt.Click
        If TilWin.RowMax - TilWin.RowMin > 0 Then
            TilWin.RowMin += 1
            TileGenerate()
        End If
    End Sub

    ''' <summary>
    ''' Insertion is enabled before the image is generated, and TileGenerate disables it again if
    ''' generation fails.
    ''' </summary>
    Private Sub GenImg_Click(sender As Object, e As EventArgs) Handles GenImg.Click
        ImgIns.Enabled = True
        TileGenerate()
    End Sub

    Private Sub ZomLev_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ZomLev.SelectedIndexChanged
        ' Recomputes only after loading, with a valid window and a chosen zoom, so the grid and
        ' color changes that call this handler do nothing until then.
        If Not IsInit AndAlso Not SelChg AndAlso IsValid(WldExt) AndAlso IsValid(ZomLev.Text) Then
            TilWin = TileWindow(GeoExt, CInt(ZomLev.Text))
            WindowViewReset()
            TileDrawGrid()
        End If
    End Sub

    ''' <summary>
    ''' Draws the grid in the chosen color and width over the preview, with a line after every
    ''' 256-pixel row and column and a border inset by one pixel so it stays inside the bitmap.
    ''' </summary>
    Private Sub TileDrawGrid()
        Dim LinCol As Color = Color.FromName(GrdCol.Text)
        Using Grp As Graphics = Graphics.FromImage(VuePic.Image)
            Using Pen As New Pen(LinCol, ToInteger(GrdWgt.Text))
                For Idx As Integer = 1 To TilWin.RowCnt
                    Dim RowLoc As Integer = Idx * 256
                    Grp.DrawLine(Pen, 0, RowLoc, VuePic.Image.Width, RowLoc)
                Next
                For Idx As Integer = 1 To TilWin.ColCnt
                    Dim ColLoc As Integer = Idx * 256
                    Grp.DrawLine(Pen, ColLoc, 0, ColLoc, VuePic.Image.Height)
                Next
                Grp.DrawRectangle(Pen, 0, 0, VuePic.Image.Width - 1, VuePic.Image.Height - 1)
            End Using
        End Using
        VuePic.Refresh()
        ' The label shows the tile counts from TilWin, for example "CODE 2 Rows, 3 Columns, 6
        ' Tiles".
        TilLbl.Text = SrvCod.Text & " " & TilWin.RowCnt & " Rows, " & TilWin.ColCnt & " Columns, " & TilWin.TotCnt & " Tiles"
    End Sub

    ''' <summary>
    ''' Builds the composite by taking each tile from the local cache or downloading it, drawing it
    ''' into its 256-pixel cell, and saving the result to TmpFil.
    ''' </summary>
    Private Sub TileGenerate()
        If TilWin.TotCnt > 0 Then
            Try
                Dim ShrTag As String = SrvCod.Text
                Dim ActDsc As String = "DS> Generating " & ShrTag & "-" & ZomLev.Text & " Image, " & TilWin.RowCnt & " Rows, " & TilWin.ColCnt & " Cols, " & TilWin.TotCnt & " Tiles"
                EchoString(ActEdt, ActDsc, False)
                Dim CacCnt As Integer = 0
                Dim SrvUri As String = SrvUrl.Text
                ' The zoom is zero-padded to two digits in cache names, so zoom 9 becomes "09" and
                ' cached tiles sort and match one name per zoom.
                Dim ZomStr As String = Format(CSng(ZomLev.Text), "00")
                Dim GenDir As String = GenWebFol & "\"
                Dim OutImg As New Bitmap(TilWin.ColCnt * 256, TilWin.RowCnt * 256)
                Dim GenBmp As Bitmap
                Using Grp As Graphics = Graphics.FromImage(OutImg)
                    Grp.Clear(Color.Transparent)
                    Dim RowPos As Integer = 0
                    ProgressInit(ActEdt, "Assembling: ", TilWin.TotCnt)
                    ' Rows are the outer loop and columns the inner one, so RowPos moves down once
                    ' per row while ColPos runs left to right within it.
                    For Row As Long = TilWin.RowMin To TilWin.RowMax
                        Dim ColPos As Integer = 0
                        For Col As Integer = TilWin.ColMin To TilWin.ColMax
                            Dim TilFilePath As String = GenDir & ShrTag & "-" & ZomStr & "-" & Col & "-" & Row & "." & FilExt.Text.ToLower
                            If Not File.Exists(TilFilePath) Then
                                ' The URL template's [z], [x], [y], [ImgFmt] and [ApiKey]
                                ' placeholders are filled in, with the column as x and the row as
                                ' y.
                                WebDownload(SrvUri.Replace("[z]", ZomLev.Text).Replace("[x]", CStr(Col)).Replace("[y]", CStr(Row)).Replace("[ImgFmt]", FilExt.Text.ToLower).Replace("[ApiKey]", ApiKey.Text), TilFilePath, SecPro.Text, UsrNam.Text, PasWrd.Text)
                                ' Only downloaded tiles are recorded in CacLst, so the close
                                ' handler never deletes tiles cached in earlier sessions.
                                CacLst.Add(TilFilePath)
                                CacCnt += 1
                            End If
                            ' Each tile is disposed right after it is drawn, which releases the
                            ' file and the memory before the next tile is loaded.
                            GenBmp = DirectCast(Image.FromFile(TilFilePath), Bitmap)
                            Dim Plc As Point = New Point(ColPos, RowPos)
                            Dim Siz As Size = New Size(256, 256)
                            Dim Trg As Rectangle = New Rectangle(Plc, Siz)
                            Grp.DrawImage(GenBmp, Trg)
                            GenBmp.Dispose()
                            ProgressBump(ActEdt)
                            ColPos += 256
                        Next
                        RowPos += 256
                    Next
                    ProgressStop(ActEdt)
                End Using
                ' Reports the share of tiles reused from the cache; for 20 tiles with 5
                ' downloaded, (20 - 5) / 20 shows as 75%.
                EchoString(ActEdt, ActDsc & ", " & Format((TilWin.TotCnt - CacCnt) / TilWin.TotCnt, "0%") & " Cached.", True)
                ' The composite is saved before any grid lines are drawn, so the inserted image
                ' has no grid.
                TmpFil = Path.GetTempPath() & "tempfile." & FilExt.Text.ToLower
                OutImg.Save(TmpFil, FormatByExt(TmpFil))
                ' The preview is made from a copy of the saved file, read through a shared stream,
                ' so the picture box does not hold the temp file that is later copied and deleted.
                Using Fs As New FileStream(TmpFil, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using FsImg As Image = Image.FromStream(Fs)
                        VuePic.Image = New Bitmap(FsImg)
                    End Using
                    Fs.Close()
                End Using
                ' Grid lines are drawn on the preview copy only.
                TileDrawGrid()
            Catch ex As Exception
                ImgIns.Enabled = False
                MsgBox(ex.ToString)
            End Try
        End If
    End Sub

End Class
