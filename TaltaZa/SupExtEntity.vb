Imports System.Runtime.CompilerServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Entity helpers: extended data fields, shown colour, regeneration and figure kinds.
''' </summary>
Public Module SupExtEntity

    ''' <summary>
    ''' Return the fields stored as XData under an application: each 1000 string "NAME¦value"
    ''' gives an entry NAME. Names compare case-insensitively.
    ''' </summary>
    <Extension>
    Public Function GetExtended(CurEnt As Entity, AppNam As String) As Dictionary(Of String, String)
        Dim XdaDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Using XdaBuf As ResultBuffer = CurEnt.GetXDataForApplication(AppNam)
            If XdaBuf Is Nothing Then Return XdaDic
            For Each XdaVal As TypedValue In XdaBuf
                If XdaVal.TypeCode <> 1000 Then Continue For
                Dim XdaStr As String = CStr(XdaVal.Value)
                Dim SepPos As Integer = XdaStr.IndexOf("¦")
                If SepPos > 0 Then XdaDic(XdaStr.Substring(0, SepPos)) = XdaStr.Substring(SepPos + 1)
            Next
        End Using
        Return XdaDic
    End Function

    ''' <summary>Store fields as XData under an application, replacing what was stored there</summary>
    <Extension>
    Public Sub SetExtended(CurEnt As Entity, XdaDic As Dictionary(Of String, String), AppNam As String)
        SupExtDatabase.RegAppAdd(CurEnt.Database, AppNam)
        Using XdaBuf As New ResultBuffer(New TypedValue(1001, AppNam))
            For Each XdaKvp As KeyValuePair(Of String, String) In XdaDic
                XdaBuf.Add(New TypedValue(1000, XdaKvp.Key & "¦" & XdaKvp.Value))
            Next
            If Not CurEnt.IsWriteEnabled Then CurEnt.UpgradeOpen()
            CurEnt.XData = XdaBuf
        End Using
    End Sub

    ''' <summary>Mark an entity's graphics as changed, e.g. a block reference after its definition changed</summary>
    <Extension>
    Public Sub Update(CurEnt As Entity)
        If Not CurEnt.IsWriteEnabled Then CurEnt.UpgradeOpen()
        CurEnt.RecordGraphicsModified(True)
    End Sub

    ''' <summary>Return the colour an entity shows: its layer's colour when ByLayer</summary>
    <Extension>
    Public Function TrueColor(CurEnt As Entity) As System.Drawing.Color
        If CurEnt.ColorIndex = 256 Then
            Dim CurLay As LayerTableRecord = CurEnt.LayerId.GetObject(OpenMode.ForRead)
            Return CurLay.Color.ColorValue
        End If
        Return CurEnt.Color.ColorValue
    End Function

    ''' <summary>Return True for figures made of several vertices (polylines), False for lines and arcs</summary>
    Public Function MultiPoint(CurEnt As Entity) As Boolean
        Return TypeOf CurEnt Is Polyline OrElse TypeOf CurEnt Is Polyline2d OrElse TypeOf CurEnt Is Polyline3d
    End Function

    ''' <summary>Put an entity at an elevation: points, texts, inserts, lines, arcs and polylines get that Z, other objects are moved up or down so their lowest point is there</summary>
    Public Sub SetElevation(CurEnt As Entity, ElvVal As Double)
        If Not CurEnt.IsWriteEnabled Then CurEnt.UpgradeOpen()
        Select Case True
            Case TypeOf CurEnt Is Polyline
                CType(CurEnt, Polyline).Elevation = ElvVal
            Case TypeOf CurEnt Is Line
                Dim CurLin As Line = CurEnt
                CurLin.StartPoint = SupExtPoint3d.Flattened(CurLin.StartPoint, ElvVal)
                CurLin.EndPoint = SupExtPoint3d.Flattened(CurLin.EndPoint, ElvVal)
            Case TypeOf CurEnt Is Circle
                CType(CurEnt, Circle).Center = SupExtPoint3d.Flattened(CType(CurEnt, Circle).Center, ElvVal)
            Case TypeOf CurEnt Is Arc
                CType(CurEnt, Arc).Center = SupExtPoint3d.Flattened(CType(CurEnt, Arc).Center, ElvVal)
            Case TypeOf CurEnt Is DBPoint
                CType(CurEnt, DBPoint).Position = SupExtPoint3d.Flattened(CType(CurEnt, DBPoint).Position, ElvVal)
            Case TypeOf CurEnt Is BlockReference
                CType(CurEnt, BlockReference).Position = SupExtPoint3d.Flattened(CType(CurEnt, BlockReference).Position, ElvVal)
            Case TypeOf CurEnt Is DBText
                CType(CurEnt, DBText).Position = SupExtPoint3d.Flattened(CType(CurEnt, DBText).Position, ElvVal)
            Case TypeOf CurEnt Is MText
                CType(CurEnt, MText).Location = SupExtPoint3d.Flattened(CType(CurEnt, MText).Location, ElvVal)
            Case Else
                ' * Lowest point to the elevation
                Dim EntExt As Extents3d = CurEnt.GeometricExtents
                CurEnt.TransformBy(Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(0, 0, ElvVal - EntExt.MinPoint.Z)))
        End Select
    End Sub

    ''' <summary>Return the names of the applications an object holds XData for</summary>
    Public Function XdataNames(CurObj As DBObject) As List(Of String)
        Dim AppLst As New List(Of String)
        Using XdaBuf As ResultBuffer = CurObj.XData
            If XdaBuf Is Nothing Then Return AppLst
            For Each XdaVal As TypedValue In XdaBuf
                If XdaVal.TypeCode = 1001 Then AppLst.Add(CStr(XdaVal.Value))
            Next
        End Using
        Return AppLst
    End Function

    ''' <summary>
    ''' Return the points of an entity: the insertion or position point of points, texts and
    ''' inserts; the vertices of lines and polylines, with points along their arcs as PntPrm
    ''' asks; points around circles and arcs. A closed figure ends on its first point again.
    ''' Other entities give none.
    ''' </summary>
    Public Function Points(CurEnt As Entity, PntPrm As PointParms) As List(Of Point3d)
        Dim PntLst As New List(Of Point3d)
        Select Case True
            Case TypeOf CurEnt Is DBPoint : PntLst.Add(CType(CurEnt, DBPoint).Position)
            Case TypeOf CurEnt Is BlockReference : PntLst.Add(CType(CurEnt, BlockReference).Position)
            Case TypeOf CurEnt Is DBText : PntLst.Add(CType(CurEnt, DBText).Position)
            Case TypeOf CurEnt Is MText : PntLst.Add(CType(CurEnt, MText).Location)
            Case TypeOf CurEnt Is Line
                PntLst.Add(CType(CurEnt, Line).StartPoint)
                PntLst.AddRange(DivideSegment(CType(CurEnt, Line).StartPoint, CType(CurEnt, Line).EndPoint, PntPrm))
                PntLst.Add(CType(CurEnt, Line).EndPoint)
            Case TypeOf CurEnt Is Polyline
                Dim CurPln As Polyline = CurEnt
                Dim SegCnt As Integer = If(CurPln.Closed, CurPln.NumberOfVertices, CurPln.NumberOfVertices - 1)
                For VtxIdx As Integer = 0 To CurPln.NumberOfVertices - 1
                    PntLst.Add(CurPln.GetPoint3dAt(VtxIdx))
                    If VtxIdx < SegCnt AndAlso CurPln.GetBulgeAt(VtxIdx) = 0 Then PntLst.AddRange(DivideSegment(CurPln.GetPoint3dAt(VtxIdx), CurPln.GetPoint3dAt((VtxIdx + 1) Mod CurPln.NumberOfVertices), PntPrm))
                    ' * Points inside an arc segment
                    If VtxIdx < SegCnt AndAlso CurPln.GetBulgeAt(VtxIdx) <> 0 AndAlso PntPrm.MaxDist >= 0 Then
                        Dim BegPar As Double = VtxIdx
                        Dim BegDst As Double = CurPln.GetDistanceAtParameter(BegPar)
                        Dim EndDst As Double = CurPln.GetDistanceAtParameter(BegPar + 1)
                        Dim SwpAng As Double = 4 * Math.Atan(Math.Abs(CurPln.GetBulgeAt(VtxIdx)))
                        Dim StpCnt As Integer = ArcSteps(EndDst - BegDst, SwpAng, PntPrm.MaxDist)
                        For StpIdx As Integer = 1 To StpCnt - 1
                            PntLst.Add(CurPln.GetPointAtDist(BegDst + (EndDst - BegDst) * StpIdx / StpCnt))
                        Next
                    End If
                Next
            Case TypeOf CurEnt Is Circle, TypeOf CurEnt Is Arc
                Dim CurCrv As Curve = CurEnt
                Dim CrvLen As Double = CurCrv.GetDistanceAtParameter(CurCrv.EndParam)
                Dim StpCnt As Integer = ArcSteps(CrvLen, CurCrv.EndParam - CurCrv.StartParam, Math.Max(PntPrm.MaxDist, 0))
                Dim LstIdx As Integer = If(TypeOf CurEnt Is Circle, StpCnt - 1, StpCnt)
                For StpIdx As Integer = 0 To LstIdx
                    PntLst.Add(CurCrv.GetPointAtDist(CrvLen * StpIdx / StpCnt))
                Next
            Case TypeOf CurEnt Is Curve
                ' * Vertex polylines: the points at each whole parameter
                Dim CurCrv As Curve = CurEnt
                Dim LstPar As Integer = CInt(Math.Floor(CurCrv.EndParam))
                If CurCrv.Closed Then LstPar -= 1
                For ParIdx As Integer = 0 To LstPar
                    PntLst.Add(CurCrv.GetPointAtParameter(ParIdx))
                    If TypeOf CurEnt Is Polyline3d AndAlso ParIdx < CurCrv.EndParam Then PntLst.AddRange(DivideSegment(CurCrv.GetPointAtParameter(ParIdx), CurCrv.GetPointAtParameter(ParIdx + 1), PntPrm))
                Next
        End Select
        If IsClosed(CurEnt) AndAlso PntLst.Count > 1 AndAlso Not PntLst(0).IsEqualTo(PntLst(PntLst.Count - 1)) Then PntLst.Add(PntLst(0))
        Return PntLst
    End Function

    ''' <summary>The points dividing a straight segment into parts of TarSeg (equal parts near it with BalPts), its ends left out</summary>
    Private Function DivideSegment(BegPnt As Point3d, EndPnt As Point3d, PntPrm As PointParms) As List(Of Point3d)
        DivideSegment = New List(Of Point3d)
        Dim SegLen As Double = BegPnt.DistanceTo(EndPnt)
        ' * Without a target length, MaxDist (a spacing: densify, drape interval) divides them too
        Dim TarLen As Double = If(PntPrm.TarSeg > 0, PntPrm.TarSeg, PntPrm.MaxDist)
        If TarLen <= 0 OrElse SegLen <= TarLen Then Exit Function
        Dim PrtLen As Double = If(PntPrm.BalPts, SegLen / Math.Max(1, Math.Round(SegLen / TarLen)), TarLen)
        For PrtIdx As Integer = 1 To CInt(Math.Ceiling(SegLen / PrtLen - 0.000000001)) - 1
            DivideSegment.Add(BegPnt + (EndPnt - BegPnt) * (PrtIdx * PrtLen / SegLen))
        Next
    End Function

    ''' <summary>Number of chords along an arc: none longer than MaxDst, or one every 10 degrees for 0</summary>
    Private Function ArcSteps(ArcLen As Double, SwpAng As Double, MaxDst As Double) As Integer
        If MaxDst > 0 Then Return Math.Max(1, CInt(Math.Ceiling(ArcLen / MaxDst)))
        Return Math.Max(1, CInt(Math.Ceiling(SwpAng / (Math.PI / 18))))
    End Function

    ''' <summary>Return True for entities drawn as lines: curves (lines, arcs, circles, polylines, ...)</summary>
    Public Function IsLinear(CurEnt As Entity) As Boolean
        Return TypeOf CurEnt Is Curve
    End Function

    ''' <summary>
    ''' Return the points where two entities cross in plan, from their point lists (arcs by chords),
    ''' with elevations taken along the first entity.
    ''' </summary>
    Public Function IntersectPoints(OneEnt As Entity, TwoEnt As Entity) As List(Of Point3d)
        IntersectPoints = New List(Of Point3d)
        Dim OneLst As List(Of Point3d) = Points(OneEnt, New PointParms)
        Dim TwoLst As List(Of Point3d) = Points(TwoEnt, New PointParms)
        For OneIdx As Integer = 0 To OneLst.Count - 2
            Dim OneBeg As Point3d = OneLst(OneIdx), OneEnd As Point3d = OneLst(OneIdx + 1)
            For TwoIdx As Integer = 0 To TwoLst.Count - 2
                Dim TwoBeg As Point3d = TwoLst(TwoIdx), TwoEnd As Point3d = TwoLst(TwoIdx + 1)
                Dim DenVal As Double = (OneEnd.X - OneBeg.X) * (TwoEnd.Y - TwoBeg.Y) - (OneEnd.Y - OneBeg.Y) * (TwoEnd.X - TwoBeg.X)
                If Math.Abs(DenVal) < 0.000000001 Then Continue For
                Dim OneFac As Double = ((TwoBeg.X - OneBeg.X) * (TwoEnd.Y - TwoBeg.Y) - (TwoBeg.Y - OneBeg.Y) * (TwoEnd.X - TwoBeg.X)) / DenVal
                Dim TwoFac As Double = ((TwoBeg.X - OneBeg.X) * (OneEnd.Y - OneBeg.Y) - (TwoBeg.Y - OneBeg.Y) * (OneEnd.X - OneBeg.X)) / DenVal
                If OneFac < 0 OrElse OneFac > 1 OrElse TwoFac < 0 OrElse TwoFac > 1 Then Continue For
                Dim CrsPnt As Point3d = OneBeg + (OneEnd - OneBeg) * OneFac
                If Not IntersectPoints.Any(Function(OldPnt) OldPnt.IsEqualTo(CrsPnt)) Then IntersectPoints.Add(CrsPnt)
            Next
        Next
    End Function

    ''' <summary>Return True for a closed curve (a polyline flagged as closed, circle, closed spline ...)</summary>
    Public Function IsClosed(CurEnt As Entity) As Boolean
        ' * A polyline's closed flag: its ends may meet while it is open
        If TypeOf CurEnt Is Polyline Then Return CType(CurEnt, Polyline).Closed
        If TypeOf CurEnt Is Polyline2d Then Return CType(CurEnt, Polyline2d).Closed
        If TypeOf CurEnt Is Polyline3d Then Return CType(CurEnt, Polyline3d).Closed
        Dim CurCrv As Curve = TryCast(CurEnt, Curve)
        Return CurCrv IsNot Nothing AndAlso CurCrv.Closed
    End Function

    ''' <summary>
    ''' Return the text an entity shows: text, attribute, mtext, dimension override, leader or
    ''' multileader note, or a block's first attribute; with RawTxt the mtext format codes stay.
    ''' Empty for other entities.
    ''' </summary>
    <Extension>
    Public Function GetText(CurEnt As Entity, RawTxt As Boolean) As String
        Select Case True
            Case TypeOf CurEnt Is DBText
                Return CType(CurEnt, DBText).TextString
            Case TypeOf CurEnt Is MText
                Return If(RawTxt, CType(CurEnt, MText).Contents, CType(CurEnt, MText).Text)
            Case TypeOf CurEnt Is Dimension
                Return CType(CurEnt, Dimension).DimensionText
            Case TypeOf CurEnt Is MLeader
                Dim LdrTxt As MText = CType(CurEnt, MLeader).MText
                If LdrTxt IsNot Nothing Then Return GetText(LdrTxt, RawTxt)
            Case TypeOf CurEnt Is Leader
                Dim AnoOid As ObjectId = CType(CurEnt, Leader).Annotation
                If Not AnoOid.IsNull Then Return GetText(CType(AnoOid.GetObject(OpenMode.ForRead), Entity), RawTxt)
            Case TypeOf CurEnt Is BlockReference
                For Each AtrOid As ObjectId In CType(CurEnt, BlockReference).AttributeCollection
                    Return GetText(CType(AtrOid.GetObject(OpenMode.ForRead), Entity), RawTxt)
                Next
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Break the curves (lines, arcs, polylines) where they cross or touch one another: a curve
    ''' met inside its length is replaced by its pieces, kept as well when KepOrg. Returns the ids
    ''' of the curves there are afterwards.
    ''' </summary>
    Public Function BreakupAll(OidLst As List(Of ObjectId), KepOrg As Boolean) As List(Of ObjectId)
        Dim NewLst As New List(Of ObjectId)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim CrvLst As List(Of Curve) = OidLst.Select(Function(CurOid) TryCast(CurOid.GetObject(OpenMode.ForRead), Curve)).Where(Function(CurCrv) CurCrv IsNot Nothing).ToList
            For Each CurCrv As Curve In CrvLst
                Dim CrsCol As New Point3dCollection
                For Each OthCrv As Curve In CrvLst
                    If OthCrv IsNot CurCrv Then CurCrv.IntersectWith(OthCrv, Intersect.OnBothOperands, CrsCol, IntPtr.Zero, IntPtr.Zero)
                Next
                ' * A crossing at the curve's own end does not break it
                Dim BrkCol As New Point3dCollection
                For Each CrsPnt As Point3d In CrsCol
                    If Not CurCrv.Closed AndAlso (CrsPnt.DistanceTo(CurCrv.StartPoint) < 0.000001 OrElse CrsPnt.DistanceTo(CurCrv.EndPoint) < 0.000001) Then Continue For
                    BrkCol.Add(CurCrv.GetClosestPointTo(CrsPnt, False))
                Next
                If BrkCol.Count = 0 Then
                    NewLst.Add(CurCrv.ObjectId)
                    Continue For
                End If
                Dim OwnBtr As BlockTableRecord = CurCrv.OwnerId.GetObject(OpenMode.ForWrite)
                For Each PceCrv As Curve In CurCrv.GetSplitCurves(BrkCol)
                    NewLst.Add(OwnBtr.AppendEntity(PceCrv))
                    ActTrn.AddNewlyCreatedDBObject(PceCrv, True)
                Next
                If KepOrg Then
                    NewLst.Add(CurCrv.ObjectId)
                Else
                    CurCrv.UpgradeOpen()
                    CurCrv.Erase()
                End If
            Next
            ActTrn.Commit()
        End Using
        Return NewLst
    End Function

    ''' <summary>Read an application's extended data as type codes and values (the application name first); False when it has none</summary>
    <Extension>
    Public Function XdataGet(CurEnt As Entity, AppNam As String, ByRef TypCod As Short(), ByRef TypVal As Object()) As Boolean
        Using XdaBuf As ResultBuffer = CurEnt.GetXDataForApplication(AppNam)
            If XdaBuf Is Nothing Then Return False
            Dim TypArr() As TypedValue = XdaBuf.AsArray
            TypCod = TypArr.Select(Function(CurTyp) CurTyp.TypeCode).ToArray
            TypVal = TypArr.Select(Function(CurTyp) CurTyp.Value).ToArray
            Return True
        End Using
    End Function

    ''' <summary>Return True when the entity shows some text (see GetText)</summary>
    Public Function HasText(CurEnt As Entity) As Boolean
        Return GetText(CurEnt, False).Trim <> ""
    End Function

    ''' <summary>Return the plan area a figure encloses (bulges counted), or a circle's or other curve's area; 0 for other entities</summary>
    Public Function Area2D(CurEnt As Entity) As Double
        Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(CurEnt)
        If VtxLst.Count > 2 Then Return Vertex3dList.Area(VtxLst)
        If TypeOf CurEnt Is Curve AndAlso VtxLst.Count = 0 Then Return CType(CurEnt, Curve).Area
        Return 0
    End Function

    ''' <summary>
    ''' Break a curve at points (each taken at its nearest point on the curve; its ends are no
    ''' break): the pieces are added to the curve's space with its properties and extended data,
    ''' and the curve itself is erased when EraOrg. A curve with no break point inside stays as it is.
    ''' </summary>
    Public Sub Break(CurEnt As Entity, BrkLst As List(Of Point3d), EraOrg As Boolean)
        Dim CurCrv As Curve = TryCast(CurEnt, Curve)
        If CurCrv Is Nothing OrElse BrkLst.Count = 0 Then Exit Sub
        Dim PntCol As New Point3dCollection
        For Each BrkPnt As Point3d In BrkLst
            ' * Points are matched to the curve in plan, so a break elevation or surface point
            ' * finds its place on a sloping figure
            PntCol.Add(CurCrv.GetClosestPointTo(BrkPnt, Vector3d.ZAxis, False))
        Next
        Dim PceCol As DBObjectCollection = CurCrv.GetSplitCurves(PntCol)
        If PceCol.Count < 2 AndAlso Not CurCrv.Closed Then
            For Each PceObj As DBObject In PceCol
                PceObj.Dispose()
            Next
            Exit Sub
        End If
        Dim OwnBtr As BlockTableRecord = CurCrv.OwnerId.GetObject(OpenMode.ForWrite)
        Dim ActTrn As Transaction = CurCrv.Database.TransactionManager.TopTransaction
        For Each PceObj As DBObject In PceCol
            Dim PceEnt As Entity = PceObj
            OwnBtr.AppendEntity(PceEnt)
            ActTrn.AddNewlyCreatedDBObject(PceEnt, True)
            If CurEnt.XData IsNot Nothing Then PceEnt.XData = CurEnt.XData
        Next
        If EraOrg Then
            If Not CurEnt.IsWriteEnabled Then CurEnt.UpgradeOpen()
            CurEnt.Erase()
        End If
    End Sub

    ''' <summary>Return the colour index an entity is shown in: its layer's when ByLayer</summary>
    Public Function ColorShown(CurEnt As Entity) As Short
        If CurEnt.ColorIndex <> 256 Then Return CurEnt.ColorIndex
        Dim LayRec As LayerTableRecord = CurEnt.LayerId.GetObject(OpenMode.ForRead)
        Return LayRec.Color.ColorIndex
    End Function

    ''' <summary>Write an application's extended data from type codes and values (the application name first), replacing what it had</summary>
    Public Sub XdataSet(CurEnt As Entity, TypCod As Short(), TypVal As Object())
        Dim TypArr(TypCod.Length - 1) As TypedValue
        For TypIdx As Integer = 0 To TypCod.Length - 1
            TypArr(TypIdx) = New TypedValue(TypCod(TypIdx), TypVal(TypIdx))
        Next
        If Not CurEnt.IsWriteEnabled Then CurEnt.UpgradeOpen()
        Using XdaBuf As New ResultBuffer(TypArr)
            CurEnt.XData = XdaBuf
        End Using
    End Sub

    ''' <summary>Return the outlines of a region as closed light-weight polylines at its elevation, one per loop of its pieces</summary>
    <Extension>
    Public Function ToPolylines(CurReg As Region) As DBObjectCollection
        ToPolylines = New DBObjectCollection
        Dim PceCol As New DBObjectCollection
        CurReg.Explode(PceCol)
        Dim PceLst As List(Of Curve) = PceCol.Cast(Of Curve).ToList
        Do While PceLst.Count > 0
            ' * Chain the pieces end to start into one loop
            Dim CurPce As Curve = PceLst(0) : PceLst.RemoveAt(0)
            Dim NewPln As New Polyline
            NewPln.AddVertexAt(0, SupExtPoint3d.To2D(CurPce.StartPoint), 0, 0, 0)
            NewPln.Elevation = CurPce.StartPoint.Z
            Dim EndPnt As Point3d = CurPce.EndPoint
            Do
                Dim NxtIdx As Integer = PceLst.FindIndex(Function(ChkPce) ChkPce.StartPoint.IsEqualTo(EndPnt) OrElse ChkPce.EndPoint.IsEqualTo(EndPnt))
                If NxtIdx < 0 Then Exit Do
                Dim NxtPce As Curve = PceLst(NxtIdx) : PceLst.RemoveAt(NxtIdx)
                NewPln.AddVertexAt(NewPln.NumberOfVertices, SupExtPoint3d.To2D(EndPnt), 0, 0, 0)
                EndPnt = If(NxtPce.StartPoint.IsEqualTo(EndPnt), NxtPce.EndPoint, NxtPce.StartPoint)
            Loop
            NewPln.Closed = True
            NewPln.SetPropertiesFrom(CurReg)
            ToPolylines.Add(NewPln)
        Loop
    End Function

End Module
