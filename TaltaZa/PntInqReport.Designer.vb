<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PntInqReport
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
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.SrcLbl = New System.Windows.Forms.Label()
        Me.PntSrc = New System.Windows.Forms.ComboBox()
        Me.WrkGrd = New System.Windows.Forms.DataGridView()
        Me.ColPnt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColNor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColEas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColElv = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.TbrSav = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        CType(Me.WrkGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.Controls.Add(Me.SrcLbl, 0, 0)
        Me.FrmLyo.Controls.Add(Me.PntSrc, 1, 0)
        Me.FrmLyo.SetColumnSpan(Me.PntSrc, 2)
        Me.FrmLyo.Controls.Add(Me.WrkGrd, 0, 1)
        Me.FrmLyo.SetColumnSpan(Me.WrkGrd, 3)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 2)
        Me.FrmLyo.SetColumnSpan(Me.BtnLyo, 3)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 3
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        '
        'SrcLbl
        '
        Me.SrcLbl.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SrcLbl.AutoSize = True
        Me.SrcLbl.Name = "SrcLbl"
        Me.SrcLbl.Text = "Points:"
        '
        'PntSrc
        '
        Me.PntSrc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PntSrc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PntSrc.Name = "PntSrc"
        Me.PntSrc.TabIndex = 0
        '
        'WrkGrd
        '
        Me.WrkGrd.AllowUserToAddRows = False
        Me.WrkGrd.AllowUserToDeleteRows = False
        Me.WrkGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.WrkGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColPnt, Me.ColNor, Me.ColEas, Me.ColElv, Me.ColDes})
        Me.WrkGrd.ReadOnly = True
        Me.WrkGrd.RowHeadersVisible = False
        Me.WrkGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WrkGrd.Name = "WrkGrd"
        Me.WrkGrd.TabIndex = 1
        '
        'ColPnt
        '
        Me.ColPnt.HeaderText = "Point"
        Me.ColPnt.Name = "ColPnt"
        '
        'ColNor
        '
        Me.ColNor.HeaderText = "Northing"
        Me.ColNor.Name = "ColNor"
        '
        'ColEas
        '
        Me.ColEas.HeaderText = "Easting"
        Me.ColEas.Name = "ColEas"
        '
        'ColElv
        '
        Me.ColElv.HeaderText = "Elevation"
        Me.ColElv.Name = "ColElv"
        '
        'ColDes
        '
        Me.ColDes.HeaderText = "Description"
        Me.ColDes.Name = "ColDes"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel, Me.TbrSav, Me.Accept})
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Accept
        '
        Me.Accept.AutoSize = True
        Me.Accept.Name = "Accept"
        Me.Accept.TabIndex = 2
        Me.Accept.Text = "Generate"
        Me.Accept.UseVisualStyleBackColor = True
        '
        'TbrSav
        '
        Me.TbrSav.AutoSize = True
        Me.TbrSav.Name = "TbrSav"
        Me.TbrSav.TabIndex = 3
        Me.TbrSav.Text = "Save..."
        Me.TbrSav.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.AutoSize = True
        Me.Cancel.Name = "Cancel"
        Me.Cancel.TabIndex = 4
        Me.Cancel.Text = "Close"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'PntInqReport
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(520, 420)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PntInqReport"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Point Report"
        CType(Me.WrkGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SrcLbl As System.Windows.Forms.Label
    Friend WithEvents PntSrc As System.Windows.Forms.ComboBox
    Friend WithEvents WrkGrd As System.Windows.Forms.DataGridView
    Friend WithEvents ColPnt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColNor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColEas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColElv As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents TbrSav As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
