<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenDmsConv
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.ConLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.DmsLbl = New System.Windows.Forms.Label()
        Me.DecLbl = New System.Windows.Forms.Label()
        Me.BrgLbl = New System.Windows.Forms.Label()
        Me.SecLbl = New System.Windows.Forms.Label()
        Me.DmsTxt = New System.Windows.Forms.TextBox()
        Me.DecTxt = New System.Windows.Forms.TextBox()
        Me.BrgTxt = New System.Windows.Forms.TextBox()
        Me.SecDec = New System.Windows.Forms.NumericUpDown()
        Me.ConLyo.SuspendLayout
        CType(Me.SecDec, System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'ConLyo
        '
        Me.ConLyo.ColumnCount = 4
        Me.ConLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 36!))
        Me.ConLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28!))
        Me.ConLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 36!))
        Me.ConLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60!))
        Me.ConLyo.Controls.Add(Me.DmsLbl, 0, 0)
        Me.ConLyo.Controls.Add(Me.DecLbl, 1, 0)
        Me.ConLyo.Controls.Add(Me.BrgLbl, 2, 0)
        Me.ConLyo.Controls.Add(Me.SecLbl, 3, 0)
        Me.ConLyo.Controls.Add(Me.DmsTxt, 0, 1)
        Me.ConLyo.Controls.Add(Me.DecTxt, 1, 1)
        Me.ConLyo.Controls.Add(Me.BrgTxt, 2, 1)
        Me.ConLyo.Controls.Add(Me.SecDec, 3, 1)
        Me.ConLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConLyo.Location = New System.Drawing.Point(0, 0)
        Me.ConLyo.Name = "ConLyo"
        Me.ConLyo.RowCount = 2
        Me.ConLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.ConLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.ConLyo.Size = New System.Drawing.Size(525, 60)
        '
        'DmsLbl
        '
        Me.DmsLbl.AutoSize = true
        Me.DmsLbl.Location = New System.Drawing.Point(3, 0)
        Me.DmsLbl.Name = "DmsLbl"
        Me.DmsLbl.Size = New System.Drawing.Size(120, 13)
        Me.DmsLbl.Text = "Deg-Min-Sec"
        '
        'DecLbl
        '
        Me.DecLbl.AutoSize = true
        Me.DecLbl.Location = New System.Drawing.Point(172, 0)
        Me.DecLbl.Name = "DecLbl"
        Me.DecLbl.Size = New System.Drawing.Size(80, 13)
        Me.DecLbl.Text = "Decimal Degrees"
        '
        'BrgLbl
        '
        Me.BrgLbl.AutoSize = true
        Me.BrgLbl.Location = New System.Drawing.Point(305, 0)
        Me.BrgLbl.Name = "BrgLbl"
        Me.BrgLbl.Size = New System.Drawing.Size(120, 13)
        Me.BrgLbl.Text = "Bearing"
        '
        'SecLbl
        '
        Me.SecLbl.AutoSize = true
        Me.SecLbl.Location = New System.Drawing.Point(468, 0)
        Me.SecLbl.Name = "SecLbl"
        Me.SecLbl.Size = New System.Drawing.Size(54, 13)
        Me.SecLbl.Text = "Sec Dec"
        '
        'DmsTxt
        '
        Me.DmsTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DmsTxt.Location = New System.Drawing.Point(3, 16)
        Me.DmsTxt.Name = "DmsTxt"
        Me.DmsTxt.Size = New System.Drawing.Size(163, 20)
        Me.DmsTxt.TabIndex = 0
        '
        'DecTxt
        '
        Me.DecTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DecTxt.Location = New System.Drawing.Point(172, 16)
        Me.DecTxt.Name = "DecTxt"
        Me.DecTxt.Size = New System.Drawing.Size(127, 20)
        Me.DecTxt.TabIndex = 1
        '
        'BrgTxt
        '
        Me.BrgTxt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BrgTxt.Location = New System.Drawing.Point(305, 16)
        Me.BrgTxt.Name = "BrgTxt"
        Me.BrgTxt.Size = New System.Drawing.Size(157, 20)
        Me.BrgTxt.TabIndex = 2
        '
        'SecDec
        '
        Me.SecDec.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecDec.Location = New System.Drawing.Point(468, 16)
        Me.SecDec.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.SecDec.Name = "SecDec"
        Me.SecDec.Size = New System.Drawing.Size(54, 20)
        Me.SecDec.TabIndex = 3
        '
        'GenDmsConv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ConLyo)
        Me.Name = "GenDmsConv"
        Me.Size = New System.Drawing.Size(525, 60)
        Me.ConLyo.ResumeLayout(false)
        Me.ConLyo.PerformLayout
        CType(Me.SecDec, System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

    End Sub
    Friend WithEvents ConLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DmsLbl As System.Windows.Forms.Label
    Friend WithEvents DecLbl As System.Windows.Forms.Label
    Friend WithEvents BrgLbl As System.Windows.Forms.Label
    Friend WithEvents SecLbl As System.Windows.Forms.Label
    Friend WithEvents DmsTxt As System.Windows.Forms.TextBox
    Friend WithEvents DecTxt As System.Windows.Forms.TextBox
    Friend WithEvents BrgTxt As System.Windows.Forms.TextBox
    Friend WithEvents SecDec As System.Windows.Forms.NumericUpDown

End Class
