<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppProject
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.PrjTre = New System.Windows.Forms.TreeView()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.PrjRef = New System.Windows.Forms.Button()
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
        Me.FrmLyo.Controls.Add(Me.PrjTre, 0, 0)
        Me.FrmLyo.SetColumnSpan(Me.PrjTre, 3)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 1)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 2
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        '
        'PrjTre
        '
        Me.PrjTre.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrjTre.Name = "PrjTre"
        Me.PrjTre.Size = New System.Drawing.Size(268, 180)
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnLyo.AutoSize = true
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.PrjRef})
        Me.BtnLyo.Name = "BtnLyo"
        '
        'PrjRef
        '
        Me.PrjRef.Name = "PrjRef"
        Me.PrjRef.Size = New System.Drawing.Size(75, 28)
        Me.PrjRef.Text = "Refresh"
        '
        'AppProject
        '
        Me.Controls.Add(Me.FrmLyo)
        Me.Name = "AppProject"
        Me.Size = New System.Drawing.Size(280, 400)
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.BtnLyo.ResumeLayout(false)
        Me.BtnLyo.PerformLayout
        Me.ResumeLayout(false)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PrjTre As System.Windows.Forms.TreeView
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PrjRef As System.Windows.Forms.Button
End Class
