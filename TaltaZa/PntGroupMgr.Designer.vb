<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntGroupMgr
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
        Me.GrpLst = New System.Windows.Forms.ListBox()
        Me.NamLbl = New System.Windows.Forms.Label()
        Me.GrpNam = New System.Windows.Forms.TextBox()
        Me.MemLbl = New System.Windows.Forms.Label()
        Me.MemTxt = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.GrpNew = New System.Windows.Forms.Button()
        Me.GrpRen = New System.Windows.Forms.Button()
        Me.GrpDel = New System.Windows.Forms.Button()
        Me.MemAdd = New System.Windows.Forms.Button()
        Me.MemRem = New System.Windows.Forms.Button()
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
        Me.FrmLyo.Controls.Add(Me.GrpLst, 0, 0)
        Me.FrmLyo.SetColumnSpan(Me.GrpLst, 3)
        Me.FrmLyo.Controls.Add(Me.NamLbl, 0, 1)
        Me.FrmLyo.Controls.Add(Me.GrpNam, 1, 1)
        Me.FrmLyo.SetColumnSpan(Me.GrpNam, 2)
        Me.FrmLyo.Controls.Add(Me.MemLbl, 0, 2)
        Me.FrmLyo.Controls.Add(Me.MemTxt, 1, 2)
        Me.FrmLyo.SetColumnSpan(Me.MemTxt, 2)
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
        'GrpLst
        '
        Me.GrpLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrpLst.Name = "GrpLst"
        Me.GrpLst.TabIndex = 0
        '
        'NamLbl
        '
        Me.NamLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.NamLbl.AutoSize = True
        Me.NamLbl.Name = "NamLbl"
        Me.NamLbl.Text = "Name:"
        '
        'GrpNam
        '
        Me.GrpNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrpNam.Name = "GrpNam"
        Me.GrpNam.TabIndex = 1
        '
        'MemLbl
        '
        Me.MemLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.MemLbl.AutoSize = True
        Me.MemLbl.Name = "MemLbl"
        Me.MemLbl.Text = "Points:"
        '
        'MemTxt
        '
        Me.MemTxt.ReadOnly = True
        Me.MemTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MemTxt.Name = "MemTxt"
        Me.MemTxt.TabIndex = 2
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel, Me.MemRem, Me.MemAdd, Me.GrpDel, Me.GrpRen, Me.GrpNew})
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'GrpNew
        '
        Me.GrpNew.AutoSize = True
        Me.GrpNew.Name = "GrpNew"
        Me.GrpNew.TabIndex = 3
        Me.GrpNew.Text = "New..."
        Me.GrpNew.UseVisualStyleBackColor = True
        '
        'GrpRen
        '
        Me.GrpRen.AutoSize = True
        Me.GrpRen.Name = "GrpRen"
        Me.GrpRen.TabIndex = 4
        Me.GrpRen.Text = "Rename"
        Me.GrpRen.UseVisualStyleBackColor = True
        '
        'GrpDel
        '
        Me.GrpDel.AutoSize = True
        Me.GrpDel.Name = "GrpDel"
        Me.GrpDel.TabIndex = 5
        Me.GrpDel.Text = "Delete"
        Me.GrpDel.UseVisualStyleBackColor = True
        '
        'MemAdd
        '
        Me.MemAdd.AutoSize = True
        Me.MemAdd.Name = "MemAdd"
        Me.MemAdd.TabIndex = 6
        Me.MemAdd.Text = "Add Points..."
        Me.MemAdd.UseVisualStyleBackColor = True
        '
        'MemRem
        '
        Me.MemRem.AutoSize = True
        Me.MemRem.Name = "MemRem"
        Me.MemRem.TabIndex = 7
        Me.MemRem.Text = "Remove Points..."
        Me.MemRem.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.AutoSize = True
        Me.Cancel.Name = "Cancel"
        Me.Cancel.TabIndex = 8
        Me.Cancel.Text = "Close"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'PntGroupMgr
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(600, 320)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntGroupMgr"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Point Group Manager"
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GrpLst As System.Windows.Forms.ListBox
    Friend WithEvents NamLbl As System.Windows.Forms.Label
    Friend WithEvents GrpNam As System.Windows.Forms.TextBox
    Friend WithEvents MemLbl As System.Windows.Forms.Label
    Friend WithEvents MemTxt As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents GrpNew As System.Windows.Forms.Button
    Friend WithEvents GrpRen As System.Windows.Forms.Button
    Friend WithEvents GrpDel As System.Windows.Forms.Button
    Friend WithEvents MemAdd As System.Windows.Forms.Button
    Friend WithEvents MemRem As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
