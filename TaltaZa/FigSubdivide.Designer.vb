<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FigSubdivide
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
        Me.DivNum = New System.Windows.Forms.RadioButton()
        Me.CntVal = New System.Windows.Forms.TextBox()
        Me.DivAre = New System.Windows.Forms.RadioButton()
        Me.AreVal = New System.Windows.Forms.TextBox()
        Me.AziLbl = New System.Windows.Forms.Label()
        Me.CutAzi = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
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
        Me.ResStr.Text = "No Figure"
        '
        'DivNum
        '
        Me.DivNum.Location = New System.Drawing.Point(12, 47)
        Me.DivNum.Name = "DivNum"
        Me.DivNum.Size = New System.Drawing.Size(120, 20)
        Me.DivNum.TabIndex = 2
        Me.DivNum.Text = "By Count:"
        Me.DivNum.UseVisualStyleBackColor = True
        '
        'CntVal
        '
        Me.CntVal.Location = New System.Drawing.Point(140, 45)
        Me.CntVal.Name = "CntVal"
        Me.CntVal.Size = New System.Drawing.Size(100, 20)
        Me.CntVal.TabIndex = 3
        Me.CntVal.Text = "4"
        '
        'DivAre
        '
        Me.DivAre.Location = New System.Drawing.Point(12, 75)
        Me.DivAre.Name = "DivAre"
        Me.DivAre.Size = New System.Drawing.Size(120, 20)
        Me.DivAre.TabIndex = 4
        Me.DivAre.Text = "By Area:"
        Me.DivAre.UseVisualStyleBackColor = True
        '
        'AreVal
        '
        Me.AreVal.Location = New System.Drawing.Point(140, 73)
        Me.AreVal.Name = "AreVal"
        Me.AreVal.Size = New System.Drawing.Size(100, 20)
        Me.AreVal.TabIndex = 5
        Me.AreVal.Text = "1000"
        '
        'AziLbl
        '
        Me.AziLbl.Location = New System.Drawing.Point(12, 103)
        Me.AziLbl.Name = "AziLbl"
        Me.AziLbl.Size = New System.Drawing.Size(120, 20)
        Me.AziLbl.TabIndex = 6
        Me.AziLbl.Text = "Cut Line Azimuth:"
        '
        'CutAzi
        '
        Me.CutAzi.Location = New System.Drawing.Point(140, 101)
        Me.CutAzi.Name = "CutAzi"
        Me.CutAzi.Size = New System.Drawing.Size(100, 20)
        Me.CutAzi.TabIndex = 7
        Me.CutAzi.Text = "0"
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(184, 135)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 25)
        Me.Accept.TabIndex = 8
        Me.Accept.Text = "OK"
        Me.Accept.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(265, 135)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 25)
        Me.Cancel.TabIndex = 9
        Me.Cancel.Text = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'FigSubdivide
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(352, 172)
        Me.Controls.Add(Me.SelObj)
        Me.Controls.Add(Me.ResStr)
        Me.Controls.Add(Me.DivNum)
        Me.Controls.Add(Me.CntVal)
        Me.Controls.Add(Me.DivAre)
        Me.Controls.Add(Me.AreVal)
        Me.Controls.Add(Me.AziLbl)
        Me.Controls.Add(Me.CutAzi)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FigSubdivide"
        Me.ShowInTaskbar = False
        Me.Text = "Subdivide Figure"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SelObj As System.Windows.Forms.Button
    Friend WithEvents ResStr As System.Windows.Forms.Label
    Friend WithEvents DivNum As System.Windows.Forms.RadioButton
    Friend WithEvents CntVal As System.Windows.Forms.TextBox
    Friend WithEvents DivAre As System.Windows.Forms.RadioButton
    Friend WithEvents AreVal As System.Windows.Forms.TextBox
    Friend WithEvents AziLbl As System.Windows.Forms.Label
    Friend WithEvents CutAzi As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
