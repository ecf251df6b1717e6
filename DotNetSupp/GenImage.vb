Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' Image helpers: GPS and orientation data from photo tags, loading without locking the file,
''' scaling, Base64 text, formats by extension, and number lists from tag values.
''' </summary>
Public Module GenImage

    ''' <summary>
    ''' What a photo's tags tell about where and how it was taken. Values missing from the
    ''' photo stay 0.
    ''' </summary>
    Public Structure ImageInfo
        ''' <summary>Latitude in decimal degrees, south negative.</summary>
        Public LatVal As Double
        ''' <summary>Longitude in decimal degrees, west negative.</summary>
        Public LngVal As Double
        ''' <summary>Altitude in metres, below sea level negative.</summary>
        Public AltVal As Double
        ''' <summary>Camera orientation tag (1 upright, 3 turned 180, 6 turned 90 clockwise, 8
        ''' turned 270 clockwise).</summary>
        Public CamOri As Integer
        ''' <summary>Direction the camera faced, in degrees from north (GPS image direction).</summary>
        Public VueDir As Double
        ''' <summary>Distance to the subject (GPS destination distance).</summary>
        Public VueDis As Double
        ''' <summary>Image width in pixels.</summary>
        Public PixWid As Integer
        ''' <summary>Image height in pixels.</summary>
        Public PixHgt As Integer
    End Structure

    Private Const TagLatRef As Integer = 1
    Private Const TagLatVal As Integer = 2
    Private Const TagLngRef As Integer = 3
    Private Const TagLngVal As Integer = 4
    Private Const TagAltRef As Integer = 5
    Private Const TagAltVal As Integer = 6
    Private Const TagDirVal As Integer = 17
    Private Const TagDisVal As Integer = 26
    Private Const TagOrient As Integer = &H112

    ''' <summary>
    ''' Reads the GPS position, altitude, view direction and distance, orientation and pixel
    ''' size of an image file. The file is read without keeping it open. A file that is not a
    ''' readable image, or has no such tags, gives zeros.
    ''' </summary>
    Public Function GetGeoInfo(FilNam As String) As ImageInfo
        Dim RetInf As New ImageInfo
        If String.IsNullOrWhiteSpace(FilNam) OrElse Not File.Exists(FilNam) Then Return RetInf
        Try
            ' * From the file itself, closed at the end of the Using: read from a stream under Mono (libgdiplus), an image has no tags
            Using ImgObj As Image = Image.FromFile(FilNam)
                RetInf.PixWid = ImgObj.Width
                RetInf.PixHgt = ImgObj.Height
                Dim IdsLst As New List(Of Integer)(ImgObj.PropertyIdList)
                If IdsLst.Contains(TagOrient) Then RetInf.CamOri = CInt(GenStrings.ToDouble(ImgObj.GetPropertyItem(TagOrient), 0))
                If IdsLst.Contains(TagLatVal) Then
                    RetInf.LatVal = DmsFromItem(ImgObj.GetPropertyItem(TagLatVal))
                    If IdsLst.Contains(TagLatRef) AndAlso AsciiOf(ImgObj.GetPropertyItem(TagLatRef)).StartsWith("S") Then RetInf.LatVal = -RetInf.LatVal
                End If
                If IdsLst.Contains(TagLngVal) Then
                    RetInf.LngVal = DmsFromItem(ImgObj.GetPropertyItem(TagLngVal))
                    If IdsLst.Contains(TagLngRef) AndAlso AsciiOf(ImgObj.GetPropertyItem(TagLngRef)).StartsWith("W") Then RetInf.LngVal = -RetInf.LngVal
                End If
                If IdsLst.Contains(TagAltVal) Then
                    RetInf.AltVal = GenStrings.ToDouble(ImgObj.GetPropertyItem(TagAltVal), 0)
                    If IdsLst.Contains(TagAltRef) Then
                        Dim RefItm As PropertyItem = ImgObj.GetPropertyItem(TagAltRef)
                        If RefItm.Value IsNot Nothing AndAlso RefItm.Value.Length > 0 AndAlso RefItm.Value(0) = 1 Then RetInf.AltVal = -RetInf.AltVal
                    End If
                End If
                If IdsLst.Contains(TagDirVal) Then RetInf.VueDir = GenStrings.ToDouble(ImgObj.GetPropertyItem(TagDirVal), 0)
                If IdsLst.Contains(TagDisVal) Then RetInf.VueDis = GenStrings.ToDouble(ImgObj.GetPropertyItem(TagDisVal), 0)
            End Using
        Catch ex As ArgumentException
            Return New ImageInfo
        Catch ex As OutOfMemoryException
            ' GDI+ reports an unreadable image this way.
            Return New ImageInfo
        End Try
        Return RetInf
    End Function

    ''' <summary>
    ''' Loads a bitmap from a copy of the file's bytes, so the file is not locked while the
    ''' bitmap lives and can be moved or overwritten.
    ''' </summary>
    Public Function LoadByStream(FilNam As String) As Bitmap
        Using MemStm As New MemoryStream(File.ReadAllBytes(FilNam))
            Using TmpBmp As New Bitmap(MemStm)
                Return New Bitmap(TmpBmp)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A scaled copy of an image: a factor of 0.3 gives 30% of the width and height, never
    ''' less than one pixel. Nothing gives Nothing.
    ''' </summary>
    Public Function ScalePercent(ImgObj As Image, SclFac As Single) As Bitmap
        If ImgObj Is Nothing OrElse SclFac <= 0 Then Return Nothing
        Dim NewWid As Integer = Math.Max(1, CInt(Math.Round(ImgObj.Width * SclFac)))
        Dim NewHgt As Integer = Math.Max(1, CInt(Math.Round(ImgObj.Height * SclFac)))
        Dim RetBmp As New Bitmap(NewWid, NewHgt)
        Using GrpObj As Graphics = Graphics.FromImage(RetBmp)
            GrpObj.InterpolationMode = InterpolationMode.HighQualityBicubic
            GrpObj.DrawImage(ImgObj, 0, 0, NewWid, NewHgt)
        End Using
        Return RetBmp
    End Function

    ''' <summary>
    ''' The image encoded in a format ("BMP", "PNG", "JPG", "GIF", "TIF"; anything else PNG)
    ''' and written as Base64 text, for data: links in HTML reports.
    ''' </summary>
    Public Function ToBase64(BmpObj As Bitmap, FmtNam As String) As String
        If BmpObj Is Nothing Then Return ""
        Using MemStm As New MemoryStream
            BmpObj.Save(MemStm, FormatByExt("." & If(FmtNam, "png")))
            Return Convert.ToBase64String(MemStm.ToArray)
        End Using
    End Function

    ''' <summary>
    ''' The image format for a file name's extension: .jpg/.jpeg, .png, .gif, .bmp, .tif/.tiff,
    ''' .emf, .wmf, .ico; any other gives PNG.
    ''' </summary>
    Public Function FormatByExt(FilNam As String) As ImageFormat
        Dim ExtStr As String = Path.GetExtension(If(FilNam, "")).ToUpperInvariant
        Select Case ExtStr
            Case ".JPG", ".JPEG", ".JPE" : Return ImageFormat.Jpeg
            Case ".GIF" : Return ImageFormat.Gif
            Case ".BMP", ".DIB" : Return ImageFormat.Bmp
            Case ".TIF", ".TIFF" : Return ImageFormat.Tiff
            Case ".EMF" : Return ImageFormat.Emf
            Case ".WMF" : Return ImageFormat.Wmf
            Case ".ICO" : Return ImageFormat.Icon
        End Select
        Return ImageFormat.Png
    End Function

    ''' <summary>
    ''' All numbers of an image property item, read by its type (see GenStrings.ToDouble for
    ''' the layouts): a GeoTIFF tie point tag of six Doubles gives six values.
    ''' </summary>
    <Extension>
    Public Function ToDoubleList(PrpItm As PropertyItem) As List(Of Double)
        Dim RetLst As New List(Of Double)
        If PrpItm Is Nothing OrElse PrpItm.Value Is Nothing Then Return RetLst
        Dim ItmSiz As Integer
        Select Case PrpItm.Type
            Case 12, 5, 10 : ItmSiz = 8
            Case 4, 9, 11 : ItmSiz = 4
            Case 3, 8 : ItmSiz = 2
            Case Else : ItmSiz = 1
        End Select
        For BytOff As Integer = 0 To PrpItm.Value.Length - ItmSiz Step ItmSiz
            RetLst.Add(GenStrings.ToDouble(PrpItm, BytOff))
        Next
        Return RetLst
    End Function

    ''' <summary>
    ''' Degrees from a GPS tag of three rationals (degrees, minutes, seconds).
    ''' </summary>
    Private Function DmsFromItem(PrpItm As PropertyItem) As Double
        Dim ValLst As List(Of Double) = ToDoubleList(PrpItm)
        Dim RetVal As Double = 0.0
        If ValLst.Count > 0 Then RetVal += ValLst(0)
        If ValLst.Count > 1 Then RetVal += ValLst(1) / 60.0
        If ValLst.Count > 2 Then RetVal += ValLst(2) / 3600.0
        Return RetVal
    End Function

    Private Function AsciiOf(PrpItm As PropertyItem) As String
        If PrpItm Is Nothing OrElse PrpItm.Value Is Nothing Then Return ""
        Return Encoding.ASCII.GetString(PrpItm.Value).Trim(ControlChars.NullChar, " "c).ToUpperInvariant
    End Function

End Module
