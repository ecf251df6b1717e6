<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntFileText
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
        Me.FilTxt = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.TxtChk = New System.Windows.Forms.Button()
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
        Me.FrmLyo.Controls.Add(Me.FilTxt, 0, 3)
        Me.FrmLyo.SetColumnSpan(Me.FilTxt, 3)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 4)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 5
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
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
        'FilTxt
        '
        Me.FilTxt.Font = New System.Drawing.Font("Courier New", 9.0!)
        Me.FilTxt.Multiline = True
        Me.FilTxt.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.FilTxt.WordWrap = False
        Me.FilTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilTxt.Name = "FilTxt"
        Me.FilTxt.TabIndex = 4
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel, Me.Accept, Me.TxtChk})
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'TxtChk
        '
        Me.TxtChk.AutoSize = True
        Me.TxtChk.Name = "TxtChk"
        Me.TxtChk.TabIndex = 5
        Me.TxtChk.Text = "Check"
        Me.TxtChk.UseVisualStyleBackColor = True
        '
        'Accept
        '
        Me.Accept.AutoSize = True
        Me.Accept.Name = "Accept"
        Me.Accept.TabIndex = 6
        Me.Accept.Text = "Save"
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
        'PntFileText
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(520, 420)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntFileText"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Point Text File"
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
    Friend WithEvents FilTxt As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents TxtChk As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
