<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EntDataCont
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
        Me.AllObj = New System.Windows.Forms.CheckBox()
        Me.ValLod = New System.Windows.Forms.Button()
        Me.ValGrd = New System.Windows.Forms.DataGridView()
        Me.ValTxt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValCnt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NumLab = New System.Windows.Forms.Label()
        Me.ObjNum = New System.Windows.Forms.TextBox()
        Me.SumLab = New System.Windows.Forms.Label()
        Me.ValSum = New System.Windows.Forms.TextBox()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout()
        CType(Me.ValGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 2
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.TblLab, 0, 0)
        Me.FrmLyo.Controls.Add(Me.TblNam, 1, 0)
        Me.FrmLyo.Controls.Add(Me.FldLab, 0, 1)
        Me.FrmLyo.Controls.Add(Me.FldNam, 1, 1)
        Me.FrmLyo.Controls.Add(Me.AllObj, 0, 2)
        Me.FrmLyo.Controls.Add(Me.ValLod, 1, 2)
        Me.FrmLyo.Controls.Add(Me.ValGrd, 0, 3)
        Me.FrmLyo.Controls.Add(Me.NumLab, 0, 4)
        Me.FrmLyo.Controls.Add(Me.ObjNum, 1, 4)
        Me.FrmLyo.Controls.Add(Me.SumLab, 0, 5)
        Me.FrmLyo.Controls.Add(Me.ValSum, 1, 5)
        Me.FrmLyo.Controls.Add(Me.Cancel, 1, 6)
        Me.FrmLyo.SetColumnSpan(Me.ValGrd, 2)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 7
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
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
        'AllObj
        '
        Me.AllObj.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AllObj.AutoSize = True
        Me.AllObj.Name = "AllObj"
        Me.AllObj.TabIndex = 3
        Me.AllObj.Text = "All Objects"
        Me.AllObj.UseVisualStyleBackColor = True
        '
        'ValLod
        '
        Me.ValLod.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ValLod.Name = "ValLod"
        Me.ValLod.Size = New System.Drawing.Size(75, 23)
        Me.ValLod.TabIndex = 4
        Me.ValLod.Text = "Evaluate"
        Me.ValLod.UseVisualStyleBackColor = True
        '
        'ValGrd
        '
        Me.ValGrd.AllowUserToAddRows = False
        Me.ValGrd.AllowUserToDeleteRows = False
        Me.ValGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ValGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ValTxt, Me.ValCnt})
        Me.ValGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValGrd.Name = "ValGrd"
        Me.ValGrd.ReadOnly = True
        Me.ValGrd.RowHeadersVisible = False
        Me.ValGrd.TabIndex = 5
        '
        'ValTxt
        '
        Me.ValTxt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValTxt.HeaderText = "Value"
        Me.ValTxt.Name = "ValTxt"
        '
        'ValCnt
        '
        Me.ValCnt.HeaderText = "Objects"
        Me.ValCnt.Name = "ValCnt"
        '
        'NumLab
        '
        Me.NumLab.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.NumLab.AutoSize = True
        Me.NumLab.Name = "NumLab"
        Me.NumLab.Text = "Objects:"
        '
        'ObjNum
        '
        Me.ObjNum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjNum.Name = "ObjNum"
        Me.ObjNum.ReadOnly = True
        Me.ObjNum.TabIndex = 6
        '
        'SumLab
        '
        Me.SumLab.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SumLab.AutoSize = True
        Me.SumLab.Name = "SumLab"
        Me.SumLab.Text = "Sum:"
        '
        'ValSum
        '
        Me.ValSum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValSum.Name = "ValSum"
        Me.ValSum.ReadOnly = True
        Me.ValSum.TabIndex = 7
        '
        'Cancel
        '
        Me.Cancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.TabIndex = 8
        Me.Cancel.Text = "Close"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'EntDataCont
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 380)
        Me.Controls.Add(Me.FrmLyo)
        Me.MinimumSize = New System.Drawing.Size(250, 250)
        Me.Name = "EntDataCont"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Entity Data Content"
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
    Friend WithEvents AllObj As System.Windows.Forms.CheckBox
    Friend WithEvents ValLod As System.Windows.Forms.Button
    Friend WithEvents ValGrd As System.Windows.Forms.DataGridView
    Friend WithEvents ValTxt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValCnt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NumLab As System.Windows.Forms.Label
    Friend WithEvents ObjNum As System.Windows.Forms.TextBox
    Friend WithEvents SumLab As System.Windows.Forms.Label
    Friend WithEvents ValSum As System.Windows.Forms.TextBox
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
