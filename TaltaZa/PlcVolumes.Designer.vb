<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlcVolumes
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
        Me.VolGrd = New System.Windows.Forms.DataGridView()
        Me.CntSel = New System.Windows.Forms.Button()
        Me.TbrTbl = New System.Windows.Forms.Button()
        Me.CntCls = New System.Windows.Forms.Button()
        CType(Me.VolGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VolGrd
        '
        Me.VolGrd.Location = New System.Drawing.Point(12, 12)
        Me.VolGrd.Name = "VolGrd"
        Me.VolGrd.Size = New System.Drawing.Size(396, 240)
        Me.VolGrd.TabIndex = 0
        Me.VolGrd.AllowUserToAddRows = False
        Me.VolGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        '
        'CntSel
        '
        Me.CntSel.Location = New System.Drawing.Point(160, 265)
        Me.CntSel.Name = "CntSel"
        Me.CntSel.Size = New System.Drawing.Size(80, 23)
        Me.CntSel.TabIndex = 1
        Me.CntSel.Text = "Select"
        Me.CntSel.UseVisualStyleBackColor = True
        '
        'TbrTbl
        '
        Me.TbrTbl.Location = New System.Drawing.Point(248, 265)
        Me.TbrTbl.Name = "TbrTbl"
        Me.TbrTbl.Size = New System.Drawing.Size(80, 23)
        Me.TbrTbl.TabIndex = 2
        Me.TbrTbl.Text = "Table"
        Me.TbrTbl.UseVisualStyleBackColor = True
        '
        'CntCls
        '
        Me.CntCls.Location = New System.Drawing.Point(336, 265)
        Me.CntCls.Name = "CntCls"
        Me.CntCls.Size = New System.Drawing.Size(72, 23)
        Me.CntCls.TabIndex = 3
        Me.CntCls.Text = "Close"
        Me.CntCls.UseVisualStyleBackColor = True
        '
        'PlcVolumes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 300)
        Me.Controls.Add(Me.VolGrd)
        Me.Controls.Add(Me.CntSel)
        Me.Controls.Add(Me.TbrTbl)
        Me.Controls.Add(Me.CntCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PlcVolumes"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Contour Volumes"
        CType(Me.VolGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents VolGrd As System.Windows.Forms.DataGridView
    Friend WithEvents CntSel As System.Windows.Forms.Button
    Friend WithEvents TbrTbl As System.Windows.Forms.Button
    Friend WithEvents CntCls As System.Windows.Forms.Button
End Class
