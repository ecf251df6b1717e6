Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Draw order by layer: the user orders the drawing's layers, and the model space entities are
''' put in the draw order layer by layer, the layer at the top of the list drawn on top.
''' </summary>
Partial Public Class DisOrdByLayer

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "DisOrdByLayer"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' * The layers in the order used last (a tab between names), the drawing's others after them
        Dim LayDic As Dictionary(Of String, ObjectId)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            LayDic = LayerDictionary(ActDbs)
            ActTrn.Commit()
        End Using
        Dim OldOrd As String() = CStr(RegGetValue("TaltaZa", ObjKey, "LayOrd", "")).Split(vbTab)
        For Each LayNam As String In OldOrd.Where(Function(N) LayDic.ContainsKey(N))
            LayLst.Items.Add(LayNam)
        Next
        For Each LayNam As String In LayDic.Keys
            If Not LayLst.Items.Contains(LayNam) Then LayLst.Items.Add(LayNam)
        Next
        If LayLst.Items.Count > 0 Then LayLst.SelectedIndex = 0
    End Sub

    Private Sub LayUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayUp.Click
        LayerMove(-1)
    End Sub

    Private Sub LayDwn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayDwn.Click
        LayerMove(1)
    End Sub

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim LayOrd As List(Of String) = LayLst.Items.Cast(Of Object).Select(Function(I) I.ToString).ToList
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LayOrd", String.Join(vbTab, LayOrd))

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForRead)
            ' * The model space entities of each layer
            Dim LayEnt As New Dictionary(Of String, List(Of ObjectId))(StringComparer.OrdinalIgnoreCase)
            For Each EntOid As ObjectId In CurBtr
                Dim CurEnt As Entity = ActTrn.GetObject(EntOid, OpenMode.ForRead)
                If Not LayEnt.ContainsKey(CurEnt.Layer) Then LayEnt.Add(CurEnt.Layer, New List(Of ObjectId))
                LayEnt(CurEnt.Layer).Add(EntOid)
            Next
            ' * From the bottom of the list up, each layer's entities go on top of those before
            For LayIdx As Integer = LayOrd.Count - 1 To 0 Step -1
                If LayEnt.ContainsKey(LayOrd(LayIdx)) Then SupExtBlockRec.MoveToTop(CurBtr, LayEnt(LayOrd(LayIdx)))
            Next
            ActTrn.Commit()
        End Using

        EchoString(ActEdt, "DS> Draw Order Set By (" & LayOrd.Count & ") Layers.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>Move the selected layer up (-1) or down (1) the list</summary>
    Private Sub LayerMove(MovDir As Integer)
        Dim CurIdx As Integer = LayLst.SelectedIndex
        If CurIdx < 0 OrElse CurIdx + MovDir < 0 OrElse CurIdx + MovDir >= LayLst.Items.Count Then Exit Sub
        Dim CurItm As Object = LayLst.Items(CurIdx)
        LayLst.Items.RemoveAt(CurIdx)
        LayLst.Items.Insert(CurIdx + MovDir, CurItm)
        LayLst.SelectedIndex = CurIdx + MovDir
    End Sub

#End Region ' AutoCAD Procedures

End Class
