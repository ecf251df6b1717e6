<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrjCursorTrack
    Inherits System.Windows.Forms.UserControl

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DwgLab = New System.Windows.Forms.Label()
        Me.DwgCrd = New System.Windows.Forms.Label()
        Me.GeoLab = New System.Windows.Forms.Label()
        Me.GeoCrd = New System.Windows.Forms.Label()
        Me.AltLab = New System.Windows.Forms.Label()
        Me.AltCrd = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'DwgLab
        '
        Me.DwgLab.AutoSize = True
        Me.DwgLab.Location = New System.Drawing.Point(6, 8)
        Me.DwgLab.Name = "DwgLab"
        Me.DwgLab.Text = "Drawing:"
        '
        'DwgCrd
        '
        Me.DwgCrd.Location = New System.Drawing.Point(70, 8)
        Me.DwgCrd.Name = "DwgCrd"
        Me.DwgCrd.Size = New System.Drawing.Size(174, 20)
        Me.DwgCrd.Text = ""
        '
        'GeoLab
        '
        Me.GeoLab.AutoSize = True
        Me.GeoLab.Location = New System.Drawing.Point(6, 36)
        Me.GeoLab.Name = "GeoLab"
        Me.GeoLab.Text = "Lat/Lon:"
        '
        'GeoCrd
        '
        Me.GeoCrd.Location = New System.Drawing.Point(70, 36)
        Me.GeoCrd.Name = "GeoCrd"
        Me.GeoCrd.Size = New System.Drawing.Size(174, 20)
        Me.GeoCrd.Text = ""
        '
        'AltLab
        '
        Me.AltLab.AutoSize = True
        Me.AltLab.Location = New System.Drawing.Point(6, 64)
        Me.AltLab.Name = "AltLab"
        Me.AltLab.Text = "Alternate:"
        '
        'AltCrd
        '
        Me.AltCrd.Location = New System.Drawing.Point(70, 64)
        Me.AltCrd.Name = "AltCrd"
        Me.AltCrd.Size = New System.Drawing.Size(174, 20)
        Me.AltCrd.Text = ""
        '
        'PrjCursorTrack
        '
        Me.ClientSize = New System.Drawing.Size(250, 100)
        Me.Controls.Add(Me.DwgLab)
        Me.Controls.Add(Me.DwgCrd)
        Me.Controls.Add(Me.GeoLab)
        Me.Controls.Add(Me.GeoCrd)
        Me.Controls.Add(Me.AltLab)
        Me.Controls.Add(Me.AltCrd)
        Me.Name = "PrjCursorTrack"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DwgLab As System.Windows.Forms.Label
    Friend WithEvents DwgCrd As System.Windows.Forms.Label
    Friend WithEvents GeoLab As System.Windows.Forms.Label
    Friend WithEvents GeoCrd As System.Windows.Forms.Label
    Friend WithEvents AltLab As System.Windows.Forms.Label
    Friend WithEvents AltCrd As System.Windows.Forms.Label
End Class
