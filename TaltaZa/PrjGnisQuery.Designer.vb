<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjGnisQuery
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
        Me.NamLab = New System.Windows.Forms.Label()
        Me.PlcNam = New System.Windows.Forms.TextBox()
        Me.BtnQry = New System.Windows.Forms.Button()
        Me.ResGrd = New System.Windows.Forms.DataGridView()
        Me.BtnIns = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.ColNam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColCls = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColLat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColLon = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SuspendLayout()
        '
        'NamLab
        '
        Me.NamLab.AutoSize = True
        Me.NamLab.Location = New System.Drawing.Point(12, 15)
        Me.NamLab.Name = "NamLab"
        Me.NamLab.Text = "Name:"
        '
        'PlcNam
        '
        Me.PlcNam.Location = New System.Drawing.Point(70, 12)
        Me.PlcNam.Name = "PlcNam"
        Me.PlcNam.Size = New System.Drawing.Size(250, 20)
        Me.PlcNam.Text = ""
        '
        'BtnQry
        '
        Me.BtnQry.Location = New System.Drawing.Point(330, 10)
        Me.BtnQry.Name = "BtnQry"
        Me.BtnQry.Size = New System.Drawing.Size(75, 23)
        Me.BtnQry.Text = "Query"
        '
        'ResGrd
        '
        Me.ResGrd.Location = New System.Drawing.Point(12, 40)
        Me.ResGrd.Name = "ResGrd"
        Me.ResGrd.Size = New System.Drawing.Size(496, 218)
        Me.ResGrd.ReadOnly = True
        Me.ResGrd.AllowUserToAddRows = False
        Me.ResGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColNam, Me.ColCls, Me.ColLat, Me.ColLon})
        Me.ColNam.HeaderText = "Name"
        Me.ColNam.Name = "ColNam"
        Me.ColCls.HeaderText = "Class"
        Me.ColCls.Name = "ColCls"
        Me.ColLat.HeaderText = "Latitude"
        Me.ColLat.Name = "ColLat"
        Me.ColLon.HeaderText = "Longitude"
        Me.ColLon.Name = "ColLon"
        '
        'BtnIns
        '
        Me.BtnIns.Location = New System.Drawing.Point(352, 266)
        Me.BtnIns.Name = "BtnIns"
        Me.BtnIns.Size = New System.Drawing.Size(75, 23)
        Me.BtnIns.Text = "Insert"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(433, 266)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Close"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjGnisQuery
        '
        Me.AcceptButton = Me.BtnQry
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(520, 300)
        Me.Controls.Add(Me.NamLab)
        Me.Controls.Add(Me.PlcNam)
        Me.Controls.Add(Me.BtnQry)
        Me.Controls.Add(Me.ResGrd)
        Me.Controls.Add(Me.BtnIns)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjGnisQuery"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Place Names"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NamLab As System.Windows.Forms.Label
    Friend WithEvents PlcNam As System.Windows.Forms.TextBox
    Friend WithEvents BtnQry As System.Windows.Forms.Button
    Friend WithEvents ResGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnIns As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
    Friend WithEvents ColNam As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCls As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColLat As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColLon As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
