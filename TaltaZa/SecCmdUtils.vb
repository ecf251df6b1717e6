Imports System.Globalization
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' Cross-sections. A sample line is a two-vertex polyline square to an alignment, drawn from its
''' left end to its right end, with the DSMW_SECTION fields ALINAM, STATION, LFTWID and RGTWID.
''' A section is what was sampled along it from one source (a surface, a LiDAR file, objects): an
''' Xrecord in the sample line's extension dictionary under the source's name, holding for each
''' point its offset (right positive), elevation and description (1040, 1040, 1000). A section
''' view is a closed frame polyline (lower left vertex first) with the fields SMPHDL (its sample
''' line), DATELV, TOPELV, HORSCL and VERSCL; what is drawn in it carries the field VUEHDL (the
''' frame), a section polyline also SOURCE.
''' </summary>
Public Module SecCmdUtils

    ''' <summary>XData application of sample lines, section views and their contents</summary>
    Public Const SecApp As String = "DSMW_SECTION"

    ''' <summary>One point of a section</summary>
    Public Structure SecPoint
        Public OfsVal As Double
        Public ElvVal As Double
        Public DesStr As String
    End Structure

    ''' <summary>A sample line: its alignment, station, widths and plan ends</summary>
    Public Structure SampleData
        Public SmpOid As ObjectId
        Public AliNam As String
        Public StaVal As Double
        Public LftWid As Double
        Public RgtWid As Double
        Public BegPnt As Point3d
        Public EndPnt As Point3d
    End Structure

#Region " Sample Lines And Sections "

    ''' <summary>Return a sample line's data; SmpOid is null when the object (or the id) is none. Needs an open transaction.</summary>
    Public Function GetSample(SmpOid As ObjectId) As SampleData
        GetSample = New SampleData With {.SmpOid = ObjectId.Null, .AliNam = ""}
        If SmpOid.IsNull Then Exit Function
        Dim SmpPln As Polyline = TryCast(SmpOid.GetObject(OpenMode.ForRead), Polyline)
        If SmpPln Is Nothing OrElse SmpPln.NumberOfVertices < 2 Then Exit Function
        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(SmpPln, SecApp)
        If Not XdaDic.ContainsKey("STATION") Then Exit Function
        GetSample.SmpOid = SmpOid
        GetSample.AliNam = If(XdaDic.ContainsKey("ALINAM"), XdaDic("ALINAM"), "")
        GetSample.StaVal = GenStrings.ToDouble(XdaDic("STATION"))
        GetSample.LftWid = If(XdaDic.ContainsKey("LFTWID"), GenStrings.ToDouble(XdaDic("LFTWID")), 0)
        GetSample.RgtWid = If(XdaDic.ContainsKey("RGTWID"), GenStrings.ToDouble(XdaDic("RGTWID")), 0)
        GetSample.BegPnt = SmpPln.GetPoint3dAt(0)
        GetSample.EndPnt = SmpPln.GetPoint3dAt(SmpPln.NumberOfVertices - 1)
    End Function

    ''' <summary>Return the sample lines of an alignment (all of them for an empty name), by station</summary>
    Public Function SampleLines(AliNam As String) As List(Of SampleData)
        SampleLines = New List(Of SampleData)
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
        For Each EntOid As ObjectId In MdlSpc
            Dim SmpDat As SampleData = GetSample(EntOid)
            If SmpDat.SmpOid.IsNull Then Continue For
            If GenStrings.IsValid(AliNam) AndAlso Not String.Equals(SmpDat.AliNam, AliNam, StringComparison.OrdinalIgnoreCase) Then Continue For
            SampleLines.Add(SmpDat)
        Next
        SampleLines.Sort(Function(OneDat, TwoDat) OneDat.StaVal.CompareTo(TwoDat.StaVal))
    End Function

    ''' <summary>Return the names of the alignments that have sample lines, sorted</summary>
    Public Function SampleAlignments() As List(Of String)
        SampleAlignments = SampleLines("").Select(Function(SmpDat) SmpDat.AliNam).Distinct(StringComparer.OrdinalIgnoreCase).ToList
        SampleAlignments.Sort(StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Draw a sample line square to an alignment at a station, from the left width to the right
    ''' width. Null when the station is off the alignment. Needs an open transaction.
    ''' </summary>
    Public Function AddSample(AliInf As Alignments.AlignInfo, StaVal As Double, LftWid As Double, RgtWid As Double) As ObjectId
        Dim LftPnt As Point3d, RgtPnt As Point3d
        If Not Alignments.PointAt(AliInf, StaVal, -LftWid, LftPnt) Then Return ObjectId.Null
        Alignments.PointAt(AliInf, StaVal, RgtWid, RgtPnt)
        Dim SmpPln As New Polyline
        SmpPln.AddVertexAt(0, New Point2d(LftPnt.X, LftPnt.Y), 0, 0, 0)
        SmpPln.AddVertexAt(1, New Point2d(RgtPnt.X, RgtPnt.Y), 0, 0, 0)
        SmpPln.LayerId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, "SEC-SAMPLE", 3)
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
        AddSample = MdlSpc.AppendEntity(SmpPln)
        SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(SmpPln, True)
        SetSample(SmpPln, AliInf.AliNam, StaVal, LftWid, RgtWid)
    End Function

    ''' <summary>Store the sample line fields</summary>
    Private Sub SetSample(SmpPln As Polyline, AliNam As String, StaVal As Double, LftWid As Double, RgtWid As Double)
        Dim XdaDic As New Dictionary(Of String, String) From {{"ALINAM", AliNam}, {"STATION", Num(StaVal)}, {"LFTWID", Num(LftWid)}, {"RGTWID", Num(RgtWid)}}
        SupExtEntity.SetExtended(SmpPln, XdaDic, SecApp)
    End Sub

    ''' <summary>Return the plan point of a section point on its sample line (at its elevation)</summary>
    Public Function PlanPoint(SmpDat As SampleData, OfsVal As Double, ElvVal As Double) As Point3d
        Dim SmpVec As Vector3d = New Vector3d(SmpDat.EndPnt.X - SmpDat.BegPnt.X, SmpDat.EndPnt.Y - SmpDat.BegPnt.Y, 0).GetNormal
        Dim PlnPnt As Point3d = SmpDat.BegPnt + SmpVec * (OfsVal + SmpDat.LftWid)
        Return New Point3d(PlnPnt.X, PlnPnt.Y, ElvVal)
    End Function

    ''' <summary>Return the names of the sections a sample line holds</summary>
    Public Function SectionNames(SmpOid As ObjectId) As List(Of String)
        SectionNames = New List(Of String)
        Dim SmpEnt As Entity = SmpOid.GetObject(OpenMode.ForRead)
        If SmpEnt.ExtensionDictionary.IsNull Then Exit Function
        Dim ExtDic As DBDictionary = SmpEnt.ExtensionDictionary.GetObject(OpenMode.ForRead)
        For Each DicEnt As DBDictionaryEntry In ExtDic
            If TypeOf DicEnt.Value.GetObject(OpenMode.ForRead) Is Xrecord Then SectionNames.Add(DicEnt.Key)
        Next
    End Function

    ''' <summary>Return a section of a sample line by its source's name; none when it has no such section</summary>
    Public Function SectionGet(SmpOid As ObjectId, SrcNam As String) As List(Of SecPoint)
        SectionGet = New List(Of SecPoint)
        Dim SmpEnt As Entity = SmpOid.GetObject(OpenMode.ForRead)
        If SmpEnt.ExtensionDictionary.IsNull Then Exit Function
        Dim ExtDic As DBDictionary = SmpEnt.ExtensionDictionary.GetObject(OpenMode.ForRead)
        If Not ExtDic.Contains(SrcNam) Then Exit Function
        Dim SecRec As Xrecord = ExtDic.GetAt(SrcNam).GetObject(OpenMode.ForRead)
        If SecRec.Data Is Nothing Then Exit Function
        Dim ValArr As TypedValue() = SecRec.Data.AsArray
        For ValIdx As Integer = 0 To ValArr.Length - 3 Step 3
            SectionGet.Add(New SecPoint With {.OfsVal = CDbl(ValArr(ValIdx).Value), .ElvVal = CDbl(ValArr(ValIdx + 1).Value), .DesStr = CStr(ValArr(ValIdx + 2).Value)})
        Next
    End Function

    ''' <summary>Store a section on a sample line under its source's name (sorted by offset), replacing one of that name</summary>
    Public Sub SectionSet(SmpOid As ObjectId, SrcNam As String, SecLst As List(Of SecPoint))
        Dim SmpEnt As Entity = SmpOid.GetObject(OpenMode.ForWrite)
        If SmpEnt.ExtensionDictionary.IsNull Then SmpEnt.CreateExtensionDictionary()
        Dim ExtDic As DBDictionary = SmpEnt.ExtensionDictionary.GetObject(OpenMode.ForWrite)
        Using SecBuf As New ResultBuffer
            For Each SecPnt As SecPoint In SecLst.OrderBy(Function(CurPnt) CurPnt.OfsVal)
                SecBuf.Add(New TypedValue(1040, SecPnt.OfsVal))
                SecBuf.Add(New TypedValue(1040, SecPnt.ElvVal))
                SecBuf.Add(New TypedValue(1000, If(SecPnt.DesStr, "")))
            Next
            If ExtDic.Contains(SrcNam) Then
                Dim SecRec As Xrecord = ExtDic.GetAt(SrcNam).GetObject(OpenMode.ForWrite)
                SecRec.Data = SecBuf
            Else
                Dim SecRec As New Xrecord With {.Data = SecBuf}
                ExtDic.SetAt(SrcNam, SecRec)
                SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(SecRec, True)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Return the section of surface triangles along a sample line: where the line crosses the
    ''' triangle edges in plan, and its ends where they lie on the surface.
    ''' </summary>
    Public Function SurfaceSection(TriLst As List(Of Triangle), SmpDat As SampleData) As List(Of SecPoint)
        SurfaceSection = New List(Of SecPoint)
        Dim BegPnt As New Point2d(SmpDat.BegPnt.X, SmpDat.BegPnt.Y), EndPnt As New Point2d(SmpDat.EndPnt.X, SmpDat.EndPnt.Y)
        Dim SmpLen As Double = BegPnt.GetDistanceTo(EndPnt)
        If SmpLen = 0 Then Exit Function
        Dim DstDic As New SortedDictionary(Of Double, Double)
        For Each CurTri As Triangle In TriLst
            ' * The line's ends inside a triangle
            For Each EndDst As Double In {0.0, SmpLen}
                Dim ChkPnt As Point3d = If(EndDst = 0, SmpDat.BegPnt, SmpDat.EndPnt)
                If Not DstDic.ContainsKey(EndDst) AndAlso CurTri.Encloses(ChkPnt, True) Then DstDic(EndDst) = CurTri.ElevationAt(ChkPnt)
            Next
            ' * The line's crossings of the triangle's edges, the elevation along the edge
            For EdgIdx As Integer = 0 To 2
                Dim OnePnt As Point3d = CurTri(EdgIdx), TwoPnt As Point3d = CurTri((EdgIdx + 1) Mod 3)
                Dim EdgDir As New Vector2d(TwoPnt.X - OnePnt.X, TwoPnt.Y - OnePnt.Y), SmpDir As Vector2d = EndPnt - BegPnt
                Dim DetVal As Double = SmpDir.X * EdgDir.Y - SmpDir.Y * EdgDir.X
                If Math.Abs(DetVal) < 0.000000001 Then Continue For
                Dim DifX As Double = OnePnt.X - BegPnt.X, DifY As Double = OnePnt.Y - BegPnt.Y
                Dim SmpFac As Double = (DifX * EdgDir.Y - DifY * EdgDir.X) / DetVal
                Dim EdgFac As Double = (DifX * SmpDir.Y - DifY * SmpDir.X) / DetVal
                If SmpFac < -0.000000001 OrElse SmpFac > 1.000000001 OrElse EdgFac < -0.000000001 OrElse EdgFac > 1.000000001 Then Continue For
                Dim CrsDst As Double = Math.Round(Math.Max(0, Math.Min(1, SmpFac)) * SmpLen, 6)
                DstDic(CrsDst) = OnePnt.Z + (TwoPnt.Z - OnePnt.Z) * EdgFac
            Next
        Next
        For Each DstKvp As KeyValuePair(Of Double, Double) In DstDic
            SurfaceSection.Add(New SecPoint With {.OfsVal = DstKvp.Key - SmpDat.LftWid, .ElvVal = DstKvp.Value, .DesStr = ""})
        Next
    End Function

    ''' <summary>Return the offset of a plan point along a sample line and its distance from it</summary>
    Public Function OffsetOf(SmpDat As SampleData, PlnPnt As Point3d, ByRef DstVal As Double) As Double
        Dim SmpVec As Vector3d = New Vector3d(SmpDat.EndPnt.X - SmpDat.BegPnt.X, SmpDat.EndPnt.Y - SmpDat.BegPnt.Y, 0).GetNormal
        Dim PntVec As New Vector3d(PlnPnt.X - SmpDat.BegPnt.X, PlnPnt.Y - SmpDat.BegPnt.Y, 0)
        DstVal = Math.Abs(SmpVec.X * PntVec.Y - SmpVec.Y * PntVec.X)
        Return SmpVec.DotProduct(PntVec) - SmpDat.LftWid
    End Function

    ''' <summary>A number as stored text</summary>
    Private Function Num(NumVal As Double) As String
        Return NumVal.ToString("0.######", CultureInfo.InvariantCulture)
    End Function

#End Region ' Sample Lines And Sections

#Region " Section Views "

    ''' <summary>Return the object of a handle's hex text; null when the drawing has none</summary>
    Private Function ByHandle(HndStr As String) As ObjectId
        ByHandle = ObjectId.Null
        Dim HndVal As Long
        If Not Long.TryParse(HndStr, NumberStyles.HexNumber, CultureInfo.InvariantCulture, HndVal) Then Exit Function
        If Not SupExtDatabase.ActDbs.TryGetObjectId(New Handle(HndVal), ByHandle) Then Return ObjectId.Null
        If ByHandle.IsErased Then Return ObjectId.Null
    End Function

    ''' <summary>The label settings of the views (SecLabOpt): text height, offset and elevation grid intervals</summary>
    Private Sub LabelValues(ByRef TxtHgt As Double, ByRef OfsInt As Double, ByRef ElvInt As Double)
        TxtHgt = GenStrings.ToDouble(GenRegistry.RegGetValue("TaltaZa", "SecLabOpt", "TxtHgt", "1.0"))
        OfsInt = GenStrings.ToDouble(GenRegistry.RegGetValue("TaltaZa", "SecLabOpt", "OfsInt", "10.0"))
        ElvInt = GenStrings.ToDouble(GenRegistry.RegGetValue("TaltaZa", "SecLabOpt", "ElvInt", "5.0"))
        If OfsInt <= 0 Then OfsInt = 10
        If ElvInt <= 0 Then ElvInt = 5
    End Sub

    ''' <summary>
    ''' Draw the section view of a sample line with its lower left corner at a point, at
    ''' horizontal and vertical scales; return its frame. Needs an open transaction.
    ''' </summary>
    Public Function DrawView(SmpDat As SampleData, BasPnt As Point3d, HorScl As Double, VerScl As Double) As ObjectId
        Dim FrmPln As New Polyline
        For VtxIdx As Integer = 0 To 3
            FrmPln.AddVertexAt(VtxIdx, New Point2d(BasPnt.X, BasPnt.Y), 0, 0, 0)
        Next
        FrmPln.Closed = True
        FrmPln.LayerId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, "SEC-VIEW", 7)
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
        DrawView = MdlSpc.AppendEntity(FrmPln)
        SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(FrmPln, True)
        Dim XdaDic As New Dictionary(Of String, String) From {{"SMPHDL", SmpDat.SmpOid.Handle.ToString}, {"HORSCL", Num(HorScl)}, {"VERSCL", Num(VerScl)}}
        SupExtEntity.SetExtended(FrmPln, XdaDic, SecApp)
        DrawContent(DrawView)
    End Function

    ''' <summary>
    ''' (Re)draw what a view shows from its sample line's sections at the frame's scales: the frame
    ''' sized from its lower left corner, the grid with its labels, the title and a polyline per
    ''' section. What it showed before is erased. False when its sample line is gone.
    ''' </summary>
    Public Function DrawContent(FrmOid As ObjectId) As Boolean
        Dim FrmPln As Polyline = FrmOid.GetObject(OpenMode.ForWrite)
        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(FrmPln, SecApp)
        Dim SmpOid As ObjectId = ByHandle(XdaDic("SMPHDL"))
        If SmpOid.IsNull Then Return False
        Dim SmpDat As SampleData = GetSample(SmpOid)
        Dim HorScl As Double = GenStrings.ToDouble(XdaDic("HORSCL")), VerScl As Double = GenStrings.ToDouble(XdaDic("VERSCL"))
        Dim FrmHnd As String = FrmPln.Handle.ToString
        ' * Erase what the view showed
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
        For Each EntOid As ObjectId In MdlSpc
            Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
            Dim EntDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurEnt, SecApp)
            If EntDic.ContainsKey("VUEHDL") AndAlso EntDic("VUEHDL") = FrmHnd Then
                CurEnt.UpgradeOpen()
                CurEnt.Erase()
            End If
        Next
        ' * The elevation range, whole grid intervals around the sections
        Dim TxtHgt, OfsInt, ElvInt As Double
        LabelValues(TxtHgt, OfsInt, ElvInt)
        Dim SecDic As New Dictionary(Of String, List(Of SecPoint))
        For Each SrcNam As String In SectionNames(SmpOid)
            SecDic(SrcNam) = SectionGet(SmpOid, SrcNam)
        Next
        Dim ElvLst As List(Of Double) = SecDic.Values.SelectMany(Function(SecLst) SecLst.Select(Function(SecPnt) SecPnt.ElvVal)).ToList
        Dim DatElv As Double = If(ElvLst.Count = 0, 0, Math.Floor(ElvLst.Min / ElvInt) * ElvInt)
        Dim TopElv As Double = If(ElvLst.Count = 0, ElvInt, Math.Ceiling(ElvLst.Max / ElvInt) * ElvInt)
        If TopElv <= DatElv Then TopElv = DatElv + ElvInt
        ' * The frame from its lower left corner
        Dim BasPnt As Point2d = FrmPln.GetPoint2dAt(0)
        Dim FrmWid As Double = (SmpDat.LftWid + SmpDat.RgtWid) * HorScl, FrmHgt As Double = (TopElv - DatElv) * VerScl
        FrmPln.SetPointAt(1, New Point2d(BasPnt.X + FrmWid, BasPnt.Y))
        FrmPln.SetPointAt(2, New Point2d(BasPnt.X + FrmWid, BasPnt.Y + FrmHgt))
        FrmPln.SetPointAt(3, New Point2d(BasPnt.X, BasPnt.Y + FrmHgt))
        XdaDic("DATELV") = Num(DatElv)
        XdaDic("TOPELV") = Num(TopElv)
        SupExtEntity.SetExtended(FrmPln, XdaDic, SecApp)
        Dim OrgX As Double = BasPnt.X + SmpDat.LftWid * HorScl
        Dim VueLay As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, "SEC-GRID", 8)
        Dim TxtLay As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, "SEC-TEXT", 7)
        ' * Grid: offsets across, elevations up, each labelled
        Dim GrdOfs As Double = Math.Ceiling(-SmpDat.LftWid / OfsInt) * OfsInt
        Do While GrdOfs <= SmpDat.RgtWid + 0.000001
            Dim GrdX As Double = OrgX + GrdOfs * HorScl
            AddContent(MdlSpc, New Line(New Point3d(GrdX, BasPnt.Y, 0), New Point3d(GrdX, BasPnt.Y + FrmHgt, 0)), VueLay, FrmHnd)
            AddContent(MdlSpc, LabelText(GrdOfs.ToString("0.##"), New Point3d(GrdX, BasPnt.Y - TxtHgt * 1.5, 0), TxtHgt), TxtLay, FrmHnd)
            GrdOfs += OfsInt
        Loop
        For GrdElv As Double = DatElv To TopElv + 0.000001 Step ElvInt
            Dim GrdY As Double = BasPnt.Y + (GrdElv - DatElv) * VerScl
            AddContent(MdlSpc, New Line(New Point3d(BasPnt.X, GrdY, 0), New Point3d(BasPnt.X + FrmWid, GrdY, 0)), VueLay, FrmHnd)
            AddContent(MdlSpc, LabelText(GrdElv.ToString("0.##"), New Point3d(BasPnt.X - TxtHgt * 4, GrdY, 0), TxtHgt), TxtLay, FrmHnd)
        Next
        AddContent(MdlSpc, LabelText(SmpDat.AliNam & " " & AliCmdUtils.StaText(SmpDat.StaVal), New Point3d(OrgX, BasPnt.Y + FrmHgt + TxtHgt * 1.5, 0), TxtHgt * 1.5), TxtLay, FrmHnd)
        ' * The sections
        Dim SecLay As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, "SEC-SECTION", 1)
        For Each SecKvp As KeyValuePair(Of String, List(Of SecPoint)) In SecDic
            If SecKvp.Value.Count < 2 Then Continue For
            Dim SecPln As New Polyline
            For Each SecPnt As SecPoint In SecKvp.Value
                SecPln.AddVertexAt(SecPln.NumberOfVertices, New Point2d(OrgX + SecPnt.OfsVal * HorScl, BasPnt.Y + (SecPnt.ElvVal - DatElv) * VerScl), 0, 0, 0)
            Next
            AddContent(MdlSpc, SecPln, SecLay, FrmHnd, SecKvp.Key)
        Next
        Return True
    End Function

    ''' <summary>A middle-centred label</summary>
    Private Function LabelText(TxtStr As String, TxtPnt As Point3d, TxtHgt As Double) As DBText
        LabelText = New DBText With {.TextString = TxtStr, .Height = TxtHgt, .Position = TxtPnt, .HorizontalMode = TextHorizontalMode.TextCenter, .VerticalMode = TextVerticalMode.TextVerticalMid}
        LabelText.AlignmentPoint = TxtPnt
    End Function

    ''' <summary>Add an entity of a view, marked with its frame (and its section's source)</summary>
    Private Sub AddContent(MdlSpc As BlockTableRecord, NewEnt As Entity, LayOid As ObjectId, FrmHnd As String, Optional SrcNam As String = Nothing)
        NewEnt.LayerId = LayOid
        MdlSpc.AppendEntity(NewEnt)
        SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(NewEnt, True)
        Dim XdaDic As New Dictionary(Of String, String) From {{"VUEHDL", FrmHnd}}
        If SrcNam IsNot Nothing Then XdaDic("SOURCE") = SrcNam
        SupExtEntity.SetExtended(NewEnt, XdaDic, SecApp)
    End Sub

    ''' <summary>Return the section views (frames) of an alignment's sample lines (all for an empty name), by station</summary>
    Public Function ViewFrames(AliNam As String) As List(Of KeyValuePair(Of ObjectId, SampleData))
        ViewFrames = New List(Of KeyValuePair(Of ObjectId, SampleData))
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
        For Each EntOid As ObjectId In MdlSpc
            Dim FrmOid As ObjectId = ViewFrame(EntOid)
            If FrmOid <> EntOid Then Continue For
            Dim SmpDat As SampleData = GetSample(ByHandle(SupExtEntity.GetExtended(EntOid.GetObject(OpenMode.ForRead), SecApp)("SMPHDL")))
            If SmpDat.SmpOid.IsNull Then Continue For
            If GenStrings.IsValid(AliNam) AndAlso Not String.Equals(SmpDat.AliNam, AliNam, StringComparison.OrdinalIgnoreCase) Then Continue For
            ViewFrames.Add(New KeyValuePair(Of ObjectId, SampleData)(EntOid, SmpDat))
        Next
        ViewFrames.Sort(Function(OneKvp, TwoKvp) OneKvp.Value.StaVal.CompareTo(TwoKvp.Value.StaVal))
    End Function

    ''' <summary>Return the frame of a view from its frame or anything drawn in it; null for other objects</summary>
    Public Function ViewFrame(EntOid As ObjectId) As ObjectId
        Dim CurEnt As Entity = TryCast(EntOid.GetObject(OpenMode.ForRead), Entity)
        If CurEnt Is Nothing Then Return ObjectId.Null
        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurEnt, SecApp)
        If XdaDic.ContainsKey("SMPHDL") AndAlso XdaDic.ContainsKey("HORSCL") Then Return EntOid
        If XdaDic.ContainsKey("VUEHDL") Then Return ByHandle(XdaDic("VUEHDL"))
        Return ObjectId.Null
    End Function

#End Region ' Section Views

#Region " Commands "

    ''' <summary>Ask for a sample line's section source by name; Nothing when cancelled or no sample line has it</summary>
    Private Function AskSource(SmpLst As List(Of SampleData)) As String
        Dim SrcLst As List(Of String) = SmpLst.SelectMany(Function(SmpDat) SectionNames(SmpDat.SmpOid)).Distinct(StringComparer.OrdinalIgnoreCase).ToList
        If SrcLst.Count = 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Sections Sampled !", True)
            Return Nothing
        End If
        Dim StrOpt As New PromptStringOptions(vbLf & "DS> Section Source <" & SrcLst(0) & ">: ")
        StrOpt.AllowSpaces = True
        Dim StrRes As PromptResult = SupExtEditor.ActEdt.GetString(StrOpt)
        If StrRes.Status <> PromptStatus.OK Then Return Nothing
        Dim SrcNam As String = If(GenStrings.IsValid(StrRes.StringResult), StrRes.StringResult, SrcLst(0))
        If SrcLst.Contains(SrcNam, StringComparer.OrdinalIgnoreCase) Then Return SrcNam
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Section of " & SrcNam & " !", True)
        Return Nothing
    End Function

    ''' <summary>Ask for a distance with a default kept in the registry; NaN when cancelled</summary>
    Private Function AskValue(PmtStr As String, RegGrp As String, RegKey As String, DefVal As Double) As Double
        Dim CurVal As Double = GenStrings.ToDouble(GenRegistry.RegGetValue("TaltaZa", RegGrp, RegKey, Num(DefVal)))
        Dim DblOpt As New PromptDoubleOptions(vbLf & "DS> " & PmtStr & " <" & Num(CurVal) & ">: ")
        DblOpt.AllowNone = True
        DblOpt.AllowNegative = False
        Dim DblRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(DblOpt)
        If DblRes.Status = PromptStatus.None Then Return CurVal
        If DblRes.Status <> PromptStatus.OK Then Return Double.NaN
        GenRegistry.RegPutValue("TaltaZa", RegGrp, RegKey, Num(DblRes.Value))
        Return DblRes.Value
    End Function

    ''' <summary>Ask for an alignment by picking its curve; its sample lines, none when cancelled or it has none</summary>
    Private Function AskSamples() As List(Of SampleData)
        AskSamples = New List(Of SampleData)
        Dim AliInf As Alignments.AlignInfo = AliCmdUtils.PickAlignment("DS> Select Alignment: ")
        If Not AliInf.HorOid.IsValid Then Exit Function
        AskSamples = SampleLines(AliInf.AliNam)
        If AskSamples.Count = 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Alignment Has No Sample Lines !", True)
    End Function

    ''' <summary>
    ''' SecSmpExt: give selected sample lines new left and right widths, square to their alignment
    ''' at their station. Their sections keep what was sampled; sample them again to fill the widths.
    ''' </summary>
    Public Sub SampleExtend()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim SelFlt As New SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, "LWPOLYLINE")})
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Sample Lines ...")
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim LftWid As Double = AskValue("Left Width", "SecSmpExt", "LftWid", 50)
        If Double.IsNaN(LftWid) Then Exit Sub
        Dim RgtWid As Double = AskValue("Right Width", "SecSmpExt", "RgtWid", 50)
        If Double.IsNaN(RgtWid) Then Exit Sub
        Dim ExtCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each SmpOid As ObjectId In SelRes.Value.GetObjectIds
                Dim SmpDat As SampleData = GetSample(SmpOid)
                If SmpDat.SmpOid.IsNull Then Continue For
                Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(SmpDat.AliNam)
                Dim LftPnt As Point3d, RgtPnt As Point3d
                If Not Alignments.PointAt(AliInf, SmpDat.StaVal, -LftWid, LftPnt) Then Continue For
                Alignments.PointAt(AliInf, SmpDat.StaVal, RgtWid, RgtPnt)
                Dim SmpPln As Polyline = SmpOid.GetObject(OpenMode.ForWrite)
                SmpPln.SetPointAt(0, New Point2d(LftPnt.X, LftPnt.Y))
                SmpPln.SetPointAt(SmpPln.NumberOfVertices - 1, New Point2d(RgtPnt.X, RgtPnt.Y))
                SetSample(SmpPln, SmpDat.AliNam, SmpDat.StaVal, LftWid, RgtWid)
                ExtCnt += 1
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Sample Lines Changed: " & ExtCnt, True)
    End Sub

    ''' <summary>SecSmpExp: write one section source of an alignment's sample lines as station, offset, elevation text</summary>
    Public Sub SampleExport()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim OutLst As New List(Of String)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim SmpLst As List(Of SampleData) = AskSamples()
            If SmpLst.Count = 0 Then Exit Sub
            Dim SrcNam As String = AskSource(SmpLst)
            If SrcNam Is Nothing Then Exit Sub
            For Each SmpDat As SampleData In SmpLst
                For Each SecPnt As SecPoint In SectionGet(SmpDat.SmpOid, SrcNam)
                    OutLst.Add(String.Join(",", {SmpDat.StaVal, SecPnt.OfsVal, SecPnt.ElvVal}.Select(Function(NumVal) NumVal.ToString("0.000", CultureInfo.InvariantCulture))))
                Next
            Next
        End Using
        Using SavDlg As New SaveFileDialog
            SavDlg.Title = "Section Points File"
            SavDlg.Filter = "Text Files (*.txt)|*.txt|CSV Files (*.csv)|*.csv"
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            IO.File.WriteAllLines(SavDlg.FileName, OutLst)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Section Points Written: " & OutLst.Count, True)
        End Using
    End Sub

    ''' <summary>
    ''' SecHecExp: write an alignment's sample lines and one section source as a HEC-RAS GIS
    ''' import file: the alignment as the stream centreline, each sample line as a cross-section
    ''' cut line with its section points as the surface line.
    ''' </summary>
    Public Sub HecRasExport()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim OutLst As New List(Of String)
        Dim SecCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim SmpLst As List(Of SampleData) = AskSamples()
            If SmpLst.Count = 0 Then Exit Sub
            Dim SrcNam As String = AskSource(SmpLst)
            If SrcNam Is Nothing Then Exit Sub
            Dim AliNam As String = SmpLst(0).AliNam
            Dim AliCrv As Curve = Alignments.GetInfo(AliNam).HorOid.GetObject(OpenMode.ForRead)
            OutLst.AddRange({"# RAS export file created by TaltaZa", "BEGIN HEADER:", "  UNITS: METRIC", "  DTM TYPE: TIN", "  DTM: " & SrcNam,
                             "  STREAM LAYER: " & AliNam, "  NUMBER OF REACHES: 1", "  CROSS-SECTION LAYER: SEC-SAMPLE", "  NUMBER OF CROSS-SECTIONS: " & SmpLst.Count, "END HEADER:", ""})
            ' * The centreline: the alignment's vertices, or 50 steps along a curve of another kind
            OutLst.AddRange({"BEGIN STREAM NETWORK:", "  REACH:", "    STREAM ID: " & AliNam, "    REACH ID: " & AliNam, "    CENTERLINE:"})
            Dim AliPln As Polyline = TryCast(AliCrv, Polyline)
            If AliPln IsNot Nothing Then
                For VtxIdx As Integer = 0 To AliPln.NumberOfVertices - 1
                    OutLst.Add(HecText(AliPln.GetPoint3dAt(VtxIdx), True))
                Next
            Else
                Dim CrvLen As Double = AliCrv.GetDistanceAtParameter(AliCrv.EndParam)
                For StpIdx As Integer = 0 To 50
                    OutLst.Add(HecText(AliCrv.GetPointAtDist(CrvLen * StpIdx / 50), True))
                Next
            End If
            OutLst.AddRange({"  END:", "END STREAM NETWORK:", "", "BEGIN CROSS-SECTIONS:"})
            For Each SmpDat As SampleData In SmpLst
                OutLst.AddRange({"  CROSS-SECTION:", "    STREAM ID: " & AliNam, "    REACH ID: " & AliNam, "    STATION: " & SmpDat.StaVal.ToString("0.000", CultureInfo.InvariantCulture), "    CUT LINE:"})
                OutLst.Add(HecText(SmpDat.BegPnt, False))
                OutLst.Add(HecText(SmpDat.EndPnt, False))
                OutLst.Add("    SURFACE LINE:")
                For Each SecPnt As SecPoint In SectionGet(SmpDat.SmpOid, SrcNam)
                    OutLst.Add(HecText(PlanPoint(SmpDat, SecPnt.OfsVal, SecPnt.ElvVal), True))
                Next
                OutLst.Add("  END:")
                SecCnt += 1
            Next
            OutLst.Add("END CROSS-SECTIONS:")
        End Using
        Using SavDlg As New SaveFileDialog
            SavDlg.Title = "HEC-RAS GIS Import File"
            SavDlg.Filter = "HEC-RAS GIS Files (*.sdf)|*.sdf"
            If SavDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            IO.File.WriteAllLines(SavDlg.FileName, OutLst)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Cross-Sections Written: " & SecCnt, True)
        End Using
    End Sub

    ''' <summary>A point line of a HEC-RAS GIS file: x, y (and z)</summary>
    Private Function HecText(CurPnt As Point3d, WitElv As Boolean) As String
        Dim ValLst As New List(Of Double) From {CurPnt.X, CurPnt.Y}
        If WitElv Then ValLst.Add(CurPnt.Z)
        Return "      " & String.Join(", ", ValLst.Select(Function(NumVal) NumVal.ToString("0.000", CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' SecHecImp: read the cross-sections of a HEC-RAS GIS file: each cut line becomes a sample
    ''' line of its reach at its station, offset 0 where it crosses the stream centreline (its
    ''' middle without one), and its surface line the section named by the file's DTM.
    ''' </summary>
    Public Sub HecRasImport()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim FilNam As String
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Title = "HEC-RAS GIS File"
            OpnDlg.Filter = "HEC-RAS GIS Files (*.sdf)|*.sdf|All Files (*.*)|*.*"
            If OpnDlg.ShowDialog <> DialogResult.OK Then Exit Sub
            FilNam = OpnDlg.FileName
        End Using
        ' * Read the centrelines and cross-sections: a point list is filled until the next keyword
        Dim SrcNam As String = "HECRAS"
        Dim CtrLst As New List(Of List(Of Point3d))
        Dim SecLst As New List(Of Tuple(Of String, Double, List(Of Point3d), List(Of Point3d)))
        Dim RchNam As String = "", StaVal As Double = 0
        Dim CutLst As List(Of Point3d) = Nothing, SurLst As List(Of Point3d) = Nothing, PntLst As List(Of Point3d) = Nothing
        Dim InSec As Boolean = False
        For Each FilLin As String In IO.File.ReadAllLines(FilNam)
            Dim CurLin As String = FilLin.Trim
            If CurLin.Length = 0 OrElse CurLin.StartsWith("#") Then Continue For
            Dim KeyPos As Integer = CurLin.IndexOf(":")
            If KeyPos < 0 Then
                If PntLst Is Nothing Then Continue For
                Dim ValArr As Double() = CurLin.Split(","c).Select(Function(ValStr) Double.Parse(ValStr.Trim, CultureInfo.InvariantCulture)).ToArray
                PntLst.Add(New Point3d(ValArr(0), ValArr(1), If(ValArr.Length > 2, ValArr(2), 0)))
                Continue For
            End If
            Dim KeyNam As String = CurLin.Substring(0, KeyPos).Trim.ToUpperInvariant, KeyVal As String = CurLin.Substring(KeyPos + 1).Trim
            PntLst = Nothing
            Select Case KeyNam
                Case "DTM" : If KeyVal.Length > 0 Then SrcNam = KeyVal
                Case "CENTERLINE" : PntLst = New List(Of Point3d) : CtrLst.Add(PntLst)
                Case "CROSS-SECTION" : InSec = True : RchNam = "" : StaVal = 0 : CutLst = New List(Of Point3d) : SurLst = New List(Of Point3d)
                Case "REACH ID" : RchNam = KeyVal
                Case "STATION" : StaVal = Double.Parse(KeyVal, CultureInfo.InvariantCulture)
                Case "CUT LINE" : If InSec Then PntLst = CutLst
                Case "SURFACE LINE" : If InSec Then PntLst = SurLst
                Case "END"
                    If InSec AndAlso CutLst.Count >= 2 Then SecLst.Add(Tuple.Create(RchNam, StaVal, CutLst, SurLst))
                    InSec = False
            End Select
        Next
        If SecLst.Count = 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Cross-Sections in File !", True)
            Exit Sub
        End If
        ' * Each cut line a sample line with its section
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            For Each SecTup As Tuple(Of String, Double, List(Of Point3d), List(Of Point3d)) In SecLst
                Dim BegPnt As New Point3d(SecTup.Item3.First.X, SecTup.Item3.First.Y, 0), EndPnt As New Point3d(SecTup.Item3.Last.X, SecTup.Item3.Last.Y, 0)
                Dim SmpLen As Double = BegPnt.DistanceTo(EndPnt)
                Dim LftWid As Double = SmpLen / 2
                For Each CtrPnt As List(Of Point3d) In CtrLst
                    For PntIdx As Integer = 0 To CtrPnt.Count - 2
                        Dim CrsDst As Double = CrossDistance(BegPnt, EndPnt, CtrPnt(PntIdx), CtrPnt(PntIdx + 1))
                        If Not Double.IsNaN(CrsDst) Then LftWid = CrsDst
                    Next
                Next
                Dim SmpPln As New Polyline
                SmpPln.AddVertexAt(0, New Point2d(BegPnt.X, BegPnt.Y), 0, 0, 0)
                SmpPln.AddVertexAt(1, New Point2d(EndPnt.X, EndPnt.Y), 0, 0, 0)
                SmpPln.LayerId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, "SEC-SAMPLE", 3)
                Dim SmpOid As ObjectId = MdlSpc.AppendEntity(SmpPln)
                ActTrn.AddNewlyCreatedDBObject(SmpPln, True)
                SetSample(SmpPln, SecTup.Item1, SecTup.Item2, Math.Round(LftWid, 6), Math.Round(SmpLen - LftWid, 6))
                Dim SmpDat As SampleData = GetSample(SmpOid)
                Dim SecPts As New List(Of SecPoint)
                For Each SurPnt As Point3d In SecTup.Item4
                    Dim DstVal As Double
                    SecPts.Add(New SecPoint With {.OfsVal = Math.Round(OffsetOf(SmpDat, SurPnt, DstVal), 3), .ElvVal = SurPnt.Z, .DesStr = ""})
                Next
                SectionSet(SmpOid, SrcNam, SecPts)
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Cross-Sections Read: " & SecLst.Count & " (" & SrcNam & ")", True)
    End Sub

    ''' <summary>Return the distance along a line from its start to where it crosses a segment in plan; NaN when it does not</summary>
    Private Function CrossDistance(BegPnt As Point3d, EndPnt As Point3d, OnePnt As Point3d, TwoPnt As Point3d) As Double
        Dim LinDir As New Vector2d(EndPnt.X - BegPnt.X, EndPnt.Y - BegPnt.Y), SegDir As New Vector2d(TwoPnt.X - OnePnt.X, TwoPnt.Y - OnePnt.Y)
        Dim DetVal As Double = LinDir.X * SegDir.Y - LinDir.Y * SegDir.X
        If Math.Abs(DetVal) < 0.000000001 Then Return Double.NaN
        Dim DifX As Double = OnePnt.X - BegPnt.X, DifY As Double = OnePnt.Y - BegPnt.Y
        Dim LinFac As Double = (DifX * SegDir.Y - DifY * SegDir.X) / DetVal
        Dim SegFac As Double = (DifX * LinDir.Y - DifY * LinDir.X) / DetVal
        If LinFac < 0 OrElse LinFac > 1 OrElse SegFac < 0 OrElse SegFac > 1 Then Return Double.NaN
        Return LinFac * LinDir.Length
    End Function

    ''' <summary>SecLabOpt: the text height and the offset and elevation grid intervals the section views are drawn with</summary>
    Public Sub LabelOptions()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim TxtHgt, OfsInt, ElvInt As Double
        LabelValues(TxtHgt, OfsInt, ElvInt)
        If Double.IsNaN(AskValue("Label Text Height", "SecLabOpt", "TxtHgt", TxtHgt)) Then Exit Sub
        If Double.IsNaN(AskValue("Offset Grid Interval", "SecLabOpt", "OfsInt", OfsInt)) Then Exit Sub
        If Double.IsNaN(AskValue("Elevation Grid Interval", "SecLabOpt", "ElvInt", ElvInt)) Then Exit Sub
        LabelValues(TxtHgt, OfsInt, ElvInt)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Text Height: " & Num(TxtHgt) & "  Offset Grid: " & Num(OfsInt) & "  Elevation Grid: " & Num(ElvInt), True)
    End Sub

    ''' <summary>SecPlnPrp: the properties of a picked section polyline: its source, station, points and ranges</summary>
    Public Sub PolyProperties()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Section Polyline: ")
        EntOpt.SetRejectMessage(vbLf & "DS> Polylines Only!")
        EntOpt.AddAllowedClass(GetType(Polyline), True)
        Do
            Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Sub
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(EntRes.ObjectId.GetObject(OpenMode.ForRead), SecApp)
                Dim FrmOid As ObjectId = ViewFrame(EntRes.ObjectId)
                If Not XdaDic.ContainsKey("SOURCE") OrElse FrmOid.IsNull Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Not a Section Polyline !", True)
                    Continue Do
                End If
                Dim SmpDat As SampleData = GetSample(ByHandle(SupExtEntity.GetExtended(FrmOid.GetObject(OpenMode.ForRead), SecApp)("SMPHDL")))
                Dim SecLst As List(Of SecPoint) = If(SmpDat.SmpOid.IsNull, New List(Of SecPoint), SectionGet(SmpDat.SmpOid, XdaDic("SOURCE")))
                If SecLst.Count = 0 Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Its Sample Line or Section Is Gone !", True)
                    Exit Do
                End If
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Source: " & XdaDic("SOURCE") & "  Alignment: " & SmpDat.AliNam & "  Station: " & AliCmdUtils.StaText(SmpDat.StaVal), True)
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points: " & SecLst.Count & "  Offsets: " & AliCmdUtils.OfsText(SecLst.Min(Function(SecPnt) SecPnt.OfsVal)) & " > " & AliCmdUtils.OfsText(SecLst.Max(Function(SecPnt) SecPnt.OfsVal)) &
                                        "  Elevations: " & AliCmdUtils.OfsText(SecLst.Min(Function(SecPnt) SecPnt.ElvVal)) & " > " & AliCmdUtils.OfsText(SecLst.Max(Function(SecPnt) SecPnt.ElvVal)), True)
            End Using
            Exit Do
        Loop
    End Sub

    ''' <summary>SecVueSiz: give picked section views new horizontal and vertical scales and redraw what they show</summary>
    Public Sub ViewResize()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim HorScl As Double = AskValue("Horizontal Scale", "SecVueSiz", "HorScl", 1)
        If Double.IsNaN(HorScl) Then Exit Sub
        Dim VerScl As Double = AskValue("Vertical Scale", "SecVueSiz", "VerScl", 1)
        If Double.IsNaN(VerScl) Then Exit Sub
        If HorScl = 0 OrElse VerScl = 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Scales Must Be Positive !", True)
            Exit Sub
        End If
        Dim VueCnt As Integer = 0
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Section View <Done>: ")
        EntOpt.AllowNone = True
        Do
            Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Do
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim FrmOid As ObjectId = ViewFrame(EntRes.ObjectId)
                If FrmOid.IsNull Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Not a Section View !", True)
                    Continue Do
                End If
                Dim FrmPln As Polyline = FrmOid.GetObject(OpenMode.ForWrite)
                Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(FrmPln, SecApp)
                XdaDic("HORSCL") = Num(HorScl)
                XdaDic("VERSCL") = Num(VerScl)
                SupExtEntity.SetExtended(FrmPln, XdaDic, SecApp)
                If DrawContent(FrmOid) Then VueCnt += 1
                ActTrn.Commit()
            End Using
        Loop
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Section Views Resized: " & VueCnt, True)
    End Sub

#End Region ' Commands

End Module
