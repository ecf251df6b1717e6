<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjDwgSysSet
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
        Me.SysNam = New System.Windows.Forms.TextBox()
        Me.SysSel = New System.Windows.Forms.Button()
        Me.SysDes = New System.Windows.Forms.Label()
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
        'SysNam
        '
        Me.SysNam.Location = New System.Drawing.Point(90, 12)
        Me.SysNam.Name = "SysNam"
        Me.SysNam.Size = New System.Drawing.Size(220, 20)
        Me.SysNam.Text = ""
        '
        'SysSel
        '
        Me.SysSel.Location = New System.Drawing.Point(316, 11)
        Me.SysSel.Name = "SysSel"
        Me.SysSel.Size = New System.Drawing.Size(30, 22)
        Me.SysSel.Text = "..."
        '
        'SysDes
        '
        Me.SysDes.Location = New System.Drawing.Point(12, 42)
        Me.SysDes.Name = "SysDes"
        Me.SysDes.Size = New System.Drawing.Size(334, 30)
        Me.SysDes.Text = ""
        '
        'BtnOky
        '
        Me.BtnOky.Location = New System.Drawing.Point(190, 78)
        Me.BtnOky.Name = "BtnOky"
        Me.BtnOky.Size = New System.Drawing.Size(75, 23)
        Me.BtnOky.Text = "Assign"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(271, 78)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Cancel"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjDwgSysSet
        '
        Me.AcceptButton = Me.BtnOky
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(360, 110)
        Me.Controls.Add(Me.SysLab)
        Me.Controls.Add(Me.SysNam)
        Me.Controls.Add(Me.SysSel)
        Me.Controls.Add(Me.SysDes)
        Me.Controls.Add(Me.BtnOky)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjDwgSysSet"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drawing Coordinate System"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SysLab As System.Windows.Forms.Label
    Friend WithEvents SysNam As System.Windows.Forms.TextBox
    Friend WithEvents SysSel As System.Windows.Forms.Button
    Friend WithEvents SysDes As System.Windows.Forms.Label
    Friend WithEvents BtnOky As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
