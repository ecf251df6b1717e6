<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImgWmsBuild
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
        Me.SrvLab = New System.Windows.Forms.Label()
        Me.SrvUrl = New System.Windows.Forms.TextBox()
        Me.LayLab = New System.Windows.Forms.Label()
        Me.LayNam = New System.Windows.Forms.TextBox()
        Me.WidLab = New System.Windows.Forms.Label()
        Me.ImgWid = New System.Windows.Forms.NumericUpDown()
        Me.WmsGet = New System.Windows.Forms.Button()
        Me.WmsCls = New System.Windows.Forms.Button()
        CType(Me.ImgWid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SrvLab
        '
        Me.SrvLab.AutoSize = True
        Me.SrvLab.Location = New System.Drawing.Point(12, 15)
        Me.SrvLab.Name = "SrvLab"
        Me.SrvLab.Size = New System.Drawing.Size(80, 13)
        Me.SrvLab.TabIndex = 0
        Me.SrvLab.Text = "Server:"
        '
        'SrvUrl
        '
        Me.SrvUrl.Location = New System.Drawing.Point(100, 12)
        Me.SrvUrl.Name = "SrvUrl"
        Me.SrvUrl.Size = New System.Drawing.Size(308, 20)
        Me.SrvUrl.TabIndex = 1
        '
        'LayLab
        '
        Me.LayLab.AutoSize = True
        Me.LayLab.Location = New System.Drawing.Point(12, 45)
        Me.LayLab.Name = "LayLab"
        Me.LayLab.Size = New System.Drawing.Size(80, 13)
        Me.LayLab.TabIndex = 2
        Me.LayLab.Text = "Layers:"
        '
        'LayNam
        '
        Me.LayNam.Location = New System.Drawing.Point(100, 42)
        Me.LayNam.Name = "LayNam"
        Me.LayNam.Size = New System.Drawing.Size(308, 20)
        Me.LayNam.TabIndex = 3
        '
        'WidLab
        '
        Me.WidLab.AutoSize = True
        Me.WidLab.Location = New System.Drawing.Point(12, 75)
        Me.WidLab.Name = "WidLab"
        Me.WidLab.Size = New System.Drawing.Size(80, 13)
        Me.WidLab.TabIndex = 4
        Me.WidLab.Text = "Image Width:"
        '
        'ImgWid
        '
        Me.ImgWid.Location = New System.Drawing.Point(100, 72)
        Me.ImgWid.Name = "ImgWid"
        Me.ImgWid.Size = New System.Drawing.Size(100, 20)
        Me.ImgWid.TabIndex = 5
        Me.ImgWid.DecimalPlaces = 0
        Me.ImgWid.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ImgWid.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
        '
        'WmsGet
        '
        Me.WmsGet.Location = New System.Drawing.Point(250, 105)
        Me.WmsGet.Name = "WmsGet"
        Me.WmsGet.Size = New System.Drawing.Size(80, 23)
        Me.WmsGet.TabIndex = 6
        Me.WmsGet.Text = "Get"
        Me.WmsGet.UseVisualStyleBackColor = True
        '
        'WmsCls
        '
        Me.WmsCls.Location = New System.Drawing.Point(338, 105)
        Me.WmsCls.Name = "WmsCls"
        Me.WmsCls.Size = New System.Drawing.Size(70, 23)
        Me.WmsCls.TabIndex = 7
        Me.WmsCls.Text = "Close"
        Me.WmsCls.UseVisualStyleBackColor = True
        '
        'ImgWmsBuild
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 140)
        Me.Controls.Add(Me.SrvLab)
        Me.Controls.Add(Me.SrvUrl)
        Me.Controls.Add(Me.LayLab)
        Me.Controls.Add(Me.LayNam)
        Me.Controls.Add(Me.WidLab)
        Me.Controls.Add(Me.ImgWid)
        Me.Controls.Add(Me.WmsGet)
        Me.Controls.Add(Me.WmsCls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImgWmsBuild"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "WMS Image"
        CType(Me.ImgWid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SrvLab As System.Windows.Forms.Label
    Friend WithEvents SrvUrl As System.Windows.Forms.TextBox
    Friend WithEvents LayLab As System.Windows.Forms.Label
    Friend WithEvents LayNam As System.Windows.Forms.TextBox
    Friend WithEvents WidLab As System.Windows.Forms.Label
    Friend WithEvents ImgWid As System.Windows.Forms.NumericUpDown
    Friend WithEvents WmsGet As System.Windows.Forms.Button
    Friend WithEvents WmsCls As System.Windows.Forms.Button
End Class
