<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurGridCreate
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
        Me.CelLab = New System.Windows.Forms.Label()
        Me.CelSiz = New System.Windows.Forms.TextBox()
        Me.FilLab = New System.Windows.Forms.Label()
        Me.GrdFil = New System.Windows.Forms.TextBox()
        Me.GrdBrw = New System.Windows.Forms.Button()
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
        'CelLab
        '
        Me.CelLab.AutoSize = True
        Me.CelLab.Location = New System.Drawing.Point(12, 45)
        Me.CelLab.Name = "CelLab"
        Me.CelLab.Text = "Cell Size:"
        '
        'CelSiz
        '
        Me.CelSiz.Location = New System.Drawing.Point(120, 42)
        Me.CelSiz.Name = "CelSiz"
        Me.CelSiz.Size = New System.Drawing.Size(100, 20)
        Me.CelSiz.TabIndex = 1
        '
        'FilLab
        '
        Me.FilLab.AutoSize = True
        Me.FilLab.Location = New System.Drawing.Point(12, 75)
        Me.FilLab.Name = "FilLab"
        Me.FilLab.Text = "Grid File:"
        '
        'GrdFil
        '
        Me.GrdFil.Location = New System.Drawing.Point(120, 72)
        Me.GrdFil.Name = "GrdFil"
        Me.GrdFil.Size = New System.Drawing.Size(200, 20)
        Me.GrdFil.TabIndex = 2
        '
        'GrdBrw
        '
        Me.GrdBrw.Location = New System.Drawing.Point(326, 71)
        Me.GrdBrw.Name = "GrdBrw"
        Me.GrdBrw.Size = New System.Drawing.Size(30, 23)
        Me.GrdBrw.TabIndex = 3
        Me.GrdBrw.Text = "..."
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(200, 110)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 4
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(281, 110)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 5
        Me.Cancel.Text = "Cancel"
        '
        'SurGridCreate
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(368, 145)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.GrdBrw)
        Me.Controls.Add(Me.GrdFil)
        Me.Controls.Add(Me.FilLab)
        Me.Controls.Add(Me.CelSiz)
        Me.Controls.Add(Me.CelLab)
        Me.Controls.Add(Me.SurNam)
        Me.Controls.Add(Me.SurLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurGridCreate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create Grid Surface"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SurLab As System.Windows.Forms.Label
    Friend WithEvents SurNam As System.Windows.Forms.ComboBox
    Friend WithEvents CelLab As System.Windows.Forms.Label
    Friend WithEvents CelSiz As System.Windows.Forms.TextBox
    Friend WithEvents FilLab As System.Windows.Forms.Label
    Friend WithEvents GrdFil As System.Windows.Forms.TextBox
    Friend WithEvents GrdBrw As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
