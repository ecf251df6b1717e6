Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Legends drawn into model space: one row per linetype (a sample line and its name and
''' description) or per block (a reference fitted to the row and its name and comments).
''' </summary>
Public Module GenLegends

    ''' <summary>Used as the registry key for the remembered choice of all or used records.</summary>
    Private ReadOnly ObjKey As String = "GenLegends"

    ''' <summary>
    ''' Ask for all or used linetypes and an insertion point, then draw a row per linetype, top
    ''' down from the point: a sample line in that linetype and its name and description.
    ''' </summary>
    Public Sub LtypeLegend()
        SetCommandHelp(ActEdt, "")

        Dim LtpDic As Dictionary(Of String, String) = LegendRecords(ActDbs.LinetypeTableId, "Linetypes", "LtpSel")
        If LtpDic Is Nothing Then Exit Sub
        Dim InsPnt As Point3d
        If Not LegendPoint(InsPnt) Then Exit Sub

        Dim TxtHgt As Double = TextSize(ActEdt)
        Dim LinLen As Double = TxtHgt * 20
        Dim RowSpc As Double = TxtHgt * 2.5
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            Dim RowIdx As Integer = 0
            For Each LtpNam As String In LtpDic.Keys
                Dim RowPnt As Point3d = InsPnt + New Vector3d(0, -RowIdx * RowSpc, 0)
                ' * The sample line, then its label after it
                Dim LinOid As ObjectId = SupExtBlockRec.AddLine(CurBtr, RowPnt, RowPnt + New Vector3d(LinLen, 0, 0))
                Dim NewLin As Entity = ActTrn.GetObject(LinOid, OpenMode.ForWrite)
                NewLin.Linetype = LtpNam
                LegendText(ActTrn, CurBtr, RowPnt + New Vector3d(LinLen + TxtHgt, 0, 0), TxtHgt, LtpNam, LtpDic(LtpNam))
                RowIdx += 1
            Next
            ActTrn.Commit()
        End Using

        EchoString(ActEdt, "DS> Linetype Legend: (" & LtpDic.Count & ") Linetypes.", True)
    End Sub

    ''' <summary>
    ''' Ask for all or used blocks (symbols) and an insertion point, then draw a row per block, top
    ''' down from the point: a reference of the block fitted into a square of twice the text
    ''' height and its name and comments.
    ''' </summary>
    Public Sub SymbolLegend()
        SetCommandHelp(ActEdt, "")

        Dim BlkDic As Dictionary(Of String, String) = LegendRecords(ActDbs.BlockTableId, "Symbols", "SymSel")
        If BlkDic Is Nothing Then Exit Sub
        Dim InsPnt As Point3d
        If Not LegendPoint(InsPnt) Then Exit Sub

        Dim TxtHgt As Double = TextSize(ActEdt)
        Dim CelSiz As Double = TxtHgt * 2
        Dim RowSpc As Double = CelSiz * 1.5
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            Dim RowIdx As Integer = 0
            For Each BlkNam As String In BlkDic.Keys
                Dim RowPnt As Point3d = InsPnt + New Vector3d(0, -RowIdx * RowSpc, 0)
                Dim BlkRec As BlockTableRecord = BlockRecByName(ActDbs, BlkNam, OpenMode.ForRead)
                ' * Scale the block's extents to the square and centre them in it
                Dim BlkExt As Extents3d
                Dim InsScl As Double = 1
                Dim CtrVec As New Vector3d
                If BlockExtents(BlkRec, BlkExt) Then
                    Dim ExtSiz As Double = Math.Max(BlkExt.MaxPoint.X - BlkExt.MinPoint.X, BlkExt.MaxPoint.Y - BlkExt.MinPoint.Y)
                    If ExtSiz > 0 Then InsScl = CelSiz / ExtSiz
                    CtrVec = (New Point3d((BlkExt.MinPoint.X + BlkExt.MaxPoint.X) / 2, (BlkExt.MinPoint.Y + BlkExt.MaxPoint.Y) / 2, 0) - BlkRec.Origin) * InsScl
                End If
                Dim SymPnt As Point3d = RowPnt + New Vector3d(CelSiz / 2, 0, 0) - CtrVec
                SupExtBlockRec.AddInsert(CurBtr, BlkRec, SymPnt, InsScl, 0, Nothing)
                LegendText(ActTrn, CurBtr, RowPnt + New Vector3d(CelSiz + TxtHgt, 0, 0), TxtHgt, BlkNam, BlkDic(BlkNam))
                RowIdx += 1
            Next
            ActTrn.Commit()
        End Using

        EchoString(ActEdt, "DS> Symbol Legend: (" & BlkDic.Count & ") Symbols.", True)
    End Sub

    ''' <summary>
    ''' Ask whether the legend shows all records of a table (linetypes or blocks) or only those
    ''' the drawing uses, and return their names with their descriptions sorted by name:
    ''' ByLayer/ByBlock, layouts and anonymous blocks left out. Nothing when cancelled or empty.
    ''' </summary>
    Private Function LegendRecords(TblOid As ObjectId, RecTyp As String, KeyStr As String) As Dictionary(Of String, String)
        LegendRecords = Nothing
        Dim SelKwo As New PromptKeywordOptions(vbCrLf & "DS> " & RecTyp & " to show")
        SelKwo.Keywords.Add("All") : SelKwo.Keywords.Add("Used")
        SelKwo.Keywords.Default = RegGetValue("TaltaZa", ObjKey, KeyStr, "All")
        Dim SelRes As PromptResult = ActEdt.GetKeywords(SelKwo)
        If SelRes.Status <> PromptStatus.OK AndAlso SelRes.Status <> PromptStatus.Keyword Then Exit Function
        RegPutValue("TaltaZa", ObjKey, KeyStr, SelRes.StringResult)

        Dim RecDic As Dictionary(Of String, String)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            If TblOid = ActDbs.LinetypeTableId Then
                RecDic = LtypeCommentDict(ActDbs, False)
            Else
                RecDic = BlockCommentDict(ActDbs, False, False)
            End If
            If SelRes.StringResult = "Used" Then
                ' * Purge leaves the ids the drawing uses out: those are the used ones
                Dim CurTbl As SymbolTable = ActTrn.GetObject(TblOid, OpenMode.ForRead)
                Dim IdsCol As New ObjectIdCollection(RecDic.Keys.Select(Function(RecNam) CurTbl(RecNam)).ToArray)
                ActDbs.Purge(IdsCol)
                For Each RecOid As ObjectId In IdsCol
                    RecDic.Remove(CType(ActTrn.GetObject(RecOid, OpenMode.ForRead), SymbolTableRecord).Name)
                Next
            End If
            ActTrn.Commit()
        End Using

        If RecDic.Count = 0 Then
            EchoString(ActEdt, "DS> No " & RecTyp & " To Show !!!", True)
            Exit Function
        End If
        Return RecDic.OrderBy(Function(K) K.Key, StringComparer.OrdinalIgnoreCase).ToDictionary(Function(K) K.Key, Function(K) K.Value, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>Ask for the legend's insertion point (its first row); False when cancelled</summary>
    Private Function LegendPoint(ByRef InsPnt As Point3d) As Boolean
        Dim PntRes As PromptPointResult = ActEdt.GetPoint(vbCrLf & "DS> Legend Insertion Point:")
        If PntRes.Status <> PromptStatus.OK Then Return False
        InsPnt = PntRes.Value
        Return True
    End Function

    ''' <summary>Add a row's label, middle-left at a point: the name, and the description after a dash when there is one</summary>
    Private Sub LegendText(ActTrn As Transaction, CurBtr As BlockTableRecord, TxtPnt As Point3d, TxtHgt As Double, RecNam As String, RecDsc As String)
        Dim NewMtx As New MText
        NewMtx.SetDatabaseDefaults()
        NewMtx.Location = TxtPnt
        NewMtx.TextHeight = TxtHgt
        NewMtx.Attachment = AttachmentPoint.MiddleLeft
        NewMtx.Contents = If(GenStrings.IsValid(RecDsc), RecNam & " - " & RecDsc, RecNam)
        CurBtr.AppendEntity(NewMtx)
        ActTrn.AddNewlyCreatedDBObject(NewMtx, True)
    End Sub

    ''' <summary>The extents of a block definition's entities in its own coordinates; False when it has no geometry</summary>
    Private Function BlockExtents(BlkRec As BlockTableRecord, ByRef BlkExt As Extents3d) As Boolean
        BlockExtents = False
        For Each EntOid As ObjectId In BlkRec
            Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
            Try
                If BlockExtents Then
                    BlkExt.AddExtents(CurEnt.GeometricExtents)
                Else
                    BlkExt = CurEnt.GeometricExtents
                    BlockExtents = True
                End If
            Catch ex As Teigha.Runtime.Exception
                ' * An entity without geometry (empty text) adds nothing
            End Try
        Next
    End Function

End Module
