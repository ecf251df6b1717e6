<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParLegWriter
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
        Me.ParLab = New System.Windows.Forms.Label()
        Me.ParCmb = New System.Windows.Forms.ComboBox()
        Me.DesTxt = New System.Windows.Forms.TextBox()
        Me.DesSav = New System.Windows.Forms.Button()
        Me.DesCls = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ParLab
        '
        Me.ParLab.AutoSize = True
        Me.ParLab.Location = New System.Drawing.Point(12, 15)
        Me.ParLab.Name = "ParLab"
        Me.ParLab.Size = New System.Drawing.Size(40, 13)
        Me.ParLab.TabIndex = 0
        Me.ParLab.Text = "Parcel:"
        '
        'ParCmb
        '
        Me.ParCmb.Location = New System.Drawing.Point(60, 12)
        Me.ParCmb.Name = "ParCmb"
        Me.ParCmb.Size = New System.Drawing.Size(200, 21)
        Me.ParCmb.TabIndex = 1
        Me.ParCmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'DesTxt
        '
        Me.DesTxt.Location = New System.Drawing.Point(12, 40)
        Me.DesTxt.Multiline = True
        Me.DesTxt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DesTxt.Name = "DesTxt"
        Me.DesTxt.Size = New System.Drawing.Size(436, 220)
        Me.DesTxt.TabIndex = 2
        '
        'DesSav
        '
        Me.DesSav.Location = New System.Drawing.Point(280, 268)
        Me.DesSav.Name = "DesSav"
        Me.DesSav.Size = New System.Drawing.Size(80, 23)
        Me.DesSav.TabIndex = 3
        Me.DesSav.Text = "Save"
        Me.DesSav.UseVisualStyleBackColor = True
        '
        'DesCls
        '
        Me.DesCls.Location = New System.Drawing.Point(368, 268)
        Me.DesCls.Name = "DesCls"
        Me.DesCls.Size = New System.Drawing.Size(80, 23)
        Me.DesCls.TabIndex = 4
        Me.DesCls.Text = "Close"
        Me.DesCls.UseVisualStyleBackColor = True
        '
        'ParLegWriter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 300)
        Me.Controls.Add(Me.ParLab)
        Me.Controls.Add(Me.ParCmb)
        Me.Controls.Add(Me.DesTxt)
        Me.Controls.Add(Me.DesSav)
        Me.Controls.Add(Me.DesCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ParLegWriter"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Parcel Legal Description"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ParLab As System.Windows.Forms.Label
    Friend WithEvents ParCmb As System.Windows.Forms.ComboBox
    Friend WithEvents DesTxt As System.Windows.Forms.TextBox
    Friend WithEvents DesSav As System.Windows.Forms.Button
    Friend WithEvents DesCls As System.Windows.Forms.Button
End Class
