' Converts drawing objects into colored point runs. ToVectors samples each supported curve or text
' object into one or more lists of 3D points, and pairs each list with the object's color. Block
' references and single-line text are first reduced to other objects (exploded pieces, or a
' temporary MText), which are fed back through ToVectors. An object of any other type adds
' nothing. TrueColorX works on its own and resolves an entity's display color, following the layer
' when the color is ByLayer.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports DotNetSupp

Module ObjectExtract

  ''' <summary>
  ''' Names the object types that ToVectors samples, joined with a comma separator.
  ''' </summary>
  Public Function Supported() As String
    Return (New List(Of String) From {"ARC", "CIRCLE", "ELLIPSE", "LINE", "MTEXT", "LWPOLYLINE", "POLYLINE", "TEXT"}).Joined(",")
  End Function

  Public Function ToVectors(PrcObj As DBObject) As List(Of KeyValuePair(Of System.Drawing.Color, List(Of Point3d)))
    Dim RetVal As New List(Of KeyValuePair(Of System.Drawing.Color, List(Of Point3d)))
    If TypeOf PrcObj Is BlockReference Then
      Dim TmpBse As New DBObjectCollection
      ' Explode fills the collection with new objects that are not in the database. Each one is
      ' recursed into and then disposed once its points are copied, and a nested block reference
      ' is exploded again on its own pass.
      DirectCast(PrcObj, BlockReference).Explode(TmpBse)
      For Each ChkObj As DBObject In TmpBse
        RetVal.AddRange(ToVectors(ChkObj))
        ChkObj.Dispose()
      Next
    ElseIf TypeOf PrcObj Is Arc Then
      Dim AsArc As Arc = PrcObj
      Dim ArcPnts As New List(Of Point3d)
      ' The arc is rebuilt as a geometric arc through its start, middle and end points. The exact
      ' start and end points are added around the samples so that the run reaches both ends.
      Using ArcAlt As New CircularArc3d(AsArc.StartPoint, AsArc.MidPoint, AsArc.EndPoint)
        ArcPnts.Add(ArcAlt.StartPoint)
        ArcPnts.AddRange(ArcAlt.Points(0.01))
        ArcPnts.Add(ArcAlt.EndPoint)
      End Using
      Dim TmpClr = AsArc.TrueColor
      RetVal.Add(New KeyValuePair(Of System.Drawing.Color, List(Of Point3d))(TmpClr, ArcPnts))
    ElseIf TypeOf PrcObj Is Circle Then
      Dim AsCirc As Circle = PrcObj
      Dim CircPnts As New List(Of Point3d)
      Dim ChkDeg As Double = 0.0
      Dim ChkPnt As Point3d
      ' Samples at 0, 12, 24 … 360. The test comes after the step, so 360 is still added and the
      ' loop leaves at 372, which gives 31 points.
      Do
        ChkPnt = ExtMath.PntPolar(AsCirc.Center, ChkDeg, AsCirc.Radius, Double.MinValue)
        CircPnts.Add(ChkPnt)
        ChkDeg += 12.0
      Loop Until ChkDeg > 360.0
      Dim TmpClr = AsCirc.TrueColor
      RetVal.Add(New KeyValuePair(Of System.Drawing.Color, List(Of Point3d))(TmpClr, CircPnts))
    ElseIf TypeOf PrcObj Is Ellipse Then
      Dim AsElps As Ellipse = PrcObj
      Dim AsPnts As New List(Of Point3d)
      ' The distance at EndParam is the whole curve length. 51 points are taken over 50 equal
      ' steps, and Math.Min stops rounding from pushing the last step past that length.
      Dim ElpDist = AsElps.GetDistanceAtParameter(AsElps.EndParam)
      Dim IncVal = ElpDist / 50.0
      For i As Integer = 0 To 50
        AsPnts.Add(AsElps.GetPointAtDist(Math.Min(IncVal * i, ElpDist)))
      Next
      Dim TmpClr = AsElps.TrueColor
      RetVal.Add(New KeyValuePair(Of System.Drawing.Color, List(Of Point3d))(TmpClr, AsPnts))
    ElseIf TypeOf PrcObj Is Line Then
      Dim AsLine As Line = PrcObj
      Dim AsPnts As New List(Of Point3d)
      AsPnts.Add(AsLine.StartPoint)
      AsPnts.Add(AsLine.EndPoint)
      Dim TmpClr = AsLine.TrueColor
      RetVal.Add(New KeyValuePair(Of System.Drawing.Color, List(Of Point3d))(TmpClr, AsPnts))
    ElseIf TypeOf PrcObj Is Polyline Then 'includes lw
      Dim AsPoly As Polyline = PrcObj
      Dim PolyPnts As New List(Of Point3d)
      ' Each vertex is added first. A nonzero bulge means the segment leaving that vertex is an
      ' arc, and its samples follow the vertex.
      For i = 0 To AsPoly.NumberOfVertices - 1
        PolyPnts.Add(AsPoly.GetPoint3dAt(i)) 'does Not include Bulge stuff
        Dim ChkBulge = AsPoly.GetBulgeAt(i)
        If Not ChkBulge.Equals(0.0) Then
          ' The segment leaving the last vertex wraps back to vertex 0, which is the closing
          ' segment; in a four-vertex polyline, vertex 3 pairs with vertex 0.
          Dim EndIdx As Integer = IIf(i < AsPoly.NumberOfVertices - 1, i + 1, 0)
          Dim BegPnt = AsPoly.GetPoint3dAt(i)
          Dim EndPnt = AsPoly.GetPoint3dAt(EndIdx)
          Dim ChkParm = AsPoly.GetParameterAtPoint(PolyPnts.Last)
          ' A lightweight polyline's parameter counts vertices, so the vertex's parameter plus 0.5
          ' lands halfway along its segment and supplies the arc's middle point.
          Dim MidPnt = AsPoly.GetPointAtParameter(ChkParm + 0.5)
          Using ArcAlt As New CircularArc3d(BegPnt, MidPnt, EndPnt)
            PolyPnts.AddRange(ArcAlt.Points(0.1))
          End Using
        End If
      Next
      If AsPoly.Closed Then
        ' A closed outline repeats its start point so that the run ends where it began.
        PolyPnts.Add(AsPoly.StartPoint)
      End If
      Dim TmpClr = AsPoly.TrueColor
      RetVal.Add(New KeyValuePair(Of System.Drawing.Color, List(Of Point3d))(TmpClr, PolyPnts))
    ElseIf TypeOf PrcObj Is Polyline2d Then
      Dim AsPoly As Polyline2d = PrcObj
      Dim PolyPnts As New List(Of Point3d)
      Dim ThsOid As ObjectId
      For Each ThsItm As Object In AsPoly
        ' A database-resident polyline yields vertex ids, opened here through the open transaction;
        ' an in-memory one, such as an exploded piece, yields the vertices themselves.
        Dim ThsVtx As Vertex2d = If(TypeOf ThsItm Is ObjectId, DirectCast(ThsItm, ObjectId).GetObject(OpenMode.ForRead), ThsItm)
        PolyPnts.Add(ThsVtx.Position)
      Next
      If AsPoly.Closed Then
        PolyPnts.Add(AsPoly.StartPoint)
      End If
      Dim TmpClr = AsPoly.TrueColor
      RetVal.Add(New KeyValuePair(Of System.Drawing.Color, List(Of Point3d))(TmpClr, PolyPnts))
    ElseIf TypeOf PrcObj Is Polyline3d Then
      Dim AsPoly As Polyline3d = PrcObj
      Dim PolyPnts As New List(Of Point3d)
      Dim ThsOid As ObjectId
      For Each ThsItm As Object In AsPoly
        Dim ThsVtx As PolylineVertex3d = If(TypeOf ThsItm Is ObjectId, DirectCast(ThsItm, ObjectId).GetObject(OpenMode.ForRead), ThsItm)
        PolyPnts.Add(ThsVtx.Position)
      Next
      If AsPoly.Closed Then
        PolyPnts.Add(AsPoly.StartPoint)
      End If
      Dim TmpClr = AsPoly.TrueColor
      RetVal.Add(New KeyValuePair(Of System.Drawing.Color, List(Of Point3d))(TmpClr, PolyPnts))
    ElseIf TypeOf PrcObj Is MText Then
      ' Each outline polyline from ToPolylines becomes its own run in the MText's color, taking
      ' vertex positions only, and is disposed once they are copied.
      Dim AsMtxt As MText = PrcObj
      Dim FrmClr = AsMtxt.TrueColor
      Dim AsPlys = ToPolylines(AsMtxt)
      For Each ChkPly In AsPlys
        Dim PlyPnts As New List(Of Point3d)
        For i = 0 To ChkPly.NumberOfVertices - 1
          PlyPnts.Add(ChkPly.GetPoint3dAt(i))
        Next
        RetVal.Add(New KeyValuePair(Of System.Drawing.Color, List(Of Point3d))(FrmClr, PlyPnts))
        ChkPly.Dispose()
      Next
    ElseIf TypeOf PrcObj Is DBText Then
      ' Single-line text goes through the MText branch, and Using disposes the temporary MText
      ' afterwards.
      Using TmpMtx As MText = ToMtext(PrcObj)
        RetVal.AddRange(ToVectors(TmpMtx))
      End Using
    End If
    Return RetVal
  End Function

  Public Function TrueColorX(ChkEnt As Entity) As System.Drawing.Color
    Dim RetVal As System.Drawing.Color = System.Drawing.Color.White
    ' Color index 256 is ByLayer, so the color and transparency come from the layer record.
    ' Opening that record through GetObject needs a transaction in progress.
    If ChkEnt.ColorIndex = 256 Then
      Dim TmpLay = ChkEnt.LayerId.GetObject(OpenMode.ForRead)
      Dim ChkLay As LayerTableRecord = TmpLay
      RetVal = ChkLay.Color.ColorValue
      ' An alpha transparency becomes the alpha channel of the color; if applying it fails, the
      ' color is kept fully opaque at 255.
      If ChkLay.Transparency.IsByAlpha Then
        Try
          RetVal = System.Drawing. _
                        Color.FromArgb(ChkLay.Transparency.Alpha, RetVal.R, RetVal.G, RetVal.B)
        Catch ex As Exception
          RetVal = System.Drawing.Color.FromArgb(255, RetVal.R, RetVal.G, RetVal.B)
        End Try
      End If
    Else
      RetVal = ChkEnt.Color.ColorValue
      If ChkEnt.Transparency.IsByAlpha Then
        Try
          RetVal = System.Drawing. _
                        Color.FromArgb(ChkEnt.Transparency.Alpha, RetVal.R, RetVal.G, RetVal.B)
        Catch ex As Exception
          RetVal = System.Drawing.Color.FromArgb(255, RetVal.R, RetVal.G, RetVal.B)
        End Try
      End If
    End If
    Return RetVal
  End Function

End Module
