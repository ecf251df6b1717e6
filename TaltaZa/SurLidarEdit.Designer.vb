<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurLidarEdit
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.LasFil = New System.Windows.Forms.TextBox()
        Me.LasBrw = New System.Windows.Forms.Button()
        Me.SelWin = New System.Windows.Forms.Button()
        Me.ClsLst = New System.Windows.Forms.ListBox()
        Me.ClsLab = New System.Windows.Forms.Label()
        Me.NewCls = New System.Windows.Forms.NumericUpDown()
        Me.SetCls = New System.Windows.Forms.Button()
        Me.SavFil = New System.Windows.Forms.Button()
        CType(Me.NewCls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LasFil
        '
        Me.LasFil.Location = New System.Drawing.Point(6, 6)
        Me.LasFil.Name = "LasFil"
        Me.LasFil.Size = New System.Drawing.Size(150, 20)
        Me.LasFil.TabIndex = 0
        '
        'LasBrw
        '
        Me.LasBrw.Location = New System.Drawing.Point(160, 5)
        Me.LasBrw.Name = "LasBrw"
        Me.LasBrw.Size = New System.Drawing.Size(30, 23)
        Me.LasBrw.TabIndex = 1
        Me.LasBrw.Text = "..."
        '
        'SelWin
        '
        Me.SelWin.Location = New System.Drawing.Point(6, 33)
        Me.SelWin.Name = "SelWin"
        Me.SelWin.Size = New System.Drawing.Size(184, 23)
        Me.SelWin.TabIndex = 2
        Me.SelWin.Text = "Window <"
        '
        'ClsLst
        '
        Me.ClsLst.Location = New System.Drawing.Point(6, 62)
        Me.ClsLst.Name = "ClsLst"
        Me.ClsLst.Size = New System.Drawing.Size(184, 95)
        Me.ClsLst.TabIndex = 3
        Me.ClsLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'ClsLab
        '
        Me.ClsLab.AutoSize = True
        Me.ClsLab.Location = New System.Drawing.Point(6, 168)
        Me.ClsLab.Name = "ClsLab"
        Me.ClsLab.Text = "New Class:"
        '
        'NewCls
        '
        Me.NewCls.Location = New System.Drawing.Point(80, 165)
        Me.NewCls.Name = "NewCls"
        Me.NewCls.Size = New System.Drawing.Size(50, 20)
        Me.NewCls.TabIndex = 4
        Me.NewCls.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.NewCls.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.NewCls.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'SetCls
        '
        Me.SetCls.Location = New System.Drawing.Point(134, 164)
        Me.SetCls.Name = "SetCls"
        Me.SetCls.Size = New System.Drawing.Size(56, 23)
        Me.SetCls.TabIndex = 5
        Me.SetCls.Text = "Set"
        '
        'SavFil
        '
        Me.SavFil.Location = New System.Drawing.Point(6, 193)
        Me.SavFil.Name = "SavFil"
        Me.SavFil.Size = New System.Drawing.Size(184, 23)
        Me.SavFil.TabIndex = 6
        Me.SavFil.Text = "Save File"
        '
        'SurLidarEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(202, 228)
        Me.Controls.Add(Me.SavFil)
        Me.Controls.Add(Me.SetCls)
        Me.Controls.Add(Me.NewCls)
        Me.Controls.Add(Me.ClsLab)
        Me.Controls.Add(Me.ClsLst)
        Me.Controls.Add(Me.SelWin)
        Me.Controls.Add(Me.LasBrw)
        Me.Controls.Add(Me.LasFil)
        Me.Name = "SurLidarEdit"
        CType(Me.NewCls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LasFil As System.Windows.Forms.TextBox
    Friend WithEvents LasBrw As System.Windows.Forms.Button
    Friend WithEvents SelWin As System.Windows.Forms.Button
    Friend WithEvents ClsLst As System.Windows.Forms.ListBox
    Friend WithEvents ClsLab As System.Windows.Forms.Label
    Friend WithEvents NewCls As System.Windows.Forms.NumericUpDown
    Friend WithEvents SetCls As System.Windows.Forms.Button
    Friend WithEvents SavFil As System.Windows.Forms.Button

End Class
