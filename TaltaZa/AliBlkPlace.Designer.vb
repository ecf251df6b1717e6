<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AliBlkPlace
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
        Me.BlkLbl = New System.Windows.Forms.Label()
        Me.BlkLst = New System.Windows.Forms.ComboBox()
        Me.IntLbl = New System.Windows.Forms.Label()
        Me.IntVal = New System.Windows.Forms.TextBox()
        Me.OfsLbl = New System.Windows.Forms.Label()
        Me.OfsVal = New System.Windows.Forms.TextBox()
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
        'BlkLbl
        '
        Me.BlkLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BlkLbl.AutoSize = true
        Me.BlkLbl.Name = "BlkLbl"
        Me.BlkLbl.Text = "Block:"
        Me.FrmLyo.Controls.Add(Me.BlkLbl, 0, 1)
        '
        'BlkLst
        '
        Me.BlkLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BlkLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BlkLst.Name = "BlkLst"
        Me.FrmLyo.Controls.Add(Me.BlkLst, 1, 1)
        '
        'IntLbl
        '
        Me.IntLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IntLbl.AutoSize = true
        Me.IntLbl.Name = "IntLbl"
        Me.IntLbl.Text = "Interval:"
        Me.FrmLyo.Controls.Add(Me.IntLbl, 0, 2)
        '
        'IntVal
        '
        Me.IntVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IntVal.Name = "IntVal"
        Me.FrmLyo.Controls.Add(Me.IntVal, 1, 2)
        '
        'OfsLbl
        '
        Me.OfsLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.OfsLbl.AutoSize = true
        Me.OfsLbl.Name = "OfsLbl"
        Me.OfsLbl.Text = "Offset (+Right):"
        Me.FrmLyo.Controls.Add(Me.OfsLbl, 0, 3)
        '
        'OfsVal
        '
        Me.OfsVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OfsVal.Name = "OfsVal"
        Me.FrmLyo.Controls.Add(Me.OfsVal, 1, 3)
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Accept.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.Accept, 0, 4)
        '
        'Cancel
        '
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.Cancel, 1, 4)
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
        Me.FrmLyo.RowCount = 5
        '
        'AliBlkPlace
        '
        Me.AcceptButton = Me.Accept
        Me.AutoSize = true
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 100)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "AliBlkPlace"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Place Blocks Along Alignment"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents AliLbl As System.Windows.Forms.Label
    Public WithEvents AliLst As System.Windows.Forms.ComboBox
    Friend WithEvents BlkLbl As System.Windows.Forms.Label
    Public WithEvents BlkLst As System.Windows.Forms.ComboBox
    Friend WithEvents IntLbl As System.Windows.Forms.Label
    Public WithEvents IntVal As System.Windows.Forms.TextBox
    Friend WithEvents OfsLbl As System.Windows.Forms.Label
    Public WithEvents OfsVal As System.Windows.Forms.TextBox
    Public WithEvents Accept As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
End Class
