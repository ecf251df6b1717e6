' Written for the build: the form's layout, from the controls that MapPublish.Designer.vb and
' MapPublish.Controls.Designer.vb declare and that the handlers use.
Partial Class MapPublish
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.TabCon = New System.Windows.Forms.TabControl()
        Me.HorLin = New System.Windows.Forms.GroupBox()
        Me.ShoHlp = New System.Windows.Forms.Button()
        Me.PrgBak = New System.Windows.Forms.Button()
        Me.PrgFor = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.TabBeg = New System.Windows.Forms.TabPage()
        Me.BegLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.BegPan = New System.Windows.Forms.Panel()
        Me.BegLbl = New System.Windows.Forms.Label()
        Me.ImgPan = New System.Windows.Forms.Panel()
        Me.OutKml = New System.Windows.Forms.RadioButton()
        Me.OutGmp = New System.Windows.Forms.RadioButton()
        Me.OutLea = New System.Windows.Forms.RadioButton()
        Me.GmpLb1 = New System.Windows.Forms.Label()
        Me.GmpKey = New System.Windows.Forms.TextBox()
        Me.GmpBro = New System.Windows.Forms.Button()
        Me.GmpLb2 = New System.Windows.Forms.Label()
        Me.GmpOpt = New System.Windows.Forms.ComboBox()
        Me.TabGeo = New System.Windows.Forms.TabPage()
        Me.GeoLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.GeoPan = New System.Windows.Forms.Panel()
        Me.GeoLbl = New System.Windows.Forms.Label()
        Me.GeoUsl = New System.Windows.Forms.RadioButton()
        Me.LayBar = New System.Windows.Forms.ToolStrip()
        Me.LayAll = New System.Windows.Forms.ToolStripButton()
        Me.LayNon = New System.Windows.Forms.ToolStripButton()
        Me.GeoLay = New System.Windows.Forms.ListBox()
        Me.GeoUsd = New System.Windows.Forms.RadioButton()
        Me.GeoSel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FilFlo = New System.Windows.Forms.FlowLayoutPanel()
        Me.GeoFno = New System.Windows.Forms.RadioButton()
        Me.GeoFal = New System.Windows.Forms.RadioButton()
        Me.GeoFda = New System.Windows.Forms.RadioButton()
        Me.GeoFpv = New System.Windows.Forms.NumericUpDown()
        Me.GeoFlb = New System.Windows.Forms.Label()
        Me.GeoEdg = New System.Windows.Forms.CheckBox()
        Me.OvrLbl = New System.Windows.Forms.Label()
        Me.GeoOvr = New System.Windows.Forms.ComboBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.ColAdj = New System.Windows.Forms.NumericUpDown()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.LinWid = New System.Windows.Forms.NumericUpDown()
        Me.TabLea = New System.Windows.Forms.TabPage()
        Me.LeaLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LeaPan = New System.Windows.Forms.Panel()
        Me.LeaLbl = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LeaBak = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.LeaOvl = New System.Windows.Forms.DataGridView()
        Me.AddTog = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.OvlNam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OvlDes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.RngLbl = New System.Windows.Forms.Label()
        Me.TabHtm = New System.Windows.Forms.TabPage()
        Me.HtmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.HdrLbl = New System.Windows.Forms.Label()
        Me.HdrTxt = New System.Windows.Forms.TextBox()
        Me.HdrHgt = New System.Windows.Forms.NumericUpDown()
        Me.HdrFor = New System.Windows.Forms.Panel()
        Me.HdrBak = New System.Windows.Forms.Panel()
        Me.FtrLbl = New System.Windows.Forms.Label()
        Me.FtrTxt = New System.Windows.Forms.TextBox()
        Me.FtrHgt = New System.Windows.Forms.NumericUpDown()
        Me.FtrFor = New System.Windows.Forms.Panel()
        Me.FtrBak = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.IndWid = New System.Windows.Forms.NumericUpDown()
        Me.IndFor = New System.Windows.Forms.Panel()
        Me.IndBak = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.IndZom = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ZomIni = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.FntNam = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.FntSiz = New System.Windows.Forms.ComboBox()
        Me.TabKml = New System.Windows.Forms.TabPage()
        Me.KmlLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.KmlPan = New System.Windows.Forms.Panel()
        Me.KmlLbl = New System.Windows.Forms.Label()
        Me.KmlFrm = New System.Windows.Forms.GroupBox()
        Me.KmlAsc = New System.Windows.Forms.RadioButton()
        Me.KmlZip = New System.Windows.Forms.RadioButton()
        Me.HypFrm = New System.Windows.Forms.GroupBox()
        Me.HypLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.KmlLnk = New System.Windows.Forms.RadioButton()
        Me.KmlEmb = New System.Windows.Forms.RadioButton()
        Me.KmlWlb = New System.Windows.Forms.Label()
        Me.KmlWid = New System.Windows.Forms.TextBox()
        Me.KmlHlb = New System.Windows.Forms.Label()
        Me.KmlHgt = New System.Windows.Forms.TextBox()
        Me.KmlPrp = New System.Windows.Forms.CheckBox()
        Me.KmlNod = New System.Windows.Forms.CheckBox()
        Me.BlkBar = New System.Windows.Forms.ToolStrip()
        Me.KmlOpn = New System.Windows.Forms.ToolStripButton()
        Me.KmlSav = New System.Windows.Forms.ToolStripButton()
        Me.KmlBlk = New System.Windows.Forms.ToolStripButton()
        Me.KmlImg = New System.Windows.Forms.ToolStripButton()
        Me.KmlBro = New System.Windows.Forms.ToolStripButton()
        Me.KmlTbl = New System.Windows.Forms.ToolStripButton()
        Me.KmlExl = New System.Windows.Forms.ToolStripButton()
        Me.KmlWrd = New System.Windows.Forms.ToolStripButton()
        Me.SepOne = New System.Windows.Forms.ToolStripSeparator()
        Me.SepTwo = New System.Windows.Forms.ToolStripSeparator()
        Me.KmlGrd = New System.Windows.Forms.DataGridView()
        Me.BlkNam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImgFil = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImgScl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImgCol = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.TabFin = New System.Windows.Forms.TabPage()
        Me.FinLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.FinPan = New System.Windows.Forms.Panel()
        Me.FinLbl = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FilNam = New System.Windows.Forms.TextBox()
        Me.FilSel = New System.Windows.Forms.Button()
        Me.ShoNow = New System.Windows.Forms.CheckBox()
        Me.FrmLyo.SuspendLayout()
        Me.TabCon.SuspendLayout()
        Me.HorLin.SuspendLayout()
        Me.TabBeg.SuspendLayout()
        Me.BegLyo.SuspendLayout()
        Me.BegPan.SuspendLayout()
        Me.ImgPan.SuspendLayout()
        Me.TabGeo.SuspendLayout()
        Me.GeoLyo.SuspendLayout()
        Me.GeoPan.SuspendLayout()
        Me.LayBar.SuspendLayout()
        Me.FilFlo.SuspendLayout()
        Me.TabLea.SuspendLayout()
        Me.LeaLyo.SuspendLayout()
        Me.LeaPan.SuspendLayout()
        Me.TabHtm.SuspendLayout()
        Me.HtmLyo.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.HdrFor.SuspendLayout()
        Me.HdrBak.SuspendLayout()
        Me.FtrFor.SuspendLayout()
        Me.FtrBak.SuspendLayout()
        Me.IndFor.SuspendLayout()
        Me.IndBak.SuspendLayout()
        Me.TabKml.SuspendLayout()
        Me.KmlLyo.SuspendLayout()
        Me.KmlPan.SuspendLayout()
        Me.KmlFrm.SuspendLayout()
        Me.HypFrm.SuspendLayout()
        Me.HypLyo.SuspendLayout()
        Me.BlkBar.SuspendLayout()
        Me.TabFin.SuspendLayout()
        Me.FinLyo.SuspendLayout()
        Me.FinPan.SuspendLayout()
        CType(Me.GeoFpv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColAdj, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinWid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LeaOvl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HdrHgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FtrHgt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IndWid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KmlGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 5
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.FrmLyo.Controls.Add(Me.TabCon, 0, 0)
        Me.FrmLyo.Controls.Add(Me.HorLin, 0, 1)
        Me.FrmLyo.Controls.Add(Me.ShoHlp, 0, 2)
        Me.FrmLyo.Controls.Add(Me.PrgBak, 2, 2)
        Me.FrmLyo.Controls.Add(Me.PrgFor, 3, 2)
        Me.FrmLyo.Controls.Add(Me.Cancel, 4, 2)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 3
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'TabCon
        '
        Me.TabCon.Controls.Add(Me.TabBeg)
        Me.TabCon.Controls.Add(Me.TabGeo)
        Me.TabCon.Controls.Add(Me.TabLea)
        Me.TabCon.Controls.Add(Me.TabHtm)
        Me.TabCon.Controls.Add(Me.TabKml)
        Me.TabCon.Controls.Add(Me.TabFin)
        Me.TabCon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabCon.Name = "TabCon"
        Me.FrmLyo.SetColumnSpan(Me.TabCon, 5)
        Me.TabCon.TabIndex = 0
        '
        'HorLin
        '
        Me.HorLin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HorLin.Name = "HorLin"
        Me.FrmLyo.SetColumnSpan(Me.HorLin, 5)
        '
        'ShoHlp
        '
        Me.ShoHlp.Text = "Help"
        Me.ShoHlp.Size = New System.Drawing.Size(75, 23)
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.TabIndex = 1
        '
        'PrgBak
        '
        Me.PrgBak.Enabled = False
        Me.PrgBak.Text = "< Back"
        Me.PrgBak.Size = New System.Drawing.Size(75, 23)
        Me.PrgBak.Name = "PrgBak"
        Me.PrgBak.TabIndex = 2
        '
        'PrgFor
        '
        Me.PrgFor.Text = "Next >"
        Me.PrgFor.Size = New System.Drawing.Size(75, 23)
        Me.PrgFor.Name = "PrgFor"
        Me.PrgFor.TabIndex = 3
        '
        'Cancel
        '
        Me.Cancel.Text = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.TabIndex = 4
        '
        'TabBeg
        '
        Me.TabBeg.Controls.Add(Me.BegLyo)
        Me.TabBeg.Controls.Add(Me.BegPan)
        Me.TabBeg.Text = "Begin"
        Me.TabBeg.UseVisualStyleBackColor = True
        Me.TabBeg.Name = "TabBeg"
        '
        'BegLyo
        '
        Me.BegLyo.ColumnCount = 4
        Me.BegLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.BegLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.BegLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.BegLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.BegLyo.Controls.Add(Me.ImgPan, 0, 0)
        Me.BegLyo.Controls.Add(Me.OutKml, 1, 0)
        Me.BegLyo.Controls.Add(Me.OutGmp, 1, 1)
        Me.BegLyo.Controls.Add(Me.OutLea, 1, 2)
        Me.BegLyo.Controls.Add(Me.GmpLb1, 1, 3)
        Me.BegLyo.Controls.Add(Me.GmpKey, 2, 3)
        Me.BegLyo.Controls.Add(Me.GmpBro, 3, 3)
        Me.BegLyo.Controls.Add(Me.GmpLb2, 1, 4)
        Me.BegLyo.Controls.Add(Me.GmpOpt, 2, 4)
        Me.BegLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BegLyo.Name = "BegLyo"
        Me.BegLyo.RowCount = 6
        Me.BegLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.BegLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.BegLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.BegLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.BegLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.BegLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        '
        'BegPan
        '
        Me.BegPan.Controls.Add(Me.BegLbl)
        Me.BegPan.Dock = System.Windows.Forms.DockStyle.Top
        Me.BegPan.BackColor = System.Drawing.SystemColors.Window
        Me.BegPan.Size = New System.Drawing.Size(600, 44)
        Me.BegPan.Name = "BegPan"
        '
        'BegLbl
        '
        Me.BegLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BegLbl.Padding = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.BegLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BegLbl.Text = "Choose the kind of map to publish from the drawing."
        Me.BegLbl.Name = "BegLbl"
        '
        'ImgPan
        '
        Me.ImgPan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ImgPan.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ImgPan.Size = New System.Drawing.Size(120, 240)
        Me.ImgPan.Name = "ImgPan"
        Me.BegLyo.SetRowSpan(Me.ImgPan, 6)
        '
        'OutKml
        '
        Me.OutKml.AutoSize = True
        Me.OutKml.Text = "Google Earth (KML / KMZ file)"
        Me.OutKml.Name = "OutKml"
        Me.BegLyo.SetColumnSpan(Me.OutKml, 3)
        Me.OutKml.TabIndex = 5
        '
        'OutGmp
        '
        Me.OutGmp.AutoSize = True
        Me.OutGmp.Text = "Google Maps (HTML page)"
        Me.OutGmp.Name = "OutGmp"
        Me.BegLyo.SetColumnSpan(Me.OutGmp, 3)
        Me.OutGmp.TabIndex = 6
        '
        'OutLea
        '
        Me.OutLea.AutoSize = True
        Me.OutLea.Text = "Leaflet (HTML page)"
        Me.OutLea.Name = "OutLea"
        Me.BegLyo.SetColumnSpan(Me.OutLea, 3)
        Me.OutLea.TabIndex = 7
        '
        'GmpLb1
        '
        Me.GmpLb1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GmpLb1.AutoSize = True
        Me.GmpLb1.Text = "Google API Key:"
        Me.GmpLb1.Name = "GmpLb1"
        '
        'GmpKey
        '
        Me.GmpKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GmpKey.Name = "GmpKey"
        Me.GmpKey.TabIndex = 8
        '
        'GmpBro
        '
        Me.GmpBro.Text = "Get Key"
        Me.GmpBro.Size = New System.Drawing.Size(75, 23)
        Me.GmpBro.Name = "GmpBro"
        Me.GmpBro.TabIndex = 9
        '
        'GmpLb2
        '
        Me.GmpLb2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GmpLb2.AutoSize = True
        Me.GmpLb2.Text = "Map Type:"
        Me.GmpLb2.Name = "GmpLb2"
        '
        'GmpOpt
        '
        Me.GmpOpt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GmpOpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GmpOpt.Items.AddRange(New Object() {"ROADMAP - Normal Street Map", "SATELLITE - Photographic Tiles", "HYBRID - Photographic Tiles With Features", "TERRAIN - Physical Relief Tiles"})
        Me.GmpOpt.Name = "GmpOpt"
        Me.GmpOpt.TabIndex = 10
        '
        'TabGeo
        '
        Me.TabGeo.Controls.Add(Me.GeoLyo)
        Me.TabGeo.Controls.Add(Me.GeoPan)
        Me.TabGeo.Text = "Geographic"
        Me.TabGeo.UseVisualStyleBackColor = True
        Me.TabGeo.Name = "TabGeo"
        '
        'GeoLyo
        '
        Me.GeoLyo.ColumnCount = 3
        Me.GeoLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.GeoLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.Controls.Add(Me.GeoUsl, 0, 0)
        Me.GeoLyo.Controls.Add(Me.LayBar, 0, 1)
        Me.GeoLyo.Controls.Add(Me.GeoLay, 0, 2)
        Me.GeoLyo.Controls.Add(Me.GeoUsd, 0, 3)
        Me.GeoLyo.Controls.Add(Me.GeoSel, 2, 3)
        Me.GeoLyo.Controls.Add(Me.Label2, 0, 4)
        Me.GeoLyo.Controls.Add(Me.FilFlo, 1, 4)
        Me.GeoLyo.Controls.Add(Me.GeoEdg, 0, 5)
        Me.GeoLyo.Controls.Add(Me.OvrLbl, 0, 6)
        Me.GeoLyo.Controls.Add(Me.GeoOvr, 1, 6)
        Me.GeoLyo.Controls.Add(Me.Label29, 0, 7)
        Me.GeoLyo.Controls.Add(Me.ColAdj, 1, 7)
        Me.GeoLyo.Controls.Add(Me.Label31, 0, 8)
        Me.GeoLyo.Controls.Add(Me.LinWid, 1, 8)
        Me.GeoLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeoLyo.Name = "GeoLyo"
        Me.GeoLyo.RowCount = 9
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GeoLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'GeoPan
        '
        Me.GeoPan.Controls.Add(Me.GeoLbl)
        Me.GeoPan.Dock = System.Windows.Forms.DockStyle.Top
        Me.GeoPan.BackColor = System.Drawing.SystemColors.Window
        Me.GeoPan.Size = New System.Drawing.Size(600, 44)
        Me.GeoPan.Name = "GeoPan"
        '
        'GeoLbl
        '
        Me.GeoLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeoLbl.Padding = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.GeoLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.GeoLbl.Text = "Choose the objects to publish and how they are drawn."
        Me.GeoLbl.Name = "GeoLbl"
        '
        'GeoUsl
        '
        Me.GeoUsl.AutoSize = True
        Me.GeoUsl.Text = "Objects on the chosen layers"
        Me.GeoUsl.Name = "GeoUsl"
        Me.GeoLyo.SetColumnSpan(Me.GeoUsl, 2)
        Me.GeoUsl.TabIndex = 11
        '
        'LayBar
        '
        Me.LayBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.LayBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LayAll, Me.LayNon})
        Me.LayBar.Name = "LayBar"
        Me.GeoLyo.SetColumnSpan(Me.LayBar, 3)
        '
        'LayAll
        '
        Me.LayAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LayAll.Text = "All"
        Me.LayAll.Name = "LayAll"
        '
        'LayNon
        '
        Me.LayNon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LayNon.Text = "None"
        Me.LayNon.Name = "LayNon"
        '
        'GeoLay
        '
        Me.GeoLay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeoLay.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.GeoLay.IntegralHeight = False
        Me.GeoLay.Size = New System.Drawing.Size(400, 100)
        Me.GeoLay.Name = "GeoLay"
        Me.GeoLyo.SetColumnSpan(Me.GeoLay, 3)
        Me.GeoLay.TabIndex = 12
        '
        'GeoUsd
        '
        Me.GeoUsd.AutoSize = True
        Me.GeoUsd.Text = "Selected objects"
        Me.GeoUsd.Name = "GeoUsd"
        Me.GeoLyo.SetColumnSpan(Me.GeoUsd, 2)
        Me.GeoUsd.TabIndex = 13
        '
        'GeoSel
        '
        Me.GeoSel.Text = "Select <"
        Me.GeoSel.Size = New System.Drawing.Size(75, 23)
        Me.GeoSel.Name = "GeoSel"
        Me.GeoSel.TabIndex = 14
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Text = "Polygon Fill:"
        Me.Label2.Name = "Label2"
        '
        'FilFlo
        '
        Me.FilFlo.Controls.Add(Me.GeoFno)
        Me.FilFlo.Controls.Add(Me.GeoFal)
        Me.FilFlo.Controls.Add(Me.GeoFda)
        Me.FilFlo.Controls.Add(Me.GeoFpv)
        Me.FilFlo.Controls.Add(Me.GeoFlb)
        Me.FilFlo.AutoSize = True
        Me.FilFlo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilFlo.Name = "FilFlo"
        Me.GeoLyo.SetColumnSpan(Me.FilFlo, 2)
        '
        'GeoFno
        '
        Me.GeoFno.AutoSize = True
        Me.GeoFno.Text = "None"
        Me.GeoFno.Name = "GeoFno"
        Me.GeoFno.TabIndex = 15
        '
        'GeoFal
        '
        Me.GeoFal.AutoSize = True
        Me.GeoFal.Text = "All"
        Me.GeoFal.Name = "GeoFal"
        Me.GeoFal.TabIndex = 16
        '
        'GeoFda
        '
        Me.GeoFda.AutoSize = True
        Me.GeoFda.Text = "From Data"
        Me.GeoFda.Name = "GeoFda"
        Me.GeoFda.TabIndex = 17
        '
        'GeoFpv
        '
        Me.GeoFpv.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.GeoFpv.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.GeoFpv.DecimalPlaces = 0
        Me.GeoFpv.Increment = 1
        Me.GeoFpv.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GeoFpv.Size = New System.Drawing.Size(70, 20)
        Me.GeoFpv.Name = "GeoFpv"
        Me.GeoFpv.TabIndex = 18
        '
        'GeoFlb
        '
        Me.GeoFlb.AutoSize = True
        Me.GeoFlb.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.GeoFlb.Text = "% Opacity"
        Me.GeoFlb.Name = "GeoFlb"
        '
        'GeoEdg
        '
        Me.GeoEdg.AutoSize = True
        Me.GeoEdg.Text = "Draw polygon outlines"
        Me.GeoEdg.Name = "GeoEdg"
        Me.GeoLyo.SetColumnSpan(Me.GeoEdg, 3)
        Me.GeoEdg.TabIndex = 19
        '
        'OvrLbl
        '
        Me.OvrLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.OvrLbl.AutoSize = True
        Me.OvrLbl.Text = "Override Color:"
        Me.OvrLbl.Name = "OvrLbl"
        '
        'GeoOvr
        '
        Me.GeoOvr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GeoOvr.Size = New System.Drawing.Size(70, 21)
        Me.GeoOvr.Name = "GeoOvr"
        Me.GeoOvr.TabIndex = 20
        '
        'Label29
        '
        Me.Label29.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label29.AutoSize = True
        Me.Label29.Text = "Color Adjust:"
        Me.Label29.Name = "Label29"
        '
        'ColAdj
        '
        Me.ColAdj.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ColAdj.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.ColAdj.DecimalPlaces = 2
        Me.ColAdj.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.ColAdj.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ColAdj.Size = New System.Drawing.Size(70, 20)
        Me.ColAdj.Name = "ColAdj"
        Me.ColAdj.TabIndex = 21
        '
        'Label31
        '
        Me.Label31.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label31.AutoSize = True
        Me.Label31.Text = "Line Width:"
        Me.Label31.Name = "Label31"
        '
        'LinWid
        '
        Me.LinWid.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.LinWid.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.LinWid.DecimalPlaces = 1
        Me.LinWid.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.LinWid.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LinWid.Size = New System.Drawing.Size(70, 20)
        Me.LinWid.Name = "LinWid"
        Me.LinWid.TabIndex = 22
        '
        'TabLea
        '
        Me.TabLea.Controls.Add(Me.LeaLyo)
        Me.TabLea.Controls.Add(Me.LeaPan)
        Me.TabLea.Text = "Leaflet"
        Me.TabLea.UseVisualStyleBackColor = True
        Me.TabLea.Name = "TabLea"
        '
        'LeaLyo
        '
        Me.LeaLyo.ColumnCount = 2
        Me.LeaLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.LeaLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.LeaLyo.Controls.Add(Me.Label16, 0, 0)
        Me.LeaLyo.Controls.Add(Me.LeaBak, 1, 0)
        Me.LeaLyo.Controls.Add(Me.Label20, 0, 1)
        Me.LeaLyo.Controls.Add(Me.LeaOvl, 0, 2)
        Me.LeaLyo.Controls.Add(Me.Label21, 0, 3)
        Me.LeaLyo.Controls.Add(Me.RngLbl, 1, 3)
        Me.LeaLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeaLyo.Name = "LeaLyo"
        Me.LeaLyo.RowCount = 4
        Me.LeaLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.LeaLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.LeaLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.LeaLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'LeaPan
        '
        Me.LeaPan.Controls.Add(Me.LeaLbl)
        Me.LeaPan.Dock = System.Windows.Forms.DockStyle.Top
        Me.LeaPan.BackColor = System.Drawing.SystemColors.Window
        Me.LeaPan.Size = New System.Drawing.Size(600, 44)
        Me.LeaPan.Name = "LeaPan"
        '
        'LeaLbl
        '
        Me.LeaLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeaLbl.Padding = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.LeaLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LeaLbl.Text = "Choose the background map and the overlays drawn over it."
        Me.LeaLbl.Name = "LeaLbl"
        '
        'Label16
        '
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label16.AutoSize = True
        Me.Label16.Text = "Background:"
        Me.Label16.Name = "Label16"
        '
        'LeaBak
        '
        Me.LeaBak.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LeaBak.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LeaBak.Name = "LeaBak"
        Me.LeaBak.TabIndex = 23
        '
        'Label20
        '
        Me.Label20.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label20.AutoSize = True
        Me.Label20.Text = "Overlays:"
        Me.Label20.Name = "Label20"
        Me.LeaLyo.SetColumnSpan(Me.Label20, 2)
        '
        'LeaOvl
        '
        Me.LeaOvl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LeaOvl.AllowUserToAddRows = False
        Me.LeaOvl.AllowUserToDeleteRows = False
        Me.LeaOvl.RowHeadersVisible = False
        Me.LeaOvl.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.AddTog, Me.OvlNam, Me.OvlDes})
        Me.LeaOvl.Name = "LeaOvl"
        Me.LeaLyo.SetColumnSpan(Me.LeaOvl, 2)
        Me.LeaOvl.TabIndex = 24
        '
        'AddTog
        '
        Me.AddTog.HeaderText = "Add"
        Me.AddTog.Width = 40
        Me.AddTog.Name = "AddTog"
        '
        'OvlNam
        '
        Me.OvlNam.HeaderText = "Overlay"
        Me.OvlNam.ReadOnly = True
        Me.OvlNam.Width = 180
        Me.OvlNam.Name = "OvlNam"
        '
        'OvlDes
        '
        Me.OvlDes.HeaderText = "Description"
        Me.OvlDes.ReadOnly = True
        Me.OvlDes.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.OvlDes.Name = "OvlDes"
        '
        'Label21
        '
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label21.AutoSize = True
        Me.Label21.Text = "Zoom Range:"
        Me.Label21.Name = "Label21"
        '
        'RngLbl
        '
        Me.RngLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.RngLbl.AutoSize = True
        Me.RngLbl.Text = "1-19"
        Me.RngLbl.Name = "RngLbl"
        '
        'TabHtm
        '
        Me.TabHtm.Controls.Add(Me.HtmLyo)
        Me.TabHtm.Controls.Add(Me.Panel1)
        Me.TabHtm.Text = "Page"
        Me.TabHtm.UseVisualStyleBackColor = True
        Me.TabHtm.Name = "TabHtm"
        '
        'HtmLyo
        '
        Me.HtmLyo.ColumnCount = 5
        Me.HtmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.HtmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.Controls.Add(Me.Label26, 1, 0)
        Me.HtmLyo.Controls.Add(Me.Label27, 2, 0)
        Me.HtmLyo.Controls.Add(Me.Label32, 3, 0)
        Me.HtmLyo.Controls.Add(Me.Label33, 4, 0)
        Me.HtmLyo.Controls.Add(Me.HdrLbl, 0, 1)
        Me.HtmLyo.Controls.Add(Me.HdrTxt, 1, 1)
        Me.HtmLyo.Controls.Add(Me.HdrHgt, 2, 1)
        Me.HtmLyo.Controls.Add(Me.HdrFor, 3, 1)
        Me.HtmLyo.Controls.Add(Me.HdrBak, 4, 1)
        Me.HtmLyo.Controls.Add(Me.FtrLbl, 0, 2)
        Me.HtmLyo.Controls.Add(Me.FtrTxt, 1, 2)
        Me.HtmLyo.Controls.Add(Me.FtrHgt, 2, 2)
        Me.HtmLyo.Controls.Add(Me.FtrFor, 3, 2)
        Me.HtmLyo.Controls.Add(Me.FtrBak, 4, 2)
        Me.HtmLyo.Controls.Add(Me.Label5, 0, 3)
        Me.HtmLyo.Controls.Add(Me.Label12, 1, 3)
        Me.HtmLyo.Controls.Add(Me.IndWid, 2, 3)
        Me.HtmLyo.Controls.Add(Me.IndFor, 3, 3)
        Me.HtmLyo.Controls.Add(Me.IndBak, 4, 3)
        Me.HtmLyo.Controls.Add(Me.Label6, 0, 4)
        Me.HtmLyo.Controls.Add(Me.IndZom, 1, 4)
        Me.HtmLyo.Controls.Add(Me.Label7, 0, 5)
        Me.HtmLyo.Controls.Add(Me.ZomIni, 1, 5)
        Me.HtmLyo.Controls.Add(Me.Label8, 0, 6)
        Me.HtmLyo.Controls.Add(Me.FntNam, 1, 6)
        Me.HtmLyo.Controls.Add(Me.Label10, 0, 7)
        Me.HtmLyo.Controls.Add(Me.FntSiz, 1, 7)
        Me.HtmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HtmLyo.Name = "HtmLyo"
        Me.HtmLyo.RowCount = 9
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HtmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Size = New System.Drawing.Size(600, 44)
        Me.Panel1.Name = "Panel1"
        '
        'Label9
        '
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label9.Padding = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label9.Text = "Lay out the web page: header, footer, index and map."
        Me.Label9.Name = "Label9"
        '
        'Label26
        '
        Me.Label26.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label26.AutoSize = True
        Me.Label26.Text = "Text"
        Me.Label26.Name = "Label26"
        '
        'Label27
        '
        Me.Label27.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label27.AutoSize = True
        Me.Label27.Text = "Height"
        Me.Label27.Name = "Label27"
        '
        'Label32
        '
        Me.Label32.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label32.AutoSize = True
        Me.Label32.Text = "Fore"
        Me.Label32.Name = "Label32"
        '
        'Label33
        '
        Me.Label33.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label33.AutoSize = True
        Me.Label33.Text = "Back"
        Me.Label33.Name = "Label33"
        '
        'HdrLbl
        '
        Me.HdrLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.HdrLbl.AutoSize = True
        Me.HdrLbl.Text = "Header:"
        Me.HdrLbl.Name = "HdrLbl"
        '
        'HdrTxt
        '
        Me.HdrTxt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HdrTxt.Name = "HdrTxt"
        Me.HdrTxt.TabIndex = 25
        '
        'HdrHgt
        '
        Me.HdrHgt.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.HdrHgt.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.HdrHgt.DecimalPlaces = 0
        Me.HdrHgt.Increment = 1
        Me.HdrHgt.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.HdrHgt.Size = New System.Drawing.Size(70, 20)
        Me.HdrHgt.Name = "HdrHgt"
        Me.HdrHgt.TabIndex = 26
        '
        'HdrFor
        '
        Me.HdrFor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HdrFor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HdrFor.Size = New System.Drawing.Size(40, 20)
        Me.HdrFor.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.HdrFor.Name = "HdrFor"
        '
        'HdrBak
        '
        Me.HdrBak.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HdrBak.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HdrBak.Size = New System.Drawing.Size(40, 20)
        Me.HdrBak.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.HdrBak.Name = "HdrBak"
        '
        'FtrLbl
        '
        Me.FtrLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FtrLbl.AutoSize = True
        Me.FtrLbl.Text = "Footer:"
        Me.FtrLbl.Name = "FtrLbl"
        '
        'FtrTxt
        '
        Me.FtrTxt.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FtrTxt.Name = "FtrTxt"
        Me.FtrTxt.TabIndex = 27
        '
        'FtrHgt
        '
        Me.FtrHgt.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.FtrHgt.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.FtrHgt.DecimalPlaces = 0
        Me.FtrHgt.Increment = 1
        Me.FtrHgt.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FtrHgt.Size = New System.Drawing.Size(70, 20)
        Me.FtrHgt.Name = "FtrHgt"
        Me.FtrHgt.TabIndex = 28
        '
        'FtrFor
        '
        Me.FtrFor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FtrFor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FtrFor.Size = New System.Drawing.Size(40, 20)
        Me.FtrFor.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FtrFor.Name = "FtrFor"
        '
        'FtrBak
        '
        Me.FtrBak.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FtrBak.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FtrBak.Size = New System.Drawing.Size(40, 20)
        Me.FtrBak.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FtrBak.Name = "FtrBak"
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label5.AutoSize = True
        Me.Label5.Text = "Index:"
        Me.Label5.Name = "Label5"
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label12.AutoSize = True
        Me.Label12.Text = "Width (%)"
        Me.Label12.Name = "Label12"
        '
        'IndWid
        '
        Me.IndWid.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.IndWid.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.IndWid.DecimalPlaces = 0
        Me.IndWid.Increment = 1
        Me.IndWid.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IndWid.Size = New System.Drawing.Size(70, 20)
        Me.IndWid.Name = "IndWid"
        Me.IndWid.TabIndex = 29
        '
        'IndFor
        '
        Me.IndFor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IndFor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.IndFor.Size = New System.Drawing.Size(40, 20)
        Me.IndFor.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IndFor.Name = "IndFor"
        '
        'IndBak
        '
        Me.IndBak.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IndBak.Cursor = System.Windows.Forms.Cursors.Hand
        Me.IndBak.Size = New System.Drawing.Size(40, 20)
        Me.IndBak.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IndBak.Name = "IndBak"
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label6.AutoSize = True
        Me.Label6.Text = "Index Zoom:"
        Me.Label6.Name = "Label6"
        '
        'IndZom
        '
        Me.IndZom.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IndZom.Size = New System.Drawing.Size(70, 21)
        Me.IndZom.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20"})
        Me.IndZom.Name = "IndZom"
        Me.IndZom.TabIndex = 30
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label7.AutoSize = True
        Me.Label7.Text = "Initial Zoom:"
        Me.Label7.Name = "Label7"
        '
        'ZomIni
        '
        Me.ZomIni.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ZomIni.Size = New System.Drawing.Size(70, 21)
        Me.ZomIni.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20"})
        Me.ZomIni.Name = "ZomIni"
        Me.ZomIni.TabIndex = 31
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label8.AutoSize = True
        Me.Label8.Text = "Font:"
        Me.Label8.Name = "Label8"
        '
        'FntNam
        '
        Me.FntNam.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FntNam.Name = "FntNam"
        Me.FntNam.TabIndex = 32
        '
        'Label10
        '
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label10.AutoSize = True
        Me.Label10.Text = "Font Size:"
        Me.Label10.Name = "Label10"
        '
        'FntSiz
        '
        Me.FntSiz.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FntSiz.Size = New System.Drawing.Size(70, 21)
        Me.FntSiz.Items.AddRange(New Object() {"8pt", "9pt", "10pt", "11pt", "12pt", "14pt", "16pt", "18pt", "20pt", "24pt"})
        Me.FntSiz.Name = "FntSiz"
        Me.FntSiz.TabIndex = 33
        '
        'TabKml
        '
        Me.TabKml.Controls.Add(Me.KmlLyo)
        Me.TabKml.Controls.Add(Me.KmlPan)
        Me.TabKml.Text = "KML"
        Me.TabKml.UseVisualStyleBackColor = True
        Me.TabKml.Name = "TabKml"
        '
        'KmlLyo
        '
        Me.KmlLyo.ColumnCount = 2
        Me.KmlLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.KmlLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.KmlLyo.Controls.Add(Me.KmlFrm, 0, 0)
        Me.KmlLyo.Controls.Add(Me.HypFrm, 1, 0)
        Me.KmlLyo.Controls.Add(Me.KmlPrp, 0, 1)
        Me.KmlLyo.Controls.Add(Me.KmlNod, 1, 1)
        Me.KmlLyo.Controls.Add(Me.BlkBar, 0, 2)
        Me.KmlLyo.Controls.Add(Me.KmlGrd, 0, 3)
        Me.KmlLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KmlLyo.Name = "KmlLyo"
        Me.KmlLyo.RowCount = 4
        Me.KmlLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.KmlLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.KmlLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.KmlLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        '
        'KmlPan
        '
        Me.KmlPan.Controls.Add(Me.KmlLbl)
        Me.KmlPan.Dock = System.Windows.Forms.DockStyle.Top
        Me.KmlPan.BackColor = System.Drawing.SystemColors.Window
        Me.KmlPan.Size = New System.Drawing.Size(600, 44)
        Me.KmlPan.Name = "KmlPan"
        '
        'KmlLbl
        '
        Me.KmlLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KmlLbl.Padding = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.KmlLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.KmlLbl.Text = "Choose the KML file options and the images shown for blocks."
        Me.KmlLbl.Name = "KmlLbl"
        '
        'KmlFrm
        '
        Me.KmlFrm.Controls.Add(Me.KmlAsc)
        Me.KmlFrm.Controls.Add(Me.KmlZip)
        Me.KmlFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KmlFrm.Size = New System.Drawing.Size(280, 76)
        Me.KmlFrm.Text = "File Format"
        Me.KmlFrm.Name = "KmlFrm"
        '
        'KmlAsc
        '
        Me.KmlAsc.AutoSize = True
        Me.KmlAsc.Location = New System.Drawing.Point(12, 20)
        Me.KmlAsc.Text = "Text (.kml)"
        Me.KmlAsc.Name = "KmlAsc"
        Me.KmlAsc.TabIndex = 34
        '
        'KmlZip
        '
        Me.KmlZip.AutoSize = True
        Me.KmlZip.Location = New System.Drawing.Point(12, 44)
        Me.KmlZip.Text = "Zipped (.kmz)"
        Me.KmlZip.Name = "KmlZip"
        Me.KmlZip.TabIndex = 35
        '
        'HypFrm
        '
        Me.HypFrm.Controls.Add(Me.HypLyo)
        Me.HypFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HypFrm.Size = New System.Drawing.Size(280, 76)
        Me.HypFrm.Text = "Hyperlinks"
        Me.HypFrm.Name = "HypFrm"
        '
        'HypLyo
        '
        Me.HypLyo.ColumnCount = 4
        Me.HypLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HypLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HypLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HypLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HypLyo.Controls.Add(Me.KmlLnk, 0, 0)
        Me.HypLyo.Controls.Add(Me.KmlEmb, 2, 0)
        Me.HypLyo.Controls.Add(Me.KmlWlb, 0, 1)
        Me.HypLyo.Controls.Add(Me.KmlWid, 1, 1)
        Me.HypLyo.Controls.Add(Me.KmlHlb, 2, 1)
        Me.HypLyo.Controls.Add(Me.KmlHgt, 3, 1)
        Me.HypLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HypLyo.Name = "HypLyo"
        Me.HypLyo.RowCount = 2
        Me.HypLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.HypLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'KmlLnk
        '
        Me.KmlLnk.AutoSize = True
        Me.KmlLnk.Text = "Link"
        Me.KmlLnk.Name = "KmlLnk"
        Me.HypLyo.SetColumnSpan(Me.KmlLnk, 2)
        Me.KmlLnk.TabIndex = 36
        '
        'KmlEmb
        '
        Me.KmlEmb.AutoSize = True
        Me.KmlEmb.Text = "Embed"
        Me.KmlEmb.Name = "KmlEmb"
        Me.HypLyo.SetColumnSpan(Me.KmlEmb, 2)
        Me.KmlEmb.TabIndex = 37
        '
        'KmlWlb
        '
        Me.KmlWlb.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.KmlWlb.AutoSize = True
        Me.KmlWlb.Text = "Width:"
        Me.KmlWlb.Name = "KmlWlb"
        '
        'KmlWid
        '
        Me.KmlWid.Size = New System.Drawing.Size(50, 20)
        Me.KmlWid.Name = "KmlWid"
        Me.KmlWid.TabIndex = 38
        '
        'KmlHlb
        '
        Me.KmlHlb.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.KmlHlb.AutoSize = True
        Me.KmlHlb.Text = "Height:"
        Me.KmlHlb.Name = "KmlHlb"
        '
        'KmlHgt
        '
        Me.KmlHgt.Size = New System.Drawing.Size(50, 20)
        Me.KmlHgt.Name = "KmlHgt"
        Me.KmlHgt.TabIndex = 39
        '
        'KmlPrp
        '
        Me.KmlPrp.AutoSize = True
        Me.KmlPrp.Text = "Write object properties"
        Me.KmlPrp.Name = "KmlPrp"
        Me.KmlPrp.TabIndex = 40
        '
        'KmlNod
        '
        Me.KmlNod.AutoSize = True
        Me.KmlNod.Text = "Show nodes"
        Me.KmlNod.Name = "KmlNod"
        Me.KmlNod.TabIndex = 41
        '
        'BlkBar
        '
        Me.BlkBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlkBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.BlkBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KmlOpn, Me.KmlSav, Me.SepOne, Me.KmlBlk, Me.KmlImg, Me.SepTwo, Me.KmlBro, Me.KmlTbl, Me.KmlExl, Me.KmlWrd})
        Me.BlkBar.Name = "BlkBar"
        Me.KmlLyo.SetColumnSpan(Me.BlkBar, 2)
        '
        'KmlOpn
        '
        Me.KmlOpn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.KmlOpn.Text = "Open"
        Me.KmlOpn.Name = "KmlOpn"
        '
        'KmlSav
        '
        Me.KmlSav.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.KmlSav.Text = "Save"
        Me.KmlSav.Name = "KmlSav"
        '
        'KmlBlk
        '
        Me.KmlBlk.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.KmlBlk.Text = "Block"
        Me.KmlBlk.Name = "KmlBlk"
        '
        'KmlImg
        '
        Me.KmlImg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.KmlImg.Text = "Image"
        Me.KmlImg.Name = "KmlImg"
        '
        'KmlBro
        '
        Me.KmlBro.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.KmlBro.Text = "Browser"
        Me.KmlBro.Name = "KmlBro"
        '
        'KmlTbl
        '
        Me.KmlTbl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.KmlTbl.Text = "Table"
        Me.KmlTbl.Name = "KmlTbl"
        '
        'KmlExl
        '
        Me.KmlExl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.KmlExl.Text = "Excel"
        Me.KmlExl.Name = "KmlExl"
        '
        'KmlWrd
        '
        Me.KmlWrd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.KmlWrd.Text = "Word"
        Me.KmlWrd.Name = "KmlWrd"
        '
        'SepOne
        '
        Me.SepOne.Name = "SepOne"
        '
        'SepTwo
        '
        Me.SepTwo.Name = "SepTwo"
        '
        'KmlGrd
        '
        Me.KmlGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KmlGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.BlkNam, Me.ImgFil, Me.ImgScl, Me.ImgCol})
        Me.KmlGrd.Name = "KmlGrd"
        Me.KmlLyo.SetColumnSpan(Me.KmlGrd, 2)
        Me.KmlGrd.TabIndex = 42
        '
        'BlkNam
        '
        Me.BlkNam.HeaderText = "Block"
        Me.BlkNam.Width = 120
        Me.BlkNam.Name = "BlkNam"
        '
        'ImgFil
        '
        Me.ImgFil.HeaderText = "Image File"
        Me.ImgFil.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ImgFil.Name = "ImgFil"
        '
        'ImgScl
        '
        Me.ImgScl.HeaderText = "Scale"
        Me.ImgScl.Width = 60
        Me.ImgScl.Name = "ImgScl"
        '
        'ImgCol
        '
        Me.ImgCol.HeaderText = "Color"
        Me.ImgCol.Width = 50
        Me.ImgCol.Name = "ImgCol"
        '
        'TabFin
        '
        Me.TabFin.Controls.Add(Me.FinLyo)
        Me.TabFin.Controls.Add(Me.FinPan)
        Me.TabFin.Text = "Finish"
        Me.TabFin.UseVisualStyleBackColor = True
        Me.TabFin.Name = "TabFin"
        '
        'FinLyo
        '
        Me.FinLyo.ColumnCount = 3
        Me.FinLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.FinLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FinLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.FinLyo.Controls.Add(Me.Label1, 0, 0)
        Me.FinLyo.Controls.Add(Me.FilNam, 1, 0)
        Me.FinLyo.Controls.Add(Me.FilSel, 2, 0)
        Me.FinLyo.Controls.Add(Me.ShoNow, 0, 1)
        Me.FinLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FinLyo.Name = "FinLyo"
        Me.FinLyo.RowCount = 3
        Me.FinLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.FinLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.FinLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        '
        'FinPan
        '
        Me.FinPan.Controls.Add(Me.FinLbl)
        Me.FinPan.Dock = System.Windows.Forms.DockStyle.Top
        Me.FinPan.BackColor = System.Drawing.SystemColors.Window
        Me.FinPan.Size = New System.Drawing.Size(600, 44)
        Me.FinPan.Name = "FinPan"
        '
        'FinLbl
        '
        Me.FinLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FinLbl.Padding = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.FinLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FinLbl.Text = "Name the output file, then press Finish to publish."
        Me.FinLbl.Name = "FinLbl"
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Text = "Output File:"
        Me.Label1.Name = "Label1"
        '
        'FilNam
        '
        Me.FilNam.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilNam.Name = "FilNam"
        Me.FilNam.TabIndex = 43
        '
        'FilSel
        '
        Me.FilSel.Text = "..."
        Me.FilSel.Size = New System.Drawing.Size(30, 23)
        Me.FilSel.Name = "FilSel"
        Me.FilSel.TabIndex = 44
        '
        'ShoNow
        '
        Me.ShoNow.AutoSize = True
        Me.ShoNow.Text = "Open the result when finished"
        Me.ShoNow.Name = "ShoNow"
        Me.FinLyo.SetColumnSpan(Me.ShoNow, 3)
        Me.ShoNow.TabIndex = 45
        '
        'MapPublish
        '
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.Controls.Add(Me.FrmLyo)
        Me.MinimizeBox = False
        Me.Name = "MapPublish"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Publish Map"
        CType(Me.GeoFpv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColAdj, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinWid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LeaOvl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HdrHgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FtrHgt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IndWid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KmlGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FinPan.ResumeLayout(False)
        Me.FinPan.PerformLayout()
        Me.FinLyo.ResumeLayout(False)
        Me.FinLyo.PerformLayout()
        Me.TabFin.ResumeLayout(False)
        Me.TabFin.PerformLayout()
        Me.BlkBar.ResumeLayout(False)
        Me.BlkBar.PerformLayout()
        Me.HypLyo.ResumeLayout(False)
        Me.HypLyo.PerformLayout()
        Me.HypFrm.ResumeLayout(False)
        Me.HypFrm.PerformLayout()
        Me.KmlFrm.ResumeLayout(False)
        Me.KmlFrm.PerformLayout()
        Me.KmlPan.ResumeLayout(False)
        Me.KmlPan.PerformLayout()
        Me.KmlLyo.ResumeLayout(False)
        Me.KmlLyo.PerformLayout()
        Me.TabKml.ResumeLayout(False)
        Me.TabKml.PerformLayout()
        Me.IndBak.ResumeLayout(False)
        Me.IndBak.PerformLayout()
        Me.IndFor.ResumeLayout(False)
        Me.IndFor.PerformLayout()
        Me.FtrBak.ResumeLayout(False)
        Me.FtrBak.PerformLayout()
        Me.FtrFor.ResumeLayout(False)
        Me.FtrFor.PerformLayout()
        Me.HdrBak.ResumeLayout(False)
        Me.HdrBak.PerformLayout()
        Me.HdrFor.ResumeLayout(False)
        Me.HdrFor.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.HtmLyo.ResumeLayout(False)
        Me.HtmLyo.PerformLayout()
        Me.TabHtm.ResumeLayout(False)
        Me.TabHtm.PerformLayout()
        Me.LeaPan.ResumeLayout(False)
        Me.LeaPan.PerformLayout()
        Me.LeaLyo.ResumeLayout(False)
        Me.LeaLyo.PerformLayout()
        Me.TabLea.ResumeLayout(False)
        Me.TabLea.PerformLayout()
        Me.FilFlo.ResumeLayout(False)
        Me.FilFlo.PerformLayout()
        Me.LayBar.ResumeLayout(False)
        Me.LayBar.PerformLayout()
        Me.GeoPan.ResumeLayout(False)
        Me.GeoPan.PerformLayout()
        Me.GeoLyo.ResumeLayout(False)
        Me.GeoLyo.PerformLayout()
        Me.TabGeo.ResumeLayout(False)
        Me.TabGeo.PerformLayout()
        Me.ImgPan.ResumeLayout(False)
        Me.ImgPan.PerformLayout()
        Me.BegPan.ResumeLayout(False)
        Me.BegPan.PerformLayout()
        Me.BegLyo.ResumeLayout(False)
        Me.BegLyo.PerformLayout()
        Me.TabBeg.ResumeLayout(False)
        Me.TabBeg.PerformLayout()
        Me.HorLin.ResumeLayout(False)
        Me.HorLin.PerformLayout()
        Me.TabCon.ResumeLayout(False)
        Me.TabCon.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
