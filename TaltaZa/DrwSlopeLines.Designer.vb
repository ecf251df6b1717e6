<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrwSlopeLines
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
        Me.SelTop = New System.Windows.Forms.Button()
        Me.TopStr = New System.Windows.Forms.Label()
        Me.SelBot = New System.Windows.Forms.Button()
        Me.BotStr = New System.Windows.Forms.Label()
        Me.SpcLbl = New System.Windows.Forms.Label()
        Me.SpcVal = New System.Windows.Forms.TextBox()
        Me.ShtLbl = New System.Windows.Forms.Label()
        Me.ShtPct = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.FrmLyo.SuspendLayout
        Me.SuspendLayout
        '
        'SelTop
        '
        Me.SelTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelTop.Name = "SelTop"
        Me.SelTop.Text = "Select Top Line <"
        Me.FrmLyo.Controls.Add(Me.SelTop, 1, 0)
        '
        'TopStr
        '
        Me.TopStr.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TopStr.Name = "TopStr"
        Me.TopStr.Text = "(None)"
        Me.FrmLyo.Controls.Add(Me.TopStr, 1, 1)
        '
        'SelBot
        '
        Me.SelBot.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelBot.Name = "SelBot"
        Me.SelBot.Text = "Select Bottom Line <"
        Me.FrmLyo.Controls.Add(Me.SelBot, 1, 2)
        '
        'BotStr
        '
        Me.BotStr.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BotStr.Name = "BotStr"
        Me.BotStr.Text = "(None)"
        Me.FrmLyo.Controls.Add(Me.BotStr, 1, 3)
        '
        'SpcLbl
        '
        Me.SpcLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SpcLbl.AutoSize = true
        Me.SpcLbl.Name = "SpcLbl"
        Me.SpcLbl.Text = "Spacing:"
        Me.FrmLyo.Controls.Add(Me.SpcLbl, 0, 4)
        '
        'SpcVal
        '
        Me.SpcVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpcVal.Name = "SpcVal"
        Me.FrmLyo.Controls.Add(Me.SpcVal, 1, 4)
        '
        'ShtLbl
        '
        Me.ShtLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ShtLbl.AutoSize = true
        Me.ShtLbl.Name = "ShtLbl"
        Me.ShtLbl.Text = "Short Line %:"
        Me.FrmLyo.Controls.Add(Me.ShtLbl, 0, 5)
        '
        'ShtPct
        '
        Me.ShtPct.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShtPct.Name = "ShtPct"
        Me.FrmLyo.Controls.Add(Me.ShtPct, 1, 5)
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
        'DrwSlopeLines
        '
        Me.AcceptButton = Me.Accept
        Me.AutoSize = true
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(280, 100)
        Me.Controls.Add(Me.FrmLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "DrwSlopeLines"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Slope Lines"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Public WithEvents SelTop As System.Windows.Forms.Button
    Friend WithEvents TopStr As System.Windows.Forms.Label
    Public WithEvents SelBot As System.Windows.Forms.Button
    Friend WithEvents BotStr As System.Windows.Forms.Label
    Friend WithEvents SpcLbl As System.Windows.Forms.Label
    Public WithEvents SpcVal As System.Windows.Forms.TextBox
    Friend WithEvents ShtLbl As System.Windows.Forms.Label
    Public WithEvents ShtPct As System.Windows.Forms.TextBox
    Public WithEvents Accept As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
End Class
