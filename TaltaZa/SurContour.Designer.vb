<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurContour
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
        Me.SurLab = New System.Windows.Forms.Label()
        Me.SurNam = New System.Windows.Forms.ComboBox()
        Me.IntLab = New System.Windows.Forms.Label()
        Me.ConInt = New System.Windows.Forms.TextBox()
        Me.MajLab = New System.Windows.Forms.Label()
        Me.MajMul = New System.Windows.Forms.NumericUpDown()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        CType(Me.MajMul, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SurLab
        '
        Me.SurLab.AutoSize = True
        Me.SurLab.Location = New System.Drawing.Point(12, 15)
        Me.SurLab.Name = "SurLab"
        Me.SurLab.Text = "Surface:"
        '
        'SurNam
        '
        Me.SurNam.Location = New System.Drawing.Point(120, 12)
        Me.SurNam.Name = "SurNam"
        Me.SurNam.Size = New System.Drawing.Size(200, 21)
        Me.SurNam.TabIndex = 0
        Me.SurNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'IntLab
        '
        Me.IntLab.AutoSize = True
        Me.IntLab.Location = New System.Drawing.Point(12, 45)
        Me.IntLab.Name = "IntLab"
        Me.IntLab.Text = "Interval (Minor):"
        '
        'ConInt
        '
        Me.ConInt.Location = New System.Drawing.Point(120, 42)
        Me.ConInt.Name = "ConInt"
        Me.ConInt.Size = New System.Drawing.Size(100, 20)
        Me.ConInt.TabIndex = 1
        '
        'MajLab
        '
        Me.MajLab.AutoSize = True
        Me.MajLab.Location = New System.Drawing.Point(12, 75)
        Me.MajLab.Name = "MajLab"
        Me.MajLab.Text = "Major Every:"
        '
        'MajMul
        '
        Me.MajMul.Location = New System.Drawing.Point(120, 72)
        Me.MajMul.Name = "MajMul"
        Me.MajMul.Size = New System.Drawing.Size(100, 20)
        Me.MajMul.TabIndex = 2
        Me.MajMul.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.MajMul.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.MajMul.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(164, 110)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 3
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(245, 110)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 4
        Me.Cancel.Text = "Cancel"
        '
        'SurContour
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 145)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.MajMul)
        Me.Controls.Add(Me.MajLab)
        Me.Controls.Add(Me.ConInt)
        Me.Controls.Add(Me.IntLab)
        Me.Controls.Add(Me.SurNam)
        Me.Controls.Add(Me.SurLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurContour"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Surface Contours"
        CType(Me.MajMul, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SurLab As System.Windows.Forms.Label
    Friend WithEvents SurNam As System.Windows.Forms.ComboBox
    Friend WithEvents IntLab As System.Windows.Forms.Label
    Friend WithEvents ConInt As System.Windows.Forms.TextBox
    Friend WithEvents MajLab As System.Windows.Forms.Label
    Friend WithEvents MajMul As System.Windows.Forms.NumericUpDown
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
