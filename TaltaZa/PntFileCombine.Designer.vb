<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntFileCombine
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
        Me.FilLst = New System.Windows.Forms.ListBox()
        Me.FmtLbl = New System.Windows.Forms.Label()
        Me.FilFmt = New System.Windows.Forms.ComboBox()
        Me.DelLbl = New System.Windows.Forms.Label()
        Me.FilDel = New System.Windows.Forms.ComboBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.FilAdd = New System.Windows.Forms.Button()
        Me.FilRem = New System.Windows.Forms.Button()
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
        Me.FrmLyo.Controls.Add(Me.FilLst, 0, 0)
        Me.FrmLyo.SetColumnSpan(Me.FilLst, 3)
        Me.FrmLyo.Controls.Add(Me.FmtLbl, 0, 1)
        Me.FrmLyo.Controls.Add(Me.FilFmt, 1, 1)
        Me.FrmLyo.SetColumnSpan(Me.FilFmt, 2)
        Me.FrmLyo.Controls.Add(Me.DelLbl, 0, 2)
        Me.FrmLyo.Controls.Add(Me.FilDel, 1, 2)
        Me.FrmLyo.SetColumnSpan(Me.FilDel, 2)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 3)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 4
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        '
        'FilLst
        '
        Me.FilLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilLst.Name = "FilLst"
        Me.FilLst.TabIndex = 0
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
        Me.FilFmt.TabIndex = 1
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
        Me.FilDel.TabIndex = 2
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel, Me.Accept, Me.FilRem, Me.FilAdd})
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'FilAdd
        '
        Me.FilAdd.AutoSize = True
        Me.FilAdd.Name = "FilAdd"
        Me.FilAdd.TabIndex = 3
        Me.FilAdd.Text = "Add..."
        Me.FilAdd.UseVisualStyleBackColor = True
        '
        'FilRem
        '
        Me.FilRem.AutoSize = True
        Me.FilRem.Name = "FilRem"
        Me.FilRem.TabIndex = 4
        Me.FilRem.Text = "Remove"
        Me.FilRem.UseVisualStyleBackColor = True
        '
        'Accept
        '
        Me.Accept.AutoSize = True
        Me.Accept.Name = "Accept"
        Me.Accept.TabIndex = 5
        Me.Accept.Text = "Combine..."
        Me.Accept.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.AutoSize = True
        Me.Cancel.Name = "Cancel"
        Me.Cancel.TabIndex = 6
        Me.Cancel.Text = "Close"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'PntFileCombine
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(420, 300)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntFileCombine"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Combine Point Files"
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FilLst As System.Windows.Forms.ListBox
    Friend WithEvents FmtLbl As System.Windows.Forms.Label
    Friend WithEvents FilFmt As System.Windows.Forms.ComboBox
    Friend WithEvents DelLbl As System.Windows.Forms.Label
    Friend WithEvents FilDel As System.Windows.Forms.ComboBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FilAdd As System.Windows.Forms.Button
    Friend WithEvents FilRem As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
