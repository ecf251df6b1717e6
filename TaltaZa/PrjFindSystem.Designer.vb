<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjFindSystem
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrjFindSystem))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TopBar = New System.Windows.Forms.ToolStrip()
        Me.Accept = New System.Windows.Forms.ToolStripButton()
        Me.SepOne = New System.Windows.Forms.ToolStripSeparator()
        Me.VerLbl = New System.Windows.Forms.ToolStripLabel()
        Me.VerTxt = New System.Windows.Forms.ToolStripTextBox()
        Me.HorLbl = New System.Windows.Forms.ToolStripLabel()
        Me.HorTxt = New System.Windows.Forms.ToolStripTextBox()
        Me.PikPnt = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TogFlt = New System.Windows.Forms.ToolStripButton()
        Me.FltLbl = New System.Windows.Forms.ToolStripLabel()
        Me.FltTxt = New System.Windows.Forms.ToolStripTextBox()
        Me.SepTwo = New System.Windows.Forms.ToolStripSeparator()
        Me.TogLlc = New System.Windows.Forms.ToolStripButton()
        Me.LatLbl = New System.Windows.Forms.ToolStripLabel()
        Me.FndLat = New System.Windows.Forms.ToolStripTextBox()
        Me.LonLbl = New System.Windows.Forms.ToolStripLabel()
        Me.FndLon = New System.Windows.Forms.ToolStripTextBox()
        Me.DisLbl = New System.Windows.Forms.ToolStripLabel()
        Me.FndDis = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrcDat = New System.Windows.Forms.ToolStripButton()
        Me.SepThr = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrKml = New System.Windows.Forms.ToolStripButton()
        Me.ResGrd = New System.Windows.Forms.DataGridView()
        Me.NamCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EpsCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PntDia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MinEas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MinNor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MaxEas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MaxNor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DesCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StaStr = New System.Windows.Forms.StatusStrip()
        Me.StaLab = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.VerBar = New System.Windows.Forms.ToolStrip()
        Me.ShoHlp = New System.Windows.Forms.ToolStripButton()
        Me.RowSho = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrCpy = New System.Windows.Forms.ToolStripButton()
        Me.TbrSav = New System.Windows.Forms.ToolStripButton()
        Me.TbrPrt = New System.Windows.Forms.ToolStripButton()
        Me.VerOne = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrTbl = New System.Windows.Forms.ToolStripButton()
        Me.TbrExl = New System.Windows.Forms.ToolStripButton()
        Me.TbrWrd = New System.Windows.Forms.ToolStripButton()
        Me.VerTwo = New System.Windows.Forms.ToolStripSeparator()
        Me.TopBar.SuspendLayout()
        Me.StaStr.SuspendLayout()
        Me.FrmLyo.SuspendLayout()
        Me.VerBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopBar
        '
        Me.TopBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TopBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Accept, Me.SepOne, Me.VerLbl, Me.VerTxt, Me.HorLbl, Me.HorTxt, Me.PikPnt, Me.ToolStripSeparator1, Me.TogFlt, Me.FltLbl, Me.FltTxt, Me.SepTwo, Me.TogLlc, Me.LatLbl, Me.FndLat, Me.LonLbl, Me.FndLon, Me.DisLbl, Me.FndDis, Me.ToolStripSeparator2, Me.PrcDat, Me.SepThr, Me.TbrKml})
        Me.TopBar.Location = New System.Drawing.Point(0, 0)
        Me.TopBar.Name = "TopBar"
        Me.TopBar.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.TopBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TopBar.Size = New System.Drawing.Size(770, 26)
        '
        'Accept
        '
        Me.Accept.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Accept.Image = Global.TaltaZa.My.Resources.Resources.ACCEPT_DK
        Me.Accept.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(23, 20)
        Me.Accept.Tag = "ACCEPT"
        Me.Accept.Text = "Assign System"
        '
        'SepOne
        '
        Me.SepOne.Name = "SepOne"
        Me.SepOne.Size = New System.Drawing.Size(6, 23)
        '
        'VerLbl
        '
        Me.VerLbl.Name = "VerLbl"
        Me.VerLbl.Size = New System.Drawing.Size(19, 20)
        Me.VerLbl.Text = "N:"
        '
        'VerTxt
        '
        Me.VerTxt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.VerTxt.Name = "VerTxt"
        Me.VerTxt.Size = New System.Drawing.Size(80, 23)
        Me.VerTxt.ToolTipText = "Vertical Coordinate"
        '
        'HorLbl
        '
        Me.HorLbl.Name = "HorLbl"
        Me.HorLbl.Size = New System.Drawing.Size(16, 20)
        Me.HorLbl.Text = "E:"
        '
        'HorTxt
        '
        Me.HorTxt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HorTxt.Name = "HorTxt"
        Me.HorTxt.Size = New System.Drawing.Size(80, 23)
        Me.HorTxt.ToolTipText = "Horizontal Coordinate"
        '
        'PikPnt
        '
        Me.PikPnt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PikPnt.Image = Global.TaltaZa.My.Resources.Resources.PICKPNT_DK
        Me.PikPnt.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.PikPnt.Name = "PikPnt"
        Me.PikPnt.Size = New System.Drawing.Size(23, 20)
        Me.PikPnt.Tag = "PICKPNT"
        Me.PikPnt.Text = "Pick Point"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 23)
        '
        'TogFlt
        '
        Me.TogFlt.CheckOnClick = True
        Me.TogFlt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TogFlt.Image = Global.TaltaZa.My.Resources.Resources.FILTER_DK
        Me.TogFlt.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TogFlt.Name = "TogFlt"
        Me.TogFlt.Size = New System.Drawing.Size(23, 20)
        Me.TogFlt.Tag = "FILTER"
        Me.TogFlt.ToolTipText = "Toggle Filter Fields"
        '
        'FltLbl
        '
        Me.FltLbl.Name = "FltLbl"
        Me.FltLbl.Size = New System.Drawing.Size(36, 20)
        Me.FltLbl.Text = "Filter:"
        '
        'FltTxt
        '
        Me.FltTxt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FltTxt.Name = "FltTxt"
        Me.FltTxt.Size = New System.Drawing.Size(60, 23)
        Me.FltTxt.ToolTipText = "Filter Results"
        '
        'SepTwo
        '
        Me.SepTwo.Name = "SepTwo"
        Me.SepTwo.Size = New System.Drawing.Size(6, 23)
        '
        'TogLlc
        '
        Me.TogLlc.CheckOnClick = True
        Me.TogLlc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TogLlc.Image = Global.TaltaZa.My.Resources.Resources.MARK_DK
        Me.TogLlc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TogLlc.Name = "TogLlc"
        Me.TogLlc.Size = New System.Drawing.Size(23, 20)
        Me.TogLlc.Tag = "MARK"
        Me.TogLlc.ToolTipText = "Toggle Lat/Long Fields"
        '
        'LatLbl
        '
        Me.LatLbl.Name = "LatLbl"
        Me.LatLbl.Size = New System.Drawing.Size(26, 20)
        Me.LatLbl.Text = "Lat:"
        '
        'FndLat
        '
        Me.FndLat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FndLat.Name = "FndLat"
        Me.FndLat.Size = New System.Drawing.Size(80, 23)
        Me.FndLat.ToolTipText = "Find Latitude"
        '
        'LonLbl
        '
        Me.LonLbl.Name = "LonLbl"
        Me.LonLbl.Size = New System.Drawing.Size(30, 20)
        Me.LonLbl.Text = "Lon:"
        '
        'FndLon
        '
        Me.FndLon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FndLon.Name = "FndLon"
        Me.FndLon.Size = New System.Drawing.Size(80, 23)
        Me.FndLon.ToolTipText = "Find Longitude"
        '
        'DisLbl
        '
        Me.DisLbl.Name = "DisLbl"
        Me.DisLbl.Size = New System.Drawing.Size(26, 20)
        Me.DisLbl.Text = "Dis:"
        Me.DisLbl.ToolTipText = "Minimum Distance"
        '
        'FndDis
        '
        Me.FndDis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FndDis.Name = "FndDis"
        Me.FndDis.Size = New System.Drawing.Size(45, 23)
        Me.FndDis.ToolTipText = "Maximum DIstance"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 23)
        '
        'PrcDat
        '
        Me.PrcDat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PrcDat.Image = Global.TaltaZa.My.Resources.Resources.COG_DK
        Me.PrcDat.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.PrcDat.Name = "PrcDat"
        Me.PrcDat.Size = New System.Drawing.Size(23, 20)
        Me.PrcDat.Tag = "COG"
        Me.PrcDat.Text = "Search Systems"
        '
        'SepThr
        '
        Me.SepThr.Name = "SepThr"
        Me.SepThr.Size = New System.Drawing.Size(6, 23)
        '
        'TbrKml
        '
        Me.TbrKml.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrKml.Image = Global.TaltaZa.My.Resources.Resources.KMLFILE_DK
        Me.TbrKml.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrKml.Name = "TbrKml"
        Me.TbrKml.Size = New System.Drawing.Size(23, 20)
        Me.TbrKml.Tag = "KMLFILE"
        Me.TbrKml.Text = "Export KML"
        '
        'ResGrd
        '
        Me.ResGrd.AllowUserToAddRows = False
        Me.ResGrd.AllowUserToDeleteRows = False
        Me.ResGrd.AllowUserToResizeRows = False
        Me.ResGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ResGrd.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ResGrd.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.ResGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ResGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NamCol, Me.EpsCol, Me.PntDia, Me.MinEas, Me.MinNor, Me.MaxEas, Me.MaxNor, Me.DesCol})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ResGrd.DefaultCellStyle = DataGridViewCellStyle2
        Me.ResGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResGrd.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ResGrd.Location = New System.Drawing.Point(3, 29)
        Me.ResGrd.MultiSelect = False
        Me.ResGrd.Name = "ResGrd"
        Me.ResGrd.RowHeadersWidth = 26
        Me.ResGrd.RowTemplate.Height = 20
        Me.ResGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ResGrd.Size = New System.Drawing.Size(764, 211)
        '
        'NamCol
        '
        Me.NamCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.NamCol.DefaultCellStyle = DataGridViewCellStyle3
        Me.NamCol.FillWeight = 8.0!
        Me.NamCol.HeaderText = "Name"
        Me.NamCol.Name = "NamCol"
        Me.NamCol.ReadOnly = True
        Me.NamCol.Width = 60
        '
        'EpsCol
        '
        Me.EpsCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.EpsCol.DefaultCellStyle = DataGridViewCellStyle4
        Me.EpsCol.HeaderText = "EPSG"
        Me.EpsCol.Name = "EpsCol"
        Me.EpsCol.ReadOnly = True
        Me.EpsCol.Width = 61
        '
        'PntDia
        '
        Me.PntDia.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle5.Format = "N2"
        Me.PntDia.DefaultCellStyle = DataGridViewCellStyle5
        Me.PntDia.HeaderText = "Distance"
        Me.PntDia.Name = "PntDia"
        Me.PntDia.ReadOnly = True
        Me.PntDia.Visible = False
        '
        'MinEas
        '
        Me.MinEas.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "N2"
        Me.MinEas.DefaultCellStyle = DataGridViewCellStyle6
        Me.MinEas.HeaderText = "MinEas"
        Me.MinEas.Name = "MinEas"
        Me.MinEas.ReadOnly = True
        Me.MinEas.Width = 67
        '
        'MinNor
        '
        Me.MinNor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle7.Format = "N2"
        Me.MinNor.DefaultCellStyle = DataGridViewCellStyle7
        Me.MinNor.HeaderText = "MinNor"
        Me.MinNor.Name = "MinNor"
        Me.MinNor.ReadOnly = True
        Me.MinNor.Width = 66
        '
        'MaxEas
        '
        Me.MaxEas.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.Format = "N2"
        Me.MaxEas.DefaultCellStyle = DataGridViewCellStyle8
        Me.MaxEas.HeaderText = "MaxEas"
        Me.MaxEas.Name = "MaxEas"
        Me.MaxEas.ReadOnly = True
        Me.MaxEas.Width = 70
        '
        'MaxNor
        '
        Me.MaxNor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.Format = "N2"
        Me.MaxNor.DefaultCellStyle = DataGridViewCellStyle9
        Me.MaxNor.HeaderText = "MaxNor"
        Me.MaxNor.Name = "MaxNor"
        Me.MaxNor.ReadOnly = True
        Me.MaxNor.Width = 69
        '
        'DesCol
        '
        Me.DesCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DesCol.DefaultCellStyle = DataGridViewCellStyle10
        Me.DesCol.FillWeight = 16.0!
        Me.DesCol.HeaderText = "Description"
        Me.DesCol.Name = "DesCol"
        Me.DesCol.ReadOnly = True
        '
        'StaStr
        '
        Me.StaStr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StaStr.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StaLab})
        Me.StaStr.Location = New System.Drawing.Point(0, 243)
        Me.StaStr.Name = "StaStr"
        Me.StaStr.Size = New System.Drawing.Size(770, 22)
        Me.StaStr.SizingGrip = False
        '
        'StaLab
        '
        Me.StaLab.Name = "StaLab"
        Me.StaLab.Size = New System.Drawing.Size(755, 17)
        Me.StaLab.Spring = True
        Me.StaLab.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 2
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 74.2532!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.Controls.Add(Me.TopBar, 0, 0)
        Me.FrmLyo.Controls.Add(Me.StaStr, 0, 2)
        Me.FrmLyo.Controls.Add(Me.ResGrd, 0, 1)
        Me.FrmLyo.Controls.Add(Me.VerBar, 1, 1)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 3
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.FrmLyo.Size = New System.Drawing.Size(793, 265)
        '
        'VerBar
        '
        Me.VerBar.Dock = System.Windows.Forms.DockStyle.None
        Me.VerBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.VerBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShoHlp, Me.RowSho, Me.ToolStripSeparator3, Me.TbrCpy, Me.TbrSav, Me.TbrPrt, Me.VerOne, Me.TbrTbl, Me.TbrExl, Me.TbrWrd, Me.VerTwo})
        Me.VerBar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.VerBar.Location = New System.Drawing.Point(770, 26)
        Me.VerBar.Name = "VerBar"
        Me.VerBar.Padding = New System.Windows.Forms.Padding(0, 6, 0, 3)
        Me.VerBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.VerBar.Size = New System.Drawing.Size(23, 213)
        '
        'ShoHlp
        '
        Me.ShoHlp.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ShoHlp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShoHlp.Image = Global.TaltaZa.My.Resources.Resources.HELP_DK
        Me.ShoHlp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(22, 20)
        Me.ShoHlp.Tag = "HELP"
        Me.ShoHlp.Text = "Show Help"
        '
        'RowSho
        '
        Me.RowSho.CheckOnClick = True
        Me.RowSho.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RowSho.Image = Global.TaltaZa.My.Resources.Resources.POINT_DK
        Me.RowSho.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RowSho.Name = "RowSho"
        Me.RowSho.Size = New System.Drawing.Size(22, 20)
        Me.RowSho.Tag = "POINT"
        Me.RowSho.ToolTipText = "Show Selected Row in Google Earth"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(22, 6)
        '
        'TbrCpy
        '
        Me.TbrCpy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrCpy.Image = Global.TaltaZa.My.Resources.Resources.COPY_DK
        Me.TbrCpy.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrCpy.Name = "TbrCpy"
        Me.TbrCpy.Size = New System.Drawing.Size(22, 20)
        Me.TbrCpy.Tag = "COPY"
        Me.TbrCpy.Text = "Copy"
        '
        'TbrSav
        '
        Me.TbrSav.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrSav.Image = Global.TaltaZa.My.Resources.Resources.SAVE_DK
        Me.TbrSav.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrSav.Name = "TbrSav"
        Me.TbrSav.Size = New System.Drawing.Size(22, 20)
        Me.TbrSav.Tag = "SAVE"
        Me.TbrSav.Text = "Save"
        '
        'TbrPrt
        '
        Me.TbrPrt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrPrt.Image = Global.TaltaZa.My.Resources.Resources.PRINT_DK
        Me.TbrPrt.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrPrt.Name = "TbrPrt"
        Me.TbrPrt.Size = New System.Drawing.Size(22, 20)
        Me.TbrPrt.Tag = "PRINT"
        Me.TbrPrt.Text = "Display in Browser"
        '
        'VerOne
        '
        Me.VerOne.Name = "VerOne"
        Me.VerOne.Size = New System.Drawing.Size(22, 6)
        '
        'TbrTbl
        '
        Me.TbrTbl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrTbl.Image = Global.TaltaZa.My.Resources.Resources.CAD_DK
        Me.TbrTbl.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrTbl.Name = "TbrTbl"
        Me.TbrTbl.Size = New System.Drawing.Size(22, 20)
        Me.TbrTbl.Tag = "CAD"
        Me.TbrTbl.Text = "Send to CAD"
        '
        'TbrExl
        '
        Me.TbrExl.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrExl.Image = Global.TaltaZa.My.Resources.Resources.EXCEL_DK
        Me.TbrExl.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrExl.Name = "TbrExl"
        Me.TbrExl.Size = New System.Drawing.Size(22, 20)
        Me.TbrExl.Tag = "EXCEL"
        Me.TbrExl.Text = "Send to Excel"
        '
        'TbrWrd
        '
        Me.TbrWrd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrWrd.Image = Global.TaltaZa.My.Resources.Resources.WORD_DK
        Me.TbrWrd.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrWrd.Name = "TbrWrd"
        Me.TbrWrd.Size = New System.Drawing.Size(22, 20)
        Me.TbrWrd.Tag = "WORD"
        Me.TbrWrd.Text = "Send to Word"
        '
        'VerTwo
        '
        Me.VerTwo.Name = "VerTwo"
        Me.VerTwo.Size = New System.Drawing.Size(22, 6)
        '
        'PrjFindSystem
        '
        Me.ClientSize = New System.Drawing.Size(799, 271)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(450, 310)
        Me.Name = "PrjFindSystem"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Coordinate System Find"
        Me.TopBar.ResumeLayout(False)
        Me.TopBar.PerformLayout()
        Me.StaStr.ResumeLayout(False)
        Me.StaStr.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.VerBar.ResumeLayout(False)
        Me.VerBar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TopBar As System.Windows.Forms.ToolStrip
    Friend WithEvents PrcDat As System.Windows.Forms.ToolStripButton
    Friend WithEvents SepThr As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ResGrd As System.Windows.Forms.DataGridView
    Friend WithEvents PikPnt As System.Windows.Forms.ToolStripButton
    Friend WithEvents SepTwo As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents VerLbl As System.Windows.Forms.ToolStripLabel
    Friend WithEvents VerTxt As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FltLbl As System.Windows.Forms.ToolStripLabel
    Friend WithEvents HorTxt As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents StaStr As System.Windows.Forms.StatusStrip
    Friend WithEvents StaLab As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Accept As System.Windows.Forms.ToolStripButton
    Friend WithEvents SepOne As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HorLbl As System.Windows.Forms.ToolStripLabel
    Friend WithEvents FltTxt As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents TbrKml As System.Windows.Forms.ToolStripButton
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents VerBar As System.Windows.Forms.ToolStrip
    Friend WithEvents ShoHlp As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrCpy As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrSav As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrPrt As System.Windows.Forms.ToolStripButton
    Friend WithEvents VerOne As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TbrTbl As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrExl As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrWrd As System.Windows.Forms.ToolStripButton
    Friend WithEvents VerTwo As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents LatLbl As ToolStripLabel
    Friend WithEvents FndLat As ToolStripTextBox
    Friend WithEvents LonLbl As ToolStripLabel
    Friend WithEvents FndLon As ToolStripTextBox
    Friend WithEvents DisLbl As ToolStripLabel
    Friend WithEvents FndDis As ToolStripTextBox
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents TogLlc As ToolStripButton
    Friend WithEvents TogFlt As ToolStripButton
    Friend WithEvents RowSho As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents NamCol As DataGridViewTextBoxColumn
    Friend WithEvents EpsCol As DataGridViewTextBoxColumn
    Friend WithEvents PntDia As DataGridViewTextBoxColumn
    Friend WithEvents MinEas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MinNor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MaxEas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MaxNor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DesCol As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
