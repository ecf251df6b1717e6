' Checks the chosen alignment, the two scales and the gap, then hides the form while the user
' picks a base point. It then draws one view per sample line, in the order SecCmdUtils.SampleLines
' gives them, all in one transaction. DrawView returns the frame polyline of each view, and that
' frame's extents fix where the next view starts. The scales and gap are saved in the registry
' under ObjKey when the form closes and read back when it loads.
Imports DotNetSupp
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Draws the section views of an alignment's sample lines, one above the other from a picked
''' base point by station, each with its grid, labels and a polyline per sampled section.
''' </summary>
Partial Public Class SecGenerate

#Region " Class Members "

    Dim ObjKey As String = "SecGenVue"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim HorVal As Double = ToDouble(HorScl.Text), VerVal As Double = ToDouble(VerScl.Text), GapDst As Double = ToDouble(GapVal.Text)
        ' Both scales must be positive; a gap of zero is accepted and starts each view right at
        ' the top of the one below.
        If AliLst.SelectedIndex = -1 OrElse HorVal <= 0 OrElse VerVal <= 0 OrElse GapDst < 0 Then
            EchoString(ActEdt, "DS> Choose an alignment with sample lines and give the scales and spacing", True)
            Exit Sub
        End If
        FormHide(ActEdt, Me, False)
        ' The form is hidden so the point can be picked in the drawing; a cancelled or failed pick
        ' shows it again and draws nothing.
        Dim PntRes As PromptPointResult = ActEdt.GetPoint(vbLf & "DS> Base Point of Views: ")
        If PntRes.Status <> PromptStatus.OK Then
            FormShow(ActEdt, Me, False)
            Exit Sub
        End If
        Dim VueCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BasPnt As Point3d = PntRes.Value
            For Each SmpDat As SecCmdUtils.SampleData In SecCmdUtils.SampleLines(AliLst.Text)
                ' * The next view goes above the last one
                Dim FrmPln As Polyline = SecCmdUtils.DrawView(SmpDat, BasPnt, HorVal, VerVal).GetObject(OpenMode.ForRead)
                ' Only the frame's top is used, so views of different heights still stack without
                ' overlap; with the base at (0, 0), a frame reaching Y 42.5 and a gap of 10, the
                ' next view starts at (0, 52.5).
                BasPnt = New Point3d(BasPnt.X, FrmPln.GeometricExtents.MaxPoint.Y + GapDst, BasPnt.Z)
                VueCnt += 1
            Next
            ' Nothing is kept unless the whole loop finishes, since the transaction is only
            ' committed here.
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Section Views: " & VueCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "HorScl", HorScl.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "VerScl", VerScl.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GapVal", GapVal.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        HorScl.Text = RegGetValue("TaltaZa", ObjKey, "HorScl", "1.0")
        VerScl.Text = RegGetValue("TaltaZa", ObjKey, "VerScl", "1.0")
        GapVal.Text = RegGetValue("TaltaZa", ObjKey, "GapVal", "10.0")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(SecCmdUtils.SampleAlignments.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
