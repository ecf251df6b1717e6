<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntInqCompare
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PntInqCompare))
        Me.MthDes = New System.Windows.Forms.TextBox()
        Me.FndRad = New System.Windows.Forms.TextBox()
        Me.ShoNom = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ResFrm = New System.Windows.Forms.GroupBox()
        Me.WrkGrd = New System.Windows.Forms.DataGridView()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._DeltaX = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._DeltaY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._DeltaZ = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._Direction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._Distance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TooBar = New System.Windows.Forms.ToolStrip()
        Me.GenRep = New System.Windows.Forms.ToolStripButton()
        Me.SepOne = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrLab = New System.Windows.Forms.ToolStripButton()
        Me.TbrGap = New System.Windows.Forms.ToolStripTextBox()
        Me.TbrOld = New System.Windows.Forms.ToolStripButton()
        Me.SepTwo = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrCpy = New System.Windows.Forms.ToolStripButton()
        Me.TbrSav = New System.Windows.Forms.ToolStripButton()
        Me.TbrPrt = New System.Windows.Forms.ToolStripButton()
        Me.SepThr = New System.Windows.Forms.ToolStripSeparator()
        Me.TbrTbl = New System.Windows.Forms.ToolStripButton()
        Me.TbrExl = New System.Windows.Forms.ToolStripButton()
        Me.TbrWrd = New System.Windows.Forms.ToolStripButton()
        Me.ShoHlp = New System.Windows.Forms.ToolStripButton()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.PrmFrm = New System.Windows.Forms.GroupBox()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.SecTmp = New System.Windows.Forms.Button()
        Me.PriLst = New System.Windows.Forms.ComboBox()
        Me.PriLab = New System.Windows.Forms.Label()
        Me.AliLbl = New System.Windows.Forms.Label()
        Me.AliLst = New System.Windows.Forms.ComboBox()
        Me.AliPik = New System.Windows.Forms.Button()
        Me.SecLbl = New System.Windows.Forms.Label()
        Me.SecLst = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PriDes = New System.Windows.Forms.TextBox()
        Me.PriTmp = New System.Windows.Forms.Button()
        Me.TooTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ResFrm.SuspendLayout()
        Me.TooBar.SuspendLayout()
        Me.FrmLyo.SuspendLayout()
        Me.PrmFrm.SuspendLayout()
        Me.PrmLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'MthDes
        '
        Me.MthDes.AcceptsReturn = True
        Me.MthDes.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MthDes.BackColor = System.Drawing.SystemColors.Window
        Me.PrmLyo.SetColumnSpan(Me.MthDes, 2)
        Me.MthDes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MthDes.Location = New System.Drawing.Point(445, 2)
        Me.MthDes.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MthDes.MaxLength = 0
        Me.MthDes.Name = "MthDes"
        Me.MthDes.Size = New System.Drawing.Size(292, 20)
        '
        'FndRad
        '
        Me.FndRad.AcceptsReturn = True
        Me.FndRad.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FndRad.BackColor = System.Drawing.SystemColors.Window
        Me.FndRad.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FndRad.Location = New System.Drawing.Point(445, 52)
        Me.FndRad.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FndRad.MaxLength = 0
        Me.FndRad.Name = "FndRad"
        Me.FndRad.Size = New System.Drawing.Size(54, 20)
        Me.FndRad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ShoNom
        '
        Me.ShoNom.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ShoNom.AutoSize = True
        Me.ShoNom.Checked = True
        Me.ShoNom.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShoNom.Location = New System.Drawing.Point(505, 54)
        Me.ShoNom.Name = "ShoNom"
        Me.ShoNom.Size = New System.Drawing.Size(164, 17)
        Me.ShoNom.Text = "Show points without matches"
        '
        'Label9
        '
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(371, 6)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(68, 13)
        Me.Label9.Text = "Match Desc:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(373, 56)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(66, 13)
        Me.Label10.Text = "Find Radius:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ResFrm
        '
        Me.FrmLyo.SetColumnSpan(Me.ResFrm, 2)
        Me.ResFrm.Controls.Add(Me.WrkGrd)
        Me.ResFrm.Controls.Add(Me.TooBar)
        Me.ResFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResFrm.Location = New System.Drawing.Point(3, 103)
        Me.ResFrm.Name = "ResFrm"
        Me.ResFrm.Padding = New System.Windows.Forms.Padding(6, 3, 6, 6)
        Me.ResFrm.Size = New System.Drawing.Size(746, 326)
        Me.ResFrm.Text = "Results"
        '
        'WrkGrd
        '
        Me.WrkGrd.AllowUserToAddRows = False
        Me.WrkGrd.AllowUserToDeleteRows = False
        Me.WrkGrd.AllowUserToResizeRows = False
        Me.WrkGrd.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.WrkGrd.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.WrkGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.WrkGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column3, Me.Column4, Me.Column5, Me.Column6, Me.Column2, Me._DeltaX, Me._DeltaY, Me._DeltaZ, Me._Direction, Me._Distance})
        Me.WrkGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WrkGrd.Location = New System.Drawing.Point(6, 42)
        Me.WrkGrd.MultiSelect = False
        Me.WrkGrd.Name = "WrkGrd"
        Me.WrkGrd.RowHeadersVisible = False
        Me.WrkGrd.RowTemplate.Height = 18
        Me.WrkGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.WrkGrd.Size = New System.Drawing.Size(734, 278)
        '
        'Column3
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle8
        Me.Column3.HeaderText = "Point"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 72
        '
        'Column4
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.Column4.DefaultCellStyle = DataGridViewCellStyle3
        Me.Column4.HeaderText = "Northing"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Width = 71
        '
        'Column5
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.Column5.DefaultCellStyle = DataGridViewCellStyle4
        Me.Column5.HeaderText = "Easting"
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        Me.Column5.Width = 72
        '
        'Column6
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.Column6.DefaultCellStyle = DataGridViewCellStyle5
        Me.Column6.HeaderText = "Elevation"
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.Width = 71
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.Column2.DefaultCellStyle = DataGridViewCellStyle6
        Me.Column2.HeaderText = "Description"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        '_DeltaX
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me._DeltaX.DefaultCellStyle = DataGridViewCellStyle7
        Me._DeltaX.HeaderText = "DeltaX"
        Me._DeltaX.Name = "_DeltaX"
        Me._DeltaX.ReadOnly = True
        Me._DeltaX.Width = 72
        '
        '_DeltaY
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me._DeltaY.DefaultCellStyle = DataGridViewCellStyle2
        Me._DeltaY.HeaderText = "DeltaY"
        Me._DeltaY.Name = "_DeltaY"
        Me._DeltaY.ReadOnly = True
        Me._DeltaY.Width = 71
        '
        '_DeltaZ
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me._DeltaZ.DefaultCellStyle = DataGridViewCellStyle9
        Me._DeltaZ.HeaderText = "DeltaZ"
        Me._DeltaZ.Name = "_DeltaZ"
        Me._DeltaZ.ReadOnly = True
        Me._DeltaZ.Width = 72
        '
        '_Direction
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me._Direction.DefaultCellStyle = DataGridViewCellStyle10
        Me._Direction.HeaderText = "Direction"
        Me._Direction.Name = "_Direction"
        Me._Direction.ReadOnly = True
        Me._Direction.Width = 71
        '
        '_Distance
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me._Distance.DefaultCellStyle = DataGridViewCellStyle11
        Me._Distance.HeaderText = "Distance"
        Me._Distance.Name = "_Distance"
        Me._Distance.ReadOnly = True
        Me._Distance.Width = 72
        '
        'TooBar
        '
        Me.TooBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TooBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GenRep, Me.SepOne, Me.TbrLab, Me.TbrGap, Me.TbrOld, Me.SepTwo, Me.TbrCpy, Me.TbrSav, Me.TbrPrt, Me.SepThr, Me.TbrTbl, Me.TbrExl, Me.TbrWrd, Me.ShoHlp})
        Me.TooBar.Location = New System.Drawing.Point(6, 16)
        Me.TooBar.Name = "TooBar"
        Me.TooBar.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.TooBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TooBar.Size = New System.Drawing.Size(734, 26)
        '
        'GenRep
        '
        Me.GenRep.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.GenRep.Image = Global.TaltaZa.My.Resources.Resources.COG_DK
        Me.GenRep.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.GenRep.Name = "GenRep"
        Me.GenRep.Size = New System.Drawing.Size(23, 20)
        Me.GenRep.Tag = "COG"
        Me.GenRep.Text = "Generate Report"
        '
        'SepOne
        '
        Me.SepOne.Name = "SepOne"
        Me.SepOne.Size = New System.Drawing.Size(6, 23)
        '
        'TbrLab
        '
        Me.TbrLab.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrLab.Image = Global.TaltaZa.My.Resources.Resources.TAG_DK
        Me.TbrLab.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrLab.Name = "TbrLab"
        Me.TbrLab.Size = New System.Drawing.Size(23, 20)
        Me.TbrLab.Tag = "TAG"
        Me.TbrLab.Text = "Label Results"
        '
        'TbrGap
        '
        Me.TbrGap.AutoSize = False
        Me.TbrGap.Name = "TbrGap"
        Me.TbrGap.Size = New System.Drawing.Size(39, 23)
        Me.TbrGap.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TbrGap.ToolTipText = "Distance to span with dimension"
        '
        'TbrOld
        '
        Me.TbrOld.CheckOnClick = True
        Me.TbrOld.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrOld.Image = Global.TaltaZa.My.Resources.Resources.DELETE_DK
        Me.TbrOld.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrOld.Name = "TbrOld"
        Me.TbrOld.Size = New System.Drawing.Size(23, 20)
        Me.TbrOld.Tag = "DELETE"
        Me.TbrOld.Text = "Delete Old Results"
        '
        'SepTwo
        '
        Me.SepTwo.Name = "SepTwo"
        Me.SepTwo.Size = New System.Drawing.Size(6, 23)
        '
        'TbrCpy
        '
        Me.TbrCpy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrCpy.Image = Global.TaltaZa.My.Resources.Resources.COPY_DK
        Me.TbrCpy.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrCpy.Name = "TbrCpy"
        Me.TbrCpy.Size = New System.Drawing.Size(23, 20)
        Me.TbrCpy.Tag = "COPY"
        Me.TbrCpy.Text = "Copy"
        '
        'TbrSav
        '
        Me.TbrSav.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrSav.Image = Global.TaltaZa.My.Resources.Resources.SAVE_DK
        Me.TbrSav.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrSav.Name = "TbrSav"
        Me.TbrSav.Size = New System.Drawing.Size(23, 20)
        Me.TbrSav.Tag = "SAVE"
        Me.TbrSav.Text = "Save"
        '
        'TbrPrt
        '
        Me.TbrPrt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbrPrt.Image = Global.TaltaZa.My.Resources.Resources.PRINT_DK
        Me.TbrPrt.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.TbrPrt.Name = "TbrPrt"
        Me.TbrPrt.Size = New System.Drawing.Size(23, 20)
        Me.TbrPrt.Tag = "PRINT"
        Me.TbrPrt.Text = "Display in Browser"
        '
        'SepThr
        '
        Me.SepThr.Name = "SepThr"
        Me.SepThr.Size = New System.Drawing.Size(6, 23)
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
        'ShoHlp
        '
        Me.ShoHlp.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ShoHlp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShoHlp.Image = Global.TaltaZa.My.Resources.Resources.HELP_DK
        Me.ShoHlp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(23, 20)
        Me.ShoHlp.Tag = "HELP"
        Me.ShoHlp.Text = "Show Help"
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.Controls.Add(Me.PrmFrm, 0, 0)
        Me.FrmLyo.Controls.Add(Me.ResFrm, 0, 1)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(6, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 2
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.FrmLyo.Size = New System.Drawing.Size(752, 432)
        '
        'PrmFrm
        '
        Me.PrmFrm.AutoSize = True
        Me.PrmFrm.Controls.Add(Me.PrmLyo)
        Me.PrmFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmFrm.Location = New System.Drawing.Point(3, 3)
        Me.PrmFrm.Name = "PrmFrm"
        Me.PrmFrm.Size = New System.Drawing.Size(746, 94)
        Me.PrmFrm.Text = "Parameters"
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 6
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.PrmLyo.Controls.Add(Me.SecTmp, 2, 1)
        Me.PrmLyo.Controls.Add(Me.PriLst, 1, 0)
        Me.PrmLyo.Controls.Add(Me.PriLab, 0, 0)
        Me.PrmLyo.Controls.Add(Me.AliLbl, 0, 2)
        Me.PrmLyo.Controls.Add(Me.AliLst, 1, 2)
        Me.PrmLyo.Controls.Add(Me.AliPik, 2, 2)
        Me.PrmLyo.Controls.Add(Me.Label9, 3, 0)
        Me.PrmLyo.Controls.Add(Me.SecLbl, 0, 1)
        Me.PrmLyo.Controls.Add(Me.SecLst, 1, 1)
        Me.PrmLyo.Controls.Add(Me.Label1, 3, 1)
        Me.PrmLyo.Controls.Add(Me.MthDes, 4, 0)
        Me.PrmLyo.Controls.Add(Me.PriDes, 4, 1)
        Me.PrmLyo.Controls.Add(Me.Label10, 3, 2)
        Me.PrmLyo.Controls.Add(Me.FndRad, 4, 2)
        Me.PrmLyo.Controls.Add(Me.ShoNom, 5, 2)
        Me.PrmLyo.Controls.Add(Me.PriTmp, 2, 0)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Location = New System.Drawing.Point(3, 16)
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 3
        Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.PrmLyo.Size = New System.Drawing.Size(740, 75)
        '
        'SecTmp
        '
        Me.SecTmp.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SecTmp.Location = New System.Drawing.Point(340, 27)
        Me.SecTmp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SecTmp.Name = "SecTmp"
        Me.SecTmp.Size = New System.Drawing.Size(21, 21)
        Me.SecTmp.Text = "<"
        Me.TooTip.SetToolTip(Me.SecTmp, "Select Random Group of Points")
        '
        'PriLst
        '
        Me.PriLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PriLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PriLst.FormattingEnabled = True
        Me.PriLst.Location = New System.Drawing.Point(102, 2)
        Me.PriLst.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriLst.Name = "PriLst"
        Me.PriLst.Size = New System.Drawing.Size(232, 21)
        Me.PriLst.Sorted = True
        '
        'PriLab
        '
        Me.PriLab.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.PriLab.AutoSize = True
        Me.PriLab.Location = New System.Drawing.Point(20, 6)
        Me.PriLab.Name = "PriLab"
        Me.PriLab.Size = New System.Drawing.Size(76, 13)
        Me.PriLab.Text = "Primary Group:"
        Me.PriLab.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AliLbl
        '
        Me.AliLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.AliLbl.AutoSize = True
        Me.AliLbl.Location = New System.Drawing.Point(40, 56)
        Me.AliLbl.Name = "AliLbl"
        Me.AliLbl.Size = New System.Drawing.Size(56, 13)
        Me.AliLbl.Text = "Alignment:"
        Me.AliLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AliLst
        '
        Me.AliLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AliLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AliLst.FormattingEnabled = True
        Me.AliLst.Location = New System.Drawing.Point(102, 52)
        Me.AliLst.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AliLst.Name = "AliLst"
        Me.AliLst.Size = New System.Drawing.Size(232, 21)
        Me.AliLst.Sorted = True
        '
        'AliPik
        '
        Me.AliPik.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AliPik.Location = New System.Drawing.Point(340, 52)
        Me.AliPik.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AliPik.Name = "AliPik"
        Me.AliPik.Size = New System.Drawing.Size(21, 21)
        Me.AliPik.Text = "<"
        Me.TooTip.SetToolTip(Me.AliPik, "Select Random Group of Points")
        '
        'SecLbl
        '
        Me.SecLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.SecLbl.AutoSize = True
        Me.SecLbl.Location = New System.Drawing.Point(3, 31)
        Me.SecLbl.Name = "SecLbl"
        Me.SecLbl.Size = New System.Drawing.Size(93, 13)
        Me.SecLbl.Text = "Secondary Group:"
        Me.SecLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SecLst
        '
        Me.SecLst.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SecLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SecLst.FormattingEnabled = True
        Me.SecLst.Location = New System.Drawing.Point(102, 27)
        Me.SecLst.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SecLst.Name = "SecLst"
        Me.SecLst.Size = New System.Drawing.Size(232, 21)
        Me.SecLst.Sorted = True
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(367, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.Text = "Primary Desc:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'PriDes
        '
        Me.PriDes.AcceptsReturn = True
        Me.PriDes.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PriDes.BackColor = System.Drawing.SystemColors.Window
        Me.PrmLyo.SetColumnSpan(Me.PriDes, 2)
        Me.PriDes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PriDes.Location = New System.Drawing.Point(445, 27)
        Me.PriDes.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriDes.MaxLength = 0
        Me.PriDes.Name = "PriDes"
        Me.PriDes.Size = New System.Drawing.Size(292, 20)
        '
        'PriTmp
        '
        Me.PriTmp.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PriTmp.Location = New System.Drawing.Point(340, 2)
        Me.PriTmp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriTmp.Name = "PriTmp"
        Me.PriTmp.Size = New System.Drawing.Size(21, 21)
        Me.PriTmp.Text = "<"
        Me.TooTip.SetToolTip(Me.PriTmp, "Select Random Group of Points")
        '
        'PntInqCompare
        '
        Me.ClientSize = New System.Drawing.Size(764, 441)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 350)
        Me.Name = "PntInqCompare"
        Me.Padding = New System.Windows.Forms.Padding(6, 3, 6, 6)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Point Compare"
        Me.ResFrm.ResumeLayout(False)
        Me.ResFrm.PerformLayout()
        Me.TooBar.ResumeLayout(False)
        Me.TooBar.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.PrmFrm.ResumeLayout(False)
        Me.PrmFrm.PerformLayout()
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents MthDes As System.Windows.Forms.TextBox
    Public WithEvents FndRad As System.Windows.Forms.TextBox
    Public WithEvents ShoNom As System.Windows.Forms.CheckBox
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents ResFrm As System.Windows.Forms.GroupBox
    Friend WithEvents TooBar As System.Windows.Forms.ToolStrip
    Friend WithEvents TbrCpy As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrSav As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrPrt As System.Windows.Forms.ToolStripButton
    Friend WithEvents SepOne As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TbrTbl As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrWrd As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrExl As System.Windows.Forms.ToolStripButton
    Friend WithEvents WrkGrd As System.Windows.Forms.DataGridView
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ShoHlp As System.Windows.Forms.ToolStripButton
    Public WithEvents PrmFrm As System.Windows.Forms.GroupBox
    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Public WithEvents PriLab As System.Windows.Forms.Label
    Public WithEvents PriTmp As System.Windows.Forms.Button
    Friend WithEvents TooTip As System.Windows.Forms.ToolTip
    Friend WithEvents GenRep As System.Windows.Forms.ToolStripButton
    Friend WithEvents SepThr As System.Windows.Forms.ToolStripSeparator
    Public WithEvents AliPik As System.Windows.Forms.Button
    Public WithEvents AliLbl As System.Windows.Forms.Label
    Friend WithEvents TbrLab As System.Windows.Forms.ToolStripButton
    Friend WithEvents TbrOld As System.Windows.Forms.ToolStripButton
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents PriDes As System.Windows.Forms.TextBox
    Public WithEvents SecTmp As System.Windows.Forms.Button
    Public WithEvents SecLbl As System.Windows.Forms.Label
    Friend WithEvents PriLst As System.Windows.Forms.ComboBox
    Friend WithEvents AliLst As System.Windows.Forms.ComboBox
    Friend WithEvents SecLst As System.Windows.Forms.ComboBox
    Friend WithEvents SepTwo As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _DeltaX As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _DeltaY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _DeltaZ As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _Direction As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _Distance As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TbrGap As System.Windows.Forms.ToolStripTextBox
End Class
