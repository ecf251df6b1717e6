<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParManager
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
        Me.ParLst = New System.Windows.Forms.ListBox()
        Me.ParLab = New System.Windows.Forms.Label()
        Me.ParNam = New System.Windows.Forms.TextBox()
        Me.ParRen = New System.Windows.Forms.Button()
        Me.ParNum = New System.Windows.Forms.Button()
        Me.ParDel = New System.Windows.Forms.Button()
        Me.ParCls = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ParLst
        '
        Me.ParLst.Location = New System.Drawing.Point(12, 12)
        Me.ParLst.Name = "ParLst"
        Me.ParLst.Size = New System.Drawing.Size(180, 236)
        Me.ParLst.TabIndex = 0
        Me.ParLst.IntegralHeight = False
        '
        'ParLab
        '
        Me.ParLab.AutoSize = True
        Me.ParLab.Location = New System.Drawing.Point(200, 12)
        Me.ParLab.Name = "ParLab"
        Me.ParLab.Size = New System.Drawing.Size(80, 13)
        Me.ParLab.TabIndex = 1
        Me.ParLab.Text = "Name/Prefix:"
        '
        'ParNam
        '
        Me.ParNam.Location = New System.Drawing.Point(200, 30)
        Me.ParNam.Name = "ParNam"
        Me.ParNam.Size = New System.Drawing.Size(88, 20)
        Me.ParNam.TabIndex = 2
        '
        'ParRen
        '
        Me.ParRen.Location = New System.Drawing.Point(200, 60)
        Me.ParRen.Name = "ParRen"
        Me.ParRen.Size = New System.Drawing.Size(88, 23)
        Me.ParRen.TabIndex = 3
        Me.ParRen.Text = "Rename"
        Me.ParRen.UseVisualStyleBackColor = True
        '
        'ParNum
        '
        Me.ParNum.Location = New System.Drawing.Point(200, 90)
        Me.ParNum.Name = "ParNum"
        Me.ParNum.Size = New System.Drawing.Size(88, 23)
        Me.ParNum.TabIndex = 4
        Me.ParNum.Text = "Renumber"
        Me.ParNum.UseVisualStyleBackColor = True
        '
        'ParDel
        '
        Me.ParDel.Location = New System.Drawing.Point(200, 120)
        Me.ParDel.Name = "ParDel"
        Me.ParDel.Size = New System.Drawing.Size(88, 23)
        Me.ParDel.TabIndex = 5
        Me.ParDel.Text = "Delete"
        Me.ParDel.UseVisualStyleBackColor = True
        '
        'ParCls
        '
        Me.ParCls.Location = New System.Drawing.Point(200, 225)
        Me.ParCls.Name = "ParCls"
        Me.ParCls.Size = New System.Drawing.Size(88, 23)
        Me.ParCls.TabIndex = 6
        Me.ParCls.Text = "Close"
        Me.ParCls.UseVisualStyleBackColor = True
        '
        'ParManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 260)
        Me.Controls.Add(Me.ParLst)
        Me.Controls.Add(Me.ParLab)
        Me.Controls.Add(Me.ParNam)
        Me.Controls.Add(Me.ParRen)
        Me.Controls.Add(Me.ParNum)
        Me.Controls.Add(Me.ParDel)
        Me.Controls.Add(Me.ParCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ParManager"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Parcel Manager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ParLst As System.Windows.Forms.ListBox
    Friend WithEvents ParLab As System.Windows.Forms.Label
    Friend WithEvents ParNam As System.Windows.Forms.TextBox
    Friend WithEvents ParRen As System.Windows.Forms.Button
    Friend WithEvents ParNum As System.Windows.Forms.Button
    Friend WithEvents ParDel As System.Windows.Forms.Button
    Friend WithEvents ParCls As System.Windows.Forms.Button
End Class
