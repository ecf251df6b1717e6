<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntAddGrid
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
        Me.OrgNor = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OrgEas = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SpcNor = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SpcEas = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CntRow = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CntCol = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PntElv = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.BegNum = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.PntDes = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.PntGrp = New System.Windows.Forms.ComboBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Origin Northing:"
        '
        'OrgNor
        '
        Me.OrgNor.Location = New System.Drawing.Point(140, 12)
        Me.OrgNor.Name = "OrgNor"
        Me.OrgNor.Size = New System.Drawing.Size(120, 20)
        Me.OrgNor.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Origin Easting:"
        '
        'OrgEas
        '
        Me.OrgEas.Location = New System.Drawing.Point(140, 40)
        Me.OrgEas.Name = "OrgEas"
        Me.OrgEas.Size = New System.Drawing.Size(120, 20)
        Me.OrgEas.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Row Spacing:"
        '
        'SpcNor
        '
        Me.SpcNor.Location = New System.Drawing.Point(140, 68)
        Me.SpcNor.Name = "SpcNor"
        Me.SpcNor.Size = New System.Drawing.Size(120, 20)
        Me.SpcNor.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Column Spacing:"
        '
        'SpcEas
        '
        Me.SpcEas.Location = New System.Drawing.Point(140, 96)
        Me.SpcEas.Name = "SpcEas"
        Me.SpcEas.Size = New System.Drawing.Size(120, 20)
        Me.SpcEas.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 127)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Rows:"
        '
        'CntRow
        '
        Me.CntRow.Location = New System.Drawing.Point(140, 124)
        Me.CntRow.Name = "CntRow"
        Me.CntRow.Size = New System.Drawing.Size(120, 20)
        Me.CntRow.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 155)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Columns:"
        '
        'CntCol
        '
        Me.CntCol.Location = New System.Drawing.Point(140, 152)
        Me.CntCol.Name = "CntCol"
        Me.CntCol.Size = New System.Drawing.Size(120, 20)
        Me.CntCol.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 183)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Elevation:"
        '
        'PntElv
        '
        Me.PntElv.Location = New System.Drawing.Point(140, 180)
        Me.PntElv.Name = "PntElv"
        Me.PntElv.Size = New System.Drawing.Size(120, 20)
        Me.PntElv.TabIndex = 6
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 211)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "First Point:"
        '
        'BegNum
        '
        Me.BegNum.Location = New System.Drawing.Point(140, 208)
        Me.BegNum.Name = "BegNum"
        Me.BegNum.Size = New System.Drawing.Size(120, 20)
        Me.BegNum.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 239)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Description:"
        '
        'PntDes
        '
        Me.PntDes.Location = New System.Drawing.Point(140, 236)
        Me.PntDes.Name = "PntDes"
        Me.PntDes.Size = New System.Drawing.Size(120, 20)
        Me.PntDes.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 267)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Point Group:"
        '
        'PntGrp
        '
        Me.PntGrp.Location = New System.Drawing.Point(140, 264)
        Me.PntGrp.Name = "PntGrp"
        Me.PntGrp.Size = New System.Drawing.Size(120, 20)
        Me.PntGrp.TabIndex = 9
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(126, 300)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 10
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(207, 300)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 11
        Me.Cancel.Text = "Cancel"
        '
        'PntAddGrid
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 335)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.OrgNor)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.OrgEas)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.SpcNor)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.SpcEas)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CntRow)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.CntCol)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.PntElv)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.BegNum)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.PntDes)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.PntGrp)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntAddGrid"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Grid of Points"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents OrgNor As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OrgEas As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SpcNor As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SpcEas As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CntRow As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CntCol As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PntElv As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents BegNum As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PntDes As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents PntGrp As System.Windows.Forms.ComboBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
