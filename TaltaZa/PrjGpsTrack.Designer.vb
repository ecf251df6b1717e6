<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjGpsTrack
    Inherits System.Windows.Forms.UserControl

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
        Me.PrtLab = New System.Windows.Forms.Label()
        Me.PrtNam = New System.Windows.Forms.TextBox()
        Me.BtnCon = New System.Windows.Forms.Button()
        Me.BtnMrk = New System.Windows.Forms.Button()
        Me.GeoCrd = New System.Windows.Forms.Label()
        Me.DwgCrd = New System.Windows.Forms.Label()
        Me.FixSta = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'PrtLab
        '
        Me.PrtLab.AutoSize = True
        Me.PrtLab.Location = New System.Drawing.Point(6, 9)
        Me.PrtLab.Name = "PrtLab"
        Me.PrtLab.Text = "Port:"
        '
        'PrtNam
        '
        Me.PrtNam.Location = New System.Drawing.Point(50, 6)
        Me.PrtNam.Name = "PrtNam"
        Me.PrtNam.Size = New System.Drawing.Size(154, 20)
        Me.PrtNam.Text = ""
        '
        'BtnCon
        '
        Me.BtnCon.Location = New System.Drawing.Point(6, 32)
        Me.BtnCon.Name = "BtnCon"
        Me.BtnCon.Size = New System.Drawing.Size(96, 23)
        Me.BtnCon.Text = "Connect"
        '
        'BtnMrk
        '
        Me.BtnMrk.Location = New System.Drawing.Point(108, 32)
        Me.BtnMrk.Name = "BtnMrk"
        Me.BtnMrk.Size = New System.Drawing.Size(96, 23)
        Me.BtnMrk.Text = "Mark"
        '
        'GeoCrd
        '
        Me.GeoCrd.Location = New System.Drawing.Point(6, 64)
        Me.GeoCrd.Name = "GeoCrd"
        Me.GeoCrd.Size = New System.Drawing.Size(198, 20)
        Me.GeoCrd.Text = ""
        '
        'DwgCrd
        '
        Me.DwgCrd.Location = New System.Drawing.Point(6, 88)
        Me.DwgCrd.Name = "DwgCrd"
        Me.DwgCrd.Size = New System.Drawing.Size(198, 20)
        Me.DwgCrd.Text = ""
        '
        'FixSta
        '
        Me.FixSta.Location = New System.Drawing.Point(6, 112)
        Me.FixSta.Name = "FixSta"
        Me.FixSta.Size = New System.Drawing.Size(198, 20)
        Me.FixSta.Text = ""
        '
        'PrjGpsTrack
        '
        Me.ClientSize = New System.Drawing.Size(210, 150)
        Me.Controls.Add(Me.PrtLab)
        Me.Controls.Add(Me.PrtNam)
        Me.Controls.Add(Me.BtnCon)
        Me.Controls.Add(Me.BtnMrk)
        Me.Controls.Add(Me.GeoCrd)
        Me.Controls.Add(Me.DwgCrd)
        Me.Controls.Add(Me.FixSta)
        Me.Name = "PrjGpsTrack"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PrtLab As System.Windows.Forms.Label
    Friend WithEvents PrtNam As System.Windows.Forms.TextBox
    Friend WithEvents BtnCon As System.Windows.Forms.Button
    Friend WithEvents BtnMrk As System.Windows.Forms.Button
    Friend WithEvents GeoCrd As System.Windows.Forms.Label
    Friend WithEvents DwgCrd As System.Windows.Forms.Label
    Friend WithEvents FixSta As System.Windows.Forms.Label
End Class
