<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjAltSysSet
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SysLab = New System.Windows.Forms.Label()
        Me.AltSys = New System.Windows.Forms.TextBox()
        Me.SysSel = New System.Windows.Forms.Button()
        Me.DecLab = New System.Windows.Forms.Label()
        Me.AltDec = New System.Windows.Forms.NumericUpDown()
        Me.SphLab = New System.Windows.Forms.Label()
        Me.SphTpl = New System.Windows.Forms.TextBox()
        Me.PlnLab = New System.Windows.Forms.Label()
        Me.PlnTpl = New System.Windows.Forms.TextBox()
        Me.BtnOky = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SysLab
        '
        Me.SysLab.AutoSize = True
        Me.SysLab.Location = New System.Drawing.Point(12, 15)
        Me.SysLab.Name = "SysLab"
        Me.SysLab.Text = "System:"
        '
        'AltSys
        '
        Me.AltSys.Location = New System.Drawing.Point(90, 12)
        Me.AltSys.Name = "AltSys"
        Me.AltSys.Size = New System.Drawing.Size(220, 20)
        Me.AltSys.Text = ""
        '
        'SysSel
        '
        Me.SysSel.Location = New System.Drawing.Point(316, 11)
        Me.SysSel.Name = "SysSel"
        Me.SysSel.Size = New System.Drawing.Size(30, 22)
        Me.SysSel.Text = "..."
        '
        'DecLab
        '
        Me.DecLab.AutoSize = True
        Me.DecLab.Location = New System.Drawing.Point(12, 43)
        Me.DecLab.Name = "DecLab"
        Me.DecLab.Text = "Decimals:"
        '
        'AltDec
        '
        Me.AltDec.Location = New System.Drawing.Point(90, 40)
        Me.AltDec.Name = "AltDec"
        Me.AltDec.Size = New System.Drawing.Size(60, 20)
        Me.AltDec.Maximum = 8
        '
        'SphLab
        '
        Me.SphLab.AutoSize = True
        Me.SphLab.Location = New System.Drawing.Point(12, 71)
        Me.SphLab.Name = "SphLab"
        Me.SphLab.Text = "Geographic:"
        '
        'SphTpl
        '
        Me.SphTpl.Location = New System.Drawing.Point(90, 68)
        Me.SphTpl.Name = "SphTpl"
        Me.SphTpl.Size = New System.Drawing.Size(256, 20)
        Me.SphTpl.Text = ""
        '
        'PlnLab
        '
        Me.PlnLab.AutoSize = True
        Me.PlnLab.Location = New System.Drawing.Point(12, 99)
        Me.PlnLab.Name = "PlnLab"
        Me.PlnLab.Text = "Planar:"
        '
        'PlnTpl
        '
        Me.PlnTpl.Location = New System.Drawing.Point(90, 96)
        Me.PlnTpl.Name = "PlnTpl"
        Me.PlnTpl.Size = New System.Drawing.Size(256, 20)
        Me.PlnTpl.Text = ""
        '
        'BtnOky
        '
        Me.BtnOky.Location = New System.Drawing.Point(190, 128)
        Me.BtnOky.Name = "BtnOky"
        Me.BtnOky.Size = New System.Drawing.Size(75, 23)
        Me.BtnOky.Text = "OK"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(271, 128)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Cancel"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjAltSysSet
        '
        Me.AcceptButton = Me.BtnOky
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(360, 160)
        Me.Controls.Add(Me.SysLab)
        Me.Controls.Add(Me.AltSys)
        Me.Controls.Add(Me.SysSel)
        Me.Controls.Add(Me.DecLab)
        Me.Controls.Add(Me.AltDec)
        Me.Controls.Add(Me.SphLab)
        Me.Controls.Add(Me.SphTpl)
        Me.Controls.Add(Me.PlnLab)
        Me.Controls.Add(Me.PlnTpl)
        Me.Controls.Add(Me.BtnOky)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjAltSysSet"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Alternate Coordinate System"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SysLab As System.Windows.Forms.Label
    Friend WithEvents AltSys As System.Windows.Forms.TextBox
    Friend WithEvents SysSel As System.Windows.Forms.Button
    Friend WithEvents DecLab As System.Windows.Forms.Label
    Friend WithEvents AltDec As System.Windows.Forms.NumericUpDown
    Friend WithEvents SphLab As System.Windows.Forms.Label
    Friend WithEvents SphTpl As System.Windows.Forms.TextBox
    Friend WithEvents PlnLab As System.Windows.Forms.Label
    Friend WithEvents PlnTpl As System.Windows.Forms.TextBox
    Friend WithEvents BtnOky As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
