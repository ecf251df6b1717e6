<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AliLabEdges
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
        Me.EdgSel = New System.Windows.Forms.Button()
        Me.EdgStr = New System.Windows.Forms.Label()
        Me.IntLbl = New System.Windows.Forms.Label()
        Me.IntVal = New System.Windows.Forms.TextBox()
        Me.WidLbl = New System.Windows.Forms.Label()
        Me.WidVal = New System.Windows.Forms.TextBox()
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
        'EdgSel
        '
        Me.EdgSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EdgSel.Name = "EdgSel"
        Me.EdgSel.Text = "Select Edges <"
        Me.FrmLyo.Controls.Add(Me.EdgSel, 1, 1)
        '
        'EdgStr
        '
        Me.EdgStr.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EdgStr.Name = "EdgStr"
        Me.EdgStr.Text = "(None)"
        Me.FrmLyo.Controls.Add(Me.EdgStr, 1, 2)
        '
        'IntLbl
        '
        Me.IntLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IntLbl.AutoSize = true
        Me.IntLbl.Name = "IntLbl"
        Me.IntLbl.Text = "Interval:"
        Me.FrmLyo.Controls.Add(Me.IntLbl, 0, 3)
        '
        'IntVal
        '
        Me.IntVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IntVal.Name = "IntVal"
        Me.FrmLyo.Controls.Add(Me.IntVal, 1, 3)
        '
        'WidLbl
        '
        Me.WidLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.WidLbl.AutoSize = true
        Me.WidLbl.Name = "WidLbl"
        Me.WidLbl.Text = "Half Width:"
        Me.FrmLyo.Controls.Add(Me.WidLbl, 0, 4)
        '
        'WidVal
        '
        Me.WidVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WidVal.Name = "WidVal"
        Me.FrmLyo.Controls.Add(Me.WidVal, 1, 4)
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Accept.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.Accept, 0, 5)
        '
        'Cancel
        '
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.Cancel, 1, 5)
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
        Me.FrmLyo.RowCount = 6
        '
        'AliLabEdges
        '
        Me.AcceptButton = Me.Accept
        Me.AutoSize = true
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 100)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "AliLabEdges"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Label Edges Along Alignment"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents AliLbl As System.Windows.Forms.Label
    Public WithEvents AliLst As System.Windows.Forms.ComboBox
    Public WithEvents EdgSel As System.Windows.Forms.Button
    Friend WithEvents EdgStr As System.Windows.Forms.Label
    Friend WithEvents IntLbl As System.Windows.Forms.Label
    Public WithEvents IntVal As System.Windows.Forms.TextBox
    Friend WithEvents WidLbl As System.Windows.Forms.Label
    Public WithEvents WidVal As System.Windows.Forms.TextBox
    Public WithEvents Accept As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
End Class
