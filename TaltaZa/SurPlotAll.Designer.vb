<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurPlotAll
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
        Me.DrwTin = New System.Windows.Forms.CheckBox()
        Me.DrwBnd = New System.Windows.Forms.CheckBox()
        Me.DrwCon = New System.Windows.Forms.CheckBox()
        Me.IntLab = New System.Windows.Forms.Label()
        Me.ConInt = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DrwTin
        '
        Me.DrwTin.AutoSize = True
        Me.DrwTin.Location = New System.Drawing.Point(12, 12)
        Me.DrwTin.Name = "DrwTin"
        Me.DrwTin.TabIndex = 0
        Me.DrwTin.Text = "Triangles (Faces)"
        '
        'DrwBnd
        '
        Me.DrwBnd.AutoSize = True
        Me.DrwBnd.Location = New System.Drawing.Point(12, 37)
        Me.DrwBnd.Name = "DrwBnd"
        Me.DrwBnd.TabIndex = 1
        Me.DrwBnd.Text = "Boundaries"
        '
        'DrwCon
        '
        Me.DrwCon.AutoSize = True
        Me.DrwCon.Location = New System.Drawing.Point(12, 62)
        Me.DrwCon.Name = "DrwCon"
        Me.DrwCon.TabIndex = 2
        Me.DrwCon.Text = "Contours"
        '
        'IntLab
        '
        Me.IntLab.AutoSize = True
        Me.IntLab.Location = New System.Drawing.Point(12, 92)
        Me.IntLab.Name = "IntLab"
        Me.IntLab.Text = "Interval (Minor):"
        '
        'ConInt
        '
        Me.ConInt.Location = New System.Drawing.Point(120, 89)
        Me.ConInt.Name = "ConInt"
        Me.ConInt.Size = New System.Drawing.Size(100, 20)
        Me.ConInt.TabIndex = 3
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(164, 125)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 4
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(245, 125)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 5
        Me.Cancel.Text = "Cancel"
        '
        'SurPlotAll
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 160)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.ConInt)
        Me.Controls.Add(Me.IntLab)
        Me.Controls.Add(Me.DrwCon)
        Me.Controls.Add(Me.DrwBnd)
        Me.Controls.Add(Me.DrwTin)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurPlotAll"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Draw All Surfaces"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DrwTin As System.Windows.Forms.CheckBox
    Friend WithEvents DrwBnd As System.Windows.Forms.CheckBox
    Friend WithEvents DrwCon As System.Windows.Forms.CheckBox
    Friend WithEvents IntLab As System.Windows.Forms.Label
    Friend WithEvents ConInt As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
