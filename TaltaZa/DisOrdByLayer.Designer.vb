<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DisOrdByLayer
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
        Me.LayLab = New System.Windows.Forms.Label()
        Me.LayLst = New System.Windows.Forms.ListBox()
        Me.LayUp = New System.Windows.Forms.Button()
        Me.LayDwn = New System.Windows.Forms.Button()
        Me.BtnLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout
        Me.BtnLyo.SuspendLayout
        Me.SuspendLayout
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 2
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.FrmLyo.Controls.Add(Me.LayLab, 0, 0)
        Me.FrmLyo.Controls.Add(Me.LayLst, 0, 1)
        Me.FrmLyo.Controls.Add(Me.LayUp, 1, 1)
        Me.FrmLyo.Controls.Add(Me.LayDwn, 1, 2)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 4)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 5
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.Size = New System.Drawing.Size(278, 305)
        '
        'LayLab
        '
        Me.LayLab.AutoSize = true
        Me.LayLab.Location = New System.Drawing.Point(3, 3)
        Me.LayLab.Margin = New System.Windows.Forms.Padding(3)
        Me.LayLab.Name = "LayLab"
        Me.LayLab.Size = New System.Drawing.Size(150, 13)
        Me.LayLab.Text = "Layers (top of list drawn on top)"
        '
        'LayLst
        '
        Me.LayLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayLst.IntegralHeight = false
        Me.LayLst.Location = New System.Drawing.Point(3, 22)
        Me.LayLst.Name = "LayLst"
        Me.FrmLyo.SetRowSpan(Me.LayLst, 3)
        Me.LayLst.Size = New System.Drawing.Size(200, 240)
        '
        'LayUp
        '
        Me.LayUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LayUp.AutoSize = true
        Me.LayUp.Location = New System.Drawing.Point(209, 22)
        Me.LayUp.Name = "LayUp"
        Me.LayUp.Size = New System.Drawing.Size(66, 23)
        Me.LayUp.Text = "Up"
        '
        'LayDwn
        '
        Me.LayDwn.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LayDwn.AutoSize = true
        Me.LayDwn.Location = New System.Drawing.Point(209, 51)
        Me.LayDwn.Name = "LayDwn"
        Me.LayDwn.Size = New System.Drawing.Size(66, 23)
        Me.LayDwn.Text = "Down"
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnLyo.AutoSize = true
        Me.BtnLyo.ColumnCount = 2
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 2)
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.BtnLyo.Controls.Add(Me.Accept, 0, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
        Me.BtnLyo.Location = New System.Drawing.Point(70, 268)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.BtnLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.BtnLyo.Size = New System.Drawing.Size(138, 32)
        '
        'Accept
        '
        Me.Accept.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Accept.AutoSize = true
        Me.Accept.Location = New System.Drawing.Point(3, 3)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(63, 26)
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Cancel.AutoSize = true
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(72, 3)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(63, 26)
        Me.Cancel.Text = "Cancel"
        '
        'DisOrdByLayer
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(284, 311)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.MinimumSize = New System.Drawing.Size(220, 250)
        Me.Name = "DisOrdByLayer"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Draw Order By Layer"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.BtnLyo.ResumeLayout(false)
        Me.BtnLyo.PerformLayout
        Me.ResumeLayout(false)

    End Sub
    Public WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Public WithEvents LayLab As System.Windows.Forms.Label
    Public WithEvents LayLst As System.Windows.Forms.ListBox
    Public WithEvents LayUp As System.Windows.Forms.Button
    Public WithEvents LayDwn As System.Windows.Forms.Button
    Public WithEvents BtnLyo As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Accept As System.Windows.Forms.Button
    Public WithEvents Cancel As System.Windows.Forms.Button
End Class
