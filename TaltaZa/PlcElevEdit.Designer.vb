<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlcElevEdit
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
        Me.ChgLab = New System.Windows.Forms.Label()
        Me.ElvChg = New System.Windows.Forms.NumericUpDown()
        Me.CntSel = New System.Windows.Forms.Button()
        Me.CntCls = New System.Windows.Forms.Button()
        CType(Me.ElvChg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ChgLab
        '
        Me.ChgLab.AutoSize = True
        Me.ChgLab.Location = New System.Drawing.Point(12, 15)
        Me.ChgLab.Name = "ChgLab"
        Me.ChgLab.Size = New System.Drawing.Size(80, 13)
        Me.ChgLab.TabIndex = 0
        Me.ChgLab.Text = "Change By:"
        '
        'ElvChg
        '
        Me.ElvChg.Location = New System.Drawing.Point(100, 12)
        Me.ElvChg.Name = "ElvChg"
        Me.ElvChg.Size = New System.Drawing.Size(148, 20)
        Me.ElvChg.TabIndex = 1
        Me.ElvChg.DecimalPlaces = 2
        Me.ElvChg.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.ElvChg.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        '
        'CntSel
        '
        Me.CntSel.Location = New System.Drawing.Point(90, 45)
        Me.CntSel.Name = "CntSel"
        Me.CntSel.Size = New System.Drawing.Size(80, 23)
        Me.CntSel.TabIndex = 2
        Me.CntSel.Text = "Select"
        Me.CntSel.UseVisualStyleBackColor = True
        '
        'CntCls
        '
        Me.CntCls.Location = New System.Drawing.Point(178, 45)
        Me.CntCls.Name = "CntCls"
        Me.CntCls.Size = New System.Drawing.Size(70, 23)
        Me.CntCls.TabIndex = 3
        Me.CntCls.Text = "Close"
        Me.CntCls.UseVisualStyleBackColor = True
        '
        'PlcElevEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 80)
        Me.Controls.Add(Me.ChgLab)
        Me.Controls.Add(Me.ElvChg)
        Me.Controls.Add(Me.CntSel)
        Me.Controls.Add(Me.CntCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PlcElevEdit"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Contour Elevations"
        CType(Me.ElvChg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChgLab As System.Windows.Forms.Label
    Friend WithEvents ElvChg As System.Windows.Forms.NumericUpDown
    Friend WithEvents CntSel As System.Windows.Forms.Button
    Friend WithEvents CntCls As System.Windows.Forms.Button
End Class
