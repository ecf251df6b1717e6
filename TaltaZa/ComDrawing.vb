Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Graphs drawn into a block definition: DrawInit starts the block, DrawSetParms sets the grid
''' and text layers and the text height, DrawGrid draws the grid with its values along the lower
''' and left edges, DrawView draws a line of points. The grid's lower left corner is the block's
''' base point, so an insert placed at a picked point puts that corner there. Values along Y are
''' multiplied by the vertical scale given to DrawInit. DrawProfile does all four for a profile
''' (X station, Y elevation) and inserts the graph; AddLabels writes the grades of profile lines.
''' </summary>
Public Module ComDrawing

    Private GrfScl As Double = 1.0
    Private GrdLay As String = "0"
    Private TxtLay As String = "0"
    Private TxtHgt As Double = 1.0
    Private GrfOrg As Point3d = Point3d.Origin

    ''' <summary>Start the graph block of a name (emptied when it exists) with a vertical scale</summary>
    Public Sub DrawInit(BlkNam As String, VrtScl As Double)
        GrfScl = If(VrtScl > 0, VrtScl, 1.0)
        GrfOrg = Point3d.Origin
        Dim ActDbs As Database = SupExtDatabase.ActDbs
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim GrfBtr As BlockTableRecord = SupExtDatabase.BlockAdd(ActDbs, BlkNam).GetObject(OpenMode.ForWrite)
            SupExtBlockRec.EmptyContents(GrfBtr, Nothing)
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>Set the grid layer, the text layer and the text height of what follows</summary>
    Public Sub DrawSetParms(GrdNam As String, TxtNam As String, TxtSiz As Double)
        GrdLay = GrdNam
        TxtLay = TxtNam
        TxtHgt = If(TxtSiz > 0, TxtSiz, 1.0)
    End Sub

    ''' <summary>Draw the grid from GrdMin to GrdMax with GrdDiv.X columns and GrdDiv.Y rows, values at the lines</summary>
    Public Sub DrawGrid(BlkNam As String, GrdMin As Point3d, GrdMax As Point3d, GrdDiv As Point3d)
        GrfOrg = GrdMin
        Dim ColCnt As Integer = Math.Max(1, CInt(GrdDiv.X)), RowCnt As Integer = Math.Max(1, CInt(GrdDiv.Y))
        Dim ActDbs As Database = SupExtDatabase.ActDbs
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim GrfBtr As BlockTableRecord = SupExtDatabase.BlockRecByName(ActDbs, BlkNam, OpenMode.ForWrite)
            Dim GrdWid As Double = GrdMax.X - GrdMin.X, GrdHgt As Double = (GrdMax.Y - GrdMin.Y) * GrfScl
            For ColIdx As Integer = 0 To ColCnt
                Dim LinX As Double = GrdWid * ColIdx / ColCnt
                SetLayer(SupExtBlockRec.AddLine(GrfBtr, New Point3d(LinX, 0, 0), New Point3d(LinX, GrdHgt, 0)), GrdLay)
                AddLabel(GrfBtr, New Point3d(LinX, -TxtHgt * 1.5, 0), (GrdMin.X + (GrdMax.X - GrdMin.X) * ColIdx / ColCnt).ToString("0.##"), AttachmentPoint.TopCenter)
            Next
            For RowIdx As Integer = 0 To RowCnt
                Dim LinY As Double = GrdHgt * RowIdx / RowCnt
                SetLayer(SupExtBlockRec.AddLine(GrfBtr, New Point3d(0, LinY, 0), New Point3d(GrdWid, LinY, 0)), GrdLay)
                AddLabel(GrfBtr, New Point3d(-TxtHgt, LinY, 0), (GrdMin.Y + (GrdMax.Y - GrdMin.Y) * RowIdx / RowCnt).ToString("0.##"), AttachmentPoint.MiddleRight)
            Next
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>Draw a line through graph points (X along, Y up) in a colour index and linetype (by id, else by name)</summary>
    Public Sub DrawView(BlkNam As String, PntLst As List(Of Point2d), ClrIdx As Integer, LtpOid As ObjectId, LtpNam As String)
        If PntLst Is Nothing OrElse PntLst.Count < 2 Then Exit Sub
        Dim ActDbs As Database = SupExtDatabase.ActDbs
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim GrfBtr As BlockTableRecord = SupExtDatabase.BlockRecByName(ActDbs, BlkNam, OpenMode.ForWrite)
            Dim GrfPnt As List(Of Point3d) = PntLst.Select(Function(CurPnt) New Point3d(CurPnt.X - GrfOrg.X, (CurPnt.Y - GrfOrg.Y) * GrfScl, 0)).ToList
            Dim GrfPln As Polyline = SupExtBlockRec.AddLwPolyline(GrfBtr, GrfPnt, Nothing)
            GrfPln.ColorIndex = ClrIdx
            If LtpOid.IsValid Then
                GrfPln.LinetypeId = LtpOid
            ElseIf GenStrings.IsValid(LtpNam) Then
                GrfPln.LinetypeId = SupExtDatabase.LtypeAdd(ActDbs, LtpNam)
            End If
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Draw a profile (X station, Y elevation) as a graph block named by a date-time key, with its
    ''' grid at a step, and insert it at a picked lower-left point; return the insert's id (Null
    ''' when the pick is cancelled or the profile has fewer than two points).
    ''' </summary>
    Public Function DrawProfile(ProLst As List(Of Point2d), GrdStp As Double) As ObjectId
        If ProLst Is Nothing OrElse ProLst.Count < 2 Then Return ObjectId.Null
        Dim ActDbs As Database = SupExtDatabase.ActDbs
        Dim GrfKey As String = GenDateTime.DateTimeKey(Nothing)
        If GrdStp <= 0 Then GrdStp = 10.0
        ' * The grid encloses every profile point, its corners rounded out by the step
        Dim GrdMin As New Point3d(GenDouble.RoundBy(ProLst.Min(Function(CurPnt) CurPnt.X), -GrdStp), GenDouble.RoundBy(ProLst.Min(Function(CurPnt) CurPnt.Y), -GrdStp), 0)
        Dim GrdMax As New Point3d(GenDouble.RoundBy(ProLst.Max(Function(CurPnt) CurPnt.X), GrdStp), GenDouble.RoundBy(ProLst.Max(Function(CurPnt) CurPnt.Y), GrdStp), 0)
        If GrdMax.Y <= GrdMin.Y Then GrdMax = New Point3d(GrdMax.X, GrdMin.Y + GrdStp, 0)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SupExtDatabase.LayerAdd(ActDbs, GrfKey & "-GRID", 8)
            SupExtDatabase.LayerAdd(ActDbs, GrfKey & "-TEXT", 7)
            ActTrn.Commit()
        End Using
        DrawInit(GrfKey, 1.0)
        DrawSetParms(GrfKey & "-GRID", GrfKey & "-TEXT", SupExtEditor.TextSize(SupExtEditor.ActEdt))
        DrawGrid(GrfKey, GrdMin, GrdMax, New Point3d(Math.Max(1, Math.Round((GrdMax.X - GrdMin.X) / GrdStp)), Math.Max(1, Math.Round((GrdMax.Y - GrdMin.Y) / GrdStp)), 0))
        DrawView(GrfKey, ProLst, ActDbs.Cecolor.ColorIndex, ObjectId.Null, "Continuous")
        Dim InsRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(New PromptPointOptions(vbCrLf & "DS> Pick Lower Left Point:"))
        If InsRes.Status <> PromptStatus.OK Then Return ObjectId.Null
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
            Dim GrfRef As BlockReference = SupExtBlockRec.AddInsert(ModSpc, SupExtDatabase.BlockRecByName(ActDbs, GrfKey, OpenMode.ForRead), InsRes.Value, 1.0, 0.0, Nothing)
            ActTrn.Commit()
            Return GrfRef.ObjectId
        End Using
    End Function

    ''' <summary>
    ''' Grade labels on profile lines: each segment of a chosen profile polyline (or of the profile
    ''' lines in a chosen profile graph) gets its grade in percent at its middle, along the segment.
    ''' </summary>
    Public Sub AddLabels()
        Dim ActEdt As Editor = SupExtEditor.ActEdt
        SupExtEditor.SetCommandHelp(ActEdt, "")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "LWPOLYLINE,INSERT")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim LabCnt As Integer = 0
        Dim TxtHgt As Double = SupExtEditor.TextSize(ActEdt)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            For Each SelOid As ObjectId In SelRes.Value.GetObjectIds
                ' * A graph's profile lines are read in its block and placed by the insert
                Dim SelEnt As Entity = ActTrn.GetObject(SelOid, OpenMode.ForRead)
                Dim PlnLst As New List(Of Tuple(Of Polyline, Matrix3d))
                If TypeOf SelEnt Is BlockReference Then
                    Dim GrfRef As BlockReference = SelEnt
                    Dim GrfBtr As BlockTableRecord = ActTrn.GetObject(GrfRef.BlockTableRecord, OpenMode.ForRead)
                    For Each EntOid As ObjectId In GrfBtr
                        Dim BlkPln As Polyline = TryCast(ActTrn.GetObject(EntOid, OpenMode.ForRead), Polyline)
                        If BlkPln IsNot Nothing Then PlnLst.Add(Tuple.Create(BlkPln, GrfRef.BlockTransform))
                    Next
                Else
                    PlnLst.Add(Tuple.Create(CType(SelEnt, Polyline), Matrix3d.Identity))
                End If
                For Each PlnTup As Tuple(Of Polyline, Matrix3d) In PlnLst
                    Dim ProPln As Polyline = PlnTup.Item1
                    For SegIdx As Integer = 0 To ProPln.NumberOfVertices - 2
                        Dim BegPnt As Point3d = ProPln.GetPoint3dAt(SegIdx), EndPnt As Point3d = ProPln.GetPoint3dAt(SegIdx + 1)
                        Dim RunLen As Double = EndPnt.X - BegPnt.X
                        ' * A vertical segment has no grade
                        If Math.Abs(RunLen) < 0.000001 Then Continue For
                        Dim SlpPct As Double = (EndPnt.Y - BegPnt.Y) / RunLen * 100.0
                        Dim MidPnt As New Point3d((BegPnt.X + EndPnt.X) / 2, (BegPnt.Y + EndPnt.Y) / 2, 0)
                        Dim TxtOid As ObjectId = SupExtBlockRec.AddMtext(ModSpc, MidPnt.TransformBy(PlnTup.Item2), Math.Atan((EndPnt.Y - BegPnt.Y) / RunLen), AttachmentPoint.BottomCenter, SlpPct.ToString("0.00") & "%")
                        CType(ActTrn.GetObject(TxtOid, OpenMode.ForWrite), MText).TextHeight = TxtHgt
                        LabCnt += 1
                    Next
                Next
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(ActEdt, "DS> Grade Labels Added: " & LabCnt, True)
    End Sub

    Private Sub SetLayer(EntOid As ObjectId, LayNam As String)
        CType(EntOid.GetObject(OpenMode.ForWrite), Entity).Layer = LayNam
    End Sub

    Private Sub AddLabel(GrfBtr As BlockTableRecord, TxtPnt As Point3d, TxtStr As String, TxtAtt As AttachmentPoint)
        Dim TxtOid As ObjectId = SupExtBlockRec.AddMtext(GrfBtr, TxtPnt, 0.0, TxtAtt, TxtStr)
        Dim TxtEnt As MText = TxtOid.GetObject(OpenMode.ForWrite)
        TxtEnt.TextHeight = TxtHgt
        TxtEnt.Layer = TxtLay
    End Sub

End Module
