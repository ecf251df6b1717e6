<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppAbout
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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(AppAbout))
        Label3 = New Label()
        FrmLyo = New TableLayoutPanel()
        PicBox = New PictureBox()
        Label1 = New Label()
        AppSta = New Label()
        ComNam = New Label()
        CpyNot = New Label()
        FilDat = New Label()
        PrdVer = New Label()
        AsmNam = New Label()
        PrdNam = New Label()
        Label4 = New Label()
        Label5 = New Label()
        Label6 = New Label()
        Label7 = New Label()
        Label8 = New Label()
        LabSer = New Label()
        CadSer = New Label()
        TooTip = New ToolTip(components)
        FrmLyo.SuspendLayout()
        SuspendLayout()
        ' 
        ' Label3
        ' 
        Label3.Anchor = AnchorStyles.Right
        Label3.AutoSize = True
        Label3.Location = New Point(151, 68)
        Label3.Margin = New Padding(2)
        Label3.Name = "Label3"
        Label3.Size = New Size(47, 13)
        Label3.Text = "Product:"
        Label3.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' FrmLyo
        ' 
        FrmLyo.AutoSize = True
        FrmLyo.ColumnCount = 3
        FrmLyo.ColumnStyles.Add(New ColumnStyle)
        FrmLyo.ColumnStyles.Add(New ColumnStyle)
        FrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        FrmLyo.Controls.Add(Label3, 1, 0)
        FrmLyo.Controls.Add(PicBox, 0, 0)
        FrmLyo.Controls.Add(Label1, 1, 7)
        FrmLyo.Controls.Add(AppSta, 2, 7)
        FrmLyo.Controls.Add(ComNam, 2, 5)
        FrmLyo.Controls.Add(CpyNot, 2, 4)
        FrmLyo.Controls.Add(FilDat, 2, 3)
        FrmLyo.Controls.Add(PrdVer, 2, 2)
        FrmLyo.Controls.Add(AsmNam, 2, 1)
        FrmLyo.Controls.Add(PrdNam, 2, 0)
        FrmLyo.Controls.Add(Label4, 1, 1)
        FrmLyo.Controls.Add(Label5, 1, 2)
        FrmLyo.Controls.Add(Label6, 1, 3)
        FrmLyo.Controls.Add(Label7, 1, 4)
        FrmLyo.Controls.Add(Label8, 1, 5)
        FrmLyo.Controls.Add(LabSer, 1, 6)
        FrmLyo.Controls.Add(CadSer, 2, 6)
        FrmLyo.Dock = DockStyle.Fill
        FrmLyo.Location = New Point(9, 9)
        FrmLyo.Name = "FrmLyo"
        FrmLyo.RowCount = 9
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.RowStyles.Add(New RowStyle)
        FrmLyo.Size = New Size(184, 56)
        ' 
        ' PicBox
        ' 
        PicBox.BackColor = Color.White
        PicBox.BorderStyle = BorderStyle.Fixed3D
        PicBox.Dock = DockStyle.Top
        PicBox.Image = CType(resources.GetObject("PicBox.Image"), Image)
        PicBox.Location = New Point(3, 3)
        PicBox.Name = "PicBox"
        FrmLyo.SetRowSpan(PicBox, 8)
        PicBox.Size = New Size(128, 128)
        PicBox.SizeMode = PictureBoxSizeMode.Zoom
        ' 
        ' Label1
        ' 
        Label1.Anchor = AnchorStyles.Right
        Label1.AutoSize = True
        Label1.Location = New Point(136, 747)
        Label1.Margin = New Padding(2)
        Label1.Name = "Label1"
        Label1.Size = New Size(62, 13)
        Label1.Text = "App Status:"
        Label1.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' AppSta
        ' 
        AppSta.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        AppSta.AutoSize = True
        AppSta.BorderStyle = BorderStyle.Fixed3D
        AppSta.Location = New Point(202, 746)
        AppSta.Margin = New Padding(2)
        AppSta.Name = "AppSta"
        AppSta.Size = New Size(1, 15)
        AppSta.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' ComNam
        ' 
        ComNam.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ComNam.AutoSize = True
        ComNam.BorderStyle = BorderStyle.Fixed3D
        ComNam.Location = New Point(202, 643)
        ComNam.Margin = New Padding(2)
        ComNam.Name = "ComNam"
        ComNam.Size = New Size(1, 15)
        ComNam.Text = "Company Name"
        ComNam.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' CpyNot
        ' 
        CpyNot.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        CpyNot.AutoSize = True
        CpyNot.BorderStyle = BorderStyle.Fixed3D
        CpyNot.Location = New Point(202, 513)
        CpyNot.Margin = New Padding(2)
        CpyNot.Name = "CpyNot"
        CpyNot.Size = New Size(1, 15)
        CpyNot.Text = "Copyright"
        CpyNot.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' FilDat
        ' 
        FilDat.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        FilDat.AutoSize = True
        FilDat.BorderStyle = BorderStyle.Fixed3D
        FilDat.Location = New Point(202, 416)
        FilDat.Margin = New Padding(2)
        FilDat.Name = "FilDat"
        FilDat.Size = New Size(1, 15)
        FilDat.Text = "FileDate"
        FilDat.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' PrdVer
        ' 
        PrdVer.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        PrdVer.AutoSize = True
        PrdVer.BorderStyle = BorderStyle.Fixed3D
        PrdVer.Location = New Point(202, 332)
        PrdVer.Margin = New Padding(2)
        PrdVer.Name = "PrdVer"
        PrdVer.Size = New Size(1, 15)
        PrdVer.Text = "Version"
        PrdVer.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' AsmNam
        ' 
        AsmNam.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        AsmNam.AutoSize = True
        AsmNam.BorderStyle = BorderStyle.Fixed3D
        AsmNam.Location = New Point(202, 216)
        AsmNam.Margin = New Padding(2)
        AsmNam.Name = "AsmNam"
        AsmNam.Size = New Size(1, 15)
        AsmNam.Text = "Assembly Name"
        AsmNam.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' PrdNam
        ' 
        PrdNam.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        PrdNam.AutoSize = True
        PrdNam.BorderStyle = BorderStyle.Fixed3D
        PrdNam.Location = New Point(202, 67)
        PrdNam.Margin = New Padding(2)
        PrdNam.Name = "PrdNam"
        PrdNam.Size = New Size(1, 15)
        PrdNam.Text = "Product Name"
        PrdNam.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' Label4
        ' 
        Label4.Anchor = AnchorStyles.Right
        Label4.AutoSize = True
        Label4.Location = New Point(144, 217)
        Label4.Margin = New Padding(2)
        Label4.Name = "Label4"
        Label4.Size = New Size(54, 13)
        Label4.Text = "Assembly:"
        Label4.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label5
        ' 
        Label5.Anchor = AnchorStyles.Right
        Label5.AutoSize = True
        Label5.Location = New Point(153, 333)
        Label5.Margin = New Padding(2)
        Label5.Name = "Label5"
        Label5.Size = New Size(45, 13)
        Label5.Text = "Version:"
        Label5.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label6
        ' 
        Label6.Anchor = AnchorStyles.Right
        Label6.AutoSize = True
        Label6.Location = New Point(137, 417)
        Label6.Margin = New Padding(2)
        Label6.Name = "Label6"
        Label6.Size = New Size(61, 13)
        Label6.Text = "Date/Time:"
        Label6.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label7
        ' 
        Label7.Anchor = AnchorStyles.Right
        Label7.AutoSize = True
        Label7.Location = New Point(144, 514)
        Label7.Margin = New Padding(2)
        Label7.Name = "Label7"
        Label7.Size = New Size(54, 13)
        Label7.Text = "Copyright:"
        Label7.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' Label8
        ' 
        Label8.Anchor = AnchorStyles.Right
        Label8.AutoSize = True
        Label8.Location = New Point(144, 644)
        Label8.Margin = New Padding(2)
        Label8.Name = "Label8"
        Label8.Size = New Size(54, 13)
        Label8.Text = "Company:"
        Label8.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' LabSer
        ' 
        LabSer.Anchor = AnchorStyles.Right
        LabSer.AutoSize = True
        LabSer.Location = New Point(137, 728)
        LabSer.Margin = New Padding(2)
        LabSer.Name = "LabSer"
        LabSer.Size = New Size(61, 13)
        LabSer.Text = "CAD Serial:"
        LabSer.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' CadSer
        ' 
        CadSer.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        CadSer.AutoSize = True
        CadSer.BorderStyle = BorderStyle.Fixed3D
        CadSer.Location = New Point(202, 727)
        CadSer.Margin = New Padding(2)
        CadSer.Name = "CadSer"
        CadSer.Size = New Size(1, 15)
        CadSer.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' AppAbout
        ' 
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        ClientSize = New Size(202, 74)
        Controls.Add(FrmLyo)
        MaximizeBox = False
        MinimizeBox = False
        Name = "AppAbout"
        Padding = New Padding(9)
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "..."
        FrmLyo.ResumeLayout(False)
        FrmLyo.PerformLayout()
        ResumeLayout(False)
        PerformLayout()

    End Sub

    Friend WithEvents Label3 As Label
    Friend WithEvents FrmLyo As TableLayoutPanel
    Friend WithEvents PicBox As PictureBox
    Friend WithEvents Label1 As Label
    Friend WithEvents AppSta As Label
    Friend WithEvents TooTip As ToolTip
    Friend WithEvents ComNam As Label
    Friend WithEvents CpyNot As Label
    Friend WithEvents FilDat As Label
    Friend WithEvents PrdVer As Label
    Friend WithEvents AsmNam As Label
    Friend WithEvents PrdNam As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents LabSer As Label
    Friend WithEvents CadSer As Label
End Class
