' Turns drawing objects into coloured point lists for drawing as vectors. ToVectors checks the
' object's type and samples its geometry into point lists, each paired with a colour from
' SupExtEntity.TrueColor. Block references and single-line text are handled by recursing on
' temporary exploded or converted objects, which it then disposes. Objects of other types give an
' empty list. TrueColorX separately works out an entity's colour and alpha, and follows the layer
' when the colour is ByLayer.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports DotNetSupp

Module ObjectExtract

    ''' <summary>
    ''' Collects the type names in a list and joins them with commas, so the result starts
    ''' ARC,CIRCLE and ends with TEXT.
    ''' </summary>
    Public Function Supported() As String

        Dim LstTyp As New List(Of String)

        LstTyp.Add("ARC")
        LstTyp.Add("CIRCLE")
        LstTyp.Add("ELLIPSE")
        LstTyp.Add("LINE")
        LstTyp.Add("MTEXT")
        LstTyp.Add("LWPOLYLINE")
        LstTyp.Add("POLYLINE")
        LstTyp.Add("TEXT")

        Return GenStrings.Joined(LstTyp, ",")

    End Function

    ''' <summary>
    ''' Each entry is one stroke: a colour and the ordered points to connect. Curves are
    ''' approximated by sampled points, so an arc, circle or line gives one entry, while a block or
    ''' text can give many.
    ''' </summary>
    Public Function ToVectors(ByVal PrcObj As DBObject) As List(Of KeyValuePair(Of Drawing.Color, List(Of Point3d)))

        Dim ResLst As New List(Of KeyValuePair(Of Drawing.Color, List(Of Point3d)))

        If TypeOf PrcObj Is BlockReference Then

            Dim ExpCol As New DBObjectCollection
            Dim BlkObj As BlockReference = DirectCast(PrcObj, BlockReference)
            ' Explode gives new copies of the block's contents that are not in the database. Each
            ' copy is converted recursively, so nested blocks are flattened, and is then disposed
            ' because nothing else owns it.
            BlkObj.Explode(ExpCol)

            Dim ExpObj As DBObject
            For Each ExpObj In ExpCol
                ResLst.AddRange(ToVectors(ExpObj))
                ExpObj.Dispose()
            Next

        ElseIf TypeOf PrcObj Is Arc Then

            Dim ArcObj As Arc = DirectCast(PrcObj, Arc)
            Dim ArcLst As New List(Of Point3d)
            ' An arc through the start, middle and end points rebuilds the curve as a geometry
            ' object. The endpoints are added explicitly around the sampled points, and the
            ' Finally block disposes the arc even if sampling throws.
            Dim ArcCir As CircularArc3d = New CircularArc3d(ArcObj.StartPoint, SupExtArc.MidPoint(ArcObj), ArcObj.EndPoint)
            Try
                ArcLst.Add(ArcCir.StartPoint)
                ArcLst.AddRange(ExtCircularArc.Points(ArcCir, 0.01))
                ArcLst.Add(ArcCir.EndPoint)
            Finally
                If ArcCir IsNot Nothing Then ArcCir.Dispose()
            End Try
            Dim TruCol As Drawing.Color = SupExtEntity.TrueColor(ArcObj)
            ResLst.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(TruCol, ArcLst))

        ElseIf TypeOf PrcObj Is Circle Then

            Dim CirObj As Circle = DirectCast(PrcObj, Circle)
            Dim CirLst As New List(Of Point3d)
            Dim RotVal As Double = 0.0
            ' The angle value runs 0, 12, 24 up to 360, which gives 31 points where the first and
            ' last coincide, so the circle is drawn closed.
            Do Until RotVal > 360
                Dim NewPnt As Point3d = ExtMath.PntPolar(CirObj.Center, RotVal, CirObj.Radius, Double.MinValue)
                CirLst.Add(NewPnt)
                RotVal += 12
            Loop
            Dim TruCol As Drawing.Color = SupExtEntity.TrueColor(CirObj)
            ResLst.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(TruCol, CirLst))

        ElseIf TypeOf PrcObj Is Ellipse Then

            Dim EllObj As Ellipse = DirectCast(PrcObj, Ellipse)
            Dim EllLst As New List(Of Point3d)
            Dim EndDst As Double = EllObj.GetDistanceAtParameter(EllObj.EndParam)
            ' Fifty equal steps along the curve length give up to 51 points from distance 0 to the
            ' end. For a length of 100, a point falls every 2 units.
            Dim IncVal As Double = EndDst / 50
            For CurDst As Double = 0 To EndDst Step IncVal
                Dim NewPnt As Point3d = EllObj.GetPointAtDist(CurDst)
                EllLst.Add(NewPnt)
            Next
            Dim TruCol As Drawing.Color = SupExtEntity.TrueColor(EllObj)
            ResLst.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(TruCol, EllLst))

        ElseIf TypeOf PrcObj Is Line Then

            Dim LinObj As Line = DirectCast(PrcObj, Line)
            Dim LinLst As New List(Of Point3d)
            LinLst.Add(LinObj.StartPoint)
            LinLst.Add(LinObj.EndPoint)
            Dim TruCol As Drawing.Color = SupExtEntity.TrueColor(LinObj)
            ResLst.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(TruCol, LinLst))

        ElseIf TypeOf PrcObj Is Polyline Then

            Dim PllObj As Polyline = DirectCast(PrcObj, Polyline)
            Dim PllLst As New List(Of Point3d)
            For I = 0 To PllObj.NumberOfVertices - 1
                PllLst.Add(PllObj.GetPoint3dAt(I))
                Dim BulVal As Double = PllObj.GetBulgeAt(I)
                ' For a lightweight polyline the parameter at a vertex is its index, so parameter
                ' plus 0.5 is the middle of the bulged segment, and the arc through the start,
                ' middle and next vertex is sampled. The last vertex has a segment only when the
                ' polyline is closed, and then its next vertex is index 0.
                If BulVal.Equals(0) = False AndAlso (I < PllObj.NumberOfVertices - 1 OrElse PllObj.Closed) Then
                    Dim NxtIdx As Integer = IIf(I < PllObj.NumberOfVertices - 1, I + 1, 0)
                    Dim PntS As Point3d = PllObj.GetPoint3dAt(I)
                    Dim PntE As Point3d = PllObj.GetPoint3dAt(NxtIdx)
                    Dim SttPrm As Double = PllObj.GetParameterAtPoint(SupExtPoint3d.Last(PllLst))
                    Dim PntM As Point3d = PllObj.GetPointAtParameter(SttPrm + 0.5)
                    Using ArcCir As New CircularArc3d(PntS, PntM, PntE)
                        PllLst.AddRange(ExtCircularArc.Points(ArcCir, 0.1))
                    End Using
                End If
            Next
            ' Repeating the start point closes the outline of a closed polyline.
            If PllObj.Closed Then PllLst.Add(PllObj.StartPoint)
            Dim TruCol As Drawing.Color = SupExtEntity.TrueColor(PllObj)
            ResLst.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(TruCol, PllLst))

        ElseIf TypeOf PrcObj Is Polyline2d Then

            Dim PllObj As Polyline2d = DirectCast(PrcObj, Polyline2d)
            Dim PllLst As New List(Of Point3d)
            ' Only vertex positions are used here, so any bulges are drawn as straight segments.
            ' GetObject needs a transaction opened by the caller.
            For Each ObjId As ObjectId In PllObj
                Dim ChkVrt As Vertex2d = ObjId.GetObject(OpenMode.ForRead)
                PllLst.Add(ChkVrt.Position)
            Next
            If PllObj.Closed Then PllLst.Add(PllObj.StartPoint)
            Dim TruCol As Drawing.Color = SupExtEntity.TrueColor(PllObj)
            ResLst.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(TruCol, PllLst))

        ElseIf TypeOf PrcObj Is Polyline3d Then

            Dim PllObj As Polyline3d = DirectCast(PrcObj, Polyline3d)
            Dim PllLst As New List(Of Point3d)
            For Each ObjId As ObjectId In PllObj
                Dim ChkVrt As PolylineVertex3d = ObjId.GetObject(OpenMode.ForRead)
                PllLst.Add(ChkVrt.Position)
            Next
            If PllObj.Closed Then PllLst.Add(PllObj.StartPoint)
            Dim TruCol As Drawing.Color = SupExtEntity.TrueColor(PllObj)
            ResLst.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(TruCol, PllLst))

        ElseIf TypeOf PrcObj Is MText Then

            Dim MteObj As MText = DirectCast(PrcObj, MText)
            Dim TruCol As Drawing.Color = SupExtEntity.TrueColor(MteObj)
            ' The text is converted to polylines. Each polyline becomes its own stroke from its
            ' vertices alone, all strokes take the MText's colour, and each polyline is disposed
            ' once read.
            Dim PllCol As List(Of Polyline) = SupExtText.ToPolylines(MteObj)
            For Each PllObj In PllCol
                Dim AddLst As New List(Of Point3d)
                For I = 0 To PllObj.NumberOfVertices - 1
                    AddLst.Add(PllObj.GetPoint3dAt(I))
                Next
                ResLst.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(TruCol, AddLst))
                PllObj.Dispose()
            Next

        ElseIf TypeOf PrcObj Is DBText Then

            Dim TxtObj As DBText = DirectCast(PrcObj, DBText)
            ' Single-line text goes through a temporary MText so that it follows the MText path.
            ' Using disposes the MText after the recursion.
            Using MteObj As MText = SupExtText.ToMtext(TxtObj)
                ResLst.AddRange(ToVectors(MteObj))
            End Using

        End If

        Return ResLst

    End Function

    ''' <summary>
    ''' Works out an entity's display colour, starting from white. Colour index 256 means ByLayer,
    ''' so the colour then comes from the entity's layer; otherwise the entity's own colour is used.
    ''' </summary>
    Public Function TrueColorX(ChkEnt As Entity) As Drawing.Color

        Dim TruCol As Drawing.Color = Drawing.Color.White
        If ChkEnt.ColorIndex = 256 Then

            Dim LayRcd As LayerTableRecord = ChkEnt.LayerId.GetObject(OpenMode.ForRead)
            TruCol = LayRcd.Color.ColorValue

            ' Alpha comes from the entity when its transparency is by alpha, or from the layer when
            ' it is ByLayer. If building the colour fails, the result is fully opaque.
            If ChkEnt.Transparency.IsByAlpha OrElse (ChkEnt.Transparency.IsByLayer AndAlso LayRcd.Transparency.IsByAlpha) Then
                Try
                    Dim AlpVal As Byte = If(ChkEnt.Transparency.IsByAlpha, ChkEnt.Transparency.Alpha, LayRcd.Transparency.Alpha)
                    TruCol = Drawing.Color.FromArgb(AlpVal, TruCol.R, TruCol.G, TruCol.B)
                Catch ex As Exception
                    TruCol = Drawing.Color.FromArgb(255, TruCol.R, TruCol.G, TruCol.B)
                End Try
            End If

        Else

            TruCol = ChkEnt.Color.ColorValue

            ' Only an explicit alpha on the entity changes the opacity here; a ByLayer
            ' transparency is not looked up in this branch.
            If ChkEnt.Transparency.IsByAlpha Then
                Try
                    TruCol = Drawing.Color.FromArgb(ChkEnt.Transparency.Alpha, TruCol.R, TruCol.G, TruCol.B)
                Catch ex As Exception
                    TruCol = Drawing.Color.FromArgb(255, TruCol.R, TruCol.G, TruCol.B)
                End Try
            End If

        End If

        Return TruCol

    End Function

End Module
