<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjCoordEntry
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
        Me.SysLab = New System.Windows.Forms.Label()
        Me.SrcSys = New System.Windows.Forms.TextBox()
        Me.SysSel = New System.Windows.Forms.Button()
        Me.XLab = New System.Windows.Forms.Label()
        Me.CrdX = New System.Windows.Forms.TextBox()
        Me.YLab = New System.Windows.Forms.Label()
        Me.CrdY = New System.Windows.Forms.TextBox()
        Me.ZLab = New System.Windows.Forms.Label()
        Me.CrdZ = New System.Windows.Forms.TextBox()
        Me.DesLab = New System.Windows.Forms.Label()
        Me.PntDes = New System.Windows.Forms.TextBox()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SysLab
        '
        Me.SysLab.AutoSize = True
        Me.SysLab.Location = New System.Drawing.Point(12, 15)
        Me.SysLab.Name = "SysLab"
        Me.SysLab.Text = "System:"
        '
        'SrcSys
        '
        Me.SrcSys.Location = New System.Drawing.Point(90, 12)
        Me.SrcSys.Name = "SrcSys"
        Me.SrcSys.Size = New System.Drawing.Size(220, 20)
        Me.SrcSys.Text = ""
        '
        'SysSel
        '
        Me.SysSel.Location = New System.Drawing.Point(316, 11)
        Me.SysSel.Name = "SysSel"
        Me.SysSel.Size = New System.Drawing.Size(30, 22)
        Me.SysSel.Text = "..."
        '
        'XLab
        '
        Me.XLab.AutoSize = True
        Me.XLab.Location = New System.Drawing.Point(12, 43)
        Me.XLab.Name = "XLab"
        Me.XLab.Text = "X / Longitude:"
        '
        'CrdX
        '
        Me.CrdX.Location = New System.Drawing.Point(110, 40)
        Me.CrdX.Name = "CrdX"
        Me.CrdX.Size = New System.Drawing.Size(236, 20)
        Me.CrdX.Text = ""
        '
        'YLab
        '
        Me.YLab.AutoSize = True
        Me.YLab.Location = New System.Drawing.Point(12, 71)
        Me.YLab.Name = "YLab"
        Me.YLab.Text = "Y / Latitude:"
        '
        'CrdY
        '
        Me.CrdY.Location = New System.Drawing.Point(110, 68)
        Me.CrdY.Name = "CrdY"
        Me.CrdY.Size = New System.Drawing.Size(236, 20)
        Me.CrdY.Text = ""
        '
        'ZLab
        '
        Me.ZLab.AutoSize = True
        Me.ZLab.Location = New System.Drawing.Point(12, 99)
        Me.ZLab.Name = "ZLab"
        Me.ZLab.Text = "Z:"
        '
        'CrdZ
        '
        Me.CrdZ.Location = New System.Drawing.Point(110, 96)
        Me.CrdZ.Name = "CrdZ"
        Me.CrdZ.Size = New System.Drawing.Size(236, 20)
        Me.CrdZ.Text = "0"
        '
        'DesLab
        '
        Me.DesLab.AutoSize = True
        Me.DesLab.Location = New System.Drawing.Point(12, 127)
        Me.DesLab.Name = "DesLab"
        Me.DesLab.Text = "Description:"
        '
        'PntDes
        '
        Me.PntDes.Location = New System.Drawing.Point(110, 124)
        Me.PntDes.Name = "PntDes"
        Me.PntDes.Size = New System.Drawing.Size(236, 20)
        Me.PntDes.Text = ""
        '
        'BtnAdd
        '
        Me.BtnAdd.Location = New System.Drawing.Point(190, 156)
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.Size = New System.Drawing.Size(75, 23)
        Me.BtnAdd.Text = "Add Point"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(271, 156)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Close"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjCoordEntry
        '
        Me.AcceptButton = Me.BtnAdd
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(360, 190)
        Me.Controls.Add(Me.SysLab)
        Me.Controls.Add(Me.SrcSys)
        Me.Controls.Add(Me.SysSel)
        Me.Controls.Add(Me.XLab)
        Me.Controls.Add(Me.CrdX)
        Me.Controls.Add(Me.YLab)
        Me.Controls.Add(Me.CrdY)
        Me.Controls.Add(Me.ZLab)
        Me.Controls.Add(Me.CrdZ)
        Me.Controls.Add(Me.DesLab)
        Me.Controls.Add(Me.PntDes)
        Me.Controls.Add(Me.BtnAdd)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjCoordEntry"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Coordinate Entry"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SysLab As System.Windows.Forms.Label
    Friend WithEvents SrcSys As System.Windows.Forms.TextBox
    Friend WithEvents SysSel As System.Windows.Forms.Button
    Friend WithEvents XLab As System.Windows.Forms.Label
    Friend WithEvents CrdX As System.Windows.Forms.TextBox
    Friend WithEvents YLab As System.Windows.Forms.Label
    Friend WithEvents CrdY As System.Windows.Forms.TextBox
    Friend WithEvents ZLab As System.Windows.Forms.Label
    Friend WithEvents CrdZ As System.Windows.Forms.TextBox
    Friend WithEvents DesLab As System.Windows.Forms.Label
    Friend WithEvents PntDes As System.Windows.Forms.TextBox
    Friend WithEvents BtnAdd As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
