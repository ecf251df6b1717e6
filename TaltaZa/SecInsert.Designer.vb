<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SecInsert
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
        Me.AliLbl = New System.Windows.Forms.Label()
        Me.AliLst = New System.Windows.Forms.ComboBox()
        Me.StaLst = New System.Windows.Forms.ListBox()
        Me.ColLbl = New System.Windows.Forms.Label()
        Me.ColCnt = New System.Windows.Forms.TextBox()
        Me.HorLbl = New System.Windows.Forms.Label()
        Me.HorScl = New System.Windows.Forms.TextBox()
        Me.VerLbl = New System.Windows.Forms.Label()
        Me.VerScl = New System.Windows.Forms.TextBox()
        Me.GapLbl = New System.Windows.Forms.Label()
        Me.GapVal = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.FrmLyo.SuspendLayout
        Me.SuspendLayout
        '
        'AliLbl
        '
        Me.AliLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AliLbl.AutoSize = true
        Me.AliLbl.Name = "AliLbl"
        Me.AliLbl.Text = "Alignment:"
        Me.FrmLyo.Controls.Add(Me.AliLbl, 0, 0)
        '
        'AliLst
        '
        Me.AliLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AliLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AliLst.Name = "AliLst"
        Me.FrmLyo.Controls.Add(Me.AliLst, 1, 0)
        '
        'StaLst
        '
        Me.StaLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StaLst.Size = New System.Drawing.Size(160, 120)
        Me.StaLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.StaLst.Name = "StaLst"
        Me.FrmLyo.Controls.Add(Me.StaLst, 0, 1)
        Me.FrmLyo.SetColumnSpan(Me.StaLst, 2)
        '
        'ColLbl
        '
        Me.ColLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ColLbl.AutoSize = true
        Me.ColLbl.Name = "ColLbl"
        Me.ColLbl.Text = "Columns:"
        Me.FrmLyo.Controls.Add(Me.ColLbl, 0, 2)
        '
        'ColCnt
        '
        Me.ColCnt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColCnt.Name = "ColCnt"
        Me.FrmLyo.Controls.Add(Me.ColCnt, 1, 2)
        '
        'HorLbl
        '
        Me.HorLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.HorLbl.AutoSize = true
        Me.HorLbl.Name = "HorLbl"
        Me.HorLbl.Text = "Horizontal Scale:"
        Me.FrmLyo.Controls.Add(Me.HorLbl, 0, 3)
        '
        'HorScl
        '
        Me.HorScl.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HorScl.Name = "HorScl"
        Me.FrmLyo.Controls.Add(Me.HorScl, 1, 3)
        '
        'VerLbl
        '
        Me.VerLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.VerLbl.AutoSize = true
        Me.VerLbl.Name = "VerLbl"
        Me.VerLbl.Text = "Vertical Scale:"
        Me.FrmLyo.Controls.Add(Me.VerLbl, 0, 4)
        '
        'VerScl
        '
        Me.VerScl.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VerScl.Name = "VerScl"
        Me.FrmLyo.Controls.Add(Me.VerScl, 1, 4)
        '
        'GapLbl
        '
        Me.GapLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GapLbl.AutoSize = true
        Me.GapLbl.Name = "GapLbl"
        Me.GapLbl.Text = "Spacing:"
        Me.FrmLyo.Controls.Add(Me.GapLbl, 0, 5)
        '
        'GapVal
        '
        Me.GapVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GapVal.Name = "GapVal"
        Me.FrmLyo.Controls.Add(Me.GapVal, 1, 5)
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Accept.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.Accept, 0, 6)
        '
        'Cancel
        '
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.Cancel, 1, 6)
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'FrmLyo
        '
        Me.FrmLyo.AutoSize = true
        Me.FrmLyo.ColumnCount = 2
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160!))
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 7
        '
        'SecInsert
        '
        Me.AcceptButton = Me.Accept
        Me.AutoSize = true
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 100)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "SecInsert"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Insert Section Views"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents AliLbl As System.Windows.Forms.Label
    Public WithEvents AliLst As System.Windows.Forms.ComboBox
    Public WithEvents StaLst As System.Windows.Forms.ListBox
    Friend WithEvents ColLbl As System.Windows.Forms.Label
    Public WithEvents ColCnt As System.Windows.Forms.TextBox
    Friend WithEvents HorLbl As System.Windows.Forms.Label
    Public WithEvents HorScl As System.Windows.Forms.TextBox
    Friend WithEvents VerLbl As System.Windows.Forms.Label
    Public WithEvents VerScl As System.Windows.Forms.TextBox
    Friend WithEvents GapLbl As System.Windows.Forms.Label
    Public WithEvents GapVal As System.Windows.Forms.TextBox
    Public WithEvents Accept As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
End Class
