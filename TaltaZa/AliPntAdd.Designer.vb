<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AliPntAdd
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
        Me.NumLbl = New System.Windows.Forms.Label()
        Me.PntNum = New System.Windows.Forms.TextBox()
        Me.StaLbl = New System.Windows.Forms.Label()
        Me.StaVal = New System.Windows.Forms.TextBox()
        Me.OfsLbl = New System.Windows.Forms.Label()
        Me.OfsVal = New System.Windows.Forms.TextBox()
        Me.ElvLbl = New System.Windows.Forms.Label()
        Me.ElvVal = New System.Windows.Forms.TextBox()
        Me.DesLbl = New System.Windows.Forms.Label()
        Me.DesVal = New System.Windows.Forms.TextBox()
        Me.AddPnt = New System.Windows.Forms.Button()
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
        'NumLbl
        '
        Me.NumLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.NumLbl.AutoSize = true
        Me.NumLbl.Name = "NumLbl"
        Me.NumLbl.Text = "Point:"
        Me.FrmLyo.Controls.Add(Me.NumLbl, 0, 1)
        '
        'PntNum
        '
        Me.PntNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PntNum.Name = "PntNum"
        Me.FrmLyo.Controls.Add(Me.PntNum, 1, 1)
        '
        'StaLbl
        '
        Me.StaLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.StaLbl.AutoSize = true
        Me.StaLbl.Name = "StaLbl"
        Me.StaLbl.Text = "Station:"
        Me.FrmLyo.Controls.Add(Me.StaLbl, 0, 2)
        '
        'StaVal
        '
        Me.StaVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StaVal.Name = "StaVal"
        Me.FrmLyo.Controls.Add(Me.StaVal, 1, 2)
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
        'ElvLbl
        '
        Me.ElvLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ElvLbl.AutoSize = true
        Me.ElvLbl.Name = "ElvLbl"
        Me.ElvLbl.Text = "Elevation:"
        Me.FrmLyo.Controls.Add(Me.ElvLbl, 0, 4)
        '
        'ElvVal
        '
        Me.ElvVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ElvVal.Name = "ElvVal"
        Me.FrmLyo.Controls.Add(Me.ElvVal, 1, 4)
        '
        'DesLbl
        '
        Me.DesLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DesLbl.AutoSize = true
        Me.DesLbl.Name = "DesLbl"
        Me.DesLbl.Text = "Description:"
        Me.FrmLyo.Controls.Add(Me.DesLbl, 0, 5)
        '
        'DesVal
        '
        Me.DesVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DesVal.Name = "DesVal"
        Me.FrmLyo.Controls.Add(Me.DesVal, 1, 5)
        '
        'AddPnt
        '
        Me.AddPnt.Name = "AddPnt"
        Me.AddPnt.Text = "Add"
        Me.AddPnt.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.AddPnt, 0, 6)
        '
        'Cancel
        '
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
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
        'AliPntAdd
        '
        Me.AcceptButton = Me.AddPnt
        Me.AutoSize = true
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 100)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "AliPntAdd"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Points by Station/Offset"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents AliLbl As System.Windows.Forms.Label
    Public WithEvents AliLst As System.Windows.Forms.ComboBox
    Friend WithEvents NumLbl As System.Windows.Forms.Label
    Public WithEvents PntNum As System.Windows.Forms.TextBox
    Friend WithEvents StaLbl As System.Windows.Forms.Label
    Public WithEvents StaVal As System.Windows.Forms.TextBox
    Friend WithEvents OfsLbl As System.Windows.Forms.Label
    Public WithEvents OfsVal As System.Windows.Forms.TextBox
    Friend WithEvents ElvLbl As System.Windows.Forms.Label
    Public WithEvents ElvVal As System.Windows.Forms.TextBox
    Friend WithEvents DesLbl As System.Windows.Forms.Label
    Public WithEvents DesVal As System.Windows.Forms.TextBox
    Public WithEvents AddPnt As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
End Class
