<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FigLinkOffsets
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
        Me.SelObj = New System.Windows.Forms.Button()
        Me.ResStr = New System.Windows.Forms.Label()
        Me.OfsGrd = New System.Windows.Forms.DataGridView()
        Me.OfsCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DifCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AddRow = New System.Windows.Forms.Button()
        Me.UseSlp = New System.Windows.Forms.CheckBox()
        Me.FloLbl = New System.Windows.Forms.Label()
        Me.FloDir = New System.Windows.Forms.ComboBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        CType(Me.OfsGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SelObj
        '
        Me.SelObj.Location = New System.Drawing.Point(12, 12)
        Me.SelObj.Name = "SelObj"
        Me.SelObj.Size = New System.Drawing.Size(120, 25)
        Me.SelObj.TabIndex = 0
        Me.SelObj.Text = "Select Figure <"
        Me.SelObj.UseVisualStyleBackColor = True
        '
        'ResStr
        '
        Me.ResStr.Location = New System.Drawing.Point(140, 17)
        Me.ResStr.Name = "ResStr"
        Me.ResStr.Size = New System.Drawing.Size(200, 20)
        Me.ResStr.TabIndex = 1
        Me.ResStr.Text = "No Base Figure"
        '
        'OfsGrd
        '
        Me.OfsGrd.AllowUserToAddRows = False
        Me.OfsGrd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.OfsGrd.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.OfsCol, Me.DifCol})
        Me.OfsGrd.Location = New System.Drawing.Point(12, 45)
        Me.OfsGrd.Name = "OfsGrd"
        Me.OfsGrd.RowHeadersVisible = False
        Me.OfsGrd.Size = New System.Drawing.Size(328, 150)
        Me.OfsGrd.TabIndex = 2
        '
        'OfsCol
        '
        Me.OfsCol.HeaderText = "Offset"
        Me.OfsCol.Name = "OfsCol"
        Me.OfsCol.Width = 150
        '
        'DifCol
        '
        Me.DifCol.HeaderText = "Difference"
        Me.DifCol.Name = "DifCol"
        Me.DifCol.Width = 150
        '
        'AddRow
        '
        Me.AddRow.Location = New System.Drawing.Point(240, 200)
        Me.AddRow.Name = "AddRow"
        Me.AddRow.Size = New System.Drawing.Size(100, 25)
        Me.AddRow.TabIndex = 8
        Me.AddRow.Text = "Add Offset"
        Me.AddRow.UseVisualStyleBackColor = True
        '
        'UseSlp
        '
        Me.UseSlp.Location = New System.Drawing.Point(12, 203)
        Me.UseSlp.Name = "UseSlp"
        Me.UseSlp.Size = New System.Drawing.Size(200, 20)
        Me.UseSlp.TabIndex = 3
        Me.UseSlp.Text = "Differences as Slopes (%)"
        Me.UseSlp.UseVisualStyleBackColor = True
        '
        'FloLbl
        '
        Me.FloLbl.Location = New System.Drawing.Point(12, 233)
        Me.FloLbl.Name = "FloLbl"
        Me.FloLbl.Size = New System.Drawing.Size(100, 20)
        Me.FloLbl.TabIndex = 4
        Me.FloLbl.Text = "Flow Direction:"
        '
        'FloDir
        '
        Me.FloDir.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FloDir.Items.AddRange(New Object() {"Normal", "Reversed"})
        Me.FloDir.Location = New System.Drawing.Point(120, 230)
        Me.FloDir.Name = "FloDir"
        Me.FloDir.Size = New System.Drawing.Size(120, 21)
        Me.FloDir.TabIndex = 5
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(184, 265)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 25)
        Me.Accept.TabIndex = 6
        Me.Accept.Text = "OK"
        Me.Accept.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(265, 265)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 25)
        Me.Cancel.TabIndex = 7
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'FigLinkOffsets
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(352, 302)
        Me.Controls.Add(Me.SelObj)
        Me.Controls.Add(Me.ResStr)
        Me.Controls.Add(Me.OfsGrd)
        Me.Controls.Add(Me.AddRow)
        Me.Controls.Add(Me.UseSlp)
        Me.Controls.Add(Me.FloLbl)
        Me.Controls.Add(Me.FloDir)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FigLinkOffsets"
        Me.ShowInTaskbar = False
        Me.Text = "Link Offset Figures"
        CType(Me.OfsGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SelObj As System.Windows.Forms.Button
    Friend WithEvents ResStr As System.Windows.Forms.Label
    Friend WithEvents OfsGrd As System.Windows.Forms.DataGridView
    Friend WithEvents OfsCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DifCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AddRow As System.Windows.Forms.Button
    Friend WithEvents UseSlp As System.Windows.Forms.CheckBox
    Friend WithEvents FloLbl As System.Windows.Forms.Label
    Friend WithEvents FloDir As System.Windows.Forms.ComboBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
