' Stand-in for the web services the TaltaZa code calls (map tile servers and terrain elevation
' tiles), written for the TaltaZa project. It is not any provider's code: a small HTTP server on
' 127.0.0.1 that computes every answer from the request.
'   /tile/Z/Y/X.EXT       a 256x256 map tile (png, jpg) drawn for that tile: its numbers on a
'                         colour taken from them; also /tile/Z/X/Y?order=xy
'   /terrarium/Z/X/Y.png  a terrain tile in the Terrarium encoding (elevation = R*256 + G + B/256
'                         - 32768), each pixel's elevation computed from its position by Elevation
'   /wms?REQUEST=GetMap&BBOX=minx,miny,maxx,maxy&WIDTH=W&HEIGHT=H  a WMS map (png) of that size
'                         drawn for the box: its numbers on a colour taken from them
' Start: "mono WebServices.exe [PORT]" (prints the base address, runs until end of input), or
' StubServer.Start() in a test (a free port).

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Net
Imports System.Net.Sockets

Namespace WebServices

    Public Class StubServer
        Implements IDisposable

        Private ReadOnly WebLsn As HttpListener
        Public ReadOnly Property BaseUrl As String

        Private Sub New(PrtNum As Integer)
            BaseUrl = "http://127.0.0.1:" & PrtNum & "/"
            WebLsn = New HttpListener
            WebLsn.Prefixes.Add(BaseUrl)
            WebLsn.Start()
            WebLsn.BeginGetContext(AddressOf OnRequest, Nothing)
        End Sub

        ''' <summary>Starts a server on a port (0: a free one).</summary>
        Public Shared Function Start(Optional PrtNum As Integer = 0) As StubServer
            If PrtNum = 0 Then
                Dim TcpLsn As New TcpListener(IPAddress.Loopback, 0)
                TcpLsn.Start()
                PrtNum = CType(TcpLsn.LocalEndpoint, IPEndPoint).Port
                TcpLsn.Stop()
            End If
            Return New StubServer(PrtNum)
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
            Using WebSrv As StubServer = StubServer.Start(If(Args.Length > 0, Integer.Parse(Args(0)), 0))
                Console.WriteLine(WebSrv.BaseUrl)
                Console.In.ReadToEnd()
            End Using
            Return 0
        End Function
    End Module

End Namespace
