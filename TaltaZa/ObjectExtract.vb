' Flattens drawing entities into coloured point lists, each list a chain of points that traces one
' piece of the shape. ToVectors dispatches on the entity type: straight geometry yields its
' vertices, and curves are sampled into points. Block references, text and multiline text are
' turned into simpler entities and fed back through ToVectors, and the temporary entities are
' disposed once read. Reading vertex and layer ids through GetObject needs an active transaction.
Imports Teigha.Geometry
Imports Teigha.DatabaseServices

Imports DotNetSupp

Friend Module ObjectExtract

    ''' <summary>
    ''' Builds a comma-joined list of entity type names, in this fixed order.
    ''' </summary>
    Function Supported() As String

        Dim AryStr As New List(Of String)

        AryStr.Add("ARC")
        AryStr.Add("CIRCLE")
        AryStr.Add("ELLIPSE")
        AryStr.Add("LINE")
        AryStr.Add("MTEXT")
        AryStr.Add("LWPOLYLINE")
        AryStr.Add("POLYLINE")
        AryStr.Add("TEXT")

        Return GenStrings.Joined(AryStr, ",")

    End Function

    ''' <summary>
    ''' Returns one pair per traced piece: the entity's colour and its ordered points. Any type not
    ''' matched below yields an empty list.
    ''' </summary>
    Function ToVectors(PrcObj As DBObject) As List(Of KeyValuePair(Of Drawing.Color, List(Of Point3d)))

        ToVectors = New List(Of KeyValuePair(Of Drawing.Color, List(Of Point3d)))

        If TypeOf PrcObj Is BlockReference Then

            ' Exploded pieces live only in memory, so each is disposed after being traced. Nested
            ' block references recurse again, and all pieces go into one flat list.
            Dim TmpObjCol As New DBObjectCollection, BlkRef As BlockReference = PrcObj : BlkRef.Explode(TmpObjCol)
            For Each TmpObj As DBObject In TmpObjCol : ToVectors.AddRange(ToVectors(TmpObj)) : TmpObj.Dispose() : Next

        ElseIf TypeOf PrcObj Is Arc Then

            Dim Fig As Arc = PrcObj
            Dim Pnts As New List(Of Point3d)
            ' The arc is rebuilt through its start, middle and end points. The exact endpoints
            ' bracket the sampled points, so the chain starts and ends on the real arc ends.
            Using CurCrc As New CircularArc3d(Fig.StartPoint, SupExtArc.MidPoint(Fig), Fig.EndPoint)
                Pnts.Add(CurCrc.StartPoint) : Pnts.AddRange(ExtCircularArc.Points(CurCrc)) : Pnts.Add(CurCrc.EndPoint)
            End Using
            Dim CurClr As Drawing.Color = SupExtEntity.TrueColor(Fig) : ToVectors.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(CurClr, Pnts))

        ElseIf TypeOf PrcObj Is Circle Then

            Dim Fig As Circle = PrcObj
            Dim Pnts As New List(Of Point3d)
            ' The angle steps 0, 12, 24 … 360, giving 31 points; the 360 step ends the chain on
            ' its starting angle.
            Dim CurAng As Double = 0 : While CurAng <= 360
                Pnts.Add(ExtMath.PntPolar(Fig.Center, CurAng, Fig.Radius)) : CurAng = CurAng + 12
            End While
            Dim CurClr As Drawing.Color = SupExtEntity.TrueColor(Fig) : ToVectors.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(CurClr, Pnts))

        ElseIf TypeOf PrcObj Is Ellipse Then

            Dim Fig As Ellipse = PrcObj
            Dim Pnts As New List(Of Point3d)
            ' The full curve length, split into 50 equal steps, gives 51 points from the start to
            ' the end.
            Dim Dis As Double = Fig.GetDistanceAtParameter(Fig.EndParam)
            Dim DisStp As Double = Dis / 50
            ' Math.Min keeps rounding in DisStp * 50 from stepping past the curve's end.
            For StpIdx As Integer = 0 To 50 : Pnts.Add(Fig.GetPointAtDist(Math.Min(DisStp * StpIdx, Dis))) : Next
            Dim CurClr As Drawing.Color = SupExtEntity.TrueColor(Fig) : ToVectors.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(CurClr, Pnts))

        ElseIf TypeOf PrcObj Is Line Then

            Dim Fig As Line = PrcObj
            Dim Pnts As New List(Of Point3d)
            Pnts.Add(Fig.StartPoint) : Pnts.Add(Fig.EndPoint)
            Dim CurClr As Drawing.Color = SupExtEntity.TrueColor(Fig) : ToVectors.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(CurClr, Pnts))

        ElseIf TypeOf PrcObj Is Polyline Then

            Dim Fig As Polyline = PrcObj
            Dim Pnts As New List(Of Point3d)
            For Idx As Integer = 0 To Fig.NumberOfVertices - 1
                Pnts.Add(Fig.GetPoint3dAt(Idx))
                Dim Blg As Double = Fig.GetBulgeAt(Idx)
                ' A nonzero bulge marks an arc segment, which is only sampled when a following
                ' vertex exists, or the polyline is closed and the last vertex wraps back to
                ' vertex 0.
                If Not Blg.Equals(0.0) AndAlso (Idx < Fig.NumberOfVertices - 1 OrElse Fig.Closed) Then
                    Dim IdxNxt As Integer = CInt(IIf(Idx < Fig.NumberOfVertices - 1, Idx + 1, 0))
                    Dim Pnt1 As Point3d = Fig.GetPoint3dAt(Idx)
                    Dim Pnt3 As Point3d = Fig.GetPoint3dAt(IdxNxt)
                    Dim ParAto As Double = Fig.GetParameterAtPoint(SupExtPoint3d.Last(Pnts))
                    ' A lightweight polyline's parameter runs one unit per segment, so adding 0.5
                    ' reaches the middle of the arc. For example, vertex 2 sits at parameter 2,
                    ' and the middle of its arc is at 2.5.
                    Dim Pnt2 As Point3d = Fig.GetPointAtParameter(ParAto + 0.5)
                    Using CurCrc As New CircularArc3d(Pnt1, Pnt2, Pnt3)
                        ' The arc points go in after the vertex, and the next vertex follows in
                        ' the next pass.
                        Pnts.AddRange(ExtCircularArc.Points(CurCrc, 0.1))
                    End Using
                End If
            Next
            ' Repeating the start point draws the closing segment.
            If Fig.Closed Then Pnts.Add(Fig.StartPoint)
            Dim CurClr As Drawing.Color = SupExtEntity.TrueColor(Fig) : ToVectors.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(CurClr, Pnts))

        ElseIf TypeOf PrcObj Is Polyline2d Then

            Dim Fig As Polyline2d = PrcObj
            Dim Pnts As New List(Of Point3d)
            ' A database-resident polyline yields vertex ids, opened through the active
            ' transaction; an in-memory one, such as an exploded piece, yields the vertices.
            For Each VtxItm As Object In Fig
                Dim CurVtx As Vertex2d = If(TypeOf VtxItm Is ObjectId, CType(VtxItm, ObjectId).GetObject(OpenMode.ForRead), VtxItm)
                ' Only the vertex positions are kept, so each segment is traced as a straight
                ' line.
                Pnts.Add(CurVtx.Position)
            Next
            If Fig.Closed Then Pnts.Add(Fig.StartPoint)
            Dim CurClr As Drawing.Color = SupExtEntity.TrueColor(Fig) : ToVectors.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(CurClr, Pnts))

        ElseIf TypeOf PrcObj Is Polyline3d Then

            Dim Fig As Polyline3d = PrcObj
            Dim Pnts As New List(Of Point3d)
            For Each VtxItm As Object In Fig
                Dim CurVtx As PolylineVertex3d = If(TypeOf VtxItm Is ObjectId, CType(VtxItm, ObjectId).GetObject(OpenMode.ForRead), VtxItm)
                Pnts.Add(CurVtx.Position)
            Next
            If Fig.Closed Then Pnts.Add(Fig.StartPoint)
            Dim CurClr As Drawing.Color = SupExtEntity.TrueColor(Fig) : ToVectors.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(CurClr, Pnts))

        ElseIf TypeOf PrcObj Is MText Then

            Dim Fig As MText = PrcObj
            Dim CurClr As Drawing.Color = SupExtEntity.TrueColor(Fig)
            ' Each outline polyline becomes its own entry in the MText's colour. Only its vertices
            ' are read and bulges are not sampled; the polyline is disposed once read.
            Dim Pols As List(Of Polyline) = SupExtText.ToPolylines(Fig)
            For Each Pol As Polyline In Pols
                Dim CurVtcs As New List(Of Point3d)
                For Idx As Integer = 0 To Pol.NumberOfVertices - 1 : CurVtcs.Add(Pol.GetPoint3dAt(Idx)) : Next : ToVectors.Add(New KeyValuePair(Of Drawing.Color, List(Of Point3d))(CurClr, CurVtcs)) : Pol.Dispose()
            Next

        ElseIf TypeOf PrcObj Is DBText Then

            ' Single-line text is turned into MText and traced through the branch above; the
            ' temporary MText is disposed afterwards.
            Dim Fig As DBText = PrcObj : Dim TxtMTx As MText = SupExtText.ToMtext(Fig) : Using TxtMTx : ToVectors.AddRange(ToVectors(TxtMTx)) : End Using

        End If

    End Function

    ''' <summary>
    ''' Works out an entity's display colour, with the transparency folded into the alpha channel;
    ''' white is only the starting value.
    ''' </summary>
    Function TrueColorX(ChkEnt As Entity) As Drawing.Color

        TrueColorX = Drawing.Color.White
        ' Colour index 256 means ByLayer, so the layer record supplies the colour, and the alpha
        ' too when the transparency is also ByLayer.
        If ChkEnt.ColorIndex = 256 Then
            Dim CurLyr As LayerTableRecord = ChkEnt.LayerId.GetObject(OpenMode.ForRead)
            TrueColorX = CurLyr.Color.ColorValue
            ' With neither ByLayer nor ByAlpha transparency, the alpha stays as the layer colour
            ' gives it.
            If ChkEnt.Transparency.IsByLayer OrElse ChkEnt.Transparency.IsByAlpha Then
                ' Any failure reading the alpha falls back to fully opaque (255).
                Try
                    TrueColorX = Drawing.Color.FromArgb(If(ChkEnt.Transparency.IsByLayer, CurLyr.Transparency, ChkEnt.Transparency).Alpha, TrueColorX.R, TrueColorX.G, TrueColorX.B)
                Catch ex As Exception
                    TrueColorX = Drawing.Color.FromArgb(255, TrueColorX.R, TrueColorX.G, TrueColorX.B)
                End Try
            End If
        Else
            ' An explicit colour is used as it stands, and its alpha is replaced only when the
            ' entity has its own alpha transparency.
            TrueColorX = ChkEnt.Color.ColorValue
            If ChkEnt.Transparency.IsByAlpha Then
                Try
                    TrueColorX = Drawing.Color.FromArgb(ChkEnt.Transparency.Alpha, TrueColorX.R, TrueColorX.G, TrueColorX.B)
                Catch ex As Exception
                    TrueColorX = Drawing.Color.FromArgb(255, TrueColorX.R, TrueColorX.G, TrueColorX.B)
                End Try
            End If
        End If

    End Function

End Module
