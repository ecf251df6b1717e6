<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjAltList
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
        Me.PntGrd = New System.Windows.Forms.DataGridView()
        Me.BtnSav = New System.Windows.Forms.Button()
        Me.BtnCan = New System.Windows.Forms.Button()
        Me.ColPnt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColEas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColAly = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColAlx = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SuspendLayout()
        '
        'PntGrd
        '
        Me.PntGrd.Location = New System.Drawing.Point(12, 12)
        Me.PntGrd.Name = "PntGrd"
        Me.PntGrd.Size = New System.Drawing.Size(496, 246)
        Me.PntGrd.ReadOnly = True
        Me.PntGrd.AllowUserToAddRows = False
        Me.PntGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColPnt, Me.ColNor, Me.ColEas, Me.ColAly, Me.ColAlx})
        Me.ColPnt.HeaderText = "Point"
        Me.ColPnt.Name = "ColPnt"
        Me.ColNor.HeaderText = "Northing"
        Me.ColNor.Name = "ColNor"
        Me.ColEas.HeaderText = "Easting"
        Me.ColEas.Name = "ColEas"
        Me.ColAly.HeaderText = "Alternate Y"
        Me.ColAly.Name = "ColAly"
        Me.ColAlx.HeaderText = "Alternate X"
        Me.ColAlx.Name = "ColAlx"
        '
        'BtnSav
        '
        Me.BtnSav.Location = New System.Drawing.Point(352, 266)
        Me.BtnSav.Name = "BtnSav"
        Me.BtnSav.Size = New System.Drawing.Size(75, 23)
        Me.BtnSav.Text = "Save"
        '
        'BtnCan
        '
        Me.BtnCan.Location = New System.Drawing.Point(433, 266)
        Me.BtnCan.Name = "BtnCan"
        Me.BtnCan.Size = New System.Drawing.Size(75, 23)
        Me.BtnCan.Text = "Close"
        Me.BtnCan.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'PrjAltList
        '
        Me.CancelButton = Me.BtnCan
        Me.ClientSize = New System.Drawing.Size(520, 300)
        Me.Controls.Add(Me.PntGrd)
        Me.Controls.Add(Me.BtnSav)
        Me.Controls.Add(Me.BtnCan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrjAltList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Alternate Coordinates"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PntGrd As System.Windows.Forms.DataGridView
    Friend WithEvents BtnSav As System.Windows.Forms.Button
    Friend WithEvents BtnCan As System.Windows.Forms.Button
    Friend WithEvents ColPnt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColEas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAly As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAlx As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
