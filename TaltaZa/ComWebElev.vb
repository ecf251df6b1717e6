Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Ground elevations from the web: terrain tiles in the Terrarium encoding (elevation in metres
''' = R * 256 + G + B / 256 - 32768), fetched for the web-map tiles covering an area. The tile
''' address is a template with [z], [x] and [y], kept in the setting TaltaZa\ComWebElev\SrvUrl.
''' </summary>
Public Class ComWebElev

    ''' <summary>Elevation sources; None takes the address of the setting</summary>
    Public Enum WebProvider
        None = 0
        Terrarium = 1
    End Enum

    Private Const TerUrl As String = "https://s3.amazonaws.com/elevation-tiles-prod/terrarium/[z]/[x]/[y].png"
    ''' <summary>Pixels between two sampled points of a tile (a tile is 256 pixels wide)</summary>
    Private Const PixStp As Integer = 16

    Private SrvUrl As String

    Public Sub New(WebPrv As WebProvider)
        Select Case WebPrv
            Case WebProvider.Terrarium
                SrvUrl = TerUrl
            Case Else
                SrvUrl = GenRegistry.RegGetValue("TaltaZa", "ComWebElev", "SrvUrl", TerUrl)
        End Select
    End Sub

    ''' <summary>
    ''' Points (X longitude, Y latitude, Z elevation) on a regular grid of tile pixels inside
    ''' lat/lon extents, from the terrain tiles of a zoom level covering them.
    ''' </summary>
    Public Function TilePoints(GeoExt As Teigha.DatabaseServices.Extents3d, ZomLev As Integer) As List(Of Point3d)
        Dim PntLst As New List(Of Point3d)
        Dim TilWin As Project.RowColWind = Project.TileWindow(GeoExt, ZomLev)
        Dim TilCnt As Double = 2 ^ ZomLev
        Dim TmpFil As String = IO.Path.GetTempFileName
        For RowNum As Integer = TilWin.RowMin To TilWin.RowMax
            For ColNum As Integer = TilWin.ColMin To TilWin.ColMax
                Dim WebUrl As String = SrvUrl.Replace("[z]", ZomLev.ToString).Replace("[x]", ColNum.ToString).Replace("[y]", RowNum.ToString)
                GenSystem.WebDownload(WebUrl, TmpFil, "Default", "", "")
                Using TilBmp As Bitmap = GenImage.LoadByStream(TmpFil)
                    Dim PixSiz As Integer = TilBmp.Width
                    For PixRow As Integer = PixStp \ 2 To PixSiz - 1 Step PixStp
                        ' * Pixel centre to latitude through the web-mercator row
                        Dim MerY As Double = Math.PI * (1 - 2 * (RowNum + (PixRow + 0.5) / PixSiz) / TilCnt)
                        Dim LatDeg As Double = Math.Atan(Math.Sinh(MerY)) * 180 / Math.PI
                        For PixCol As Integer = PixStp \ 2 To PixSiz - 1 Step PixStp
                            Dim LonDeg As Double = (ColNum + (PixCol + 0.5) / PixSiz) / TilCnt * 360 - 180
                            If LonDeg >= GeoExt.MinPoint.X AndAlso LonDeg <= GeoExt.MaxPoint.X AndAlso
                               LatDeg >= GeoExt.MinPoint.Y AndAlso LatDeg <= GeoExt.MaxPoint.Y Then
                                Dim PixClr As Color = TilBmp.GetPixel(PixCol, PixRow)
                                Dim ElvVal As Double = PixClr.R * 256.0 + PixClr.G + PixClr.B / 256.0 - 32768
                                PntLst.Add(New Point3d(LonDeg, LatDeg, ElvVal))
                            End If
                        Next
                    Next
                End Using
            Next
        Next
        IO.File.Delete(TmpFil)
        Return PntLst
    End Function

End Class
