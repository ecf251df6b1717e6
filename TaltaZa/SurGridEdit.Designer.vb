<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurGridEdit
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
        Me.GrdFil = New System.Windows.Forms.TextBox()
        Me.GrdBrw = New System.Windows.Forms.Button()
        Me.SelBnd = New System.Windows.Forms.Button()
        Me.BndStr = New System.Windows.Forms.Label()
        Me.MthLab = New System.Windows.Forms.Label()
        Me.EdtMth = New System.Windows.Forms.ComboBox()
        Me.ElvLab = New System.Windows.Forms.Label()
        Me.ElvVal = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FilLab
        '
        Me.FilLab.AutoSize = True
        Me.FilLab.Location = New System.Drawing.Point(12, 15)
        Me.FilLab.Name = "FilLab"
        Me.FilLab.Text = "Grid File:"
        '
        'GrdFil
        '
        Me.GrdFil.Location = New System.Drawing.Point(120, 12)
        Me.GrdFil.Name = "GrdFil"
        Me.GrdFil.Size = New System.Drawing.Size(200, 20)
        Me.GrdFil.TabIndex = 0
        '
        'GrdBrw
        '
        Me.GrdBrw.Location = New System.Drawing.Point(326, 11)
        Me.GrdBrw.Name = "GrdBrw"
        Me.GrdBrw.Size = New System.Drawing.Size(30, 23)
        Me.GrdBrw.TabIndex = 1
        Me.GrdBrw.Text = "..."
        '
        'SelBnd
        '
        Me.SelBnd.Location = New System.Drawing.Point(12, 42)
        Me.SelBnd.Name = "SelBnd"
        Me.SelBnd.Size = New System.Drawing.Size(100, 23)
        Me.SelBnd.TabIndex = 2
        Me.SelBnd.Text = "Boundary <"
        '
        'BndStr
        '
        Me.BndStr.AutoSize = True
        Me.BndStr.Location = New System.Drawing.Point(120, 47)
        Me.BndStr.Name = "BndStr"
        Me.BndStr.Text = "(All Nodes)"
        '
        'MthLab
        '
        Me.MthLab.AutoSize = True
        Me.MthLab.Location = New System.Drawing.Point(12, 75)
        Me.MthLab.Name = "MthLab"
        Me.MthLab.Text = "Edit:"
        '
        'EdtMth
        '
        Me.EdtMth.Location = New System.Drawing.Point(120, 72)
        Me.EdtMth.Name = "EdtMth"
        Me.EdtMth.Size = New System.Drawing.Size(200, 21)
        Me.EdtMth.TabIndex = 3
        Me.EdtMth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EdtMth.Items.AddRange(New Object() {"Set Elevation", "Raise/Lower"})
        '
        'ElvLab
        '
        Me.ElvLab.AutoSize = True
        Me.ElvLab.Location = New System.Drawing.Point(12, 105)
        Me.ElvLab.Name = "ElvLab"
        Me.ElvLab.Text = "Value:"
        '
        'ElvVal
        '
        Me.ElvVal.Location = New System.Drawing.Point(120, 102)
        Me.ElvVal.Name = "ElvVal"
        Me.ElvVal.Size = New System.Drawing.Size(100, 20)
        Me.ElvVal.TabIndex = 4
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(200, 140)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 5
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(281, 140)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 6
        Me.Cancel.Text = "Cancel"
        '
        'SurGridEdit
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(368, 175)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.ElvVal)
        Me.Controls.Add(Me.ElvLab)
        Me.Controls.Add(Me.EdtMth)
        Me.Controls.Add(Me.MthLab)
        Me.Controls.Add(Me.BndStr)
        Me.Controls.Add(Me.SelBnd)
        Me.Controls.Add(Me.GrdBrw)
        Me.Controls.Add(Me.GrdFil)
        Me.Controls.Add(Me.FilLab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SurGridEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Grid Surface"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents FilLab As System.Windows.Forms.Label
    Friend WithEvents GrdFil As System.Windows.Forms.TextBox
    Friend WithEvents GrdBrw As System.Windows.Forms.Button
    Friend WithEvents SelBnd As System.Windows.Forms.Button
    Friend WithEvents BndStr As System.Windows.Forms.Label
    Friend WithEvents MthLab As System.Windows.Forms.Label
    Friend WithEvents EdtMth As System.Windows.Forms.ComboBox
    Friend WithEvents ElvLab As System.Windows.Forms.Label
    Friend WithEvents ElvVal As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

End Class
