Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' The drawing's parcels in a list: the chosen parcel renamed or deleted (its linework stays),
''' or all parcels renumbered in list order under a prefix.
''' </summary>
Public Class ParManager

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' The list is filled here on load and again after every rename, renumber or delete.
        ListFill()
        Me.KeyPreview = True

    End Sub

    ''' <summary>Fill the list with the drawing's parcels, sorted by name</summary>
    Private Sub ListFill()

        ' Clearing first stops a refill from listing any parcel twice.
        ParLst.Items.Clear()
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each ParNam As String In Parcels.List.OrderBy(Function(CurNam) CurNam) : ParLst.Items.Add(ParNam) : Next
            ActTrn.Commit()
        End Using

    End Sub

    Private Sub ParLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ParLst.SelectedIndexChanged

        ' The text box holds the new name for a rename and the prefix for a renumber.
        If ParLst.SelectedItem IsNot Nothing Then ParNam.Text = ParLst.SelectedItem.ToString

    End Sub

    Private Sub ParRen_Click(sender As Object, e As EventArgs) Handles ParRen.Click

        If ParLst.SelectedItem Is Nothing Then Exit Sub
        Dim OldNam As String = ParLst.SelectedItem.ToString, NewNam As String = ParNam.Text.Trim
        ' An unchanged name returns without opening a transaction.
        If OldNam = NewNam Then Exit Sub
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' * An empty or used name leaves the parcel as it is
            If Parcels.Rename(OldNam, NewNam) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcel " & OldNam & " Renamed " & NewNam, True)
            Else
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcel Name Not Valid Or In Use: " & NewNam, True)
            End If
            ActTrn.Commit()
        End Using
        ' The list is rebuilt so it shows the new name in sorted order.
        ListFill()

    End Sub

    Private Sub ParNum_Click(sender As Object, e As EventArgs) Handles ParNum.Click

        If ParLst.Items.Count = 0 Then Exit Sub
        Dim ParPfx As String = ParNam.Text.Trim
        ' Parcels are numbered in the list's order, which ListFill sorts by name; for example A, B
        ' and C with prefix Lot become Lot1, Lot2 and Lot3, and an empty prefix gives 1, 2 and 3.
        Dim OldLst As List(Of String) = ParLst.Items.Cast(Of String).ToList
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' * Through temporary names first, so a new number never meets an old name
            Dim TmpLst As New List(Of String)
            For Each OldNam As String In OldLst
                ' GUID names cannot clash with real names; without them, renumbering 1, 10 and 2
                ' with no prefix would try to rename 10 to 2 while 2 still exists.
                Dim TmpNam As String = Guid.NewGuid.ToString.ToUpper
                Parcels.Rename(OldNam, TmpNam) : TmpLst.Add(TmpNam)
            Next
            For ParIdx As Integer = 0 To TmpLst.Count - 1
                Parcels.Rename(TmpLst(ParIdx), ParPfx & (ParIdx + 1).ToString)
            Next
            ActTrn.Commit()
        End Using
        ' The count reported is the number of parcels that were listed.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcels Renumbered: " & OldLst.Count, True)
        ListFill()

    End Sub

    Private Sub ParDel_Click(sender As Object, e As EventArgs) Handles ParDel.Click

        If ParLst.SelectedItem Is Nothing Then Exit Sub
        Dim DelNam As String = ParLst.SelectedItem.ToString
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Parcels.Delete(DelNam)
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcel Deleted: " & DelNam, True)
        ' The list is refilled so the deleted parcel is no longer listed.
        ListFill()

    End Sub

    Private Sub ParCls_Click(sender As Object, e As EventArgs) Handles ParCls.Click

        Me.Close()

    End Sub

End Class
