<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EntDataDraw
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
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.TblLab = New System.Windows.Forms.Label()
        Me.TblNam = New System.Windows.Forms.ComboBox()
        Me.FldLab = New System.Windows.Forms.Label()
        Me.FldNam = New System.Windows.Forms.ComboBox()
        Me.ValLod = New System.Windows.Forms.Button()
        Me.ValGrd = New System.Windows.Forms.DataGridView()
        Me.ValTxt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColIdx = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LayNam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SymNam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout()
        CType(Me.ValGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.Controls.Add(Me.TblLab, 0, 0)
        Me.FrmLyo.Controls.Add(Me.TblNam, 1, 0)
        Me.FrmLyo.Controls.Add(Me.FldLab, 0, 1)
        Me.FrmLyo.Controls.Add(Me.FldNam, 1, 1)
        Me.FrmLyo.Controls.Add(Me.ValLod, 2, 1)
        Me.FrmLyo.Controls.Add(Me.ValGrd, 0, 2)
        Me.FrmLyo.Controls.Add(Me.Accept, 1, 3)
        Me.FrmLyo.Controls.Add(Me.Cancel, 2, 3)
        Me.FrmLyo.SetColumnSpan(Me.ValGrd, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(0, 0)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 4
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.Size = New System.Drawing.Size(424, 321)
        Me.FrmLyo.TabIndex = 0
        '
        'TblLab
        '
        Me.TblLab.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TblLab.AutoSize = True
        Me.TblLab.Name = "TblLab"
        Me.TblLab.Text = "Table:"
        '
        'TblNam
        '
        Me.TblNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TblNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TblNam.Name = "TblNam"
        Me.TblNam.TabIndex = 1
        '
        'FldLab
        '
        Me.FldLab.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FldLab.AutoSize = True
        Me.FldLab.Name = "FldLab"
        Me.FldLab.Text = "Field:"
        '
        'FldNam
        '
        Me.FldNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FldNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FldNam.Name = "FldNam"
        Me.FldNam.TabIndex = 2
        '
        'ValLod
        '
        Me.ValLod.Name = "ValLod"
        Me.ValLod.Size = New System.Drawing.Size(75, 23)
        Me.ValLod.TabIndex = 3
        Me.ValLod.Text = "Values"
        Me.ValLod.UseVisualStyleBackColor = True
        '
        'ValGrd
        '
        Me.ValGrd.AllowUserToAddRows = True
        Me.ValGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ValGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ValTxt, Me.ColIdx, Me.LayNam, Me.SymNam})
        Me.ValGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValGrd.Name = "ValGrd"
        Me.ValGrd.RowHeadersVisible = False
        Me.ValGrd.TabIndex = 4
        '
        'ValTxt
        '
        Me.ValTxt.HeaderText = "Value"
        Me.ValTxt.Name = "ValTxt"
        '
        'ColIdx
        '
        Me.ColIdx.HeaderText = "Colour"
        Me.ColIdx.Name = "ColIdx"
        '
        'LayNam
        '
        Me.LayNam.HeaderText = "Layer"
        Me.LayNam.Name = "LayNam"
        '
        'SymNam
        '
        Me.SymNam.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.SymNam.HeaderText = "Symbol"
        Me.SymNam.Name = "SymNam"
        '
        'Accept
        '
        Me.Accept.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 23)
        Me.Accept.TabIndex = 5
        Me.Accept.Text = "Accept"
        Me.Accept.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 6
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'EntDataDraw
        '
        Me.AcceptButton = Me.Accept
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(424, 321)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EntDataDraw"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Entity Data Draw"
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        CType(Me.ValGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TblLab As System.Windows.Forms.Label
    Friend WithEvents TblNam As System.Windows.Forms.ComboBox
    Friend WithEvents FldLab As System.Windows.Forms.Label
    Friend WithEvents FldNam As System.Windows.Forms.ComboBox
    Friend WithEvents ValLod As System.Windows.Forms.Button
    Friend WithEvents ValGrd As System.Windows.Forms.DataGridView
    Friend WithEvents ValTxt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColIdx As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LayNam As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SymNam As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
