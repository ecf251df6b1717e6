' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: Entity, Extents3d, points, texts,
' block references and attributes), written for the TaltaZa project from its callers and general
' CAD knowledge. It is not BricsCAD's code.

Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Teigha.Colors
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.StandIn

Namespace Teigha.DatabaseServices

    ''' <summary>An axis-aligned box. A new (default) box is empty: the first point added sets it.</summary>
    Public Structure Extents3d

        Private MinPnt As Point3d
        Private MaxPnt As Point3d
        Private HasPnt As Boolean

        Public Sub New(min As Point3d, max As Point3d)
            MinPnt = min
            MaxPnt = max
            HasPnt = True
        End Sub

        Public ReadOnly Property MinPoint As Point3d
            Get
                Return MinPnt
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return MaxPnt
            End Get
        End Property

        Public Sub AddPoint(point As Point3d)
            If Not HasPnt Then
                MinPnt = point : MaxPnt = point : HasPnt = True
            Else
                MinPnt = New Point3d(Math.Min(MinPnt.X, point.X), Math.Min(MinPnt.Y, point.Y), Math.Min(MinPnt.Z, point.Z))
                MaxPnt = New Point3d(Math.Max(MaxPnt.X, point.X), Math.Max(MaxPnt.Y, point.Y), Math.Max(MaxPnt.Z, point.Z))
            End If
        End Sub

        Public Sub AddExtents(extents As Extents3d)
            If Not extents.HasPnt Then Exit Sub
            AddPoint(extents.MinPnt)
            AddPoint(extents.MaxPnt)
        End Sub

        ''' <summary>The box around the transformed corners.</summary>
        Public Sub TransformBy(transform As Matrix3d)
            If Not HasPnt Then Exit Sub
            Dim OldMin As Point3d = MinPnt, OldMax As Point3d = MaxPnt
            HasPnt = False
            For Each XVal As Double In {OldMin.X, OldMax.X}
                For Each YVal As Double In {OldMin.Y, OldMax.Y}
                    For Each ZVal As Double In {OldMin.Z, OldMax.Z}
                        AddPoint(transform.Apply(New Point3d(XVal, YVal, ZVal)))
                    Next
                Next
            Next
        End Sub

        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return Not HasPnt
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "(" & MinPnt.ToString & "," & MaxPnt.ToString & ")"
        End Function
    End Structure

    ''' <summary>Base of all drawable objects: layer, colour, linetype, visibility, extents, transformation.</summary>
    Public MustInherit Class Entity
        Inherits DBObject

        Friend LayNam As String
        Friend EntClr As Color
        Friend LtpNam As String
        Friend LtpScl As Double = 1.0
        Friend VisFlg As Boolean = True
        Friend EntTrn As New Teigha.Colors.Transparency(Teigha.Colors.TransparencyMethod.ByLayer)
        Friend HplLst As New List(Of HyperLink)

        ''' <summary>The entity's hyperlinks (kept with it; in the drawing file as hyperlink=name|description|sublocation).</summary>
        Public ReadOnly Property Hyperlinks As HyperLinkCollection
            Get
                Return New HyperLinkCollection(Me)
            End Get
        End Property

        ''' <summary>The real API keeps an entity's hyperlinks in its XData, under the application PE_URL: here
        ''' each hyperlink's name, then a {} list of its description and sub-location, after the stored XData.</summary>
        Friend Overrides ReadOnly Property XdaSeen As List(Of TypedValue)
            Get
                If HplLst.Count = 0 OrElse XdaLst.Any(Function(X) X.TypeCode = 1001 AndAlso String.Equals(CStr(X.Value), "PE_URL", StringComparison.OrdinalIgnoreCase)) Then Return XdaLst
                Dim SeeLst As New List(Of TypedValue)(XdaLst) From {New TypedValue(1001, "PE_URL")}
                For Each HplVal As HyperLink In HplLst
                    SeeLst.AddRange({New TypedValue(1000, HplVal.Name), New TypedValue(1002, "{"), New TypedValue(1000, HplVal.Description), New TypedValue(1000, HplVal.SubLocation), New TypedValue(1002, "}")})
                Next
                Return SeeLst
            End Get
        End Property

        ''' <summary>Layer name; the layer must exist in the drawing.</summary>
        Public Property Layer As String
            Get
                Return If(LayNam, "0")
            End Get
            Set(value As String)
                Dim RefDbs As Database = If(Dbs, Host.WorkingDatabase)
                If RefDbs IsNot Nothing AndAlso RefDbs.TableEntry(RefDbs.LayTbl, value).IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound)
                TouchMe()
                If RefDbs IsNot Nothing Then value = CType(RefDbs.ObjTbl(RefDbs.TableEntry(RefDbs.LayTbl, value).Hnd), SymbolTableRecord).Name
                LayNam = value
            End Set
        End Property

        Public Property LayerId As ObjectId
            Get
                Dim RefDbs As Database = If(Dbs, Host.WorkingDatabase)
                If RefDbs Is Nothing Then Return ObjectId.Null
                Return RefDbs.TableEntry(RefDbs.LayTbl, Layer)
            End Get
            Set(value As ObjectId)
                TouchMe()
                LayNam = CType(value.Dbs.ObjTbl(value.Hnd), SymbolTableRecord).Name
            End Set
        End Property

        Public Property Color As Color
            Get
                Return If(EntClr, Color.FromColorIndex(ColorMethod.ByLayer, 256))
            End Get
            Set(value As Color)
                TouchMe()
                EntClr = value
            End Set
        End Property

        ''' <summary>256 ByLayer, 0 ByBlock, 1-255 index colours.</summary>
        Public Property ColorIndex As Integer
            Get
                Return Color.ColorIndex
            End Get
            Set(value As Integer)
                TouchMe()
                EntClr = Color.FromColorIndex(ColorMethod.ByAci, CShort(value))
            End Set
        End Property

        Public Property Linetype As String
            Get
                Return If(LtpNam, "ByLayer")
            End Get
            Set(value As String)
                Dim RefDbs As Database = If(Dbs, Host.WorkingDatabase)
                If RefDbs IsNot Nothing AndAlso RefDbs.TableEntry(RefDbs.LtpTbl, value).IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound)
                TouchMe()
                LtpNam = value
            End Set
        End Property

        Public Property LinetypeId As ObjectId
            Get
                Dim RefDbs As Database = If(Dbs, Host.WorkingDatabase)
                If RefDbs Is Nothing Then Return ObjectId.Null
                Return RefDbs.TableEntry(RefDbs.LtpTbl, Linetype)
            End Get
            Set(value As ObjectId)
                TouchMe()
                LtpNam = CType(value.Dbs.ObjTbl(value.Hnd), SymbolTableRecord).Name
            End Set
        End Property

        Public Property LinetypeScale As Double
            Get
                Return LtpScl
            End Get
            Set(value As Double)
                TouchMe()
                LtpScl = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return VisFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                VisFlg = value
            End Set
        End Property

        ''' <summary>The block the entity belongs to.</summary>
        Public ReadOnly Property BlockId As ObjectId
            Get
                Return OwnIdn
            End Get
        End Property

        ''' <summary>Bounding box; eInvalidExtents when the entity has no geometry.</summary>
        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim ExtVal As Extents3d = ComputeExtents()
                If ExtVal.IsEmpty Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidExtents)
                Return ExtVal
            End Get
        End Property

        ''' <summary>Moves, rotates, scales or mirrors the entity.</summary>
        Public Sub TransformBy(transform As Matrix3d)
            TouchMe()
            ApplyTransform(transform)
        End Sub

        ''' <summary>Current layer, colour ByLayer, linetype ByLayer of the working drawing.</summary>
        Public Sub SetDatabaseDefaults()
            SetDatabaseDefaults(If(Dbs, Host.WorkingDatabase))
        End Sub

        Public Sub SetDatabaseDefaults(sourceDatabase As Database)
            TouchMe()
            ' Transparency is left as it was. In BricsCAD, SetDatabaseDefaults also sets it from
            ' the drawing's current transparency setting.
            LayNam = CStr(sourceDatabase.HdrVar("CLAYER"))
            EntClr = Color.Parse(CStr(sourceDatabase.HdrVar("CECOLOR")))
            LtpNam = CStr(sourceDatabase.HdrVar("CELTYPE"))
            LtpScl = CDbl(sourceDatabase.HdrVar("CELTSCALE"))
        End Sub

        ''' <summary>Copies layer, colour, linetype, linetype scale and visibility from another entity.</summary>
        Public Sub SetPropertiesFrom(entity As Entity)
            TouchMe()
            ' Transparency stays as it was. In BricsCAD, SetPropertiesFrom also copies the source
            ' entity's transparency along with these properties.
            LayNam = entity.LayNam : EntClr = entity.EntClr : LtpNam = entity.LtpNam
            LtpScl = entity.LtpScl : VisFlg = entity.VisFlg
        End Sub

        ''' <summary>The pieces of the entity, as new entities with its properties: a block reference its
        ''' placed entities, a polyline its lines and arcs, a region the lines of its outline. Entities that do not explode throw
        ''' eNotApplicable.</summary>
        Public Sub Explode(entitySet As DBObjectCollection)
            If TypeOf Me Is BlockReference Then
                CType(Me, BlockReference).Explode(entitySet)
            ElseIf TypeOf Me Is ViewFrame Then
                CType(Me, ViewFrame).ExplodeTo(entitySet)
            ElseIf TypeOf Me Is Polyline OrElse TypeOf Me Is VertexPolyline Then
                Dim CrvVal As Curve = CType(Me, Curve)
                For Each SegVal As CrvSeg In CrvVal.Segments()
                    Dim NewEnt As Entity
                    Dim ArcVal As ArcSeg = TryCast(SegVal, ArcSeg)
                    If ArcVal Is Nothing Then
                        NewEnt = New Line(SegVal.PointAt(0), SegVal.PointAt(1))
                    Else
                        ' Arcs run counter-clockwise about the normal of their plane.
                        Dim NrmVec As Vector3d = ArcVal.AxsX.CrossProduct(ArcVal.AxsY).GetNormal()
                        Dim NewArc As New Arc(ArcVal.Cen, If(ArcVal.AngSwp >= 0, NrmVec, NrmVec.Negate()), ArcVal.Rad, 0, 1)
                        NewArc.StartAngle = NewArc.AngleOf(If(ArcVal.AngSwp >= 0, SegVal.PointAt(0), SegVal.PointAt(1)))
                        NewArc.EndAngle = NewArc.AngleOf(If(ArcVal.AngSwp >= 0, SegVal.PointAt(1), SegVal.PointAt(0)))
                        NewEnt = NewArc
                    End If
                    NewEnt.SetPropertiesFrom(Me)
                    entitySet.Add(NewEnt)
                Next
            ElseIf TypeOf Me Is Region Then
                ' A region gives the lines of its outline.
                Dim OutLst As List(Of Point3d) = CType(Me, Region).OutPts
                For PntIdx As Integer = 0 To OutLst.Count - 1
                    Dim NewLin As New Line(OutLst(PntIdx), OutLst((PntIdx + 1) Mod OutLst.Count))
                    NewLin.SetPropertiesFrom(Me)
                    entitySet.Add(NewLin)
                Next
            Else
                Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable)
            End If
        End Sub

        ''' <summary>No display: nothing to highlight.</summary>
        Public Sub Highlight()
        End Sub

        ''' <summary>
        ''' This does nothing in this stub. In BricsCAD it removes the highlighting that Highlight
        ''' drew on the entity in the drawing view.
        ''' </summary>
        Public Sub Unhighlight()
        End Sub

        ''' <summary>No display: there is nothing to redraw.</summary>
        Public Sub RecordGraphicsModified(setModified As Boolean)
        End Sub

        ''' <summary>Transparency of the entity (kept, not drawn); ByLayer by default.</summary>
        Public Property Transparency As Teigha.Colors.Transparency
            Get
                Return EntTrn
            End Get
            Set(value As Teigha.Colors.Transparency)
                TouchMe()
                EntTrn = value
            End Set
        End Property

        ' ------------------------------------------------------------------ stand-in internals

        Friend Overrides Sub OnAdded()
            If LayNam Is Nothing Then LayNam = CStr(Dbs.HdrVar("CLAYER"))
            If LtpNam Is Nothing Then LtpNam = CStr(Dbs.HdrVar("CELTYPE"))
        End Sub

        Friend MustOverride Function ComputeExtents() As Extents3d

        Friend MustOverride Sub ApplyTransform(Mat As Matrix3d)

        ''' <summary>Distance from a point to the entity in plan (for picking by point).</summary>
        Friend Overridable Function PlanDistance(PntVal As Point3d) As Double
            Dim ExtVal As Extents3d = ComputeExtents()
            If ExtVal.IsEmpty Then Return Double.MaxValue
            Dim DstX As Double = Math.Max(0, Math.Max(ExtVal.MinPoint.X - PntVal.X, PntVal.X - ExtVal.MaxPoint.X))
            Dim DstY As Double = Math.Max(0, Math.Max(ExtVal.MinPoint.Y - PntVal.Y, PntVal.Y - ExtVal.MaxPoint.Y))
            Return Math.Sqrt(DstX * DstX + DstY * DstY)
        End Function

        ''' <summary>Points along the entity (for crossing selection), in plan.</summary>
        Friend Overridable Function SamplePoints() As List(Of Point3d)
            Dim ExtVal As Extents3d = ComputeExtents()
            If ExtVal.IsEmpty Then Return New List(Of Point3d)
            Return New List(Of Point3d) From {ExtVal.MinPoint, ExtVal.MaxPoint}
        End Function

        ''' <summary>Joins lines, arcs and open polylines that meet this polyline's ends onto it, in plan (the
        ''' stand-in joins onto light-weight polylines only); returns the indexes of the entities joined.</summary>
        Public Function JoinEntities(otherEntities As Entity()) As IntegerCollection
            Dim BasPln As Polyline = TryCast(Me, Polyline)
            If BasPln Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable)
            TouchMe()
            Dim JoiIdx As New IntegerCollection
            Dim IsJoi As Boolean = True
            Do While IsJoi
                IsJoi = False
                For OthIdx As Integer = 0 To otherEntities.Length - 1
                    If JoiIdx.Contains(OthIdx) Then Continue For
                    Dim PceLst As List(Of KeyValuePair(Of Point2d, Double)) = JoinPiece(otherEntities(OthIdx))
                    If PceLst Is Nothing Then Continue For
                    Dim BasBeg As Point2d = BasPln.GetPoint2dAt(0), BasEnd As Point2d = BasPln.GetPoint2dAt(BasPln.NumberOfVertices - 1)
                    Dim PceBeg As Point2d = PceLst(0).Key, PceEnd As Point2d = PceLst(PceLst.Count - 1).Key
                    If BasEnd.GetDistanceTo(PceEnd) < 0.000001 OrElse BasBeg.GetDistanceTo(PceBeg) < 0.000001 Then
                        PceLst = ReversePiece(PceLst) : PceBeg = PceLst(0).Key : PceEnd = PceLst(PceLst.Count - 1).Key
                    End If
                    If BasEnd.GetDistanceTo(PceBeg) < 0.000001 Then
                        BasPln.SetBulgeAt(BasPln.NumberOfVertices - 1, PceLst(0).Value)
                        For PceIdx As Integer = 1 To PceLst.Count - 1
                            BasPln.AddVertexAt(BasPln.NumberOfVertices, PceLst(PceIdx).Key, PceLst(PceIdx).Value, 0, 0)
                        Next
                    ElseIf BasBeg.GetDistanceTo(PceEnd) < 0.000001 Then
                        For PceIdx As Integer = PceLst.Count - 2 To 0 Step -1
                            BasPln.AddVertexAt(0, PceLst(PceIdx).Key, PceLst(PceIdx).Value, 0, 0)
                        Next
                    Else
                        Continue For
                    End If
                    JoiIdx.Add(OthIdx)
                    IsJoi = True
                Next
            Loop
            Return JoiIdx
        End Function

        ''' <summary>Vertices and bulges of a line, arc or open polyline in plan, Nothing for other entities.</summary>
        Private Shared Function JoinPiece(OthEnt As Entity) As List(Of KeyValuePair(Of Point2d, Double))
            Dim PceLst As New List(Of KeyValuePair(Of Point2d, Double))
            If TypeOf OthEnt Is Line Then
                Dim OthLin As Line = CType(OthEnt, Line)
                PceLst.Add(New KeyValuePair(Of Point2d, Double)(New Point2d(OthLin.StartPoint.X, OthLin.StartPoint.Y), 0))
                PceLst.Add(New KeyValuePair(Of Point2d, Double)(New Point2d(OthLin.EndPoint.X, OthLin.EndPoint.Y), 0))
            ElseIf TypeOf OthEnt Is Arc Then
                Dim OthArc As Arc = CType(OthEnt, Arc)
                Dim IncAng As Double = OthArc.EndAngle - OthArc.StartAngle
                If IncAng <= 0 Then IncAng += 2 * Math.PI
                PceLst.Add(New KeyValuePair(Of Point2d, Double)(New Point2d(OthArc.StartPoint.X, OthArc.StartPoint.Y), Math.Tan(IncAng / 4) * Math.Sign(OthArc.Normal.Z)))
                PceLst.Add(New KeyValuePair(Of Point2d, Double)(New Point2d(OthArc.EndPoint.X, OthArc.EndPoint.Y), 0))
            ElseIf TypeOf OthEnt Is Polyline AndAlso Not CType(OthEnt, Polyline).Closed Then
                Dim OthPln As Polyline = CType(OthEnt, Polyline)
                For VtxIdx As Integer = 0 To OthPln.NumberOfVertices - 1
                    PceLst.Add(New KeyValuePair(Of Point2d, Double)(OthPln.GetPoint2dAt(VtxIdx), If(VtxIdx < OthPln.NumberOfVertices - 1, OthPln.GetBulgeAt(VtxIdx), 0)))
                Next
            Else
                Return Nothing
            End If
            Return PceLst
        End Function

        ''' <summary>The same piece run the other way: vertices reversed, each arc bulging the other way.</summary>
        Private Shared Function ReversePiece(PceLst As List(Of KeyValuePair(Of Point2d, Double))) As List(Of KeyValuePair(Of Point2d, Double))
            Dim RevLst As New List(Of KeyValuePair(Of Point2d, Double))
            For VtxIdx As Integer = PceLst.Count - 1 To 0 Step -1
                RevLst.Add(New KeyValuePair(Of Point2d, Double)(PceLst(VtxIdx).Key, If(VtxIdx > 0, -PceLst(VtxIdx - 1).Value, 0)))
            Next
            Return RevLst
        End Function

        ''' <summary>Angle of a direction (given by its angle in the XY plane) after a transformation.</summary>
        Friend Shared Function AngleAfter(Mat As Matrix3d, AngVal As Double) As Double
            Dim DirVec As Vector3d = Mat.Apply(New Vector3d(Math.Cos(AngVal), Math.Sin(AngVal), 0))
            Dim NewAng As Double = Math.Atan2(DirVec.Y, DirVec.X)
            If NewAng < 0 Then NewAng += 2 * Math.PI
            Return NewAng
        End Function

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            Wtr.Add("layer", Layer)
            If EntClr IsNot Nothing AndAlso Not EntClr.IsByLayer Then Wtr.Add("color", EntClr.ToString)
            If LtpNam IsNot Nothing AndAlso Not String.Equals(LtpNam, "ByLayer", StringComparison.OrdinalIgnoreCase) Then Wtr.Add("linetype", LtpNam)
            If LtpScl <> 1.0 Then Wtr.Add("ltscale", LtpScl)
            If Not VisFlg Then Wtr.Add("visible", "0")
            For Each HplVal As HyperLink In HplLst
                Wtr.Add("hyperlink", HplVal.Name & "|" & HplVal.Description & "|" & HplVal.SubLocation)
            Next
            If FldObj IsNot Nothing Then Wtr.Add("field", FldObj.FldCod)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "layer" : LayNam = Val
                Case "color" : EntClr = Color.Parse(Val)
                Case "linetype" : LtpNam = Val
                Case "ltscale" : LtpScl = PropWriter.ToDouble(Val)
                Case "visible" : VisFlg = (Val <> "0")
                Case "field"
                    FldObj = New Field(Val, True) With {.OwnObj = Me}
                Case "hyperlink"
                    Dim HplPrt As String() = Val.Split("|"c)
                    HplLst.Add(New HyperLink With {.Name = HplPrt(0), .Description = If(HplPrt.Length > 1, HplPrt(1), ""), .SubLocation = If(HplPrt.Length > 2, HplPrt(2), "")})
                Case Else : Return False
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A point entity.</summary>
    Public Class DBPoint
        Inherits Entity

        Friend PosPnt As Point3d

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d)
            PosPnt = position
        End Sub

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

        Friend Overrides Function PlanDistance(PntVal As Point3d) As Double
            Return Math.Sqrt((PntVal.X - PosPnt.X) ^ 2 + (PntVal.Y - PosPnt.Y) ^ 2)
        End Function

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("position", PosPnt)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "position" Then PosPnt = PropWriter.ToPoint(Val) : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    Public Enum AttachmentPoint
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6
        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
        BaseLeft = 10
        BaseCenter = 11
        BaseRight = 12
    End Enum

    ''' <summary>Single-line text. Extents are estimated (0.6 x height per character).</summary>
    Public Class DBText
        Inherits Entity

        Friend PosPnt As Point3d, AlnPnt As Point3d
        Friend TxtHgt As Double = 0, TxtRot As Double, WidFac As Double = 1.0
        Friend TxtStr As String = ""
        Friend StyNam As String
        Friend HorMod As TextHorizontalMode = TextHorizontalMode.TextLeft
        Friend VerMod As TextVerticalMode = TextVerticalMode.TextBase

        Public Property Position As Point3d
            Get
                Return PosPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                PosPnt = value
            End Set
        End Property

        Public Property AlignmentPoint As Point3d
            Get
                Return AlnPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                AlnPnt = value
            End Set
        End Property

        Public Property Height As Double
            Get
                Return TxtHgt
            End Get
            Set(value As Double)
                TouchMe()
                TxtHgt = value
            End Set
        End Property

        ''' <summary>Rotation in radians.</summary>
        Public Property Rotation As Double
            Get
                Return TxtRot
            End Get
            Set(value As Double)
                TouchMe()
                TxtRot = value
            End Set
        End Property

        Public Property WidthFactor As Double
            Get
                Return WidFac
            End Get
            Set(value As Double)
                TouchMe()
                WidFac = value
            End Set
        End Property

        Public Property TextString As String
            Get
                Return TxtStr
            End Get
            Set(value As String)
                TouchMe()
                TxtStr = value
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Dim RefDbs As Database = If(Dbs, Host.WorkingDatabase)
                If RefDbs Is Nothing Then Return ObjectId.Null
                Dim StyIdn As ObjectId = RefDbs.TableEntry(RefDbs.StyTbl, If(StyNam, CStr(RefDbs.HdrVar("TEXTSTYLE"))))
                If StyIdn.IsNull Then StyIdn = RefDbs.TableEntry(RefDbs.StyTbl, "Standard")
                Return StyIdn
            End Get
            Set(value As ObjectId)
                TouchMe()
                StyNam = CType(value.Dbs.ObjTbl(value.Hnd), SymbolTableRecord).Name
            End Set
        End Property

        Public Property HorizontalMode As TextHorizontalMode
            Get
                Return HorMod
            End Get
            Set(value As TextHorizontalMode)
                TouchMe()
                HorMod = value
            End Set
        End Property

        Public Property VerticalMode As TextVerticalMode
            Get
                Return VerMod
            End Get
            Set(value As TextVerticalMode)
                TouchMe()
                VerMod = value
            End Set
        End Property

        ''' <summary>Sets both modes from an attachment point.</summary>
        Public Property Justify As AttachmentPoint
            Get
                Dim HorIdx As Integer = If(HorMod = TextHorizontalMode.TextRight, 2, If(HorMod = TextHorizontalMode.TextLeft, 0, 1))
                Select Case VerMod
                    Case TextVerticalMode.TextTop : Return CType(1 + HorIdx, AttachmentPoint)
                    Case TextVerticalMode.TextVerticalMid : Return CType(4 + HorIdx, AttachmentPoint)
                    Case TextVerticalMode.TextBottom : Return CType(7 + HorIdx, AttachmentPoint)
                    Case Else : Return CType(10 + HorIdx, AttachmentPoint)
                End Select
            End Get
            Set(value As AttachmentPoint)
                TouchMe()
                Dim JstIdx As Integer = CInt(value) - 1
                HorMod = {TextHorizontalMode.TextLeft, TextHorizontalMode.TextCenter, TextHorizontalMode.TextRight}(JstIdx Mod 3)
                VerMod = {TextVerticalMode.TextTop, TextVerticalMode.TextVerticalMid, TextVerticalMode.TextBottom, TextVerticalMode.TextBase}(Math.Min(3, JstIdx \ 3))
            End Set
        End Property

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim TxtWid As Double = 0.6 * TxtHgt * WidFac * Math.Max(1, TxtStr.Length)
            Dim BasPnt As Point3d = PosPnt
            Dim DirX As New Vector3d(Math.Cos(TxtRot), Math.Sin(TxtRot), 0), DirY As New Vector3d(-Math.Sin(TxtRot), Math.Cos(TxtRot), 0)
            Dim ExtVal As New Extents3d
            ExtVal.AddPoint(BasPnt)
            ExtVal.AddPoint(BasPnt + DirX * TxtWid)
            ExtVal.AddPoint(BasPnt + DirY * TxtHgt)
            ExtVal.AddPoint(BasPnt + DirX * TxtWid + DirY * TxtHgt)
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            PosPnt = Mat.Apply(PosPnt)
            AlnPnt = Mat.Apply(AlnPnt)
            TxtHgt *= Mat.GetScale()
            TxtRot = AngleAfter(Mat, TxtRot)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("position", PosPnt)
            If HorMod <> TextHorizontalMode.TextLeft OrElse VerMod <> TextVerticalMode.TextBase Then
                Wtr.Add("alignment", AlnPnt)
                Wtr.Add("hmode", CInt(HorMod).ToString)
                Wtr.Add("vmode", CInt(VerMod).ToString)
            End If
            Wtr.Add("height", TxtHgt)
            If TxtRot <> 0 Then Wtr.Add("rotation", TxtRot)
            If WidFac <> 1 Then Wtr.Add("widthfactor", WidFac)
            If StyNam IsNot Nothing Then Wtr.Add("style", StyNam)
            Wtr.Add("text", TxtStr)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "position" : PosPnt = PropWriter.ToPoint(Val)
                Case "alignment" : AlnPnt = PropWriter.ToPoint(Val)
                Case "hmode" : HorMod = CType(CInt(Val), TextHorizontalMode)
                Case "vmode" : VerMod = CType(CInt(Val), TextVerticalMode)
                Case "height" : TxtHgt = PropWriter.ToDouble(Val)
                Case "rotation" : TxtRot = PropWriter.ToDouble(Val)
                Case "widthfactor" : WidFac = PropWriter.ToDouble(Val)
                Case "style" : StyNam = Val
                Case "text" : TxtStr = Val
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>Multi-line text. Extents are estimated from the width or the longest line.</summary>
    Public Class MText
        Inherits Entity

        Friend LocPnt As Point3d
        Friend TxtHgt As Double = 2.5, TxtRot As Double, BoxWid As Double
        Friend TxtStr As String = ""
        Friend StyNam As String
        Friend AttPnt As AttachmentPoint = AttachmentPoint.TopLeft

        Public Property Location As Point3d
            Get
                Return LocPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                LocPnt = value
            End Set
        End Property

        Public Property Contents As String
            Get
                Return TxtStr
            End Get
            Set(value As String)
                TouchMe()
                TxtStr = value
            End Set
        End Property

        ''' <summary>Background mask: plain holders (nothing is masked).</summary>
        Public Property BackgroundFill As Boolean
        Public Property BackgroundScaleFactor As Double = 1.5
        Public Property UseBackgroundColor As Boolean

        ''' <summary>Direction of the text's baseline (from its rotation).</summary>
        Public Property Direction As Vector3d
            Get
                Return New Vector3d(Math.Cos(TxtRot), Math.Sin(TxtRot), 0)
            End Get
            Set(value As Vector3d)
                TouchMe()
                TxtRot = Math.Atan2(value.Y, value.X)
                If TxtRot < 0 Then TxtRot += 2 * Math.PI
            End Set
        End Property

        ''' <summary>Height of the text's lines (0.67 of the height between lines).</summary>
        Public ReadOnly Property ActualHeight As Double
            Get
                Return TxtHgt * (1 + 0.67 * (Text.Split(ChrW(10)).Length - 1))
            End Get
        End Property

        ''' <summary>Width of the longest line of text (an estimate: 0.6 of the height per character).</summary>
        Public ReadOnly Property ActualWidth As Double
            Get
                Return 0.6 * TxtHgt * Math.Max(1, Text.Split(ChrW(10)).Max(Function(L) L.Length))
            End Get
        End Property

        ''' <summary>The contents without format codes (\P becomes a line break, {} groups and \X...; codes go).</summary>
        Public ReadOnly Property Text As String
            Get
                Dim TxtVal As String = TxtStr.Replace("\\", ChrW(1)).Replace("\{", ChrW(2)).Replace("\}", ChrW(3))
                TxtVal = TxtVal.Replace("\P", vbLf).Replace("\~", " ")
                TxtVal = System.Text.RegularExpressions.Regex.Replace(TxtVal, "\\[ACFHQTWfp][^;]*;|\\[LlOoKk]|[{}]", "")
                Return TxtVal.Replace(ChrW(1), "\").Replace(ChrW(2), "{").Replace(ChrW(3), "}")
            End Get
        End Property

        Public Property TextHeight As Double
            Get
                Return TxtHgt
            End Get
            Set(value As Double)
                TouchMe()
                TxtHgt = value
            End Set
        End Property

        Public Property Width As Double
            Get
                Return BoxWid
            End Get
            Set(value As Double)
                TouchMe()
                BoxWid = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return TxtRot
            End Get
            Set(value As Double)
                TouchMe()
                TxtRot = value
            End Set
        End Property

        Public Property Attachment As AttachmentPoint
            Get
                Return AttPnt
            End Get
            Set(value As AttachmentPoint)
                TouchMe()
                AttPnt = value
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Dim RefDbs As Database = If(Dbs, Host.WorkingDatabase)
                If RefDbs Is Nothing Then Return ObjectId.Null
                Dim StyIdn As ObjectId = RefDbs.TableEntry(RefDbs.StyTbl, If(StyNam, CStr(RefDbs.HdrVar("TEXTSTYLE"))))
                If StyIdn.IsNull Then StyIdn = RefDbs.TableEntry(RefDbs.StyTbl, "Standard")
                Return StyIdn
            End Get
            Set(value As ObjectId)
                TouchMe()
                StyNam = CType(value.Dbs.ObjTbl(value.Hnd), SymbolTableRecord).Name
            End Set
        End Property

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim LinLst As String() = Text.Split(ChrW(10))
            Dim TxtWid As Double = If(BoxWid > 0, BoxWid, 0.6 * TxtHgt * Math.Max(1, LinLst.Max(Function(L) L.Length)))
            Dim TxtTal As Double = TxtHgt * (1 + 0.67 * (LinLst.Length - 1)) * 1.0
            Dim ColIdx As Integer = (CInt(AttPnt) - 1) Mod 3, RowIdx As Integer = Math.Min(2, (CInt(AttPnt) - 1) \ 3)
            Dim DirX As New Vector3d(Math.Cos(TxtRot), Math.Sin(TxtRot), 0), DirY As New Vector3d(-Math.Sin(TxtRot), Math.Cos(TxtRot), 0)
            Dim TopLft As Point3d = LocPnt - DirX * (TxtWid * ColIdx / 2) + DirY * (TxtTal * RowIdx / 2)
            Dim ExtVal As New Extents3d
            ExtVal.AddPoint(TopLft)
            ExtVal.AddPoint(TopLft + DirX * TxtWid)
            ExtVal.AddPoint(TopLft - DirY * TxtTal)
            ExtVal.AddPoint(TopLft + DirX * TxtWid - DirY * TxtTal)
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            LocPnt = Mat.Apply(LocPnt)
            Dim SclVal As Double = Mat.GetScale()
            TxtHgt *= SclVal : BoxWid *= SclVal
            TxtRot = AngleAfter(Mat, TxtRot)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("location", LocPnt)
            Wtr.Add("height", TxtHgt)
            If BoxWid <> 0 Then Wtr.Add("width", BoxWid)
            If TxtRot <> 0 Then Wtr.Add("rotation", TxtRot)
            Wtr.Add("attachment", AttPnt.ToString)
            If StyNam IsNot Nothing Then Wtr.Add("style", StyNam)
            Wtr.Add("contents", TxtStr)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "location" : LocPnt = PropWriter.ToPoint(Val)
                Case "height" : TxtHgt = PropWriter.ToDouble(Val)
                Case "width" : BoxWid = PropWriter.ToDouble(Val)
                Case "rotation" : TxtRot = PropWriter.ToDouble(Val)
                Case "attachment" : AttPnt = CType([Enum].Parse(GetType(AttachmentPoint), Val, True), AttachmentPoint)
                Case "style" : StyNam = Val
                Case "contents" : TxtStr = Val
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>An attribute definition of a block.</summary>
    Public Class AttributeDefinition
        Inherits DBText

        Friend TagTxt As String = "", PmtTxt As String = ""
        Friend InvFlg As Boolean, CstFlg As Boolean

        Public Property Tag As String
            Get
                Return TagTxt
            End Get
            Set(value As String)
                TouchMe()
                TagTxt = value
            End Set
        End Property

        Public Property Prompt As String
            Get
                Return PmtTxt
            End Get
            Set(value As String)
                TouchMe()
                PmtTxt = value
            End Set
        End Property

        Public Property Invisible As Boolean
            Get
                Return InvFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                InvFlg = value
            End Set
        End Property

        Public Property Constant As Boolean
            Get
                Return CstFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                CstFlg = value
            End Set
        End Property

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("tag", TagTxt)
            If PmtTxt <> "" Then Wtr.Add("prompt", PmtTxt)
            If InvFlg Then Wtr.Add("invisible", "1")
            If CstFlg Then Wtr.Add("constant", "1")
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "tag" : TagTxt = Val
                Case "prompt" : PmtTxt = Val
                Case "invisible" : InvFlg = (Val = "1")
                Case "constant" : CstFlg = (Val = "1")
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>An attribute of a block reference.</summary>
    Public Class AttributeReference
        Inherits DBText

        Friend TagTxt As String = ""
        Friend InvFlg As Boolean

        Public Property Tag As String
            Get
                Return TagTxt
            End Get
            Set(value As String)
                TouchMe()
                TagTxt = value
            End Set
        End Property

        Public Property Invisible As Boolean
            Get
                Return InvFlg
            End Get
            Set(value As Boolean)
                TouchMe()
                InvFlg = value
            End Set
        End Property

        ''' <summary>The multiline text of a multiline attribute; the stand-in's attributes are single-line unless one is set.</summary>
        Public Property MTextAttribute As MText

        Public ReadOnly Property IsMTextAttribute As Boolean
            Get
                Return MTextAttribute IsNot Nothing
            End Get
        End Property

        ''' <summary>Takes tag, text, style, modes and geometry of a definition, placed by the block transform.</summary>
        Public Sub SetAttributeFromBlock(attDef As AttributeDefinition, blockTransform As Matrix3d)
            TouchMe()
            SetPropertiesFrom(attDef)
            TagTxt = attDef.TagTxt : InvFlg = attDef.InvFlg
            TxtStr = attDef.TxtStr : StyNam = attDef.StyNam
            HorMod = attDef.HorMod : VerMod = attDef.VerMod : WidFac = attDef.WidFac
            PosPnt = attDef.PosPnt : AlnPnt = attDef.AlnPnt : TxtHgt = attDef.TxtHgt : TxtRot = attDef.TxtRot
            If attDef.FldObj IsNot Nothing Then FldObj = New Field(attDef.FldObj.FldCod, True) With {.OwnObj = Me}
            ApplyTransform(blockTransform)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("tag", TagTxt)
            If InvFlg Then Wtr.Add("invisible", "1")
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "tag" : TagTxt = Val
                Case "invisible" : InvFlg = (Val = "1")
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>The attributes of a block reference (For Each gives their ids).</summary>
    Public NotInheritable Class AttributeCollection
        Inherits RXObject
        Implements IEnumerable(Of ObjectId)

        Private ReadOnly BlkRef As BlockReference

        Friend Sub New(BlkRef As BlockReference)
            Me.BlkRef = BlkRef
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Live().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ObjectId
            Get
                Return Live()(index)
            End Get
        End Property

        ''' <summary>Makes an attribute resident, owned by the block reference.</summary>
        Public Function AppendAttribute(attributeReference As AttributeReference) As ObjectId
            If BlkRef.Dbs Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            BlkRef.TouchMe()
            Dim AttIdn As ObjectId = BlkRef.Dbs.AddObject(attributeReference, BlkRef.ObjectId)
            BlkRef.AttLst.Add(AttIdn)
            Return AttIdn
        End Function

        Private Function Live() As List(Of ObjectId)
            Return BlkRef.AttLst.Where(Function(A) A.IsValid AndAlso Not A.IsErased).ToList()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Live().GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>An insert of a block: position, rotation, scale and attributes.</summary>
    Public Class BlockReference
        Inherits Entity

        Friend PosPnt As Point3d
        Friend BlkIdn As ObjectId
        Friend BlkRot As Double
        Friend SclFac As New Scale3d(1, 1, 1)
        Friend AttLst As New List(Of ObjectId)
        Friend DynIdn As ObjectId
        Friend DynDic As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New()
        End Sub

        Public Sub New(position As Point3d, blockId As ObjectId)
            PosPnt = position
            BlkIdn = blockId
        End Sub

        Public Property Position As Point3d
            Get
                Return PosPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                Dim DspMat As Matrix3d = Matrix3d.Displacement(PosPnt.GetVectorTo(value))
                PosPnt = value
                MoveAttributes(DspMat)
            End Set
        End Property

        ''' <summary>Rotation in radians about the insertion point.</summary>
        Public Property Rotation As Double
            Get
                Return BlkRot
            End Get
            Set(value As Double)
                TouchMe()
                BlkRot = value
            End Set
        End Property

        Public Property ScaleFactors As Scale3d
            Get
                Return SclFac
            End Get
            Set(value As Scale3d)
                TouchMe()
                SclFac = value
            End Set
        End Property

        Public Property BlockTableRecord As ObjectId
            Get
                Return BlkIdn
            End Get
            Set(value As ObjectId)
                TouchMe()
                BlkIdn = value
            End Set
        End Property

        ''' <summary>The dynamic block the reference was made from; its own (anonymous) block once a property changed.</summary>
        Public ReadOnly Property DynamicBlockTableRecord As ObjectId
            Get
                Return If(DynIdn.IsNull, BlkIdn, DynIdn)
            End Get
        End Property

        ''' <summary>A reference to a block that declares dynamic properties.</summary>
        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                Return DynamicRecord() IsNot Nothing AndAlso DynamicRecord().DynLst.Count > 0
            End Get
        End Property

        ''' <summary>The properties the dynamic block declares, with this reference's values.</summary>
        Public ReadOnly Property DynamicBlockReferencePropertyCollection As DynamicBlockReferencePropertyCollection
            Get
                Dim PrpCol As New DynamicBlockReferencePropertyCollection
                If Not IsDynamicBlock Then Return PrpCol
                For Each DynPrp As KeyValuePair(Of String, Object) In DynamicRecord().DynLst
                    PrpCol.Add(New DynamicBlockReferenceProperty(Me, DynPrp.Key))
                Next
                Return PrpCol
            End Get
        End Property

        Private Function DynamicRecord() As BlockTableRecord
            Dim DynRec As ObjectId = DynamicBlockTableRecord
            If Not DynRec.IsValid Then Return Nothing
            Return TryCast(DynRec.Dbs.ObjTbl(DynRec.Hnd), BlockTableRecord)
        End Function

        ''' <summary>A dynamic property's value: the reference's own, else the block's default.</summary>
        Friend Function DynamicValue(PrpNam As String) As Object
            Dim PrpVal As Object = Nothing
            If DynDic.TryGetValue(PrpNam, PrpVal) Then Return PrpVal
            Return DynamicRecord().DynLst.First(Function(P) String.Equals(P.Key, PrpNam, StringComparison.OrdinalIgnoreCase)).Value
        End Function

        ''' <summary>Sets a dynamic property; the first change gives the reference an anonymous copy of the block as its own.</summary>
        Friend Sub SetDynamic(PrpNam As String, PrpVal As Object)
            TouchMe()
            If DynIdn.IsNull AndAlso Dbs IsNot Nothing Then
                Dim DynRec As BlockTableRecord = DynamicRecord()
                Dim AnoRec As New BlockTableRecord With {.Name = "*U", .Origin = DynRec.OrgPnt}
                CType(Dbs.ObjTbl(Dbs.BlkTbl.Hnd), BlockTable).Add(AnoRec)
                For Each EntIdn As ObjectId In DynRec
                    AnoRec.AppendEntity(CType(Dbs.ObjTbl(EntIdn.Hnd).Clone(), Entity))
                Next
                DynIdn = BlkIdn
                BlkIdn = AnoRec.ObjectId
            End If
            DynDic(PrpNam) = PrpVal
        End Sub

        ''' <summary>Copies of the block's entities placed by the reference's transform (not in a database).</summary>
        Public Sub Explode(entitySet As DBObjectCollection)
            Dim BlkRec As BlockTableRecord = CType(BlkIdn.GetObject(OpenMode.ForRead), BlockTableRecord)
            Dim XfmMat As Matrix3d = BlockTransform
            For Each EntIdn As ObjectId In BlkRec
                Dim EntVal As Entity = TryCast(EntIdn.GetObject(OpenMode.ForRead), Entity)
                ' Attribute definitions are skipped here. In BricsCAD, Explode on a block
                ' reference returns the block's attribute definitions among the pieces.
                If EntVal Is Nothing OrElse EntVal.IsErased OrElse TypeOf EntVal Is AttributeDefinition Then Continue For
                Dim CpyEnt As Entity = CType(EntVal.Clone(), Entity)
                CpyEnt.ApplyTransform(XfmMat)
                entitySet.Add(CpyEnt)
            Next
        End Sub

        ''' <summary>Explodes the reference into the block that holds it (the reference stays).</summary>
        Public Sub ExplodeToOwnerSpace()
            Dim EntSet As New DBObjectCollection
            Explode(EntSet)
            Dim OwnRec As BlockTableRecord = CType(OwnIdn.GetObject(OpenMode.ForWrite), BlockTableRecord)
            For Each CpyEnt As Entity In EntSet
                OwnRec.AppendEntity(CpyEnt)
            Next
        End Sub

        ''' <summary>Name of the block.</summary>
        Public ReadOnly Property Name As String
            Get
                If Not BlkIdn.IsValid Then Return ""
                Return CType(BlkIdn.Dbs.ObjTbl(BlkIdn.Hnd), SymbolTableRecord).Name
            End Get
        End Property

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        ''' <summary>From block coordinates to world: move the block origin to the position, scale, rotate.</summary>
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Dim BlkOrg As Point3d = Point3d.Origin
                If BlkIdn.IsValid Then BlkOrg = CType(BlkIdn.Dbs.ObjTbl(BlkIdn.Hnd), BlockTableRecord).OrgPnt
                Dim SclMat As Matrix3d = Matrix3d.FromValues(New Double() {SclFac.X, 0, 0, 0, 0, SclFac.Y, 0, 0, 0, 0, SclFac.Z, 0, 0, 0, 0, 1})
                Return Matrix3d.Displacement(PosPnt.GetAsVector()) * Matrix3d.Rotation(BlkRot, Vector3d.ZAxis, Point3d.Origin) * SclMat * Matrix3d.Displacement(BlkOrg.GetAsVector().Negate())
            End Get
        End Property

        Private Sub MoveAttributes(Mat As Matrix3d)
            If Dbs Is Nothing Then Exit Sub
            For Each AttIdn As ObjectId In AttLst
                Dim AttObj As DBObject = Nothing
                If Dbs.ObjTbl.TryGetValue(AttIdn.Hnd, AttObj) Then
                    AttObj.TouchMe()
                    CType(AttObj, Entity).ApplyTransform(Mat)
                End If
            Next
        End Sub

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            If BlkIdn.IsValid Then
                Dim BlkMat As Matrix3d = BlockTransform
                For Each EntIdn As ObjectId In CType(BlkIdn.Dbs.ObjTbl(BlkIdn.Hnd), BlockTableRecord)
                    Dim EntVal As Entity = CType(BlkIdn.Dbs.ObjTbl(EntIdn.Hnd), Entity)
                    If TypeOf EntVal Is AttributeDefinition Then Continue For
                    Dim EntExt As Extents3d = EntVal.ComputeExtents()
                    EntExt.TransformBy(BlkMat)
                    ExtVal.AddExtents(EntExt)
                Next
            End If
            If Dbs IsNot Nothing Then
                For Each AttIdn As ObjectId In AttLst
                    Dim AttObj As DBObject = Nothing
                    If Dbs.ObjTbl.TryGetValue(AttIdn.Hnd, AttObj) AndAlso Not AttObj.ErsFlg Then ExtVal.AddExtents(CType(AttObj, Entity).ComputeExtents())
                Next
            End If
            If ExtVal.IsEmpty Then ExtVal.AddPoint(PosPnt)
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            PosPnt = Mat.Apply(PosPnt)
            BlkRot = AngleAfter(Mat, BlkRot)
            Dim SclVal As Double = Mat.GetScale()
            SclFac = New Scale3d(SclFac.X * SclVal, SclFac.Y * SclVal, SclFac.Z * SclVal)
            MoveAttributes(Mat)
        End Sub

        Friend Overrides Sub AdoptChild(ChdIdn As ObjectId, ChdKey As String)
            AttLst.Add(ChdIdn)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("block", Name)
            Wtr.Add("position", PosPnt)
            If BlkRot <> 0 Then Wtr.Add("rotation", BlkRot)
            If SclFac.X <> 1 OrElse SclFac.Y <> 1 OrElse SclFac.Z <> 1 Then Wtr.Add("scale", New Point3d(SclFac.X, SclFac.Y, SclFac.Z))
            If Not DynIdn.IsNull Then Wtr.Add("dynblock", CType(Dbs.ObjTbl(DynIdn.Hnd), SymbolTableRecord).Name)
            For Each DynPrp As KeyValuePair(Of String, Object) In DynDic
                Wtr.Add("dynprop", DynPrp.Key & "|" & PropWriter.ValueText(DynPrp.Value))
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "block"
                    Dim LodDbs As Database = DrawingFile.Loading
                    DrawingFile.Later(Sub()
                                          BlkIdn = LodDbs.TableEntry(LodDbs.BlkTbl, Val)
                                          If BlkIdn.IsNull Then Throw New FormatException("Unknown block " & Val)
                                      End Sub)
                Case "dynblock"
                    Dim LodDbs As Database = DrawingFile.Loading
                    DrawingFile.Later(Sub() DynIdn = LodDbs.TableEntry(LodDbs.BlkTbl, Val))
                Case "dynprop"
                    Dim DynPrp As KeyValuePair(Of String, Object) = PropWriter.ToDynProp(Val)
                    DynDic(DynPrp.Key) = DynPrp.Value
                Case "position" : PosPnt = PropWriter.ToPoint(Val)
                Case "rotation" : BlkRot = PropWriter.ToDouble(Val)
                Case "scale"
                    Dim SclPnt As Point3d = PropWriter.ToPoint(Val)
                    SclFac = New Scale3d(SclPnt.X, SclPnt.Y, SclPnt.Z)
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A paper space viewport (a plain holder).</summary>
    Public Class Viewport
        Inherits Entity

        Public Property CenterPoint As Point3d
        Public Property Width As Double
        Public Property Height As Double

        Friend Overrides Function ComputeExtents() As Extents3d
            Return New Extents3d(CenterPoint - New Vector3d(Width / 2, Height / 2, 0), CenterPoint + New Vector3d(Width / 2, Height / 2, 0))
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            CenterPoint = Mat.Apply(CenterPoint)
        End Sub
    End Class

    ''' <summary>A property of a dynamic block reference: its value is the reference's.</summary>
    Public Class DynamicBlockReferenceProperty

        Private ReadOnly BlkRef As BlockReference

        Friend Sub New(OwnRef As BlockReference, PrpNam As String)
            BlkRef = OwnRef
            PropertyName = PrpNam
        End Sub

        Public ReadOnly Property PropertyName As String
        ''' <summary>
        ''' Nothing sets this, so it is always False in this stub. In BricsCAD it is True for
        ''' dynamic properties whose value cannot be changed.
        ''' </summary>
        Public ReadOnly Property [ReadOnly] As Boolean

        Public Property Value As Object
            Get
                Return BlkRef.DynamicValue(PropertyName)
            End Get
            Set(value As Object)
                BlkRef.SetDynamic(PropertyName, value)
            End Set
        End Property
    End Class

    Public Class DynamicBlockReferencePropertyCollection
        Inherits List(Of DynamicBlockReferenceProperty)
    End Class

    ''' <summary>
    ''' A text field: text with %&lt;...&gt;% codes. Evaluate puts the value into the text of the object the field is
    ''' set on. Codes evaluated: %&lt;\AcObjProp Object(%&lt;\_ObjId H&gt;%).Prop \f "fmt"&gt;% (a numeric property of the object
    ''' with handle H, format %prN decimals, %ct8[F] times F, %ps[pre,suf]); others show as ####.
    ''' </summary>
    Public Class Field
        Inherits DBObject

        Friend FldCod As String = ""
        Friend OwnObj As DBObject
        Friend ParFld As Field, ParIdx As Integer

        Public Sub New()
        End Sub

        Public Sub New(value As String, textField As Boolean)
            FldCod = value
        End Sub

        Public Function GetFieldCode() As String
            Return FldCod
        End Function

        ''' <summary>Sets the code; a child's code replaces its piece of the parent's code.</summary>
        Public Sub SetFieldCode(fieldCode As String)
            FldCod = fieldCode
            If ParFld IsNot Nothing Then
                Dim PceLst As List(Of Tuple(Of Integer, Integer)) = Pieces(ParFld.FldCod)
                If ParIdx < PceLst.Count Then ParFld.FldCod = ParFld.FldCod.Substring(0, PceLst(ParIdx).Item1) & fieldCode & ParFld.FldCod.Substring(PceLst(ParIdx).Item1 + PceLst(ParIdx).Item2)
            End If
        End Sub

        ''' <summary>The %&lt;...&gt;% pieces of the code, each as a field of its own.</summary>
        Public Function GetChildren() As Field()
            Dim PceLst As List(Of Tuple(Of Integer, Integer)) = Pieces(FldCod)
            Return PceLst.Select(Function(P, I) New Field(FldCod.Substring(P.Item1, P.Item2), False) With {.ParFld = Me, .ParIdx = I}).ToArray
        End Function

        ''' <summary>Computes the text and puts it into the object the field is set on (a child evaluates its parent).</summary>
        Public Sub Evaluate()
            If ParFld IsNot Nothing Then ParFld.Evaluate() : Exit Sub
            If OwnObj Is Nothing Then Exit Sub
            Dim TxtVal As String = FldCod
            Dim PceLst As List(Of Tuple(Of Integer, Integer)) = Pieces(FldCod)
            For PceIdx As Integer = PceLst.Count - 1 To 0 Step -1
                TxtVal = TxtVal.Substring(0, PceLst(PceIdx).Item1) & PieceValue(FldCod.Substring(PceLst(PceIdx).Item1, PceLst(PceIdx).Item2)) & TxtVal.Substring(PceLst(PceIdx).Item1 + PceLst(PceIdx).Item2)
            Next
            If TypeOf OwnObj Is MText Then CType(OwnObj, MText).TxtStr = TxtVal
            If TypeOf OwnObj Is DBText Then CType(OwnObj, DBText).TxtStr = TxtVal
        End Sub

        ''' <summary>Start and length of the outermost %&lt;...&gt;% pieces.</summary>
        Private Shared Function Pieces(CodTxt As String) As List(Of Tuple(Of Integer, Integer))
            Dim PceLst As New List(Of Tuple(Of Integer, Integer))
            Dim ChrIdx As Integer = 0, BegIdx As Integer = -1, DepVal As Integer = 0
            Do While ChrIdx < CodTxt.Length - 1
                If CodTxt.Substring(ChrIdx, 2) = "%<" Then
                    If DepVal = 0 Then BegIdx = ChrIdx
                    DepVal += 1 : ChrIdx += 2
                ElseIf CodTxt.Substring(ChrIdx, 2) = ">%" AndAlso DepVal > 0 Then
                    DepVal -= 1 : ChrIdx += 2
                    If DepVal = 0 Then PceLst.Add(Tuple.Create(BegIdx, ChrIdx - BegIdx))
                Else
                    ChrIdx += 1
                End If
            Loop
            Return PceLst
        End Function

        Private Function PieceValue(PceTxt As String) As String
            Dim PceMat As Match = Regex.Match(PceTxt, "^%<\\AcObjProp Object\(%<\\_ObjId ([0-9A-Fa-f]+)>%\)\.(\w+)(?: \\f ""([^""]*)"")?>%$")
            Dim PrpObj As DBObject = Nothing
            If Not PceMat.Success OrElse OwnObj.Dbs Is Nothing OrElse Not OwnObj.Dbs.ObjTbl.TryGetValue(Convert.ToInt64(PceMat.Groups(1).Value, 16), PrpObj) Then Return "####"
            Dim PrpInf As Reflection.PropertyInfo = PrpObj.GetType.GetProperty(PceMat.Groups(2).Value)
            If PrpInf Is Nothing Then Return "####"
            Dim FmtTxt As String = PceMat.Groups(3).Value
            Dim PrpVal As Object = PrpInf.GetValue(PrpObj)
            If TypeOf PrpVal Is Point3d Then
                ' * %ptN picks the coordinates by bits: 1 X, 2 Y, 4 Z (all when not given)
                Dim PntMat As Match = Regex.Match(FmtTxt, "%pt(\d)")
                Dim BitVal As Integer = If(PntMat.Success, CInt(PntMat.Groups(1).Value), 7)
                Dim CrdArr As Double() = CType(PrpVal, Point3d).ToArray
                Dim CrdLst As New List(Of String)
                For CrdIdx As Integer = 0 To 2
                    If (BitVal And (1 << CrdIdx)) <> 0 Then CrdLst.Add(FormatNumber(CrdArr(CrdIdx), FmtTxt))
                Next
                Return String.Join(", ", CrdLst)
            End If
            Return FormatNumber(Convert.ToDouble(PrpVal), FmtTxt)
        End Function

        Private Shared Function FormatNumber(NumVal As Double, FmtTxt As String) As String
            Dim FacMat As Match = Regex.Match(FmtTxt, "%ct8\[([^\]]+)\]")
            If FacMat.Success Then NumVal *= Double.Parse(FacMat.Groups(1).Value, CultureInfo.InvariantCulture)
            Dim PrcMat As Match = Regex.Match(FmtTxt, "%pr(\d)")
            Dim ValTxt As String = NumVal.ToString("F" & If(PrcMat.Success, PrcMat.Groups(1).Value, "4"), CultureInfo.InvariantCulture)
            Dim AffMat As Match = Regex.Match(FmtTxt, "%ps\[([^,\]]*),([^\]]*)\]")
            If AffMat.Success Then ValTxt = AffMat.Groups(1).Value & ValTxt & AffMat.Groups(2).Value
            Return ValTxt
        End Function
    End Class

    ''' <summary>A hyperlink of an entity: the linked file or address, its description and a place inside it.</summary>
    Public Class HyperLink
        Implements IDisposable

        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property SubLocation As String = ""

        ''' <summary>The description, or the name when there is none.</summary>
        Public ReadOnly Property DisplayString As String
            Get
                Return If(String.IsNullOrEmpty(Description), Name, Description)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The hyperlinks of one entity; adding changes the entity.</summary>
    Public Class HyperLinkCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly OwnEnt As Entity

        Friend Sub New(Owner As Entity)
            OwnEnt = Owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return OwnEnt.HplLst.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As HyperLink
            Get
                Return OwnEnt.HplLst(index)
            End Get
        End Property

        Public Sub Add(value As HyperLink)
            OwnEnt.TouchMe()
            OwnEnt.HplLst.Add(value)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return OwnEnt.HplLst.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
