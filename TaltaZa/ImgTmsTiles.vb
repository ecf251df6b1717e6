' Lets the user pick a drawing window and a zoom level, works out the grid of 256-pixel web map
' tiles that covers that window, downloads any tiles missing from a local cache, stitches them
' into one bitmap and inserts it into model space as a scaled, rotated raster image. Server
' settings are read from the registry on load and can be loaded from or saved to .tms files. They
' are written back to the registry on close only after an image has been inserted. The drawing
' window (WldExt) is converted to lat/long extents (GeoExt), and those extents plus the zoom level
' give the tile window (TilWin). The row and column buttons then edit TilWin directly and rebuild
' the stitched image. One temp file holds that image and is shared by the preview, the insert step
' and the close handler.
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports Teigha.Runtime

Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports DotNetSupp

Public Class ImgTmsTiles
    ''' <summary>
    ''' Coordinate system code of the active drawing, read once on load and used for every
    ''' conversion to and from lat/long.
    ''' </summary>
    Private DwgSys As String = ""
    ''' <summary>
    ''' Path of the last stitched image in the temp folder; empty until TileGenerate has run, and
    ''' deleted on insert or on close.
    ''' </summary>
    Private TmpFil As String = ""

    ''' <summary>
    ''' While True, ZomLev_SelectedIndexChanged does nothing, so clearing or refilling the zoom list
    ''' during load or a tab switch does not start a tile calculation.
    ''' </summary>
    Private IsInit As Boolean = True
    ''' <summary>
    ''' Set only after a successful insert, so closing the form without inserting leaves the stored
    ''' registry settings unchanged.
    ''' </summary>
    Private PrcPas As Boolean = False
    Private DatChg As Boolean = False
    Private SelChg As Boolean = False

    ''' <summary>
    ''' Lat/long extents of WldExt; the tile window is always computed from these, not from drawing
    ''' units.
    ''' </summary>
    Private GeoExt As Extents3d = Nothing
    ''' <summary>
    ''' Window in drawing units, taken from the current view on load or from the two picked corners.
    ''' </summary>
    Private WldExt As Extents3d = Nothing
    Private TilWin As Project.RowColWind = Nothing
    ''' <summary>
    ''' Holds only the tile files downloaded during this session, so an unchecked CacSto removes
    ''' those on close and leaves tiles cached earlier in place.
    ''' </summary>
    Private CacLst As New List(Of String)
    ''' <summary>
    ''' Brush for the placeholder message in the preview; SetIcons switches it to white for the dark
    ''' theme.
    ''' </summary>
    Private MsgCol As Brush = Brushes.Black

    Private ObjKey As String = "ImgTmsTil"

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'handle registry current settings
        If PrcPas Then
            ' Each key is paired with the same default in MainForm_Load, so a key that was never
            ' written falls back to that default.
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "CacSto", CacSto.Checked)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdCol", GrdCol.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdWgt", GrdWgt.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "MakWld", MakWld.Checked)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "SrvKey", SrvKey.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "SrvCod", SrvCod.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "SrvDes", SrvDes.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "SrvUrl", SrvUrl.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "SecPro", SecPro.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilExt", FilExt.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "ZomMin", ZomMin.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "ZomMax", ZomMax.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "RefUrl", RefUrl.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "LonMin", LonMin.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "LatMin", LatMin.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "LonMax", LonMax.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "LatMax", LatMax.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "UsrNam", UsrNam.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "PasWrd", PasWrd.Text)
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "ApiKey", ApiKey.Text)
        End If

        'handle caches settings
        If Not CacSto.Checked Then
            For Each CacFil As String In CacLst
                IO.File.Delete(CacFil)
            Next CacFil
        End If
        ' The temp image is always removed here, because the insert step copies it next to the
        ' drawing first.
        If IO.File.Exists(TmpFil) Then
            IO.File.Delete(TmpFil)
        End If
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' SetIcons runs only in the dark theme, so the button images and the message colour
        ' otherwise stay as designed.
        If DarkTheme(ActEdt) Then
            SetDark(Me, AppUseBlu)
            SetIcons()
        End If

        If Not System.Diagnostics.Debugger.IsAttached Then
            Me.Text = "TaltaZa " & Me.Text
        End If

        CacSto.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "CacSto", True)
        GrdCol.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GrdCol", "Red")
        GrdWgt.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GrdWgt", "2")
        MakWld.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "MakWld", True)
        SrvKey.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SrvKey", "ESRI World Imagery")
        SrvCod.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SrvCod", "EWI")
        SrvDes.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SrvDes", "ESRI ArcGIS World Imagery (Copyright Esri, DigitalGlobe, GeoEye, i-cubed, USDA FSA, USGS, AEX, Getmapping, Aerogrid, IGN, IGP, swisstopo, and the GIS User Community)")
        SrvUrl.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SrvUrl", "http://server.arcgisonline.com/arcgis/rest/services/World_Imagery/MapServer/tile/[z]/[y]/[x].jpg")
        SecPro.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SecPro", "TLS1.2")
        FilExt.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "FilExt", "JPG")
        ZomMin.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ZomMin", "10")
        ZomMax.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ZomMax", "19")
        RefUrl.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "RefUrl", "http://links.esri.com/agol_tou")
        LonMin.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LonMin", "-180.0")
        LatMin.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LatMin", "-90.0")
        LonMax.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LonMax", "180.0")
        LatMax.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LatMax", "90.0")
        UsrNam.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "UsrNam", "")
        PasWrd.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "PasWrd", "")
        ApiKey.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ApiKey", "")

        ' The drawing code and its project details are read inside a transaction, which is
        ' committed even though nothing is changed.
        Using Tx As Transaction = ActDbs.TransactionManager.StartTransaction
            DwgSys = Project.DwgCodeGet
            Dim PrjDat As Project.PrjDatRec = Project.SystemDetails(DwgSys)
            Me.Text = Me.Text & " - " & Project.DisplayDescription(PrjDat)
            Tx.Commit()
        End Using

        ' Starting from the current view means the form opens with a usable window before anything
        ' is picked.
        WldExt = CurrWindow(ActEdt).Extents
        GeoExt = Project.TransformExtents(DwgSys, "LL84", WldExt)

        ' ZomLev is still empty at this point, so this only refreshes GeoExt. WindowViewReset then
        ' shows the placeholder, and ZoomReset fills the zoom list while IsInit is still True.
        WindowCalcLatLong()
        WindowViewReset()
        ZoomReset()

        Me.KeyPreview = True
        IsInit = False
    End Sub

    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' The tile label stretches with the form. For example, a form 1000 pixels wide gives a
        ' label 400 pixels wide.
        TilLbl.Width = Me.Width - 600
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt, ObjKey)
    End Sub

    Private Sub StaNot_Click(sender As Object, e As EventArgs) Handles StaNot.Click
        ' The Tag holds the reference URL set by WindowViewReset; clicking the status text opens
        ' it only if WebLink accepts it.
        If (StaNot.Tag IsNot Nothing) AndAlso (StaNot.Tag.ToString.Length > 0) Then
            Dim WebTxt As String = WebLink(StaNot.Tag.ToString)
            If WebTxt.Length > 0 Then
                GenSystem.FileLaunch(WebTxt)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the normalized URL only for an absolute http or https URI. Anything else, such as a
    ''' relative path or a file URI, gives an empty string, and callers then launch nothing.
    ''' </summary>
    Private Shared Function WebLink(UrlTxt As String) As String
        Dim WebUri As System.Uri = Nothing
        If System.Uri.TryCreate(UrlTxt, System.UriKind.Absolute, WebUri) AndAlso
            (WebUri.Scheme = System.Uri.UriSchemeHttp OrElse WebUri.Scheme = System.Uri.UriSchemeHttps) Then
            Return WebUri.AbsoluteUri
        End If
        Return ""
    End Function

    Private Sub StaLbl_MouseEnter(sender As Object, e As EventArgs) Handles StaNot.MouseEnter
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub StaLbl_MouseLeave(sender As Object, e As EventArgs) Handles StaNot.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Coming back to the first tab throws away the current tile window, because the server or zoom
    ''' range may have changed on the other tab. The user must pick a zoom level again.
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

    Private Sub WinPik_Click(sender As Object, e As EventArgs) Handles WinPik.Click
        ' The form is hidden so the user can pick points in the drawing, and it is shown again
        ' whether or not the prompts succeed.
        FormHide(ActEdt, Me, False)
        Dim PtsPrp As New PromptPointOptions(vbCrLf & "DS> First Corner:")
        Dim PtsRes1 As PromptPointResult = ActEdt.GetPoint(PtsPrp)
        If PtsRes1.Status = PromptStatus.OK Then
            Dim CrnPrp As New PromptCornerOptions(vbCrLf & "DS> Other Corner:", PtsRes1.Value)
            Dim PtsRes2 As PromptPointResult = ActEdt.GetCorner(CrnPrp)
            If PtsRes2.Status = PromptStatus.OK Then
                ' A new extents object is built from the two corners, so they can be picked in any
                ' order.
                WldExt = New Extents3d
                WldExt.AddPoint(PtsRes1.Value)
                WldExt.AddPoint(PtsRes2.Value)
                ' If a zoom level is already selected, the tile window is recomputed at once for
                ' the new corners; otherwise only GeoExt changes.
                WindowCalcLatLong()
                WindowViewReset()
            End If
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub WindowCalcLatLong()
        GeoExt = Project.TransformExtents(DwgSys, "LL84", WldExt)
        ' GeoExt is always refreshed, but the echo and the tile window wait until a zoom level is
        ' chosen.
        If GenStrings.IsValid(ZomLev.Text) Then
            Dim LatLonMin As String = GeoExt.MinPoint.X.ToString("N4") & "," & GeoExt.MinPoint.Y.ToString("N4")
            Dim LatLonMax As String = GeoExt.MaxPoint.X.ToString("N4") & "," & GeoExt.MaxPoint.Y.ToString("N4")
            EchoString(ActEdt, "DS> Lat/Long Window (" & LatLonMin & ")-(" & LatLonMax & ")", True)
            TilWin = Project.TileWindow(GeoExt, ZomLev.Text)
            WindowViewReset()
        End If
    End Sub

    Private Sub WindowViewReset()
        ' A window with tiles gets a blank bitmap of 256 pixels per tile, for example 3 columns by
        ' 2 rows gives 768 by 512, plus the grid. Without tiles, a message the size of the panel
        ' is shown instead.
        If TilWin.TotCnt > 0 Then
            Try
                'create the preview image and draw the grid lines
                If VuePic.Image IsNot Nothing Then VuePic.Image.Dispose()
                VuePic.Image = New Bitmap(TilWin.ColCnt * 256, TilWin.RowCnt * 256)
                TileDrawGrid()
            Catch Exp As Exception
                MsgBox(Exp.ToString)
            End Try
        Else
            'clear the preview image of existing image and grid lines
            If VuePic.Image IsNot Nothing Then VuePic.Image.Dispose()
            VuePic.Image = New Bitmap(VuePan.Width, VuePan.Height)
            'set the form message     
            Dim TmpRec As New Rectangle(New Point(0, 0), New Size(VuePan.Width, VuePan.Height))
            Dim TmpTxt As String = "Confirm configuration and" & vbCrLf & "select desired zoom level !"
            Dim TmpFnt As New Font("Arial", 16)
            Using VueG As Graphics = Graphics.FromImage(VuePic.Image)
                Using TmpSiz As New StringFormat
                    TmpSiz.Alignment = StringAlignment.Center
                    TmpSiz.LineAlignment = StringAlignment.Center
                    ' Draw string to screen.
                    VueG.DrawString(TmpTxt, TmpFnt, MsgCol, TmpRec, TmpSiz)
                End Using
            End Using
            TmpFnt.Dispose()
            'set form message
            TilLbl.Text = SrvCod.Text & " 0 Rows, 0 Columns, 0 Tiles"
            VuePic.Refresh()
        End If
        'update display labels
        SrvLbl.Text = SrvKey.Text & ":"
        StaNot.Text = SrvDes.Text
        StaNot.Tag = RefUrl.Text
    End Sub

    Private Sub ZoomReset()
        ' Clearing the selection first raises the change event; IsInit or an empty ZomLev.Text
        ' keeps that from computing a tile window.
        ZomLev.SelectedIndex = -1
        ZomLev.Items.Clear()
        If GenStrings.IsValid(ZomMin.Text) AndAlso GenStrings.IsValid(ZomMax.Text) Then
            ' The bounds are converted from text implicitly and the range is inclusive: 10 to 19
            ' gives ten entries. If the minimum is larger than the maximum, the list stays empty.
            For SetZom As Integer = ZomMin.Text To ZomMax.Text
                ZomLev.Items.Add(SetZom)
            Next SetZom
        End If
    End Sub

    Private Sub TmsLod_Click(sender As Object, e As EventArgs) Handles TmsLod.Click
        Using ConFil As New OpenFileDialog
            ConFil.Filter = "TMS Configuration Files (*.tms)|*.tms"
            ConFil.Title = "Select Config File"
            ConFil.InitialDirectory = GenDatFol
            If ConFil.ShowDialog() = DialogResult.OK Then
                Dim SetDat As New Dictionary(Of String, String)
                ' The section name must match the one TmsSav_Click writes. Any key missing from
                ' the file makes Item throw, which stops the load part way through with the
                ' earlier fields already replaced.
                SetDat.ReadIniFile(ConFil.FileName, "TMS Config 9.0")
                SrvKey.Text = SetDat.Item("SrvKey")
                SrvCod.Text = SetDat.Item("SrvCod")
                SrvDes.Text = SetDat.Item("SrvDes")
                SrvUrl.Text = SetDat.Item("SrvUrl")
                SecPro.Text = SetDat.Item("SecPro")
                FilExt.Text = SetDat.Item("FilExt")
                ZomMin.Text = SetDat.Item("ZomMin")
                ZomMax.Text = SetDat.Item("ZomMax")
                RefUrl.Text = SetDat.Item("RefUrl")
                LonMin.Text = SetDat.Item("LonMin")
                LatMin.Text = SetDat.Item("LatMin")
                LonMax.Text = SetDat.Item("LonMax")
                LatMax.Text = SetDat.Item("LatMax")
                UsrNam.Text = SetDat.Item("UsrNam")
                PasWrd.Text = SetDat.Item("PasWrd")
                ApiKey.Text = SetDat.Item("ApiKey")
            End If
        End Using
    End Sub

    Private Sub TmsNew_Click(sender As Object, e As EventArgs) Handles TmsNew.Click
        SrvKey.Text = ""
        SrvCod.Text = ""
        SrvDes.Text = ""
        SrvUrl.Text = ""
        ' A new configuration starts from the default security setting rather than an empty one.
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
        If GenStrings.IsValid(RefUrl.Text) Then
            Dim WebTxt As String = WebLink(RefUrl.Text)
            If WebTxt.Length > 0 Then
                GenSystem.FileLaunch(WebTxt)
            End If
        End If
    End Sub

    Private Sub TmsSav_Click(sender As Object, e As EventArgs) Handles TmsSav.Click
        Using ConFil As New SaveFileDialog
            ConFil.Filter = "TMS Configuration Files (*.tms)|*.tms"
            ConFil.Title = "Select Config File"
            ConFil.InitialDirectory = GenDatFol
            ' All sixteen keys are always written, so a file saved here has every key TmsLod_Click
            ' reads.
            If ConFil.ShowDialog() = DialogResult.OK Then
                Dim SetDat As New Dictionary(Of String, String)
                SetDat.Add("SrvKey", SrvKey.Text)
                SetDat.Add("SrvCod", SrvCod.Text)
                SetDat.Add("SrvDes", SrvDes.Text)
                SetDat.Add("SrvUrl", SrvUrl.Text)
                SetDat.Add("SecPro", SecPro.Text)
                SetDat.Add("FilExt", FilExt.Text)
                SetDat.Add("ZomMin", ZomMin.Text)
                SetDat.Add("ZomMax", ZomMax.Text)
                SetDat.Add("RefUrl", RefUrl.Text)
                SetDat.Add("LonMin", LonMin.Text)
                SetDat.Add("LatMin", LatMin.Text)
                SetDat.Add("LonMax", LonMax.Text)
                SetDat.Add("LatMax", LatMax.Text)
                SetDat.Add("UsrNam", UsrNam.Text)
                SetDat.Add("PasWrd", PasWrd.Text)
                SetDat.Add("ApiKey", ApiKey.Text)
                SetDat.WriteIniFile(ConFil.FileName, "TMS Config 9.0")
            End If
        End Using
    End Sub

    Private Sub TmsWeb_Click(sender As Object, e As EventArgs) Handles TmsWeb.Click
        GenSystem.FileLaunch("http://www.alremex.com/tmslist.htm")
    End Sub

    Private Sub SetIcons()
        ' The light-coloured image variants replace the designer images so the buttons stay
        ' visible on a dark background.
        TilRat.Image = ImgLst.Images.Item("RowAddTop-LT")
        TilRab.Image = ImgLst.Images.Item("RowAddBot-LT")
        TilRrt.Image = ImgLst.Images.Item("RowDelTop-LT")
        TilRrb.Image = ImgLst.Images.Item("RowDelBot-LT")

        TilCal.Image = ImgLst.Images.Item("ColAddLft-LT")
        TilCar.Image = ImgLst.Images.Item("ColAddRgt-LT")
        TilCrl.Image = ImgLst.Images.Item("ColDelLft-LT")
        TilCrr.Image = ImgLst.Images.Item("ColDelRgt-LT")

        MsgCol = Brushes.White
    End Sub

    ''' <summary>
    ''' Adding a row or column widens TilWin by one tile and re-stitches at once, which may download
    ''' the new tiles.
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
        ' The difference must be at least 1, meaning two or more columns, so a removal always
        ' leaves at least one column.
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
        ' Same rule for rows: at least one row always remains.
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

    Private Sub GenImg_Click(sender As Object, e As EventArgs) Handles GenImg.Click
        TileGenerate()
        ' Insert is enabled only when a tile window exists and a stitched temp image was actually
        ' saved.
        ImgIns.Enabled = (TilWin.TotCnt > 0) AndAlso IO.File.Exists(TmpFil)
    End Sub

    Private Sub ZomLev_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ZomLev.SelectedIndexChanged
        ' The handler is also called with no sender from the grid settings. It rebuilds the tile
        ' window from GeoExt, which replaces any stitched preview with a blank bitmap and the
        ' grid.
        If (Not IsInit) AndAlso (Not SelChg) AndAlso WldExt.IsValid AndAlso GenStrings.IsValid(ZomLev.Text) Then
            TilWin = Project.TileWindow(GeoExt, ZomLev.Text)
            WindowViewReset()
            TileDrawGrid()
        End If
    End Sub

    Private Sub TileDrawGrid()
        ' The colour is looked up by its known colour name, and the pen width is the grid weight
        ' text as an integer.
        Dim GrdCor As System.Drawing.Color = System.Drawing.Color.FromName(GrdCol.Text)
        Using GrdGrp As Graphics = Graphics.FromImage(VuePic.Image)
            Using GrdPen As New Pen(GrdCor, GenStrings.ToInteger(GrdWgt.Text))
                Dim RowPos, RowMin As Integer
                ' Lines are drawn at every multiple of 256 from the first tile boundary. The last
                ' one falls on the bitmap edge, so the border rectangle is drawn one pixel in to
                ' stay visible.
                For RowPos = 1 To TilWin.RowCnt
                    RowMin = RowPos * 256
                    GrdGrp.DrawLine(GrdPen, 0, RowMin, VuePic.Image.Width, RowMin)
                Next RowPos
                Dim ColPos, ColMin As Integer
                For ColPos = 1 To TilWin.ColCnt
                    ColMin = ColPos * 256
                    GrdGrp.DrawLine(GrdPen, ColMin, 0, ColMin, VuePic.Image.Height)
                Next ColPos
                GrdGrp.DrawRectangle(GrdPen, 0, 0, VuePic.Image.Width - 1, VuePic.Image.Height - 1)
            End Using
        End Using
        VuePic.Refresh()
        TilLbl.Text = SrvCod.Text & " " & TilWin.RowCnt & " Rows, " & TilWin.ColCnt & " Columns, " & TilWin.TotCnt & " Tiles"
    End Sub

    Private Sub TileGenerate()
        If TilWin.TotCnt > 0 Then
            Try
                Dim SrvTxt As String = SrvCod.Text
                Dim MssTxt As String = "DS> Generating " & SrvTxt & "-" & ZomLev.Text & " Image, " & TilWin.RowCnt & " Rows, " & TilWin.ColCnt & " Cols, " & TilWin.TotCnt & " Tiles"
                EchoString(ActEdt, MssTxt, False)

                ' Counts only tiles fetched from the server, so the cached share can be reported
                ' after the loop.
                Dim CntDwn As Integer = 0 'countdown based on number of files to download
                Dim SrvUrl = Me.SrvUrl.Text 'template url
                ' The zoom is padded to two digits for cache names only, so zoom 9 gives "09". The
                ' URL still receives the unpadded text.
                Dim ZomTxt As String = Format(CSng(ZomLev.Text), "00")
                Dim WebFol As String = MapDefault.GenWebFol & IO.Path.DirectorySeparatorChar 'cache folder

                'setup the image to draw the individual tiles on
                Dim BmpOut As New Bitmap(TilWin.ColCnt * 256, TilWin.RowCnt * 256)
                Using BmpGrp As Graphics = Graphics.FromImage(BmpOut)
                    'setup the new image
                    BmpGrp.Clear(System.Drawing.Color.Transparent)
                    Dim RowPos As Integer = 0
                    ProgressInit(ActEdt, "Assembling: ", TilWin.TotCnt)
                    ' Rows form the outer loop and columns the inner one. RowPos and ColPos
                    ' advance by 256 pixels, so the tile at the first row and column lands at 0,0
                    ' and the next column at 256,0.
                    For RowCur As Long = TilWin.RowMin To TilWin.RowMax
                        Dim ColPos As Integer = 0
                        For ColCur As Integer = TilWin.ColMin To TilWin.ColMax
                            'get the proper file from the image server
                            Dim CacFil As String = WebFol & SrvTxt & "-" & ZomTxt & "-" & ColCur & "-" & RowCur & "."
                            CacFil &= FilExt.Text.ToLower
                            If Not IO.File.Exists(CacFil) Then
                                Dim WebUrl As String = SrvUrl
                                WebUrl = WebUrl.Replace("[z]", ZomLev.Text)
                                ' [x] is filled with the column number and [y] with the row
                                ' number; placeholders that are not in the template are left as
                                ' they are.
                                WebUrl = WebUrl.Replace("[x]", ColCur)
                                WebUrl = WebUrl.Replace("[y]", RowCur)
                                WebUrl = WebUrl.Replace("[ImgFmt]", FilExt.Text.ToLower)
                                WebUrl = WebUrl.Replace("[ApiKey]", ApiKey.Text)

                                'download and store the file in the cache folder
                                GenSystem.WebDownload(WebUrl, CacFil, SecPro.Text, UsrNam.Text, PasWrd.Text)
                                CacLst.Add(CacFil)
                                CntDwn += 1
                            End If

                            'pull in the cached image file
                            Using TmpImg As Bitmap = Bitmap.FromFile(CacFil)
                                Dim DesPnt As New Point(ColPos, RowPos)
                                Dim DesSiz As New Size(256, 256)
                                Dim DesRec As New Rectangle(DesPnt, DesSiz)
                                BmpGrp.DrawImage(TmpImg, DesRec)
                            End Using

                            ProgressBump(ActEdt)
                            ColPos += 256
                        Next ColCur
                        RowPos += 256
                    Next RowCur
                    ProgressStop(ActEdt)
                End Using

                'echo already cache'd
                EchoString(ActEdt, MssTxt & ", " & Format((TilWin.TotCnt - CntDwn) / TilWin.TotCnt, "0%") & " Cached.", True)

                'save to temp file for viewing
                TmpFil = IO.Path.GetTempPath & "tempfile." & FilExt.Text.ToLower
                BmpOut.Save(TmpFil, GenImage.FormatByExt(TmpFil))
                BmpOut.Dispose()
                ' The file is opened for shared reading and its image is copied into a new Bitmap.
                ' The preview then does not depend on the stream after it is closed, and the temp
                ' file stays free to be copied or deleted.
                Using TmpStm As New IO.FileStream(TmpFil, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                    Using VueImg As Image = Image.FromStream(TmpStm)
                        If VuePic.Image IsNot Nothing Then VuePic.Image.Dispose()
                        VuePic.Image = New Bitmap(VueImg)
                    End Using
                    TmpStm.Close()
                End Using

                ' The grid is drawn over the stitched image in the preview only; the saved temp
                ' file has no grid lines.
                TileDrawGrid()
            Catch Ex As Exception
                MsgBox(Ex.ToString)
            End Try
        End If
    End Sub

    Private Sub CacDel_Click(sender As Object, e As EventArgs) Handles CacDel.Click
        Dim MsgRes As MsgBoxResult = MsgBox("Purge ALL Cached Images?", MsgBoxStyle.OkCancel, "TMS Purge")
        If MsgRes = MsgBoxResult.Ok Then
            ' Only .jpg files directly in the cache folder are deleted; cache files with other
            ' extensions and files in subfolders stay.
            Dim TmpArr() As String = IO.Directory.GetFiles(MapDefault.GenWebFol, "*.jpg", IO.SearchOption.TopDirectoryOnly)
            ProgressInit(ActEdt, "Purging:", TmpArr.Length)
            For Each TmpStr As String In TmpArr
                IO.File.Delete(TmpStr)
                ProgressBump(ActEdt)
            Next TmpStr
            ProgressStop(ActEdt)
        End If
    End Sub

    Private Sub GrdCol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GrdCol.SelectedIndexChanged
        ' A new grid colour or weight is applied by rerunning the zoom handler, which redraws the
        ' grid on a blank tile preview.
        ZomLev_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub GrdWgt_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GrdWgt.SelectedIndexChanged
        ZomLev_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub ImgIns_Click(sender As Object, e As EventArgs) Handles ImgIns.Click
        'build the required image file for insertion
        Dim ImgFol As String = IO.Path.GetDirectoryName(ActDbs.Filename) & "\"
        Dim ImgTxt As String = SrvCod.Text
        Dim ImgNam As String = ImgTxt & " " & ZomLev.Text & " " & TilWin.RowMin & "-" & TilWin.ColMin & " " & TilWin.RowMax & "-" & TilWin.ColMax
        Dim ImgFil As String = ImgFol & ImgNam & IO.Path.GetExtension(TmpFil).ToLower

        'delete any image with the selected window name
        Using DbsTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' An image definition with the same name is purged in its own committed transaction
            ' before the new one is loaded.
            If ActDbs.HasImage(ImgNam) Then ExtRasterDef.PurgeByName(ImgNam)
            DbsTrn.Commit()
        End Using

        'add the new image to the database
        Using TmpTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            'open the modelspace
            Dim ModSpc As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)

            'redefine the zoomlevel geoext dimension to a workext dimension
            Dim WebExt As List(Of Point3d) = Project.TileExtents(TilWin, ZomLev.Text)
            ' The corners of the tile grid, not of the picked window, are converted from lat/long
            ' back to drawing coordinates, so the image covers exactly the tiles that were
            ' stitched.
            Dim WrkExt As List(Of Point3d) = Project.FromLatLon(WebExt, -1)

            'calculate the image pts
            Dim TmpBeg As Double = (ExtMath.Azimuth(WrkExt(0), WrkExt(3)) + ExtMath.Azimuth(WrkExt(1), WrkExt(2))) / 2
            Dim TmpHgt As Double = (ExtMath.Distance(WrkExt(0), WrkExt(1), False) + ExtMath.Distance(WrkExt(2), WrkExt(3), False)) / 2
            Dim TmpWid As Double = (ExtMath.Distance(WrkExt(0), WrkExt(3), False) + ExtMath.Distance(WrkExt(1), WrkExt(2), False)) / 2

            'attach the new image file to the new image
            IO.File.Copy(TmpFil, ImgFil, True)

            'add the new image to database
            Dim ImgDef As RasterImageDef = ActDbs.ImageLoad(ImgFil, "")

            'create the new image
            Dim ImgObj As RasterImage = ModSpc.AddImage(ImgDef, WrkExt(0), TmpHgt, TmpWid)
            ' The averaged azimuth is turned into the image rotation as 90 minus the azimuth, so
            ' an azimuth of 90 degrees gives rotation 0.
            ImgObj.Rotation = GenMath.Deg2Rad(90 - TmpBeg)

            'check for MakWld checked value and update worldfile
            If MakWld.Checked Then
                Dim ParLst1 As Tuple(Of String, List(Of Double)) = WorldFileParms(ImgObj.ObjectId)
                Dim WldFil As String = WorldFileName(ParLst1.Item1)
                Dim ParLst2 As List(Of Double) = ParLst1.Item2
                WorldFileWrite(WldFil, ParLst2)
            End If

            'move the new image to the bottom of the modelspace
            ModSpc.MoveToBottom(ImgObj.ObjectId)
            TmpTrn.Commit()
        End Using

        'close form
        EchoString(ActEdt, "The imported image(s) should be used for general reference", True)
        EchoString(ActEdt, "only.  Use extreme caution when tracing geometry onto images", True)
        EchoString(ActEdt, "especially if the image represents a large scale area!", True)
        ' Deleting the temp file here means the close handler finds nothing left to remove.
        IO.File.Delete(TmpFil)
        ' Setting this before Close makes the close handler store the current settings in the
        ' registry.
        PrcPas = True
        Close()
    End Sub

End Class
