<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlcIndexLayer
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
        Me.IntLab = New System.Windows.Forms.Label()
        Me.IndInt = New System.Windows.Forms.NumericUpDown()
        Me.IndLab = New System.Windows.Forms.Label()
        Me.LayInd = New System.Windows.Forms.TextBox()
        Me.MinLab = New System.Windows.Forms.Label()
        Me.LayInt = New System.Windows.Forms.TextBox()
        Me.CntSel = New System.Windows.Forms.Button()
        Me.CntCls = New System.Windows.Forms.Button()
        CType(Me.IndInt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'IntLab
        '
        Me.IntLab.AutoSize = True
        Me.IntLab.Location = New System.Drawing.Point(12, 15)
        Me.IntLab.Name = "IntLab"
        Me.IntLab.Size = New System.Drawing.Size(80, 13)
        Me.IntLab.TabIndex = 0
        Me.IntLab.Text = "Index Interval:"
        '
        'IndInt
        '
        Me.IndInt.Location = New System.Drawing.Point(100, 12)
        Me.IndInt.Name = "IndInt"
        Me.IndInt.Size = New System.Drawing.Size(148, 20)
        Me.IndInt.TabIndex = 1
        Me.IndInt.DecimalPlaces = 2
        Me.IndInt.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.IndInt.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        '
        'IndLab
        '
        Me.IndLab.AutoSize = True
        Me.IndLab.Location = New System.Drawing.Point(12, 45)
        Me.IndLab.Name = "IndLab"
        Me.IndLab.Size = New System.Drawing.Size(80, 13)
        Me.IndLab.TabIndex = 2
        Me.IndLab.Text = "Index Layer:"
        '
        'LayInd
        '
        Me.LayInd.Location = New System.Drawing.Point(100, 42)
        Me.LayInd.Name = "LayInd"
        Me.LayInd.Size = New System.Drawing.Size(148, 20)
        Me.LayInd.TabIndex = 3
        '
        'MinLab
        '
        Me.MinLab.AutoSize = True
        Me.MinLab.Location = New System.Drawing.Point(12, 75)
        Me.MinLab.Name = "MinLab"
        Me.MinLab.Size = New System.Drawing.Size(80, 13)
        Me.MinLab.TabIndex = 4
        Me.MinLab.Text = "Other Layer:"
        '
        'LayInt
        '
        Me.LayInt.Location = New System.Drawing.Point(100, 72)
        Me.LayInt.Name = "LayInt"
        Me.LayInt.Size = New System.Drawing.Size(148, 20)
        Me.LayInt.TabIndex = 5
        '
        'CntSel
        '
        Me.CntSel.Location = New System.Drawing.Point(90, 105)
        Me.CntSel.Name = "CntSel"
        Me.CntSel.Size = New System.Drawing.Size(80, 23)
        Me.CntSel.TabIndex = 6
        Me.CntSel.Text = "Select"
        Me.CntSel.UseVisualStyleBackColor = True
        '
        'CntCls
        '
        Me.CntCls.Location = New System.Drawing.Point(178, 105)
        Me.CntCls.Name = "CntCls"
        Me.CntCls.Size = New System.Drawing.Size(70, 23)
        Me.CntCls.TabIndex = 7
        Me.CntCls.Text = "Close"
        Me.CntCls.UseVisualStyleBackColor = True
        '
        'PlcIndexLayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 140)
        Me.Controls.Add(Me.IntLab)
        Me.Controls.Add(Me.IndInt)
        Me.Controls.Add(Me.IndLab)
        Me.Controls.Add(Me.LayInd)
        Me.Controls.Add(Me.MinLab)
        Me.Controls.Add(Me.LayInt)
        Me.Controls.Add(Me.CntSel)
        Me.Controls.Add(Me.CntCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PlcIndexLayer"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Index Contour Layers"
        CType(Me.IndInt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents IntLab As System.Windows.Forms.Label
    Friend WithEvents IndInt As System.Windows.Forms.NumericUpDown
    Friend WithEvents IndLab As System.Windows.Forms.Label
    Friend WithEvents LayInd As System.Windows.Forms.TextBox
    Friend WithEvents MinLab As System.Windows.Forms.Label
    Friend WithEvents LayInt As System.Windows.Forms.TextBox
    Friend WithEvents CntSel As System.Windows.Forms.Button
    Friend WithEvents CntCls As System.Windows.Forms.Button
End Class
