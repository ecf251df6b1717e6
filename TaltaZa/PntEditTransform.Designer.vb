<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntEditTransform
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
        Me.TrnVal = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BasPnt = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RotAng = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SclFac = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MovX = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.MovY = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.MovZ = New System.Windows.Forms.TextBox()
        Me.TrnPts = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SrcOne = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.SrcTwo = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DstOne = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.DstTwo = New System.Windows.Forms.TextBox()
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
        'TrnVal
        '
        Me.TrnVal.AutoSize = True
        Me.TrnVal.Location = New System.Drawing.Point(12, 42)
        Me.TrnVal.Name = "TrnVal"
        Me.TrnVal.TabIndex = 1
        Me.TrnVal.Text = "By Values"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 71)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Base Point:"
        '
        'BasPnt
        '
        Me.BasPnt.Location = New System.Drawing.Point(140, 68)
        Me.BasPnt.Name = "BasPnt"
        Me.BasPnt.Size = New System.Drawing.Size(120, 20)
        Me.BasPnt.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 99)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Rotation:"
        '
        'RotAng
        '
        Me.RotAng.Location = New System.Drawing.Point(140, 96)
        Me.RotAng.Name = "RotAng"
        Me.RotAng.Size = New System.Drawing.Size(120, 20)
        Me.RotAng.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 127)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Scale:"
        '
        'SclFac
        '
        Me.SclFac.Location = New System.Drawing.Point(140, 124)
        Me.SclFac.Name = "SclFac"
        Me.SclFac.Size = New System.Drawing.Size(120, 20)
        Me.SclFac.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 155)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Move X:"
        '
        'MovX
        '
        Me.MovX.Location = New System.Drawing.Point(140, 152)
        Me.MovX.Name = "MovX"
        Me.MovX.Size = New System.Drawing.Size(120, 20)
        Me.MovX.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 183)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Move Y:"
        '
        'MovY
        '
        Me.MovY.Location = New System.Drawing.Point(140, 180)
        Me.MovY.Name = "MovY"
        Me.MovY.Size = New System.Drawing.Size(120, 20)
        Me.MovY.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 211)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Move Z:"
        '
        'MovZ
        '
        Me.MovZ.Location = New System.Drawing.Point(140, 208)
        Me.MovZ.Name = "MovZ"
        Me.MovZ.Size = New System.Drawing.Size(120, 20)
        Me.MovZ.TabIndex = 7
        '
        'TrnPts
        '
        Me.TrnPts.AutoSize = True
        Me.TrnPts.Location = New System.Drawing.Point(12, 236)
        Me.TrnPts.Name = "TrnPts"
        Me.TrnPts.TabIndex = 8
        Me.TrnPts.Text = "By Point Pairs"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 265)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "From Point 1:"
        '
        'SrcOne
        '
        Me.SrcOne.Location = New System.Drawing.Point(140, 262)
        Me.SrcOne.Name = "SrcOne"
        Me.SrcOne.Size = New System.Drawing.Size(120, 20)
        Me.SrcOne.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 293)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "From Point 2:"
        '
        'SrcTwo
        '
        Me.SrcTwo.Location = New System.Drawing.Point(140, 290)
        Me.SrcTwo.Name = "SrcTwo"
        Me.SrcTwo.Size = New System.Drawing.Size(120, 20)
        Me.SrcTwo.TabIndex = 10
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 321)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "To Point 1:"
        '
        'DstOne
        '
        Me.DstOne.Location = New System.Drawing.Point(140, 318)
        Me.DstOne.Name = "DstOne"
        Me.DstOne.Size = New System.Drawing.Size(120, 20)
        Me.DstOne.TabIndex = 11
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 349)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "To Point 2:"
        '
        'DstTwo
        '
        Me.DstTwo.Location = New System.Drawing.Point(140, 346)
        Me.DstTwo.Name = "DstTwo"
        Me.DstTwo.Size = New System.Drawing.Size(120, 20)
        Me.DstTwo.TabIndex = 12
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(126, 382)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 13
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(207, 382)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 14
        Me.Cancel.Text = "Cancel"
        '
        'PntEditTransform
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 417)
        Me.Controls.Add(Me.PntSel)
        Me.Controls.Add(Me.PntRes)
        Me.Controls.Add(Me.TrnVal)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BasPnt)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.RotAng)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.SclFac)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.MovX)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.MovY)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.MovZ)
        Me.Controls.Add(Me.TrnPts)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.SrcOne)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.SrcTwo)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.DstOne)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.DstTwo)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntEditTransform"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Transform Points"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PntSel As System.Windows.Forms.Button
    Friend WithEvents PntRes As System.Windows.Forms.Label
    Friend WithEvents TrnVal As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BasPnt As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RotAng As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SclFac As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MovX As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MovY As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents MovZ As System.Windows.Forms.TextBox
    Friend WithEvents TrnPts As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents SrcOne As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents SrcTwo As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents DstOne As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents DstTwo As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
