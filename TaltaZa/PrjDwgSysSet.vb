Imports DotNetSupp

''' <summary>
''' Assigns the drawing's coordinate system (CGEOCS): the system ID typed or picked from the
''' catalogue, checked before it is set.
''' </summary>
Public Class PrjDwgSysSet

    Private Sub PrjDwgSysSet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SysNam.Text = DwgCodeGet()
        ShowDetails()
    End Sub

    Private Sub SysNam_TextChanged(sender As Object, e As EventArgs) Handles SysNam.TextChanged
        ShowDetails()
    End Sub

    Private Sub SysSel_Click(sender As Object, e As EventArgs) Handles SysSel.Click
        SysNam.Text = Project.SelectSystem(SysNam.Text)
    End Sub

    ''' <summary>The description of the system typed, or a notice when it is unknown</summary>
    Private Function ShowDetails() As Project.PrjDatRec
        Dim SysDet As New Project.PrjDatRec
        If GenStrings.IsValid(SysNam.Text.Trim) Then SysDet = Project.SystemDetails(SysNam.Text.Trim)
        SysDes.Text = If(SysDet.ValRes, Project.DisplayDescription(SysDet), "Unknown System")
        Return SysDet
    End Function

    Private Sub BtnOky_Click(sender As Object, e As EventArgs) Handles BtnOky.Click
        Dim SysDet As Project.PrjDatRec = ShowDetails()
        If Not SysDet.ValRes Then
            EchoString(ActEdt, "DS> Unknown System: " & SysNam.Text, True)
            Exit Sub
        End If
        Project.DwgCodeSet(SysDet.AutCod)
        EchoString(ActEdt, "DS> Drawing System: " & Project.DisplayDescription(SysDet), True)
        DialogResult = DialogResult.OK
    End Sub

End Class
