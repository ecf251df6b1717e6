<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FigSurfaceCuts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FigSurfaceCuts))
        Me.VerSpl = New System.Windows.Forms.SplitContainer()
        Me.LftLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.ParBar = New System.Windows.Forms.ToolStrip()
        Me.FigAll = New System.Windows.Forms.ToolStripButton()
        Me.FigNon = New System.Windows.Forms.ToolStripButton()
        Me.FigSel = New System.Windows.Forms.ToolStripButton()
        Me.FigOne = New System.Windows.Forms.ToolStripSeparator()
        Me.FigSho = New System.Windows.Forms.ToolStripButton()
        Me.FigTwo = New System.Windows.Forms.ToolStripSeparator()
        Me.RepGen = New System.Windows.Forms.ToolStripButton()
        Me.FigLst = New System.Windows.Forms.ListBox()
        Me.SurLbl = New System.Windows.Forms.Label()
        Me.SurLst = New System.Windows.Forms.ComboBox()
        Me.RepLbl = New System.Windows.Forms.Label()
        Me.RepLst = New System.Windows.Forms.ComboBox()
        Me.SpcLbl = New System.Windows.Forms.Label()
        Me.SpcVal = New System.Windows.Forms.NumericUpDown()
        Me.RngLbl = New System.Windows.Forms.Label()
        Me.RngVal = New System.Windows.Forms.NumericUpDown()
        Me.RgtLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.TopBar = New System.Windows.Forms.ToolStrip()
        Me.TbrSav = New System.Windows.Forms.ToolStripButton()
        Me.TbrExp = New System.Windows.Forms.ToolStripButton()
        Me.TbrBro = New System.Windows.Forms.ToolStripButton()
        Me.SepOne = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrCpy = New System.Windows.Forms.ToolStripButton()
        Me.TbrMtx = New System.Windows.Forms.ToolStripButton()
        Me.TbrTbl = New System.Windows.Forms.ToolStripButton()
        Me.TbrExl = New System.Windows.Forms.ToolStripButton()
        Me.TbrWrd = New System.Windows.Forms.ToolStripButton()
        Me.SepTwo = New System.Windows.Forms.ToolStripSeparator()
        Me.HtmBdr = New System.Windows.Forms.ToolStripButton()
        Me.HtmFnt = New System.Windows.Forms.ToolStripComboBox()
        Me.HtmSiz = New System.Windows.Forms.ToolStripComboBox()
        Me.HtmPad = New System.Windows.Forms.ToolStripComboBox()
        Me.SepThr = New System.Windows.Forms.ToolStripSeparator()
        Me.NumDec = New System.Windows.Forms.ToolStripComboBox()
        Me.UseCom = New System.Windows.Forms.ToolStripButton()
        Me.ShoHlp = New System.Windows.Forms.ToolStripButton()
        Me.WebPan = New System.Windows.Forms.Panel()
        Me.WebWin = New System.Windows.Forms.WebBrowser()
        Me.StaStr = New System.Windows.Forms.StatusStrip()
        Me.StaLab = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TooTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.VerSpl.Panel1.SuspendLayout()
        Me.VerSpl.Panel2.SuspendLayout()
        Me.VerSpl.SuspendLayout()
        Me.LftLyo.SuspendLayout()
        Me.ParBar.SuspendLayout()
        Me.RgtLyo.SuspendLayout()
        Me.TopBar.SuspendLayout()
        Me.WebPan.SuspendLayout()
        Me.StaStr.SuspendLayout()
        Me.SuspendLayout()
        '
        'VerSpl
        '
        Me.VerSpl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VerSpl.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.VerSpl.Location = New System.Drawing.Point(0, 0)
        Me.VerSpl.Name = "VerSpl"
        '
        'VerSpl.Panel1
        '
        Me.VerSpl.Panel1.Controls.Add(Me.LftLyo)
        '
        'VerSpl.Panel2
        '
        Me.VerSpl.Panel2.Controls.Add(Me.RgtLyo)
        Me.VerSpl.Panel2.Padding = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.VerSpl.Size = New System.Drawing.Size(838, 594)
        Me.VerSpl.SplitterDistance = 185
        '
        'LftLyo
        '
        Me.LftLyo.ColumnCount = 2
        Me.LftLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.LftLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LftLyo.Controls.Add(Me.ParBar, 0, 0)
        Me.LftLyo.Controls.Add(Me.FigLst, 0, 1)
        Me.LftLyo.Controls.Add(Me.SurLbl, 0, 2)
        Me.LftLyo.Controls.Add(Me.SurLst, 1, 2)
        Me.LftLyo.Controls.Add(Me.RepLbl, 0, 3)
        Me.LftLyo.Controls.Add(Me.RepLst, 1, 3)
        Me.LftLyo.Controls.Add(Me.SpcLbl, 0, 4)
        Me.LftLyo.Controls.Add(Me.SpcVal, 1, 4)
        Me.LftLyo.Controls.Add(Me.RngLbl, 0, 5)
        Me.LftLyo.Controls.Add(Me.RngVal, 1, 5)
        Me.LftLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LftLyo.Location = New System.Drawing.Point(0, 0)
        Me.LftLyo.Name = "LftLyo"
        Me.LftLyo.RowCount = 6
        Me.LftLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LftLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LftLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LftLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LftLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LftLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LftLyo.Size = New System.Drawing.Size(185, 594)
        '
        'ParBar
        '
        Me.LftLyo.SetColumnSpan(Me.ParBar, 2)
        Me.ParBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ParBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FigAll, Me.FigNon, Me.FigSel, Me.FigOne, Me.FigSho, Me.FigTwo, Me.RepGen})
        Me.ParBar.Location = New System.Drawing.Point(2, 2)
        Me.ParBar.Margin = New System.Windows.Forms.Padding(2, 2, 0, 0)
        Me.ParBar.Name = "ParBar"
        Me.ParBar.Padding = New System.Windows.Forms.Padding(0, 1, 1, 3)
        Me.ParBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ParBar.Size = New System.Drawing.Size(183, 27)
        '
        'FigAll
        '
        Me.FigAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FigAll.Image = Global.TaltaZa.My.Resources.Resources.CHECK1_DK
        Me.FigAll.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.FigAll.Name = "FigAll"
        Me.FigAll.Size = New System.Drawing.Size(23, 20)
        Me.FigAll.Tag = "CHECK1"
        Me.FigAll.Text = "Select All"
        '
        'FigNon
        '
        Me.FigNon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FigNon.Image = Global.TaltaZa.My.Resources.Resources.CHECK0_DK
        Me.FigNon.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.FigNon.Name = "FigNon"
        Me.FigNon.Size = New System.Drawing.Size(23, 20)
        Me.FigNon.Tag = "CHECK0"
        Me.FigNon.Text = "Clear All"
        '
        'FigSel
        '
        Me.FigSel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FigSel.Image = Global.TaltaZa.My.Resources.Resources.SELECT_DK
        Me.FigSel.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.FigSel.Name = "FigSel"
        Me.FigSel.Size = New System.Drawing.Size(23, 20)
        Me.FigSel.Tag = "SELECT"
        Me.FigSel.ToolTipText = "Select Figures in Drawing"
        '
        'FigOne
        '
        Me.FigOne.Name = "FigOne"
        Me.FigOne.Size = New System.Drawing.Size(6, 23)
        '
        'FigSho
        '
        Me.FigSho.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FigSho.Image = Global.TaltaZa.My.Resources.Resources.ZOOMOBJ_DK
        Me.FigSho.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.FigSho.Name = "FigSho"
        Me.FigSho.Size = New System.Drawing.Size(23, 20)
        Me.FigSho.Tag = "ZOOMOBJ"
        Me.FigSho.Text = "Show Selected"
        '
        'FigTwo
        '
        Me.FigTwo.Name = "FigTwo"
        Me.FigTwo.Size = New System.Drawing.Size(6, 23)
        '
        'RepGen
        '
        Me.RepGen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RepGen.Image = Global.TaltaZa.My.Resources.Resources.COG_DK
        Me.RepGen.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.RepGen.Name = "RepGen"
        Me.RepGen.Size = New System.Drawing.Size(23, 20)
        Me.RepGen.Tag = "COG"
        Me.RepGen.Text = "Generate Report"
        '
        'FigLst
        '
        Me.LftLyo.SetColumnSpan(Me.FigLst, 2)
        Me.FigLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FigLst.FormattingEnabled = True
        Me.FigLst.Location = New System.Drawing.Point(3, 32)
        Me.FigLst.Name = "FigLst"
        Me.FigLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.FigLst.Size = New System.Drawing.Size(179, 453)
        '
        'SurLbl
        '
        Me.SurLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.SurLbl.AutoSize = True
        Me.SurLbl.Location = New System.Drawing.Point(5, 495)
        Me.SurLbl.Name = "SurLbl"
        Me.SurLbl.Size = New System.Drawing.Size(47, 13)
        Me.SurLbl.Text = "Surface:"
        '
        'SurLst
        '
        Me.SurLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SurLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SurLst.FormattingEnabled = True
        Me.SurLst.Location = New System.Drawing.Point(58, 491)
        Me.SurLst.Name = "SurLst"
        Me.SurLst.Size = New System.Drawing.Size(124, 21)
        Me.SurLst.Sorted = True
        '
        'RepLbl
        '
        Me.RepLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.RepLbl.AutoSize = True
        Me.RepLbl.Location = New System.Drawing.Point(10, 522)
        Me.RepLbl.Name = "RepLbl"
        Me.RepLbl.Size = New System.Drawing.Size(42, 13)
        Me.RepLbl.Text = "Report:"
        '
        'RepLst
        '
        Me.RepLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RepLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RepLst.FormattingEnabled = True
        Me.RepLst.Items.AddRange(New Object() {"Elevation Ranges", "Elevation Summary"})
        Me.RepLst.Location = New System.Drawing.Point(58, 518)
        Me.RepLst.Name = "RepLst"
        Me.RepLst.Size = New System.Drawing.Size(124, 21)
        Me.RepLst.Sorted = True
        '
        'SpcLbl
        '
        Me.SpcLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.SpcLbl.AutoSize = True
        Me.SpcLbl.Location = New System.Drawing.Point(3, 548)
        Me.SpcLbl.Name = "SpcLbl"
        Me.SpcLbl.Size = New System.Drawing.Size(49, 13)
        Me.SpcLbl.Text = "Spacing:"
        '
        'SpcVal
        '
        Me.SpcVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpcVal.DecimalPlaces = 1
        Me.SpcVal.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.SpcVal.Location = New System.Drawing.Point(58, 545)
        Me.SpcVal.Name = "SpcVal"
        Me.SpcVal.Size = New System.Drawing.Size(124, 20)
        Me.SpcVal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'RngLbl
        '
        Me.RngLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.RngLbl.AutoSize = True
        Me.RngLbl.Location = New System.Drawing.Point(10, 574)
        Me.RngLbl.Name = "RngLbl"
        Me.RngLbl.Size = New System.Drawing.Size(42, 13)
        Me.RngLbl.Text = "Range:"
        '
        'RngVal
        '
        Me.RngVal.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RngVal.DecimalPlaces = 1
        Me.RngVal.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.RngVal.Location = New System.Drawing.Point(58, 571)
        Me.RngVal.Name = "RngVal"
        Me.RngVal.Size = New System.Drawing.Size(124, 20)
        Me.RngVal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'RgtLyo
        '
        Me.RgtLyo.ColumnCount = 1
        Me.RgtLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RgtLyo.Controls.Add(Me.TopBar, 0, 0)
        Me.RgtLyo.Controls.Add(Me.WebPan, 0, 1)
        Me.RgtLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RgtLyo.Location = New System.Drawing.Point(0, 3)
        Me.RgtLyo.Name = "RgtLyo"
        Me.RgtLyo.RowCount = 2
        Me.RgtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.RgtLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RgtLyo.Size = New System.Drawing.Size(646, 588)
        '
        'TopBar
        '
        Me.TopBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TopBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TbrSav, Me.TbrExp, Me.TbrBro, Me.SepOne, Me.TbrCpy, Me.TbrMtx, Me.TbrTbl, Me.TbrExl, Me.TbrWrd, Me.SepTwo, Me.HtmBdr, Me.HtmFnt, Me.HtmSiz, Me.HtmPad, Me.SepThr, Me.NumDec, Me.UseCom, Me.ShoHlp})
        Me.TopBar.Location = New System.Drawing.Point(0, 0)
        Me.TopBar.Name = "TopBar"
        Me.TopBar.Padding = New System.Windows.Forms.Padding(0, 1, 1, 3)
        Me.TopBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TopBar.Size = New System.Drawing.Size(646, 27)
        '
        'TbrSav
        '
        Me.TbrSav.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrSav.Image = Global.TaltaZa.My.Resources.Resources.SAVE_DK
        Me.TbrSav.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrSav.Name = "TbrSav"
        Me.TbrSav.Size = New System.Drawing.Size(23, 20)
        Me.TbrSav.Tag = "SAVE"
        Me.TbrSav.Text = "Save to File"
        '
        'TbrExp
        '
        Me.TbrExp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrExp.Image = Global.TaltaZa.My.Resources.Resources.EXPORT_DK
        Me.TbrExp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrExp.Name = "TbrExp"
        Me.TbrExp.Size = New System.Drawing.Size(23, 20)
        Me.TbrExp.Tag = "EXPORT"
        Me.TbrExp.Text = "Export Data"
        '
        'TbrBro
        '
        Me.TbrBro.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrBro.Image = Global.TaltaZa.My.Resources.Resources.PRINT_DK
        Me.TbrBro.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrBro.Name = "TbrBro"
        Me.TbrBro.Size = New System.Drawing.Size(23, 20)
        Me.TbrBro.Tag = "PRINT"
        Me.TbrBro.Text = "Display in Browser"
        '
        'SepOne
        '
        Me.SepOne.Name = "SepOne"
        Me.SepOne.Size = New System.Drawing.Size(6, 23)
        '
        'TbrCpy
        '
        Me.TbrCpy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrCpy.Image = Global.TaltaZa.My.Resources.Resources.COPY_DK
        Me.TbrCpy.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrCpy.Name = "TbrCpy"
        Me.TbrCpy.Size = New System.Drawing.Size(23, 20)
        Me.TbrCpy.Tag = "COPY"
        Me.TbrCpy.Text = "Copy to Clipboard"
        '
        'TbrMtx
        '
        Me.TbrMtx.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrMtx.Image = Global.TaltaZa.My.Resources.Resources.INSTEXT_DK
        Me.TbrMtx.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrMtx.Name = "TbrMtx"
        Me.TbrMtx.Size = New System.Drawing.Size(23, 20)
        Me.TbrMtx.Tag = "INSTEXT"
        Me.TbrMtx.Text = "Send to CAD"
        '
        'TbrTbl
        '
        Me.TbrTbl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrTbl.Image = Global.TaltaZa.My.Resources.Resources.CAD_DK
        Me.TbrTbl.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrTbl.Name = "TbrTbl"
        Me.TbrTbl.Size = New System.Drawing.Size(23, 20)
        Me.TbrTbl.Tag = "CAD"
        Me.TbrTbl.Text = "Send to CAD"
        '
        'TbrExl
        '
        Me.TbrExl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrExl.Image = Global.TaltaZa.My.Resources.Resources.EXCEL_DK
        Me.TbrExl.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrExl.Name = "TbrExl"
        Me.TbrExl.Size = New System.Drawing.Size(23, 20)
        Me.TbrExl.Tag = "EXCEL"
        Me.TbrExl.Text = "Send to Excel"
        '
        'TbrWrd
        '
        Me.TbrWrd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrWrd.Image = Global.TaltaZa.My.Resources.Resources.WORD_DK
        Me.TbrWrd.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrWrd.Name = "TbrWrd"
        Me.TbrWrd.Size = New System.Drawing.Size(23, 20)
        Me.TbrWrd.Tag = "WORD"
        Me.TbrWrd.Text = "Send to Word"
        '
        'SepTwo
        '
        Me.SepTwo.Name = "SepTwo"
        Me.SepTwo.Size = New System.Drawing.Size(6, 23)
        '
        'HtmBdr
        '
        Me.HtmBdr.CheckOnClick = True
        Me.HtmBdr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HtmBdr.Image = Global.TaltaZa.My.Resources.Resources.GRID_DK
        Me.HtmBdr.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.HtmBdr.Name = "HtmBdr"
        Me.HtmBdr.Size = New System.Drawing.Size(23, 20)
        Me.HtmBdr.Tag = "GRID"
        Me.HtmBdr.Text = "Include Grid Lines"
        '
        'HtmFnt
        '
        Me.HtmFnt.AutoSize = False
        Me.HtmFnt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HtmFnt.Name = "HtmFnt"
        Me.HtmFnt.Size = New System.Drawing.Size(165, 23)
        Me.HtmFnt.ToolTipText = "Font Name"
        '
        'HtmSiz
        '
        Me.HtmSiz.AutoSize = False
        Me.HtmSiz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HtmSiz.Items.AddRange(New Object() {"1 (8 pt)", "2 (10 pt)", "3 (12 pt)", "4 (14 pt)", "5 (18 pt)", "6 (24 pt)", "7 (36 pt)"})
        Me.HtmSiz.Name = "HtmSiz"
        Me.HtmSiz.Size = New System.Drawing.Size(75, 23)
        Me.HtmSiz.ToolTipText = "Font Size"
        '
        'HtmPad
        '
        Me.HtmPad.AutoSize = False
        Me.HtmPad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HtmPad.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20"})
        Me.HtmPad.Name = "HtmPad"
        Me.HtmPad.Size = New System.Drawing.Size(39, 23)
        Me.HtmPad.ToolTipText = "Cell Padding"
        '
        'SepThr
        '
        Me.SepThr.Name = "SepThr"
        Me.SepThr.Size = New System.Drawing.Size(6, 23)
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
        'UseCom
        '
        Me.UseCom.Checked = True
        Me.UseCom.CheckOnClick = True
        Me.UseCom.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseCom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.UseCom.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.UseCom.Name = "UseCom"
        Me.UseCom.Size = New System.Drawing.Size(23, 20)
        Me.UseCom.Text = ","
        Me.UseCom.ToolTipText = "Use Commas"
        '
        'ShoHlp
        '
        Me.ShoHlp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShoHlp.Image = Global.TaltaZa.My.Resources.Resources.HELP_DK
        Me.ShoHlp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(23, 20)
        Me.ShoHlp.Tag = "HELP"
        Me.ShoHlp.Text = "Help"
        '
        'WebPan
        '
        Me.WebPan.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.WebPan.Controls.Add(Me.WebWin)
        Me.WebPan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebPan.Location = New System.Drawing.Point(3, 30)
        Me.WebPan.Name = "WebPan"
        Me.WebPan.Size = New System.Drawing.Size(640, 555)
        '
        'WebWin
        '
        Me.WebWin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebWin.IsWebBrowserContextMenuEnabled = False
        Me.WebWin.Location = New System.Drawing.Point(0, 0)
        Me.WebWin.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebWin.Name = "WebWin"
        Me.WebWin.Size = New System.Drawing.Size(636, 551)
        '
        'StaStr
        '
        Me.StaStr.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StaLab})
        Me.StaStr.Location = New System.Drawing.Point(0, 594)
        Me.StaStr.Name = "StaStr"
        Me.StaStr.Size = New System.Drawing.Size(838, 22)
        Me.StaStr.SizingGrip = False
        '
        'StaLab
        '
        Me.StaLab.Name = "StaLab"
        Me.StaLab.Size = New System.Drawing.Size(823, 17)
        Me.StaLab.Spring = True
        Me.StaLab.Text = "..."
        Me.StaLab.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FigSurfaceCuts
        '
        Me.ClientSize = New System.Drawing.Size(838, 616)
        Me.Controls.Add(Me.VerSpl)
        Me.Controls.Add(Me.StaStr)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(700, 420)
        Me.Name = "FigSurfaceCuts"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Figure Summary Report"
        Me.VerSpl.Panel1.ResumeLayout(False)
        Me.VerSpl.Panel2.ResumeLayout(False)
        Me.VerSpl.ResumeLayout(False)
        Me.LftLyo.ResumeLayout(False)
        Me.LftLyo.PerformLayout()
        Me.ParBar.ResumeLayout(False)
        Me.ParBar.PerformLayout()
        Me.RgtLyo.ResumeLayout(False)
        Me.RgtLyo.PerformLayout()
        Me.TopBar.ResumeLayout(False)
        Me.TopBar.PerformLayout()
        Me.WebPan.ResumeLayout(False)
        Me.StaStr.ResumeLayout(False)
        Me.StaStr.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents VerSpl As SplitContainer
    Friend WithEvents RgtLyo As TableLayoutPanel
    Friend WithEvents WebPan As Panel
    Friend WithEvents WebWin As WebBrowser
    Friend WithEvents TopBar As ToolStrip
    Friend WithEvents TbrSav As ToolStripButton
    Friend WithEvents TbrExp As ToolStripButton
    Friend WithEvents TbrBro As ToolStripButton
    Friend WithEvents SepOne As ToolStripSeparator
    Friend WithEvents TbrCpy As ToolStripButton
    Friend WithEvents TbrMtx As ToolStripButton
    Friend WithEvents TbrExl As ToolStripButton
    Friend WithEvents TbrWrd As ToolStripButton
    Friend WithEvents SepTwo As ToolStripSeparator
    Friend WithEvents HtmBdr As ToolStripButton
    Friend WithEvents HtmFnt As ToolStripComboBox
    Friend WithEvents HtmSiz As ToolStripComboBox
    Friend WithEvents HtmPad As ToolStripComboBox
    Friend WithEvents SepThr As ToolStripSeparator
    Friend WithEvents NumDec As ToolStripComboBox
    Friend WithEvents UseCom As ToolStripButton
    Friend WithEvents ShoHlp As ToolStripButton
    Friend WithEvents StaStr As StatusStrip
    Friend WithEvents StaLab As ToolStripStatusLabel
    Friend WithEvents TooTip As ToolTip
    Friend WithEvents TbrTbl As ToolStripButton
    Friend WithEvents LftLyo As TableLayoutPanel
    Friend WithEvents RepLst As ComboBox
    Friend WithEvents RepLbl As Label
    Friend WithEvents ParBar As ToolStrip
    Friend WithEvents FigAll As ToolStripButton
    Friend WithEvents FigNon As ToolStripButton
    Friend WithEvents FigSel As ToolStripButton
    Friend WithEvents FigOne As ToolStripSeparator
    Friend WithEvents FigSho As ToolStripButton
    Friend WithEvents FigTwo As ToolStripSeparator
    Friend WithEvents RepGen As ToolStripButton
    Friend WithEvents FigLst As ListBox
    Friend WithEvents SpcLbl As Label
    Friend WithEvents SpcVal As NumericUpDown
    Friend WithEvents SurLst As ComboBox
    Friend WithEvents SurLbl As Label
    Friend WithEvents RngLbl As Label
    Friend WithEvents RngVal As NumericUpDown
End Class
