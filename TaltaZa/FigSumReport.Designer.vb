<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FigSumReport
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
        Me.RepGen = New System.Windows.Forms.ToolStripButton()
        Me.FigAll = New System.Windows.Forms.ToolStripButton()
        Me.SepOne = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrSav = New System.Windows.Forms.ToolStripButton()
        Me.TbrBro = New System.Windows.Forms.ToolStripButton()
        Me.TbrCpy = New System.Windows.Forms.ToolStripButton()
        Me.TbrExl = New System.Windows.Forms.ToolStripButton()
        Me.TbrWrd = New System.Windows.Forms.ToolStripButton()
        Me.TbrTbl = New System.Windows.Forms.ToolStripButton()
        Me.NumDec = New System.Windows.Forms.ToolStripComboBox()
        Me.TbrHlp = New System.Windows.Forms.ToolStripButton()
        Me.VerSpl = New System.Windows.Forms.SplitContainer()
        Me.FigLst = New System.Windows.Forms.ListBox()
        Me.WebWin = New System.Windows.Forms.WebBrowser()
        Me.TopBar.SuspendLayout()
        CType(Me.VerSpl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VerSpl.Panel1.SuspendLayout()
        Me.VerSpl.Panel2.SuspendLayout()
        Me.VerSpl.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopBar
        '
        Me.TopBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TopBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RepGen, Me.FigAll, Me.SepOne, Me.TbrSav, Me.TbrBro, Me.TbrCpy, Me.TbrExl, Me.TbrWrd, Me.TbrTbl, Me.NumDec, Me.TbrHlp})
        Me.TopBar.Location = New System.Drawing.Point(0, 0)
        Me.TopBar.Name = "TopBar"
        Me.TopBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TopBar.Size = New System.Drawing.Size(684, 25)
        '
        'RepGen
        '
        Me.RepGen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.RepGen.Name = "RepGen"
        Me.RepGen.Size = New System.Drawing.Size(58, 22)
        Me.RepGen.Text = "Generate"
        '
        'FigAll
        '
        Me.FigAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.FigAll.Name = "FigAll"
        Me.FigAll.Size = New System.Drawing.Size(25, 22)
        Me.FigAll.Text = "All"
        Me.FigAll.ToolTipText = "Select All Figures"
        '
        'SepOne
        '
        Me.SepOne.Name = "SepOne"
        Me.SepOne.Size = New System.Drawing.Size(6, 25)
        '
        'TbrSav
        '
        Me.TbrSav.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrSav.Image = Global.TaltaZa.My.Resources.Resources.SAVE_DK
        Me.TbrSav.Name = "TbrSav"
        Me.TbrSav.Size = New System.Drawing.Size(23, 22)
        Me.TbrSav.Tag = "SAVE"
        Me.TbrSav.Text = "Save to File"
        '
        'TbrBro
        '
        Me.TbrBro.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrBro.Image = Global.TaltaZa.My.Resources.Resources.PRINT_DK
        Me.TbrBro.Name = "TbrBro"
        Me.TbrBro.Size = New System.Drawing.Size(23, 22)
        Me.TbrBro.Tag = "PRINT"
        Me.TbrBro.Text = "Display in Browser"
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
        'TbrTbl
        '
        Me.TbrTbl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TbrTbl.Name = "TbrTbl"
        Me.TbrTbl.Size = New System.Drawing.Size(23, 22)
        Me.TbrTbl.Text = "T"
        Me.TbrTbl.ToolTipText = "Send to Drawing Table"
        '
        'NumDec
        '
        Me.NumDec.AutoSize = False
        Me.NumDec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NumDec.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8"})
        Me.NumDec.Name = "NumDec"
        Me.NumDec.Size = New System.Drawing.Size(45, 23)
        Me.NumDec.ToolTipText = "Decimal Places"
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
        'VerSpl
        '
        Me.VerSpl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VerSpl.Location = New System.Drawing.Point(0, 25)
        Me.VerSpl.Name = "VerSpl"
        Me.VerSpl.Panel1.Controls.Add(Me.FigLst)
        Me.VerSpl.Panel2.Controls.Add(Me.WebWin)
        Me.VerSpl.Size = New System.Drawing.Size(684, 386)
        Me.VerSpl.SplitterDistance = 160
        '
        'FigLst
        '
        Me.FigLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FigLst.IntegralHeight = False
        Me.FigLst.Name = "FigLst"
        Me.FigLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.FigLst.Sorted = True
        '
        'WebWin
        '
        Me.WebWin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebWin.IsWebBrowserContextMenuEnabled = False
        Me.WebWin.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebWin.Name = "WebWin"
        '
        'FigSumReport
        '
        Me.ClientSize = New System.Drawing.Size(684, 411)
        Me.Controls.Add(Me.VerSpl)
        Me.Controls.Add(Me.TopBar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 250)
        Me.Name = "FigSumReport"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Figure Summary Report"
        Me.TopBar.ResumeLayout(False)
        Me.TopBar.PerformLayout()
        Me.VerSpl.Panel1.ResumeLayout(False)
        Me.VerSpl.Panel2.ResumeLayout(False)
        CType(Me.VerSpl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VerSpl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TopBar As System.Windows.Forms.ToolStrip
    Friend WithEvents RepGen As System.Windows.Forms.ToolStripButton
    Friend WithEvents FigAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents SepOne As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TbrSav As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrBro As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrCpy As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrExl As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrWrd As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrTbl As System.Windows.Forms.ToolStripButton
    Friend WithEvents NumDec As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents TbrHlp As System.Windows.Forms.ToolStripButton
    Friend WithEvents VerSpl As System.Windows.Forms.SplitContainer
    Friend WithEvents FigLst As System.Windows.Forms.ListBox
    Friend WithEvents WebWin As System.Windows.Forms.WebBrowser
End Class
