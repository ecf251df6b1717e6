<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProPolyline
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GrdLab = New System.Windows.Forms.Label()
        Me.GrdStp = New System.Windows.Forms.NumericUpDown()
        Me.PthSel = New System.Windows.Forms.Button()
        Me.ProCls = New System.Windows.Forms.Button()
        CType(Me.GrdStp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GrdLab
        '
        Me.GrdLab.AutoSize = True
        Me.GrdLab.Location = New System.Drawing.Point(12, 15)
        Me.GrdLab.Name = "GrdLab"
        Me.GrdLab.Size = New System.Drawing.Size(80, 13)
        Me.GrdLab.TabIndex = 0
        Me.GrdLab.Text = "Grid Step:"
        '
        'GrdStp
        '
        Me.GrdStp.Location = New System.Drawing.Point(100, 12)
        Me.GrdStp.Name = "GrdStp"
        Me.GrdStp.Size = New System.Drawing.Size(148, 20)
        Me.GrdStp.TabIndex = 1
        Me.GrdStp.DecimalPlaces = 2
        Me.GrdStp.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.GrdStp.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        '
        'PthSel
        '
        Me.PthSel.Location = New System.Drawing.Point(90, 45)
        Me.PthSel.Name = "PthSel"
        Me.PthSel.Size = New System.Drawing.Size(80, 23)
        Me.PthSel.TabIndex = 2
        Me.PthSel.Text = "Select"
        Me.PthSel.UseVisualStyleBackColor = True
        '
        'ProCls
        '
        Me.ProCls.Location = New System.Drawing.Point(178, 45)
        Me.ProCls.Name = "ProCls"
        Me.ProCls.Size = New System.Drawing.Size(70, 23)
        Me.ProCls.TabIndex = 3
        Me.ProCls.Text = "Close"
        Me.ProCls.UseVisualStyleBackColor = True
        '
        'ProPolyline
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 80)
        Me.Controls.Add(Me.GrdLab)
        Me.Controls.Add(Me.GrdStp)
        Me.Controls.Add(Me.PthSel)
        Me.Controls.Add(Me.ProCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProPolyline"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Profile From Polyline"
        CType(Me.GrdStp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GrdLab As System.Windows.Forms.Label
    Friend WithEvents GrdStp As System.Windows.Forms.NumericUpDown
    Friend WithEvents PthSel As System.Windows.Forms.Button
    Friend WithEvents ProCls As System.Windows.Forms.Button
End Class
