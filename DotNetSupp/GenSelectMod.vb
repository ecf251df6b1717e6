Option Explicit On

''' <summary>
''' A small modal dialog for picking an item from a list.
''' </summary>
Public Module GenSelectMod

    ''' <summary>
    ''' Shows the items in a list and returns the one picked (double-click or OK), or "" when
    ''' the dialog is cancelled or the list is empty. With MulSel several items can be picked
    ''' and come back joined by commas, in list order.
    ''' </summary>
    Public Function SelectItem(DlgTit As String, ItmLst As List(Of String), MulSel As Boolean) As String
        Dim ItmDic As New Dictionary(Of String, String)
        If ItmLst IsNot Nothing Then
            For Each ItmStr As String In ItmLst
                If ItmStr IsNot Nothing AndAlso Not ItmDic.ContainsKey(ItmStr) Then ItmDic.Add(ItmStr, "")
            Next
        End If
        Return ShowPicker(DlgTit, ItmDic, MulSel, False)
    End Function

    ''' <summary>
    ''' Shows the keys with their values as a description column and returns the key picked (or
    ''' keys joined by commas with MulSel); "" when cancelled or empty.
    ''' </summary>
    Public Function SelectItem(DlgTit As String, ItmDic As Dictionary(Of String, String), MulSel As Boolean) As String
        Return ShowPicker(DlgTit, If(ItmDic, New Dictionary(Of String, String)), MulSel, True)
    End Function

    Private Function ShowPicker(DlgTit As String, ItmDic As Dictionary(Of String, String), MulSel As Boolean, UseDes As Boolean) As String
        If ItmDic.Count = 0 Then Return ""
        Using DlgFrm As New Form
            DlgFrm.Text = If(DlgTit, "Select")
            DlgFrm.FormBorderStyle = FormBorderStyle.SizableToolWindow
            DlgFrm.StartPosition = FormStartPosition.CenterScreen
            DlgFrm.ShowInTaskbar = False
            DlgFrm.MinimizeBox = False
            DlgFrm.MaximizeBox = False
            DlgFrm.ClientSize = New Size(If(UseDes, 420, 300), 360)

            Dim LstVue As New ListView With {
                .Name = "LstVue",
                .Dock = DockStyle.Fill,
                .View = View.Details,
                .FullRowSelect = True,
                .HideSelection = False,
                .MultiSelect = MulSel,
                .HeaderStyle = If(UseDes, ColumnHeaderStyle.Nonclickable, ColumnHeaderStyle.None)}
            LstVue.Columns.Add("Item", If(UseDes, 180, 270))
            If UseDes Then LstVue.Columns.Add("Description", 210)
            For Each KvpItm As KeyValuePair(Of String, String) In ItmDic
                Dim LvwItm As New ListViewItem(KvpItm.Key)
                If UseDes Then LvwItm.SubItems.Add(If(KvpItm.Value, ""))
                LstVue.Items.Add(LvwItm)
            Next
            LstVue.Items(0).Selected = True

            Dim BtnPan As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36, .Padding = New Padding(4)}
            Dim CanBtn As New Button With {.Name = "CanBtn", .Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim AcpBtn As New Button With {.Name = "AcpBtn", .Text = "OK", .DialogResult = DialogResult.OK}
            BtnPan.Controls.Add(CanBtn)
            BtnPan.Controls.Add(AcpBtn)
            DlgFrm.AcceptButton = AcpBtn
            DlgFrm.CancelButton = CanBtn
            AddHandler LstVue.ItemActivate, Sub() DlgFrm.DialogResult = DialogResult.OK

            DlgFrm.Controls.Add(LstVue)
            DlgFrm.Controls.Add(BtnPan)
            If DlgFrm.ShowDialog <> DialogResult.OK OrElse LstVue.SelectedItems.Count = 0 Then Return ""
            Dim SelLst As New List(Of String)
            For Each LvwItm As ListViewItem In LstVue.SelectedItems
                SelLst.Add(LvwItm.Text)
            Next
            Return String.Join(",", SelLst)
        End Using
    End Function

End Module
