Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' Blocks with attributes converted to survey points: the number, description and elevation
''' are read from the attribute tags chosen (the elevation from the insertion Z when no tag is
''' chosen), and each block is replaced by a point symbol at its insertion point. A block whose
''' number is missing or taken gets the next free number from the first point number on.
''' </summary>
Partial Public Class PntConvBlock

#Region " Class Members "

    ''' <summary>The blocks selected</summary>
    Dim OidLst As New List(Of ObjectId)
    ''' <summary>Entry of the tag lists for no tag</summary>
    Const NonTag As String = "(None)"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim NumLst As New HashSet(Of String)(Points.GetAll.Select(Function(CurPnt) CurPnt.Point), StringComparer.OrdinalIgnoreCase)
            Dim PtsNum As Integer = GenStrings.ToInteger(BegNum.Text)
            Dim SrvLst As New List(Of SurveyPoint)
            For Each BlkOid As ObjectId In OidLst
                Dim BlkRef As BlockReference = BlkOid.GetObject(OpenMode.ForRead)
                Dim AtrDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(BlkRef)
                Dim SrvPnt As New SurveyPoint
                SrvPnt.Location = BlkRef.Position
                If AtrDic.ContainsKey(NumTag.Text) Then SrvPnt.Point = AtrDic(NumTag.Text).Trim
                ' * A missing or taken number gives way to the next free one
                If GenStrings.IsInvalid(SrvPnt.Point) OrElse NumLst.Contains(SrvPnt.Point) Then
                    Do While NumLst.Contains(PtsNum.ToString) : PtsNum += 1 : Loop
                    SrvPnt.Point = PtsNum.ToString
                End If
                NumLst.Add(SrvPnt.Point)
                If AtrDic.ContainsKey(DesTag.Text) Then SrvPnt.RawDescription = AtrDic(DesTag.Text)
                SrvPnt.FullDescription = SrvPnt.RawDescription
                If AtrDic.ContainsKey(ElvTag.Text) AndAlso IsNumeric(AtrDic(ElvTag.Text)) Then SrvPnt.Elevation = CDbl(AtrDic(ElvTag.Text))
                SrvLst.Add(SrvPnt)
                Points.Delete(BlkOid)
            Next
            PntCnt = Points.Add(SrvLst, False, PntGrp.Text).Count
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & PntCnt & ") Blocks Converted to Points.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub BlkSel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BlkSel.Click
        FormHide(ActEdt, Me, False)
        ActEdt.WriteMessage(vbLf & "DS> Select Blocks ...")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "INSERT")}))
        If SelRes.Status = PromptStatus.OK Then
            ' * Point symbols are survey points already and are left out
            Dim TagLst As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
            OidLst = New List(Of ObjectId)
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                For Each BlkOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim BlkRef As BlockReference = BlkOid.GetObject(OpenMode.ForRead)
                    If Points.Block2Survey(BlkRef) IsNot Nothing Then Continue For
                    OidLst.Add(BlkOid)
                    TagLst.UnionWith(SupExtBlockRef.GetAttributes(BlkRef).Keys)
                Next
                ActTrn.Commit()
            End Using
            BlkRes.Text = "(" & OidLst.Count & ") Blocks Selected"
            For Each TagCmb As ComboBox In {NumTag, DesTag, ElvTag}
                TagCmb.Items.Clear()
                TagCmb.Items.Add(NonTag)
                TagCmb.Items.AddRange(TagLst.ToArray)
                TagCmb.SelectedIndex = 0
            Next
            Accept.Enabled = OidLst.Count > 0
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            BegNum.Text = Points.GetNext.ToString
            PntGrp.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        ' * Nothing to convert until blocks are selected
        Accept.Enabled = False
    End Sub

#End Region ' AutoCAD Procedures

End Class
