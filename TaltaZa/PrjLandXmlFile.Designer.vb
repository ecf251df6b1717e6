<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjLandXmlFile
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
        Me.XmlFil = New System.Windows.Forms.TextBox()
        Me.IncPnt = New System.Windows.Forms.CheckBox()
        Me.IncSur = New System.Windows.Forms.CheckBox()
        Me.IncAli = New System.Windows.Forms.CheckBox()
        Me.SysLab = New System.Windows.Forms.Label()
        Me.XmlSys = New System.Windows.Forms.TextBox()
        Me.SysSel = New System.Windows.Forms.Button()
        Me.BtnImp = New System.Windows.Forms.Button()
        Me.BtnExp = New System.Windows.Forms.Button()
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
        'XmlFil
        '
        Me.XmlFil.Location = New System.Drawing.Point(70, 12)
        Me.XmlFil.Name = "XmlFil"
        Me.XmlFil.Size = New System.Drawing.Size(276, 20)
        Me.XmlFil.Text = ""
        '
        'IncPnt
        '
        Me.IncPnt.AutoSize = True
        Me.IncPnt.Location = New System.Drawing.Point(70, 42)
        Me.IncPnt.Name = "IncPnt"
        Me.IncPnt.Text = "Points"
        '
        'IncSur
        '
        Me.IncSur.AutoSize = True
        Me.IncSur.Location = New System.Drawing.Point(150, 42)
        Me.IncSur.Name = "IncSur"
        Me.IncSur.Text = "Surfaces"
        '
        'IncAli
        '
        Me.IncAli.AutoSize = True
        Me.IncAli.Location = New System.Drawing.Point(240, 42)
        Me.IncAli.Name = "IncAli"
        Me.IncAli.Text = "Alignments"
        '
        'SysLab
        '
        Me.SysLab.AutoSize = True
        Me.SysLab.Location = New System.Drawing.Point(12, 71)
        Me.SysLab.Name = "SysLab"
        Me.SysLab.Text = "System:"
        '
        'XmlSys
        '
        Me.XmlSys.Location = New System.Drawing.Point(70, 68)
        Me.XmlSys.Name = "XmlSys"
        Me.XmlSys.Size = New System.Drawing.Size(240, 20)
        Me.XmlSys.Text = ""
        '
        'SysSel
        '
        Me.SysSel.Location = New System.Drawing.Point(316, 67)
        Me.SysSel.Name = "SysSel"
        Me.SysSel.Size = New System.Drawing.Size(30, 22)
        Me.SysSel.Text = "..."
        '
        'BtnImp
        '
        Me.BtnImp.Location = New System.Drawing.Point(109, 96)
        Me.BtnImp.Name = "BtnImp"
        Me.BtnImp.Size = New System.Drawing.Size(75, 23)
        Me.BtnImp.Text = "Import"
        '
        'BtnExp
        '
        Me.BtnExp.Location = New System.Drawing.Point(190, 96)
        Me.BtnExp.Name = "BtnExp"
        Me.BtnExp.Size = New System.Drawing.Size(75, 23)
        Me.BtnExp.Text = "Export"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(271, 96)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Close"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjLandXmlFile
        '
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(360, 130)
        Me.Controls.Add(Me.FilLab)
        Me.Controls.Add(Me.XmlFil)
        Me.Controls.Add(Me.IncPnt)
        Me.Controls.Add(Me.IncSur)
        Me.Controls.Add(Me.IncAli)
        Me.Controls.Add(Me.SysLab)
        Me.Controls.Add(Me.XmlSys)
        Me.Controls.Add(Me.SysSel)
        Me.Controls.Add(Me.BtnImp)
        Me.Controls.Add(Me.BtnExp)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjLandXmlFile"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "LandXML File"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilLab As System.Windows.Forms.Label
    Friend WithEvents XmlFil As System.Windows.Forms.TextBox
    Friend WithEvents IncPnt As System.Windows.Forms.CheckBox
    Friend WithEvents IncSur As System.Windows.Forms.CheckBox
    Friend WithEvents IncAli As System.Windows.Forms.CheckBox
    Friend WithEvents SysLab As System.Windows.Forms.Label
    Friend WithEvents XmlSys As System.Windows.Forms.TextBox
    Friend WithEvents SysSel As System.Windows.Forms.Button
    Friend WithEvents BtnImp As System.Windows.Forms.Button
    Friend WithEvents BtnExp As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
