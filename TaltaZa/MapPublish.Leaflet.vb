' Builds one HTML page that shows the chosen drawing layers on a Leaflet web map and writes it to
' the file named in FilNam. GenerateLeaf collects entities from the layers picked in GeoLay and
' groups them by layer name. It converts their coordinates with prjObj.ToLatLon and appends the
' page header, styles, tile layers, markers, polylines and script handlers to a single
' StringBuilder. The tab control is disabled for the whole run and re-enabled in the Finally
' block. Progress is echoed to the editor with DoEvents calls in between, and the file is written
' only once the builder is complete.
Imports System.IO
Imports System.Text
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports DotNetSupp
Imports TaltaZa.MapUtilities
Imports TaltaZa.ProjectXUtilities

Partial Public Class MapPublish
    Inherits Form

    Private Sub GenerateLeaf()
        ' Start time, read again at the end to echo the elapsed seconds when a debugger is
        ' attached.
        Dim bAbout As Date = Now()
        ' An empty file name skips all generation and only shows the message box in the Else
        ' branch.
        If FilNam.TextLength > 0 Then
            Dim sFilNam As String = FilNam.Text
            ' Disabled so the options cannot be changed while DoEvents pumps messages during the
            ' run; the Finally block restores it even when an exception escapes.
            TabCon.Enabled = False
            GenSystem.DoEvents()
            Try
            Dim rTblSft As Single = GeoFpv.Value / 100.0
            ' Every latitude/longitude conversion in this method goes through prjObj, which is
            ' built from DwgCod with "LL84" as the target and disposed when the Using ends.
            Using prjObj As New ProjectX(DwgCod, "LL84")
                Dim docCur As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                Dim dbCur As Database = docCur.Database
                ' Entities are opened read-only through this transaction, and each tr.GetObject
                ' below depends on it staying open until the page is built.
                Using tr As Transaction = dbCur.TransactionManager.StartTransaction()
                    ' The centre of the active editor's view becomes the map's initial view
                    ' centre.
                    Dim RefPnt As Point3d = prjObj.ToLatLon(SupExtEditor.Center(SupExtEditor.ActEdt))   'Reference point
                    ' The initial capacity of 100000 characters only avoids early regrowth,
                    ' because the builder still expands as the page grows.
                    Dim strBld As New StringBuilder(100000)
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Evaluating Geometry ... ", False)
                    GenSystem.DoEvents()
                    Dim OidLay As New List(Of ObjectId)        'Object ID's from dropdown
                    ' Keyed by layer name and kept sorted by the default string comparer, so
                    ' entities are written layer by layer in name order.
                    Dim HshOid As New SortedDictionary(Of String, List(Of ObjectId))
                    Dim LayTbl As LayerTable = dbCur.LayerTableId.GetObject(OpenMode.ForRead)
                    ' Each layer name selected in GeoLay is resolved through the layer table to
                    ' its ObjectId, and later entities are matched against these IDs.
                    For Each DrpLay As String In GeoLay.SelectedItems
                        OidLay.Add(LayTbl.Item(DrpLay).GetObject(OpenMode.ForRead).ObjectId)
                    Next
                    ' With no layers selected HshOid stays empty, so the page still gets its
                    ' header, base map and handlers but no drawing geometry.
                    If OidLay.Count > 0 Then
                        ' OidLst belongs to the class and is filled from model space only when it
                        ' is empty, so an existing list is reused as is; its entries are filtered
                        ' by layer again in the loop below.
                        If OidLst.Count = 0 Then
                            'Get All (Non-Deleted, Visible, And In ModelSpace) Objects 
                            Dim btr As BlockTableRecord = SupExtDatabase.ModelSpace(dbCur, OpenMode.ForRead)
                            For Each enuOid As ObjectId In btr
                                Dim Ent As Entity = enuOid.GetObject(OpenMode.ForRead)
                                ' The only test applied here is membership of the entity's layer
                                ' in the selected set.
                                If OidLay.Contains(Ent.LayerId) Then OidLst.Add(enuOid)
                            Next
                        End If
                        'Get All Visible Entities In Selected Layer
                        For Each OidCur As ObjectId In OidLst
                            ' Entities are read through the open transaction, unlike the model
                            ' space scan above, which uses ObjectId.GetObject.
                            Dim Ent As Entity = tr.GetObject(OidCur, OpenMode.ForRead)
                            If OidLay.Contains(Ent.LayerId) Then
                                Dim sLay As String = Ent.Layer
                                ' Entities whose layer name fails IsValid are left out of the
                                ' page.
                                If sLay.IsValid Then
                                    ' The first entity of a layer starts a new list, and later
                                    ' entities of the same layer are appended to that list.
                                    If Not HshOid.ContainsKey(sLay) Then
                                        HshOid.Add(sLay, SupExtObjectId.ToList(Ent.ObjectId))
                                    Else
                                        Dim lstTmp As List(Of ObjectId) = HshOid.Item(sLay)
                                        lstTmp.Add(Ent.ObjectId)
                                        HshOid.Item(sLay) = lstTmp
                                    End If
                                End If
                            End If
                        Next
                    End If
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Evaluating Geometry ... Done.", True)
                    GenSystem.DoEvents()
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Obtaining Survey Points ... ", False)
                    GenSystem.DoEvents()
                    ' The survey point table is read once and later used to skip block references
                    ' that sit on survey points.
                    Dim ptTbl As List(Of SurveyPoint) = Points.GetAll
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Obtaining Survey Points ... Done", True)
                    GenSystem.DoEvents()
                    'Build The Page
                    'Prepare The Header
                    Dim sHdrTxt As String = HdrTxt.Text
                    ' Placeholders in the header text are replaced. For example, "Plan {FileName}"
                    ' for a drawing Site.dwg becomes "Plan Site"; {LongDate} and {LongTime} take
                    ' the current date and time.
                    sHdrTxt = sHdrTxt.Replace("{FileName}", System.IO.Path.GetFileNameWithoutExtension(SupExtEditor.DwgFull(SupExtEditor.ActEdt)))
                    sHdrTxt = sHdrTxt.Replace("{LongDate}", Strings.Format(Now, "Long Date"))
                    sHdrTxt = sHdrTxt.Replace("{LongTime}", Strings.Format(Now, "Long Time"))
                    'Build The Page
                    strBld.AppendLine(Strings.StrDup(0, vbTab) & "<html>")
                    strBld.AppendLine(Strings.StrDup(1, vbTab) & "<head>")
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "<title>" & System.IO.Path.GetFileNameWithoutExtension(SupExtEditor.DwgFull(SupExtEditor.ActEdt)) & "</title>")
                    ' This stylesheet and the script at the head of the script block come from the
                    ' same Leaflet release.
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "<link rel='stylesheet' href='http://cdn.leafletjs.com/leaflet-0.7.3/leaflet.css' />")
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "<style rel='stylesheet' type='text/css'>")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "body {background-color:black; margin:0px; padding:0px; width:100%; height:100%}")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "a {color: inherit; text-decoration: inherit;}")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & ".PagBox {position:absolute; top:0px; left:0px; right:0px; bottom:0px; min-width:200px}")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & ".HdrBox {position:absolute; width:100%; height:" & Strings.Format(HdrHgt.Value, "0") & "px; background-color:" & GenColor.ToHtmlRGB(HdrBak.BackColor) & "; color:" & GenColor.ToHtmlRGB(HdrFor.BackColor) & "; text-align:center;}")
                    ' The content box sits one pixel below the header and one pixel above the
                    ' footer. For example, a header height of 40 gives top:41px.
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & ".ConBox {position:absolute; width:100%; top:" & Strings.Format((HdrHgt.Value + 1), "0") & "px; bottom:" & Strings.Format((FtrHgt.Value + 1), "0") & "px; background-color:white;}")
                    ' The index pane takes IndWid percent of the width, and the map pane takes the
                    ' rest starting at that offset. For example, 25 gives a left pane of 25% and a
                    ' right pane 75% wide at left:25%.
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & ".ConLft {position:absolute; width:" & Strings.Format(IndWid.Value, "") & "%; height:100%; background-color:" & GenColor.ToHtmlRGB(IndBak.BackColor) & "; color:" & GenColor.ToHtmlRGB(IndFor.BackColor) & "; overflow:auto; overflow-x:hidden; text-align:center;}")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & ".ConRgt {position:absolute; width:" & Strings.Format(100.0 - IndWid.Value, "") & "%; left:" & Strings.Format(IndWid.Value, "") & "%; height:100%; background-color:white;}")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & ".FtrBox {position:absolute; width:100%; height:" & Strings.Format(FtrHgt.Value, "0") & "px; background-color:" & GenColor.ToHtmlRGB(FtrBak.BackColor) & "; color:" & GenColor.ToHtmlRGB(FtrFor.BackColor) & "; bottom:0px; text-align:center;}")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "<!-- body, div, table, span {font-family:" & FntNam.Text & "; font-size:" & FntSiz.Text & ";}-->")
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "</style>")
                    strBld.AppendLine(Strings.StrDup(1, vbTab) & "</head>")
                    strBld.AppendLine(Strings.StrDup(1, vbTab) & "<body>")
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "<div class='PagBox'>")
                    Dim sCom As String
                    'Output Header
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "<div class='HdrBox'>")
                    ' The header text goes in without escaping, so any markup in HdrTxt is
                    ' rendered as HTML.
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & sHdrTxt)
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "</div>")
                    'Output Body
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "<div class='ConBox'>")
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "<div id='navigation' class='ConLft'>")
                    ' This method leaves the MENU marker as a plain comment in the navigation
                    ' pane; the navigation handler at the end of the script reacts to clicks on
                    ' elements inside this pane.
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "<!--MENU-->")
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "</div>")
                    ' L.map('map') in the script targets this div by its id.
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "<div id='map' class='ConRgt'></div>")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "</div>")
                    'Output Footer
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "<div class='FtrBox'>")
                    ' Footer text is inserted as raw HTML, like the header.
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & FtrTxt.Text)
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "</div>")
                    'Close The Page
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "</div>")
                    'Scripts References
                    sCom = "<a target=""blank"" href=""http://www.vendor.example/taltaza.htm""></a>"
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "<script src='http://cdn.leafletjs.com/leaflet-0.7.3/leaflet.js'></script>")
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "<script>")
                    ' Leaflet takes latitude first, so Y is written before X.
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "var map = L.map('map').setView([" & SupExtPoint3d.ToStringYX(RefPnt) & "], " & ZomIni.Text & ");")
                    ' The anchor built in sCom is added to the map's attribution control.
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "map.attributionControl.addAttribution('" & sCom & "');")
                    'Add Base Layer
                    If Not LeaBak.Text = "<None>" Then
                        ' GetTileLayer returns an object whose OvlStr is the script text that adds
                        ' that tile layer; choosing "<None>" adds no base layer.
                        Dim Overlay = GetTileLayer(LeaBak.Text)
                        strBld.AppendLine(Overlay.OvlStr)
                    End If
                    'Add The Checked Layers
                    For i As Integer = 0 To LeaOvl.RowCount - 1 Step 1
                        ' Column 0 holds the check state and column 1 the layer name, and every
                        ' checked row adds its tile layer in grid order on top of the base layer.
                        If LeaOvl(0, i).Value = True Then
                            Dim Overlay = GetTileLayer(LeaOvl(1, i).Value)
                            strBld.AppendLine(Overlay.OvlStr)
                        End If
                    Next i
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "map.options.minZoom = " & MinZom)
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "map.options.maxZoom = " & MaxZom)
                    ' Block markers are pushed into this array, and the navigation handler
                    ' searches it to open a marker's popup.
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "var markers = [];")
                    For Each kvp As KeyValuePair(Of String, List(Of ObjectId)) In HshOid
                        For Each enuOid As ObjectId In kvp.Value
                            Dim enuEnt As Entity = tr.GetObject(enuOid, OpenMode.ForRead)
                            ' The Select Case compares short class names, so the entity's full
                            ' type name is reduced with GenStrings.SplitLast.
                            Dim sObjTyp As String = GenStrings.SplitLast(enuEnt.GetType.ToString, "")
                            Select Case sObjTyp
                                Case "BlockReference"
                                    ' Opened with openErased False and forceOpenOnLockedLayer
                                    ' True.
                                    Dim BlkRef As BlockReference = tr.GetObject(enuOid, OpenMode.ForRead, False, True)
                                    'Just ignore references to points
                                    Dim iIdxPnt As Integer = PointList.IndexOf(ptTbl, BlkRef.Position)
                                    If iIdxPnt > -1 Then
                                        Dim ptCur As SurveyPoint = ptTbl(iIdxPnt)
                                        Continue For
                                    End If
                                    Dim bKmlFnd As Boolean = False
                                    Dim sBlkNam As String = BlkRef.Name.ToUpper
                                    ' The loop stops one row short of the grid's end; in an
                                    ' editable DataGridView that last row is the empty new-row.
                                    For iRow As Integer = 0 To KmlGrd.RowCount - 2 Step 1
                                        ' Block names are compared in upper case on both sides,
                                        ' and the first matching row wins because of the Exit For
                                        ' below.
                                        If KmlGrd.Item("BlkNam", iRow).Value.ToString.ToUpper = sBlkNam Then
                                            Dim wCoo As Point3d = prjObj.ToLatLon(BlkRef.Position)
                                            Dim sImgFil As String = KmlGrd.Item("ImgFil", iRow).Value
                                            Dim sImgScl As Single = KmlGrd.Item("ImgScl", iRow).Value
                                            Dim bColRef As Boolean = CBool(KmlGrd.Item("ImgCol", iRow).Value)
                                            ' The marker is pushed into markers as a chained
                                            ' expression, with bindPopup, setIcon and addTo
                                            ' following on the next lines and the push closed by
                                            ' ".addTo(map));".
                                            strBld.AppendLine(Strings.StrDup(3, vbTab) & "markers.push(L.marker([" & SupExtPoint3d.ToStringYX(wCoo) & "], {")
                                            strBld.AppendLine(Strings.StrDup(4, vbTab) & "title: ''})")
                                            ' Popup rows start from the block's DSMW_XDATA
                                            ' extended data. Hyperlinks are added only when their
                                            ' display string is not already a key, so on a
                                            ' duplicate the extended data entry is kept.
                                            Dim dbHlt As Dictionary(Of String, String) = SupExtEntity.GetExtended(BlkRef, "DSMW_XDATA")
                                            For Each hltCur As Teigha.DatabaseServices.HyperLink In BlkRef.Hyperlinks
                                                If Not dbHlt.ContainsKey(hltCur.DisplayString) Then
                                                    dbHlt.Add(hltCur.DisplayString, hltCur.Name)
                                                End If
                                            Next
                                            ' A block with no extended data and no hyperlinks gets
                                            ' no bindPopup call.
                                            If dbHlt.Count > 0 Then
                                                ' The HTML table is the popup's one JavaScript string,
                                                ' so backslashes are doubled. It is closed with
                                                ' </table>') after the loop.
                                                strBld.Append(Strings.StrDup(4, vbTab) & ".bindPopup('<table>")   'close on </table>')
                                                For Each kvpHlt As KeyValuePair(Of String, String) In dbHlt
                                                    Dim sTagAtt As String = ""
                                                    Dim link As String = kvpHlt.Key
                                                    Dim name As String = kvpHlt.Value
                                                    ' Each row shows the key, then a colon, then the
                                                    ' value in bold; both pass through
                                                    ' GenStrings.MarkupScan before backslashes are
                                                    ' doubled, and sTagAtt is empty, so the cells carry
                                                    ' no attributes.
                                                    strBld.Append("<tr><td " & sTagAtt & ">" & GenStrings.MarkupScan(link).Replace("\", "\\") & ":</td><td><b>" & GenStrings.MarkupScan(name).Replace("\", "\\") & "</b></td></tr>")
                                                Next
                                                strBld.Append("</table>')" & vbNewLine)
                                            End If

                                            ' L.icon neither tints nor turns its image, so the
                                            ' colour and the heading are only kept in its options.
                                            strBld.AppendLine(Strings.StrDup(4, vbTab) & ".setIcon(L.icon({")
                                            If bColRef Then
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "color: '" & GenColor.ToJavaRGB(GenColor.Adjust(SupExtEntity.TrueColor(enuEnt), ColAdj.Value)) & "',")
                                            End If
                                            ' Heading is 360 minus the block rotation in degrees.
                                            ' For example, a rotation of π/2 gives 90°, so the
                                            ' heading is 270; a rotation of 0 gives 360.
                                            Dim dRotDeg As Double = 360 - GenMath.Rad2Deg(BlkRef.Rotation)
                                            ' Scale 1 is taken as an icon 32 pixels square.
                                            strBld.AppendLine(Strings.StrDup(5, vbTab) & "iconSize: [32 * " & sImgScl.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", 32 * " & sImgScl.ToString(System.Globalization.CultureInfo.InvariantCulture) & "],")
                                            strBld.AppendLine(Strings.StrDup(5, vbTab) & "heading: " & dRotDeg.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                                            ' Backslashes in the image path are doubled so the
                                            ' JavaScript string reads back the original path, so
                                            ' C:\img\a.png is written as C:\\img\\a.png.
                                            strBld.AppendLine(Strings.StrDup(5, vbTab) & "iconUrl: """ & Strings.Replace(sImgFil, "\", "\\") & """")
                                            strBld.AppendLine(Strings.StrDup(4, vbTab) & "}))")
                                            strBld.AppendLine(Strings.StrDup(3, vbTab) & ".addTo(map));")
                                            bKmlFnd = True
                                            Exit For
                                        End If
                                    Next
                                    ' For blocks with a matching grid row, Continue For moves on
                                    ' to the next entity; for blocks without one, the exploded
                                    ' polylines are only disposed.
                                    If Not bKmlFnd Then
                                        For Each BlkPln As Polyline In SupExtBlockRef.ToPolylines(BlkRef, True)
                                            BlkPln.Dispose()
                                        Next
                                    Else
                                        Continue For
                                    End If
                                ' Text becomes outline polylines. DBText is first turned into a
                                ' temporary MText that the Using disposes, and MultiPoly receives
                                ' the entity handle, the adjusted colour and the outlines.
                                Case "MText", "DBText"
                                    Dim lstPlnExt As List(Of Polyline)
                                    Dim FilCol As Color
                                    If TypeOf enuEnt Is MText Then
                                        lstPlnExt = SupExtText.ToPolylines(CType(enuEnt, MText))
                                    Else
                                        Using MtxCur As MText = SupExtText.ToMtext(CType(enuEnt, DBText))
                                            lstPlnExt = SupExtText.ToPolylines(MtxCur)
                                        End Using
                                    End If
                                    ' The entity's true colour is shifted by the ColAdj amount
                                    ' before it is written.
                                    FilCol = GenColor.Adjust(SupExtEntity.TrueColor(enuEnt), ColAdj.Value)
                                    strBld.Append(MultiPoly(prjObj, enuEnt.Handle.ToString, FilCol, lstPlnExt))
                                    ' The outline polylines are disposed once MultiPoly has
                                    ' returned its text.
                                    For Each plnCur As Polyline In lstPlnExt
                                        plnCur.Dispose()
                                    Next
                                Case "DBPoint"
                                    Continue For
                                Case "Hatch"
                                    Dim HchCur As Hatch = CType(enuEnt, Hatch)
                                    ' Only hatches with the SOLID pattern take the first branch;
                                    ' any other pattern is broken into line segments and written
                                    ' through MultiLines.
                                    If HchCur.PatternName.ToUpper = "SOLID" Then
                                        Dim SolPln = SupExtHatch.ToPolylines(HchCur)
                                    Else
                                        Dim LinLst As List(Of Segment) = SupExtHatch.ToSegments(HchCur)
                                        Dim FilCol As Color = GenColor.Adjust(SupExtEntity.TrueColor(enuEnt), ColAdj.Value)
                                        strBld.Append(MultiLines(prjObj, enuEnt.Handle.ToString, FilCol, LinLst))
                                    End If
                                Case "Parcel", "ParcelSegment"
                                    Continue For    'Quick And Dirty
                                Case Else
                                    ' Any other entity type is sampled into a point list with
                                    ' PointParms(-1), and an empty list writes nothing.
                                    Dim lstPnt3d As List(Of Point3d) = SupExtEntity.Points(enuEnt, New PointParms(-1))
                                    If lstPnt3d.Count > 0 Then
                                        Dim lstLatLon As List(Of Point3d) = prjObj.ToLatLon(lstPnt3d)
                                        ' With OutKml checked nothing is written here. Otherwise
                                        ' OutLea writes a Leaflet polyline and OutGmp writes a
                                        ' google.maps.Polyline, with the Leaflet option tested
                                        ' first.
                                        If Not OutKml.Checked Then
                                            If OutLea.Checked Then
                                                strBld.AppendLine(Strings.StrDup(3, vbTab) & "L.polyline([")
                                                For i As Integer = 0 To lstLatLon.Count - 1
                                                    ' A comma follows every coordinate pair except the
                                                    ' last. For example, three points give commas after
                                                    ' the first two pairs only.
                                                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "[" & SupExtPoint3d.ToStringYX(lstLatLon(i)) & "]" & IIf(i < lstLatLon.Count - 1, ",", ""))
                                                Next
                                                strBld.AppendLine(Strings.StrDup(4, vbTab) & "],{")
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "color: '" & GenColor.ToJavaRGB(GenColor.Adjust(SupExtEntity.TrueColor(enuEnt), ColAdj.Value)) & "',")
                                                ' LinWid is formatted with the invariant culture so
                                                ' the weight keeps a decimal point under any locale.
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "weight: " & LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "opacity: 1.0")
                                                strBld.AppendLine(Strings.StrDup(3, vbTab) & "}).addTo(map);")
                                            ElseIf OutGmp.Checked Then
                                                strBld.AppendLine(Strings.StrDup(4, vbTab) & "var PthObj = new google.maps.Polyline({")
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "path: [")
                                                For i As Integer = 0 To lstLatLon.Count - 1
                                                    strBld.AppendLine(Strings.StrDup(6, vbTab) & "new google.maps.LatLng(" & SupExtPoint3d.ToStringYX(lstLatLon(i)) & ")" & IIf(i < lstLatLon.Count - 1, ",", ""))
                                                Next
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "],")
                                                ' This branch formats the colour with ToHtmlRGB,
                                                ' while the Leaflet branch uses ToJavaRGB.
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "strokeColor: '" & GenColor.ToHtmlRGB(GenColor.Adjust(SupExtEntity.TrueColor(enuEnt), ColAdj.Value)) & "',")
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "strokeOpacity: 1.0,")
                                                strBld.AppendLine(Strings.StrDup(5, vbTab) & "strokeWeight: " & LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                                                strBld.AppendLine(Strings.StrDup(4, vbTab) & "});")
                                                strBld.AppendLine(Strings.StrDup(4, vbTab) & "PthObj.setMap(map);")
                                            End If
                                        End If
                                    End If
                            End Select
                        Next
                    Next
                    'Add The Click Handler
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "var popup = L.popup();")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "function onMapClick(e) {")
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "popup")
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & ".setLatLng(e.latlng)")
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & ".setContent(e.latlng.toString())")
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & ".openOn(map);")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "}")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "map.on('click', onMapClick);")
                    'Add The Navigation Handler
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "document.getElementById('navigation').onclick = function(e) {")
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "var pid = e.target.getAttribute('pid');")
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "var pos = e.target.getAttribute('latlon');")
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "var zoom = e.target.getAttribute('zoom');")
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "if (pos && zoom) {")
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & "var loc = pos.split(',');")
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & "var z = parseInt(zoom);")
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & "map.setView(loc, z, {animation: true});")
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & "for (var i in markers){")
                    ' A marker's popup opens when its title equals the clicked element's pid.
                    strBld.AppendLine(Strings.StrDup(6, vbTab) & "var markerID = markers[i].options.title;")
                    strBld.AppendLine(Strings.StrDup(6, vbTab) & "if (markerID == pid){markers[i].openPopup();};")
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & "}")
                    ' Returning false stops the click's default action, so a link in the menu does
                    ' not navigate away.
                    strBld.AppendLine(Strings.StrDup(5, vbTab) & "return false;")
                    strBld.AppendLine(Strings.StrDup(4, vbTab) & "}")
                    strBld.AppendLine(Strings.StrDup(3, vbTab) & "}")
                    strBld.AppendLine(Strings.StrDup(2, vbTab) & "</script>")
                    strBld.AppendLine(Strings.StrDup(1, vbTab) & "</body>")
                    strBld.AppendLine(Strings.StrDup(0, vbTab) & "</html>")
                    'Write The Output File
                    Using strWrt As New StreamWriter(sFilNam, False, System.Text.Encoding.Default)
                        strWrt.Write(strBld.ToString)
                        strWrt.Close()
                    End Using
                    'Optionally Launch The Output File
                    If ShoNow.Checked Then If File.Exists(sFilNam) Then GenSystem.FileLaunch(sFilNam)
                End Using
            End Using
            Finally
            ' Runs on success and on failure alike, so the form never stays locked after an error.
            TabCon.Enabled = True
            GenSystem.DoEvents()
            End Try
        Else
            ' The form's own Text is the message box caption.
            MsgBox("Output file is blank!", vbExclamation, Text)
        End If
        ' Only under a debugger is the elapsed time echoed. For example, 2.5 seconds shows as
        ' "GEN:2.500000".
        If Debugger.IsAttached Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "GEN:" & Now.Subtract(bAbout).TotalSeconds.ToString("0.000000"), True)
    End Sub
End Class
