<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntEditSpread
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
        Me.PntSel = New System.Windows.Forms.Button()
        Me.PntRes = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SprDis = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PntSel
        '
        Me.PntSel.Location = New System.Drawing.Point(12, 12)
        Me.PntSel.Name = "PntSel"
        Me.PntSel.Size = New System.Drawing.Size(120, 23)
        Me.PntSel.TabIndex = 0
        Me.PntSel.Text = "Select Points <"
        '
        'PntRes
        '
        Me.PntRes.AutoSize = True
        Me.PntRes.Location = New System.Drawing.Point(140, 17)
        Me.PntRes.Name = "PntRes"
        Me.PntRes.Text = "(0) Points Selected"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Spread Distance:"
        '
        'SprDis
        '
        Me.SprDis.Location = New System.Drawing.Point(140, 42)
        Me.SprDis.Name = "SprDis"
        Me.SprDis.Size = New System.Drawing.Size(120, 20)
        Me.SprDis.TabIndex = 1
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(126, 78)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 2
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(207, 78)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 3
        Me.Cancel.Text = "Cancel"
        '
        'PntEditSpread
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 113)
        Me.Controls.Add(Me.PntSel)
        Me.Controls.Add(Me.PntRes)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SprDis)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntEditSpread"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Spread Points"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PntSel As System.Windows.Forms.Button
    Friend WithEvents PntRes As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SprDis As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
