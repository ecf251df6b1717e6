<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlcElevLabel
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
        Me.HgtLab = New System.Windows.Forms.Label()
        Me.TxtHgt = New System.Windows.Forms.NumericUpDown()
        Me.LayLab = New System.Windows.Forms.Label()
        Me.LabLay = New System.Windows.Forms.TextBox()
        Me.CntSel = New System.Windows.Forms.Button()
        Me.CntCls = New System.Windows.Forms.Button()
        CType(Me.TxtHgt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HgtLab
        '
        Me.HgtLab.AutoSize = True
        Me.HgtLab.Location = New System.Drawing.Point(12, 15)
        Me.HgtLab.Name = "HgtLab"
        Me.HgtLab.Size = New System.Drawing.Size(80, 13)
        Me.HgtLab.TabIndex = 0
        Me.HgtLab.Text = "Text Height:"
        '
        'TxtHgt
        '
        Me.TxtHgt.Location = New System.Drawing.Point(100, 12)
        Me.TxtHgt.Name = "TxtHgt"
        Me.TxtHgt.Size = New System.Drawing.Size(148, 20)
        Me.TxtHgt.TabIndex = 1
        Me.TxtHgt.DecimalPlaces = 2
        Me.TxtHgt.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.TxtHgt.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        '
        'LayLab
        '
        Me.LayLab.AutoSize = True
        Me.LayLab.Location = New System.Drawing.Point(12, 45)
        Me.LayLab.Name = "LayLab"
        Me.LayLab.Size = New System.Drawing.Size(80, 13)
        Me.LayLab.TabIndex = 2
        Me.LayLab.Text = "Layer:"
        '
        'LabLay
        '
        Me.LabLay.Location = New System.Drawing.Point(100, 42)
        Me.LabLay.Name = "LabLay"
        Me.LabLay.Size = New System.Drawing.Size(148, 20)
        Me.LabLay.TabIndex = 3
        '
        'CntSel
        '
        Me.CntSel.Location = New System.Drawing.Point(90, 75)
        Me.CntSel.Name = "CntSel"
        Me.CntSel.Size = New System.Drawing.Size(80, 23)
        Me.CntSel.TabIndex = 4
        Me.CntSel.Text = "Select"
        Me.CntSel.UseVisualStyleBackColor = True
        '
        'CntCls
        '
        Me.CntCls.Location = New System.Drawing.Point(178, 75)
        Me.CntCls.Name = "CntCls"
        Me.CntCls.Size = New System.Drawing.Size(70, 23)
        Me.CntCls.TabIndex = 5
        Me.CntCls.Text = "Close"
        Me.CntCls.UseVisualStyleBackColor = True
        '
        'PlcElevLabel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 110)
        Me.Controls.Add(Me.HgtLab)
        Me.Controls.Add(Me.TxtHgt)
        Me.Controls.Add(Me.LayLab)
        Me.Controls.Add(Me.LabLay)
        Me.Controls.Add(Me.CntSel)
        Me.Controls.Add(Me.CntCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PlcElevLabel"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Label Contour Elevations"
        CType(Me.TxtHgt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents HgtLab As System.Windows.Forms.Label
    Friend WithEvents TxtHgt As System.Windows.Forms.NumericUpDown
    Friend WithEvents LayLab As System.Windows.Forms.Label
    Friend WithEvents LabLay As System.Windows.Forms.TextBox
    Friend WithEvents CntSel As System.Windows.Forms.Button
    Friend WithEvents CntCls As System.Windows.Forms.Button
End Class
