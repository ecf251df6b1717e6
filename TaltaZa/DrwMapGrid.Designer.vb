<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrwMapGrid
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
        Me.MinLbl = New System.Windows.Forms.Label()
        Me.MinX = New System.Windows.Forms.TextBox()
        Me.MinY = New System.Windows.Forms.TextBox()
        Me.MaxLbl = New System.Windows.Forms.Label()
        Me.MaxX = New System.Windows.Forms.TextBox()
        Me.MaxY = New System.Windows.Forms.TextBox()
        Me.SelWin = New System.Windows.Forms.Button()
        Me.IntLbl = New System.Windows.Forms.Label()
        Me.IntVal = New System.Windows.Forms.TextBox()
        Me.GrdLin = New System.Windows.Forms.RadioButton()
        Me.GrdTic = New System.Windows.Forms.RadioButton()
        Me.TicLbl = New System.Windows.Forms.Label()
        Me.TicSiz = New System.Windows.Forms.TextBox()
        Me.TxtLbl = New System.Windows.Forms.Label()
        Me.TxtHgt = New System.Windows.Forms.TextBox()
        Me.DecLbl = New System.Windows.Forms.Label()
        Me.DecNum = New System.Windows.Forms.NumericUpDown()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.FrmLyo.SuspendLayout
        Me.SuspendLayout
        '
        'MinLbl
        '
        Me.MinLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.MinLbl.AutoSize = true
        Me.MinLbl.Name = "MinLbl"
        Me.MinLbl.Text = "Window Min X, Y:"
        Me.FrmLyo.Controls.Add(Me.MinLbl, 0, 0)
        '
        'MinX
        '
        Me.MinX.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MinX.Name = "MinX"
        Me.FrmLyo.Controls.Add(Me.MinX, 1, 0)
        '
        'MinY
        '
        Me.MinY.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MinY.Name = "MinY"
        Me.FrmLyo.Controls.Add(Me.MinY, 1, 1)
        '
        'MaxLbl
        '
        Me.MaxLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.MaxLbl.AutoSize = true
        Me.MaxLbl.Name = "MaxLbl"
        Me.MaxLbl.Text = "Window Max X, Y:"
        Me.FrmLyo.Controls.Add(Me.MaxLbl, 0, 2)
        '
        'MaxX
        '
        Me.MaxX.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxX.Name = "MaxX"
        Me.FrmLyo.Controls.Add(Me.MaxX, 1, 2)
        '
        'MaxY
        '
        Me.MaxY.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxY.Name = "MaxY"
        Me.FrmLyo.Controls.Add(Me.MaxY, 1, 3)
        '
        'SelWin
        '
        Me.SelWin.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelWin.Name = "SelWin"
        Me.SelWin.Text = "Pick Window <"
        Me.FrmLyo.Controls.Add(Me.SelWin, 1, 4)
        '
        'IntLbl
        '
        Me.IntLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IntLbl.AutoSize = true
        Me.IntLbl.Name = "IntLbl"
        Me.IntLbl.Text = "Interval:"
        Me.FrmLyo.Controls.Add(Me.IntLbl, 0, 5)
        '
        'IntVal
        '
        Me.IntVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IntVal.Name = "IntVal"
        Me.FrmLyo.Controls.Add(Me.IntVal, 1, 5)
        '
        'GrdLin
        '
        Me.GrdLin.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrdLin.Name = "GrdLin"
        Me.GrdLin.Text = "Grid Lines"
        Me.FrmLyo.Controls.Add(Me.GrdLin, 1, 6)
        '
        'GrdTic
        '
        Me.GrdTic.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrdTic.Name = "GrdTic"
        Me.GrdTic.Text = "Grid Ticks"
        Me.FrmLyo.Controls.Add(Me.GrdTic, 1, 7)
        '
        'TicLbl
        '
        Me.TicLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TicLbl.AutoSize = true
        Me.TicLbl.Name = "TicLbl"
        Me.TicLbl.Text = "Tick Size:"
        Me.FrmLyo.Controls.Add(Me.TicLbl, 0, 8)
        '
        'TicSiz
        '
        Me.TicSiz.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TicSiz.Name = "TicSiz"
        Me.FrmLyo.Controls.Add(Me.TicSiz, 1, 8)
        '
        'TxtLbl
        '
        Me.TxtLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TxtLbl.AutoSize = true
        Me.TxtLbl.Name = "TxtLbl"
        Me.TxtLbl.Text = "Text Height:"
        Me.FrmLyo.Controls.Add(Me.TxtLbl, 0, 9)
        '
        'TxtHgt
        '
        Me.TxtHgt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtHgt.Name = "TxtHgt"
        Me.FrmLyo.Controls.Add(Me.TxtHgt, 1, 9)
        '
        'DecLbl
        '
        Me.DecLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DecLbl.AutoSize = true
        Me.DecLbl.Name = "DecLbl"
        Me.DecLbl.Text = "Decimals:"
        Me.FrmLyo.Controls.Add(Me.DecLbl, 0, 10)
        '
        'DecNum
        '
        Me.DecNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DecNum.Name = "DecNum"
        Me.DecNum.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.FrmLyo.Controls.Add(Me.DecNum, 1, 10)
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Accept.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.Accept, 0, 11)
        '
        'Cancel
        '
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(90, 26)
        Me.FrmLyo.Controls.Add(Me.Cancel, 1, 11)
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
        Me.FrmLyo.RowCount = 12
        '
        'DrwMapGrid
        '
        Me.AcceptButton = Me.Accept
        Me.AutoSize = true
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 100)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "DrwMapGrid"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Map Grid"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents MinLbl As System.Windows.Forms.Label
    Public WithEvents MinX As System.Windows.Forms.TextBox
    Public WithEvents MinY As System.Windows.Forms.TextBox
    Friend WithEvents MaxLbl As System.Windows.Forms.Label
    Public WithEvents MaxX As System.Windows.Forms.TextBox
    Public WithEvents MaxY As System.Windows.Forms.TextBox
    Public WithEvents SelWin As System.Windows.Forms.Button
    Friend WithEvents IntLbl As System.Windows.Forms.Label
    Public WithEvents IntVal As System.Windows.Forms.TextBox
    Public WithEvents GrdLin As System.Windows.Forms.RadioButton
    Public WithEvents GrdTic As System.Windows.Forms.RadioButton
    Friend WithEvents TicLbl As System.Windows.Forms.Label
    Public WithEvents TicSiz As System.Windows.Forms.TextBox
    Friend WithEvents TxtLbl As System.Windows.Forms.Label
    Public WithEvents TxtHgt As System.Windows.Forms.TextBox
    Friend WithEvents DecLbl As System.Windows.Forms.Label
    Public WithEvents DecNum As System.Windows.Forms.NumericUpDown
    Public WithEvents Accept As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
End Class
