<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImgLinkInspect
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
        Me.StaOne = New System.Windows.Forms.StatusStrip()
        Me.ImgClr = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FilLbl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PicBox = New System.Windows.Forms.PictureBox()
        Me.StaTwo = New System.Windows.Forms.StatusStrip()
        Me.ShoHlp = New System.Windows.Forms.ToolStripStatusLabel()
        Me.CrdLbl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.DirLbl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PixLbl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.StaOne.SuspendLayout()
        Me.StaTwo.SuspendLayout()
        Me.FrmLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'StaOne
        '
        Me.StaOne.BackColor = System.Drawing.Color.Transparent
        Me.StaOne.Dock = System.Windows.Forms.DockStyle.None
        Me.StaOne.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImgClr, Me.FilLbl})
        Me.StaOne.Location = New System.Drawing.Point(0, 307)
        Me.StaOne.Name = "StaOne"
        Me.StaOne.Size = New System.Drawing.Size(87, 24)
        Me.StaOne.SizingGrip = False
        '
        'ImgClr
        '
        Me.ImgClr.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ImgClr.Name = "ImgClr"
        Me.ImgClr.Size = New System.Drawing.Size(19, 19)
        Me.ImgClr.Text = "C"
        Me.ImgClr.ToolTipText = "Clear current image"
        '
        'FilLbl
        '
        Me.FilLbl.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.FilLbl.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.FilLbl.Name = "FilLbl"
        Me.FilLbl.Size = New System.Drawing.Size(22, 19)
        Me.FilLbl.Spring = True
        Me.FilLbl.Text = "..."
        '
        'PicBox
        '
        Me.PicBox.BackColor = System.Drawing.Color.White
        Me.PicBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PicBox.Location = New System.Drawing.Point(3, 3)
        Me.PicBox.Name = "PicBox"
        Me.PicBox.Size = New System.Drawing.Size(220, 301)
        Me.PicBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'StaTwo
        '
        Me.StaTwo.Dock = System.Windows.Forms.DockStyle.None
        Me.StaTwo.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShoHlp, Me.DirLbl, Me.PixLbl, Me.CrdLbl})
        Me.StaTwo.Location = New System.Drawing.Point(0, 331)
        Me.StaTwo.Name = "StaTwo"
        Me.StaTwo.Size = New System.Drawing.Size(96, 24)
        Me.StaTwo.SizingGrip = False
        Me.StaTwo.Text = "StatusStrip1"
        '
        'ShoHlp
        '
        Me.ShoHlp.AutoSize = False
        Me.ShoHlp.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(19, 19)
        Me.ShoHlp.Text = "?"
        Me.ShoHlp.ToolTipText = "Show Help"
        '
        'CrdLbl
        '
        Me.CrdLbl.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.CrdLbl.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.CrdLbl.Name = "CrdLbl"
        Me.CrdLbl.Size = New System.Drawing.Size(22, 19)
        Me.CrdLbl.Spring = True
        Me.CrdLbl.Text = "..."
        '
        'DirLbl
        '
        Me.DirLbl.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.DirLbl.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.DirLbl.Name = "DirLbl"
        Me.DirLbl.Size = New System.Drawing.Size(20, 19)
        Me.DirLbl.Text = "..."
        '
        'PixLbl
        '
        Me.PixLbl.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.PixLbl.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.PixLbl.Name = "PixLbl"
        Me.PixLbl.Size = New System.Drawing.Size(20, 19)
        Me.PixLbl.Text = "..."
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.PicBox, 0, 0)
        Me.FrmLyo.Controls.Add(Me.StaTwo, 0, 2)
        Me.FrmLyo.Controls.Add(Me.StaOne, 0, 1)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(0, 0)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 3
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.Size = New System.Drawing.Size(226, 355)
        '
        'ImgLinkInspect
        '
        Me.Controls.Add(Me.FrmLyo)
        Me.Name = "ImgLinkInspect"
        Me.Size = New System.Drawing.Size(226, 355)
        Me.StaOne.ResumeLayout(False)
        Me.StaOne.PerformLayout()
        Me.StaTwo.ResumeLayout(False)
        Me.StaTwo.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents StaOne As System.Windows.Forms.StatusStrip
    Friend WithEvents FilLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PicBox As System.Windows.Forms.PictureBox
    Friend WithEvents ImgClr As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StaTwo As System.Windows.Forms.StatusStrip
    Friend WithEvents PixLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DirLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CrdLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ShoHlp As System.Windows.Forms.ToolStripStatusLabel

End Class
