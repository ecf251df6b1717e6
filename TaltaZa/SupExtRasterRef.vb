Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Placed raster images: their corners and the pixel under a drawing point.
''' </summary>
Public Module SupExtRasterRef

    ''' <summary>The four corners of an image: lower-left, lower-right, upper-right, upper-left</summary>
    Public Function Corners(RasImg As RasterImage) As List(Of Point3d)
        Dim CurOri As CoordinateSystem3d = RasImg.Orientation
        Return New List(Of Point3d) From {CurOri.Origin, CurOri.Origin + CurOri.Xaxis,
                                          CurOri.Origin + CurOri.Xaxis + CurOri.Yaxis, CurOri.Origin + CurOri.Yaxis}
    End Function

    ''' <summary>
    ''' The pixel (column, row from the top) of the image file under a drawing point, kept inside
    ''' the image.
    ''' </summary>
    Public Function PixelCoord(RasImg As RasterImage, CurPnt As Point3d) As Point
        Dim PixPnt As Point3d = CurPnt.TransformBy(RasImg.PixelToModelTransform.Inverse())
        Dim ImgDef As RasterImageDef = RasImg.ImageDefId.GetObject(OpenMode.ForRead)
        Dim ColNum As Integer = Math.Max(0, Math.Min(CInt(ImgDef.Size.X) - 1, CInt(Math.Floor(PixPnt.X))))
        Dim RowNum As Integer = Math.Max(0, Math.Min(CInt(ImgDef.Size.Y) - 1, CInt(Math.Floor(PixPnt.Y))))
        Return New Point(ColNum, RowNum)
    End Function

End Module
