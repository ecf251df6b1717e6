Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Alignments: model-space curves named by the DSMW_XDATA field ALINAM, stationed from the field
''' BEGSTA (0 when missing) at their start.
''' </summary>
Public Module Alignments

    ''' <summary>An alignment: name, horizontal curve and station range</summary>
    Public Structure AlignInfo
        Public AliNam As String
        Public HorOid As ObjectId
        Public BegSta As Double
        Public EndSta As Double
    End Structure

    ''' <summary>Return the alignment of a name; HorOid is null when the drawing has none</summary>
    Public Function GetInfo(AliNam As String) As AlignInfo
        Dim AliInf As New AlignInfo With {.AliNam = AliNam, .HorOid = ObjectId.Null}
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
        For Each EntOid As ObjectId In MdlSpc
            Dim CurCrv As Curve = TryCast(EntOid.GetObject(OpenMode.ForRead), Curve)
            If CurCrv Is Nothing Then Continue For
            Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurCrv, "DSMW_XDATA")
            If XdaDic.ContainsKey("ALINAM") AndAlso String.Equals(XdaDic("ALINAM"), AliNam, StringComparison.OrdinalIgnoreCase) Then
                AliInf.HorOid = EntOid
                If XdaDic.ContainsKey("BEGSTA") Then AliInf.BegSta = GenStrings.ToDouble(XdaDic("BEGSTA"))
                AliInf.EndSta = AliInf.BegSta + CurCrv.GetDistanceAtParameter(CurCrv.EndParam)
                Exit For
            End If
        Next
        Return AliInf
    End Function

    ''' <summary>
    ''' Return the station and offset of a point (northing, easting) on an alignment curve; the
    ''' offset is positive to the right. False when the point falls beyond the curve's ends.
    ''' </summary>
    Public Function StationOffset(AliOid As ObjectId, PntNor As Double, PntEas As Double, ByRef StaVal As Double, ByRef OfsVal As Double) As Boolean
        If Not AliOid.IsValid Then Return False
        Dim AliCrv As Curve = AliOid.GetObject(OpenMode.ForRead)
        Dim BegSta As Double = 0
        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(AliCrv, "DSMW_XDATA")
        If XdaDic.ContainsKey("BEGSTA") Then BegSta = GenStrings.ToDouble(XdaDic("BEGSTA"))
        ' * The point is taken at the curve's level so the distances are in plan
        Dim PicPnt As New Point3d(PntEas, PntNor, AliCrv.StartPoint.Z)
        Dim CrvPnt As Point3d = AliCrv.GetClosestPointTo(PicPnt, False)
        Dim CrvPar As Double = AliCrv.GetParameterAtPoint(CrvPnt)
        ' * At an end the point must lie square to the curve, else it is beyond that end
        Dim CrvDir As Vector3d = AliCrv.GetFirstDerivative(CrvPar)
        Dim PntVec As Vector3d = CrvPnt.GetVectorTo(PicPnt)
        Dim AtEnd As Boolean = CrvPnt.IsEqualTo(AliCrv.StartPoint) OrElse CrvPnt.IsEqualTo(AliCrv.EndPoint)
        If AtEnd AndAlso PntVec.Length > 0.000001 AndAlso Math.Abs(CrvDir.GetNormal.DotProduct(PntVec.GetNormal)) > 0.000001 Then Return False
        StaVal = BegSta + AliCrv.GetDistAtPoint(CrvPnt)
        ' * Right of the direction of travel is positive
        Dim CrsVal As Double = CrvDir.X * PntVec.Y - CrvDir.Y * PntVec.X
        OfsVal = If(CrsVal > 0, -1, 1) * ExtMath.Distance(CrvPnt, PicPnt, False)
        Return True
    End Function

    ''' <summary>Return the alignment a curve carries (its ALINAM field); HorOid is null when it carries none</summary>
    Public Function GetInfo(AliOid As ObjectId) As AlignInfo
        Dim CurCrv As Curve = TryCast(AliOid.GetObject(OpenMode.ForRead), Curve)
        If CurCrv Is Nothing Then Return New AlignInfo With {.AliNam = "", .HorOid = ObjectId.Null}
        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurCrv, "DSMW_XDATA")
        If Not XdaDic.ContainsKey("ALINAM") Then Return New AlignInfo With {.AliNam = "", .HorOid = ObjectId.Null}
        Return GetInfo(XdaDic("ALINAM"))
    End Function

    ''' <summary>Return the names of the drawing's alignments, sorted</summary>
    Public Function GetList() As List(Of String)
        GetList = New List(Of String)
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
        For Each EntOid As ObjectId In MdlSpc
            Dim CurCrv As Curve = TryCast(EntOid.GetObject(OpenMode.ForRead), Curve)
            If CurCrv Is Nothing Then Continue For
            Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurCrv, "DSMW_XDATA")
            If XdaDic.ContainsKey("ALINAM") AndAlso Not GetList.Contains(XdaDic("ALINAM")) Then GetList.Add(XdaDic("ALINAM"))
        Next
        GetList.Sort(StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Return the point at a station and offset of an alignment (offset positive to the right, as
    ''' StationOffset gives it), at the curve's elevation there. False when the station falls
    ''' outside the alignment.
    ''' </summary>
    Public Function PointAt(AliInf As AlignInfo, StaVal As Double, OfsVal As Double, ByRef PntLoc As Point3d) As Boolean
        If Not AliInf.HorOid.IsValid Then Return False
        If StaVal < AliInf.BegSta - 0.000001 OrElse StaVal > AliInf.EndSta + 0.000001 Then Return False
        Dim AliCrv As Curve = AliInf.HorOid.GetObject(OpenMode.ForRead)
        Dim CrvLen As Double = AliCrv.GetDistanceAtParameter(AliCrv.EndParam)
        Dim CrvPnt As Point3d = AliCrv.GetPointAtDist(Math.Max(0, Math.Min(CrvLen, StaVal - AliInf.BegSta)))
        ' * Right of the direction of travel is the direction turned clockwise
        Dim CrvDir As Vector3d = AliCrv.GetFirstDerivative(CrvPnt).GetNormal
        PntLoc = CrvPnt + New Vector3d(CrvDir.Y, -CrvDir.X, 0) * OfsVal
        Return True
    End Function

End Module
