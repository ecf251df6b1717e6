<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntShapeRead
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
        Me.FilSel = New System.Windows.Forms.Button()
        Me.ShpFil = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NumFld = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DesFld = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ElvFld = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BegNum = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PntGrp = New System.Windows.Forms.ComboBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FilSel
        '
        Me.FilSel.Location = New System.Drawing.Point(12, 12)
        Me.FilSel.Name = "FilSel"
        Me.FilSel.Size = New System.Drawing.Size(120, 23)
        Me.FilSel.TabIndex = 0
        Me.FilSel.Text = "Shapefile ..."
        '
        'ShpFil
        '
        Me.ShpFil.AutoSize = True
        Me.ShpFil.Location = New System.Drawing.Point(140, 17)
        Me.ShpFil.Name = "ShpFil"
        Me.ShpFil.Text = "(None)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Number Field:"
        '
        'NumFld
        '
        Me.NumFld.Location = New System.Drawing.Point(140, 42)
        Me.NumFld.Name = "NumFld"
        Me.NumFld.Size = New System.Drawing.Size(120, 20)
        Me.NumFld.TabIndex = 1
        Me.NumFld.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Description Field:"
        '
        'DesFld
        '
        Me.DesFld.Location = New System.Drawing.Point(140, 70)
        Me.DesFld.Name = "DesFld"
        Me.DesFld.Size = New System.Drawing.Size(120, 20)
        Me.DesFld.TabIndex = 2
        Me.DesFld.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 101)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Elevation Field:"
        '
        'ElvFld
        '
        Me.ElvFld.Location = New System.Drawing.Point(140, 98)
        Me.ElvFld.Name = "ElvFld"
        Me.ElvFld.Size = New System.Drawing.Size(120, 20)
        Me.ElvFld.TabIndex = 3
        Me.ElvFld.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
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
        Me.Accept.Location = New System.Drawing.Point(186, 190)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 6
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(267, 190)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 7
        Me.Cancel.Text = "Cancel"
        '
        'PntShapeRead
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 225)
        Me.Controls.Add(Me.FilSel)
        Me.Controls.Add(Me.ShpFil)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumFld)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DesFld)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ElvFld)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.BegNum)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PntGrp)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntShapeRead"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Read Points from Shapefile"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilSel As System.Windows.Forms.Button
    Friend WithEvents ShpFil As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumFld As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DesFld As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ElvFld As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BegNum As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PntGrp As System.Windows.Forms.ComboBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
