Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Graphs drawn into a block definition: DrawInit starts the block, DrawSetParms sets the grid
''' and text layers and the text height, DrawGrid draws the grid with its values along the lower
''' and left edges, DrawView draws a line of points. The grid's lower left corner is the block's
''' base point, so an insert placed at a picked point puts that corner there. Values along Y are
''' multiplied by the vertical scale given to DrawInit.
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
