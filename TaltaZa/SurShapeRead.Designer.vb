<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurShapeRead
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
        Me.ShpFil = New System.Windows.Forms.TextBox()
        Me.ShpBrw = New System.Windows.Forms.Button()
        Me.FldLab = New System.Windows.Forms.Label()
        Me.ElvFld = New System.Windows.Forms.ComboBox()
        Me.SurLab = New System.Windows.Forms.Label()
        Me.SurNam = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FilLab
        '
        Me.FilLab.AutoSize = True
        Me.FilLab.Location = New System.Drawing.Point(12, 15)
        Me.FilLab.Name = "FilLab"
        Me.FilLab.Text = "Shapefile:"
        '
        'ShpFil
        '
        Me.ShpFil.Location = New System.Drawing.Point(120, 12)
        Me.ShpFil.Name = "ShpFil"
        Me.ShpFil.Size = New System.Drawing.Size(200, 20)
        Me.ShpFil.TabIndex = 0
        '
        'ShpBrw
        '
        Me.ShpBrw.Location = New System.Drawing.Point(326, 11)
        Me.ShpBrw.Name = "ShpBrw"
        Me.ShpBrw.Size = New System.Drawing.Size(30, 23)
        Me.ShpBrw.TabIndex = 1
        Me.ShpBrw.Text = "..."
        '
        'FldLab
        '
        Me.FldLab.AutoSize = True
        Me.FldLab.Location = New System.Drawing.Point(12, 45)
        Me.FldLab.Name = "FldLab"
        Me.FldLab.Text = "Elevation Field:"
        '
        'ElvFld
        '
        Me.ElvFld.Location = New System.Drawing.Point(120, 42)
        Me.ElvFld.Name = "ElvFld"
        Me.ElvFld.Size = New System.Drawing.Size(200, 21)
        Me.ElvFld.TabIndex = 2
        '
        'SurLab
        '
        Me.SurLab.AutoSize = True
        Me.SurLab.Location = New System.Drawing.Point(12, 75)
        Me.SurLab.Name = "SurLab"
        Me.SurLab.Text = "Surface Name:"
        '
        'SurNam
        '
        Me.SurNam.Location = New System.Drawing.Point(120, 72)
        Me.SurNam.Name = "SurNam"
        Me.SurNam.Size = New System.Drawing.Size(200, 20)
        Me.SurNam.TabIndex = 3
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
        'SurShapeRead
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(368, 145)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.SurNam)
        Me.Controls.Add(Me.SurLab)
        Me.Controls.Add(Me.ElvFld)
        Me.Controls.Add(Me.FldLab)
        Me.Controls.Add(Me.ShpBrw)
        Me.Controls.Add(Me.ShpFil)
        Me.Controls.Add(Me.FilLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurShapeRead"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Surface from Shapefile"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents FilLab As System.Windows.Forms.Label
    Friend WithEvents ShpFil As System.Windows.Forms.TextBox
    Friend WithEvents ShpBrw As System.Windows.Forms.Button
    Friend WithEvents FldLab As System.Windows.Forms.Label
    Friend WithEvents ElvFld As System.Windows.Forms.ComboBox
    Friend WithEvents SurLab As System.Windows.Forms.Label
    Friend WithEvents SurNam As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
