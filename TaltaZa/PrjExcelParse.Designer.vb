<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjExcelParse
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
        Me.FilLab = New System.Windows.Forms.Label()
        Me.XlsFil = New System.Windows.Forms.TextBox()
        Me.ShtLab = New System.Windows.Forms.Label()
        Me.ShtNam = New System.Windows.Forms.TextBox()
        Me.SysLab = New System.Windows.Forms.Label()
        Me.SrcSys = New System.Windows.Forms.TextBox()
        Me.SysSel = New System.Windows.Forms.Button()
        Me.ColLab = New System.Windows.Forms.Label()
        Me.ColMap = New System.Windows.Forms.TextBox()
        Me.BtnPrc = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FilLab
        '
        Me.FilLab.AutoSize = True
        Me.FilLab.Location = New System.Drawing.Point(12, 15)
        Me.FilLab.Name = "FilLab"
        Me.FilLab.Text = "File:"
        '
        'XlsFil
        '
        Me.XlsFil.Location = New System.Drawing.Point(90, 12)
        Me.XlsFil.Name = "XlsFil"
        Me.XlsFil.Size = New System.Drawing.Size(256, 20)
        Me.XlsFil.Text = ""
        '
        'ShtLab
        '
        Me.ShtLab.AutoSize = True
        Me.ShtLab.Location = New System.Drawing.Point(12, 43)
        Me.ShtLab.Name = "ShtLab"
        Me.ShtLab.Text = "Sheet:"
        '
        'ShtNam
        '
        Me.ShtNam.Location = New System.Drawing.Point(90, 40)
        Me.ShtNam.Name = "ShtNam"
        Me.ShtNam.Size = New System.Drawing.Size(256, 20)
        Me.ShtNam.Text = ""
        '
        'SysLab
        '
        Me.SysLab.AutoSize = True
        Me.SysLab.Location = New System.Drawing.Point(12, 71)
        Me.SysLab.Name = "SysLab"
        Me.SysLab.Text = "System:"
        '
        'SrcSys
        '
        Me.SrcSys.Location = New System.Drawing.Point(90, 68)
        Me.SrcSys.Name = "SrcSys"
        Me.SrcSys.Size = New System.Drawing.Size(220, 20)
        Me.SrcSys.Text = ""
        '
        'SysSel
        '
        Me.SysSel.Location = New System.Drawing.Point(316, 67)
        Me.SysSel.Name = "SysSel"
        Me.SysSel.Size = New System.Drawing.Size(30, 22)
        Me.SysSel.Text = "..."
        '
        'ColLab
        '
        Me.ColLab.AutoSize = True
        Me.ColLab.Location = New System.Drawing.Point(12, 99)
        Me.ColLab.Name = "ColLab"
        Me.ColLab.Text = "Columns:"
        '
        'ColMap
        '
        Me.ColMap.Location = New System.Drawing.Point(90, 96)
        Me.ColMap.Name = "ColMap"
        Me.ColMap.Size = New System.Drawing.Size(256, 20)
        Me.ColMap.Text = ""
        '
        'BtnPrc
        '
        Me.BtnPrc.Location = New System.Drawing.Point(190, 156)
        Me.BtnPrc.Name = "BtnPrc"
        Me.BtnPrc.Size = New System.Drawing.Size(75, 23)
        Me.BtnPrc.Text = "Process"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(271, 156)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Cancel"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjExcelParse
        '
        Me.AcceptButton = Me.BtnPrc
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(360, 190)
        Me.Controls.Add(Me.FilLab)
        Me.Controls.Add(Me.XlsFil)
        Me.Controls.Add(Me.ShtLab)
        Me.Controls.Add(Me.ShtNam)
        Me.Controls.Add(Me.SysLab)
        Me.Controls.Add(Me.SrcSys)
        Me.Controls.Add(Me.SysSel)
        Me.Controls.Add(Me.ColLab)
        Me.Controls.Add(Me.ColMap)
        Me.Controls.Add(Me.BtnPrc)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjExcelParse"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Worksheet Coordinates"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilLab As System.Windows.Forms.Label
    Friend WithEvents XlsFil As System.Windows.Forms.TextBox
    Friend WithEvents ShtLab As System.Windows.Forms.Label
    Friend WithEvents ShtNam As System.Windows.Forms.TextBox
    Friend WithEvents SysLab As System.Windows.Forms.Label
    Friend WithEvents SrcSys As System.Windows.Forms.TextBox
    Friend WithEvents SysSel As System.Windows.Forms.Button
    Friend WithEvents ColLab As System.Windows.Forms.Label
    Friend WithEvents ColMap As System.Windows.Forms.TextBox
    Friend WithEvents BtnPrc As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
