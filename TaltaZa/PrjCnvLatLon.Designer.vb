<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjCnvLatLon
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
        Me.SysNam = New System.Windows.Forms.TextBox()
        Me.SysSel = New System.Windows.Forms.Button()
        Me.LatLab = New System.Windows.Forms.Label()
        Me.LatVal = New System.Windows.Forms.TextBox()
        Me.LonLab = New System.Windows.Forms.Label()
        Me.LonVal = New System.Windows.Forms.TextBox()
        Me.XLab = New System.Windows.Forms.Label()
        Me.CrdX = New System.Windows.Forms.TextBox()
        Me.YLab = New System.Windows.Forms.Label()
        Me.CrdY = New System.Windows.Forms.TextBox()
        Me.BtnGrd = New System.Windows.Forms.Button()
        Me.BtnGeo = New System.Windows.Forms.Button()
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
        'SysNam
        '
        Me.SysNam.Location = New System.Drawing.Point(90, 12)
        Me.SysNam.Name = "SysNam"
        Me.SysNam.Size = New System.Drawing.Size(220, 20)
        Me.SysNam.Text = ""
        '
        'SysSel
        '
        Me.SysSel.Location = New System.Drawing.Point(316, 11)
        Me.SysSel.Name = "SysSel"
        Me.SysSel.Size = New System.Drawing.Size(30, 22)
        Me.SysSel.Text = "..."
        '
        'LatLab
        '
        Me.LatLab.AutoSize = True
        Me.LatLab.Location = New System.Drawing.Point(12, 43)
        Me.LatLab.Name = "LatLab"
        Me.LatLab.Text = "Latitude:"
        '
        'LatVal
        '
        Me.LatVal.Location = New System.Drawing.Point(90, 40)
        Me.LatVal.Name = "LatVal"
        Me.LatVal.Size = New System.Drawing.Size(256, 20)
        Me.LatVal.Text = ""
        '
        'LonLab
        '
        Me.LonLab.AutoSize = True
        Me.LonLab.Location = New System.Drawing.Point(12, 71)
        Me.LonLab.Name = "LonLab"
        Me.LonLab.Text = "Longitude:"
        '
        'LonVal
        '
        Me.LonVal.Location = New System.Drawing.Point(90, 68)
        Me.LonVal.Name = "LonVal"
        Me.LonVal.Size = New System.Drawing.Size(256, 20)
        Me.LonVal.Text = ""
        '
        'XLab
        '
        Me.XLab.AutoSize = True
        Me.XLab.Location = New System.Drawing.Point(12, 99)
        Me.XLab.Name = "XLab"
        Me.XLab.Text = "Easting:"
        '
        'CrdX
        '
        Me.CrdX.Location = New System.Drawing.Point(90, 96)
        Me.CrdX.Name = "CrdX"
        Me.CrdX.Size = New System.Drawing.Size(256, 20)
        Me.CrdX.Text = ""
        '
        'YLab
        '
        Me.YLab.AutoSize = True
        Me.YLab.Location = New System.Drawing.Point(12, 127)
        Me.YLab.Name = "YLab"
        Me.YLab.Text = "Northing:"
        '
        'CrdY
        '
        Me.CrdY.Location = New System.Drawing.Point(90, 124)
        Me.CrdY.Name = "CrdY"
        Me.CrdY.Size = New System.Drawing.Size(256, 20)
        Me.CrdY.Text = ""
        '
        'BtnGrd
        '
        Me.BtnGrd.Location = New System.Drawing.Point(28, 156)
        Me.BtnGrd.Name = "BtnGrd"
        Me.BtnGrd.Size = New System.Drawing.Size(75, 23)
        Me.BtnGrd.Text = "To Grid"
        '
        'BtnGeo
        '
        Me.BtnGeo.Location = New System.Drawing.Point(109, 156)
        Me.BtnGeo.Name = "BtnGeo"
        Me.BtnGeo.Size = New System.Drawing.Size(75, 23)
        Me.BtnGeo.Text = "To Lat/Lon"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(271, 156)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Close"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjCnvLatLon
        '
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(360, 190)
        Me.Controls.Add(Me.SysLab)
        Me.Controls.Add(Me.SysNam)
        Me.Controls.Add(Me.SysSel)
        Me.Controls.Add(Me.LatLab)
        Me.Controls.Add(Me.LatVal)
        Me.Controls.Add(Me.LonLab)
        Me.Controls.Add(Me.LonVal)
        Me.Controls.Add(Me.XLab)
        Me.Controls.Add(Me.CrdX)
        Me.Controls.Add(Me.YLab)
        Me.Controls.Add(Me.CrdY)
        Me.Controls.Add(Me.BtnGrd)
        Me.Controls.Add(Me.BtnGeo)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjCnvLatLon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Convert Latitude/Longitude"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SysLab As System.Windows.Forms.Label
    Friend WithEvents SysNam As System.Windows.Forms.TextBox
    Friend WithEvents SysSel As System.Windows.Forms.Button
    Friend WithEvents LatLab As System.Windows.Forms.Label
    Friend WithEvents LatVal As System.Windows.Forms.TextBox
    Friend WithEvents LonLab As System.Windows.Forms.Label
    Friend WithEvents LonVal As System.Windows.Forms.TextBox
    Friend WithEvents XLab As System.Windows.Forms.Label
    Friend WithEvents CrdX As System.Windows.Forms.TextBox
    Friend WithEvents YLab As System.Windows.Forms.Label
    Friend WithEvents CrdY As System.Windows.Forms.TextBox
    Friend WithEvents BtnGrd As System.Windows.Forms.Button
    Friend WithEvents BtnGeo As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
