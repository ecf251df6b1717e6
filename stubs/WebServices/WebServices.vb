' Stand-in for the web services the TaltaZa code calls (map tile servers and terrain elevation
' tiles), written for the TaltaZa project. It is not any provider's code: a small HTTP server on
' 127.0.0.1 that computes every answer from the request.
'   /tile/Z/Y/X.EXT       a 256x256 map tile (png, jpg) drawn for that tile: its numbers on a
'                         colour taken from them; also /tile/Z/X/Y?order=xy
'   /terrarium/Z/X/Y.png  a terrain tile in the Terrarium encoding (elevation = R*256 + G + B/256
'                         - 32768), each pixel's elevation computed from its position by Elevation
'   /wms?REQUEST=GetMap&BBOX=minx,miny,maxx,maxy&WIDTH=W&HEIGHT=H  a WMS map (png) of that size
'                         drawn for the box: its numbers on a colour taken from them
' and, from a data file it is given (geocoding, place names and map data; lines, | separated:
' ADDRESS|text|lat|lon, PLACE|name|class|lat|lon, FEATURE|key=value|lat,lon lat,lon ...):
'   /search?q=TEXT        the addresses containing the text, as a JSON list of lat, lon, display_name
'   /searchJSON?name_startsWith=N&west=&south=&east=&north=   the places in the box whose name
'                         starts with N, as {"geonames":[{name, fcl, lat, lng}]}
'   /api/0.6/map?bbox=W,S,E,N  the features with a point in the box as OSM XML (a feature of one
'                         point is a tagged node, of more a way over untagged nodes)
' Start: "mono WebServices.exe [PORT [DATAFILE]]" (prints the base address, runs until end of
' input), or StubServer.Start(0, DATAFILE) in a test (a free port).

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Net
Imports System.Net.Sockets

Namespace WebServices

    Public Class StubServer
        Implements IDisposable

        Private ReadOnly WebLsn As HttpListener
        Public ReadOnly Property BaseUrl As String
        Private ReadOnly DatLin As New List(Of String())

        Private Sub New(PrtNum As Integer, DatFil As String)
            If DatFil <> "" Then
                For Each CurLin As String In IO.File.ReadAllLines(DatFil)
                    If CurLin.Trim <> "" AndAlso Not CurLin.StartsWith("#") Then DatLin.Add(CurLin.Split("|"c))
                Next
            End If
            BaseUrl = "http://127.0.0.1:" & PrtNum & "/"
            WebLsn = New HttpListener
            WebLsn.Prefixes.Add(BaseUrl)
            WebLsn.Start()
            WebLsn.BeginGetContext(AddressOf OnRequest, Nothing)
        End Sub

        ''' <summary>Starts a server on a port (0: a free one).</summary>
        Public Shared Function Start(Optional PrtNum As Integer = 0, Optional DatFil As String = "") As StubServer
            If PrtNum = 0 Then
                Dim TcpLsn As New TcpListener(IPAddress.Loopback, 0)
                TcpLsn.Start()
                PrtNum = CType(TcpLsn.LocalEndpoint, IPEndPoint).Port
                TcpLsn.Stop()
            End If
            Return New StubServer(PrtNum, DatFil)
        End Function

        ''' <summary>The made-up ground height in metres at a longitude and latitude.</summary>
        Public Shared Function Elevation(LonDeg As Double, LatDeg As Double) As Double
            Return 100 + 10 * Math.Sin(LonDeg * 100) + 10 * Math.Cos(LatDeg * 100)
        End Function

        Private Sub OnRequest(AsyRes As IAsyncResult)
            Dim WebCtx As HttpListenerContext
            Try
                WebCtx = WebLsn.EndGetContext(AsyRes)
                WebLsn.BeginGetContext(AddressOf OnRequest, Nothing)
            Catch ex As Exception
                Exit Sub
            End Try
            Try
                Dim ResByt As Byte() = Nothing, ResTyp As String = "text/plain"
                Dim PthLst As String() = WebCtx.Request.Url.AbsolutePath.Trim("/"c).Split("/"c)
                If PthLst.Length = 4 AndAlso (PthLst(0) = "tile" OrElse PthLst(0) = "terrarium") Then
                    Dim ExtNam As String = IO.Path.GetExtension(PthLst(3)).TrimStart("."c).ToLowerInvariant
                    Dim ZomLev As Integer = Integer.Parse(PthLst(1))
                    Dim ColNum As Integer, RowNum As Integer
                    If PthLst(0) = "terrarium" OrElse WebCtx.Request.QueryString("order") = "xy" Then
                        ColNum = Integer.Parse(PthLst(2)) : RowNum = Integer.Parse(IO.Path.GetFileNameWithoutExtension(PthLst(3)))
                    Else
                        RowNum = Integer.Parse(PthLst(2)) : ColNum = Integer.Parse(IO.Path.GetFileNameWithoutExtension(PthLst(3)))
                    End If
                    Using TilBmp As Bitmap = If(PthLst(0) = "tile", MapTile(ZomLev, ColNum, RowNum), TerrainTile(ZomLev, ColNum, RowNum))
                        Using MemStm As New IO.MemoryStream
                            TilBmp.Save(MemStm, If(ExtNam = "jpg" OrElse ExtNam = "jpeg", ImageFormat.Jpeg, ImageFormat.Png))
                            ResByt = MemStm.ToArray
                        End Using
                    End Using
                    ResTyp = If(ExtNam = "jpg" OrElse ExtNam = "jpeg", "image/jpeg", "image/png")
                ElseIf PthLst(0) = "wms" AndAlso String.Equals(WebCtx.Request.QueryString("REQUEST"), "GetMap", StringComparison.OrdinalIgnoreCase) Then
                    Using MapBmp As Bitmap = WmsMap(WebCtx.Request.QueryString("BBOX"), Integer.Parse(WebCtx.Request.QueryString("WIDTH")), Integer.Parse(WebCtx.Request.QueryString("HEIGHT")))
                        Using MemStm As New IO.MemoryStream
                            MapBmp.Save(MemStm, ImageFormat.Png)
                            ResByt = MemStm.ToArray
                        End Using
                    End Using
                    ResTyp = "image/png"
                End If
                Dim QryVal As Specialized.NameValueCollection = WebCtx.Request.QueryString
                Dim DatTxt As String = Nothing
                Select Case WebCtx.Request.Url.AbsolutePath.Trim("/"c)
                    Case "search" : DatTxt = Addresses(If(QryVal("q"), "")) : ResTyp = "application/json"
                    Case "searchJSON" : DatTxt = Places(If(QryVal("name_startsWith"), ""), Num(QryVal("west")), Num(QryVal("south")), Num(QryVal("east")), Num(QryVal("north"))) : ResTyp = "application/json"
                    Case "api/0.6/map"
                        Dim BoxVal As Double() = If(QryVal("bbox"), "0,0,0,0").Split(","c).Select(AddressOf Num).ToArray
                        DatTxt = MapData(BoxVal(0), BoxVal(1), BoxVal(2), BoxVal(3)) : ResTyp = "text/xml"
                End Select
                If DatTxt IsNot Nothing Then ResByt = System.Text.Encoding.UTF8.GetBytes(DatTxt)
                If ResByt Is Nothing Then
                    WebCtx.Response.StatusCode = 404
                    ResByt = System.Text.Encoding.ASCII.GetBytes("not found")
                End If
                WebCtx.Response.ContentType = ResTyp
                WebCtx.Response.ContentLength64 = ResByt.Length
                WebCtx.Response.OutputStream.Write(ResByt, 0, ResByt.Length)
            Catch ex As Exception
                WebCtx.Response.StatusCode = 500
            Finally
                WebCtx.Response.Close()
            End Try
        End Sub

        Private Shared Function Num(NumTxt As String) As Double
            Return Double.Parse(If(NumTxt, "0"), Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Function JsonText(TxtVal As String) As String
            Return """" & TxtVal.Replace("\", "\\").Replace("""", "\""") & """"
        End Function

        ''' <summary>The addresses containing the text (case ignored), as the geocoding service lists them.</summary>
        Private Function Addresses(QryTxt As String) As String
            Dim ResLst As New List(Of String)
            For Each DatFld As String() In DatLin.Where(Function(F) F(0) = "ADDRESS" AndAlso QryTxt.Trim <> "" AndAlso F(1).IndexOf(QryTxt.Trim, StringComparison.OrdinalIgnoreCase) >= 0)
                ResLst.Add("{""lat"":" & JsonText(DatFld(2)) & ",""lon"":" & JsonText(DatFld(3)) & ",""display_name"":" & JsonText(DatFld(1)) & "}")
            Next
            Return "[" & String.Join(",", ResLst) & "]"
        End Function

        ''' <summary>The places in a box whose name starts with the text, as the place name service lists them.</summary>
        Private Function Places(NamTxt As String, WstVal As Double, SthVal As Double, EstVal As Double, NthVal As Double) As String
            Dim ResLst As New List(Of String)
            For Each DatFld As String() In DatLin.Where(Function(F) F(0) = "PLACE" AndAlso F(1).StartsWith(NamTxt, StringComparison.OrdinalIgnoreCase))
                Dim LatVal As Double = Num(DatFld(3)), LonVal As Double = Num(DatFld(4))
                If LatVal < SthVal OrElse LatVal > NthVal OrElse LonVal < WstVal OrElse LonVal > EstVal Then Continue For
                ResLst.Add("{""name"":" & JsonText(DatFld(1)) & ",""fcl"":" & JsonText(DatFld(2)) & ",""lat"":" & JsonText(DatFld(3)) & ",""lng"":" & JsonText(DatFld(4)) & "}")
            Next
            Return "{""totalResultsCount"":" & ResLst.Count & ",""geonames"":[" & String.Join(",", ResLst) & "]}"
        End Function

        ''' <summary>The features with a point in the box, as OSM XML.</summary>
        Private Function MapData(WstVal As Double, SthVal As Double, EstVal As Double, NthVal As Double) As String
            Dim NodTxt As New System.Text.StringBuilder, WayTxt As New System.Text.StringBuilder
            Dim NodNum As Integer = 0, WayNum As Integer = 0
            For Each DatFld As String() In DatLin.Where(Function(F) F(0) = "FEATURE")
                Dim PntLst As Double()() = DatFld(2).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(P) P.Split(","c).Select(AddressOf Num).ToArray).ToArray
                If Not PntLst.Any(Function(P) P(0) >= SthVal AndAlso P(0) <= NthVal AndAlso P(1) >= WstVal AndAlso P(1) <= EstVal) Then Continue For
                Dim TagTxt As String() = DatFld(1).Split("="c)
                Dim TagElm As String = "<tag k=""" & System.Security.SecurityElement.Escape(TagTxt(0)) & """ v=""" & System.Security.SecurityElement.Escape(If(TagTxt.Length > 1, TagTxt(1), "")) & """/>"
                Dim RefLst As New List(Of Integer)
                For Each CurPnt As Double() In PntLst
                    NodNum += 1 : RefLst.Add(NodNum)
                    NodTxt.Append("<node id=""" & NodNum & """ lat=""" & CurPnt(0).ToString(Globalization.CultureInfo.InvariantCulture) & """ lon=""" & CurPnt(1).ToString(Globalization.CultureInfo.InvariantCulture) & """" &
                                  If(PntLst.Length = 1, ">" & TagElm & "</node>", "/>"))
                Next
                If PntLst.Length > 1 Then
                    WayNum += 1
                    WayTxt.Append("<way id=""" & WayNum & """>" & String.Concat(RefLst.Select(Function(R) "<nd ref=""" & R & """/>")) & TagElm & "</way>")
                End If
            Next
            Return "<?xml version=""1.0"" encoding=""UTF-8""?><osm version=""0.6"" generator=""stand-in"">" & NodTxt.ToString & WayTxt.ToString & "</osm>"
        End Function

        ''' <summary>A map tile showing its numbers on a colour from them.</summary>
        Private Shared Function MapTile(ZomLev As Integer, ColNum As Integer, RowNum As Integer) As Bitmap
            Dim TilBmp As New Bitmap(256, 256)
            Using TilGrf As Graphics = Graphics.FromImage(TilBmp)
                TilGrf.Clear(Color.FromArgb(255, (ColNum * 37) Mod 256, (RowNum * 59) Mod 256, (ZomLev * 17) Mod 256))
                TilGrf.DrawRectangle(Pens.Black, 0, 0, 255, 255)
                Using TxtFnt As New Font(FontFamily.GenericSansSerif, 14)
                    TilGrf.DrawString(ZomLev & "/" & ColNum & "/" & RowNum, TxtFnt, Brushes.Black, 10, 10)
                End Using
            End Using
            Return TilBmp
        End Function

        ''' <summary>A WMS map of a size showing its box on a colour from it.</summary>
        Private Shared Function WmsMap(BoxTxt As String, PixWid As Integer, PixHgt As Integer) As Bitmap
            Dim MapBmp As New Bitmap(PixWid, PixHgt)
            Using MapGrf As Graphics = Graphics.FromImage(MapBmp)
                Dim BoxHsh As Integer = Math.Abs(If(BoxTxt, "").GetHashCode)
                MapGrf.Clear(Color.FromArgb(255, BoxHsh Mod 256, (BoxHsh \ 256) Mod 256, (BoxHsh \ 65536) Mod 256))
                MapGrf.DrawRectangle(Pens.Black, 0, 0, PixWid - 1, PixHgt - 1)
                Using TxtFnt As New Font(FontFamily.GenericSansSerif, 10)
                    MapGrf.DrawString(BoxTxt, TxtFnt, Brushes.Black, 4, 4)
                End Using
            End Using
            Return MapBmp
        End Function

        ''' <summary>A terrain tile in the Terrarium encoding.</summary>
        Private Shared Function TerrainTile(ZomLev As Integer, ColNum As Integer, RowNum As Integer) As Bitmap
            Dim TilBmp As New Bitmap(256, 256, PixelFormat.Format24bppRgb)
            Dim TilCnt As Double = 2 ^ ZomLev
            For PixRow As Integer = 0 To 255
                Dim MerY As Double = Math.PI * (1 - 2 * (RowNum + (PixRow + 0.5) / 256) / TilCnt)
                Dim LatDeg As Double = Math.Atan(Math.Sinh(MerY)) * 180 / Math.PI
                For PixCol As Integer = 0 To 255
                    Dim LonDeg As Double = (ColNum + (PixCol + 0.5) / 256) / TilCnt * 360 - 180
                    Dim EncVal As Double = Elevation(LonDeg, LatDeg) + 32768
                    Dim RedVal As Integer = CInt(Math.Floor(EncVal / 256))
                    Dim GrnVal As Integer = CInt(Math.Floor(EncVal)) Mod 256
                    Dim BluVal As Integer = CInt(Math.Floor((EncVal - Math.Floor(EncVal)) * 256))
                    TilBmp.SetPixel(PixCol, PixRow, Color.FromArgb(RedVal, GrnVal, BluVal))
                Next
            Next
            Return TilBmp
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            WebLsn.Close()
        End Sub
    End Class

    Public Module Program
        Public Function Main(Args As String()) As Integer
            If Args.Length > 1 AndAlso Args(0) = "gps" Then
                Using GpsRcv As GpsReceiver = GpsReceiver.Start(Args(1), If(Args.Length > 2, Integer.Parse(Args(2)), 0))
                    Console.WriteLine("127.0.0.1:" & GpsRcv.Port)
                    Console.In.ReadToEnd()
                End Using
                Return 0
            End If
            Using WebSrv As StubServer = StubServer.Start(If(Args.Length > 0, Integer.Parse(Args(0)), 0), If(Args.Length > 1, Args(1), ""))
                Console.WriteLine(WebSrv.BaseUrl)
                Console.In.ReadToEnd()
            End Using
            Return 0
        End Function
    End Module

End Namespace
