<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EntDataProp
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ObjSel = New System.Windows.Forms.Button()
        Me.DatGrd = New System.Windows.Forms.DataGridView()
        Me.FldCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnPnl = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        CType(Me.DatGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BtnPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'ObjSel
        '
        Me.ObjSel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ObjSel.Name = "ObjSel"
        Me.ObjSel.Size = New System.Drawing.Size(300, 23)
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
        Me.DatGrd.RowHeadersVisible = False
        Me.DatGrd.TabIndex = 1
        '
        'FldCol
        '
        Me.FldCol.HeaderText = "Field"
        Me.FldCol.Name = "FldCol"
        Me.FldCol.ReadOnly = True
        '
        'ValCol
        '
        Me.ValCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValCol.HeaderText = "Value"
        Me.ValCol.Name = "ValCol"
        '
        'BtnPnl
        '
        Me.BtnPnl.AutoSize = True
        Me.BtnPnl.Controls.Add(Me.Cancel)
        Me.BtnPnl.Controls.Add(Me.Accept)
        Me.BtnPnl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnPnl.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnPnl.Name = "BtnPnl"
        Me.BtnPnl.TabIndex = 2
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 4
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 3
        Me.Accept.Text = "Accept"
        Me.Accept.UseVisualStyleBackColor = True
        '
        'EntDataProp
        '
        Me.AcceptButton = Me.Accept
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 320)
        Me.Controls.Add(Me.DatGrd)
        Me.Controls.Add(Me.ObjSel)
        Me.Controls.Add(Me.BtnPnl)
        Me.MinimumSize = New System.Drawing.Size(250, 200)
        Me.Name = "EntDataProp"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Entity Data Properties"
        CType(Me.DatGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnPnl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ObjSel As System.Windows.Forms.Button
    Friend WithEvents DatGrd As System.Windows.Forms.DataGridView
    Friend WithEvents FldCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnPnl As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
