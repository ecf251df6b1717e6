<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParLegReader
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
        Me.ParNam = New System.Windows.Forms.TextBox()
        Me.BegLab = New System.Windows.Forms.Label()
        Me.BegPnt = New System.Windows.Forms.TextBox()
        Me.DesTxt = New System.Windows.Forms.TextBox()
        Me.ParAdd = New System.Windows.Forms.Button()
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
        'ParNam
        '
        Me.ParNam.Location = New System.Drawing.Point(60, 12)
        Me.ParNam.Name = "ParNam"
        Me.ParNam.Size = New System.Drawing.Size(150, 20)
        Me.ParNam.TabIndex = 1
        '
        'BegLab
        '
        Me.BegLab.AutoSize = True
        Me.BegLab.Location = New System.Drawing.Point(220, 15)
        Me.BegLab.Name = "BegLab"
        Me.BegLab.Size = New System.Drawing.Size(60, 13)
        Me.BegLab.TabIndex = 2
        Me.BegLab.Text = "Begin X,Y:"
        '
        'BegPnt
        '
        Me.BegPnt.Location = New System.Drawing.Point(285, 12)
        Me.BegPnt.Name = "BegPnt"
        Me.BegPnt.Size = New System.Drawing.Size(163, 20)
        Me.BegPnt.TabIndex = 3
        '
        'DesTxt
        '
        Me.DesTxt.Location = New System.Drawing.Point(12, 40)
        Me.DesTxt.Multiline = True
        Me.DesTxt.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DesTxt.Name = "DesTxt"
        Me.DesTxt.Size = New System.Drawing.Size(436, 220)
        Me.DesTxt.TabIndex = 4
        '
        'ParAdd
        '
        Me.ParAdd.Location = New System.Drawing.Point(280, 268)
        Me.ParAdd.Name = "ParAdd"
        Me.ParAdd.Size = New System.Drawing.Size(80, 23)
        Me.ParAdd.TabIndex = 5
        Me.ParAdd.Text = "Create"
        Me.ParAdd.UseVisualStyleBackColor = True
        '
        'DesCls
        '
        Me.DesCls.Location = New System.Drawing.Point(368, 268)
        Me.DesCls.Name = "DesCls"
        Me.DesCls.Size = New System.Drawing.Size(80, 23)
        Me.DesCls.TabIndex = 6
        Me.DesCls.Text = "Close"
        Me.DesCls.UseVisualStyleBackColor = True
        '
        'ParLegReader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 300)
        Me.Controls.Add(Me.ParLab)
        Me.Controls.Add(Me.ParNam)
        Me.Controls.Add(Me.BegLab)
        Me.Controls.Add(Me.BegPnt)
        Me.Controls.Add(Me.DesTxt)
        Me.Controls.Add(Me.ParAdd)
        Me.Controls.Add(Me.DesCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ParLegReader"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Parcel From Legal Description"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ParLab As System.Windows.Forms.Label
    Friend WithEvents ParNam As System.Windows.Forms.TextBox
    Friend WithEvents BegLab As System.Windows.Forms.Label
    Friend WithEvents BegPnt As System.Windows.Forms.TextBox
    Friend WithEvents DesTxt As System.Windows.Forms.TextBox
    Friend WithEvents ParAdd As System.Windows.Forms.Button
    Friend WithEvents DesCls As System.Windows.Forms.Button
End Class
