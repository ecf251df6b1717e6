<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurVolumes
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
        Me.BasLab = New System.Windows.Forms.Label()
        Me.BasNam = New System.Windows.Forms.ComboBox()
        Me.CmpSur = New System.Windows.Forms.RadioButton()
        Me.CmpNam = New System.Windows.Forms.ComboBox()
        Me.CmpElv = New System.Windows.Forms.RadioButton()
        Me.ElvVal = New System.Windows.Forms.TextBox()
        Me.BndUse = New System.Windows.Forms.CheckBox()
        Me.SelBnd = New System.Windows.Forms.Button()
        Me.BndStr = New System.Windows.Forms.Label()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'BasLab
        '
        Me.BasLab.AutoSize = True
        Me.BasLab.Location = New System.Drawing.Point(12, 15)
        Me.BasLab.Name = "BasLab"
        Me.BasLab.Text = "Base Surface:"
        '
        'BasNam
        '
        Me.BasNam.Location = New System.Drawing.Point(120, 12)
        Me.BasNam.Name = "BasNam"
        Me.BasNam.Size = New System.Drawing.Size(200, 21)
        Me.BasNam.TabIndex = 0
        '
        'CmpSur
        '
        Me.CmpSur.AutoSize = True
        Me.CmpSur.Location = New System.Drawing.Point(12, 43)
        Me.CmpSur.Name = "CmpSur"
        Me.CmpSur.TabIndex = 1
        Me.CmpSur.Text = "Surface:"
        '
        'CmpNam
        '
        Me.CmpNam.Location = New System.Drawing.Point(120, 42)
        Me.CmpNam.Name = "CmpNam"
        Me.CmpNam.Size = New System.Drawing.Size(200, 21)
        Me.CmpNam.TabIndex = 2
        '
        'CmpElv
        '
        Me.CmpElv.AutoSize = True
        Me.CmpElv.Location = New System.Drawing.Point(12, 73)
        Me.CmpElv.Name = "CmpElv"
        Me.CmpElv.TabIndex = 3
        Me.CmpElv.Text = "Elevation:"
        '
        'ElvVal
        '
        Me.ElvVal.Location = New System.Drawing.Point(120, 72)
        Me.ElvVal.Name = "ElvVal"
        Me.ElvVal.Size = New System.Drawing.Size(100, 20)
        Me.ElvVal.TabIndex = 4
        '
        'BndUse
        '
        Me.BndUse.AutoSize = True
        Me.BndUse.Location = New System.Drawing.Point(12, 103)
        Me.BndUse.Name = "BndUse"
        Me.BndUse.TabIndex = 5
        Me.BndUse.Text = "Inside Boundary"
        '
        'SelBnd
        '
        Me.SelBnd.Location = New System.Drawing.Point(120, 100)
        Me.SelBnd.Name = "SelBnd"
        Me.SelBnd.Size = New System.Drawing.Size(75, 23)
        Me.SelBnd.TabIndex = 6
        Me.SelBnd.Text = "Select <"
        '
        'BndStr
        '
        Me.BndStr.AutoSize = True
        Me.BndStr.Location = New System.Drawing.Point(205, 105)
        Me.BndStr.Name = "BndStr"
        Me.BndStr.Text = "(0) Vertices"
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(164, 136)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 7
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(245, 136)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 8
        Me.Cancel.Text = "Cancel"
        '
        'SurVolumes
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(332, 171)
        Me.Controls.Add(Me.BasLab)
        Me.Controls.Add(Me.BasNam)
        Me.Controls.Add(Me.CmpSur)
        Me.Controls.Add(Me.CmpNam)
        Me.Controls.Add(Me.CmpElv)
        Me.Controls.Add(Me.ElvVal)
        Me.Controls.Add(Me.BndUse)
        Me.Controls.Add(Me.SelBnd)
        Me.Controls.Add(Me.BndStr)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurVolumes"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Surface Volumes"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BasLab As System.Windows.Forms.Label
    Friend WithEvents BasNam As System.Windows.Forms.ComboBox
    Friend WithEvents CmpSur As System.Windows.Forms.RadioButton
    Friend WithEvents CmpNam As System.Windows.Forms.ComboBox
    Friend WithEvents CmpElv As System.Windows.Forms.RadioButton
    Friend WithEvents ElvVal As System.Windows.Forms.TextBox
    Friend WithEvents BndUse As System.Windows.Forms.CheckBox
    Friend WithEvents SelBnd As System.Windows.Forms.Button
    Friend WithEvents BndStr As System.Windows.Forms.Label
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
