<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjBlkPlace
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
        Me.BlkLab = New System.Windows.Forms.Label()
        Me.BlkNam = New System.Windows.Forms.ComboBox()
        Me.CrdGrd = New System.Windows.Forms.DataGridView()
        Me.BtnPlc = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.ColLat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColLon = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColElv = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SuspendLayout()
        '
        'BlkLab
        '
        Me.BlkLab.AutoSize = True
        Me.BlkLab.Location = New System.Drawing.Point(12, 15)
        Me.BlkLab.Name = "BlkLab"
        Me.BlkLab.Text = "Block:"
        '
        'BlkNam
        '
        Me.BlkNam.Location = New System.Drawing.Point(90, 12)
        Me.BlkNam.Name = "BlkNam"
        Me.BlkNam.Size = New System.Drawing.Size(256, 21)
        Me.BlkNam.Text = ""
        Me.BlkNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'CrdGrd
        '
        Me.CrdGrd.Location = New System.Drawing.Point(12, 40)
        Me.CrdGrd.Name = "CrdGrd"
        Me.CrdGrd.Size = New System.Drawing.Size(334, 180)
        Me.CrdGrd.AllowUserToAddRows = False
        Me.CrdGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColLat, Me.ColLon, Me.ColElv})
        Me.ColLat.HeaderText = "Latitude"
        Me.ColLat.Name = "ColLat"
        Me.ColLon.HeaderText = "Longitude"
        Me.ColLon.Name = "ColLon"
        Me.ColElv.HeaderText = "Elevation"
        Me.ColElv.Name = "ColElv"
        '
        'BtnPlc
        '
        Me.BtnPlc.Location = New System.Drawing.Point(190, 228)
        Me.BtnPlc.Name = "BtnPlc"
        Me.BtnPlc.Size = New System.Drawing.Size(75, 23)
        Me.BtnPlc.Text = "Place"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(271, 228)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Cancel"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjBlkPlace
        '
        Me.AcceptButton = Me.BtnPlc
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(360, 260)
        Me.Controls.Add(Me.BlkLab)
        Me.Controls.Add(Me.BlkNam)
        Me.Controls.Add(Me.CrdGrd)
        Me.Controls.Add(Me.BtnPlc)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjBlkPlace"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Place Blocks"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BlkLab As System.Windows.Forms.Label
    Friend WithEvents BlkNam As System.Windows.Forms.ComboBox
    Friend WithEvents CrdGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnPlc As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
    Friend WithEvents ColLat As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColLon As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColElv As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
