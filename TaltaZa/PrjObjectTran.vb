Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' Moves selected objects from one coordinate system into another (ProjectX: vertices, positions
''' and centres). The source defaults to the drawing's system.
''' </summary>
Public Class PrjObjectTran

    ''' <summary>
    ''' The command name is the registry key under which both system codes are saved and read back.
    ''' </summary>
    Private Const CmdNam As String = "PrjObjTrn"

    Private Sub PrjObjectTran_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When the drawing already has a system assigned, its code replaces the last saved source;
        ' otherwise the saved value is shown, or an empty string on first use.
        SrcSys.Text = If(SystemAssigned(), DwgCodeGet(), GenRegistry.RegGetValue("TaltaZa", CmdNam, "SrcSys", ""))
        TarSys.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "TarSys", "")
    End Sub

    Private Sub SrcSel_Click(sender As Object, e As EventArgs) Handles SrcSel.Click
        SrcSys.Text = Project.SelectSystem(SrcSys.Text)
    End Sub

    Private Sub TarSel_Click(sender As Object, e As EventArgs) Handles TarSel.Click
        TarSys.Text = Project.SelectSystem(TarSys.Text)
    End Sub

    Private Sub BtnTrn_Click(sender As Object, e As EventArgs) Handles BtnTrn.Click
        ' Both codes are checked before anything is saved or selected, so one unknown code ends
        ' the click with the registry unchanged; blank text is rejected before SystemDetails is
        ' asked.
        For Each SysTxt As TextBox In {SrcSys, TarSys}
            If GenStrings.IsInvalid(SysTxt.Text.Trim) OrElse Not Project.SystemDetails(SysTxt.Text.Trim).ValRes Then
                EchoString(ActEdt, "DS> Unknown System: " & SysTxt.Text, True)
                Exit Sub
            End If
        Next
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "SrcSys", SrcSys.Text.Trim)
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "TarSys", TarSys.Text.Trim)
        ' The form is hidden so the user can pick objects in the drawing.
        FormHide(ActEdt, Me, False)
        ActEdt.WriteMessage(vbLf & "DS> Select Objects to Transform ...")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection()
        If SelRes.Status = PromptStatus.OK Then
            ' The Using block disposes the transformer as soon as the selected objects have been
            ' passed through it.
            Using PrjTrn As New ProjectX(SrcSys.Text.Trim, TarSys.Text.Trim)
                PrjTrn.TransformObjects(New List(Of ObjectId)(SelRes.Value.GetObjectIds))
            End Using
            ' The count shown is the number of selected objects.
            EchoString(ActEdt, "DS> (" & SelRes.Value.Count & ") Objects Transformed, " & SrcSys.Text.Trim & " To " & TarSys.Text.Trim, True)
        End If
        ' DialogResult becomes OK even when the selection was cancelled.
        DialogResult = DialogResult.OK
    End Sub

End Class
