<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurReview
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
        Me.FilLab = New System.Windows.Forms.Label()
        Me.SrcFil = New System.Windows.Forms.TextBox()
        Me.SrcBrw = New System.Windows.Forms.Button()
        Me.SrcRev = New System.Windows.Forms.Button()
        Me.InfTxt = New System.Windows.Forms.TextBox()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FilLab
        '
        Me.FilLab.AutoSize = True
        Me.FilLab.Location = New System.Drawing.Point(12, 15)
        Me.FilLab.Name = "FilLab"
        Me.FilLab.Text = "Surface File:"
        '
        'SrcFil
        '
        Me.SrcFil.Location = New System.Drawing.Point(120, 12)
        Me.SrcFil.Name = "SrcFil"
        Me.SrcFil.Size = New System.Drawing.Size(200, 20)
        Me.SrcFil.TabIndex = 0
        '
        'SrcBrw
        '
        Me.SrcBrw.Location = New System.Drawing.Point(326, 11)
        Me.SrcBrw.Name = "SrcBrw"
        Me.SrcBrw.Size = New System.Drawing.Size(30, 23)
        Me.SrcBrw.TabIndex = 1
        Me.SrcBrw.Text = "..."
        '
        'SrcRev
        '
        Me.SrcRev.Location = New System.Drawing.Point(362, 11)
        Me.SrcRev.Name = "SrcRev"
        Me.SrcRev.Size = New System.Drawing.Size(75, 23)
        Me.SrcRev.TabIndex = 2
        Me.SrcRev.Text = "Review"
        '
        'InfTxt
        '
        Me.InfTxt.Location = New System.Drawing.Point(12, 42)
        Me.InfTxt.Name = "InfTxt"
        Me.InfTxt.Size = New System.Drawing.Size(425, 120)
        Me.InfTxt.TabIndex = 3
        Me.InfTxt.Multiline = True
        Me.InfTxt.ReadOnly = True
        Me.InfTxt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(362, 172)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 4
        Me.Cancel.Text = "Close"
        '
        'SurReview
        '
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(449, 207)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.InfTxt)
        Me.Controls.Add(Me.SrcRev)
        Me.Controls.Add(Me.SrcBrw)
        Me.Controls.Add(Me.SrcFil)
        Me.Controls.Add(Me.FilLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurReview"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Review Surface Files"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents FilLab As System.Windows.Forms.Label
    Friend WithEvents SrcFil As System.Windows.Forms.TextBox
    Friend WithEvents SrcBrw As System.Windows.Forms.Button
    Friend WithEvents SrcRev As System.Windows.Forms.Button
    Friend WithEvents InfTxt As System.Windows.Forms.TextBox
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
