<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParShapeRead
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
        Me.FilLab = New System.Windows.Forms.Label()
        Me.ShpFil = New System.Windows.Forms.TextBox()
        Me.ShpBrw = New System.Windows.Forms.Button()
        Me.FldLab = New System.Windows.Forms.Label()
        Me.NamFld = New System.Windows.Forms.ComboBox()
        Me.ShpRed = New System.Windows.Forms.Button()
        Me.ShpCls = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FilLab
        '
        Me.FilLab.AutoSize = True
        Me.FilLab.Location = New System.Drawing.Point(12, 15)
        Me.FilLab.Name = "FilLab"
        Me.FilLab.Size = New System.Drawing.Size(40, 13)
        Me.FilLab.TabIndex = 0
        Me.FilLab.Text = "File:"
        '
        'ShpFil
        '
        Me.ShpFil.Location = New System.Drawing.Point(60, 12)
        Me.ShpFil.Name = "ShpFil"
        Me.ShpFil.Size = New System.Drawing.Size(290, 20)
        Me.ShpFil.TabIndex = 1
        '
        'ShpBrw
        '
        Me.ShpBrw.Location = New System.Drawing.Point(356, 10)
        Me.ShpBrw.Name = "ShpBrw"
        Me.ShpBrw.Size = New System.Drawing.Size(32, 23)
        Me.ShpBrw.TabIndex = 2
        Me.ShpBrw.Text = "..."
        Me.ShpBrw.UseVisualStyleBackColor = True
        '
        'FldLab
        '
        Me.FldLab.AutoSize = True
        Me.FldLab.Location = New System.Drawing.Point(12, 45)
        Me.FldLab.Name = "FldLab"
        Me.FldLab.Size = New System.Drawing.Size(40, 13)
        Me.FldLab.TabIndex = 3
        Me.FldLab.Text = "Name:"
        '
        'NamFld
        '
        Me.NamFld.Location = New System.Drawing.Point(60, 42)
        Me.NamFld.Name = "NamFld"
        Me.NamFld.Size = New System.Drawing.Size(150, 21)
        Me.NamFld.TabIndex = 4
        Me.NamFld.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'ShpRed
        '
        Me.ShpRed.Location = New System.Drawing.Point(220, 78)
        Me.ShpRed.Name = "ShpRed"
        Me.ShpRed.Size = New System.Drawing.Size(80, 23)
        Me.ShpRed.TabIndex = 5
        Me.ShpRed.Text = "Read"
        Me.ShpRed.UseVisualStyleBackColor = True
        '
        'ShpCls
        '
        Me.ShpCls.Location = New System.Drawing.Point(308, 78)
        Me.ShpCls.Name = "ShpCls"
        Me.ShpCls.Size = New System.Drawing.Size(80, 23)
        Me.ShpCls.TabIndex = 6
        Me.ShpCls.Text = "Close"
        Me.ShpCls.UseVisualStyleBackColor = True
        '
        'ParShapeRead
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 110)
        Me.Controls.Add(Me.FilLab)
        Me.Controls.Add(Me.ShpFil)
        Me.Controls.Add(Me.ShpBrw)
        Me.Controls.Add(Me.FldLab)
        Me.Controls.Add(Me.NamFld)
        Me.Controls.Add(Me.ShpRed)
        Me.Controls.Add(Me.ShpCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ParShapeRead"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Parcels From Shapefile"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilLab As System.Windows.Forms.Label
    Friend WithEvents ShpFil As System.Windows.Forms.TextBox
    Friend WithEvents ShpBrw As System.Windows.Forms.Button
    Friend WithEvents FldLab As System.Windows.Forms.Label
    Friend WithEvents NamFld As System.Windows.Forms.ComboBox
    Friend WithEvents ShpRed As System.Windows.Forms.Button
    Friend WithEvents ShpCls As System.Windows.Forms.Button
End Class
