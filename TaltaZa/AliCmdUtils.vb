Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' Alignment commands that run from the command line: curves made alignments, offsets drawn,
''' station/offset inverses, labels and tags, points snapped or turned to an alignment, zooms and
''' the transparent station/offset point input. Alignments are the curves Alignments reads;
''' stations are shown in the AliStaFmt format.
''' </summary>
Public Module AliCmdUtils

    ''' <summary>
    ''' Ask for an alignment by picking its curve, again while the curve is no alignment; HorOid
    ''' is null when the pick is cancelled. Needs an open transaction.
    ''' </summary>
    Public Function PickAlignment(PmtStr As String) As Alignments.AlignInfo
        PickAlignment = New Alignments.AlignInfo With {.AliNam = "", .HorOid = ObjectId.Null}
        Dim EntOpt As New PromptEntityOptions(vbLf & PmtStr)
        EntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
        EntOpt.AddAllowedClass(GetType(Curve), False)
        Do
            Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Function
            PickAlignment = Alignments.GetInfo(EntRes.ObjectId)
            If PickAlignment.HorOid.IsValid Then Exit Do
            ' * Another curve is asked for
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Not an Alignment !", True)
        Loop
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Alignment: " & PickAlignment.AliNam & " (" & StaText(PickAlignment.BegSta) & " > " & StaText(PickAlignment.EndSta) & ")", True)
    End Function

    ''' <summary>A station as text in the AliStaFmt format</summary>
    Public Function StaText(StaVal As Double) As String
        Return StaVal.ToString(MapDefault.AliStaFmt)
    End Function

    ''' <summary>An offset (or other length) as text in the drawing's linear precision</summary>
    Public Function OfsText(OfsVal As Double) As String
        Return OfsVal.ToString("F" & SupExtDatabase.ActDbs.Luprec.ToString)
    End Function

    ''' <summary>
    ''' Return the stations of an alignment at an interval: its start, every whole multiple of the
    ''' interval after it and its end.
    ''' </summary>
    Public Function Stations(AliInf As Alignments.AlignInfo, IntVal As Double) As List(Of Double)
        Stations = New List(Of Double) From {AliInf.BegSta}
        If IntVal <= 0 Then Return Stations
        Dim CurSta As Double = Math.Floor(AliInf.BegSta / IntVal + 1) * IntVal
        Do While CurSta < AliInf.EndSta - 0.000001
            Stations.Add(CurSta)
            CurSta += IntVal
        Loop
        If AliInf.EndSta > AliInf.BegSta Then Stations.Add(AliInf.EndSta)
    End Function

    ''' <summary>
    ''' Return where the line square to an alignment at a station, reaching HlfWid to each side,
    ''' crosses curves in plan: each crossing's curve with its point on the curve (at the curve's
    ''' elevation there).
    ''' </summary>
    Public Function CrossCuts(AliInf As Alignments.AlignInfo, StaVal As Double, HlfWid As Double, CrvLst As List(Of ObjectId)) As List(Of KeyValuePair(Of ObjectId, Point3d))
        CrossCuts = New List(Of KeyValuePair(Of ObjectId, Point3d))
        Dim LftPnt As Point3d, RgtPnt As Point3d
        If Not Alignments.PointAt(AliInf, StaVal, -HlfWid, LftPnt) Then Return CrossCuts
        Alignments.PointAt(AliInf, StaVal, HlfWid, RgtPnt)
        Using CutLin As New Line(SupExtPoint3d.Flattened(LftPnt, 0), SupExtPoint3d.Flattened(RgtPnt, 0))
            For Each CrvOid As ObjectId In CrvLst
                Dim CurCrv As Curve = CrvOid.GetObject(OpenMode.ForRead)
                ' * Crossed in plan; the flat copy's parameter finds the point on the curve
                Using FltCrv As Curve = SupExtCurve.Flattened(CurCrv)
                    Dim IntCol As New Point3dCollection
                    CutLin.IntersectWith(FltCrv, Intersect.OnBothOperands, IntCol, IntPtr.Zero, IntPtr.Zero)
                    For Each IntPnt As Point3d In IntCol
                        CrossCuts.Add(New KeyValuePair(Of ObjectId, Point3d)(CrvOid, CurCrv.GetPointAtParameter(FltCrv.GetParameterAtPoint(IntPnt))))
                    Next
                End Using
            Next
        End Using
    End Function

    ''' <summary>
    ''' AliCnvEnt: make selected curves alignments. Each gets a name (one no other alignment
    ''' has) and a start station, stored as its ALINAM and BEGSTA fields.
    ''' </summary>
    Public Sub ConvertEnts()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim SelFlt As New SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, "LINE,ARC,LWPOLYLINE,POLYLINE")})
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Curves to Convert ...")
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim CnvCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliLst As List(Of String) = Alignments.GetList()
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurCrv As Curve = EntOid.GetObject(OpenMode.ForWrite)
                SupExtEditor.Highlight(SupExtEditor.ActEdt, New List(Of ObjectId) From {EntOid})
                ' * The next free name is offered; a name in use is asked again
                Dim NxtIdx As Integer = 1
                Do While AliLst.Contains("Alignment" & NxtIdx, StringComparer.OrdinalIgnoreCase)
                    NxtIdx += 1
                Loop
                Dim AliNam As String = ""
                Do
                    Dim StrOpt As New PromptStringOptions(vbLf & "DS> Alignment Name <Alignment" & NxtIdx & ">: ")
                    StrOpt.AllowSpaces = True
                    Dim StrRes As PromptResult = SupExtEditor.ActEdt.GetString(StrOpt)
                    If StrRes.Status <> PromptStatus.OK Then Exit For
                    AliNam = If(StrRes.StringResult.IsValid, StrRes.StringResult.Trim, "Alignment" & NxtIdx)
                    If Not AliLst.Contains(AliNam, StringComparer.OrdinalIgnoreCase) Then Exit Do
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Alignment " & AliNam & " Exists !", True)
                Loop
                Dim DblOpt As New PromptDoubleOptions(vbLf & "DS> Start Station <0>: ")
                DblOpt.AllowNone = True
                Dim DblRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(DblOpt)
                If DblRes.Status <> PromptStatus.OK AndAlso DblRes.Status <> PromptStatus.None Then Exit For
                Dim BegSta As Double = If(DblRes.Status = PromptStatus.OK, DblRes.Value, 0)
                ' * The curve's other fields stay
                Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurCrv, "DSMW_XDATA")
                XdaDic("ALINAM") = AliNam
                XdaDic("BEGSTA") = BegSta.ToString(Globalization.CultureInfo.InvariantCulture)
                SupExtEntity.SetExtended(CurCrv, XdaDic, "DSMW_XDATA")
                AliLst.Add(AliNam)
                CnvCnt += 1
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Alignments Created: " & CnvCnt, True)
    End Sub

    ''' <summary>
    ''' AliMakPol: draw offsets of an alignment at the distances typed (positive to the right),
    ''' until an empty answer.
    ''' </summary>
    Public Sub CreatePolys()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim NewCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = PickAlignment("DS> Select Alignment: ")
            If Not AliInf.HorOid.IsValid Then Exit Sub
            Dim AliCrv As Curve = AliInf.HorOid.GetObject(OpenMode.ForRead)
            Do
                Dim DblOpt As New PromptDoubleOptions(vbLf & "DS> Offset (+Right/-Left) <Done>: ")
                DblOpt.AllowNone = True
                DblOpt.AllowZero = False
                Dim DblRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(DblOpt)
                If DblRes.Status <> PromptStatus.OK Then Exit Do
                ' * Offsets counts right positive, as the prompt does
                For Each OfsOid As ObjectId In SupExtCurve.Offsets(AliCrv, "Normal", DblRes.Value, 0)
                    ' * The copies carry the alignment's fields: an application alone drops them
                    Dim OfsCrv As Curve = OfsOid.GetObject(OpenMode.ForWrite)
                    OfsCrv.XData = New ResultBuffer(New TypedValue(1001, "DSMW_XDATA"))
                    NewCnt += 1
                Next
            Loop
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Offsets Created: " & NewCnt, True)
    End Sub

    ''' <summary>
    ''' AliLabOfs: label the station and offset of picked points (or point numbers) with
    ''' leaders in the AliLeaFmt format, linked to the alignment so they follow it (update SO1).
    ''' </summary>
    Public Sub LabelStaOfs()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        If Not MapDefault.AliLeaFmt.IsValid Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Sta/Ofs Format (AliLeaFmt) Set !", True)
            Exit Sub
        End If
        Dim LabCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = PickAlignment("DS> Select Alignment: ")
            If Not AliInf.HorOid.IsValid Then Exit Sub
            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Do
                Dim PicPnt As Points.PickPoint = Points.SelectPoint("DS> Point to Label <Done>:")
                If Not PicPnt.ValPik Then Exit Do
                Dim StaVal As Double, OfsVal As Double
                If Not Alignments.StationOffset(AliInf.HorOid, PicPnt.PntLoc.Y, PicPnt.PntLoc.X, StaVal, OfsVal) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point Beyond the Alignment !", True)
                    Continue Do
                End If
                Dim LabPnt As Points.PickPoint = Points.SelectPoint("DS> Label Location:", PicPnt.PntLoc)
                If Not LabPnt.ValPik Then Exit Do
                ' * The update SO1 writes the text from the alignment and the arrow point
                Dim LeaOid As ObjectId = SupExtBlockRec.AddMleader(MdlSpc, PicPnt.PntLoc, LabPnt.PntLoc, "")
                Dim CurLea As MLeader = LeaOid.GetObject(OpenMode.ForWrite)
                CurLea.XData = New ResultBuffer(New TypedValue(1001, "DSMW_UPDATE"), New TypedValue(1000, "SO1"), New TypedValue(1005, AliInf.HorOid.Handle))
                AppCommand.ObjectUpdate(LeaOid)
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Station: " & StaText(StaVal) & "  Offset: " & OfsText(OfsVal), True)
                LabCnt += 1
            Loop
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Labels Created: " & LabCnt, True)
    End Sub

    ''' <summary>AliPntInv: show the station, offset and elevation of picked points (or point numbers)</summary>
    Public Sub PointInverse()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = PickAlignment("DS> Select Alignment: ")
            If Not AliInf.HorOid.IsValid Then Exit Sub
            Do
                Dim PicPnt As Points.PickPoint = Points.SelectPoint("DS> Point to Inverse <Done>:")
                If Not PicPnt.ValPik Then Exit Do
                Dim StaVal As Double, OfsVal As Double
                If Alignments.StationOffset(AliInf.HorOid, PicPnt.PntLoc.Y, PicPnt.PntLoc.X, StaVal, OfsVal) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Station: " & StaText(StaVal) & "  Offset: " & OfsText(OfsVal) & "  Elevation: " & OfsText(PicPnt.PntLoc.Z), True)
                Else
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point Beyond the Alignment !", True)
                End If
            Loop
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>AliPntRot: turn selected point symbols to the alignment's direction at their station</summary>
    Public Sub RotatePts()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim RotCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = PickAlignment("DS> Select Alignment: ")
            If Not AliInf.HorOid.IsValid Then Exit Sub
            Dim AliCrv As Curve = AliInf.HorOid.GetObject(OpenMode.ForRead)
            For Each SurPnt As SurveyPoint In Points.SelectPoints("DS> Select Points to Rotate ...")
                Dim BlkRef As BlockReference = SurPnt.ObjectId.GetObject(OpenMode.ForWrite)
                Dim CrvPnt As Point3d = AliCrv.GetClosestPointTo(New Point3d(SurPnt.Easting, SurPnt.Northing, AliCrv.StartPoint.Z), False)
                Dim CrvDir As Vector3d = AliCrv.GetFirstDerivative(CrvPnt)
                ' * Turned about the insertion point, so the attributes turn with the symbol
                Dim NewRot As Double = Math.Atan2(CrvDir.Y, CrvDir.X)
                BlkRef.TransformBy(Matrix3d.Rotation(NewRot - BlkRef.Rotation, Vector3d.ZAxis, BlkRef.Position))
                RotCnt += 1
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points Rotated: " & RotCnt, True)
    End Sub

    ''' <summary>AliSnpPts: move selected points square onto the alignment, keeping their elevations</summary>
    Public Sub SnapPoints()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim SnpCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = PickAlignment("DS> Select Alignment: ")
            If Not AliInf.HorOid.IsValid Then Exit Sub
            Dim AliCrv As Curve = AliInf.HorOid.GetObject(OpenMode.ForRead)
            For Each SurPnt As SurveyPoint In Points.SelectPoints("DS> Select Points to Snap ...")
                Dim CrvPnt As Point3d = AliCrv.GetClosestPointTo(New Point3d(SurPnt.Easting, SurPnt.Northing, AliCrv.StartPoint.Z), False)
                SurPnt.Location = New Point3d(CrvPnt.X, CrvPnt.Y, SurPnt.Elevation)
                Points.Update(SurPnt)
                SnpCnt += 1
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points Snapped: " & SnpCnt, True)
    End Sub

    ''' <summary>
    ''' AliTagRel: link selected blocks with STATION/OFFSET attributes and leaders to an
    ''' alignment (update SO1), so they show and keep their station and offset on it.
    ''' </summary>
    Public Sub TagRelatives()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim TagCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = PickAlignment("DS> Select Alignment: ")
            If Not AliInf.HorOid.IsValid Then Exit Sub
            Dim SelFlt As New SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, "INSERT,MULTILEADER")})
            SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Blocks and Leaders to Tag ...")
            Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
            If SelRes.Status <> PromptStatus.OK Then Exit Sub
            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForWrite)
                ' * A block needs the attributes the update writes
                If TypeOf CurEnt Is BlockReference Then
                    Dim AttDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(CurEnt)
                    If Not AttDic.ContainsKey("STATION") AndAlso Not AttDic.ContainsKey("OFFSET") Then Continue For
                End If
                CurEnt.XData = New ResultBuffer(New TypedValue(1001, "DSMW_UPDATE"), New TypedValue(1000, "SO1"), New TypedValue(1005, AliInf.HorOid.Handle))
                AppCommand.ObjectUpdate(EntOid)
                TagCnt += 1
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Objects Tagged: " & TagCnt, True)
    End Sub

    ''' <summary>AliZomSta: centre the view on an alignment at a typed station</summary>
    Public Sub ZoomSta()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = PickAlignment("DS> Select Alignment: ")
            If Not AliInf.HorOid.IsValid Then Exit Sub
            Do
                Dim DblRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(vbLf & "DS> Station: ")
                If DblRes.Status <> PromptStatus.OK Then Exit Do
                Dim StaPnt As Point3d
                If Alignments.PointAt(AliInf, DblRes.Value, 0, StaPnt) Then
                    SupExtEditor.ZoomCenter(SupExtEditor.ActEdt, StaPnt, 0)
                    SupExtEditor.DrawDot(SupExtEditor.ActEdt, StaPnt, 1)
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Station: " & StaText(DblRes.Value) & "  N: " & OfsText(StaPnt.Y) & "  E: " & OfsText(StaPnt.X), True)
                    Exit Do
                End If
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Station Beyond the Alignment !", True)
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' SO2/SO3 (transparent): answer the running command's point prompt with the point at a typed
    ''' station and offset of an alignment; with 3 dimensions at a typed elevation too, else at the
    ''' alignment's elevation.
    ''' </summary>
    Public Sub StaOffTrans(DimCnt As Integer)
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim PntStr As String = ""
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = PickAlignment("DS> Select Alignment: ")
            If Not AliInf.HorOid.IsValid Then Exit Sub
            Dim StaRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(vbLf & "DS> Station: ")
            If StaRes.Status <> PromptStatus.OK Then Exit Sub
            Dim OfsRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(vbLf & "DS> Offset (+Right/-Left): ")
            If OfsRes.Status <> PromptStatus.OK Then Exit Sub
            Dim StaPnt As Point3d
            If Not Alignments.PointAt(AliInf, StaRes.Value, OfsRes.Value, StaPnt) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Station Beyond the Alignment !", True)
                Exit Sub
            End If
            If DimCnt = 3 Then
                Dim ElvRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(vbLf & "DS> Elevation: ")
                If ElvRes.Status <> PromptStatus.OK Then Exit Sub
                StaPnt = New Point3d(StaPnt.X, StaPnt.Y, ElvRes.Value)
            End If
            Dim InvCul As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            PntStr = StaPnt.X.ToString("R", InvCul) & "," & StaPnt.Y.ToString("R", InvCul)
            If DimCnt = 3 Then PntStr &= "," & StaPnt.Z.ToString("R", InvCul)
        End Using
        ' * Typed ahead, the point answers the prompt the transparent command interrupted
        SupExtEditor.SendCommand(SupExtEditor.ActEdt, PntStr & " ", False, True, False)
    End Sub

End Module
