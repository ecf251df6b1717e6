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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AppAbout))
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.PicBox = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AppSta = New System.Windows.Forms.Label()
        Me.ComNam = New System.Windows.Forms.Label()
        Me.CpyNot = New System.Windows.Forms.Label()
        Me.FilDat = New System.Windows.Forms.Label()
        Me.PrdVer = New System.Windows.Forms.Label()
        Me.AsmNam = New System.Windows.Forms.Label()
        Me.PrdNam = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LabSer = New System.Windows.Forms.Label()
        Me.CadSer = New System.Windows.Forms.Label()
        Me.TooTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.FrmLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(151, 68)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 13)
        Me.Label3.Text = "Product:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FrmLyo
        '
        Me.FrmLyo.AutoSize = True
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.Label3, 1, 0)
        Me.FrmLyo.Controls.Add(Me.PicBox, 0, 0)
        Me.FrmLyo.Controls.Add(Me.Label1, 1, 7)
        Me.FrmLyo.Controls.Add(Me.AppSta, 2, 7)
        Me.FrmLyo.Controls.Add(Me.ComNam, 2, 5)
        Me.FrmLyo.Controls.Add(Me.CpyNot, 2, 4)
        Me.FrmLyo.Controls.Add(Me.FilDat, 2, 3)
        Me.FrmLyo.Controls.Add(Me.PrdVer, 2, 2)
        Me.FrmLyo.Controls.Add(Me.AsmNam, 2, 1)
        Me.FrmLyo.Controls.Add(Me.PrdNam, 2, 0)
        Me.FrmLyo.Controls.Add(Me.Label4, 1, 1)
        Me.FrmLyo.Controls.Add(Me.Label5, 1, 2)
        Me.FrmLyo.Controls.Add(Me.Label6, 1, 3)
        Me.FrmLyo.Controls.Add(Me.Label7, 1, 4)
        Me.FrmLyo.Controls.Add(Me.Label8, 1, 5)
        Me.FrmLyo.Controls.Add(Me.LabSer, 1, 6)
        Me.FrmLyo.Controls.Add(Me.CadSer, 2, 6)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(9, 9)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 9
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.Size = New System.Drawing.Size(184, 56)
        '
        'PicBox
        '
        Me.PicBox.BackColor = System.Drawing.Color.White
        Me.PicBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PicBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.PicBox.Image = CType(resources.GetObject("PicBox.Image"), System.Drawing.Image)
        Me.PicBox.Location = New System.Drawing.Point(3, 3)
        Me.PicBox.Name = "PicBox"
        Me.FrmLyo.SetRowSpan(Me.PicBox, 8)
        Me.PicBox.Size = New System.Drawing.Size(128, 128)
        Me.PicBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(136, 747)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.Text = "App Status:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AppSta
        '
        Me.AppSta.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AppSta.AutoSize = True
        Me.AppSta.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.AppSta.Location = New System.Drawing.Point(202, 746)
        Me.AppSta.Margin = New System.Windows.Forms.Padding(2)
        Me.AppSta.Name = "AppSta"
        Me.AppSta.Size = New System.Drawing.Size(1, 15)
        Me.AppSta.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComNam
        '
        Me.ComNam.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComNam.AutoSize = True
        Me.ComNam.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ComNam.Location = New System.Drawing.Point(202, 643)
        Me.ComNam.Margin = New System.Windows.Forms.Padding(2)
        Me.ComNam.Name = "ComNam"
        Me.ComNam.Size = New System.Drawing.Size(1, 15)
        Me.ComNam.Text = "Company Name"
        Me.ComNam.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CpyNot
        '
        Me.CpyNot.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CpyNot.AutoSize = True
        Me.CpyNot.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CpyNot.Location = New System.Drawing.Point(202, 513)
        Me.CpyNot.Margin = New System.Windows.Forms.Padding(2)
        Me.CpyNot.Name = "CpyNot"
        Me.CpyNot.Size = New System.Drawing.Size(1, 15)
        Me.CpyNot.Text = "Copyright"
        Me.CpyNot.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FilDat
        '
        Me.FilDat.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilDat.AutoSize = True
        Me.FilDat.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.FilDat.Location = New System.Drawing.Point(202, 416)
        Me.FilDat.Margin = New System.Windows.Forms.Padding(2)
        Me.FilDat.Name = "FilDat"
        Me.FilDat.Size = New System.Drawing.Size(1, 15)
        Me.FilDat.Text = "FileDate"
        Me.FilDat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PrdVer
        '
        Me.PrdVer.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrdVer.AutoSize = True
        Me.PrdVer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PrdVer.Location = New System.Drawing.Point(202, 332)
        Me.PrdVer.Margin = New System.Windows.Forms.Padding(2)
        Me.PrdVer.Name = "PrdVer"
        Me.PrdVer.Size = New System.Drawing.Size(1, 15)
        Me.PrdVer.Text = "Version"
        Me.PrdVer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AsmNam
        '
        Me.AsmNam.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AsmNam.AutoSize = True
        Me.AsmNam.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.AsmNam.Location = New System.Drawing.Point(202, 216)
        Me.AsmNam.Margin = New System.Windows.Forms.Padding(2)
        Me.AsmNam.Name = "AsmNam"
        Me.AsmNam.Size = New System.Drawing.Size(1, 15)
        Me.AsmNam.Text = "Assembly Name"
        Me.AsmNam.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PrdNam
        '
        Me.PrdNam.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrdNam.AutoSize = True
        Me.PrdNam.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PrdNam.Location = New System.Drawing.Point(202, 67)
        Me.PrdNam.Margin = New System.Windows.Forms.Padding(2)
        Me.PrdNam.Name = "PrdNam"
        Me.PrdNam.Size = New System.Drawing.Size(1, 15)
        Me.PrdNam.Text = "Product Name"
        Me.PrdNam.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(144, 217)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.Text = "Assembly:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(153, 333)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.Text = "Version:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(137, 417)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(61, 13)
        Me.Label6.Text = "Date/Time:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(144, 514)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(54, 13)
        Me.Label7.Text = "Copyright:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(144, 644)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(54, 13)
        Me.Label8.Text = "Company:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabSer
        '
        Me.LabSer.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabSer.AutoSize = True
        Me.LabSer.Location = New System.Drawing.Point(137, 728)
        Me.LabSer.Margin = New System.Windows.Forms.Padding(2)
        Me.LabSer.Name = "LabSer"
        Me.LabSer.Size = New System.Drawing.Size(61, 13)
        Me.LabSer.Text = "CAD Serial:"
        Me.LabSer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CadSer
        '
        Me.CadSer.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CadSer.AutoSize = True
        Me.CadSer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CadSer.Location = New System.Drawing.Point(202, 727)
        Me.CadSer.Margin = New System.Windows.Forms.Padding(2)
        Me.CadSer.Name = "CadSer"
        Me.CadSer.Size = New System.Drawing.Size(1, 15)
        Me.CadSer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AppAbout
        '
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(202, 74)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AppAbout"
        Me.Padding = New System.Windows.Forms.Padding(9)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "..."
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PicBox As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AppSta As System.Windows.Forms.Label
    Friend WithEvents TooTip As System.Windows.Forms.ToolTip
    Friend WithEvents ComNam As System.Windows.Forms.Label
    Friend WithEvents CpyNot As System.Windows.Forms.Label
    Friend WithEvents FilDat As System.Windows.Forms.Label
    Friend WithEvents PrdVer As System.Windows.Forms.Label
    Friend WithEvents AsmNam As System.Windows.Forms.Label
    Friend WithEvents PrdNam As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LabSer As System.Windows.Forms.Label
    Friend WithEvents CadSer As System.Windows.Forms.Label
End Class
