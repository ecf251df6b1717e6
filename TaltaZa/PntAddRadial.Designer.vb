<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntAddRadial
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
        Me.OccPnt = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BakPnt = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BegNum = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PntGrp = New System.Windows.Forms.ComboBox()
        Me.RadGrd = New System.Windows.Forms.DataGridView()
        Me.ColAng = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDis = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColVdf = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        CType(Me.RadGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Occupied Point:"
        '
        'OccPnt
        '
        Me.OccPnt.Location = New System.Drawing.Point(140, 12)
        Me.OccPnt.Name = "OccPnt"
        Me.OccPnt.Size = New System.Drawing.Size(120, 20)
        Me.OccPnt.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Backsight Point:"
        '
        'BakPnt
        '
        Me.BakPnt.Location = New System.Drawing.Point(140, 40)
        Me.BakPnt.Name = "BakPnt"
        Me.BakPnt.Size = New System.Drawing.Size(120, 20)
        Me.BakPnt.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "First Point:"
        '
        'BegNum
        '
        Me.BegNum.Location = New System.Drawing.Point(140, 68)
        Me.BegNum.Name = "BegNum"
        Me.BegNum.Size = New System.Drawing.Size(120, 20)
        Me.BegNum.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Point Group:"
        '
        'PntGrp
        '
        Me.PntGrp.Location = New System.Drawing.Point(140, 96)
        Me.PntGrp.Name = "PntGrp"
        Me.PntGrp.Size = New System.Drawing.Size(120, 20)
        Me.PntGrp.TabIndex = 3
        '
        'RadGrd
        '
        Me.RadGrd.AllowUserToAddRows = True
        Me.RadGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColAng, Me.ColDis, Me.ColVdf, Me.ColDes})
        Me.RadGrd.Location = New System.Drawing.Point(12, 124)
        Me.RadGrd.Name = "RadGrd"
        Me.RadGrd.RowHeadersVisible = False
        Me.RadGrd.Size = New System.Drawing.Size(416, 150)
        Me.RadGrd.TabIndex = 4
        '
        'ColAng
        '
        Me.ColAng.HeaderText = "Angle Right"
        Me.ColAng.Name = "ColAng"
        '
        'ColDis
        '
        Me.ColDis.HeaderText = "Distance"
        Me.ColDis.Name = "ColDis"
        '
        'ColVdf
        '
        Me.ColVdf.HeaderText = "Vert. Diff"
        Me.ColVdf.Name = "ColVdf"
        '
        'ColDes
        '
        Me.ColDes.HeaderText = "Description"
        Me.ColDes.Name = "ColDes"
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(266, 292)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 5
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(347, 292)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 6
        Me.Cancel.Text = "Cancel"
        '
        'PntAddRadial
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(440, 327)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.OccPnt)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BakPnt)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BegNum)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.PntGrp)
        Me.Controls.Add(Me.RadGrd)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntAddRadial"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Radial Points"
        CType(Me.RadGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents OccPnt As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BakPnt As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BegNum As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PntGrp As System.Windows.Forms.ComboBox
    Friend WithEvents RadGrd As System.Windows.Forms.DataGridView
    Friend WithEvents ColAng As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDis As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColVdf As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
