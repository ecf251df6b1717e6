<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntConvText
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
        Me.TxtSel = New System.Windows.Forms.Button()
        Me.TxtRes = New System.Windows.Forms.Label()
        Me.TxtElv = New System.Windows.Forms.RadioButton()
        Me.TxtNum = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BegNum = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PntDes = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PntGrp = New System.Windows.Forms.ComboBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtSel
        '
        Me.TxtSel.Location = New System.Drawing.Point(12, 12)
        Me.TxtSel.Name = "TxtSel"
        Me.TxtSel.Size = New System.Drawing.Size(120, 23)
        Me.TxtSel.TabIndex = 0
        Me.TxtSel.Text = "Select Text <"
        '
        'TxtRes
        '
        Me.TxtRes.AutoSize = True
        Me.TxtRes.Location = New System.Drawing.Point(140, 17)
        Me.TxtRes.Name = "TxtRes"
        Me.TxtRes.Text = "(0) Texts Selected"
        '
        'TxtElv
        '
        Me.TxtElv.AutoSize = True
        Me.TxtElv.Location = New System.Drawing.Point(12, 42)
        Me.TxtElv.Name = "TxtElv"
        Me.TxtElv.TabIndex = 1
        Me.TxtElv.Text = "Text Holds Elevations"
        '
        'TxtNum
        '
        Me.TxtNum.AutoSize = True
        Me.TxtNum.Location = New System.Drawing.Point(12, 68)
        Me.TxtNum.Name = "TxtNum"
        Me.TxtNum.TabIndex = 2
        Me.TxtNum.Text = "Text Holds Point Numbers"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 97)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "First Point:"
        '
        'BegNum
        '
        Me.BegNum.Location = New System.Drawing.Point(140, 94)
        Me.BegNum.Name = "BegNum"
        Me.BegNum.Size = New System.Drawing.Size(120, 20)
        Me.BegNum.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 125)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Description:"
        '
        'PntDes
        '
        Me.PntDes.Location = New System.Drawing.Point(140, 122)
        Me.PntDes.Name = "PntDes"
        Me.PntDes.Size = New System.Drawing.Size(120, 20)
        Me.PntDes.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 153)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Point Group:"
        '
        'PntGrp
        '
        Me.PntGrp.Location = New System.Drawing.Point(140, 150)
        Me.PntGrp.Name = "PntGrp"
        Me.PntGrp.Size = New System.Drawing.Size(120, 20)
        Me.PntGrp.TabIndex = 5
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(126, 186)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 6
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(207, 186)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 7
        Me.Cancel.Text = "Cancel"
        '
        'PntConvText
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 221)
        Me.Controls.Add(Me.TxtSel)
        Me.Controls.Add(Me.TxtRes)
        Me.Controls.Add(Me.TxtElv)
        Me.Controls.Add(Me.TxtNum)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BegNum)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.PntDes)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PntGrp)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntConvText"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Convert Text to Points"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtSel As System.Windows.Forms.Button
    Friend WithEvents TxtRes As System.Windows.Forms.Label
    Friend WithEvents TxtElv As System.Windows.Forms.RadioButton
    Friend WithEvents TxtNum As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BegNum As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PntDes As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PntGrp As System.Windows.Forms.ComboBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
