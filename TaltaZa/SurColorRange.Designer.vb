<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurColorRange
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
        Me.TypLab = New System.Windows.Forms.Label()
        Me.RngTyp = New System.Windows.Forms.ComboBox()
        Me.CntLab = New System.Windows.Forms.Label()
        Me.RngCnt = New System.Windows.Forms.NumericUpDown()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        CType(Me.RngCnt, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'TypLab
        '
        Me.TypLab.AutoSize = True
        Me.TypLab.Location = New System.Drawing.Point(12, 45)
        Me.TypLab.Name = "TypLab"
        Me.TypLab.Text = "Range By:"
        '
        'RngTyp
        '
        Me.RngTyp.Location = New System.Drawing.Point(120, 42)
        Me.RngTyp.Name = "RngTyp"
        Me.RngTyp.Size = New System.Drawing.Size(200, 21)
        Me.RngTyp.TabIndex = 1
        Me.RngTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RngTyp.Items.AddRange(New Object() {"Elevation", "Slope"})
        '
        'CntLab
        '
        Me.CntLab.AutoSize = True
        Me.CntLab.Location = New System.Drawing.Point(12, 75)
        Me.CntLab.Name = "CntLab"
        Me.CntLab.Text = "Ranges:"
        '
        'RngCnt
        '
        Me.RngCnt.Location = New System.Drawing.Point(120, 72)
        Me.RngCnt.Name = "RngCnt"
        Me.RngCnt.Size = New System.Drawing.Size(100, 20)
        Me.RngCnt.TabIndex = 2
        Me.RngCnt.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.RngCnt.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.RngCnt.Value = New Decimal(New Integer() {5, 0, 0, 0})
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
        'SurColorRange
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 145)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.RngCnt)
        Me.Controls.Add(Me.CntLab)
        Me.Controls.Add(Me.RngTyp)
        Me.Controls.Add(Me.TypLab)
        Me.Controls.Add(Me.SurNam)
        Me.Controls.Add(Me.SurLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurColorRange"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Surface Color Ranges"
        CType(Me.RngCnt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SurLab As System.Windows.Forms.Label
    Friend WithEvents SurNam As System.Windows.Forms.ComboBox
    Friend WithEvents TypLab As System.Windows.Forms.Label
    Friend WithEvents RngTyp As System.Windows.Forms.ComboBox
    Friend WithEvents CntLab As System.Windows.Forms.Label
    Friend WithEvents RngCnt As System.Windows.Forms.NumericUpDown
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
