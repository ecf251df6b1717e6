<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetConvGeom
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
        Me.NetLab = New System.Windows.Forms.Label()
        Me.NetNam = New System.Windows.Forms.TextBox()
        Me.SizLab = New System.Windows.Forms.Label()
        Me.PipSiz = New System.Windows.Forms.NumericUpDown()
        Me.DiaLab = New System.Windows.Forms.Label()
        Me.StrDia = New System.Windows.Forms.NumericUpDown()
        Me.CnvSel = New System.Windows.Forms.Button()
        Me.CnvCls = New System.Windows.Forms.Button()
        CType(Me.PipSiz, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StrDia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'NetLab
        '
        Me.NetLab.AutoSize = True
        Me.NetLab.Location = New System.Drawing.Point(12, 15)
        Me.NetLab.Name = "NetLab"
        Me.NetLab.Size = New System.Drawing.Size(80, 13)
        Me.NetLab.TabIndex = 0
        Me.NetLab.Text = "Network:"
        '
        'NetNam
        '
        Me.NetNam.Location = New System.Drawing.Point(100, 12)
        Me.NetNam.Name = "NetNam"
        Me.NetNam.Size = New System.Drawing.Size(148, 20)
        Me.NetNam.TabIndex = 1
        '
        'SizLab
        '
        Me.SizLab.AutoSize = True
        Me.SizLab.Location = New System.Drawing.Point(12, 45)
        Me.SizLab.Name = "SizLab"
        Me.SizLab.Size = New System.Drawing.Size(80, 13)
        Me.SizLab.TabIndex = 2
        Me.SizLab.Text = "Pipe Size:"
        '
        'PipSiz
        '
        Me.PipSiz.Location = New System.Drawing.Point(100, 42)
        Me.PipSiz.Name = "PipSiz"
        Me.PipSiz.Size = New System.Drawing.Size(148, 20)
        Me.PipSiz.TabIndex = 3
        Me.PipSiz.DecimalPlaces = 2
        Me.PipSiz.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.PipSiz.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        '
        'DiaLab
        '
        Me.DiaLab.AutoSize = True
        Me.DiaLab.Location = New System.Drawing.Point(12, 75)
        Me.DiaLab.Name = "DiaLab"
        Me.DiaLab.Size = New System.Drawing.Size(80, 13)
        Me.DiaLab.TabIndex = 4
        Me.DiaLab.Text = "Structure Size:"
        '
        'StrDia
        '
        Me.StrDia.Location = New System.Drawing.Point(100, 72)
        Me.StrDia.Name = "StrDia"
        Me.StrDia.Size = New System.Drawing.Size(148, 20)
        Me.StrDia.TabIndex = 5
        Me.StrDia.DecimalPlaces = 2
        Me.StrDia.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.StrDia.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        '
        'CnvSel
        '
        Me.CnvSel.Location = New System.Drawing.Point(90, 105)
        Me.CnvSel.Name = "CnvSel"
        Me.CnvSel.Size = New System.Drawing.Size(80, 23)
        Me.CnvSel.TabIndex = 6
        Me.CnvSel.Text = "Select"
        Me.CnvSel.UseVisualStyleBackColor = True
        '
        'CnvCls
        '
        Me.CnvCls.Location = New System.Drawing.Point(178, 105)
        Me.CnvCls.Name = "CnvCls"
        Me.CnvCls.Size = New System.Drawing.Size(70, 23)
        Me.CnvCls.TabIndex = 7
        Me.CnvCls.Text = "Close"
        Me.CnvCls.UseVisualStyleBackColor = True
        '
        'NetConvGeom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 140)
        Me.Controls.Add(Me.NetLab)
        Me.Controls.Add(Me.NetNam)
        Me.Controls.Add(Me.SizLab)
        Me.Controls.Add(Me.PipSiz)
        Me.Controls.Add(Me.DiaLab)
        Me.Controls.Add(Me.StrDia)
        Me.Controls.Add(Me.CnvSel)
        Me.Controls.Add(Me.CnvCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NetConvGeom"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Convert To Pipe Network"
        CType(Me.PipSiz, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StrDia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NetLab As System.Windows.Forms.Label
    Friend WithEvents NetNam As System.Windows.Forms.TextBox
    Friend WithEvents SizLab As System.Windows.Forms.Label
    Friend WithEvents PipSiz As System.Windows.Forms.NumericUpDown
    Friend WithEvents DiaLab As System.Windows.Forms.Label
    Friend WithEvents StrDia As System.Windows.Forms.NumericUpDown
    Friend WithEvents CnvSel As System.Windows.Forms.Button
    Friend WithEvents CnvCls As System.Windows.Forms.Button
End Class
