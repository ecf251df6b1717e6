<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EntDataFloat
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ObjSel = New System.Windows.Forms.Button()
        Me.DatGrd = New System.Windows.Forms.DataGridView()
        Me.FldCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DatGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ObjSel
        '
        Me.ObjSel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ObjSel.Name = "ObjSel"
        Me.ObjSel.Size = New System.Drawing.Size(175, 23)
        Me.ObjSel.TabIndex = 0
        Me.ObjSel.Text = "Select Object"
        Me.ObjSel.UseVisualStyleBackColor = True
        '
        'DatGrd
        '
        Me.DatGrd.AllowUserToAddRows = False
        Me.DatGrd.AllowUserToDeleteRows = False
        Me.DatGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DatGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FldCol, Me.ValCol})
        Me.DatGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DatGrd.Name = "DatGrd"
        Me.DatGrd.ReadOnly = True
        Me.DatGrd.RowHeadersVisible = False
        Me.DatGrd.TabIndex = 1
        '
        'FldCol
        '
        Me.FldCol.HeaderText = "Field"
        Me.FldCol.Name = "FldCol"
        '
        'ValCol
        '
        Me.ValCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValCol.HeaderText = "Value"
        Me.ValCol.Name = "ValCol"
        '
        'EntDataFloat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DatGrd)
        Me.Controls.Add(Me.ObjSel)
        Me.MinimumSize = New System.Drawing.Size(175, 75)
        Me.Name = "EntDataFloat"
        Me.Size = New System.Drawing.Size(175, 200)
        CType(Me.DatGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ObjSel As System.Windows.Forms.Button
    Friend WithEvents DatGrd As System.Windows.Forms.DataGridView
    Friend WithEvents FldCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValCol As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
