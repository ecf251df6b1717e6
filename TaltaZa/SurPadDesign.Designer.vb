<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurPadDesign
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
        Me.SurLab = New System.Windows.Forms.Label()
        Me.SurNam = New System.Windows.Forms.ComboBox()
        Me.SelPad = New System.Windows.Forms.Button()
        Me.PadStr = New System.Windows.Forms.Label()
        Me.ElvLab = New System.Windows.Forms.Label()
        Me.PadElv = New System.Windows.Forms.TextBox()
        Me.CutLab = New System.Windows.Forms.Label()
        Me.CutSlp = New System.Windows.Forms.TextBox()
        Me.FilLab = New System.Windows.Forms.Label()
        Me.FilSlp = New System.Windows.Forms.TextBox()
        Me.NewLab = New System.Windows.Forms.Label()
        Me.NewNam = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SurLab
        '
        Me.SurLab.AutoSize = True
        Me.SurLab.Location = New System.Drawing.Point(12, 15)
        Me.SurLab.Name = "SurLab"
        Me.SurLab.Text = "Ground Surface:"
        '
        'SurNam
        '
        Me.SurNam.Location = New System.Drawing.Point(120, 12)
        Me.SurNam.Name = "SurNam"
        Me.SurNam.Size = New System.Drawing.Size(200, 21)
        Me.SurNam.TabIndex = 0
        Me.SurNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'SelPad
        '
        Me.SelPad.Location = New System.Drawing.Point(12, 42)
        Me.SelPad.Name = "SelPad"
        Me.SelPad.Size = New System.Drawing.Size(100, 23)
        Me.SelPad.TabIndex = 1
        Me.SelPad.Text = "Pad Outline <"
        '
        'PadStr
        '
        Me.PadStr.AutoSize = True
        Me.PadStr.Location = New System.Drawing.Point(120, 47)
        Me.PadStr.Name = "PadStr"
        Me.PadStr.Text = "(None)"
        '
        'ElvLab
        '
        Me.ElvLab.AutoSize = True
        Me.ElvLab.Location = New System.Drawing.Point(12, 75)
        Me.ElvLab.Name = "ElvLab"
        Me.ElvLab.Text = "Pad Elevation:"
        '
        'PadElv
        '
        Me.PadElv.Location = New System.Drawing.Point(120, 72)
        Me.PadElv.Name = "PadElv"
        Me.PadElv.Size = New System.Drawing.Size(100, 20)
        Me.PadElv.TabIndex = 2
        '
        'CutLab
        '
        Me.CutLab.AutoSize = True
        Me.CutLab.Location = New System.Drawing.Point(12, 105)
        Me.CutLab.Name = "CutLab"
        Me.CutLab.Text = "Cut Slope (H:1):"
        '
        'CutSlp
        '
        Me.CutSlp.Location = New System.Drawing.Point(120, 102)
        Me.CutSlp.Name = "CutSlp"
        Me.CutSlp.Size = New System.Drawing.Size(100, 20)
        Me.CutSlp.TabIndex = 3
        '
        'FilLab
        '
        Me.FilLab.AutoSize = True
        Me.FilLab.Location = New System.Drawing.Point(12, 135)
        Me.FilLab.Name = "FilLab"
        Me.FilLab.Text = "Fill Slope (H:1):"
        '
        'FilSlp
        '
        Me.FilSlp.Location = New System.Drawing.Point(120, 132)
        Me.FilSlp.Name = "FilSlp"
        Me.FilSlp.Size = New System.Drawing.Size(100, 20)
        Me.FilSlp.TabIndex = 4
        '
        'NewLab
        '
        Me.NewLab.AutoSize = True
        Me.NewLab.Location = New System.Drawing.Point(12, 165)
        Me.NewLab.Name = "NewLab"
        Me.NewLab.Text = "Pad Surface:"
        '
        'NewNam
        '
        Me.NewNam.Location = New System.Drawing.Point(120, 162)
        Me.NewNam.Name = "NewNam"
        Me.NewNam.Size = New System.Drawing.Size(200, 20)
        Me.NewNam.TabIndex = 5
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(164, 200)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 6
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(245, 200)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 7
        Me.Cancel.Text = "Cancel"
        '
        'SurPadDesign
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 235)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.NewNam)
        Me.Controls.Add(Me.NewLab)
        Me.Controls.Add(Me.FilSlp)
        Me.Controls.Add(Me.FilLab)
        Me.Controls.Add(Me.CutSlp)
        Me.Controls.Add(Me.CutLab)
        Me.Controls.Add(Me.PadElv)
        Me.Controls.Add(Me.ElvLab)
        Me.Controls.Add(Me.PadStr)
        Me.Controls.Add(Me.SelPad)
        Me.Controls.Add(Me.SurNam)
        Me.Controls.Add(Me.SurLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurPadDesign"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pad Design"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SurLab As System.Windows.Forms.Label
    Friend WithEvents SurNam As System.Windows.Forms.ComboBox
    Friend WithEvents SelPad As System.Windows.Forms.Button
    Friend WithEvents PadStr As System.Windows.Forms.Label
    Friend WithEvents ElvLab As System.Windows.Forms.Label
    Friend WithEvents PadElv As System.Windows.Forms.TextBox
    Friend WithEvents CutLab As System.Windows.Forms.Label
    Friend WithEvents CutSlp As System.Windows.Forms.TextBox
    Friend WithEvents FilLab As System.Windows.Forms.Label
    Friend WithEvents FilSlp As System.Windows.Forms.TextBox
    Friend WithEvents NewLab As System.Windows.Forms.Label
    Friend WithEvents NewNam As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
