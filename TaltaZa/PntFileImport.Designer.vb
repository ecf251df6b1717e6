<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntFileImport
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
        Me.FilLbl = New System.Windows.Forms.Label()
        Me.FilNam = New System.Windows.Forms.TextBox()
        Me.FilSel = New System.Windows.Forms.Button()
        Me.FmtLbl = New System.Windows.Forms.Label()
        Me.FilFmt = New System.Windows.Forms.ComboBox()
        Me.DelLbl = New System.Windows.Forms.Label()
        Me.FilDel = New System.Windows.Forms.ComboBox()
        Me.GrpLbl = New System.Windows.Forms.Label()
        Me.GrpNam = New System.Windows.Forms.ComboBox()
        Me.ChkNum = New System.Windows.Forms.CheckBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.Controls.Add(Me.FilLbl, 0, 0)
        Me.FrmLyo.Controls.Add(Me.FilNam, 1, 0)
        Me.FrmLyo.Controls.Add(Me.FilSel, 2, 0)
        Me.FrmLyo.Controls.Add(Me.FmtLbl, 0, 1)
        Me.FrmLyo.Controls.Add(Me.FilFmt, 1, 1)
        Me.FrmLyo.SetColumnSpan(Me.FilFmt, 2)
        Me.FrmLyo.Controls.Add(Me.DelLbl, 0, 2)
        Me.FrmLyo.Controls.Add(Me.FilDel, 1, 2)
        Me.FrmLyo.SetColumnSpan(Me.FilDel, 2)
        Me.FrmLyo.Controls.Add(Me.GrpLbl, 0, 3)
        Me.FrmLyo.Controls.Add(Me.GrpNam, 1, 3)
        Me.FrmLyo.SetColumnSpan(Me.GrpNam, 2)
        Me.FrmLyo.Controls.Add(Me.ChkNum, 0, 4)
        Me.FrmLyo.SetColumnSpan(Me.ChkNum, 3)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 5)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 6
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        '
        'FilLbl
        '
        Me.FilLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FilLbl.AutoSize = True
        Me.FilLbl.Name = "FilLbl"
        Me.FilLbl.Text = "File:"
        '
        'FilNam
        '
        Me.FilNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilNam.Name = "FilNam"
        Me.FilNam.TabIndex = 0
        '
        'FilSel
        '
        Me.FilSel.AutoSize = True
        Me.FilSel.Name = "FilSel"
        Me.FilSel.TabIndex = 1
        Me.FilSel.Text = "..."
        Me.FilSel.UseVisualStyleBackColor = True
        '
        'FmtLbl
        '
        Me.FmtLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FmtLbl.AutoSize = True
        Me.FmtLbl.Name = "FmtLbl"
        Me.FmtLbl.Text = "Format:"
        '
        'FilFmt
        '
        Me.FilFmt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FilFmt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilFmt.Name = "FilFmt"
        Me.FilFmt.TabIndex = 2
        '
        'DelLbl
        '
        Me.DelLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DelLbl.AutoSize = True
        Me.DelLbl.Name = "DelLbl"
        Me.DelLbl.Text = "Delimiter:"
        '
        'FilDel
        '
        Me.FilDel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FilDel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilDel.Name = "FilDel"
        Me.FilDel.TabIndex = 3
        '
        'GrpLbl
        '
        Me.GrpLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GrpLbl.AutoSize = True
        Me.GrpLbl.Name = "GrpLbl"
        Me.GrpLbl.Text = "Group:"
        '
        'GrpNam
        '
        Me.GrpNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrpNam.Name = "GrpNam"
        Me.GrpNam.TabIndex = 4
        '
        'ChkNum
        '
        Me.ChkNum.AutoSize = True
        Me.ChkNum.Name = "ChkNum"
        Me.ChkNum.TabIndex = 5
        Me.ChkNum.Text = "Skip point numbers the drawing has"
        Me.ChkNum.UseVisualStyleBackColor = True
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel, Me.Accept})
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Accept
        '
        Me.Accept.AutoSize = True
        Me.Accept.Name = "Accept"
        Me.Accept.TabIndex = 6
        Me.Accept.Text = "Import"
        Me.Accept.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.AutoSize = True
        Me.Cancel.Name = "Cancel"
        Me.Cancel.TabIndex = 7
        Me.Cancel.Text = "Close"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'PntFileImport
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(420, 240)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntFileImport"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Import Point File"
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FilLbl As System.Windows.Forms.Label
    Friend WithEvents FilNam As System.Windows.Forms.TextBox
    Friend WithEvents FilSel As System.Windows.Forms.Button
    Friend WithEvents FmtLbl As System.Windows.Forms.Label
    Friend WithEvents FilFmt As System.Windows.Forms.ComboBox
    Friend WithEvents DelLbl As System.Windows.Forms.Label
    Friend WithEvents FilDel As System.Windows.Forms.ComboBox
    Friend WithEvents GrpLbl As System.Windows.Forms.Label
    Friend WithEvents GrpNam As System.Windows.Forms.ComboBox
    Friend WithEvents ChkNum As System.Windows.Forms.CheckBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
