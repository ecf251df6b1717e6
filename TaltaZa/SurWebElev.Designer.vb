<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurWebElev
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
        Me.SelAre = New System.Windows.Forms.Button()
        Me.AreStr = New System.Windows.Forms.Label()
        Me.ZomLab = New System.Windows.Forms.Label()
        Me.ZomLev = New System.Windows.Forms.NumericUpDown()
        Me.GrdLab = New System.Windows.Forms.Label()
        Me.GrdSpc = New System.Windows.Forms.TextBox()
        Me.OutSur = New System.Windows.Forms.RadioButton()
        Me.SurNam = New System.Windows.Forms.TextBox()
        Me.OutPts = New System.Windows.Forms.RadioButton()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        CType(Me.ZomLev, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SelAre
        '
        Me.SelAre.Location = New System.Drawing.Point(12, 10)
        Me.SelAre.Name = "SelAre"
        Me.SelAre.Size = New System.Drawing.Size(100, 23)
        Me.SelAre.TabIndex = 0
        Me.SelAre.Text = "Area <"
        '
        'AreStr
        '
        Me.AreStr.AutoSize = True
        Me.AreStr.Location = New System.Drawing.Point(120, 15)
        Me.AreStr.Name = "AreStr"
        Me.AreStr.Text = "(None)"
        '
        'ZomLab
        '
        Me.ZomLab.AutoSize = True
        Me.ZomLab.Location = New System.Drawing.Point(12, 45)
        Me.ZomLab.Name = "ZomLab"
        Me.ZomLab.Text = "Zoom Level:"
        '
        'ZomLev
        '
        Me.ZomLev.Location = New System.Drawing.Point(120, 42)
        Me.ZomLev.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.ZomLev.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ZomLev.Name = "ZomLev"
        Me.ZomLev.Size = New System.Drawing.Size(60, 20)
        Me.ZomLev.TabIndex = 1
        Me.ZomLev.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'GrdLab
        '
        Me.GrdLab.AutoSize = True
        Me.GrdLab.Location = New System.Drawing.Point(12, 75)
        Me.GrdLab.Name = "GrdLab"
        Me.GrdLab.Text = "Grid Spacing:"
        '
        'GrdSpc
        '
        Me.GrdSpc.Location = New System.Drawing.Point(120, 72)
        Me.GrdSpc.Name = "GrdSpc"
        Me.GrdSpc.Size = New System.Drawing.Size(60, 20)
        Me.GrdSpc.TabIndex = 2
        '
        'OutSur
        '
        Me.OutSur.AutoSize = True
        Me.OutSur.Location = New System.Drawing.Point(12, 103)
        Me.OutSur.Name = "OutSur"
        Me.OutSur.TabIndex = 3
        Me.OutSur.Text = "Surface:"
        '
        'SurNam
        '
        Me.SurNam.Location = New System.Drawing.Point(120, 102)
        Me.SurNam.Name = "SurNam"
        Me.SurNam.Size = New System.Drawing.Size(160, 20)
        Me.SurNam.TabIndex = 4
        '
        'OutPts
        '
        Me.OutPts.AutoSize = True
        Me.OutPts.Location = New System.Drawing.Point(12, 130)
        Me.OutPts.Name = "OutPts"
        Me.OutPts.TabIndex = 5
        Me.OutPts.Text = "Points"
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(124, 160)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 6
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(205, 160)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 7
        Me.Cancel.Text = "Cancel"
        '
        'SurWebElev
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(292, 195)
        Me.Controls.Add(Me.SelAre)
        Me.Controls.Add(Me.AreStr)
        Me.Controls.Add(Me.ZomLab)
        Me.Controls.Add(Me.ZomLev)
        Me.Controls.Add(Me.GrdLab)
        Me.Controls.Add(Me.GrdSpc)
        Me.Controls.Add(Me.OutSur)
        Me.Controls.Add(Me.SurNam)
        Me.Controls.Add(Me.OutPts)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurWebElev"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Web Elevation Surface"
        CType(Me.ZomLev, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SelAre As System.Windows.Forms.Button
    Friend WithEvents AreStr As System.Windows.Forms.Label
    Friend WithEvents ZomLab As System.Windows.Forms.Label
    Friend WithEvents ZomLev As System.Windows.Forms.NumericUpDown
    Friend WithEvents GrdLab As System.Windows.Forms.Label
    Friend WithEvents GrdSpc As System.Windows.Forms.TextBox
    Friend WithEvents OutSur As System.Windows.Forms.RadioButton
    Friend WithEvents SurNam As System.Windows.Forms.TextBox
    Friend WithEvents OutPts As System.Windows.Forms.RadioButton
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
