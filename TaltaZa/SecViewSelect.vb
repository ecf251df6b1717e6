Imports Bricscad.ApplicationServices
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Palette of the SecVueSel command: the section views of an alignment by station; choosing one
''' zooms to it. The lists are read again each time the palette is shown.
''' </summary>
Public Class SecViewSelect

    Dim VueLst As New List(Of KeyValuePair(Of ObjectId, SecCmdUtils.SampleData))

    Private Sub SecViewSelect_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible OrElse Application.DocumentManager.Count <= 0 Then Exit Sub
        ' * The alignments that have sample lines, the one chosen kept
        Dim AliNam As String = AliLst.Text
        AliLst.Items.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(SecCmdUtils.SampleAlignments.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = Math.Max(0, AliLst.Items.IndexOf(AliNam))
    End Sub

    Private Sub AliLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles AliLst.SelectedIndexChanged
        ' * The views of the alignment, by station
        VueStaLst.Items.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            VueLst = SecCmdUtils.ViewFrames(AliLst.Text)
        End Using
        For Each VueKvp As KeyValuePair(Of ObjectId, SecCmdUtils.SampleData) In VueLst
            VueStaLst.Items.Add(AliCmdUtils.StaText(VueKvp.Value.StaVal))
        Next
    End Sub

    Private Sub VueStaLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles VueStaLst.SelectedIndexChanged
        If VueStaLst.SelectedIndex = -1 Then Exit Sub
        ' * The palette is modeless, so the document is locked for the transaction
        Using DocLck As DocumentLock = ActDoc.LockDocument
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim FrmOid As ObjectId = VueLst(VueStaLst.SelectedIndex).Key
                If FrmOid.IsErased Then Exit Sub
                Dim FrmExt As Extents3d = CType(FrmOid.GetObject(OpenMode.ForRead), Entity).GeometricExtents
                ZoomWindow(ActEdt, FrmExt.MinPoint, FrmExt.MaxPoint, 0.1)
            End Using
        End Using
        EchoString(ActEdt, "DS> Section View: " & AliLst.Text & " " & VueStaLst.Text, True)
    End Sub

End Class
