<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GeoBoreEditor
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
        Me.BorLstLbl = New System.Windows.Forms.Label()
        Me.BorLst = New System.Windows.Forms.ComboBox()
        Me.BorElvLbl = New System.Windows.Forms.Label()
        Me.BorElv = New System.Windows.Forms.TextBox()
        Me.LogGrd = New System.Windows.Forms.DataGridView()
        Me.TopCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BotCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CodCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout
        Me.BtnLyo.SuspendLayout
        Me.SuspendLayout
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.FrmLyo.Controls.Add(Me.BorLstLbl, 0, 0)
        Me.FrmLyo.Controls.Add(Me.BorLst, 1, 0)
        Me.FrmLyo.Controls.Add(Me.BorElvLbl, 0, 1)
        Me.FrmLyo.Controls.Add(Me.BorElv, 1, 1)
        Me.FrmLyo.Controls.Add(Me.LogGrd, 0, 2)
        Me.FrmLyo.SetColumnSpan(Me.LogGrd, 3)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 3)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 4
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        '
        'BorLstLbl
        '
        Me.BorLstLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.BorLstLbl.AutoSize = true
        Me.BorLstLbl.Name = "BorLstLbl"
        Me.BorLstLbl.Text = "Borehole:"
        '
        'BorLst
        '
        Me.BorLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.BorLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BorLst.Name = "BorLst"
        Me.BorLst.Size = New System.Drawing.Size(200, 20)
        '
        'BorElvLbl
        '
        Me.BorElvLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.BorElvLbl.AutoSize = true
        Me.BorElvLbl.Name = "BorElvLbl"
        Me.BorElvLbl.Text = "Ground Elevation:"
        '
        'BorElv
        '
        Me.BorElv.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.BorElv.Name = "BorElv"
        Me.BorElv.Size = New System.Drawing.Size(200, 20)
        '
        'LogGrd
        '
        Me.LogGrd.AllowUserToAddRows = true
        Me.LogGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.LogGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TopCol, Me.BotCol, Me.CodCol})
        Me.LogGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LogGrd.Name = "LogGrd"
        Me.LogGrd.RowHeadersVisible = false
        Me.LogGrd.Size = New System.Drawing.Size(408, 180)
        '
        'TopCol
        '
        Me.TopCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.TopCol.HeaderText = "Top Depth"
        Me.TopCol.Name = "TopCol"
        '
        'BotCol
        '
        Me.BotCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.BotCol.HeaderText = "Bottom Depth"
        Me.BotCol.Name = "BotCol"
        '
        'CodCol
        '
        Me.CodCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CodCol.HeaderText = "Strata Code"
        Me.CodCol.Name = "CodCol"
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnLyo.AutoSize = true
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Accept, Me.Cancel})
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 28)
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 28)
        Me.Cancel.Text = "Cancel"
        '
        'GeoBoreEditor
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(420, 390)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "GeoBoreEditor"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Borehole Log Editor"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.BtnLyo.ResumeLayout(false)
        Me.BtnLyo.PerformLayout
        Me.ResumeLayout(false)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BorLstLbl As System.Windows.Forms.Label
    Friend WithEvents BorLst As System.Windows.Forms.ComboBox
    Friend WithEvents BorElvLbl As System.Windows.Forms.Label
    Friend WithEvents BorElv As System.Windows.Forms.TextBox
    Friend WithEvents LogGrd As System.Windows.Forms.DataGridView
    Friend WithEvents TopCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BotCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CodCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
