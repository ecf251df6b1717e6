<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjObjectTran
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
        Me.SrcLab = New System.Windows.Forms.Label()
        Me.SrcSys = New System.Windows.Forms.TextBox()
        Me.SrcSel = New System.Windows.Forms.Button()
        Me.TarLab = New System.Windows.Forms.Label()
        Me.TarSys = New System.Windows.Forms.TextBox()
        Me.TarSel = New System.Windows.Forms.Button()
        Me.BtnTrn = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SrcLab
        '
        Me.SrcLab.AutoSize = True
        Me.SrcLab.Location = New System.Drawing.Point(12, 15)
        Me.SrcLab.Name = "SrcLab"
        Me.SrcLab.Text = "From:"
        '
        'SrcSys
        '
        Me.SrcSys.Location = New System.Drawing.Point(90, 12)
        Me.SrcSys.Name = "SrcSys"
        Me.SrcSys.Size = New System.Drawing.Size(220, 20)
        Me.SrcSys.Text = ""
        '
        'SrcSel
        '
        Me.SrcSel.Location = New System.Drawing.Point(316, 11)
        Me.SrcSel.Name = "SrcSel"
        Me.SrcSel.Size = New System.Drawing.Size(30, 22)
        Me.SrcSel.Text = "..."
        '
        'TarLab
        '
        Me.TarLab.AutoSize = True
        Me.TarLab.Location = New System.Drawing.Point(12, 43)
        Me.TarLab.Name = "TarLab"
        Me.TarLab.Text = "To:"
        '
        'TarSys
        '
        Me.TarSys.Location = New System.Drawing.Point(90, 40)
        Me.TarSys.Name = "TarSys"
        Me.TarSys.Size = New System.Drawing.Size(220, 20)
        Me.TarSys.Text = ""
        '
        'TarSel
        '
        Me.TarSel.Location = New System.Drawing.Point(316, 39)
        Me.TarSel.Name = "TarSel"
        Me.TarSel.Size = New System.Drawing.Size(30, 22)
        Me.TarSel.Text = "..."
        '
        'BtnTrn
        '
        Me.BtnTrn.Location = New System.Drawing.Point(190, 70)
        Me.BtnTrn.Name = "BtnTrn"
        Me.BtnTrn.Size = New System.Drawing.Size(75, 23)
        Me.BtnTrn.Text = "Select"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(271, 70)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Cancel"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjObjectTran
        '
        Me.AcceptButton = Me.BtnTrn
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(360, 100)
        Me.Controls.Add(Me.SrcLab)
        Me.Controls.Add(Me.SrcSys)
        Me.Controls.Add(Me.SrcSel)
        Me.Controls.Add(Me.TarLab)
        Me.Controls.Add(Me.TarSys)
        Me.Controls.Add(Me.TarSel)
        Me.Controls.Add(Me.BtnTrn)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjObjectTran"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Transform Objects"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SrcLab As System.Windows.Forms.Label
    Friend WithEvents SrcSys As System.Windows.Forms.TextBox
    Friend WithEvents SrcSel As System.Windows.Forms.Button
    Friend WithEvents TarLab As System.Windows.Forms.Label
    Friend WithEvents TarSys As System.Windows.Forms.TextBox
    Friend WithEvents TarSel As System.Windows.Forms.Button
    Friend WithEvents BtnTrn As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
