' Lists the stations of the chosen alignment's sample lines, then draws a view for each selected
' station in one transaction, after the user picks a base point while the form is hidden. SmpLst
' holds the sample lines in the same order as the station list, so a selected index picks its
' sample line directly. Each frame polyline returned by DrawView moves the next view's base to its
' right. RowTop, the highest frame top so far, sets the height of the next row. The columns,
' scales and gap are saved in the registry under ObjKey.
Imports DotNetSupp
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Inserts the section views of chosen stations of an alignment at once, laid out in rows of a
''' number of columns from a picked base point (left to right, then upward).
''' </summary>
Partial Public Class SecInsert

#Region " Class Members "

    ''' <summary>
    ''' Rebuilt on each alignment change and read by Accept through the indices of StaLst, so the
    ''' two must keep the same order and count.
    ''' </summary>
    Dim SmpLst As New List(Of SecCmdUtils.SampleData)
    Dim ObjKey As String = "SecInsMul"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim HorVal As Double = ToDouble(HorScl.Text), VerVal As Double = ToDouble(VerScl.Text), GapDst As Double = ToDouble(GapVal.Text)
        ' The column count is floored, so 2.7 gives 2 columns; anything below 1 is refused next.
        Dim ColNum As Integer = CInt(Math.Floor(ToDouble(ColCnt.Text)))
        If StaLst.SelectedIndices.Count = 0 OrElse ColNum < 1 OrElse HorVal <= 0 OrElse VerVal <= 0 OrElse GapDst < 0 Then
            EchoString(ActEdt, "DS> Choose stations and give the columns, scales and spacing", True)
            Exit Sub
        End If
        FormHide(ActEdt, Me, False)
        Dim PntRes As PromptPointResult = ActEdt.GetPoint(vbLf & "DS> Base Point of Views: ")
        If PntRes.Status <> PromptStatus.OK Then
            FormShow(ActEdt, Me, False)
            Exit Sub
        End If
        Dim VueCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * Each view right of the last; a full row starts the next above the row's highest view
            Dim BasPnt As Point3d = PntRes.Value
            ' RowTop starts at the picked Y and only grows; each row starts above the last RowTop,
            ' so the maximum also marks the current row's top.
            Dim RowTop As Double = BasPnt.Y
            For Each SmpIdx As Integer In StaLst.SelectedIndices
                ' With 3 columns, views 0 to 2 form the first row; at the fourth, 3 Mod 3 = 0, so
                ' X returns to the picked X and Y moves to RowTop plus the gap, e.g. tops of 30,
                ' 45 and 38 with a gap of 10 give Y 55.
                If VueCnt > 0 AndAlso VueCnt Mod ColNum = 0 Then BasPnt = New Point3d(PntRes.Value.X, RowTop + GapDst, BasPnt.Z)
                Dim FrmPln As Polyline = SecCmdUtils.DrawView(SmpLst(SmpIdx), BasPnt, HorVal, VerVal).GetObject(OpenMode.ForRead)
                Dim FrmExt As Extents3d = FrmPln.GeometricExtents
                RowTop = Math.Max(RowTop, FrmExt.MaxPoint.Y)
                ' The next view starts past this frame's right edge, so wide views push later ones
                ' along; a right edge at X 120 with a gap of 10 gives X 130.
                BasPnt = New Point3d(FrmExt.MaxPoint.X + GapDst, BasPnt.Y, BasPnt.Z)
                VueCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Section Views: " & VueCnt, True)
        Me.Close()
    End Sub

    Private Sub AliLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AliLst.SelectedIndexChanged
        ' * The stations of the alignment's sample lines
        StaLst.Items.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SmpLst = SecCmdUtils.SampleLines(AliLst.Text)
        End Using
        For Each SmpDat As SecCmdUtils.SampleData In SmpLst
            StaLst.Items.Add(AliCmdUtils.StaText(SmpDat.StaVal))
        Next
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ColCnt", ColCnt.Text)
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
        ColCnt.Text = RegGetValue("TaltaZa", ObjKey, "ColCnt", "3")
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
