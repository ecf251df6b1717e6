<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurDisplayBlock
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
        Me.ShoBlk = New System.Windows.Forms.CheckBox()
        Me.LayLab = New System.Windows.Forms.Label()
        Me.LayNam = New System.Windows.Forms.ComboBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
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
        'ShoBlk
        '
        Me.ShoBlk.AutoSize = True
        Me.ShoBlk.Location = New System.Drawing.Point(12, 45)
        Me.ShoBlk.Name = "ShoBlk"
        Me.ShoBlk.TabIndex = 1
        Me.ShoBlk.Text = "Show Surface"
        '
        'LayLab
        '
        Me.LayLab.AutoSize = True
        Me.LayLab.Location = New System.Drawing.Point(12, 75)
        Me.LayLab.Name = "LayLab"
        Me.LayLab.Text = "Layer:"
        '
        'LayNam
        '
        Me.LayNam.Location = New System.Drawing.Point(120, 72)
        Me.LayNam.Name = "LayNam"
        Me.LayNam.Size = New System.Drawing.Size(200, 21)
        Me.LayNam.TabIndex = 2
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
        'SurDisplayBlock
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 145)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.LayNam)
        Me.Controls.Add(Me.LayLab)
        Me.Controls.Add(Me.ShoBlk)
        Me.Controls.Add(Me.SurNam)
        Me.Controls.Add(Me.SurLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurDisplayBlock"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Surface Display"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SurLab As System.Windows.Forms.Label
    Friend WithEvents SurNam As System.Windows.Forms.ComboBox
    Friend WithEvents ShoBlk As System.Windows.Forms.CheckBox
    Friend WithEvents LayLab As System.Windows.Forms.Label
    Friend WithEvents LayNam As System.Windows.Forms.ComboBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
