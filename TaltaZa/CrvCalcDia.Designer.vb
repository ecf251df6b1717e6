<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CrvCalcDia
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
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.PrtLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.RadChk = New System.Windows.Forms.CheckBox()
        Me.RadTxt = New System.Windows.Forms.TextBox()
        Me.DltChk = New System.Windows.Forms.CheckBox()
        Me.DltTxt = New System.Windows.Forms.TextBox()
        Me.LenChk = New System.Windows.Forms.CheckBox()
        Me.LenTxt = New System.Windows.Forms.TextBox()
        Me.ChdChk = New System.Windows.Forms.CheckBox()
        Me.ChdTxt = New System.Windows.Forms.TextBox()
        Me.TanChk = New System.Windows.Forms.CheckBox()
        Me.TanTxt = New System.Windows.Forms.TextBox()
        Me.DegChk = New System.Windows.Forms.CheckBox()
        Me.DegTxt = New System.Windows.Forms.TextBox()
        Me.MidChk = New System.Windows.Forms.CheckBox()
        Me.MidTxt = New System.Windows.Forms.TextBox()
        Me.ExtChk = New System.Windows.Forms.CheckBox()
        Me.ExtTxt = New System.Windows.Forms.TextBox()
        Me.TrnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.TrnLbl = New System.Windows.Forms.Label()
        Me.TrnLft = New System.Windows.Forms.RadioButton()
        Me.TrnRgt = New System.Windows.Forms.RadioButton()
        Me.BtnLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Solve = New System.Windows.Forms.Button()
        Me.DrwCrv = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout
        Me.PrtLyo.SuspendLayout
        Me.TrnLyo.SuspendLayout
        Me.BtnLyo.SuspendLayout
        Me.SuspendLayout
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.Controls.Add(Me.PrtLyo, 0, 0)
        Me.FrmLyo.Controls.Add(Me.TrnLyo, 0, 1)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 2)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(0, 0)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 3
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.Size = New System.Drawing.Size(284, 321)
        '
        'PrtLyo
        '
        Me.PrtLyo.ColumnCount = 2
        Me.PrtLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.PrtLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.PrtLyo.Controls.Add(Me.RadChk, 0, 0)
        Me.PrtLyo.Controls.Add(Me.RadTxt, 1, 0)
        Me.PrtLyo.Controls.Add(Me.DltChk, 0, 1)
        Me.PrtLyo.Controls.Add(Me.DltTxt, 1, 1)
        Me.PrtLyo.Controls.Add(Me.LenChk, 0, 2)
        Me.PrtLyo.Controls.Add(Me.LenTxt, 1, 2)
        Me.PrtLyo.Controls.Add(Me.ChdChk, 0, 3)
        Me.PrtLyo.Controls.Add(Me.ChdTxt, 1, 3)
        Me.PrtLyo.Controls.Add(Me.TanChk, 0, 4)
        Me.PrtLyo.Controls.Add(Me.TanTxt, 1, 4)
        Me.PrtLyo.Controls.Add(Me.DegChk, 0, 5)
        Me.PrtLyo.Controls.Add(Me.DegTxt, 1, 5)
        Me.PrtLyo.Controls.Add(Me.MidChk, 0, 6)
        Me.PrtLyo.Controls.Add(Me.MidTxt, 1, 6)
        Me.PrtLyo.Controls.Add(Me.ExtChk, 0, 7)
        Me.PrtLyo.Controls.Add(Me.ExtTxt, 1, 7)
        Me.PrtLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrtLyo.Location = New System.Drawing.Point(3, 3)
        Me.PrtLyo.Name = "PrtLyo"
        Me.PrtLyo.RowCount = 8
        Me.PrtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.PrtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.PrtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.PrtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.PrtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.PrtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.PrtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.PrtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.PrtLyo.Size = New System.Drawing.Size(278, 224)
        '
        'RadChk
        '
        Me.RadChk.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.RadChk.AutoSize = true
        Me.RadChk.Location = New System.Drawing.Point(3, 5)
        Me.RadChk.Name = "RadChk"
        Me.RadChk.Size = New System.Drawing.Size(110, 17)
        Me.RadChk.TabIndex = 0
        Me.RadChk.Text = "Radius"
        '
        'RadTxt
        '
        Me.RadTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RadTxt.Location = New System.Drawing.Point(119, 3)
        Me.RadTxt.Name = "RadTxt"
        Me.RadTxt.Size = New System.Drawing.Size(156, 20)
        Me.RadTxt.TabIndex = 1
        '
        'DltChk
        '
        Me.DltChk.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DltChk.AutoSize = true
        Me.DltChk.Location = New System.Drawing.Point(3, 33)
        Me.DltChk.Name = "DltChk"
        Me.DltChk.Size = New System.Drawing.Size(110, 17)
        Me.DltChk.TabIndex = 2
        Me.DltChk.Text = "Delta"
        '
        'DltTxt
        '
        Me.DltTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DltTxt.Location = New System.Drawing.Point(119, 31)
        Me.DltTxt.Name = "DltTxt"
        Me.DltTxt.Size = New System.Drawing.Size(156, 20)
        Me.DltTxt.TabIndex = 3
        '
        'LenChk
        '
        Me.LenChk.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LenChk.AutoSize = true
        Me.LenChk.Location = New System.Drawing.Point(3, 61)
        Me.LenChk.Name = "LenChk"
        Me.LenChk.Size = New System.Drawing.Size(110, 17)
        Me.LenChk.TabIndex = 4
        Me.LenChk.Text = "Arc Length"
        '
        'LenTxt
        '
        Me.LenTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LenTxt.Location = New System.Drawing.Point(119, 59)
        Me.LenTxt.Name = "LenTxt"
        Me.LenTxt.Size = New System.Drawing.Size(156, 20)
        Me.LenTxt.TabIndex = 5
        '
        'ChdChk
        '
        Me.ChdChk.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ChdChk.AutoSize = true
        Me.ChdChk.Location = New System.Drawing.Point(3, 89)
        Me.ChdChk.Name = "ChdChk"
        Me.ChdChk.Size = New System.Drawing.Size(110, 17)
        Me.ChdChk.TabIndex = 6
        Me.ChdChk.Text = "Chord"
        '
        'ChdTxt
        '
        Me.ChdTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChdTxt.Location = New System.Drawing.Point(119, 87)
        Me.ChdTxt.Name = "ChdTxt"
        Me.ChdTxt.Size = New System.Drawing.Size(156, 20)
        Me.ChdTxt.TabIndex = 7
        '
        'TanChk
        '
        Me.TanChk.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TanChk.AutoSize = true
        Me.TanChk.Location = New System.Drawing.Point(3, 117)
        Me.TanChk.Name = "TanChk"
        Me.TanChk.Size = New System.Drawing.Size(110, 17)
        Me.TanChk.TabIndex = 8
        Me.TanChk.Text = "Tangent"
        '
        'TanTxt
        '
        Me.TanTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TanTxt.Location = New System.Drawing.Point(119, 115)
        Me.TanTxt.Name = "TanTxt"
        Me.TanTxt.Size = New System.Drawing.Size(156, 20)
        Me.TanTxt.TabIndex = 9
        '
        'DegChk
        '
        Me.DegChk.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DegChk.AutoSize = true
        Me.DegChk.Location = New System.Drawing.Point(3, 145)
        Me.DegChk.Name = "DegChk"
        Me.DegChk.Size = New System.Drawing.Size(110, 17)
        Me.DegChk.TabIndex = 10
        Me.DegChk.Text = "Degree (Arc)"
        '
        'DegTxt
        '
        Me.DegTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DegTxt.Location = New System.Drawing.Point(119, 143)
        Me.DegTxt.Name = "DegTxt"
        Me.DegTxt.Size = New System.Drawing.Size(156, 20)
        Me.DegTxt.TabIndex = 11
        '
        'MidChk
        '
        Me.MidChk.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.MidChk.AutoSize = true
        Me.MidChk.Location = New System.Drawing.Point(3, 173)
        Me.MidChk.Name = "MidChk"
        Me.MidChk.Size = New System.Drawing.Size(110, 17)
        Me.MidChk.TabIndex = 12
        Me.MidChk.Text = "Middle Ordinate"
        '
        'MidTxt
        '
        Me.MidTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MidTxt.Location = New System.Drawing.Point(119, 171)
        Me.MidTxt.Name = "MidTxt"
        Me.MidTxt.Size = New System.Drawing.Size(156, 20)
        Me.MidTxt.TabIndex = 13
        '
        'ExtChk
        '
        Me.ExtChk.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ExtChk.AutoSize = true
        Me.ExtChk.Location = New System.Drawing.Point(3, 201)
        Me.ExtChk.Name = "ExtChk"
        Me.ExtChk.Size = New System.Drawing.Size(110, 17)
        Me.ExtChk.TabIndex = 14
        Me.ExtChk.Text = "External"
        '
        'ExtTxt
        '
        Me.ExtTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExtTxt.Location = New System.Drawing.Point(119, 199)
        Me.ExtTxt.Name = "ExtTxt"
        Me.ExtTxt.Size = New System.Drawing.Size(156, 20)
        Me.ExtTxt.TabIndex = 15
        '
        'TrnLyo
        '
        Me.TrnLyo.AutoSize = true
        Me.TrnLyo.Controls.Add(Me.TrnLbl)
        Me.TrnLyo.Controls.Add(Me.TrnLft)
        Me.TrnLyo.Controls.Add(Me.TrnRgt)
        Me.TrnLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrnLyo.Location = New System.Drawing.Point(3, 233)
        Me.TrnLyo.Name = "TrnLyo"
        Me.TrnLyo.Size = New System.Drawing.Size(278, 23)
        '
        'TrnLbl
        '
        Me.TrnLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TrnLbl.AutoSize = true
        Me.TrnLbl.Location = New System.Drawing.Point(3, 5)
        Me.TrnLbl.Name = "TrnLbl"
        Me.TrnLbl.Size = New System.Drawing.Size(60, 13)
        Me.TrnLbl.Text = "Draw Turn:"
        '
        'TrnLft
        '
        Me.TrnLft.AutoSize = true
        Me.TrnLft.Location = New System.Drawing.Point(70, 3)
        Me.TrnLft.Name = "TrnLft"
        Me.TrnLft.Size = New System.Drawing.Size(50, 17)
        Me.TrnLft.Text = "Left"
        '
        'TrnRgt
        '
        Me.TrnRgt.AutoSize = true
        Me.TrnRgt.Location = New System.Drawing.Point(130, 3)
        Me.TrnRgt.Name = "TrnRgt"
        Me.TrnRgt.Size = New System.Drawing.Size(50, 17)
        Me.TrnRgt.Text = "Right"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = true
        Me.BtnLyo.ColumnCount = 3
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.BtnLyo.Controls.Add(Me.Solve, 0, 0)
        Me.BtnLyo.Controls.Add(Me.DrwCrv, 1, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 2, 0)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnLyo.Location = New System.Drawing.Point(3, 262)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.BtnLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.BtnLyo.Size = New System.Drawing.Size(278, 32)
        '
        'Solve
        '
        Me.Solve.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Solve.Location = New System.Drawing.Point(3, 3)
        Me.Solve.Name = "Solve"
        Me.Solve.Size = New System.Drawing.Size(86, 26)
        Me.Solve.TabIndex = 16
        Me.Solve.Text = "Solve"
        '
        'DrwCrv
        '
        Me.DrwCrv.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.DrwCrv.Enabled = false
        Me.DrwCrv.Location = New System.Drawing.Point(95, 3)
        Me.DrwCrv.Name = "DrwCrv"
        Me.DrwCrv.Size = New System.Drawing.Size(86, 26)
        Me.DrwCrv.TabIndex = 17
        Me.DrwCrv.Text = "Draw <"
        '
        'Cancel
        '
        Me.Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(187, 3)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(86, 26)
        Me.Cancel.TabIndex = 18
        Me.Cancel.Text = "Close"
        '
        'CrvCalcDia
        '
        Me.AcceptButton = Me.Solve
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(284, 321)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CrvCalcDia"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Curve Calculator"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.PrtLyo.ResumeLayout(false)
        Me.PrtLyo.PerformLayout
        Me.TrnLyo.ResumeLayout(false)
        Me.TrnLyo.PerformLayout
        Me.BtnLyo.ResumeLayout(false)
        Me.BtnLyo.PerformLayout
        Me.ResumeLayout(false)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PrtLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RadChk As System.Windows.Forms.CheckBox
    Friend WithEvents RadTxt As System.Windows.Forms.TextBox
    Friend WithEvents DltChk As System.Windows.Forms.CheckBox
    Friend WithEvents DltTxt As System.Windows.Forms.TextBox
    Friend WithEvents LenChk As System.Windows.Forms.CheckBox
    Friend WithEvents LenTxt As System.Windows.Forms.TextBox
    Friend WithEvents ChdChk As System.Windows.Forms.CheckBox
    Friend WithEvents ChdTxt As System.Windows.Forms.TextBox
    Friend WithEvents TanChk As System.Windows.Forms.CheckBox
    Friend WithEvents TanTxt As System.Windows.Forms.TextBox
    Friend WithEvents DegChk As System.Windows.Forms.CheckBox
    Friend WithEvents DegTxt As System.Windows.Forms.TextBox
    Friend WithEvents MidChk As System.Windows.Forms.CheckBox
    Friend WithEvents MidTxt As System.Windows.Forms.TextBox
    Friend WithEvents ExtChk As System.Windows.Forms.CheckBox
    Friend WithEvents ExtTxt As System.Windows.Forms.TextBox
    Friend WithEvents TrnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TrnLbl As System.Windows.Forms.Label
    Friend WithEvents TrnLft As System.Windows.Forms.RadioButton
    Friend WithEvents TrnRgt As System.Windows.Forms.RadioButton
    Friend WithEvents BtnLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Solve As System.Windows.Forms.Button
    Friend WithEvents DrwCrv As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
