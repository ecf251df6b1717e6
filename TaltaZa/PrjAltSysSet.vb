Imports DotNetSupp

''' <summary>
''' The alternate coordinate system and how its coordinates are shown: decimals and the label
''' templates for geographic and planar systems (&lt;X&gt;, &lt;Y&gt;, &lt;Z&gt;, \P a new line). Kept under
''' PrjAltCrd in the registry, where AppSupport reads them at start.
''' </summary>
Public Class PrjAltSysSet

    Private Sub PrjAltSysSet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AltSys.Text = AppAltSys
        AltDec.Value = Math.Max(0, Math.Min(8, AppAltDec))
        SphTpl.Text = AppAltSph
        PlnTpl.Text = AppAltPln
    End Sub

    Private Sub SysSel_Click(sender As Object, e As EventArgs) Handles SysSel.Click
        AltSys.Text = Project.SelectSystem(AltSys.Text)
    End Sub

    Private Sub BtnOky_Click(sender As Object, e As EventArgs) Handles BtnOky.Click
        Dim SysDet As New Project.PrjDatRec
        If GenStrings.IsValid(AltSys.Text.Trim) Then SysDet = Project.SystemDetails(AltSys.Text.Trim)
        If Not SysDet.ValRes Then
            EchoString(ActEdt, "DS> Unknown System: " & AltSys.Text, True)
            Exit Sub
        End If
        ' * Used at once and kept for the next start
        AppAltSys = SysDet.AutCod : AppAltDec = AltDec.Value : AppAltSph = SphTpl.Text : AppAltPln = PlnTpl.Text
        GenRegistry.RegPutValue(AppKey, "PrjAltCrd", "AltSys", AppAltSys)
        GenRegistry.RegPutValue(AppKey, "PrjAltCrd", "AltDec", AppAltDec)
        GenRegistry.RegPutValue(AppKey, "PrjAltCrd", "SphTpl", AppAltSph)
        GenRegistry.RegPutValue(AppKey, "PrjAltCrd", "PlnTpl", AppAltPln)
        EchoString(ActEdt, "DS> Alternate System: " & Project.DisplayDescription(SysDet), True)
        DialogResult = DialogResult.OK
    End Sub

End Class
