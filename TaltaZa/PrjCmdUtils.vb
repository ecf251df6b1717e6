Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' The coordinate system commands of the command line: alternate system entry, labels and point
''' fields, geodetic inverse, position markers, web map addresses, geocoding, OpenStreetMap data
''' and tiles, GTFS stops and shapes, and the folder options of external drawings. Web addresses
''' are settings (registry key of the command, value SrvUrl) with [x]-style placeholders.
''' </summary>
Public Module PrjCmdUtils

    ''' <summary>
    ''' The invariant culture is used for all coordinate text read or written here. Numbers
    ''' therefore use '.' as the decimal mark in web addresses, files and command-line answers,
    ''' whatever the locale.
    ''' </summary>
    Private ReadOnly InvCul As CultureInfo = CultureInfo.InvariantCulture

    '**** ALTERNATE SYSTEM

    ''' <summary>Transparent: coordinates typed in the alternate system answer the running point prompt</summary>
    Public Sub AltCrdEntry()
        SetCommandHelp(ActEdt, "")
        ' The prompt order matches ParsePoint: the first value is X, which is the longitude for a
        ' geographic system, and the second is Y.
        Dim PmtStr As String = If(Project.IsProjected(AppAltSys), "X,Y[,Z]", "Longitude,Latitude[,Z]")
        ' With spaces not allowed, a space ends the entry like Enter, so coordinates are typed
        ' with commas only.
        Dim PrmStr As New PromptStringOptions(vbLf & "DS> " & AppAltSys & " " & PmtStr & ": ") : PrmStr.AllowSpaces = False
        Dim StrRes As PromptResult = ActEdt.GetString(PrmStr)
        ' A cancelled or empty entry sends nothing, leaving the running point prompt still
        ' waiting.
        If StrRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(StrRes.StringResult) Then Exit Sub
        Dim AltPnt As Point3d
        If Not ParsePoint(StrRes.StringResult, AltPnt) Then
            EchoString(ActEdt, "DS> Invalid Coordinates: " & StrRes.StringResult, True)
            Exit Sub
        End If
        ' * Into the drawing system, sent as "X,Y,Z" and Enter as LGP sends the GPS position
        Dim DwgPnt As Point3d = Project.TransformPoint(AppAltSys, DwgCodeGet(), AltPnt)
        ' PointText writes the point with invariant decimals, for example 1234.5,6789.25,0.
        ' Chr(13) then completes the answer.
        SupExtEditor.SendCommand(ActEdt, PointText(DwgPnt) & Chr(13), False, True, True)
    End Sub

    ''' <summary>Store the alternate system coordinates of survey points in their fields AltSys, AltX and AltY</summary>
    Public Sub AltPointUdp()
        SetCommandHelp(ActEdt, "")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' Points are selected inside the transaction because Block2Survey and Update open the
            ' blocks through GetObject.
            Dim PntLst As List(Of SurveyPoint) = Points.SelectPoints("DS> Select Points to Update ...")
            ' Leaving here disposes the transaction without a commit; nothing has been changed
            ' yet.
            If PntLst.Count = 0 Then Exit Sub
            Dim DwgSys As String = DwgCodeGet()
            For Each SurPnt As SurveyPoint In PntLst
                Dim AltPnt As Point3d = Project.TransformPoint(DwgSys, AppAltSys, SurPnt.Location)
                ' The three fields are overwritten on every run. Running again with another
                ' alternate system replaces the system name and both coordinates together.
                SurPnt.Extended("AltSys") = AppAltSys
                SurPnt.Extended("AltX") = AltPnt.X.ToString(AltFormat, InvCul)
                SurPnt.Extended("AltY") = AltPnt.Y.ToString(AltFormat, InvCul)
                ' Update writes the whole point back: position, attribute texts, and the extended
                ' fields under DSMW_XDATA.
                Points.Update(SurPnt)
            Next
            ActTrn.Commit()
            EchoString(ActEdt, "DS> (" & PntLst.Count & ") Points Updated, " & AppAltSys, True)
        End Using
    End Sub

    ''' <summary>Label picked points with their alternate system coordinates (templates of PrjAltSys)</summary>
    Public Sub AltLabels()
        SetCommandHelp(ActEdt, "")
        Dim LblCnt As Integer = 0, DwgSys As String = DwgCodeGet()
        Do
            ' AllowNone lets Enter end the loop. Any status other than OK, including Esc, leaves
            ' it.
            Dim PrmPnt As New PromptPointOptions(vbLf & "DS> Label Point: ") : PrmPnt.AllowNone = True
            Dim PntRes As PromptPointResult = ActEdt.GetPoint(PrmPnt)
            If PntRes.Status <> PromptStatus.OK Then Exit Do
            ' Each label has its own transaction, so labels placed before a later Esc stay in the
            ' drawing.
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                Dim AltPnt As Point3d = Project.TransformPoint(DwgSys, AppAltSys, PntRes.Value)
                ' The label is MText of width 0 attached at bottom left, so its text starts at the
                ' picked point.
                Dim NewTxt As MText = ActTrn.GetObject(SupExtBlockRec.AddMtext(ActSpc, PntRes.Value, 0, AttachmentPoint.BottomLeft, AltText(AltPnt)), OpenMode.ForWrite)
                ' The height is set after creation, from the editor's text size.
                NewTxt.TextHeight = TextSize(ActEdt)
                ActTrn.Commit()
                LblCnt += 1
            End Using
        Loop
        EchoString(ActEdt, "DS> (" & LblCnt & ") Labels Placed, " & AppAltSys, True)
    End Sub

    ''' <summary>Number format of alternate coordinates: AppAltDec decimals</summary>
    Public Function AltFormat() As String
        ' Geographic coordinates are in degrees, so they get six more decimals than projected
        ' ones. With AppAltDec 3, a projected system gives "F3" and a geographic one "F9".
        Return "F" & If(Project.IsProjected(AppAltSys), AppAltDec, AppAltDec + 6)
    End Function

    ''' <summary>
    ''' The text of an alternate system point by its template: the planar one (N:&lt;Y&gt;\PE:&lt;X&gt;) for a
    ''' projected system, else the spherical one with degrees, minutes and seconds of AppAltDec decimals
    ''' </summary>
    Public Function AltText(AltPnt As Point3d) As String
        If Project.IsProjected(AppAltSys) Then
            ' Each placeholder is replaced in turn. A template that lacks one simply leaves that
            ' value out, and text around the placeholders is kept.
            Return AppAltPln.Replace("<Y>", AltPnt.Y.ToString(AltFormat, InvCul)).Replace("<X>", AltPnt.X.ToString(AltFormat, InvCul)).Replace("<Z>", AltPnt.Z.ToString(AltFormat, InvCul))
        End If
        ' Latitude (Y) takes N or S and longitude (X) takes E or W. The height uses plain
        ' AppAltDec decimals because it is not in degrees.
        Return AppAltSph.Replace("<Y>", DmsText(AltPnt.Y, "N", "S")).Replace("<X>", DmsText(AltPnt.X, "E", "W")).Replace("<Z>", AltPnt.Z.ToString("F" & AppAltDec, InvCul))
    End Function

    ''' <summary>Degrees, minutes and seconds with a hemisphere letter, e.g. 30°16'12.34"N</summary>
    Private Function DmsText(DegVal As Double, PosHem As String, NegHem As String) As String
        ' The value is worked in seconds and rounded before it is split. A rounded-up second then
        ' carries into the minutes instead of printing 60. For example, 30.27° becomes 108972 s,
        ' giving 30°, 16' and 12 s.
        Dim AbsVal As Double = Math.Round(Math.Abs(DegVal) * 3600, AppAltDec)
        ' Math.Floor returns a Double, which is narrowed to Integer here. The value is already
        ' whole, so nothing is lost.
        Dim DegNum As Integer = Math.Floor(AbsVal / 3600)
        Dim MinNum As Integer = Math.Floor((AbsVal - DegNum * 3600) / 60)
        Dim SecVal As Double = AbsVal - DegNum * 3600 - MinNum * 60
        ' With 3 decimals the seconds format is "00.000". With 0 decimals it is "00.", and TrimEnd
        ' removes the trailing point, so 12. becomes 12.
        Return DegNum & "°" & MinNum.ToString("00") & "'" & SecVal.ToString("00." & New String("0"c, Math.Max(AppAltDec, 0)), InvCul).TrimEnd("."c) & """" & If(DegVal < 0, NegHem, PosHem)
    End Function

    '**** GEODETIC

    ''' <summary>Geodetic (ellipsoidal) distance and azimuths between two picked points</summary>
    Public Sub GeoInverse()
        SetCommandHelp(ActEdt, "")
        Dim OneRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> First Point: "))
        If OneRes.Status <> PromptStatus.OK Then Exit Sub
        ' The second prompt draws a rubber band from the first point.
        Dim PrmTwo As New PromptPointOptions(vbLf & "DS> Second Point: ") : PrmTwo.BasePoint = OneRes.Value : PrmTwo.UseBasePoint = True
        Dim TwoRes As PromptPointResult = ActEdt.GetPoint(PrmTwo)
        If TwoRes.Status <> PromptStatus.OK Then Exit Sub
        ' ToLatLon gives X as longitude and Y as latitude. Inverse takes latitude first, so Y is
        ' passed before X for each point.
        Dim OneGeo As Point3d = ToLatLon(OneRes.Value), TwoGeo As Point3d = ToLatLon(TwoRes.Value)
        Dim GeoDis As Double, FwdAzi As Double, BakAzi As Double
        ' Inverse fails only when the iteration does not settle within 200 rounds, which
        ' Vincenty's method is known to do for nearly antipodal points.
        If Not Inverse(OneGeo.Y, OneGeo.X, TwoGeo.Y, TwoGeo.X, GeoDis, FwdAzi, BakAzi) Then
            EchoString(ActEdt, "DS> Inverse Did Not Converge!", True)
            Exit Sub
        End If
        ' The grid distance is measured on the drawing coordinates and printed beside the
        ' ellipsoidal one so the two can be compared.
        Dim GrdDis As Double = SupExtPoint3d.DistanceTo(OneRes.Value, TwoRes.Value, False)
        EchoString(ActEdt, "DS> Geodetic Distance: " & GeoDis.ToString("F3", InvCul) & " m, Grid Distance: " & GrdDis.ToString("F3", InvCul) &
                   ", Forward Azimuth: " & FwdAzi.ToString("F6", InvCul) & ", Back Azimuth: " & BakAzi.ToString("F6", InvCul), True)
    End Sub

    ''' <summary>Vincenty's inverse on the WGS84 ellipsoid: distance in metres, azimuths in degrees from north</summary>
    Private Function Inverse(OneLat As Double, OneLon As Double, TwoLat As Double, TwoLon As Double,
                             ByRef GeoDis As Double, ByRef FwdAzi As Double, ByRef BakAzi As Double) As Boolean
        ' These are the WGS84 semi-major axis in metres and its inverse flattening. The semi-minor
        ' axis follows as a(1 − f).
        Const SemMaj As Double = 6378137.0, InvFla As Double = 298.257223563
        Dim FlaVal As Double = 1 / InvFla, SemMin As Double = SemMaj * (1 - FlaVal)
        Dim DifLon As Double = Deg2Rad(TwoLon - OneLon)
        ' Reduced latitudes are tan U = (1 − f) tan φ for each point.
        Dim OneRed As Double = Math.Atan((1 - FlaVal) * Math.Tan(Deg2Rad(OneLat))), TwoRed As Double = Math.Atan((1 - FlaVal) * Math.Tan(Deg2Rad(TwoLat)))
        Dim SinOne As Double = Math.Sin(OneRed), CosOne As Double = Math.Cos(OneRed), SinTwo As Double = Math.Sin(TwoRed), CosTwo As Double = Math.Cos(TwoRed)
        ' Lambda starts as the longitude difference on the sphere and is refined each round until
        ' it stops changing.
        Dim LamVal As Double = DifLon, LamOld As Double, ItrCnt As Integer = 0
        Dim SinSig, CosSig, SigVal, SinAlp, CosSqa, Cos2sm As Double
        Do
            Dim SinLam As Double = Math.Sin(LamVal), CosLam As Double = Math.Cos(LamVal)
            SinSig = Math.Sqrt((CosTwo * SinLam) ^ 2 + (CosOne * SinTwo - SinOne * CosTwo * CosLam) ^ 2)
            ' A zero sine of sigma means the two points coincide. The result is then 0 for
            ' distance and both azimuths, returned as success.
            If SinSig = 0 Then GeoDis = 0 : FwdAzi = 0 : BakAzi = 0 : Return True
            CosSig = SinOne * SinTwo + CosOne * CosTwo * CosLam
            SigVal = Math.Atan2(SinSig, CosSig)
            SinAlp = CosOne * CosTwo * SinLam / SinSig
            CosSqa = 1 - SinAlp * SinAlp
            ' The cosine squared of alpha is 0 for a line along the equator. Cos 2σm is then set
            ' to 0 instead of dividing by zero.
            Cos2sm = If(CosSqa <> 0, CosSig - 2 * SinOne * SinTwo / CosSqa, 0)
            Dim CorVal As Double = FlaVal / 16 * CosSqa * (4 + FlaVal * (4 - 3 * CosSqa))
            LamOld = LamVal
            LamVal = DifLon + (1 - CorVal) * FlaVal * SinAlp * (SigVal + CorVal * SinSig * (Cos2sm + CorVal * CosSig * (-1 + 2 * Cos2sm * Cos2sm)))
            ItrCnt += 1
        Loop While Math.Abs(LamVal - LamOld) > 0.000000000001 AndAlso ItrCnt < 200
        ' Reaching 200 rounds is treated as no convergence, and the outputs are left unset.
        If ItrCnt >= 200 Then Return False
        ' u² is cos²α times the second eccentricity squared, (a² − b²) / b². It feeds the series
        ' coefficients A and B.
        Dim UsqVal As Double = CosSqa * (SemMaj * SemMaj - SemMin * SemMin) / (SemMin * SemMin)
        Dim CofA As Double = 1 + UsqVal / 16384 * (4096 + UsqVal * (-768 + UsqVal * (320 - 175 * UsqVal)))
        Dim CofB As Double = UsqVal / 1024 * (256 + UsqVal * (-128 + UsqVal * (74 - 47 * UsqVal)))
        Dim DelSig As Double = CofB * SinSig * (Cos2sm + CofB / 4 * (CosSig * (-1 + 2 * Cos2sm * Cos2sm) - CofB / 6 * Cos2sm * (-3 + 4 * SinSig * SinSig) * (-3 + 4 * Cos2sm * Cos2sm)))
        ' The geodetic distance is b·A·(σ − Δσ), in metres because the axes are in metres.
        GeoDis = SemMin * CofA * (SigVal - DelSig)
        Dim SinLmf As Double = Math.Sin(LamVal), CosLmf As Double = Math.Cos(LamVal)
        ' Adding 360 and taking Mod brings the angle into 0–360; VB's Mod keeps the fraction for
        ' Doubles. The back azimuth is the final direction turned by 180°, so a line due east
        ' along the equator gives forward 90 and back 270.
        FwdAzi = (Rad2Deg(Math.Atan2(CosTwo * SinLmf, CosOne * SinTwo - SinOne * CosTwo * CosLmf)) + 360) Mod 360
        BakAzi = (Rad2Deg(Math.Atan2(CosOne * SinLmf, -SinOne * CosTwo + CosOne * SinTwo * CosLmf)) + 180 + 360) Mod 360
        Return True
    End Function

    ''' <summary>Position markers: picked points marked with a label and their latitude/longitude as notes</summary>
    Public Sub GeoMrkCmds()
        SetCommandHelp(ActEdt, "")
        Dim MrkCnt As Integer = 0
        Do
            ' Enter at this prompt ends the loop and reports the count.
            Dim PrmPnt As New PromptPointOptions(vbLf & "DS> Marker Point: ") : PrmPnt.AllowNone = True
            Dim PntRes As PromptPointResult = ActEdt.GetPoint(PrmPnt)
            If PntRes.Status <> PromptStatus.OK Then Exit Do
            Dim GeoPnt As Point3d = ToLatLon(PntRes.Value)
            ' The note text is latitude first, then longitude, with 8 decimals each.
            Dim GeoTxt As String = GeoPnt.Y.ToString("F8", InvCul) & "," & GeoPnt.X.ToString("F8", InvCul)
            ' The latitude,longitude text is offered as the default, and an empty answer uses it
            ' as the marker text.
            Dim PrmStr As New PromptStringOptions(vbLf & "DS> Marker Text <" & GeoTxt & ">: ") : PrmStr.AllowSpaces = True
            Dim StrRes As PromptResult = ActEdt.GetString(PrmStr)
            ' Esc at the text prompt ends the loop without placing that marker.
            If StrRes.Status <> PromptStatus.OK Then Exit Do
            ' Each marker gets its own transaction, so those already placed survive a later
            ' cancel.
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                Dim MrkDat As New GeoMarker.MarkerData
                MrkDat.InsPnt = PntRes.Value
                MrkDat.TxtStr = If(GenStrings.IsValid(StrRes.StringResult), StrRes.StringResult, GeoTxt)
                MrkDat.NotStr = GeoTxt
                GeoMarker.Add(MrkDat)
                ActTrn.Commit()
            End Using
            MrkCnt += 1
        Loop
        EchoString(ActEdt, "DS> (" & MrkCnt & ") Markers Placed", True)
    End Sub

    '**** WEB MAPS

    ''' <summary>
    ''' Open: the view's centre shown as a web map address in the browser. Paste: a pasted map address
    ''' (with @lat,lon or q=lat,lon) placed as a point.
    ''' </summary>
    Public Sub GooMapCmds()
        SetCommandHelp(ActEdt, "")
        Dim CmdNam As String = "PrjGooMap"
        Dim PrmKey As New PromptKeywordOptions(vbLf & "DS> Map Address:")
        ' Enter takes the default keyword Open. Both the OK and Keyword statuses are accepted
        ' below.
        PrmKey.Keywords.Add("Open") : PrmKey.Keywords.Add("Paste") : PrmKey.Keywords.Default = "Open"
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(PrmKey)
        If KeyRes.Status <> PromptStatus.OK AndAlso KeyRes.Status <> PromptStatus.Keyword Then Exit Sub
        ' Only the exact keyword Paste takes this branch; every other answer opens the view's map
        ' address.
        If KeyRes.StringResult = "Paste" Then
            Dim PrmStr As New PromptStringOptions(vbLf & "DS> Paste Map Address: ") : PrmStr.AllowSpaces = True
            Dim StrRes As PromptResult = ActEdt.GetString(PrmStr)
            If StrRes.Status <> PromptStatus.OK Then Exit Sub
            ' A match needs @, q=, ll= or query= followed by two signed decimals separated by a
            ' comma, with optional spaces after it. For example, "…/@12.5,-3.25,15z" captures 12.5
            ' as the latitude and -3.25 as the longitude.
            Dim CrdMat As Match = Regex.Match(StrRes.StringResult, "(?:@|q=|ll=|query=)(-?\d+(?:\.\d+)?),\s*(-?\d+(?:\.\d+)?)")
            If Not CrdMat.Success Then
                EchoString(ActEdt, "DS> No Coordinates In Address!", True)
                Exit Sub
            End If
            ' Group 2, the longitude, becomes X and group 1, the latitude, becomes Y.
            Dim GeoPnt As New Point3d(Double.Parse(CrdMat.Groups(2).Value, InvCul), Double.Parse(CrdMat.Groups(1).Value, InvCul), 0)
            Dim DwgPnt As Point3d = FromLatLon(GeoPnt)
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                ' A plain point entity is placed, not a survey point symbol.
                SupExtBlockRec.AddPoint(ActSpc, DwgPnt)
                ActTrn.Commit()
            End Using
            EchoString(ActEdt, "DS> Point Placed At " & PointText(DwgPnt), True)
        Else
            Dim GeoCen As Point3d = ToLatLon(SupExtEditor.Center(ActEdt))
            ' In the default template, [z] is followed by a literal "z".
            Dim SrvUrl As String = GenRegistry.RegGetValue("TaltaZa", CmdNam, "SrvUrl", "https://www.google.com/maps/@[lat],[lon],[z]z")
            ' Latitude and longitude get 7 decimals, and the zoom comes from ViewZoom.
            Dim WebUrl As String = SrvUrl.Replace("[lat]", GeoCen.Y.ToString("F7", InvCul)).Replace("[lon]", GeoCen.X.ToString("F7", InvCul)).Replace("[z]", ViewZoom().ToString)
            EchoString(ActEdt, "DS> " & WebUrl, True)
            GenSystem.FileLaunch(WebUrl)
        End If
    End Sub

    ''' <summary>Addresses typed one by one, found by the geocoding service and placed as survey points</summary>
    Public Sub GeoCoding()
        SetCommandHelp(ActEdt, "")
        ' The address replaces [q] after escaping, and limit=1 in the default template keeps only
        ' the first match.
        Dim SrvUrl As String = GenRegistry.RegGetValue("TaltaZa", "PrjGeoCod", "SrvUrl", "https://nominatim.openstreetmap.org/search?format=json&limit=1&q=[q]")
        Dim PntCnt As Integer = 0
        Do
            Dim PrmStr As New PromptStringOptions(vbLf & "DS> Address: ") : PrmStr.AllowSpaces = True
            Dim StrRes As PromptResult = ActEdt.GetString(PrmStr)
            If StrRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(StrRes.StringResult) Then Exit Do
            ' WebText returns an empty string on any failure, so a failed request is reported as
            ' an address not found.
            Dim ResTxt As String = WebText(SrvUrl.Replace("[q]", Uri.EscapeDataString(StrRes.StringResult)))
            ' The optional quote accepts a value given either as a string or as a bare number.
            ' Only the first "lat" and "lon" in the response are used.
            Dim LatMat As Match = Regex.Match(ResTxt, """lat""\s*:\s*""?(-?[\d.]+)")
            Dim LonMat As Match = Regex.Match(ResTxt, """lon""\s*:\s*""?(-?[\d.]+)")
            If Not LatMat.Success OrElse Not LonMat.Success Then
                EchoString(ActEdt, "DS> Address Not Found: " & StrRes.StringResult, True)
                ' The loop moves on to the next address rather than ending.
                Continue Do
            End If
            ' Longitude becomes X and latitude becomes Y before the point is moved into the
            ' drawing system.
            Dim DwgPnt As Point3d = FromLatLon(New Point3d(Double.Parse(LonMat.Groups(1).Value, InvCul), Double.Parse(LatMat.Groups(1).Value, InvCul), 0))
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                ' GetNext reads the drawing each time. Because the previous point was committed,
                ' numbers keep rising: with points 1 to 7 present, the next is 8.
                Dim SurPnt As New SurveyPoint With {.Point = Points.GetNext().ToString, .Location = DwgPnt, .RawDescription = StrRes.StringResult}
                ' ChkNum is False and no group is named, so the point is always added and stays
                ' ungrouped.
                Points.Add(New List(Of SurveyPoint) From {SurPnt}, False, "")
                ActTrn.Commit()
            End Using
            EchoString(ActEdt, "DS> Point Placed At " & PointText(DwgPnt), True)
            PntCnt += 1
        Loop
        EchoString(ActEdt, "DS> (" & PntCnt & ") Addresses Placed", True)
    End Sub

    ''' <summary>OpenStreetMap data of the view's box: ways as polylines and tagged nodes as points, on layers OSM-key-value</summary>
    Public Sub OsmGetData()
        SetCommandHelp(ActEdt, "")
        Dim GeoExt As Extents3d = ViewLatLon()
        Dim SrvUrl As String = GenRegistry.RegGetValue("TaltaZa", "PrjOsmImp", "SrvUrl", "https://api.openstreetmap.org/api/0.6/map?bbox=[w],[s],[e],[n]")
        ' The placeholders take the box in the order west, south, east, north, with 7 decimals.
        Dim WebUrl As String = SrvUrl.Replace("[w]", GeoExt.MinPoint.X.ToString("F7", InvCul)).Replace("[s]", GeoExt.MinPoint.Y.ToString("F7", InvCul)).
                                      Replace("[e]", GeoExt.MaxPoint.X.ToString("F7", InvCul)).Replace("[n]", GeoExt.MaxPoint.Y.ToString("F7", InvCul))
        Dim OsmDoc As New XmlDocument
        Try
            ' A failed download yields an empty string, and LoadXml throws on it. A network
            ' failure therefore also lands in the Catch.
            OsmDoc.LoadXml(WebText(WebUrl))
        Catch ex As Exception
            EchoString(ActEdt, "DS> No Map Data: " & ex.Message, True)
            Exit Sub
        End Try
        ' * Every node's position in the drawing system, by its id
        Dim NodDic As New Dictionary(Of String, Point3d)
        ' Every node is converted, tagged or not, because ways refer to their vertices by node id.
        For Each NodElm As XmlElement In OsmDoc.SelectNodes("/osm/node")
            NodDic(NodElm.GetAttribute("id")) = FromLatLon(New Point3d(Double.Parse(NodElm.GetAttribute("lon"), InvCul), Double.Parse(NodElm.GetAttribute("lat"), InvCul), 0))
        Next
        Dim PlyCnt As Integer = 0, PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            For Each WayElm As XmlElement In OsmDoc.SelectNodes("/osm/way")
                Dim PntLst As New List(Of Point3d)
                For Each RefElm As XmlElement In WayElm.SelectNodes("nd")
                    ' References to nodes that are not in the response are skipped.
                    If NodDic.ContainsKey(RefElm.GetAttribute("ref")) Then PntLst.Add(NodDic(RefElm.GetAttribute("ref")))
                Next
                ' A way with fewer than two known vertices draws nothing.
                If PntLst.Count < 2 Then Continue For
                ' A way counts as closed when it has more than two references and the first equals
                ' the last. The repeated last vertex is then dropped, since the Closed flag adds
                ' the closing segment.
                Dim IsCls As Boolean = WayElm.SelectNodes("nd").Count > 2 AndAlso
                                       WayElm.SelectNodes("nd")(0).Attributes("ref").Value = WayElm.SelectNodes("nd")(WayElm.SelectNodes("nd").Count - 1).Attributes("ref").Value
                If IsCls Then PntLst.RemoveAt(PntLst.Count - 1)
                Dim NewPly As Polyline = SupExtBlockRec.AddLwPolyline(ActSpc, PntLst, Nothing)
                NewPly.Closed = IsCls
                NewPly.Layer = OsmLayer(WayElm)
                PlyCnt += 1
            Next
            ' The XPath picks only nodes that have at least one tag. Untagged vertices of ways get
            ' no point.
            For Each NodElm As XmlElement In OsmDoc.SelectNodes("/osm/node[tag]")
                ' Every id is in NodDic, since all nodes were added before this loop.
                Dim PntOid As ObjectId = SupExtBlockRec.AddPoint(ActSpc, NodDic(NodElm.GetAttribute("id")))
                Dim NewPnt As DBPoint = ActTrn.GetObject(PntOid, OpenMode.ForWrite)
                NewPnt.Layer = OsmLayer(NodElm)
                PntCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & PlyCnt & ") Polylines, (" & PntCnt & ") Points Imported", True)
    End Sub

    ''' <summary>The layer of an OSM element by its first tag, e.g. OSM-highway-residential (made when missing)</summary>
    Private Function OsmLayer(OsmElm As XmlElement) As String
        Dim LayNam As String = "OSM"
        Dim TagElm As XmlElement = OsmElm.SelectSingleNode("tag")
        ' Only the first tag names the layer, for example OSM-highway-residential. An element
        ' without tags lands on layer OSM.
        If TagElm IsNot Nothing Then LayNam &= "-" & TagElm.GetAttribute("k") & "-" & TagElm.GetAttribute("v")
        ' Each character of the set is replaced with an underscore, so "OSM-name-A/B" becomes
        ' "OSM-name-A_B".
        LayNam = Regex.Replace(LayNam, "[<>/\\"":;?*|,=`]", "_")
        ' The layer is ensured with colour 7 every time a name is built.
        SupExtDatabase.LayerAdd(ActDbs, LayNam, 7)
        Return LayNam
    End Function

    ''' <summary>Set the view to an OpenStreetMap address (#map=zoom/lat/lon) or a typed latitude,longitude</summary>
    Public Sub OsmSetView()
        SetCommandHelp(ActEdt, "")
        Dim PrmStr As New PromptStringOptions(vbLf & "DS> Map Address or Latitude,Longitude: ") : PrmStr.AllowSpaces = True
        Dim StrRes As PromptResult = ActEdt.GetString(PrmStr)
        If StrRes.Status <> PromptStatus.OK Then Exit Sub
        ' Zoom 17 is used when a plain latitude,longitude is typed.
        Dim ZomLev As Integer = 17, LatVal As Double, LonVal As Double
        ' This matches an address fragment such as "#map=15/12.5/-3.25": zoom, then latitude, then
        ' longitude.
        Dim MapMat As Match = Regex.Match(StrRes.StringResult, "map=(\d+)/(-?[\d.]+)/(-?[\d.]+)")
        ' The whole entry must be two numbers separated by a comma, with optional spaces around
        ' them.
        Dim CrdMat As Match = Regex.Match(StrRes.StringResult, "^\s*(-?[\d.]+)\s*,\s*(-?[\d.]+)\s*$")
        If MapMat.Success Then
            ZomLev = Integer.Parse(MapMat.Groups(1).Value)
            LatVal = Double.Parse(MapMat.Groups(2).Value, InvCul) : LonVal = Double.Parse(MapMat.Groups(3).Value, InvCul)
        ElseIf CrdMat.Success Then
            LatVal = Double.Parse(CrdMat.Groups(1).Value, InvCul) : LonVal = Double.Parse(CrdMat.Groups(2).Value, InvCul)
        Else
            EchoString(ActEdt, "DS> No Coordinates In Address!", True)
            Exit Sub
        End If
        ' * The view spans the height of one tile of that zoom
        Dim TilExt As List(Of Point3d) = Project.TileExtents(Project.TileNumbers(LatVal, LonVal, ZomLev), ZomLev)
        ' The tile height is the Y difference between the first two corners returned for the tile
        ' holding the point.
        Dim TilHgt As Double = TilExt(1).Y - TilExt(0).Y
        Dim CenPnt As Point3d = FromLatLon(New Point3d(LonVal, LatVal, 0))
        ' A point one tile height north of the centre, measured in drawing units, gives the size
        ' passed to ZoomCenter.
        Dim TopPnt As Point3d = FromLatLon(New Point3d(LonVal, LatVal + TilHgt, 0))
        SupExtEditor.ZoomCenter(ActEdt, CenPnt, CenPnt.DistanceTo(TopPnt))
        EchoString(ActEdt, "DS> View Centred At " & PointText(CenPnt), True)
    End Sub

    ''' <summary>Map tiles of the view at a zoom level, downloaded to the web folder and placed as images</summary>
    Public Sub SlippyTiles()
        SetCommandHelp(ActEdt, "")
        Dim CmdNam As String = "PrjSlpTil"
        ' The default is the last zoom used; on first use it is the zoom that matches the current
        ' view.
        Dim PrmInt As New PromptIntegerOptions(vbLf & "DS> Zoom Level: ") : PrmInt.DefaultValue = GenRegistry.RegGetValue("TaltaZa", CmdNam, "ZomLev", ViewZoom())
        ' The prompt only accepts levels from 0 to 21.
        PrmInt.LowerLimit = 0 : PrmInt.UpperLimit = 21
        Dim IntRes As PromptIntegerResult = ActEdt.GetInteger(PrmInt)
        If IntRes.Status <> PromptStatus.OK Then Exit Sub
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "ZomLev", IntRes.Value)
        Dim TilWin As Project.RowColWind = Project.TileWindow(ViewLatLon(), IntRes.Value)
        ' More than 100 tiles are refused before anything is downloaded.
        If TilWin.TotCnt > 100 Then
            EchoString(ActEdt, "DS> Too Many Tiles (" & TilWin.TotCnt & "), Raise The Zoom Level!", True)
            Exit Sub
        End If
        Dim SrvUrl As String = GenRegistry.RegGetValue("TaltaZa", CmdNam, "SrvUrl", "https://tile.openstreetmap.org/[z]/[x]/[y].png")
        ' Tiles are cached in the web folder setting, or in the system temporary folder when none
        ' is set.
        Dim WebFol As String = If(GenStrings.IsValid(MapDefault.GenWebFol), MapDefault.GenWebFol, Path.GetTempPath)
        Dim TilCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            For RowCur As Integer = TilWin.RowMin To TilWin.RowMax
                For ColCur As Integer = TilWin.ColMin To TilWin.ColMax
                    ' The cache name joins a two-digit zoom, the column, the row and the extension
                    ' of the template's path. For example, zoom 5, column 17, row 11 with the
                    ' default template gives OSM-05-17-11.png. A file already present is reused.
                    Dim CacFil As String = Path.Combine(WebFol, "OSM-" & IntRes.Value.ToString("00") & "-" & ColCur & "-" & RowCur & Path.GetExtension(New Uri(SrvUrl.Replace("[", "").Replace("]", "")).AbsolutePath))
                    Try
                        ' [x] takes the column and [y] takes the row.
                        If Not File.Exists(CacFil) Then GenSystem.WebDownload(SrvUrl.Replace("[z]", IntRes.Value).Replace("[x]", ColCur).Replace("[y]", RowCur), CacFil, "", "", "")
                    Catch ex As Exception
                        EchoString(ActEdt, "DS> Tile Not Loaded: " & ex.Message, True)
                        ' A tile that fails to download is reported and skipped; the remaining
                        ' tiles are still placed.
                        Continue For
                    End Try
                    ' * Lower-left and upper-right corners of the tile in the drawing system
                    Dim CrnLst As List(Of Point3d) = Project.TileExtents(RowCur, ColCur, IntRes.Value)
                    Dim LowLft As Point3d = FromLatLon(CrnLst(0)), UppRgt As Point3d = FromLatLon(CrnLst(2))
                    Dim ImgDef As RasterImageDef = ImageLoad(ActDbs, CacFil, Path.GetFileNameWithoutExtension(CacFil))
                    ' The image height and width come from the corner differences in drawing
                    ' units, passed height first.
                    SupExtBlockRec.AddImage(ActSpc, ImgDef, LowLft, UppRgt.Y - LowLft.Y, UppRgt.X - LowLft.X)
                    TilCnt += 1
                Next
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & TilCnt & ") Tiles Placed, Zoom " & IntRes.Value, True)
    End Sub

    '**** GTFS

    ''' <summary>Survey points as stops.txt and polylines as shapes.txt of a GTFS zip</summary>
    Public Sub GtfsExport()
        SetCommandHelp(ActEdt, "")
        Dim PrmStr As New PromptStringOptions(vbLf & "DS> GTFS File: ") : PrmStr.AllowSpaces = True
        Dim StrRes As PromptResult = ActEdt.GetString(PrmStr)
        If StrRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(StrRes.StringResult) Then Exit Sub
        ActEdt.WriteMessage(vbLf & "DS> Select Points and Polylines ...")
        ' Only block references and lightweight polylines can be picked.
        Dim SelFlt As New SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, "INSERT,LWPOLYLINE")})
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim StpTxt As New StringBuilder("stop_id,stop_name,stop_lat,stop_lon" & vbCrLf)
        Dim ShpTxt As New StringBuilder("shape_id,shape_pt_lat,shape_pt_lon,shape_pt_sequence" & vbCrLf)
        Dim StpCnt As Integer = 0, ShpCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = ActTrn.GetObject(EntOid, OpenMode.ForRead)
                ' Block references that hold no survey point are skipped.
                If TypeOf CurEnt Is BlockReference Then
                    Dim SurPnt As SurveyPoint = Points.Block2Survey(CurEnt)
                    If SurPnt Is Nothing Then Continue For
                    Dim GeoPnt As Point3d = ToLatLon(SurPnt.Location)
                    ' The point name becomes stop_id and the raw description becomes stop_name,
                    ' both passed through CsvText. Latitude comes before longitude, each with 7
                    ' decimals.
                    StpTxt.Append(CsvText(SurPnt.Point) & "," & CsvText(SurPnt.RawDescription) & "," & GeoPnt.Y.ToString("F7", InvCul) & "," & GeoPnt.X.ToString("F7", InvCul) & vbCrLf)
                    StpCnt += 1
                ElseIf TypeOf CurEnt Is Polyline Then
                    Dim CurPly As Polyline = CurEnt
                    ' Every selected polyline counts as a shape, even one without vertices.
                    ShpCnt += 1
                    For VtxIdx As Integer = 0 To CurPly.NumberOfVertices - 1
                        Dim GeoPnt As Point3d = ToLatLon(CurPly.GetPoint3dAt(VtxIdx))
                        ' The polyline's handle is the shape_id, so each polyline gets its own id.
                        ' Sequence numbers start at 1.
                        ShpTxt.Append(CurPly.Handle.ToString & "," & GeoPnt.Y.ToString("F7", InvCul) & "," & GeoPnt.X.ToString("F7", InvCul) & "," & (VtxIdx + 1) & vbCrLf)
                    Next
                End If
            Next
        End Using
        Dim FilNam As String = StrRes.StringResult
        ' The file is deleted first because ZipFile.Open in Create mode throws when the file
        ' already exists.
        If File.Exists(FilNam) Then File.Delete(FilNam)
        Using ZipArc As ZipArchive = ZipFile.Open(FilNam, ZipArchiveMode.Create)
            For Each EntPair In {New KeyValuePair(Of String, String)("stops.txt", StpTxt.ToString), New KeyValuePair(Of String, String)("shapes.txt", ShpTxt.ToString)}
                ' Each entry is written through a StreamWriter, which uses UTF-8 by default.
                Using ZipWrt As New StreamWriter(ZipArc.CreateEntry(EntPair.Key).Open)
                    ZipWrt.Write(EntPair.Value)
                End Using
            Next
        End Using
        EchoString(ActEdt, "DS> (" & StpCnt & ") Stops, (" & ShpCnt & ") Shapes Exported", True)
    End Sub

    ''' <summary>A GTFS zip's stops as survey points and its shapes as polylines</summary>
    Public Sub GtfsImport()
        SetCommandHelp(ActEdt, "")
        Dim PrmStr As New PromptStringOptions(vbLf & "DS> GTFS File: ") : PrmStr.AllowSpaces = True
        Dim StrRes As PromptResult = ActEdt.GetString(PrmStr)
        If StrRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(StrRes.StringResult) Then Exit Sub
        If Not File.Exists(StrRes.StringResult) Then
            EchoString(ActEdt, "DS> File Not Found: " & StrRes.StringResult, True)
            Exit Sub
        End If
        ' Shapes are keyed by id, and their vertices by sequence number in a sorted dictionary.
        ' Rows arriving as 3, 1, 2 therefore yield vertices 1, 2, 3, and a repeated sequence
        ' number keeps the last row.
        Dim StpLst As New List(Of SurveyPoint), ShpDic As New SortedDictionary(Of String, SortedDictionary(Of Integer, Point3d))
        Using ZipArc As ZipArchive = ZipFile.OpenRead(StrRes.StringResult)
            For Each CurRow As Dictionary(Of String, String) In CsvRows(ZipArc, "stops.txt")
                Dim GeoPnt As New Point3d(Double.Parse(CurRow("stop_lon"), InvCul), Double.Parse(CurRow("stop_lat"), InvCul), 0)
                ' stop_name is optional. The stop id, latitude and longitude columns are read
                ' directly.
                StpLst.Add(New SurveyPoint With {.Point = CurRow("stop_id"), .Location = FromLatLon(GeoPnt), .RawDescription = If(CurRow.ContainsKey("stop_name"), CurRow("stop_name"), "")})
            Next
            For Each CurRow As Dictionary(Of String, String) In CsvRows(ZipArc, "shapes.txt")
                If Not ShpDic.ContainsKey(CurRow("shape_id")) Then ShpDic.Add(CurRow("shape_id"), New SortedDictionary(Of Integer, Point3d))
                Dim GeoPnt As New Point3d(Double.Parse(CurRow("shape_pt_lon"), InvCul), Double.Parse(CurRow("shape_pt_lat"), InvCul), 0)
                ShpDic(CurRow("shape_id"))(Integer.Parse(CurRow("shape_pt_sequence"))) = FromLatLon(GeoPnt)
            Next
        End Using
        Dim AddCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' With ChkNum True, a stop whose id the drawing already has, or one repeated in the
            ' file, is skipped. AddCnt counts only the stops added.
            AddCnt = Points.Add(StpLst, True, "").Count
            For Each ShpItm In ShpDic
                ' A shape with a single vertex is not drawn, yet it still counts in the message
                ' below.
                If ShpItm.Value.Count > 1 Then SupExtBlockRec.AddLwPolyline(ActSpc, ShpItm.Value.Values.ToList, Nothing)
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & AddCnt & ") Stops, (" & ShpDic.Count & ") Shapes Imported", True)
    End Sub

    ''' <summary>The rows of a CSV entry of a zip by its header names (none when the entry is missing)</summary>
    Private Function CsvRows(ZipArc As ZipArchive, EntNam As String) As List(Of Dictionary(Of String, String))
        CsvRows = New List(Of Dictionary(Of String, String))
        Dim ZipEnt As ZipArchiveEntry = ZipArc.GetEntry(EntNam)
        If ZipEnt Is Nothing Then Exit Function
        ' TextFieldParser reads the entry stream directly and handles quoted fields containing
        ' commas.
        Using ZipRdr As New Microsoft.VisualBasic.FileIO.TextFieldParser(ZipEnt.Open)
            ZipRdr.SetDelimiters(",") : ZipRdr.HasFieldsEnclosedInQuotes = True
            ' The first row gives the column names.
            Dim HdrLst As String() = ZipRdr.ReadFields
            Do Until ZipRdr.EndOfData
                Dim FldLst As String() = ZipRdr.ReadFields
                Dim CurRow As New Dictionary(Of String, String)
                ' Only as many fields as both the header and the row have are kept. A short row
                ' simply lacks the later keys.
                For FldIdx As Integer = 0 To Math.Min(HdrLst.Length, FldLst.Length) - 1
                    ' Header names are trimmed; values are kept as they are.
                    CurRow(HdrLst(FldIdx).Trim) = FldLst(FldIdx)
                Next
                CsvRows.Add(CurRow)
            Loop
        End Using
    End Function

    Private Function CsvText(TxtStr As String) As String
        ' A value with a comma or quote is wrapped in quotes with inner quotes doubled, so a"b,c
        ' becomes "a""b,c".
        If TxtStr.Contains(",") OrElse TxtStr.Contains("""") Then Return """" & TxtStr.Replace("""", """""") & """"
        Return TxtStr
    End Function

    '**** EXTERNAL DRAWINGS

    ''' <summary>The folder of external drawings and whether its subfolders count, as PrjDwgHar uses them</summary>
    Public Sub SetExternalDwgs()
        SetCommandHelp(ActEdt, "")
        Dim CmdNam As String = "PrjDwgHar"
        ' The saved folder is shown as the default, and an empty answer keeps it.
        Dim PrmStr As New PromptStringOptions(vbLf & "DS> External Drawing Folder <" & GenRegistry.RegGetValue("TaltaZa", CmdNam, "DwgFol", "") & ">: ") : PrmStr.AllowSpaces = True
        Dim StrRes As PromptResult = ActEdt.GetString(PrmStr)
        If StrRes.Status <> PromptStatus.OK Then Exit Sub
        Dim FolNam As String = If(GenStrings.IsValid(StrRes.StringResult), StrRes.StringResult, GenRegistry.RegGetValue("TaltaZa", CmdNam, "DwgFol", ""))
        ' A folder that does not exist is refused before anything is saved.
        If Not Directory.Exists(FolNam) Then
            EchoString(ActEdt, "DS> Folder Not Found: " & FolNam, True)
            Exit Sub
        End If
        Dim PrmKey As New PromptKeywordOptions(vbLf & "DS> Include Subfolders:")
        ' The last choice is offered as the default keyword.
        PrmKey.Keywords.Add("Yes") : PrmKey.Keywords.Add("No") : PrmKey.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", CmdNam, "SubFol", "No")
        Dim KeyRes As PromptResult = ActEdt.GetKeywords(PrmKey)
        If KeyRes.Status <> PromptStatus.OK AndAlso KeyRes.Status <> PromptStatus.Keyword Then Exit Sub
        ' Both values are saved only after the folder has been found and the keyword answered.
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "DwgFol", FolNam)
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "SubFol", KeyRes.StringResult)
        EchoString(ActEdt, "DS> External Drawings: " & FolNam & If(KeyRes.StringResult = "Yes", " (With Subfolders)", ""), True)
    End Sub

    '**** SHARED

    ''' <summary>The view's box in longitude (X) and latitude (Y)</summary>
    Public Function ViewLatLon() As Extents3d
        Dim GeoExt As New Extents3d
        For Each CrnPnt As Point3d In ToLatLon(CurrWindow(ActEdt))
            GeoExt.AddPoint(CrnPnt)
        Next
        Return GeoExt
    End Function

    ''' <summary>The web map zoom level whose tile is about the view's height</summary>
    Private Function ViewZoom() As Integer
        Dim GeoExt As Extents3d = ViewLatLon()
        ' The latitude span is floored at 1e-7 so the logarithm below never divides by zero.
        Dim LatHgt As Double = Math.Max(GeoExt.MaxPoint.Y - GeoExt.MinPoint.Y, 0.0000001)
        ' The zoom is Floor(log2(170 / span)), limited to 0–19. A span of 0.5° gives log2(340) ≈
        ' 8.4, so zoom 8.
        Return Math.Max(0, Math.Min(19, CInt(Math.Floor(Math.Log(170 / LatHgt, 2)))))
    End Function

    ''' <summary>The text answered to a web address (fetched through a temporary file)</summary>
    Public Function WebText(WebUrl As String) As String
        ' GetTempFileName creates an empty file with a unique name for the download.
        Dim TmpFil As String = Path.GetTempFileName
        Try
            GenSystem.WebDownload(WebUrl, TmpFil, "", "", "")
            Return File.ReadAllText(TmpFil)
        Catch ex As Exception
            ' Any failure returns an empty string, which callers treat as no data.
            Return ""
        Finally
            ' The temporary file is removed whether the download succeeded or not.
            File.Delete(TmpFil)
        End Try
    End Function

    ''' <summary>"X,Y,Z" as the command line takes a point</summary>
    Public Function PointText(CurPnt As Point3d) As String
        ' Coordinates are written with invariant decimals and no fixed number of places.
        Return CurPnt.X.ToString(InvCul) & "," & CurPnt.Y.ToString(InvCul) & "," & CurPnt.Z.ToString(InvCul)
    End Function

    ''' <summary>A point read from "X,Y[,Z]"</summary>
    Private Function ParsePoint(PntStr As String, ByRef NewPnt As Point3d) As Boolean
        Dim CrdLst As String() = PntStr.Split(","c)
        ' The array has three elements, 0 to 2, so an omitted Z stays 0.
        Dim CrdVal(2) As Double
        ' Only two or three parts are accepted: "10,20" gives (10, 20, 0), while "10" or
        ' "10,20,30,40" is rejected.
        If CrdLst.Length < 2 OrElse CrdLst.Length > 3 Then Return False
        For CrdIdx As Integer = 0 To CrdLst.Length - 1
            If Not Double.TryParse(CrdLst(CrdIdx).Trim, NumberStyles.Float, InvCul, CrdVal(CrdIdx)) Then Return False
        Next
        NewPnt = New Point3d(CrdVal(0), CrdVal(1), CrdVal(2))
        Return True
    End Function

End Module
