<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImgThumbReview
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
        Me.ThmRef = New System.Windows.Forms.Button()
        Me.ThmLst = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        '
        'ThmRef
        '
        Me.ThmRef.Location = New System.Drawing.Point(4, 4)
        Me.ThmRef.Name = "ThmRef"
        Me.ThmRef.Size = New System.Drawing.Size(80, 23)
        Me.ThmRef.TabIndex = 0
        Me.ThmRef.Text = "Refresh"
        Me.ThmRef.UseVisualStyleBackColor = True
        '
        'ThmLst
        '
        Me.ThmLst.Location = New System.Drawing.Point(4, 32)
        Me.ThmLst.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ThmLst.HideSelection = False
        Me.ThmLst.MultiSelect = False
        Me.ThmLst.Name = "ThmLst"
        Me.ThmLst.Size = New System.Drawing.Size(232, 364)
        Me.ThmLst.TabIndex = 1
        '
        'ImgThumbReview
        '
        Me.Size = New System.Drawing.Size(240, 400)
        Me.Controls.Add(Me.ThmRef)
        Me.Controls.Add(Me.ThmLst)
        Me.Name = "ImgThumbReview"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ThmRef As System.Windows.Forms.Button
    Friend WithEvents ThmLst As System.Windows.Forms.ListView
End Class
