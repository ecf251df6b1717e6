<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParDetReport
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
        Me.ParAll = New System.Windows.Forms.ToolStripButton()
        Me.SepOne = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrTbl = New System.Windows.Forms.ToolStripButton()
        Me.VerSpl = New System.Windows.Forms.SplitContainer()
        Me.ParLst = New System.Windows.Forms.ListBox()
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
        Me.TopBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RepGen, Me.ParAll, Me.SepOne, Me.TbrTbl})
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
        'ParAll
        '
        Me.ParAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ParAll.Name = "ParAll"
        Me.ParAll.Size = New System.Drawing.Size(25, 22)
        Me.ParAll.Text = "All"
        Me.ParAll.ToolTipText = "Select All Parcels"
        '
        'SepOne
        '
        Me.SepOne.Name = "SepOne"
        Me.SepOne.Size = New System.Drawing.Size(6, 25)
        '
        'TbrTbl
        '
        Me.TbrTbl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TbrTbl.Name = "TbrTbl"
        Me.TbrTbl.Size = New System.Drawing.Size(23, 22)
        Me.TbrTbl.Text = "T"
        Me.TbrTbl.ToolTipText = "Send to Drawing Table"
        '
        'VerSpl
        '
        Me.VerSpl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VerSpl.Location = New System.Drawing.Point(0, 25)
        Me.VerSpl.Name = "VerSpl"
        Me.VerSpl.Panel1.Controls.Add(Me.ParLst)
        Me.VerSpl.Panel2.Controls.Add(Me.WebWin)
        Me.VerSpl.Size = New System.Drawing.Size(684, 386)
        Me.VerSpl.SplitterDistance = 160
        '
        'ParLst
        '
        Me.ParLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParLst.IntegralHeight = False
        Me.ParLst.Name = "ParLst"
        Me.ParLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ParLst.Sorted = True
        '
        'WebWin
        '
        Me.WebWin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebWin.IsWebBrowserContextMenuEnabled = False
        Me.WebWin.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebWin.Name = "WebWin"
        '
        'ParDetReport
        '
        Me.ClientSize = New System.Drawing.Size(684, 411)
        Me.Controls.Add(Me.VerSpl)
        Me.Controls.Add(Me.TopBar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 250)
        Me.Name = "ParDetReport"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Parcel Detail Report"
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
    Friend WithEvents ParAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents SepOne As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TbrTbl As System.Windows.Forms.ToolStripButton
    Friend WithEvents VerSpl As System.Windows.Forms.SplitContainer
    Friend WithEvents ParLst As System.Windows.Forms.ListBox
    Friend WithEvents WebWin As System.Windows.Forms.WebBrowser
End Class
