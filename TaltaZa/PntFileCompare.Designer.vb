<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntFileCompare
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
        Me.OneLbl = New System.Windows.Forms.Label()
        Me.FilOne = New System.Windows.Forms.TextBox()
        Me.OneSel = New System.Windows.Forms.Button()
        Me.TwoLbl = New System.Windows.Forms.Label()
        Me.FilTwo = New System.Windows.Forms.TextBox()
        Me.TwoSel = New System.Windows.Forms.Button()
        Me.FmtLbl = New System.Windows.Forms.Label()
        Me.FilFmt = New System.Windows.Forms.ComboBox()
        Me.DelLbl = New System.Windows.Forms.Label()
        Me.FilDel = New System.Windows.Forms.ComboBox()
        Me.TolLbl = New System.Windows.Forms.Label()
        Me.CmpTol = New System.Windows.Forms.TextBox()
        Me.WrkGrd = New System.Windows.Forms.DataGridView()
        Me.ColPnt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDnr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDst = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColRem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.TbrSav = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        CType(Me.WrkGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.Controls.Add(Me.OneLbl, 0, 0)
        Me.FrmLyo.Controls.Add(Me.FilOne, 1, 0)
        Me.FrmLyo.Controls.Add(Me.OneSel, 2, 0)
        Me.FrmLyo.Controls.Add(Me.TwoLbl, 0, 1)
        Me.FrmLyo.Controls.Add(Me.FilTwo, 1, 1)
        Me.FrmLyo.Controls.Add(Me.TwoSel, 2, 1)
        Me.FrmLyo.Controls.Add(Me.FmtLbl, 0, 2)
        Me.FrmLyo.Controls.Add(Me.FilFmt, 1, 2)
        Me.FrmLyo.SetColumnSpan(Me.FilFmt, 2)
        Me.FrmLyo.Controls.Add(Me.DelLbl, 0, 3)
        Me.FrmLyo.Controls.Add(Me.FilDel, 1, 3)
        Me.FrmLyo.SetColumnSpan(Me.FilDel, 2)
        Me.FrmLyo.Controls.Add(Me.TolLbl, 0, 4)
        Me.FrmLyo.Controls.Add(Me.CmpTol, 1, 4)
        Me.FrmLyo.SetColumnSpan(Me.CmpTol, 2)
        Me.FrmLyo.Controls.Add(Me.WrkGrd, 0, 5)
        Me.FrmLyo.SetColumnSpan(Me.WrkGrd, 3)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 6)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 7
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        '
        'OneLbl
        '
        Me.OneLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.OneLbl.AutoSize = True
        Me.OneLbl.Name = "OneLbl"
        Me.OneLbl.Text = "First File:"
        '
        'FilOne
        '
        Me.FilOne.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilOne.Name = "FilOne"
        Me.FilOne.TabIndex = 0
        '
        'OneSel
        '
        Me.OneSel.AutoSize = True
        Me.OneSel.Name = "OneSel"
        Me.OneSel.TabIndex = 1
        Me.OneSel.Text = "..."
        Me.OneSel.UseVisualStyleBackColor = True
        '
        'TwoLbl
        '
        Me.TwoLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TwoLbl.AutoSize = True
        Me.TwoLbl.Name = "TwoLbl"
        Me.TwoLbl.Text = "Second File:"
        '
        'FilTwo
        '
        Me.FilTwo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilTwo.Name = "FilTwo"
        Me.FilTwo.TabIndex = 2
        '
        'TwoSel
        '
        Me.TwoSel.AutoSize = True
        Me.TwoSel.Name = "TwoSel"
        Me.TwoSel.TabIndex = 3
        Me.TwoSel.Text = "..."
        Me.TwoSel.UseVisualStyleBackColor = True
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
        Me.FilFmt.TabIndex = 4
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
        Me.FilDel.TabIndex = 5
        '
        'TolLbl
        '
        Me.TolLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TolLbl.AutoSize = True
        Me.TolLbl.Name = "TolLbl"
        Me.TolLbl.Text = "Tolerance:"
        '
        'CmpTol
        '
        Me.CmpTol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmpTol.Name = "CmpTol"
        Me.CmpTol.TabIndex = 6
        '
        'WrkGrd
        '
        Me.WrkGrd.AllowUserToAddRows = False
        Me.WrkGrd.AllowUserToDeleteRows = False
        Me.WrkGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.WrkGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColPnt, Me.ColDnr, Me.ColDea, Me.ColDel, Me.ColDst, Me.ColRem})
        Me.WrkGrd.ReadOnly = True
        Me.WrkGrd.RowHeadersVisible = False
        Me.WrkGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WrkGrd.Name = "WrkGrd"
        Me.WrkGrd.TabIndex = 7
        '
        'ColPnt
        '
        Me.ColPnt.HeaderText = "Point"
        Me.ColPnt.Name = "ColPnt"
        '
        'ColDnr
        '
        Me.ColDnr.HeaderText = "DeltaN"
        Me.ColDnr.Name = "ColDnr"
        '
        'ColDea
        '
        Me.ColDea.HeaderText = "DeltaE"
        Me.ColDea.Name = "ColDea"
        '
        'ColDel
        '
        Me.ColDel.HeaderText = "DeltaZ"
        Me.ColDel.Name = "ColDel"
        '
        'ColDst
        '
        Me.ColDst.HeaderText = "Distance"
        Me.ColDst.Name = "ColDst"
        '
        'ColRem
        '
        Me.ColRem.HeaderText = "Remark"
        Me.ColRem.Name = "ColRem"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel, Me.TbrSav, Me.Accept})
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Accept
        '
        Me.Accept.AutoSize = True
        Me.Accept.Name = "Accept"
        Me.Accept.TabIndex = 8
        Me.Accept.Text = "Compare"
        Me.Accept.UseVisualStyleBackColor = True
        '
        'TbrSav
        '
        Me.TbrSav.AutoSize = True
        Me.TbrSav.Name = "TbrSav"
        Me.TbrSav.TabIndex = 9
        Me.TbrSav.Text = "Save..."
        Me.TbrSav.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.AutoSize = True
        Me.Cancel.Name = "Cancel"
        Me.Cancel.TabIndex = 10
        Me.Cancel.Text = "Close"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'PntFileCompare
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(560, 420)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntFileCompare"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Compare Point Files"
        CType(Me.WrkGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OneLbl As System.Windows.Forms.Label
    Friend WithEvents FilOne As System.Windows.Forms.TextBox
    Friend WithEvents OneSel As System.Windows.Forms.Button
    Friend WithEvents TwoLbl As System.Windows.Forms.Label
    Friend WithEvents FilTwo As System.Windows.Forms.TextBox
    Friend WithEvents TwoSel As System.Windows.Forms.Button
    Friend WithEvents FmtLbl As System.Windows.Forms.Label
    Friend WithEvents FilFmt As System.Windows.Forms.ComboBox
    Friend WithEvents DelLbl As System.Windows.Forms.Label
    Friend WithEvents FilDel As System.Windows.Forms.ComboBox
    Friend WithEvents TolLbl As System.Windows.Forms.Label
    Friend WithEvents CmpTol As System.Windows.Forms.TextBox
    Friend WithEvents WrkGrd As System.Windows.Forms.DataGridView
    Friend WithEvents ColPnt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDnr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDea As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDst As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColRem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents TbrSav As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
