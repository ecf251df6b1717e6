<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ComSysSelect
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
        Me.PasVal = New System.Windows.Forms.TextBox()
        Me.SysLst = New System.Windows.Forms.ListBox()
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
        'PasVal
        '
        Me.PasVal.Location = New System.Drawing.Point(70, 12)
        Me.PasVal.Name = "PasVal"
        Me.PasVal.Size = New System.Drawing.Size(282, 20)
        Me.PasVal.TabIndex = 0
        '
        'SysLst
        '
        Me.SysLst.Location = New System.Drawing.Point(12, 40)
        Me.SysLst.Name = "SysLst"
        Me.SysLst.Size = New System.Drawing.Size(340, 186)
        Me.SysLst.TabIndex = 1
        '
        'BtnOky
        '
        Me.BtnOky.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOky.Location = New System.Drawing.Point(196, 236)
        Me.BtnOky.Name = "BtnOky"
        Me.BtnOky.Size = New System.Drawing.Size(75, 23)
        Me.BtnOky.TabIndex = 2
        Me.BtnOky.Text = "OK"
        '
        'BtnCan
        '
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCan.Location = New System.Drawing.Point(277, 236)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.TabIndex = 3
        Me.BtnCan.Text = "Cancel"
        '
        'ComSysSelect
        '
        Me.AcceptButton = Me.BtnOky
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(364, 271)
        Me.Controls.Add(Me.SysLab)
        Me.Controls.Add(Me.PasVal)
        Me.Controls.Add(Me.SysLst)
        Me.Controls.Add(Me.BtnOky)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ComSysSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Coordinate System"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SysLab As System.Windows.Forms.Label
    Friend WithEvents PasVal As System.Windows.Forms.TextBox
    Friend WithEvents SysLst As System.Windows.Forms.ListBox
    Friend WithEvents BtnOky As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
