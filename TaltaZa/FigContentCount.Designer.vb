<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FigContentCount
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
        Me.TopBar = New System.Windows.Forms.ToolStrip()
        Me.FigSel = New System.Windows.Forms.ToolStripButton()
        Me.SepOne = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrCpy = New System.Windows.Forms.ToolStripButton()
        Me.TbrExl = New System.Windows.Forms.ToolStripButton()
        Me.TbrWrd = New System.Windows.Forms.ToolStripButton()
        Me.TbrFil = New System.Windows.Forms.ToolStripButton()
        Me.TbrTbl = New System.Windows.Forms.ToolStripButton()
        Me.UseFmt = New System.Windows.Forms.ToolStripButton()
        Me.TbrHlp = New System.Windows.Forms.ToolStripButton()
        Me.CntGrd = New System.Windows.Forms.DataGridView()
        Me.ColNam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColTyp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColLay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColVtx = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSeg = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColLin = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColArc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColCls = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StaBar = New System.Windows.Forms.StatusStrip()
        Me.StaLab = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TopBar.SuspendLayout()
        CType(Me.CntGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StaBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopBar
        '
        Me.TopBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TopBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FigSel, Me.SepOne, Me.TbrCpy, Me.TbrExl, Me.TbrWrd, Me.TbrFil, Me.TbrTbl, Me.UseFmt, Me.TbrHlp})
        Me.TopBar.Location = New System.Drawing.Point(0, 0)
        Me.TopBar.Name = "TopBar"
        Me.TopBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TopBar.Size = New System.Drawing.Size(584, 25)
        '
        'FigSel
        '
        Me.FigSel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FigSel.Image = Global.TaltaZa.My.Resources.Resources.PICKOBJ_DK
        Me.FigSel.Name = "FigSel"
        Me.FigSel.Size = New System.Drawing.Size(23, 22)
        Me.FigSel.Tag = "PICKOBJ"
        Me.FigSel.Text = "Select Figures"
        '
        'SepOne
        '
        Me.SepOne.Name = "SepOne"
        Me.SepOne.Size = New System.Drawing.Size(6, 25)
        '
        'TbrCpy
        '
        Me.TbrCpy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrCpy.Image = Global.TaltaZa.My.Resources.Resources.COPY_DK
        Me.TbrCpy.Name = "TbrCpy"
        Me.TbrCpy.Size = New System.Drawing.Size(23, 22)
        Me.TbrCpy.Tag = "COPY"
        Me.TbrCpy.Text = "Copy to Clipboard"
        '
        'TbrExl
        '
        Me.TbrExl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrExl.Image = Global.TaltaZa.My.Resources.Resources.EXCEL_DK
        Me.TbrExl.Name = "TbrExl"
        Me.TbrExl.Size = New System.Drawing.Size(23, 22)
        Me.TbrExl.Tag = "EXCEL"
        Me.TbrExl.Text = "Send to Excel"
        '
        'TbrWrd
        '
        Me.TbrWrd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrWrd.Image = Global.TaltaZa.My.Resources.Resources.WORD_DK
        Me.TbrWrd.Name = "TbrWrd"
        Me.TbrWrd.Size = New System.Drawing.Size(23, 22)
        Me.TbrWrd.Tag = "WORD"
        Me.TbrWrd.Text = "Send to Word"
        '
        'TbrFil
        '
        Me.TbrFil.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrFil.Image = Global.TaltaZa.My.Resources.Resources.SAVE_DK
        Me.TbrFil.Name = "TbrFil"
        Me.TbrFil.Size = New System.Drawing.Size(23, 22)
        Me.TbrFil.Tag = "SAVE"
        Me.TbrFil.Text = "Save to File"
        '
        'TbrTbl
        '
        Me.TbrTbl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TbrTbl.Name = "TbrTbl"
        Me.TbrTbl.Size = New System.Drawing.Size(23, 22)
        Me.TbrTbl.Text = "T"
        Me.TbrTbl.ToolTipText = "Send to Drawing Table"
        '
        'UseFmt
        '
        Me.UseFmt.CheckOnClick = True
        Me.UseFmt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.UseFmt.Name = "UseFmt"
        Me.UseFmt.Size = New System.Drawing.Size(23, 22)
        Me.UseFmt.Text = "F"
        Me.UseFmt.ToolTipText = "Send Formatted Text"
        '
        'TbrHlp
        '
        Me.TbrHlp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrHlp.Image = Global.TaltaZa.My.Resources.Resources.HELP_DK
        Me.TbrHlp.Name = "TbrHlp"
        Me.TbrHlp.Size = New System.Drawing.Size(23, 22)
        Me.TbrHlp.Tag = "HELP"
        Me.TbrHlp.Text = "Help"
        '
        'CntGrd
        '
        Me.CntGrd.AllowUserToAddRows = False
        Me.CntGrd.AllowUserToDeleteRows = False
        Me.CntGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColNam, Me.ColTyp, Me.ColLay, Me.ColVtx, Me.ColSeg, Me.ColLin, Me.ColArc, Me.ColCls})
        Me.CntGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CntGrd.Location = New System.Drawing.Point(0, 25)
        Me.CntGrd.Name = "CntGrd"
        Me.CntGrd.ReadOnly = True
        Me.CntGrd.RowHeadersVisible = False
        Me.CntGrd.Size = New System.Drawing.Size(584, 314)
        '
        'ColNam
        '
        Me.ColNam.HeaderText = "Name"
        Me.ColNam.Name = "ColNam"
        '
        'ColTyp
        '
        Me.ColTyp.HeaderText = "Type"
        Me.ColTyp.Name = "ColTyp"
        '
        'ColLay
        '
        Me.ColLay.HeaderText = "Layer"
        Me.ColLay.Name = "ColLay"
        '
        'ColVtx
        '
        Me.ColVtx.HeaderText = "Vertices"
        Me.ColVtx.Name = "ColVtx"
        Me.ColVtx.Width = 60
        '
        'ColSeg
        '
        Me.ColSeg.HeaderText = "Segments"
        Me.ColSeg.Name = "ColSeg"
        Me.ColSeg.Width = 65
        '
        'ColLin
        '
        Me.ColLin.HeaderText = "Lines"
        Me.ColLin.Name = "ColLin"
        Me.ColLin.Width = 50
        '
        'ColArc
        '
        Me.ColArc.HeaderText = "Arcs"
        Me.ColArc.Name = "ColArc"
        Me.ColArc.Width = 50
        '
        'ColCls
        '
        Me.ColCls.HeaderText = "Closed"
        Me.ColCls.Name = "ColCls"
        Me.ColCls.Width = 50
        '
        'StaBar
        '
        Me.StaBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StaLab})
        Me.StaBar.Location = New System.Drawing.Point(0, 339)
        Me.StaBar.Name = "StaBar"
        Me.StaBar.Size = New System.Drawing.Size(584, 22)
        '
        'StaLab
        '
        Me.StaLab.Name = "StaLab"
        Me.StaLab.Size = New System.Drawing.Size(100, 17)
        Me.StaLab.Text = "Select Figures ..."
        '
        'FigContentCount
        '
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.CntGrd)
        Me.Controls.Add(Me.StaBar)
        Me.Controls.Add(Me.TopBar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Name = "FigContentCount"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Figure Content Count"
        Me.TopBar.ResumeLayout(False)
        Me.TopBar.PerformLayout()
        CType(Me.CntGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StaBar.ResumeLayout(False)
        Me.StaBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TopBar As System.Windows.Forms.ToolStrip
    Friend WithEvents FigSel As System.Windows.Forms.ToolStripButton
    Friend WithEvents SepOne As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TbrCpy As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrExl As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrWrd As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrFil As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrTbl As System.Windows.Forms.ToolStripButton
    Friend WithEvents UseFmt As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrHlp As System.Windows.Forms.ToolStripButton
    Friend WithEvents CntGrd As System.Windows.Forms.DataGridView
    Friend WithEvents ColNam As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColTyp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColLay As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColVtx As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColSeg As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColLin As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColArc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCls As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StaBar As System.Windows.Forms.StatusStrip
    Friend WithEvents StaLab As System.Windows.Forms.ToolStripStatusLabel
End Class
