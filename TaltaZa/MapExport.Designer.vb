<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MapExport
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
        Me.LayFrm = New System.Windows.Forms.GroupBox()
        Me.LayLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LayLst = New System.Windows.Forms.CheckedListBox()
        Me.SelObj = New System.Windows.Forms.Button()
        Me.ResStr = New System.Windows.Forms.Label()
        Me.OutFrm = New System.Windows.Forms.GroupBox()
        Me.OutLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.TypLbl = New System.Windows.Forms.Label()
        Me.FilTyp = New System.Windows.Forms.ComboBox()
        Me.FilLbl = New System.Windows.Forms.Label()
        Me.FilNam = New System.Windows.Forms.TextBox()
        Me.FilSel = New System.Windows.Forms.Button()
        Me.BtnLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.FrmLyo.SuspendLayout
        Me.LayFrm.SuspendLayout
        Me.LayLyo.SuspendLayout
        Me.OutFrm.SuspendLayout
        Me.OutLyo.SuspendLayout
        Me.BtnLyo.SuspendLayout
        Me.SuspendLayout
        '
        'FrmLyo
        '
        Me.FrmLyo.ColumnCount = 1
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.Controls.Add(Me.LayFrm, 0, 0)
        Me.FrmLyo.Controls.Add(Me.OutFrm, 0, 1)
        Me.FrmLyo.Controls.Add(Me.BtnLyo, 0, 2)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(3, 3)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 3
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.FrmLyo.Size = New System.Drawing.Size(338, 355)
        '
        'LayFrm
        '
        Me.LayFrm.Controls.Add(Me.LayLyo)
        Me.LayFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayFrm.Location = New System.Drawing.Point(3, 3)
        Me.LayFrm.Name = "LayFrm"
        Me.LayFrm.Size = New System.Drawing.Size(332, 221)
        Me.LayFrm.Text = "Layers"
        '
        'LayLyo
        '
        Me.LayLyo.ColumnCount = 2
        Me.LayLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.LayLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.LayLyo.Controls.Add(Me.LayLst, 0, 0)
        Me.LayLyo.Controls.Add(Me.SelObj, 0, 1)
        Me.LayLyo.Controls.Add(Me.ResStr, 1, 1)
        Me.LayLyo.SetColumnSpan(Me.LayLst, 2)
        Me.LayLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayLyo.Location = New System.Drawing.Point(3, 16)
        Me.LayLyo.Name = "LayLyo"
        Me.LayLyo.RowCount = 2
        Me.LayLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.LayLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayLyo.Size = New System.Drawing.Size(326, 202)
        '
        'LayLst
        '
        Me.LayLst.CheckOnClick = true
        Me.LayLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayLst.Location = New System.Drawing.Point(3, 3)
        Me.LayLst.Name = "LayLst"
        Me.LayLst.Size = New System.Drawing.Size(320, 163)
        Me.LayLst.Sorted = true
        '
        'SelObj
        '
        Me.SelObj.AutoSize = true
        Me.SelObj.Location = New System.Drawing.Point(3, 172)
        Me.SelObj.Name = "SelObj"
        Me.SelObj.Size = New System.Drawing.Size(60, 23)
        Me.SelObj.Text = "< Select"
        '
        'ResStr
        '
        Me.ResStr.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ResStr.AutoSize = true
        Me.ResStr.Location = New System.Drawing.Point(69, 177)
        Me.ResStr.Name = "ResStr"
        Me.ResStr.Size = New System.Drawing.Size(254, 13)
        Me.ResStr.Text = "(0) Objects"
        '
        'OutFrm
        '
        Me.OutFrm.AutoSize = true
        Me.OutFrm.Controls.Add(Me.OutLyo)
        Me.OutFrm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutFrm.Location = New System.Drawing.Point(3, 230)
        Me.OutFrm.Name = "OutFrm"
        Me.OutFrm.Size = New System.Drawing.Size(332, 80)
        Me.OutFrm.Text = "Output"
        '
        'OutLyo
        '
        Me.OutLyo.AutoSize = true
        Me.OutLyo.ColumnCount = 3
        Me.OutLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.OutLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.OutLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.OutLyo.Controls.Add(Me.TypLbl, 0, 0)
        Me.OutLyo.Controls.Add(Me.FilTyp, 1, 0)
        Me.OutLyo.Controls.Add(Me.FilLbl, 0, 1)
        Me.OutLyo.Controls.Add(Me.FilNam, 1, 1)
        Me.OutLyo.Controls.Add(Me.FilSel, 2, 1)
        Me.OutLyo.SetColumnSpan(Me.FilTyp, 2)
        Me.OutLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutLyo.Location = New System.Drawing.Point(3, 16)
        Me.OutLyo.Name = "OutLyo"
        Me.OutLyo.RowCount = 2
        Me.OutLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.OutLyo.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.OutLyo.Size = New System.Drawing.Size(326, 61)
        '
        'TypLbl
        '
        Me.TypLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.TypLbl.AutoSize = true
        Me.TypLbl.Location = New System.Drawing.Point(3, 7)
        Me.TypLbl.Name = "TypLbl"
        Me.TypLbl.Size = New System.Drawing.Size(42, 13)
        Me.TypLbl.Text = "Format:"
        '
        'FilTyp
        '
        Me.FilTyp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FilTyp.Location = New System.Drawing.Point(51, 3)
        Me.FilTyp.Name = "FilTyp"
        Me.FilTyp.Size = New System.Drawing.Size(272, 21)
        '
        'FilLbl
        '
        Me.FilLbl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.FilLbl.AutoSize = true
        Me.FilLbl.Location = New System.Drawing.Point(19, 37)
        Me.FilLbl.Name = "FilLbl"
        Me.FilLbl.Size = New System.Drawing.Size(26, 13)
        Me.FilLbl.Text = "File:"
        '
        'FilNam
        '
        Me.FilNam.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.FilNam.Location = New System.Drawing.Point(51, 33)
        Me.FilNam.Name = "FilNam"
        Me.FilNam.Size = New System.Drawing.Size(243, 20)
        '
        'FilSel
        '
        Me.FilSel.AutoSize = true
        Me.FilSel.Location = New System.Drawing.Point(300, 31)
        Me.FilSel.Name = "FilSel"
        Me.FilSel.Size = New System.Drawing.Size(23, 23)
        Me.FilSel.Text = "..."
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnLyo.AutoSize = true
        Me.BtnLyo.ColumnCount = 2
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.BtnLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.BtnLyo.Controls.Add(Me.Accept, 0, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
        Me.BtnLyo.Location = New System.Drawing.Point(109, 316)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        Me.BtnLyo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.BtnLyo.Size = New System.Drawing.Size(120, 36)
        '
        'Accept
        '
        Me.Accept.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Accept.Location = New System.Drawing.Point(3, 3)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(54, 30)
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(63, 3)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(54, 30)
        Me.Cancel.Text = "Cancel"
        '
        'MapExport
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(344, 361)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "MapExport"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Map File Export"
        Me.FrmLyo.ResumeLayout(false)
        Me.FrmLyo.PerformLayout
        Me.LayFrm.ResumeLayout(false)
        Me.LayLyo.ResumeLayout(false)
        Me.LayLyo.PerformLayout
        Me.OutFrm.ResumeLayout(false)
        Me.OutFrm.PerformLayout
        Me.OutLyo.ResumeLayout(false)
        Me.OutLyo.PerformLayout
        Me.BtnLyo.ResumeLayout(false)
        Me.ResumeLayout(false)

    End Sub
    Friend WithEvents FrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayFrm As System.Windows.Forms.GroupBox
    Friend WithEvents LayLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents SelObj As System.Windows.Forms.Button
    Friend WithEvents ResStr As System.Windows.Forms.Label
    Friend WithEvents OutFrm As System.Windows.Forms.GroupBox
    Friend WithEvents OutLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TypLbl As System.Windows.Forms.Label
    Friend WithEvents FilTyp As System.Windows.Forms.ComboBox
    Friend WithEvents FilLbl As System.Windows.Forms.Label
    Friend WithEvents FilNam As System.Windows.Forms.TextBox
    Friend WithEvents FilSel As System.Windows.Forms.Button
    Friend WithEvents BtnLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
