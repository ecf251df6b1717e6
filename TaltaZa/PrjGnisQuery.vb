Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Place names near the view from the place name service (address in the setting SrvUrl of
''' PrjGnsQue: [q] the name's start, [w] [s] [e] [n] the view's box in degrees); the rows chosen
''' are placed as position markers.
''' </summary>
Public Class PrjGnisQuery

    ''' <summary>
    ''' Registry section holding the service address setting.
    ''' </summary>
    Private Const CmdNam As String = "PrjGnsQue"
    Private ReadOnly InvCul As CultureInfo = CultureInfo.InvariantCulture

    Private Sub BtnQry_Click(sender As Object, e As EventArgs) Handles BtnQry.Click
        ' The stored address is used as a template; the text here is the fallback when the setting
        ' is absent.
        Dim SrvUrl As String = GenRegistry.RegGetValue("TaltaZa", CmdNam, "SrvUrl", "http://api.geonames.org/searchJSON?name_startsWith=[q]&west=[w]&south=[s]&east=[e]&north=[n]&username=demo")
        ' The view's box is in degrees with X as longitude and Y as latitude, so the minimum
        ' corner gives west and south and the maximum gives east and north.
        Dim GeoExt As Extents3d = PrjCmdUtils.ViewLatLon()
        ' The name is escaped so spaces or "&" cannot break the query. Coordinates use seven
        ' decimals and the invariant culture, so the separator is "." in any locale.
        Dim WebUrl As String = SrvUrl.Replace("[q]", Uri.EscapeDataString(PlcNam.Text.Trim)).
                                      Replace("[w]", GeoExt.MinPoint.X.ToString("F7", InvCul)).Replace("[s]", GeoExt.MinPoint.Y.ToString("F7", InvCul)).
                                      Replace("[e]", GeoExt.MaxPoint.X.ToString("F7", InvCul)).Replace("[n]", GeoExt.MaxPoint.Y.ToString("F7", InvCul))
        ResGrd.Rows.Clear()
        ' * One JSON object per place: its name, feature class, lat and lng
        For Each PlcMat As Match In Regex.Matches(PrjCmdUtils.WebText(WebUrl), "\{[^{}]*""name""[^{}]*\}")
            ' The cell order (name, class, lat, lng) must match the grid columns ColNam, ColCls,
            ' ColLat and ColLon that BtnIns_Click reads back.
            ResGrd.Rows.Add(JsonValue(PlcMat.Value, "name"), JsonValue(PlcMat.Value, "fcl"), JsonValue(PlcMat.Value, "lat"), JsonValue(PlcMat.Value, "lng"))
        Next
        EchoString(ActEdt, "DS> (" & ResGrd.Rows.Count & ") Places Found", True)
    End Sub

    Private Shared Function JsonValue(ObjTxt As String, KeyNam As String) As String
        ' The key is followed by either a quoted string without inner quotes or a bare run of
        ' digits, minus signs and dots; both branches fill group v. "lat":"47.5" and "lat":47.5
        ' both give 47.5, and a missing key gives "".
        Dim ValMat As Match = Regex.Match(ObjTxt, """" & KeyNam & """\s*:\s*(""(?<v>[^""]*)""|(?<v>[-\d.]+))")
        Return If(ValMat.Success, ValMat.Groups("v").Value, "")
    End Function

    Private Sub BtnIns_Click(sender As Object, e As EventArgs) Handles BtnIns.Click
        Dim RowLst As List(Of DataGridViewRow) = ResGrd.SelectedRows.Cast(Of DataGridViewRow).ToList
        ' With no row selected, every row is placed.
        If RowLst.Count = 0 Then RowLst = ResGrd.Rows.Cast(Of DataGridViewRow).ToList
        Dim MrkCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' Sorting by index places markers in grid order rather than in the order the rows were
            ' selected.
            For Each CurRow As DataGridViewRow In RowLst.OrderBy(Function(GrdRow) GrdRow.Index)
                Dim LatVal As Double, LonVal As Double
                ' Rows whose latitude or longitude does not parse are passed over and not counted.
                If Not Double.TryParse(CStr(CurRow.Cells(ColLat.Index).Value), NumberStyles.Float, InvCul, LatVal) OrElse
                   Not Double.TryParse(CStr(CurRow.Cells(ColLon.Index).Value), NumberStyles.Float, InvCul, LonVal) Then Continue For
                Dim MrkDat As New GeoMarker.MarkerData
                ' The point is built with longitude as X and latitude as Y, the order FromLatLon
                ' is given.
                MrkDat.InsPnt = FromLatLon(New Point3d(LonVal, LatVal, 0))
                MrkDat.TxtStr = CStr(CurRow.Cells(ColNam.Index).Value)
                MrkDat.NotStr = CStr(CurRow.Cells(ColCls.Index).Value)
                GeoMarker.Add(MrkDat)
                MrkCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & MrkCnt & ") Place Names Placed", True)
    End Sub

End Class
