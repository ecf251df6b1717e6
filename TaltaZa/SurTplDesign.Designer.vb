<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurTplDesign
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
        Me.TplFrm = New System.Windows.Forms.GroupBox()
        Me.TplLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.TplGrd = New System.Windows.Forms.DataGridView()
        Me.TplSid = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TplWid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TplSlp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FilLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.TplNew = New System.Windows.Forms.Button()
        Me.TplLod = New System.Windows.Forms.Button()
        Me.TplSav = New System.Windows.Forms.Button()
        Me.TplAdd = New System.Windows.Forms.Button()
        Me.TplPic = New System.Windows.Forms.PictureBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.ShoHlp = New System.Windows.Forms.Button()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.TplFrm.SuspendLayout
        Me.TplLyo.SuspendLayout
        CType(Me.TplGrd, System.ComponentModel.ISupportInitialize).BeginInit
        Me.FilLyo.SuspendLayout
        CType(Me.TplPic, System.ComponentModel.ISupportInitialize).BeginInit
        Me.FrmLyo.SuspendLayout
        Me.BtnLyo.SuspendLayout
        Me.SuspendLayout
        '
        'TplFrm
        '
        Me.TplFrm.AutoSize = true
        Me.TplFrm.Controls.Add(Me.TplLyo)
        Me.TplFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TplFrm.Location = New System.Drawing.Point(3, 3)
        Me.TplFrm.Name = "TplFrm"
        Me.TplFrm.Size = New System.Drawing.Size(354, 354)
        Me.TplFrm.Text = "Typical Section (parts outward from centreline)"
        '
        'TplLyo
        '
        Me.TplLyo.AutoSize = true
        Me.TplLyo.ColumnCount = 1
        Me.TplLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TplLyo.Controls.Add(Me.FilLyo, 0, 0)
        Me.TplLyo.Controls.Add(Me.TplGrd, 0, 1)
        Me.TplLyo.Controls.Add(Me.TplPic, 0, 2)
        Me.TplLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TplLyo.Location = New System.Drawing.Point(3, 16)
        Me.TplLyo.Name = "TplLyo"
        Me.TplLyo.RowCount = 3
        Me.TplLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TplLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 156!))
        Me.TplLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 144!))
        Me.TplLyo.Size = New System.Drawing.Size(348, 335)
        '
        'FilLyo
        '
        Me.FilLyo.AutoSize = true
        Me.FilLyo.Controls.Add(Me.TplNew)
        Me.FilLyo.Controls.Add(Me.TplLod)
        Me.FilLyo.Controls.Add(Me.TplSav)
        Me.FilLyo.Controls.Add(Me.TplAdd)
        Me.FilLyo.Location = New System.Drawing.Point(3, 3)
        Me.FilLyo.Name = "FilLyo"
        Me.FilLyo.Size = New System.Drawing.Size(324, 29)
        '
        'TplNew
        '
        Me.TplNew.AutoSize = true
        Me.TplNew.Location = New System.Drawing.Point(3, 3)
        Me.TplNew.Name = "TplNew"
        Me.TplNew.Size = New System.Drawing.Size(75, 23)
        Me.TplNew.Text = "New"
        '
        'TplLod
        '
        Me.TplLod.AutoSize = true
        Me.TplLod.Location = New System.Drawing.Point(84, 3)
        Me.TplLod.Name = "TplLod"
        Me.TplLod.Size = New System.Drawing.Size(75, 23)
        Me.TplLod.Text = "Load ..."
        '
        'TplSav
        '
        Me.TplSav.AutoSize = true
        Me.TplSav.Location = New System.Drawing.Point(165, 3)
        Me.TplSav.Name = "TplSav"
        Me.TplSav.Size = New System.Drawing.Size(75, 23)
        Me.TplSav.Text = "Save ..."
        '
        'TplAdd
        '
        Me.TplAdd.AutoSize = true
        Me.TplAdd.Location = New System.Drawing.Point(246, 3)
        Me.TplAdd.Name = "TplAdd"
        Me.TplAdd.Size = New System.Drawing.Size(75, 23)
        Me.TplAdd.Text = "Add Part"
        '
        'TplGrd
        '
        Me.TplGrd.AllowUserToAddRows = false
        Me.TplGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TplGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TplSid, Me.TplWid, Me.TplSlp})
        Me.TplGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TplGrd.Location = New System.Drawing.Point(3, 38)
        Me.TplGrd.Name = "TplGrd"
        Me.TplGrd.RowHeadersWidth = 24
        Me.TplGrd.Size = New System.Drawing.Size(342, 150)
        '
        'TplSid
        '
        Me.TplSid.HeaderText = "Side"
        Me.TplSid.Items.AddRange(New Object() {"Left", "Right"})
        Me.TplSid.Name = "TplSid"
        '
        'TplWid
        '
        Me.TplWid.HeaderText = "Width"
        Me.TplWid.Name = "TplWid"
        '
        'TplSlp
        '
        Me.TplSlp.HeaderText = "Slope %"
        Me.TplSlp.Name = "TplSlp"
        '
        'TplPic
        '
        Me.TplPic.BackColor = System.Drawing.Color.White
        Me.TplPic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TplPic.Location = New System.Drawing.Point(3, 194)
        Me.TplPic.Name = "TplPic"
        Me.TplPic.Size = New System.Drawing.Size(342, 138)
        '
        'Accept
        '
        Me.Accept.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Accept.AutoSize = true
        Me.Accept.Location = New System.Drawing.Point(3, 3)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 26)
        Me.Accept.Text = "Draw <"
        '
        'Cancel
        '
        Me.Cancel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Cancel.AutoSize = true
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(84, 3)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 26)
        Me.Cancel.Text = "Cancel"
        '
        'ShoHlp
        '
        Me.ShoHlp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ShoHlp.AutoSize = true
        Me.ShoHlp.Location = New System.Drawing.Point(165, 3)
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(75, 26)
        Me.ShoHlp.Text = "Help ..."
        '
        'FrmLyo
        '
        Me.FrmLyo.AutoSize = true
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.Controls.Add(Me.TplFrm, 0, 0)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 1)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 2
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.Size = New System.Drawing.Size(360, 398)
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnLyo.AutoSize = true
        Me.BtnLyo.ColumnCount = 3
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.BtnLyo.Controls.Add(Me.Accept, 0, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
        Me.BtnLyo.Controls.Add(Me.ShoHlp, 2, 0)
        Me.BtnLyo.Location = New System.Drawing.Point(57, 363)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.BtnLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.BtnLyo.Size = New System.Drawing.Size(243, 32)
        '
        'SurTplDesign
        '
        Me.AcceptButton = Me.Accept
        Me.AutoSize = true
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(366, 404)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "SurTplDesign"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Template Design"
        Me.TplFrm.ResumeLayout(false)
        Me.TplFrm.PerformLayout
        Me.TplLyo.ResumeLayout(false)
        Me.TplLyo.PerformLayout
        CType(Me.TplGrd, System.ComponentModel.ISupportInitialize).EndInit
        Me.FilLyo.ResumeLayout(false)
        Me.FilLyo.PerformLayout
        CType(Me.TplPic, System.ComponentModel.ISupportInitialize).EndInit
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.BtnLyo.ResumeLayout(false)
        Me.BtnLyo.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Public WithEvents TplFrm As System.Windows.Forms.GroupBox
    Friend WithEvents TplLyo As System.Windows.Forms.TableLayoutPanel
    Public WithEvents TplGrd As System.Windows.Forms.DataGridView
    Friend WithEvents TplSid As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents TplWid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TplSlp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FilLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TplNew As System.Windows.Forms.Button
    Friend WithEvents TplLod As System.Windows.Forms.Button
    Friend WithEvents TplSav As System.Windows.Forms.Button
    Friend WithEvents TplAdd As System.Windows.Forms.Button
    Public WithEvents TplPic As System.Windows.Forms.PictureBox
    Public WithEvents Accept As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
    Public WithEvents ShoHlp As System.Windows.Forms.Button
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnLyo As System.Windows.Forms.TableLayoutPanel
End Class
