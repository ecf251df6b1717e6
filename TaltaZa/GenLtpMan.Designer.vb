<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenLtpMan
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
        Me.LtpLst = New System.Windows.Forms.ListBox()
        Me.DscLab = New System.Windows.Forms.Label()
        Me.CurLab = New System.Windows.Forms.Label()
        Me.LtpLod = New System.Windows.Forms.Button()
        Me.LtpCur = New System.Windows.Forms.Button()
        Me.LtpDel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout
        Me.SuspendLayout
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 2
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.FrmLyo.Controls.Add(Me.LtpLst, 0, 0)
        Me.FrmLyo.Controls.Add(Me.LtpLod, 1, 0)
        Me.FrmLyo.Controls.Add(Me.LtpCur, 1, 1)
        Me.FrmLyo.Controls.Add(Me.LtpDel, 1, 2)
        Me.FrmLyo.Controls.Add(Me.DscLab, 0, 4)
        Me.FrmLyo.Controls.Add(Me.CurLab, 0, 5)
        Me.FrmLyo.Controls.Add(Me.Accept, 1, 5)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 6
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.Size = New System.Drawing.Size(378, 305)
        '
        'LtpLst
        '
        Me.LtpLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LtpLst.IntegralHeight = false
        Me.LtpLst.Location = New System.Drawing.Point(3, 3)
        Me.LtpLst.Name = "LtpLst"
        Me.FrmLyo.SetRowSpan(Me.LtpLst, 4)
        Me.LtpLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.LtpLst.Size = New System.Drawing.Size(283, 240)
        Me.LtpLst.Sorted = true
        '
        'LtpLod
        '
        Me.LtpLod.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LtpLod.AutoSize = true
        Me.LtpLod.Location = New System.Drawing.Point(292, 3)
        Me.LtpLod.Name = "LtpLod"
        Me.LtpLod.Size = New System.Drawing.Size(83, 23)
        Me.LtpLod.Text = "Load ..."
        '
        'LtpCur
        '
        Me.LtpCur.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LtpCur.AutoSize = true
        Me.LtpCur.Location = New System.Drawing.Point(292, 32)
        Me.LtpCur.Name = "LtpCur"
        Me.LtpCur.Size = New System.Drawing.Size(83, 23)
        Me.LtpCur.Text = "Current"
        '
        'LtpDel
        '
        Me.LtpDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LtpDel.AutoSize = true
        Me.LtpDel.Location = New System.Drawing.Point(292, 61)
        Me.LtpDel.Name = "LtpDel"
        Me.LtpDel.Size = New System.Drawing.Size(83, 23)
        Me.LtpDel.Text = "Delete"
        '
        'DscLab
        '
        Me.DscLab.AutoEllipsis = true
        Me.DscLab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DscLab.Location = New System.Drawing.Point(3, 246)
        Me.DscLab.Name = "DscLab"
        Me.DscLab.Size = New System.Drawing.Size(283, 26)
        Me.DscLab.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CurLab
        '
        Me.CurLab.AutoEllipsis = true
        Me.CurLab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CurLab.Location = New System.Drawing.Point(3, 272)
        Me.CurLab.Name = "CurLab"
        Me.CurLab.Size = New System.Drawing.Size(283, 33)
        Me.CurLab.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Accept
        '
        Me.Accept.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Accept.AutoSize = true
        Me.Accept.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Accept.Location = New System.Drawing.Point(292, 277)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(83, 23)
        Me.Accept.Text = "Close"
        '
        'GenLtpMan
        '
        Me.CancelButton = Me.Accept
        Me.ClientSize = New System.Drawing.Size(384, 311)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.MinimumSize = New System.Drawing.Size(300, 250)
        Me.Name = "GenLtpMan"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Linetype Manager"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.ResumeLayout(false)

    End Sub
    Public WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Public WithEvents LtpLst As System.Windows.Forms.ListBox
    Public WithEvents DscLab As System.Windows.Forms.Label
    Public WithEvents CurLab As System.Windows.Forms.Label
    Public WithEvents LtpLod As System.Windows.Forms.Button
    Public WithEvents LtpCur As System.Windows.Forms.Button
    Public WithEvents LtpDel As System.Windows.Forms.Button
    Public WithEvents Accept As System.Windows.Forms.Button
End Class
