<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntShapeWrite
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PntSrc = New System.Windows.Forms.ComboBox()
        Me.FilSel = New System.Windows.Forms.Button()
        Me.ShpFil = New System.Windows.Forms.Label()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Points:"
        '
        'PntSrc
        '
        Me.PntSrc.Location = New System.Drawing.Point(140, 12)
        Me.PntSrc.Name = "PntSrc"
        Me.PntSrc.Size = New System.Drawing.Size(120, 20)
        Me.PntSrc.TabIndex = 0
        Me.PntSrc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'FilSel
        '
        Me.FilSel.Location = New System.Drawing.Point(12, 40)
        Me.FilSel.Name = "FilSel"
        Me.FilSel.Size = New System.Drawing.Size(120, 23)
        Me.FilSel.TabIndex = 1
        Me.FilSel.Text = "Shapefile ..."
        '
        'ShpFil
        '
        Me.ShpFil.AutoSize = True
        Me.ShpFil.Location = New System.Drawing.Point(140, 45)
        Me.ShpFil.Name = "ShpFil"
        Me.ShpFil.Text = "(None)"
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(186, 78)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 2
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(267, 78)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 3
        Me.Cancel.Text = "Cancel"
        '
        'PntShapeWrite
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 113)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PntSrc)
        Me.Controls.Add(Me.FilSel)
        Me.Controls.Add(Me.ShpFil)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntShapeWrite"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Write Points to Shapefile"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PntSrc As System.Windows.Forms.ComboBox
    Friend WithEvents FilSel As System.Windows.Forms.Button
    Friend WithEvents ShpFil As System.Windows.Forms.Label
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
