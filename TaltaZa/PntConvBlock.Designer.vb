<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntConvBlock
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
        Me.BlkSel = New System.Windows.Forms.Button()
        Me.BlkRes = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NumTag = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DesTag = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ElvTag = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BegNum = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PntGrp = New System.Windows.Forms.ComboBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'BlkSel
        '
        Me.BlkSel.Location = New System.Drawing.Point(12, 12)
        Me.BlkSel.Name = "BlkSel"
        Me.BlkSel.Size = New System.Drawing.Size(120, 23)
        Me.BlkSel.TabIndex = 0
        Me.BlkSel.Text = "Select Blocks <"
        '
        'BlkRes
        '
        Me.BlkRes.AutoSize = True
        Me.BlkRes.Location = New System.Drawing.Point(140, 17)
        Me.BlkRes.Name = "BlkRes"
        Me.BlkRes.Text = "(0) Blocks Selected"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Number Tag:"
        '
        'NumTag
        '
        Me.NumTag.Location = New System.Drawing.Point(140, 42)
        Me.NumTag.Name = "NumTag"
        Me.NumTag.Size = New System.Drawing.Size(120, 20)
        Me.NumTag.TabIndex = 1
        Me.NumTag.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Description Tag:"
        '
        'DesTag
        '
        Me.DesTag.Location = New System.Drawing.Point(140, 70)
        Me.DesTag.Name = "DesTag"
        Me.DesTag.Size = New System.Drawing.Size(120, 20)
        Me.DesTag.TabIndex = 2
        Me.DesTag.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 101)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Elevation Tag:"
        '
        'ElvTag
        '
        Me.ElvTag.Location = New System.Drawing.Point(140, 98)
        Me.ElvTag.Name = "ElvTag"
        Me.ElvTag.Size = New System.Drawing.Size(120, 20)
        Me.ElvTag.TabIndex = 3
        Me.ElvTag.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 129)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "First Point:"
        '
        'BegNum
        '
        Me.BegNum.Location = New System.Drawing.Point(140, 126)
        Me.BegNum.Name = "BegNum"
        Me.BegNum.Size = New System.Drawing.Size(120, 20)
        Me.BegNum.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 157)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Point Group:"
        '
        'PntGrp
        '
        Me.PntGrp.Location = New System.Drawing.Point(140, 154)
        Me.PntGrp.Name = "PntGrp"
        Me.PntGrp.Size = New System.Drawing.Size(120, 20)
        Me.PntGrp.TabIndex = 5
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(126, 190)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 6
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(207, 190)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 7
        Me.Cancel.Text = "Cancel"
        '
        'PntConvBlock
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 225)
        Me.Controls.Add(Me.BlkSel)
        Me.Controls.Add(Me.BlkRes)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumTag)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DesTag)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ElvTag)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.BegNum)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PntGrp)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntConvBlock"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Convert Blocks to Points"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BlkSel As System.Windows.Forms.Button
    Friend WithEvents BlkRes As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumTag As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DesTag As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ElvTag As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BegNum As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PntGrp As System.Windows.Forms.ComboBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
