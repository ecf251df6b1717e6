' The figure selection is kept in FigLst between picks. Accept walks the stations from
' AliCmdUtils.Stations and asks AliCmdUtils.CrossCuts where each cross line meets the figures.
' Every cut becomes a numbered SurveyPoint, and all of them go to Points.Add in one call inside a
' single transaction. Numbers run on consecutively from one Points.GetNext read taken before the
' loop. The interval and half width persist in the registry under ObjKey.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Samples figures along an alignment: at its start, every interval and its end, where the
''' line square to the alignment (a half width to each side) crosses a chosen figure, a survey
''' point is added at the figure's elevation, described by the figure's name (its layer without
''' one).
''' </summary>
Partial Public Class AliSample

#Region " Class Members "

    ''' <summary>
    ''' Ids of the last accepted selection; Accept refuses while it is empty, and a cancelled pick
    ''' leaves it as it was.
    ''' </summary>
    Dim FigLst As New List(Of ObjectId)
    Dim ObjKey As String = "AliSmpFig"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim IntDst As Double = ToDouble(IntVal.Text)
        ' The sign of the entered width does not matter; only zero is refused.
        Dim WidDst As Double = Math.Abs(ToDouble(WidVal.Text))
        ' A non-positive interval or a zero width is refused before any transaction starts.
        If AliLst.SelectedIndex = -1 OrElse FigLst.Count = 0 OrElse IntDst <= 0 OrElse WidDst = 0 Then
            EchoString(ActEdt, "DS> Choose an alignment and figures and give an interval and a half width", True)
            Exit Sub
        End If
        Dim PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim PntLst As New List(Of SurveyPoint)
            ' Read once, so each point takes NxtNum plus the count built so far. With NxtNum 101
            ' the third cut found becomes point 103, ordered by station first and then by cut.
            Dim NxtNum As Integer = Points.GetNext
            For Each StaVal As Double In AliCmdUtils.Stations(AliInf, IntDst)
                ' Key is the crossed figure and Value the cut point, whose location is used as
                ' given, Z included.
                For Each CutKvp As KeyValuePair(Of ObjectId, Point3d) In AliCmdUtils.CrossCuts(AliInf, StaVal, WidDst, FigLst)
                    Dim FigCrv As Curve = CutKvp.Key.GetObject(OpenMode.ForRead)
                    Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(FigCrv, "DSMW_XDATA")
                    Dim SurPnt As New SurveyPoint With {.Point = (NxtNum + PntLst.Count).ToString, .Location = CutKvp.Value}
                    ' The figure's DSMW_XDATA NAME field is used when present, otherwise its layer
                    ' name.
                    SurPnt.RawDescription = If(XdaDic.ContainsKey("NAME"), XdaDic("NAME"), FigCrv.Layer)
                    SurPnt.FullDescription = SurPnt.RawDescription
                    PntLst.Add(SurPnt)
                Next
            Next
            ' PntCnt is the count Points.Add returns, so the echo can be lower than PntLst.Count.
            PntCnt = Points.Add(PntLst, False, "").Count
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Sample Points: " & PntCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FigSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FigSel.Click
        ' The dialog is hidden so the drawing can be picked in, and it is shown again at the end
        ' whatever the result.
        FormHide(ActEdt, Me, False)
        ' A DXF start type of POLYLINE covers the heavy 2D and 3D polylines; LWPOLYLINE covers
        ' lightweight ones.
        Dim SelFlt As New Bricscad.EditorInput.SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, "LINE,ARC,LWPOLYLINE,POLYLINE")})
        ActEdt.WriteMessage(vbLf & "DS> Select Figures ...")
        Dim SelRes As Bricscad.EditorInput.PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        If SelRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            FigLst = SelRes.Value.GetObjectIds.ToList
            FigStr.Text = FigLst.Count & " Figures"
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "WidVal", WidVal.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        IntVal.Text = RegGetValue("TaltaZa", ObjKey, "IntVal", "50.0")
        ' Both values default to 50.0 when nothing is stored.
        WidVal.Text = RegGetValue("TaltaZa", ObjKey, "WidVal", "50.0")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
