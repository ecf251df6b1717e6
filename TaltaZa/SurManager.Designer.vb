<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurManager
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
        Me.SurLst = New System.Windows.Forms.ListBox()
        Me.InfTxt = New System.Windows.Forms.TextBox()
        Me.NewLab = New System.Windows.Forms.Label()
        Me.NewNam = New System.Windows.Forms.TextBox()
        Me.SurRen = New System.Windows.Forms.Button()
        Me.SurDel = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SurLst
        '
        Me.SurLst.Location = New System.Drawing.Point(12, 12)
        Me.SurLst.Name = "SurLst"
        Me.SurLst.Size = New System.Drawing.Size(200, 134)
        Me.SurLst.TabIndex = 0
        '
        'InfTxt
        '
        Me.InfTxt.Location = New System.Drawing.Point(220, 12)
        Me.InfTxt.Name = "InfTxt"
        Me.InfTxt.Size = New System.Drawing.Size(220, 120)
        Me.InfTxt.TabIndex = 1
        Me.InfTxt.Multiline = True
        Me.InfTxt.ReadOnly = True
        Me.InfTxt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'NewLab
        '
        Me.NewLab.AutoSize = True
        Me.NewLab.Location = New System.Drawing.Point(12, 155)
        Me.NewLab.Name = "NewLab"
        Me.NewLab.Text = "New Name:"
        '
        'NewNam
        '
        Me.NewNam.Location = New System.Drawing.Point(120, 152)
        Me.NewNam.Name = "NewNam"
        Me.NewNam.Size = New System.Drawing.Size(150, 20)
        Me.NewNam.TabIndex = 2
        '
        'SurRen
        '
        Me.SurRen.Location = New System.Drawing.Point(280, 151)
        Me.SurRen.Name = "SurRen"
        Me.SurRen.Size = New System.Drawing.Size(75, 23)
        Me.SurRen.TabIndex = 3
        Me.SurRen.Text = "Rename"
        '
        'SurDel
        '
        Me.SurDel.Location = New System.Drawing.Point(365, 151)
        Me.SurDel.Name = "SurDel"
        Me.SurDel.Size = New System.Drawing.Size(75, 23)
        Me.SurDel.TabIndex = 4
        Me.SurDel.Text = "Delete"
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(365, 185)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 5
        Me.Cancel.Text = "Close"
        '
        'SurManager
        '
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(452, 220)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.SurDel)
        Me.Controls.Add(Me.SurRen)
        Me.Controls.Add(Me.NewNam)
        Me.Controls.Add(Me.NewLab)
        Me.Controls.Add(Me.InfTxt)
        Me.Controls.Add(Me.SurLst)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Surface Manager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SurLst As System.Windows.Forms.ListBox
    Friend WithEvents InfTxt As System.Windows.Forms.TextBox
    Friend WithEvents NewLab As System.Windows.Forms.Label
    Friend WithEvents NewNam As System.Windows.Forms.TextBox
    Friend WithEvents SurRen As System.Windows.Forms.Button
    Friend WithEvents SurDel As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
