Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Manage point groups: make a group of picked survey points, rename or delete a group (its
''' points stay), and add picked points to or remove them from a group.
''' </summary>
Public Class PntGroupMgr

    ''' <summary>
    ''' Dark theme and the title prefix only change the look; the group list is filled last so the
    ''' form opens with every group listed and no group picked.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        FillGroups("")
        ' KeyPreview lets the form's KeyDown see Escape before the focused control does, so Escape
        ' closes the dialog from any control.
        Me.KeyPreview = True
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    ''' <summary>List the point groups, selecting one by name</summary>
    Private Sub FillGroups(SelNam As String)
        ' Clearing the list drops the selection, so the member text is blanked here and refilled
        ' only when a group is selected again below.
        GrpLst.Items.Clear()
        MemTxt.Text = ""
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            GrpLst.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        ' Setting SelectedItem raises SelectedIndexChanged, which fills the name box and the
        ' member text; the add and remove handlers rely on this before they echo MemTxt.
        If GrpLst.Items.Contains(SelNam) Then GrpLst.SelectedItem = SelNam
    End Sub

    Private Sub GrpLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GrpLst.SelectedIndexChanged
        ' The list raises this event with no selection too, for instance while it is cleared, and
        ' there is nothing to show then.
        If GrpLst.SelectedIndex < 0 Then Exit Sub
        GrpNam.Text = GrpLst.Text
        ' * The members as point number ranges
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            MemTxt.Text = Points.RangeString(Points.GetGroup(GrpLst.Text).Select(Function(SurPnt) SurPnt.Point).ToList)
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>Ask for survey points in the drawing, the dialog stepped aside</summary>
    Private Function PickPoints(PmtStr As String) As List(Of ObjectId)
        ' The dialog is hidden so points can be picked in the drawing and is shown again once the
        ' selection returns; only object ids are kept because the group calls work on ids.
        FormHide(ActEdt, Me, False)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PickPoints = Points.SelectPoints(PmtStr).Select(Function(SurPnt) SurPnt.ObjectId).ToList
            ActTrn.Commit()
        End Using
        FormShow(ActEdt, Me, False)
    End Function

    Private Sub GrpNew_Click(sender As Object, e As EventArgs) Handles GrpNew.Click
        Dim NewNam As String = GrpNam.Text.Trim
        If Not GenStrings.IsValid(NewNam) Then
            EchoString(ActEdt, "DS> Group Name Required !", True)
            Exit Sub
        End If
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Only a lookup: leaving the Using without Commit ends the transaction with nothing
            ' changed.
            If SupExtGroup.GroupByName(NewNam) IsNot Nothing Then
                EchoString(ActEdt, "DS> Group [" & NewNam & "] Exists !", True)
                Exit Sub
            End If
        End Using
        ' Points are picked only after the name passes both checks, so no selection is asked for a
        ' name that would be refused.
        Dim OidLst As List(Of ObjectId) = PickPoints("DS> Select Points for Group " & NewNam & " ...")
        ' An empty pick makes no group, so this handler never creates a group without points.
        If OidLst.Count = 0 Then Exit Sub
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SupExtGroup.AddObjectIds(SupExtGroup.GroupAdd(NewNam, "Point Group"), OidLst)
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Group [" & NewNam & "] Made with (" & OidLst.Count.ToString & ") Points", True)
        FillGroups(NewNam)
    End Sub

    Private Sub GrpRen_Click(sender As Object, e As EventArgs) Handles GrpRen.Click
        If GrpLst.SelectedIndex < 0 Then Exit Sub
        Dim OldNam As String = GrpLst.Text, NewNam As String = GrpNam.Text.Trim
        ' The comparison ignores case, so a rename that only changes letter case is refused as
        ' giving no new name.
        If Not GenStrings.IsValid(NewNam) OrElse String.Equals(OldNam, NewNam, StringComparison.OrdinalIgnoreCase) Then
            EchoString(ActEdt, "DS> New Group Name Required !", True)
            Exit Sub
        End If
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The group dictionary is opened for write because SetName changes it; only the key of
            ' the group's entry changes.
            Dim GrpDic As DBDictionary = ActDbs.GroupDictionaryId.GetObject(OpenMode.ForWrite)
            ' A taken name leaves the handler inside the Using, so the transaction is disposed
            ' without commit and nothing is renamed.
            If GrpDic.Contains(NewNam) Then
                EchoString(ActEdt, "DS> Group [" & NewNam & "] Exists !", True)
                Exit Sub
            End If
            GrpDic.SetName(OldNam, NewNam)
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Group [" & OldNam & "] Renamed to [" & NewNam & "]", True)
        FillGroups(NewNam)
    End Sub

    Private Sub GrpDel_Click(sender As Object, e As EventArgs) Handles GrpDel.Click
        If GrpLst.SelectedIndex < 0 Then Exit Sub
        Dim OldNam As String = GrpLst.Text
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CurGrp As Group = SupExtGroup.GroupByName(OldNam)
            ' The group is raised to write before Erase; erasing removes the group, not the point
            ' entities it listed.
            CurGrp.UpgradeOpen()
            CurGrp.Erase()
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Group [" & OldNam & "] Deleted", True)
        FillGroups("")
    End Sub

    Private Sub MemAdd_Click(sender As Object, e As EventArgs) Handles MemAdd.Click
        If GrpLst.SelectedIndex < 0 Then Exit Sub
        Dim CurNam As String = GrpLst.Text
        Dim OidLst As List(Of ObjectId) = PickPoints("DS> Select Points to Add to Group " & CurNam & " ...")
        If OidLst.Count = 0 Then Exit Sub
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SupExtGroup.AddObjectIds(SupExtGroup.GroupByName(CurNam), OidLst)
            ActTrn.Commit()
        End Using
        ' The list is refilled before the echo so MemTxt holds the group's ranges after the add.
        FillGroups(CurNam)
        EchoString(ActEdt, "DS> Group [" & CurNam & "] Points: " & MemTxt.Text, True)
    End Sub

    Private Sub MemRem_Click(sender As Object, e As EventArgs) Handles MemRem.Click
        If GrpLst.SelectedIndex < 0 Then Exit Sub
        Dim CurNam As String = GrpLst.Text
        Dim OidLst As List(Of ObjectId) = PickPoints("DS> Select Points to Remove from Group " & CurNam & " ...")
        If OidLst.Count = 0 Then Exit Sub
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CurGrp As Group = SupExtGroup.GroupByName(CurNam)
            CurGrp.UpgradeOpen()
            ' * Only members are taken out
            For Each PntOid As ObjectId In OidLst.Where(Function(CurOid) CurGrp.GetAllEntityIds.Contains(CurOid))
                CurGrp.Remove(PntOid)
            Next
            ActTrn.Commit()
        End Using
        ' As for adding, refilling before the echo makes the echoed ranges the ones left after
        ' removal.
        FillGroups(CurNam)
        EchoString(ActEdt, "DS> Group [" & CurNam & "] Points: " & MemTxt.Text, True)
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
