<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GeoBoreColumns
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
        Me.ColWidLbl = New System.Windows.Forms.Label()
        Me.ColWid = New System.Windows.Forms.TextBox()
        Me.VerSclLbl = New System.Windows.Forms.Label()
        Me.VerScl = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout
        Me.BtnLyo.SuspendLayout
        Me.SuspendLayout
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.FrmLyo.Controls.Add(Me.ColWidLbl, 0, 0)
        Me.FrmLyo.Controls.Add(Me.ColWid, 1, 0)
        Me.FrmLyo.Controls.Add(Me.VerSclLbl, 0, 1)
        Me.FrmLyo.Controls.Add(Me.VerScl, 1, 1)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 2)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 3
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        '
        'ColWidLbl
        '
        Me.ColWidLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ColWidLbl.AutoSize = true
        Me.ColWidLbl.Name = "ColWidLbl"
        Me.ColWidLbl.Text = "Column Width:"
        '
        'ColWid
        '
        Me.ColWid.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ColWid.Name = "ColWid"
        Me.ColWid.Size = New System.Drawing.Size(200, 20)
        '
        'VerSclLbl
        '
        Me.VerSclLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.VerSclLbl.AutoSize = true
        Me.VerSclLbl.Name = "VerSclLbl"
        Me.VerSclLbl.Text = "Vertical Scale:"
        '
        'VerScl
        '
        Me.VerScl.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.VerScl.Name = "VerScl"
        Me.VerScl.Size = New System.Drawing.Size(200, 20)
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnLyo.AutoSize = true
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Accept, Me.Cancel})
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 28)
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 28)
        Me.Cancel.Text = "Cancel"
        '
        'GeoBoreColumns
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 180)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "GeoBoreColumns"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Borehole Strata Columns"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.BtnLyo.ResumeLayout(false)
        Me.BtnLyo.PerformLayout
        Me.ResumeLayout(false)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ColWidLbl As System.Windows.Forms.Label
    Friend WithEvents ColWid As System.Windows.Forms.TextBox
    Friend WithEvents VerSclLbl As System.Windows.Forms.Label
    Friend WithEvents VerScl As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
