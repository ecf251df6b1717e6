<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjAltGrid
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
        Me.IntLab = New System.Windows.Forms.Label()
        Me.GrdInt = New System.Windows.Forms.TextBox()
        Me.LayLab = New System.Windows.Forms.Label()
        Me.LayNam = New System.Windows.Forms.TextBox()
        Me.BtnDrw = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'IntLab
        '
        Me.IntLab.AutoSize = True
        Me.IntLab.Location = New System.Drawing.Point(12, 15)
        Me.IntLab.Name = "IntLab"
        Me.IntLab.Text = "Interval:"
        '
        'GrdInt
        '
        Me.GrdInt.Location = New System.Drawing.Point(90, 12)
        Me.GrdInt.Name = "GrdInt"
        Me.GrdInt.Size = New System.Drawing.Size(196, 20)
        Me.GrdInt.Text = ""
        '
        'LayLab
        '
        Me.LayLab.AutoSize = True
        Me.LayLab.Location = New System.Drawing.Point(12, 43)
        Me.LayLab.Name = "LayLab"
        Me.LayLab.Text = "Layer:"
        '
        'LayNam
        '
        Me.LayNam.Location = New System.Drawing.Point(90, 40)
        Me.LayNam.Name = "LayNam"
        Me.LayNam.Size = New System.Drawing.Size(196, 20)
        Me.LayNam.Text = ""
        '
        'BtnDrw
        '
        Me.BtnDrw.Location = New System.Drawing.Point(130, 76)
        Me.BtnDrw.Name = "BtnDrw"
        Me.BtnDrw.Size = New System.Drawing.Size(75, 23)
        Me.BtnDrw.Text = "Draw"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(211, 76)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Cancel"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjAltGrid
        '
        Me.AcceptButton = Me.BtnDrw
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(300, 110)
        Me.Controls.Add(Me.IntLab)
        Me.Controls.Add(Me.GrdInt)
        Me.Controls.Add(Me.LayLab)
        Me.Controls.Add(Me.LayNam)
        Me.Controls.Add(Me.BtnDrw)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjAltGrid"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Alternate System Grid"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents IntLab As System.Windows.Forms.Label
    Friend WithEvents GrdInt As System.Windows.Forms.TextBox
    Friend WithEvents LayLab As System.Windows.Forms.Label
    Friend WithEvents LayNam As System.Windows.Forms.TextBox
    Friend WithEvents BtnDrw As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
End Class
