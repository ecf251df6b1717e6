<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EntDataTable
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EntDataTable))
        Me.VerBar = New System.Windows.Forms.ToolStrip()
        Me.RowIns = New System.Windows.Forms.ToolStripButton()
        Me.RowDel = New System.Windows.Forms.ToolStripButton()
        Me.HorOne = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrZom = New System.Windows.Forms.ToolStripButton()
        Me.HorTwo = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrCpy = New System.Windows.Forms.ToolStripButton()
        Me.TbrPrt = New System.Windows.Forms.ToolStripButton()
        Me.TbrTbl = New System.Windows.Forms.ToolStripButton()
        Me.TbrExl = New System.Windows.Forms.ToolStripButton()
        Me.TbrWrd = New System.Windows.Forms.ToolStripButton()
        Me.HorThr = New System.Windows.Forms.ToolStripSeparator()
        Me.ShoHlp = New System.Windows.Forms.ToolStripButton()
        Me.TopBar = New System.Windows.Forms.ToolStrip()
        Me.TblLod = New System.Windows.Forms.ToolStripButton()
        Me.TblSav = New System.Windows.Forms.ToolStripButton()
        Me.WrkGrd = New System.Windows.Forms.DataGridView()
        Me.ColNam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColTyp = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColDec = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColSrc = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.TooTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.LnkScn = New System.Windows.Forms.Button()
        Me.PrpLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LnkAll = New System.Windows.Forms.RadioButton()
        Me.LnkGrp = New System.Windows.Forms.RadioButton()
        Me.LnkLay = New System.Windows.Forms.RadioButton()
        Me.LnkNam = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DxfTyp = New System.Windows.Forms.ComboBox()
        Me.DxfSel = New System.Windows.Forms.Button()
        Me.PrpFrm = New System.Windows.Forms.GroupBox()
        Me.TblUpd = New System.Windows.Forms.ToolStripButton()
        Me.VerBar.SuspendLayout()
        Me.TopBar.SuspendLayout()
        Me.PrpLyo.SuspendLayout()
        Me.PrpFrm.SuspendLayout()
        Me.SuspendLayout()
        '
        'VerBar
        '
        Me.VerBar.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.VerBar.Dock = System.Windows.Forms.DockStyle.None
        Me.VerBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.VerBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RowIns, Me.RowDel, Me.HorOne, Me.TbrZom, Me.HorTwo, Me.TbrCpy, Me.TbrPrt, Me.TbrTbl, Me.TbrExl, Me.TbrWrd, Me.HorThr, Me.ShoHlp})
        Me.VerBar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.VerBar.Location = New System.Drawing.Point(426, 53)
        Me.VerBar.Name = "VerBar"
        Me.VerBar.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.VerBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.VerBar.Size = New System.Drawing.Size(23, 230)
        '
        'RowIns
        '
        Me.RowIns.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RowIns.Image = Global.TaltaZa.My.Resources.Resources.ROWINSMID_DK
        Me.RowIns.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.RowIns.Name = "RowIns"
        Me.RowIns.Size = New System.Drawing.Size(22, 20)
        Me.RowIns.Tag = "ROWINSMID"
        Me.RowIns.Text = "Add Column"
        '
        'RowDel
        '
        Me.RowDel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RowDel.Image = Global.TaltaZa.My.Resources.Resources.ROWDELMID_DK
        Me.RowDel.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.RowDel.Name = "RowDel"
        Me.RowDel.Size = New System.Drawing.Size(22, 20)
        Me.RowDel.Tag = "ROWDELMID"
        Me.RowDel.Text = "Delete Column"
        '
        'HorOne
        '
        Me.HorOne.Name = "HorOne"
        Me.HorOne.Size = New System.Drawing.Size(22, 6)
        '
        'TbrZom
        '
        Me.TbrZom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrZom.Image = Global.TaltaZa.My.Resources.Resources.ZOOMOBJ_DK
        Me.TbrZom.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrZom.Name = "TbrZom"
        Me.TbrZom.Size = New System.Drawing.Size(22, 20)
        Me.TbrZom.Tag = "ZOOMOBJ"
        Me.TbrZom.Text = "Zoom Object"
        '
        'HorTwo
        '
        Me.HorTwo.Name = "HorTwo"
        Me.HorTwo.Size = New System.Drawing.Size(22, 6)
        '
        'TbrCpy
        '
        Me.TbrCpy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrCpy.Image = Global.TaltaZa.My.Resources.Resources.COPY_DK
        Me.TbrCpy.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrCpy.Name = "TbrCpy"
        Me.TbrCpy.Size = New System.Drawing.Size(22, 20)
        Me.TbrCpy.Tag = "COPY"
        Me.TbrCpy.Text = "Copy to Clipboard"
        '
        'TbrPrt
        '
        Me.TbrPrt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrPrt.Image = Global.TaltaZa.My.Resources.Resources.PRINT_DK
        Me.TbrPrt.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrPrt.Name = "TbrPrt"
        Me.TbrPrt.Size = New System.Drawing.Size(22, 20)
        Me.TbrPrt.Tag = "PRINT"
        Me.TbrPrt.Text = "Print"
        '
        'TbrTbl
        '
        Me.TbrTbl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrTbl.Image = Global.TaltaZa.My.Resources.Resources.CAD_DK
        Me.TbrTbl.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrTbl.Name = "TbrTbl"
        Me.TbrTbl.Size = New System.Drawing.Size(22, 20)
        Me.TbrTbl.Tag = "CAD"
        Me.TbrTbl.Text = "Place as Table"
        '
        'TbrExl
        '
        Me.TbrExl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrExl.Image = Global.TaltaZa.My.Resources.Resources.EXCEL_DK
        Me.TbrExl.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrExl.Name = "TbrExl"
        Me.TbrExl.Size = New System.Drawing.Size(22, 20)
        Me.TbrExl.Tag = "EXCEL"
        Me.TbrExl.Text = "Export To Excel"
        '
        'TbrWrd
        '
        Me.TbrWrd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrWrd.Image = Global.TaltaZa.My.Resources.Resources.WORD_DK
        Me.TbrWrd.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrWrd.Name = "TbrWrd"
        Me.TbrWrd.Size = New System.Drawing.Size(22, 20)
        Me.TbrWrd.Tag = "WORD"
        Me.TbrWrd.Text = "Export to Word"
        '
        'HorThr
        '
        Me.HorThr.Name = "HorThr"
        Me.HorThr.Size = New System.Drawing.Size(22, 6)
        '
        'ShoHlp
        '
        Me.ShoHlp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShoHlp.Image = Global.TaltaZa.My.Resources.Resources.HELP_DK
        Me.ShoHlp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(22, 20)
        Me.ShoHlp.Tag = "HELP"
        Me.ShoHlp.Text = "Show Help"
        '
        'TopBar
        '
        Me.TopBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TopBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TblLod, Me.TblSav, Me.TblUpd})
        Me.TopBar.Location = New System.Drawing.Point(3, 3)
        Me.TopBar.Name = "TopBar"
        Me.TopBar.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.TopBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TopBar.Size = New System.Drawing.Size(458, 26)
        '
        'TblLod
        '
        Me.TblLod.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TblLod.Image = Global.TaltaZa.My.Resources.Resources.OPEN_DK
        Me.TblLod.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TblLod.Name = "TblLod"
        Me.TblLod.Size = New System.Drawing.Size(23, 20)
        Me.TblLod.Tag = "Open"
        Me.TblLod.Text = "Open Table"
        '
        'TblSav
        '
        Me.TblSav.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TblSav.Image = Global.TaltaZa.My.Resources.Resources.SAVE_DK
        Me.TblSav.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TblSav.Name = "TblSav"
        Me.TblSav.Size = New System.Drawing.Size(23, 20)
        Me.TblSav.Tag = "Save"
        Me.TblSav.Text = "Save Table"
        '
        'WrkGrd
        '
        Me.WrkGrd.AllowUserToAddRows = False
        Me.WrkGrd.AllowUserToDeleteRows = False
        Me.WrkGrd.AllowUserToOrderColumns = True
        Me.WrkGrd.AllowUserToResizeRows = False
        Me.WrkGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.WrkGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColNam, Me.ColTyp, Me.ColDec, Me.ColSrc})
        Me.PrpLyo.SetColumnSpan(Me.WrkGrd, 4)
        Me.WrkGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WrkGrd.Location = New System.Drawing.Point(87, 56)
        Me.WrkGrd.Name = "WrkGrd"
        Me.WrkGrd.RowHeadersWidth = 26
        Me.WrkGrd.Size = New System.Drawing.Size(333, 231)
        '
        'ColNam
        '
        Me.ColNam.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColNam.HeaderText = "Name"
        Me.ColNam.Name = "ColNam"
        Me.ColNam.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColNam.Width = 41
        '
        'ColTyp
        '
        Me.ColTyp.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColTyp.HeaderText = "Type"
        Me.ColTyp.Items.AddRange(New Object() {"Double", "Integer", "Station", "String"})
        Me.ColTyp.Name = "ColTyp"
        Me.ColTyp.Width = 37
        '
        'ColDec
        '
        Me.ColDec.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColDec.HeaderText = "Decimals"
        Me.ColDec.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8"})
        Me.ColDec.Name = "ColDec"
        Me.ColDec.Width = 56
        '
        'ColSrc
        '
        Me.ColSrc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColSrc.HeaderText = "Source"
        Me.ColSrc.Name = "ColSrc"
        Me.ColSrc.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'LnkScn
        '
        Me.LnkScn.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LnkScn.AutoSize = True
        Me.LnkScn.Image = Global.TaltaZa.My.Resources.Resources.CADDWG_DK
        Me.LnkScn.Location = New System.Drawing.Point(425, 27)
        Me.LnkScn.Margin = New System.Windows.Forms.Padding(0)
        Me.LnkScn.Name = "LnkScn"
        Me.LnkScn.Size = New System.Drawing.Size(24, 24)
        Me.LnkScn.Tag = "CADDWG"
        Me.TooTip.SetToolTip(Me.LnkScn, "Scan Drawing")
        Me.LnkScn.Visible = False
        '
        'PrpLyo
        '
        Me.PrpLyo.ColumnCount = 6
        Me.PrpLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrpLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrpLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrpLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrpLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrpLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrpLyo.Controls.Add(Me.VerBar, 5, 2)
        Me.PrpLyo.Controls.Add(Me.Label1, 0, 2)
        Me.PrpLyo.Controls.Add(Me.Label3, 0, 1)
        Me.PrpLyo.Controls.Add(Me.WrkGrd, 1, 2)
        Me.PrpLyo.Controls.Add(Me.LnkAll, 1, 1)
        Me.PrpLyo.Controls.Add(Me.LnkGrp, 2, 1)
        Me.PrpLyo.Controls.Add(Me.LnkLay, 3, 1)
        Me.PrpLyo.Controls.Add(Me.LnkNam, 4, 1)
        Me.PrpLyo.Controls.Add(Me.LnkScn, 5, 1)
        Me.PrpLyo.Controls.Add(Me.Label2, 0, 0)
        Me.PrpLyo.Controls.Add(Me.DxfTyp, 1, 0)
        Me.PrpLyo.Controls.Add(Me.DxfSel, 5, 0)
        Me.PrpLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrpLyo.Location = New System.Drawing.Point(3, 16)
        Me.PrpLyo.Name = "PrpLyo"
        Me.PrpLyo.RowCount = 3
        Me.PrpLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrpLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrpLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrpLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.PrpLyo.Size = New System.Drawing.Size(452, 290)
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 59)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.Text = "Column Specs:"
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 33)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 13)
        Me.Label3.Text = "Link Objects:"
        '
        'LnkAll
        '
        Me.LnkAll.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LnkAll.AutoSize = True
        Me.LnkAll.Location = New System.Drawing.Point(87, 31)
        Me.LnkAll.Name = "LnkAll"
        Me.LnkAll.Size = New System.Drawing.Size(36, 17)
        Me.LnkAll.Text = "All"
        '
        'LnkGrp
        '
        Me.LnkGrp.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LnkGrp.AutoSize = True
        Me.LnkGrp.Location = New System.Drawing.Point(129, 31)
        Me.LnkGrp.Name = "LnkGrp"
        Me.LnkGrp.Size = New System.Drawing.Size(54, 17)
        Me.LnkGrp.Text = "Group"
        '
        'LnkLay
        '
        Me.LnkLay.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LnkLay.AutoSize = True
        Me.LnkLay.Location = New System.Drawing.Point(189, 31)
        Me.LnkLay.Name = "LnkLay"
        Me.LnkLay.Size = New System.Drawing.Size(51, 17)
        Me.LnkLay.Text = "Layer"
        '
        'LnkNam
        '
        Me.LnkNam.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LnkNam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LnkNam.FormattingEnabled = True
        Me.LnkNam.Location = New System.Drawing.Point(246, 29)
        Me.LnkNam.Name = "LnkNam"
        Me.LnkNam.Size = New System.Drawing.Size(174, 21)
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 6)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 13)
        Me.Label2.Text = "ObjectType:"
        '
        'DxfTyp
        '
        Me.DxfTyp.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrpLyo.SetColumnSpan(Me.DxfTyp, 4)
        Me.DxfTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DxfTyp.FormattingEnabled = True
        Me.DxfTyp.Location = New System.Drawing.Point(87, 3)
        Me.DxfTyp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 1)
        Me.DxfTyp.Name = "DxfTyp"
        Me.DxfTyp.Size = New System.Drawing.Size(333, 21)
        '
        'DxfSel
        '
        Me.DxfSel.AutoSize = True
        Me.DxfSel.Location = New System.Drawing.Point(426, 2)
        Me.DxfSel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 1)
        Me.DxfSel.Name = "DxfSel"
        Me.DxfSel.Size = New System.Drawing.Size(23, 23)
        Me.DxfSel.Text = "<"
        '
        'PrpFrm
        '
        Me.PrpFrm.Controls.Add(Me.PrpLyo)
        Me.PrpFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrpFrm.Location = New System.Drawing.Point(3, 29)
        Me.PrpFrm.Name = "PrpFrm"
        Me.PrpFrm.Size = New System.Drawing.Size(458, 309)
        Me.PrpFrm.Text = "Properties"
        '
        'TblUpd
        '
        Me.TblUpd.CheckOnClick = True
        Me.TblUpd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TblUpd.Image = Global.TaltaZa.My.Resources.Resources.UPDATE_DK
        Me.TblUpd.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TblUpd.Name = "TblUpd"
        Me.TblUpd.Size = New System.Drawing.Size(23, 20)
        Me.TblUpd.Tag = "UPDATE"
        Me.TblUpd.Text = "Update Table"
        '
        'EntDataTable
        '
        Me.ClientSize = New System.Drawing.Size(464, 341)
        Me.Controls.Add(Me.PrpFrm)
        Me.Controls.Add(Me.TopBar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(480, 380)
        Me.Name = "EntDataTable"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Entity Data Tables"
        Me.VerBar.ResumeLayout(False)
        Me.VerBar.PerformLayout()
        Me.TopBar.ResumeLayout(False)
        Me.TopBar.PerformLayout()
        Me.PrpLyo.ResumeLayout(False)
        Me.PrpLyo.PerformLayout()
        Me.PrpFrm.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WrkGrd As DataGridView
    Friend WithEvents TopBar As ToolStrip
    Friend WithEvents VerBar As ToolStrip
    Friend WithEvents TbrZom As ToolStripButton
    Friend WithEvents HorTwo As ToolStripSeparator
    Friend WithEvents TbrCpy As ToolStripButton
    Friend WithEvents TbrPrt As ToolStripButton
    Friend WithEvents TbrTbl As ToolStripButton
    Friend WithEvents TbrExl As ToolStripButton
    Friend WithEvents TbrWrd As ToolStripButton
    Friend WithEvents ShoHlp As ToolStripButton
    Friend WithEvents HorThr As ToolStripSeparator
    Friend WithEvents TooTip As ToolTip
    Friend WithEvents TblSav As ToolStripButton
    Friend WithEvents PrpLyo As TableLayoutPanel
    Friend WithEvents TblLod As ToolStripButton
    Friend WithEvents RowIns As ToolStripButton
    Friend WithEvents RowDel As ToolStripButton
    Friend WithEvents HorOne As ToolStripSeparator
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents DxfTyp As ComboBox
    Friend WithEvents DxfSel As Button
    Friend WithEvents LnkAll As RadioButton
    Friend WithEvents LnkGrp As RadioButton
    Friend WithEvents LnkLay As RadioButton
    Friend WithEvents LnkNam As ComboBox
    Friend WithEvents LnkScn As Button
    Friend WithEvents PrpFrm As GroupBox
    Friend WithEvents ColNam As DataGridViewTextBoxColumn
    Friend WithEvents ColTyp As DataGridViewComboBoxColumn
    Friend WithEvents ColDec As DataGridViewComboBoxColumn
    Friend WithEvents ColSrc As DataGridViewComboBoxColumn
    Friend WithEvents TblUpd As ToolStripButton
End Class
