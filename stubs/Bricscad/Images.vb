' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: raster images and their
' definitions), written for the TaltaZa project from its callers. It is not BricsCAD's code. An
' image is its placement (origin = lower-left corner, U = bottom edge, V = left edge vectors) and
' the id of its definition; a definition is the image file and its size in pixels. Nothing is
' displayed. In the drawing file: IMAGEDEF source=S width=N height=N, IMAGE imagedef=H origin=P
' u=V v=V.

Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    ''' <summary>A PDF underlay placed in the drawing (a plain holder: its insertion point only).</summary>
    Public Class PdfReference
        Inherits Entity

        Friend PosPnt As Point3d

        Public Property Position As Point3d
            Get
                Return PosPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                PosPnt = value
            End Set
        End Property

        Friend Overrides Function ComputeExtents() As Extents3d
            Return New Extents3d(PosPnt, PosPnt)
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            PosPnt = Mat.Apply(PosPnt)
        End Sub
    End Class

    ''' <summary>A raster image placed in the drawing.</summary>
    Public Class RasterImage
        Inherits Entity

        Friend DefIdn As ObjectId
        Friend OrgPnt As Point3d = Point3d.Origin
        Friend VecU As New Vector3d(1, 0, 0)
        Friend VecV As New Vector3d(0, 1, 0)

        Public Property ImageDefId As ObjectId
            Get
                Return DefIdn
            End Get
            Set(value As ObjectId)
                TouchMe()
                DefIdn = value
            End Set
        End Property

        ''' <summary>The lower-left corner and the full bottom (X) and left (Y) edges.</summary>
        Public Property Orientation As CoordinateSystem3d
            Get
                Return New CoordinateSystem3d(OrgPnt, VecU, VecV)
            End Get
            Set(value As CoordinateSystem3d)
                TouchMe()
                OrgPnt = value.Origin : VecU = value.Xaxis : VecV = value.Yaxis
            End Set
        End Property

        ''' <summary>Angle of the bottom edge; setting it turns the image about its origin.</summary>
        Public Property Rotation As Double
            Get
                Return Math.Atan2(VecU.Y, VecU.X)
            End Get
            Set(value As Double)
                TouchMe()
                Dim TrnMat As Matrix3d = Matrix3d.Rotation(value - Rotation, Vector3d.ZAxis, OrgPnt)
                VecU = TrnMat.Apply(VecU) : VecV = TrnMat.Apply(VecV)
            End Set
        End Property

        ''' <summary>The name of the definition's dictionary entry.</summary>
        Public ReadOnly Property Name As String
            Get
                If DefIdn.IsNull Then Return ""
                Dim DefObj As DBObject = DefIdn.GetObject(OpenMode.ForRead)
                Dim DicObj As DBDictionary = TryCast(DefObj.OwnerId.GetObject(OpenMode.ForRead), DBDictionary)
                Return If(DicObj Is Nothing, "", DicObj.KeyOf(DefIdn))
            End Get
        End Property

        ''' <summary>From pixel column and row (rows down from the top) to the drawing.</summary>
        Public ReadOnly Property PixelToModelTransform As Matrix3d
            Get
                Dim PixSiz As Vector2d = ImageSize()
                Dim AxsX As Vector3d = VecU / PixSiz.X, AxsY As Vector3d = -VecV / PixSiz.Y
                Return Matrix3d.AlignCoordinateSystem(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis,
                                                      OrgPnt + VecV, AxsX, AxsY, AxsX.CrossProduct(AxsY))
            End Get
        End Property

        Private Function ImageSize() As Vector2d
            If Not DefIdn.IsNull Then
                Dim DefObj As RasterImageDef = CType(DefIdn.GetObject(OpenMode.ForRead), RasterImageDef)
                If DefObj.Size.X > 0 AndAlso DefObj.Size.Y > 0 Then Return DefObj.Size
            End If
            Return New Vector2d(1, 1)
        End Function

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d(OrgPnt, OrgPnt)
            ExtVal.AddPoint(OrgPnt + VecU) : ExtVal.AddPoint(OrgPnt + VecV) : ExtVal.AddPoint(OrgPnt + VecU + VecV)
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            OrgPnt = Mat.Apply(OrgPnt) : VecU = Mat.Apply(VecU) : VecV = Mat.Apply(VecV)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            MyBase.WriteProps(Wtr)
            If Not DefIdn.IsNull Then Wtr.Add("imagedef", DefIdn.Handle.ToString)
            Wtr.Add("origin", OrgPnt)
            Wtr.Add("u", New Point3d(VecU.X, VecU.Y, VecU.Z))
            Wtr.Add("v", New Point3d(VecV.X, VecV.Y, VecV.Z))
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "imagedef" : DefIdn = New ObjectId(Bricscad.StandIn.DrawingFile.Loading, Convert.ToInt64(Val, 16))
                Case "origin" : OrgPnt = Bricscad.StandIn.PropWriter.ToPoint(Val)
                Case "u" : VecU = Bricscad.StandIn.PropWriter.ToPoint(Val).GetAsVector()
                Case "v" : VecV = Bricscad.StandIn.PropWriter.ToPoint(Val).GetAsVector()
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>An image file referenced by images, kept in the image dictionary.</summary>
    Public Class RasterImageDef
        Inherits DBObject

        Private SrcNam As String = ""
        Private PixSiz As New Vector2d(0, 0)

        Public Const DictionaryKey As String = "ACAD_IMAGE_DICT"

        ''' <summary>The image file; setting it reads the image size.</summary>
        Public Property SourceFileName As String
            Get
                Return SrcNam
            End Get
            Set(value As String)
                TouchMe()
                SrcNam = value
                Load()
            End Set
        End Property

        Public ReadOnly Property ActiveFileName As String
            Get
                Return SrcNam
            End Get
        End Property

        ''' <summary>Size in pixels (0,0 when the file could not be read).</summary>
        Public ReadOnly Property Size As Vector2d
            Get
                Return PixSiz
            End Get
        End Property

        Public ReadOnly Property IsLoaded As Boolean
            Get
                Return PixSiz.X > 0
            End Get
        End Property

        ''' <summary>Reads the size of the image file.</summary>
        Public Sub Load()
            Try
                Using ImgStm As New IO.FileStream(SrcNam, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                    Using ImgObj As System.Drawing.Image = System.Drawing.Image.FromStream(ImgStm, False, False)
                        PixSiz = New Vector2d(ImgObj.Width, ImgObj.Height)
                    End Using
                End Using
            Catch ex As System.Exception
                PixSiz = New Vector2d(0, 0)
            End Try
        End Sub

        ''' <summary>The image dictionary of a drawing, or a null id.</summary>
        Public Shared Function GetImageDictionary(database As Database) As ObjectId
            Dim NodDic As DBDictionary = CType(database.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead), DBDictionary)
            If Not NodDic.Contains(DictionaryKey) Then Return ObjectId.Null
            Return NodDic.GetAt(DictionaryKey)
        End Function

        ''' <summary>Creates the image dictionary of a drawing when it has none; returns its id.</summary>
        Public Shared Function CreateImageDictionary(database As Database) As ObjectId
            Dim DicIdn As ObjectId = GetImageDictionary(database)
            If Not DicIdn.IsNull Then Return DicIdn
            Dim NodDic As DBDictionary = CType(database.NamedObjectsDictionaryId.GetObject(OpenMode.ForWrite), DBDictionary)
            Return NodDic.SetAt(DictionaryKey, New DBDictionary)
        End Function

        Friend Overrides Sub WriteProps(Wtr As Bricscad.StandIn.PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("source", SrcNam)
            Wtr.Add("width", PixSiz.X)
            Wtr.Add("height", PixSiz.Y)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "source" : SrcNam = Val
                Case "width" : PixSiz = New Vector2d(Bricscad.StandIn.PropWriter.ToDouble(Val), PixSiz.Y)
                Case "height" : PixSiz = New Vector2d(PixSiz.X, Bricscad.StandIn.PropWriter.ToDouble(Val))
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

End Namespace
