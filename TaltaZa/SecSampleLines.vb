Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Draws sample lines along an alignment: at its start, every interval and its end, square to
''' it from the left width to the right width (SecCmdUtils keeps their data). A station that
''' already has a sample line of the alignment is skipped.
''' </summary>
Partial Public Class SecSampleLines

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SecSmpLin"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim IntDst As Double = ToDouble(IntVal.Text)
        Dim LftWid As Double = ToDouble(LftVal.Text), RgtWid As Double = ToDouble(RgtVal.Text)
        If AliLst.SelectedIndex = -1 OrElse IntDst <= 0 OrElse LftWid < 0 OrElse RgtWid < 0 OrElse LftWid + RgtWid = 0 Then
            EchoString(ActEdt, "DS> Choose an alignment and give an interval and the widths", True)
            Exit Sub
        End If
        Dim SmpCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim OldLst As List(Of Double) = SecCmdUtils.SampleLines(AliInf.AliNam).Select(Function(SmpDat) SmpDat.StaVal).ToList
            For Each StaVal As Double In AliCmdUtils.Stations(AliInf, IntDst)
                If OldLst.Any(Function(OldSta) Math.Abs(OldSta - StaVal) < 0.001) Then Continue For
                If Not SecCmdUtils.AddSample(AliInf, StaVal, LftWid, RgtWid).IsNull Then SmpCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Sample Lines: " & SmpCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LftVal", LftVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "RgtVal", RgtVal.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        IntVal.Text = RegGetValue("TaltaZa", ObjKey, "IntVal", "25.0")
        LftVal.Text = RegGetValue("TaltaZa", ObjKey, "LftVal", "25.0")
        RgtVal.Text = RegGetValue("TaltaZa", ObjKey, "RgtVal", "25.0")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
