Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Labels edges along an alignment: at its start, every interval and its end, where the line
''' square to the alignment (a half width to each side) crosses a chosen edge curve, its offset
''' from the alignment (positive to the right) is written, reading along the alignment.
''' </summary>
Partial Public Class AliLabEdges

#Region " Class Members "

    Dim EdgLst As New List(Of ObjectId)
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "AliLabEdg"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim IntDst As Double = ToDouble(IntVal.Text)
        Dim WidDst As Double = Math.Abs(ToDouble(WidVal.Text))
        If AliLst.SelectedIndex = -1 OrElse EdgLst.Count = 0 OrElse IntDst <= 0 OrElse WidDst = 0 Then
            EchoString(ActEdt, "DS> Choose an alignment and edges and give an interval and a half width", True)
            Exit Sub
        End If
        Dim LabCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim AliCrv As Curve = AliInf.HorOid.GetObject(OpenMode.ForRead)
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            For Each StaVal As Double In AliCmdUtils.Stations(AliInf, IntDst)
                Dim CrvPnt As Point3d
                Alignments.PointAt(AliInf, StaVal, 0, CrvPnt)
                Dim CrvDir As Vector3d = AliCrv.GetFirstDerivative(CrvPnt).GetNormal
                For Each CutKvp As KeyValuePair(Of ObjectId, Point3d) In AliCmdUtils.CrossCuts(AliInf, StaVal, WidDst, EdgLst)
                    ' * The cut lies square to the alignment: its offset is its distance along the right side
                    Dim OfsDst As Double = CrvPnt.GetVectorTo(CutKvp.Value).DotProduct(New Vector3d(CrvDir.Y, -CrvDir.X, 0))
                    Dim TxtOid As ObjectId = AddMtext(CurBtr, CutKvp.Value, Math.Atan2(CrvDir.Y, CrvDir.X), AttachmentPoint.BottomCenter, AliCmdUtils.OfsText(OfsDst))
                    CType(TxtOid.GetObject(OpenMode.ForWrite), MText).TextHeight = TextSize(ActEdt)
                    LabCnt += 1
                Next
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Edge Labels: " & LabCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub EdgSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EdgSel.Click
        FormHide(ActEdt, Me, False)
        Dim SelFlt As New Bricscad.EditorInput.SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, "LINE,ARC,LWPOLYLINE,POLYLINE")})
        ActEdt.WriteMessage(vbLf & "DS> Select Edges ...")
        Dim SelRes As Bricscad.EditorInput.PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        If SelRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            EdgLst = SelRes.Value.GetObjectIds.ToList
            EdgStr.Text = EdgLst.Count & " Edges"
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "WidVal", WidVal.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        IntVal.Text = RegGetValue("TaltaZa", ObjKey, "IntVal", "50.0")
        WidVal.Text = RegGetValue("TaltaZa", ObjKey, "WidVal", "50.0")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
