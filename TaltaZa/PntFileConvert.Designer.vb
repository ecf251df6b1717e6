<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntFileConvert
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
        Me.InpLbl = New System.Windows.Forms.Label()
        Me.InpFmt = New System.Windows.Forms.ComboBox()
        Me.IdlLbl = New System.Windows.Forms.Label()
        Me.InpDel = New System.Windows.Forms.ComboBox()
        Me.OutLbl = New System.Windows.Forms.Label()
        Me.OutFmt = New System.Windows.Forms.ComboBox()
        Me.OdlLbl = New System.Windows.Forms.Label()
        Me.OutDel = New System.Windows.Forms.ComboBox()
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
        Me.FrmLyo.Controls.Add(Me.InpLbl, 0, 1)
        Me.FrmLyo.Controls.Add(Me.InpFmt, 1, 1)
        Me.FrmLyo.SetColumnSpan(Me.InpFmt, 2)
        Me.FrmLyo.Controls.Add(Me.IdlLbl, 0, 2)
        Me.FrmLyo.Controls.Add(Me.InpDel, 1, 2)
        Me.FrmLyo.SetColumnSpan(Me.InpDel, 2)
        Me.FrmLyo.Controls.Add(Me.OutLbl, 0, 3)
        Me.FrmLyo.Controls.Add(Me.OutFmt, 1, 3)
        Me.FrmLyo.SetColumnSpan(Me.OutFmt, 2)
        Me.FrmLyo.Controls.Add(Me.OdlLbl, 0, 4)
        Me.FrmLyo.Controls.Add(Me.OutDel, 1, 4)
        Me.FrmLyo.SetColumnSpan(Me.OutDel, 2)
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
        'InpLbl
        '
        Me.InpLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.InpLbl.AutoSize = True
        Me.InpLbl.Name = "InpLbl"
        Me.InpLbl.Text = "From Format:"
        '
        'InpFmt
        '
        Me.InpFmt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.InpFmt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InpFmt.Name = "InpFmt"
        Me.InpFmt.TabIndex = 2
        '
        'IdlLbl
        '
        Me.IdlLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IdlLbl.AutoSize = True
        Me.IdlLbl.Name = "IdlLbl"
        Me.IdlLbl.Text = "From Delimiter:"
        '
        'InpDel
        '
        Me.InpDel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.InpDel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InpDel.Name = "InpDel"
        Me.InpDel.TabIndex = 3
        '
        'OutLbl
        '
        Me.OutLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.OutLbl.AutoSize = True
        Me.OutLbl.Name = "OutLbl"
        Me.OutLbl.Text = "To Format:"
        '
        'OutFmt
        '
        Me.OutFmt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutFmt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutFmt.Name = "OutFmt"
        Me.OutFmt.TabIndex = 4
        '
        'OdlLbl
        '
        Me.OdlLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.OdlLbl.AutoSize = True
        Me.OdlLbl.Name = "OdlLbl"
        Me.OdlLbl.Text = "To Delimiter:"
        '
        'OutDel
        '
        Me.OutDel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutDel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutDel.Name = "OutDel"
        Me.OutDel.TabIndex = 5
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
        Me.Accept.Text = "Convert..."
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
        'PntFileConvert
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(420, 240)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntFileConvert"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Convert Point File"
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
    Friend WithEvents InpLbl As System.Windows.Forms.Label
    Friend WithEvents InpFmt As System.Windows.Forms.ComboBox
    Friend WithEvents IdlLbl As System.Windows.Forms.Label
    Friend WithEvents InpDel As System.Windows.Forms.ComboBox
    Friend WithEvents OutLbl As System.Windows.Forms.Label
    Friend WithEvents OutFmt As System.Windows.Forms.ComboBox
    Friend WithEvents OdlLbl As System.Windows.Forms.Label
    Friend WithEvents OutDel As System.Windows.Forms.ComboBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
