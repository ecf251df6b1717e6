<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjDwgHarvest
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FolLab = New System.Windows.Forms.Label()
        Me.DwgFol = New System.Windows.Forms.TextBox()
        Me.SubFol = New System.Windows.Forms.CheckBox()
        Me.ResGrd = New System.Windows.Forms.DataGridView()
        Me.BtnRun = New System.Windows.Forms.Button()
        Me.BtnSav = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.ColDwg = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSys = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SuspendLayout()
        '
        'FolLab
        '
        Me.FolLab.AutoSize = True
        Me.FolLab.Location = New System.Drawing.Point(12, 15)
        Me.FolLab.Name = "FolLab"
        Me.FolLab.Text = "Folder:"
        '
        'DwgFol
        '
        Me.DwgFol.Location = New System.Drawing.Point(70, 12)
        Me.DwgFol.Name = "DwgFol"
        Me.DwgFol.Size = New System.Drawing.Size(330, 20)
        Me.DwgFol.Text = ""
        '
        'SubFol
        '
        Me.SubFol.AutoSize = True
        Me.SubFol.Location = New System.Drawing.Point(410, 14)
        Me.SubFol.Name = "SubFol"
        Me.SubFol.Text = "Subfolders"
        '
        'ResGrd
        '
        Me.ResGrd.Location = New System.Drawing.Point(12, 40)
        Me.ResGrd.Name = "ResGrd"
        Me.ResGrd.Size = New System.Drawing.Size(496, 218)
        Me.ResGrd.ReadOnly = True
        Me.ResGrd.AllowUserToAddRows = False
        Me.ResGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColDwg, Me.ColSys, Me.ColDes})
        Me.ColDwg.HeaderText = "Drawing"
        Me.ColDwg.Name = "ColDwg"
        Me.ColSys.HeaderText = "System"
        Me.ColSys.Name = "ColSys"
        Me.ColDes.HeaderText = "Description"
        Me.ColDes.Name = "ColDes"
        '
        'BtnRun
        '
        Me.BtnRun.Location = New System.Drawing.Point(271, 266)
        Me.BtnRun.Name = "BtnRun"
        Me.BtnRun.Size = New System.Drawing.Size(75, 23)
        Me.BtnRun.Text = "Harvest"
        '
        'BtnSav
        '
        Me.BtnSav.Location = New System.Drawing.Point(352, 266)
        Me.BtnSav.Name = "BtnSav"
        Me.BtnSav.Size = New System.Drawing.Size(75, 23)
        Me.BtnSav.Text = "Save"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(433, 266)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Close"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjDwgHarvest
        '
        Me.AcceptButton = Me.BtnRun
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(520, 300)
        Me.Controls.Add(Me.FolLab)
        Me.Controls.Add(Me.DwgFol)
        Me.Controls.Add(Me.SubFol)
        Me.Controls.Add(Me.ResGrd)
        Me.Controls.Add(Me.BtnRun)
        Me.Controls.Add(Me.BtnSav)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjDwgHarvest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drawing Systems"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolLab As System.Windows.Forms.Label
    Friend WithEvents DwgFol As System.Windows.Forms.TextBox
    Friend WithEvents SubFol As System.Windows.Forms.CheckBox
    Friend WithEvents ResGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnRun As System.Windows.Forms.Button
    Friend WithEvents BtnSav As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
    Friend WithEvents ColDwg As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSys As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDes As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
