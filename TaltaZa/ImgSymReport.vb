' Lists drawing entities (block inserts or points) that carry PE_URL extended data and exactly one
' hyperlink, reads the image file each hyperlink names, and shows a configurable HTML table of
' those images in an embedded web browser. Load restores the settings and fills NamDic and the
' checked list SymLst with the same keys, then ReportBuild gathers each entity's position and file
' details into ImgDic. ReportShow then writes HTML for the checked names to a .htm file beside the
' drawing and opens it in WebWin. IsInit blocks rendering until Load has finished, and ReportBuild
' must run before ReportShow because ReportShow reads every checked name from ImgDic. Column and
' format controls only re-render; only PrcGen gathers the data again.
Imports System.IO
Imports System.Text
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

Public Class ImgSymReport
    ''' <summary>
    ''' Coordinate system code of the drawing, fetched once in Load and only when the selection
    ''' found something. ReportBuild computes latitude and longitude only when GenStrings.IsValid
    ''' accepts it.
    ''' </summary>
    Private DwgSys As String = ""
    ''' <summary>
    ''' Path of the drawing with its extension changed to .htm, for example C:\Jobs\Site.dwg becomes
    ''' C:\Jobs\Site.htm. ReportShow overwrites it on each render, and the browser and the launch
    ''' button read it.
    ''' </summary>
    Private TmpHtm As String = ""
    ''' <summary>
    ''' Stays True while Load sets controls from the registry, which fires their change handlers.
    ''' Each handler and ReportShow check it, so nothing renders before ImgDic is built.
    ''' </summary>
    Private IsInit As Boolean = True
    ''' <summary>
    ''' Maps each hyperlink display string to its entity. It is filled only in Load, and its keys
    ''' are also the SymLst item texts, so lookups by SymLst.Text or CheckedItems depend on the two
    ''' matching.
    ''' </summary>
    Private NamDic As New Dictionary(Of String, ObjectId)
    ''' <summary>
    ''' Image details keyed like NamDic. ReportBuild clears and refills it; ReportShow only reads
    ''' it.
    ''' </summary>
    Private ImgDic As New Dictionary(Of String, ImgInf)
    ''' <summary>
    ''' Registry subkey for this form's settings, also passed as the help topic.
    ''' </summary>
    Private ObjKey As String = "ImgSymRep"

    ''' <summary>
    ''' Hides the form, zooms the view to the chosen symbol, waits for Enter on the command line,
    ''' then shows the form again. It does nothing unless exactly one list item is selected.
    ''' </summary>
    Private Sub DwgSho_Click(sender As Object, e As EventArgs) Handles DwgSho.Click
        Dim OptDwg As ObjectId
        If SymLst.SelectedItems.Count = 1 Then
            'Get the ObjectId of this item:
            SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
            ' The transaction lets GetObject open the entity. Nothing is changed, so the commit
            ' only closes it.
            Using acTr As Transaction = SupExtDatabase.ActDbs().TransactionManager.StartTransaction()
                ' SymLst.Text is the selected item's text, which was added together with its
                ' NamDic key.
                OptDwg = NamDic.Item(SymLst.Text)
                ' An INSERT or a POINT (the filter takes both), so its Position is read late bound.
                Dim NamBlk As Object = OptDwg.GetObject(OpenMode.ForRead)
                'Zoom to the first item of this block reference:
                SupExtEditor.ZoomCenter(SupExtEditor.ActEdt, NamBlk.Position, 0)
                'Wait for an Enter before continuing:
                Dim PSO As New PromptStringOptions(vbCrLf & "DS> Symbol [" & SymLst.Text & "] Zoomed, Press ENTER:")
                ' GetString blocks until the user answers, which keeps the zoomed view on screen
                ' while the form is hidden.
                Dim PSR As PromptResult = SupExtEditor.ActEdt.GetString(PSO)
                'Commit any changes:
                acTr.Commit()
            End Using
            ' Runs after the Using block, so the form comes back only once the transaction is
            ' closed.
            SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
        End If
    End Sub

    ''' <summary>
    ''' Stores the splitter width, preview width, preview mode and column toggles. Each key name
    ''' must match the one MainForm_Load reads. Font, size, padding, decimals, commas and border are
    ''' stored through the GenBrowser setters instead.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'Save the form settings to the registry:
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "VerSpl", VerSpl.Panel1.Width)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PrvWid", PrvWid.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PrvBas", PrvBas.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PrvLnk", PrvLnk.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PrvTog", PrvTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "NamTog", NamTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CrdTog", CrdTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ElvTog", ElvTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DirTog", DirTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GeoTog", GeoTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SizTog", SizTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DatTog", DatTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TimTog", TimTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PixTog", PixTog.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "BitTog", BitTog.Checked)
    End Sub
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Check if this form needs to be themed dark or light:
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then
            ' In the dark theme the browser is also sent to a blank page before any report is
            ' loaded.
            GenForms.SetDark(Me, AppSupport.AppUseBlu)
            WebWin.Navigate("about:blank")
        End If
        'Check if debugging is occuring:
        If Not System.Diagnostics.Debugger.IsAttached Then
            ' The title gets its prefix only when no debugger is attached.
            Me.Text = "TaltaZa " & Me.Text
        End If
        '----------------------------------------------------------------------------------------
        'Load the system fonts:
        '----------------------------------------------------------------------------------------
        For Each OneFnt As FontFamily In FontFamily.Families
            ' Every installed font family name becomes a choice for the report font.
            HtmFnt.Items.Add(OneFnt.Name)
        Next
        '----------------------------------------------------------------------------------------
        'Get the settings from the registry:
        '----------------------------------------------------------------------------------------
        VerSpl.SplitterDistance = GenRegistry.RegGetValue("TaltaZa", ObjKey, "VerSpl", VerSpl.Panel1.Width)
        ' Defaults used when no saved value exists: preview width 180, previews on and embedded,
        ' name, coordinate, elevation, direction and geo columns on, the rest off. Setting Checked
        ' fires AllTogglesEvent, which does nothing while IsInit is True.
        PrvWid.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "PrvWid", "180")
        PrvTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "PrvTog", True)
        PrvBas.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "PrvBas", True)
        PrvLnk.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "PrvLnk", False)
        NamTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "NamTog", True)
        CrdTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "CrdTog", True)
        ElvTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ElvTog", True)
        DirTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "DirTog", True)
        GeoTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "GeoTog", True)
        SizTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SizTog", False)
        DatTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "DatTog", False)
        TimTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "TimTog", False)
        PixTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "PixTog", False)
        BitTog.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "BitTog", False)
        '----------------------------------------------------------------------------------------
        'Load in the dictionary with pictures:
        '----------------------------------------------------------------------------------------
        Dim SymTyp As New List(Of TypedValue)
        ' DXF group 0 filters on entity type, and the comma list matches either type.
        SymTyp.Add(New TypedValue(0, "INSERT,POINT"))       'Only display images/points
        ' DXF group 1001 keeps only entities with extended data registered under this application
        ' name.
        SymTyp.Add(New TypedValue(1001, "PE_URL"))          'Only display graphics with hyperlinks.
        Dim SymFilter As New SelectionFilter(SymTyp.ToArray)
        ' SelectAll searches the whole drawing without prompting. If nothing matches, the status
        ' is not OK, both dictionaries stay empty and DwgSys stays empty, so the report has only
        ' its header.
        Dim SymSelect As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(SymFilter)
        If SymSelect.Status = PromptStatus.OK Then
            Using CurTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim CurMsp As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite) 'Model Space Drawing
                ' Copied into a list so the loop does not walk the selection set itself.
                Dim SymSet As New List(Of ObjectId)(SymSelect.Value.GetObjectIds())
                For Each SymOid As ObjectId In SymSet
                    Dim PicEnt As Entity = SymOid.GetObject(OpenMode.ForRead)
                    ' Entities with no hyperlink or with several hyperlinks are skipped without a
                    ' message.
                    If PicEnt.Hyperlinks.Count = 1 Then
                        Dim HypLnk As HyperLink = PicEnt.Hyperlinks(0)
                        ' The first entity with a given display string wins. Later ones are
                        ' reported by their hyperlink Name (the file), not by the duplicated
                        ' display string.
                        If Not NamDic.ContainsKey(HypLnk.DisplayString) Then
                            ' Items are added checked, so every symbol appears in the first
                            ' report.
                            SymLst.Items.Add(HypLnk.DisplayString, True)
                            NamDic.Add(HypLnk.DisplayString, SymOid)
                        Else
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Link Name [" & HypLnk.Name & "] Already In Dictionary", True)
                        End If
                    End If
                Next
                '------------------------------------------------------------------------------------
                'If we are in projection coordinate system, load the system coordinates
                'once (used below in loop):
                '------------------------------------------------------------------------------------
                DwgSys = Project.DwgCodeGet()
                ' The commit only ends the transaction; no entity is changed in the loop.
                CurTrn.Commit()
            End Using
        End If
        '----------------------------------------------------------------------------------------
        'Get the web browser settings and current form title:
        '----------------------------------------------------------------------------------------
        HtmBdr.Checked = GenBrowser.ReportBorder(WebWin)
        ' The GenBrowser report settings fill the controls. Their change handlers fire here but
        ' skip the setters because IsInit is still True, so the values are not written back.
        HtmFnt.Text = GenBrowser.ReportFont(WebWin)
        ' The list index is the stored size minus one, so size 1 is item 0. Padding and decimals
        ' use their stored values as indexes directly.
        HtmSiz.SelectedIndex = GenBrowser.ReportSize(WebWin) - 1
        HtmPad.SelectedIndex = GenBrowser.ReportPadding(WebWin)
        NumDec.SelectedIndex = GenBrowser.ReportDecimals(WebWin)
        UseCom.Checked = GenBrowser.ReportCommas(WebWin)
        'Set the temp html file (used for Print Tool Bar option):
        TmpHtm = System.IO.Path.ChangeExtension(SupExtEditor.DwgFull(SupExtEditor.ActEdt), ".htm")
        Me.Text = Me.Text & " [" & TmpHtm & "]"
        'Load box and table with imagery tags in html format:
        IsInit = False
        ReportBuild()
        'Load the web browser with the report:
        ReportShow()
    End Sub
    ''' <summary>
    ''' The only way after Load to gather the data again, for example after image files, entity
    ''' positions or the preview width change. Column toggles alone only call ReportShow.
    ''' </summary>
    Private Sub PrcGen_Click(sender As Object, e As EventArgs) Handles PrcGen.Click
        'Load box and table with imagery tags in html format:
        ReportBuild()
        'Load the web browser with the report:
        ReportShow()
    End Sub

    ''' <summary>
    ''' Opens each NamDic entity, reads its single hyperlink, resolves the image file and records
    ''' the position, azimuth, latitude and longitude, file size, date, time, pixel size, bit depth
    ''' and an optional thumbnail into ImgDic. Thumbnails are made only when PrvTog is checked at
    ''' build time and at the width PrvWid holds then.
    ''' </summary>
    Private Sub ReportBuild()
        'Initialize the image information dictionary:
        ImgDic.Clear()
        'Initialize the working image variable:
        Dim CurImg As Integer = 1
        ' CInt throws on a preview width that is not numeric.
        Dim ImgPrv As Integer = CInt(PrvWid.Text)
        ' The full drawing path is the base against which each hyperlink name is resolved below.
        Dim CurPat As String = SupExtEditor.DwgFull(SupExtEditor.ActEdt)
        '------------------------------------------------------------------------------------
        'Initialize the progress bar with the text and count:
        '------------------------------------------------------------------------------------
        SupExtEditor.ProgressInit(SupExtEditor.ActEdt, "Generating: ", NamDic.Count)
        Using PicTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each SymPar As KeyValuePair(Of String, ObjectId) In NamDic
                Dim ImgLoc As New Point3d
                Dim PicId As ObjectId = SymPar.Value
                ' An INSERT or a POINT (the filter takes both), so its members are read late bound.
                Dim PicBlk As Object = PicId.GetObject(OpenMode.ForRead)
                ' An entity whose hyperlink count changed since Load gets no ImgDic entry.
                If PicBlk.Hyperlinks.Count = 1 Then
                    Dim CurSym As New ImgInf
                    Dim HypDat As HyperLink = PicBlk.Hyperlinks(0)
                    Dim PicFil As String = HypDat.Name
                    '------------------------------------------------------------------
                    'See if we need to build a data/base64 string to include a preview:
                    '------------------------------------------------------------------
                    Dim RelFil As String = GenSystem.GetRelativeRev(CurPat, PicFil)
                    ' Bitmap.FromFile throws if the file is missing or is not a readable image,
                    ' which stops the whole build.
                    Dim BmpPic As Bitmap = Bitmap.FromFile(RelFil)
                    If PrvTog.Checked Then
                        ' Keeps the aspect ratio. With a width of 180 and a 4000 by 3000 image,
                        ' the height is 180 * 3000 / 4000 = 135. The Double result is rounded when
                        ' stored in the Integer.
                        Dim ImgHgt As Integer = ((ImgPrv * BmpPic.Height) / BmpPic.Width)
                        Dim BmpPrv As Bitmap = BmpPic.GetThumbnailImage(ImgPrv, ImgHgt, Nothing, IntPtr.Zero)
                        ' ReportShow puts this data URI straight into an img src, so the preview
                        ' travels inside the HTML file.
                        CurSym.PrvStr = "data:image/png;base64," & GenImage.ToBase64(BmpPrv, "BMP")
                        BmpPrv.Dispose()
                    End If
                    '------------------------------------------------------------------
                    CurSym.FilRel = HypDat.Name
                    ' The display string key becomes the shown name and the ImgDic key.
                    CurSym.ShoNam = SymPar.Key
                    ' Drawing Y is stored as northing and X as easting.
                    CurSym.NorVal = PicBlk.Position.Y
                    CurSym.EasVal = PicBlk.Position.X
                    CurSym.ElvVal = PicBlk.Position.Z
                    ' The block rotation is passed through Math2Azimuth for the Direction column; a point has none.
                    CurSym.AziVal = GenMath.Math2Azimuth(If(TypeOf PicBlk Is BlockReference, PicBlk.Rotation, 0))
                    '------------------------------------------------------------------------------------
                    'If we are in projection coordinate system, load the current point lat/long:
                    '------------------------------------------------------------------------------------
                    If GenStrings.IsValid(DwgSys) Then
                        ' The returned point carries latitude in Y and longitude in X. Without a
                        ' valid system code both stay 0.
                        ImgLoc = Project.ToLatLon(PicBlk.Position, False)
                        CurSym.LatVal = ImgLoc.Y
                        CurSym.LonVal = ImgLoc.X
                    End If
                    '----------------------------------------------------------------------
                    'Save the image information:
                    '----------------------------------------------------------------------
                    CurSym.FilSiz = Format((FileLen(RelFil) / 1024), "###,###,###") & "KB"
                    Dim CurDat As Date = File.GetLastWriteTime(RelFil)
                    ' Both patterns follow the current culture: "/" is the culture's date
                    ' separator and "tt" its AM/PM designator.
                    CurSym.FilDat = CurDat.ToString("M/dd/yyyy")
                    CurSym.FilTim = CurDat.ToString("h:mm tt")
                    CurSym.ImgHgt = BmpPic.Height
                    CurSym.ImgWid = BmpPic.Width
                    ' The PixelFormat enum name is tested as text, for example Format24bppRgb
                    ' contains "24bpp" and gives "24bit".
                    Dim BpiStr As String = BmpPic.PixelFormat.ToString
                    ' The "Format" prefix keeps the short tests from matching longer names:
                    ' Format16bppRgb565 does not contain "Format1bpp", and Format48bppRgb does not
                    ' contain "Format4bpp". If nothing matches, the label is "?bit".
                    If BpiStr.Contains("Format1bpp") Then
                        ' BitDep starts as Nothing, so the concatenation leaves just the label.
                        CurSym.BitDep += "1bit"
                    ElseIf BpiStr.Contains("Format4bpp") Then
                        CurSym.BitDep += "4bit"
                    ElseIf BpiStr.Contains("Format8bpp") Then
                        CurSym.BitDep += "8bit"
                    ElseIf BpiStr.Contains("16bpp") Then
                        CurSym.BitDep += "16bit"
                    ElseIf BpiStr.Contains("24bpp") Then
                        CurSym.BitDep += "24bit"
                    ElseIf BpiStr.Contains("32bpp") Then
                        CurSym.BitDep += "32bit"
                    ElseIf BpiStr.Contains("48bpp") Then
                        CurSym.BitDep += "48bit"
                    ElseIf BpiStr.Contains("64bpp") Then
                        CurSym.BitDep += "64bit"
                    Else
                        CurSym.BitDep += "?bit"
                    End If
                    ' Disposed only after the height, width and pixel format have been read.
                    BmpPic.Dispose()
                    CurSym.DesStr = HypDat.Description
                    ' Keys cannot collide because they come from NamDic. The structure is copied
                    ' into the dictionary, so CurSym is not shared between entries.
                    ImgDic.Add(SymPar.Key, CurSym)
                    '----------------------------------------------------------------------
                    'Increase the progress bar:
                    '----------------------------------------------------------------------
                    SupExtEditor.ProgressBump(SupExtEditor.ActEdt)
                    CurImg += 1
                End If
            Next
            '--------------------------------------------------------------------------------
            'Done with transaction:
            '--------------------------------------------------------------------------------
            PicTrn.Commit()
        End Using
        ' Stopped after the transaction closes, once all entities have been processed.
        SupExtEditor.ProgressStop(SupExtEditor.ActEdt)
    End Sub

    Private Sub ReportShow()
        ' Blocks every render until Load has built ImgDic.
        If IsInit Then Exit Sub
        Dim ImgPrv As Integer = CInt(PrvWid.Text)
        ' The coordinate format comes from the chosen number of decimals and the comma setting.
        ' CInt throws if the decimals text is not numeric.
        Dim CooFmt As String = GenFormat.FormatStr(CInt(NumDec.Text), UseCom.Checked)
        '------------------------------------------------------------------------------------
        'Build the html report:
        '------------------------------------------------------------------------------------
        Dim RepFnt As String = "<font face='" & HtmFnt.Text & "' size='" & HtmSiz.Text.Substring(0, 1) & "'>"
        Dim FntEnd As String = "</font>"
        ' Reusable cell fragments: header cells, right-aligned S1Str for numbers, left-aligned
        ' S2Str for text, and SENStr closing the font and the cell. The font tag uses the first
        ' character of the size choice as the HTML font size.
        Dim Hd1Str As String = "<th>" & RepFnt & "&nbsp;"
        Dim Hd2Str As String = "&nbsp;" & FntEnd & "</th>"
        Dim Im1Str As String = "<td align='center'>&nbsp;<img border='0' src='"
        Dim Im2Str As String = "'>&nbsp;</td>"
        Dim S1Str As String = "<td align='right' valign='top'>" & RepFnt & "&nbsp;"
        Dim S2Str As String = "<td valign='top'>" & RepFnt & "&nbsp;"
        Dim SENStr As String = "&nbsp;" & FntEnd & "</td>"
        '------------------------------------------------------------------------------------
        'Building the html string:
        '------------------------------------------------------------------------------------
        Dim RepSte As New System.Text.StringBuilder(100000)
        ' The body is built in one StringBuilder with a large starting capacity to cut down on
        ' reallocation for long tables.
        RepSte.Append("<html><body>")
        RepSte.Append("<title>Symbol Image Report</title>")
        RepSte.Append("<style type='text/css'>")
        ' Keeps rows from splitting across printed pages and repeats the table header on each
        ' page, which matters because TmpHtm is also what gets printed.
        RepSte.Append("  table { page-break-inside:auto }")
        RepSte.Append("  tr    { page-break-inside:avoid; page-break-after:auto }")
        RepSte.Append("  thead { display:table-header-group }")
        RepSte.Append("  tfoot { display:table-footer-group }")
        RepSte.Append("</style>")
        RepSte.Append("<div align='center'>") 'Put a box around everything
        RepSte.Append(RepFnt & "<h4>Symbol Image Report</h4>" & FntEnd)
        ' The timestamp is taken at render time, not at build time.
        RepSte.Append(RepFnt & Format(Now(), "Long Date") & "  " & Format(Now(), "Long Time") & FntEnd & "<br>")
        RepSte.Append("<table style='border-collapse: collapse' border='" & HtmBdr.Text & "' bordercolor='#CCCCCC' cellpadding='" & HtmPad.Text & "'>")
        '------------------------------------------------------------------------------------
        'Create the table header:
        '------------------------------------------------------------------------------------
        RepSte.Append("<thead><tr>")
        ' The header order must match the cell order in the row loop below. The coordinate and geo
        ' toggles each add two columns.
        If PrvTog.Checked Then RepSte.Append(Hd1Str & "Preview" & Hd2Str)              'Image
        If NamTog.Checked Then RepSte.Append(Hd1Str & "File" & Hd2Str)                 'File
        If CrdTog.Checked Then RepSte.Append(Hd1Str & "Northing" & Hd2Str)             'N (Y)
        If CrdTog.Checked Then RepSte.Append(Hd1Str & "Easting" & Hd2Str)              'E (X)
        If ElvTog.Checked Then RepSte.Append(Hd1Str & "Elevation" & Hd2Str)            'Elevation
        If GeoTog.Checked Then RepSte.Append(Hd1Str & "Latitude" & Hd2Str)             'Latitude
        If GeoTog.Checked Then RepSte.Append(Hd1Str & "Longitude" & Hd2Str)            'Longitude
        If DirTog.Checked Then RepSte.Append(Hd1Str & "Direction" & Hd2Str)            'Azimuth
        If SizTog.Checked Then RepSte.Append(Hd1Str & "Size" & Hd2Str)                 'Size
        If DatTog.Checked Then RepSte.Append(Hd1Str & "Date" & Hd2Str)                 'Date
        If TimTog.Checked Then RepSte.Append(Hd1Str & "Time" & Hd2Str)                 'Time
        If PixTog.Checked Then RepSte.Append(Hd1Str & "Pixels" & Hd2Str)               'Pixels
        If BitTog.Checked Then RepSte.Append(Hd1Str & "Bits" & Hd2Str)                 'Bits
        RepSte.Append("</tr></thead>")
        RepSte.Append("<br>")
        '------------------------------------------------------------------------------------
        'Create the string data:
        '------------------------------------------------------------------------------------
        For Each CurSym As String In SymLst.CheckedItems
            ' Only checked items are shown, in list order. A checked name with no ImgDic entry
            ' makes Item throw.
            Dim CurImg As ImgInf = ImgDic.Item(CurSym)
            RepSte.Append("<tr>")
            '------------------------------------------------------------------
            'Add the preview image (either a data/base64 string to make a copy
            'or a linked file):
            '------------------------------------------------------------------
            If PrvTog.Checked Then
                ' Embedded mode uses the base64 thumbnail as the image and wraps it in a link to
                ' the file.
                If PrvBas.Checked Then
                    Dim Im3Str As String = "<td align='center'>&nbsp;<a href='[URL]'><img border='0' src='"
                    Dim Im4Str As String = "'></a>&nbsp;</td>"
                    ' The file path is HTML-encoded because it sits inside a quoted attribute.
                    Im3Str = Im3Str.Replace("[URL]", System.Net.WebUtility.HtmlEncode(CurImg.FilRel))
                    RepSte.Append(Im3Str & CurImg.PrvStr & Im4Str)

                ElseIf PrvLnk.Checked Then
                    ' Link mode uses the file itself as the source, and the style scales it to the
                    ' preview width. The height and width attributes carry the real pixel size,
                    ' but the inline style sets what is displayed.
                    Dim Im3Str As String = "<td align='center'>&nbsp;<a href='[URL]'><img alt='[ALT]' longdesc='[DES]' src='[URL]' style='border-width: 0px; height: [PRY]px; width: [PRX]px' height='[IMH]' width='[IMW]'>"
                    Dim Im4Str As String = "</a>&nbsp;</td>"
                    Im3Str = Im3Str.Replace("[ALT]", System.Net.WebUtility.HtmlEncode(CurImg.ShoNam))
                    Im3Str = Im3Str.Replace("[DES]", System.Net.WebUtility.HtmlEncode(CurImg.DesStr))
                    ' String.Replace changes every match, so this fills both the link href and the
                    ' image src.
                    Im3Str = Im3Str.Replace("[URL]", System.Net.WebUtility.HtmlEncode(CurImg.FilRel))
                    Im3Str = Im3Str.Replace("[PRX]", ImgPrv.ToString)
                    ' For a 4000 by 3000 image at width 180 this gives 3000 / 4000 * 180 = 135.
                    ' Other ratios can give a fractional pixel value.
                    Im3Str = Im3Str.Replace("[PRY]", (CurImg.ImgHgt / CurImg.ImgWid * ImgPrv))
                    Im3Str = Im3Str.Replace("[IMW]", CurImg.ImgWid)
                    Im3Str = Im3Str.Replace("[IMH]", CurImg.ImgHgt)
                    RepSte.Append(Im3Str & Im4Str)
                End If
            End If
            '------------------------------------------------------------------
            If NamTog.Checked Then
                ' S2Str holds exactly one "&nbsp;", so one anchor is opened. S4Str then closes the
                ' anchor, the font and the cell in place of SENStr.
                Dim S3Str As String = S2Str.Replace("&nbsp;", "&nbsp;<a href='" & System.Net.WebUtility.HtmlEncode(CurImg.FilRel) & "'>")
                ' Closes the anchor opened in S3Str, then the font and the cell, so it stands in
                ' for SENStr.
                Dim S4Str As String = "</a>&nbsp;</font></td>"
                RepSte.Append(S3Str & System.Net.WebUtility.HtmlEncode(CurImg.ShoNam) & S4Str)
            End If
            ' Northing, easting and elevation use the same number format, so their decimals and
            ' commas always agree.
            If CrdTog.Checked Then RepSte.Append(S1Str & CurImg.NorVal.ToString(CooFmt) & SENStr)
            If CrdTog.Checked Then RepSte.Append(S1Str & CurImg.EasVal.ToString(CooFmt) & SENStr)
            If ElvTog.Checked Then RepSte.Append(S1Str & CurImg.ElvVal.ToString(CooFmt) & SENStr)
            ' Degree signs become &deg; so they do not depend on the file encoding used below.
            If GeoTog.Checked Then RepSte.Append(S1Str & GenFormat.FmtLatitude(CurImg.LatVal, 0).Replace("°", "&deg;") & SENStr)
            If GeoTog.Checked Then RepSte.Append(S1Str & GenFormat.FmtLongitude(CurImg.LonVal, 0).Replace("°", "&deg;") & SENStr)
            ' Direction uses the left-aligned fragment, unlike the other value columns.
            If DirTog.Checked Then RepSte.Append(S2Str & GenFormat.FmtDmsAng(CurImg.AziVal, 0).Replace("°", "&deg;") & SENStr)
            If SizTog.Checked Then RepSte.Append(S1Str & CurImg.FilSiz & SENStr)
            If DatTog.Checked Then RepSte.Append(S1Str & CurImg.FilDat & SENStr)
            If TimTog.Checked Then RepSte.Append(S1Str & CurImg.FilTim & SENStr)
            If PixTog.Checked Then
                ' Shows width first, for example 4000x3000.
                Dim PixTag As String = CStr(CurImg.ImgWid) & "x" & CStr(CurImg.ImgHgt)
                RepSte.Append(S1Str & PixTag & SENStr)
            End If
            If BitTog.Checked Then RepSte.Append(S1Str & CurImg.BitDep & SENStr)
            RepSte.Append("</tr>")
        Next
        RepSte.Append("</table>")
        RepSte.Append("</div></body></html>")
        '------------------------------------------------------------------------------------
        'Save the html string to file. Note - this is also used whenever the print button
        'is pressed and the user is prompted to send to a printer:
        '------------------------------------------------------------------------------------
        Using RepStr As New StreamWriter(TmpHtm, False, System.Text.Encoding.Default)
            ' Encoding.Default is the system ANSI code page on .NET Framework, which is why the
            ' degree signs above were turned into entities.
            RepStr.Write(RepSte.ToString)
            RepStr.Close()
        End Using
        '------------------------------------------------------------------------------------
        'Load the file to the web browser window:
        '------------------------------------------------------------------------------------
        WebWin.SuspendLayout()
        ' The browser shows the file just written, so the display, the save dialog and the
        ' launched copy all show the same render.
        WebWin.Navigate(TmpHtm)
        ' The same HTML string is also handed to GenBrowser.ReportKeep.
        GenBrowser.ReportKeep(WebWin, RepSte.ToString)
        ' Messages are pumped until the page has loaded, so layout resumes only on a finished
        ' page.
        Do While WebWin.IsBusy
            GenSystem.DoEvents()
        Loop
        WebWin.ResumeLayout()
    End Sub
    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ' The help topic is ObjKey, the same key used for the registry settings.
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub
    Private Sub AllTogglesEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles NamTog.CheckedChanged, PixTog.CheckedChanged, DatTog.CheckedChanged, TimTog.CheckedChanged, _
                   PrvTog.CheckedChanged, CrdTog.CheckedChanged, ElvTog.CheckedChanged, SizTog.CheckedChanged, _
                   BitTog.CheckedChanged, GeoTog.CheckedChanged, DirTog.CheckedChanged
        ' Toggling a column only re-renders from ImgDic. It does not re-read files, so previews
        ' made at the last build are reused.
        If Not IsInit Then ReportShow()
    End Sub
    Private Sub HtmBdr_CheckedChanged(sender As Object, e As EventArgs) Handles HtmBdr.CheckedChanged
        If Not IsInit Then
            ' Each format handler stores its setting through GenBrowser first, so the next Load
            ' restores it, then re-renders.
            GenBrowser.SetReportBorder(WebWin, HtmBdr.Checked)
            ReportShow()
        End If
    End Sub
    Private Sub HtmFnt_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HtmFnt.SelectedIndexChanged
        If Not IsInit Then
            ' The chosen font name is stored as given, with no check that the family exists.
            GenBrowser.SetReportFont(WebWin, HtmFnt.Text)
            ReportShow()
        End If
    End Sub
    Private Sub HtmPad_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HtmPad.SelectedIndexChanged
        If Not IsInit Then
            ' The padding text is converted with CInt and throws if it is not numeric.
            GenBrowser.SetReportPadding(WebWin, CInt(HtmPad.Text))
            ReportShow()
        End If
    End Sub
    Private Sub HtmSiz_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HtmSiz.SelectedIndexChanged
        If Not IsInit Then
            ' Only the first character of the size choice is stored, which matches how ReportShow
            ' reads it.
            GenBrowser.SetReportSize(WebWin, CInt(HtmSiz.Text.Substring(0, 1)))
            ReportShow()
        End If
    End Sub
    Private Sub NumDec_SelectedIndexChanged(sender As Object, e As EventArgs) Handles NumDec.SelectedIndexChanged
        If Not IsInit Then
            ' The decimals value saved here is what Load turns back into a list index.
            GenBrowser.SetReportDecimals(WebWin, CInt(NumDec.Text))
            ReportShow()
        End If
    End Sub
    Private Sub UseCom_CheckedChanged(sender As Object, e As EventArgs) Handles UseCom.CheckedChanged
        If Not IsInit Then
            ' The comma choice is used by GenFormat.FormatStr in ReportShow for the coordinate
            ' columns.
            GenBrowser.SetReportCommas(WebWin, UseCom.Checked)
            ReportShow()
        End If
    End Sub
    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        ' Copying, export to Excel or Word, and saving all act on what WebWin currently shows.
        GenBrowser.SendToClipboard(WebWin)
    End Sub
    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        GenBrowser.SendToExcel(WebWin)
    End Sub
    Private Sub TbrHlp_Click(sender As Object, e As EventArgs)
        ' Shows the same help topic as ShoHlp.
        SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
    End Sub
    Private Sub TbrPrt_Click(sender As Object, e As EventArgs) Handles TbrBro.Click
        ' Handles TbrBro and opens the last rendered TmpHtm with FileLaunch, so it reflects the
        ' latest ReportShow and not unsaved changes to the controls.
        GenSystem.FileLaunch(TmpHtm)
    End Sub
    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        ' The WebBrowser control's own Save As dialog is used, so the saved page comes from the
        ' browser rather than from TmpHtm.
        WebWin.ShowSaveAsDialog()
    End Sub
    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        GenBrowser.SendToWord(WebWin)
    End Sub
    '----------------------------------------------------------------------------------------
    'Structure for the image data:
    '----------------------------------------------------------------------------------------
    Private Structure ImgInf
        'Image preview:
        Dim PrvStr As String
        'Image name values:
        Dim ImgHgt As Integer 'Image height
        ''' <summary>
        ''' Height and width are the original pixel size, not the preview size.
        ''' </summary>
        Dim ImgWid As Integer 'Image width
        Dim DesStr As String 'Image description
        Dim ShoNam As String 'Image name
        Dim FilAbs As String 'Image file
        ''' <summary>
        ''' Set from the hyperlink name as stored, not the resolved path, and used for links in the
        ''' report.
        ''' </summary>
        Dim FilRel As String 'Image file relative
        'File Values:
        Dim FilSiz As String 'File size
        Dim FilDat As String 'File date
        Dim FilTim As String 'File time
        'Spacial information:
        Dim NorVal As Double 'Northing
        Dim EasVal As Double 'Easting
        Dim ElvVal As Double 'Elevation
        ''' <summary>
        ''' The rotation after GenMath.Math2Azimuth, or the result for 0 when the entity is a point.
        ''' </summary>
        Dim AziVal As Double 'Azimuth
        ''' <summary>
        ''' Latitude and longitude stay 0 when the drawing has no valid coordinate system code.
        ''' </summary>
        Dim LatVal As Double 'Latitude
        Dim LonVal As Double 'Longitude
        ''' <summary>
        ''' A label such as "24bit", or "?bit" when the pixel format matched no known depth.
        ''' </summary>
        Dim BitDep As String 'Bits
    End Structure

End Class
