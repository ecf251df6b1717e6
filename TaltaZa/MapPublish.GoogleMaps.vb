' Builds a self-contained HTML page that shows the active drawing's geometry on a Google map. It
' collects entities from the layers picked in the form, grouped by layer, and projects their
' points from the drawing's coordinate system to latitude and longitude. For each entity it
' appends JavaScript that draws a marker, polygon or line inside an initialize function. The page
' runs that function when the window loads. Everything is read inside one transaction, and the
' finished text is written to the chosen output file, which can then be opened at once.
Imports Teigha.Runtime
Imports DotNetSupp.GenColor
Imports DotNetSupp.GenFile
Imports DotNetSupp.GenMath
Imports DotNetSupp.GenStrings
Imports DotNetSupp.GenSystem
Imports Timer = System.Timers.Timer
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Public Class MapPublish
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing but warn when the output file box is empty. Otherwise it runs to the end on the
    ''' calling thread, pumping messages between steps so the echoed progress text is shown.
    ''' </summary>
    Private Sub GenerateMaps()
        Dim Bgn As Date = Now
        If FilNam.TextLength > 0 Then
            Dim OutFil As String = FilNam.Text   'reassign ahead of asynchronous processes to protect from a UI thread
            ' The tab control is disabled before DoEvents lets queued messages run, so the user
            ' cannot change the options this method reads while it works.
            TabCon.Enabled = False : DoEvents()
            Dim FpvRat As Single = GeoFpv.Value / 100
            ' The projection converts drawing coordinates to LL84 longitude and latitude. It is
            ' disposed when the page is done.
            Using Prj = New ProjectX(DwgCod, "LL84")
                Dim DbsAct = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
                Using Trn As Transaction = DbsAct.TransactionManager.StartTransaction
                    ' The centre of the active editor's extents is projected once and becomes the
                    ' initial centre of the map.
                    Dim ExtCen As Point3d = Prj.ToLatLon(SupExtEditor.Center(SupExtEditor.ActEdt))
                    Dim HtmCod As New System.Text.StringBuilder(100000)
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Evaluating Geometry ... ", False) : DoEvents()
                    Dim ObjIdy As New List(Of ObjectId)
                    ' Keyed by layer name in sorted order, so entities reach the page grouped by
                    ' layer and ordered by layer name rather than by drawing order.
                    Dim LayLst As New SortedDictionary(Of String, List(Of ObjectId))
                    Dim LayTab As LayerTable = CType(DbsAct.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
                    For Each LayNam As String In GeoLay.SelectedItems
                        ' Selected layer names are turned into layer record ids, because entities
                        ' are matched by their LayerId below.
                        ObjIdy.Add(LayTab.Item(LayNam).GetObject(OpenMode.ForRead).ObjectId)
                    Next
                    If ObjIdy.Count > 0 Then
                        ' OidLst is a form-level list that is filled from model space only while
                        ' it is empty. A later run reuses the entities gathered earlier, so the
                        ' layer test in the next loop is still needed to drop entities on layers
                        ' that are no longer selected.
                        If OidLst.Count = 0 Then
                            Dim MspBlk As BlockTableRecord = SupExtDatabase.ModelSpace(DbsAct, OpenMode.ForRead)
                            For Each Oid As ObjectId In MspBlk
                                Dim Ent As Entity = Oid.GetObject(OpenMode.ForRead)
                                If ObjIdy.Contains(Ent.LayerId) Then OidLst.Add(Oid)
                            Next
                        End If
                        For Each Oid As ObjectId In OidLst
                            Dim Ent As Entity = Trn.GetObject(Oid, OpenMode.ForRead)
                            If ObjIdy.Contains(Ent.LayerId) Then
                                Dim CodLay As String = Ent.Layer
                                If IsValid(CodLay) Then
                                    ' The first entity of a layer starts a new one-item list.
                                    ' Later ones are appended to the list already stored under
                                    ' that layer name.
                                    If Not LayLst.ContainsKey(CodLay) Then
                                        LayLst.Add(CodLay, SupExtObjectId.ToList(Ent.ObjectId))
                                    Else
                                        ' This local shadows the form-level OidLst inside this
                                        ' block. It is the list already stored for the layer.
                                        Dim OidLst As List(Of ObjectId) = LayLst.Item(CodLay)
                                        OidLst.Add(Ent.ObjectId)
                                        LayLst.Item(CodLay) = OidLst
                                    End If
                                End If
                            End If
                        Next
                    End If
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Evaluating Geometry ... Done.", True) : DoEvents()

                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Obtaining Survey Points ... ", False) : DoEvents()
                    ' All survey points are read once, so each block can be looked up by its
                    ' position without querying again.
                    Dim SrvPts As List(Of SurveyPoint) = Points.GetAll
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Obtaining Survey Points ... Done", True) : DoEvents()

                    Dim AnySrv As Boolean = False
                    HtmCod.AppendLine("<html>")
                    HtmCod.AppendLine(StrDup(1, vbTab) + "<head>")
                    HtmCod.AppendLine(StrDup(2, vbTab) + "<title>" + IO.Path.GetFileNameWithoutExtension(SupExtEditor.DwgFull(SupExtEditor.ActEdt)) + "</title>")
                    HtmCod.AppendLine(StrDup(2, vbTab) + "<style>html, body, #map-canvas {margin: 0; padding: 0; height: 100%;}</style>")
                    ' GmpKey's text is placed into the Maps API script URL as the key.
                    HtmCod.AppendLine(StrDup(3, vbTab) + "<script src='https://maps.googleapis.com/maps/api/js?key=" + GmpKey.Text + "&sensor=false'></script>")
                    HtmCod.AppendLine(StrDup(2, vbTab) + "<script>")
                    HtmCod.AppendLine(StrDup(3, vbTab) + "function initialize() {")
                    ' LatLng takes latitude first, so Y comes before X. Invariant culture keeps a
                    ' point as the decimal sign on any system locale; a comma would split the
                    ' number into two arguments.
                    HtmCod.AppendLine(StrDup(4, vbTab) + "var mapOptions = {zoom: " + ZomIni.Text + ", center: new google.maps.LatLng(" + ExtCen.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + ExtCen.X.ToString(System.Globalization.CultureInfo.InvariantCulture) + "), mapTypeId: google.maps.MapTypeId." + SplitFirst(GmpOpt.Text, "") + "};")
                    HtmCod.AppendLine(StrDup(4, vbTab) + "var map = new google.maps.Map(document.getElementById('map-canvas'), mapOptions);")
                    For Each KvpLay In LayLst
                        For Each Oid As ObjectId In KvpLay.Value
                            Dim Ent As Entity = Trn.GetObject(Oid, OpenMode.ForRead)
                            ' The result is compared with unqualified class names, so an entity is
                            ' handled by its class name, and any class not listed falls to the
                            ' generic point case.
                            Dim StrCla As String = Ent.GetType.ToString.SplitLast("")
                            Select Case StrCla
                                Case "BlockReference"
                                    Dim Blk As BlockReference = Trn.GetObject(Oid, OpenMode.ForRead, False, True)
                                    ' A block that sits exactly on a survey point's position is
                                    ' matched to that point by index. A result of -1 means no
                                    ' survey point is there.
                                    Dim NdxSrv As Integer = PointList.IndexOf(SrvPts, Blk.Position)
                                    If NdxSrv > -1 Then
                                        Dim SrvPnt As SurveyPoint = SrvPts.Item(NdxSrv)
                                    Else
                                        Dim AnyImg As Boolean = False
                                        Dim KeyBlk As String = Blk.Name.ToUpper
                                        ' The loop stops one row short of the last grid row, which
                                        ' a DataGridView keeps as the blank new-entry row when
                                        ' adding is allowed. Block names are compared upper-cased,
                                        ' so matching ignores case.
                                        For NdxPnt As Integer = 0 To KmlGrd.RowCount - 2
                                            If KmlGrd("BlkNam", NdxPnt).Value.ToString.ToUpper = KeyBlk Then
                                                ' Only a block that matches a grid row is projected.
                                                ' Its insertion point becomes the marker position.
                                                Dim LatLon As Point3d = Prj.ToLatLon(Blk.Position)
                                                Dim ImgFil As String = KmlGrd("ImgFil", NdxPnt).Value
                                                Dim Factor As Single = KmlGrd("ImgScl", NdxPnt).Value
                                                Dim Coloring As Boolean = KmlGrd("ImgCol", NdxPnt).Value
                                                ' Every marker reuses the same JavaScript variable.
                                                ' The listener below reads the clicked marker
                                                ' through this, so each marker's info window still
                                                ' opens on that marker.
                                                HtmCod.AppendLine(StrDup(4, vbTab) + "var MrkObj = new google.maps.Marker({")
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "position: new google.maps.LatLng(" + SupExtPoint3d.ToStringYX(LatLon) + "), map: map, title: ''});")

                                                ' The info table starts from the block's extended
                                                ' data under DSMW_XDATA. A hyperlink is added only
                                                ' if its display string is not already a key, so
                                                ' extended data wins on a duplicate name.
                                                Dim XdtDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(Blk, "DSMW_XDATA")
                                                For Each Lnk As HyperLink In Blk.Hyperlinks
                                                    If Not XdtDic.ContainsKey(Lnk.DisplayString) Then
                                                        XdtDic.Add(Lnk.DisplayString, Lnk.Name)
                                                    End If
                                                Next
                                                ' A block with neither extended data nor hyperlinks
                                                ' gets no click listener and no info window.
                                                If XdtDic.Count > 0 Then
                                                    ' The HTML table is the info window's one JavaScript
                                                    ' string, so backslashes are doubled. The handler's
                                                    ' this is the marker clicked.
                                                    HtmCod.Append(StrDup(4, vbTab) + "google.maps.event.addListener(MrkObj, 'click', function() {new google.maps.InfoWindow({content: '<table>")
                                                    For Each Kvp As KeyValuePair(Of String, String) In XdtDic
                                                        Dim StyPnt As String = ""
                                                        Dim StrKey As String = Kvp.Key
                                                        Dim StrVal As String = Kvp.Value
                                                        ' Each pair becomes one table row, with the key
                                                        ' followed by a colon and the value in bold. Both
                                                        ' are passed through MarkupScan before backslashes
                                                        ' are doubled.
                                                        HtmCod.Append("<tr><td " + StyPnt + ">" + MarkupScan(StrKey).Replace("\", "\\") + ":</td><td><b>" + MarkupScan(StrVal).Replace("\", "\\") + "</b></td></tr>")
                                                    Next
                                                    HtmCod.Append("</table>'}).open(map, this);});" + vbNewLine)
                                                End If
                                                ' A marker icon neither tints nor turns its image, so the
                                                ' colour and the heading are only kept in its options.
                                                HtmCod.AppendLine(StrDup(4, vbTab) + "MrkObj.setIcon({")
                                                If Coloring Then
                                                    ' The entity's true colour is shifted by the ColAdj
                                                    ' amount and written as an HTML RGB string.
                                                    HtmCod.AppendLine(StrDup(5, vbTab) + "color: '" + ToHtmlRGB(Adjust(SupExtEntity.TrueColor(Ent), ColAdj.Value)) + "',")
                                                End If
                                                ' AutoCAD rotation is counter-clockwise in radians,
                                                ' while a heading is clockwise in degrees. A
                                                ' rotation of pi/2 (90 degrees) becomes a heading of
                                                ' 270, and a rotation of 0 gives 360, which points
                                                ' the same way as 0.
                                                Dim Angle As Double = 360 - Rad2Deg(Blk.Rotation)
                                                ' Scale 1 is taken as an icon 32 pixels square.
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "scaledSize: new google.maps.Size(32 * " + Factor.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", 32 * " + Factor.ToString(System.Globalization.CultureInfo.InvariantCulture) + "),")
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "heading: " + Angle.ToString(System.Globalization.CultureInfo.InvariantCulture) + ",")
                                                ' The image path is written in double quotes with
                                                ' backslashes doubled, so C:\img\a.png is written as
                                                ' C:\\img\\a.png and the browser reads it back with
                                                ' single backslashes.
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "url: """ + Replace(ImgFil, "\", "\\") + """")
                                                HtmCod.AppendLine(StrDup(4, vbTab) + "});")
                                                ' The first matching grid row wins. Exit For stops
                                                ' the search so a block never gets two markers.
                                                AnyImg = True : Exit For
                                            End If
                                        Next
                                        If Not AnyImg Then
                                            Dim PlyLst As List(Of Polyline) = SupExtBlockRef.ToPolylines(Blk, True)
                                            For Each Ply As Polyline In PlyLst
                                                ' The polylines come from the block, and each one is
                                                ' disposed once it has been iterated.
                                                Ply.Dispose()
                                            Next
                                        End If
                                    End If
                                ' DBText is first turned into a temporary MText, which the Using
                                ' block disposes, so both kinds of text become outline polylines
                                ' in the same way.
                                Case "DBText", "MText"
                                    Dim PlyLst As List(Of Polyline)
                                    If TypeOf Ent Is MText Then
                                        PlyLst = SupExtText.ToPolylines(CType(Ent, MText))
                                    Else
                                        Using Mtx As MText = SupExtText.ToMtext(CType(Ent, DBText))
                                            PlyLst = SupExtText.ToPolylines(Mtx)
                                        End Using
                                    End If
                                    Dim Color As Color = Adjust(SupExtEntity.TrueColor(Ent), ColAdj.Value)
                                    ' The entity handle is passed as the identifier for the
                                    ' JavaScript that MultiPoly generates for the outlines.
                                    HtmCod.Append(MultiPoly(Prj, Ent.Handle.ToString, Color, PlyLst))
                                    ' The outline polylines were made here and never added to the
                                    ' database, so they are disposed once their JavaScript has
                                    ' been written.
                                    For Each Ply As Polyline In PlyLst
                                        Ply.Dispose()
                                    Next
                                Case "DBPoint"
                                Case "Hatch"
                                    Dim Hat As Hatch = Ent
                                    If Hat.PatternName.ToUpper = "SOLID" Then
                                        Dim PlyLst As List(Of KeyValuePair(Of String, Polyline)) = SupExtHatch.ToPolylines(Hat)
                                    Else
                                        ' A patterned hatch is reduced to its line segments.
                                        ' MultiLines writes them in the hatch's adjusted colour.
                                        Dim LinLst As List(Of Segment) = SupExtHatch.ToSegments(Hat)
                                        Dim Color As Color = Adjust(SupExtEntity.TrueColor(Ent), ColAdj.Value)
                                        HtmCod.Append(MultiLines(Prj, Ent.Handle.ToString, Color, LinLst))
                                    End If
                                Case "Parcel", "ParcelSegment"
                                Case Else
                                    ' All other entity types are reduced to a point list. An
                                    ' entity that yields no points adds nothing to the page.
                                    Dim PtsLst As List(Of Point3d) = SupExtEntity.Points(Ent, New PointParms(-1))
                                    If PtsLst.Count > 0 Then
                                        Dim GeoLst As List(Of Point3d) = Prj.ToLatLon(PtsLst)
                                        ' Line code is written only while OutKml is unchecked.
                                        ' OutLea selects Leaflet calls and OutGmp selects a Google
                                        ' Maps polyline; with neither checked, nothing is written.
                                        If Not OutKml.Checked Then
                                            If OutLea.Checked Then
                                                HtmCod.AppendLine(StrDup(3, vbTab) + "L.polyline([")
                                                For Cnt As Integer = 0 To GeoLst.Count - 1
                                                    ' The comma is left off only after the last point.
                                                    ' With three points, the first two lines end in a
                                                    ' comma and the third does not, so the array literal
                                                    ' stays valid.
                                                    HtmCod.AppendLine(StrDup(4, vbTab) + "[" + SupExtPoint3d.ToStringYX(GeoLst.Item(Cnt)) + "]" + IIf(Cnt < GeoLst.Count - 1, ",", ""))
                                                Next
                                                HtmCod.AppendLine(StrDup(4, vbTab) + "],{")
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "color: '" + ToJavaRGB(Adjust(SupExtEntity.TrueColor(Ent), ColAdj.Value)) + "',")
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "weight: " + LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) + ",")
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "opacity: 1.0")
                                                HtmCod.AppendLine(StrDup(3, vbTab) + "}).addTo(map);")
                                            ElseIf OutGmp.Checked Then
                                                ' Each line reuses the variable PthObj. setMap
                                                ' attaches the polyline to the map right after it is
                                                ' built, before the next line reassigns the
                                                ' variable.
                                                HtmCod.AppendLine(StrDup(4, vbTab) + "var PthObj = new google.maps.Polyline({")
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "path: [")
                                                For Cnt As Integer = 0 To GeoLst.Count - 1
                                                    HtmCod.AppendLine(StrDup(6, vbTab) + "new google.maps.LatLng(" + SupExtPoint3d.ToStringYX(GeoLst.Item(Cnt)) + ")" + IIf(Cnt < GeoLst.Count - 1, ",", ""))
                                                Next
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "],")
                                                ' The stroke colour is found the same way as the
                                                ' marker colour: the true colour shifted by ColAdj,
                                                ' written as HTML RGB. Weight comes from LinWid,
                                                ' written in invariant culture.
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "strokeColor: '" + ToHtmlRGB(Adjust(SupExtEntity.TrueColor(Ent), ColAdj.Value)) + "',")
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "strokeOpacity: 1.0,")
                                                HtmCod.AppendLine(StrDup(5, vbTab) + "strokeWeight: " + LinWid.Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                                                HtmCod.AppendLine(StrDup(4, vbTab) + "});")
                                                HtmCod.AppendLine(StrDup(4, vbTab) + "PthObj.setMap(map);")
                                            End If
                                        End If
                                    End If
                            End Select
                        Next
                    Next
                    ' This brace closes initialize. Every overlay above is created only when that
                    ' function runs.
                    HtmCod.AppendLine(StrDup(3, vbTab) + "}")
                    ' Registering initialize for the window load event ensures map-canvas exists
                    ' before the map is built in it.
                    HtmCod.AppendLine(StrDup(3, vbTab) + "google.maps.event.addDomListener(window, 'load', initialize);")
                    HtmCod.AppendLine(StrDup(2, vbTab) + "</script>")
                    HtmCod.AppendLine(StrDup(1, vbTab) + "</head>")
                    HtmCod.AppendLine(StrDup(1, vbTab) + "<body>")
                    HtmCod.AppendLine(StrDup(2, vbTab) + "<div id='map-canvas'></div>")
                    HtmCod.AppendLine(StrDup(1, vbTab) + "</body>")
                    HtmCod.AppendLine("</html>")
                    ' False overwrites any existing file instead of appending. The page is written
                    ' in the system default ANSI encoding.
                    Using Std As New IO.StreamWriter(OutFil, False, System.Text.Encoding.Default)
                        Std.Write(HtmCod.ToString)
                        Std.Close()
                    End Using
                    ' The file is launched only when ShoNow is checked and the file is present
                    ' after writing.
                    If ShoNow.Checked Then
                        If IO.File.Exists(OutFil) Then FileLaunch(OutFil)
                    End If
                End Using
            End Using
            ' Re-enables the tabs, which were disabled before any work started.
            TabCon.Enabled = True : DoEvents()
        Else
            MsgBox("Output file is blank!", vbExclamation, Me.Text)
        End If
        ' The elapsed time, to six decimals in seconds, is echoed only when a debugger is
        ' attached.
        If Debugger.IsAttached Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "GEN:" + (Now.Subtract(Bgn).TotalSeconds.ToString("0.000000")), True)
    End Sub

End Class
