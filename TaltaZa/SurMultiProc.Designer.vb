<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurMultiProc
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
        Me.OneLab = New System.Windows.Forms.Label()
        Me.OneNam = New System.Windows.Forms.ComboBox()
        Me.TwoLab = New System.Windows.Forms.Label()
        Me.TwoNam = New System.Windows.Forms.ComboBox()
        Me.MthLab = New System.Windows.Forms.Label()
        Me.PrcMth = New System.Windows.Forms.ComboBox()
        Me.NewLab = New System.Windows.Forms.Label()
        Me.NewNam = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'OneLab
        '
        Me.OneLab.AutoSize = True
        Me.OneLab.Location = New System.Drawing.Point(12, 15)
        Me.OneLab.Name = "OneLab"
        Me.OneLab.Text = "First Surface:"
        '
        'OneNam
        '
        Me.OneNam.Location = New System.Drawing.Point(120, 12)
        Me.OneNam.Name = "OneNam"
        Me.OneNam.Size = New System.Drawing.Size(200, 21)
        Me.OneNam.TabIndex = 0
        Me.OneNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'TwoLab
        '
        Me.TwoLab.AutoSize = True
        Me.TwoLab.Location = New System.Drawing.Point(12, 45)
        Me.TwoLab.Name = "TwoLab"
        Me.TwoLab.Text = "Second Surface:"
        '
        'TwoNam
        '
        Me.TwoNam.Location = New System.Drawing.Point(120, 42)
        Me.TwoNam.Name = "TwoNam"
        Me.TwoNam.Size = New System.Drawing.Size(200, 21)
        Me.TwoNam.TabIndex = 1
        Me.TwoNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'MthLab
        '
        Me.MthLab.AutoSize = True
        Me.MthLab.Location = New System.Drawing.Point(12, 75)
        Me.MthLab.Name = "MthLab"
        Me.MthLab.Text = "Process:"
        '
        'PrcMth
        '
        Me.PrcMth.Location = New System.Drawing.Point(120, 72)
        Me.PrcMth.Name = "PrcMth"
        Me.PrcMth.Size = New System.Drawing.Size(200, 21)
        Me.PrcMth.TabIndex = 2
        Me.PrcMth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PrcMth.Items.AddRange(New Object() {"Merge (Second Over First)", "Minimum", "Maximum"})
        '
        'NewLab
        '
        Me.NewLab.AutoSize = True
        Me.NewLab.Location = New System.Drawing.Point(12, 105)
        Me.NewLab.Name = "NewLab"
        Me.NewLab.Text = "New Surface:"
        '
        'NewNam
        '
        Me.NewNam.Location = New System.Drawing.Point(120, 102)
        Me.NewNam.Name = "NewNam"
        Me.NewNam.Size = New System.Drawing.Size(200, 20)
        Me.NewNam.TabIndex = 3
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(164, 140)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 4
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(245, 140)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 5
        Me.Cancel.Text = "Cancel"
        '
        'SurMultiProc
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 175)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.NewNam)
        Me.Controls.Add(Me.NewLab)
        Me.Controls.Add(Me.PrcMth)
        Me.Controls.Add(Me.MthLab)
        Me.Controls.Add(Me.TwoNam)
        Me.Controls.Add(Me.TwoLab)
        Me.Controls.Add(Me.OneNam)
        Me.Controls.Add(Me.OneLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurMultiProc"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Combine Surfaces"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents OneLab As System.Windows.Forms.Label
    Friend WithEvents OneNam As System.Windows.Forms.ComboBox
    Friend WithEvents TwoLab As System.Windows.Forms.Label
    Friend WithEvents TwoNam As System.Windows.Forms.ComboBox
    Friend WithEvents MthLab As System.Windows.Forms.Label
    Friend WithEvents PrcMth As System.Windows.Forms.ComboBox
    Friend WithEvents NewLab As System.Windows.Forms.Label
    Friend WithEvents NewNam As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
