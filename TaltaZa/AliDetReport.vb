Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Geometry report of an alignment: one row per segment of its curve (a line or an arc) with
''' its stations, length, (chord) bearing and radius; the rows go to a drawing table on demand.
''' </summary>
Partial Public Class AliDetReport

#Region " Class Members "

    ''' <summary>
    ''' Used as the help topic.
    ''' </summary>
    Dim ObjKey As String = "AliDetRep"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub AliLst_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AliLst.SelectedIndexChanged
        RepGrd.Rows.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim AliCrv As Curve = AliInf.HorOid.GetObject(OpenMode.ForRead)
            ' * A polyline has a segment per whole parameter, a line or an arc is one
            Dim ParLst As New List(Of Double) From {AliCrv.StartParam}
            If TypeOf AliCrv Is Polyline OrElse TypeOf AliCrv Is Polyline2d OrElse TypeOf AliCrv Is Polyline3d Then
                For ParVal As Integer = CInt(AliCrv.StartParam) + 1 To CInt(AliCrv.EndParam) - 1
                    ParLst.Add(ParVal)
                Next
            End If
            ParLst.Add(AliCrv.EndParam)
            For SegIdx As Integer = 0 To ParLst.Count - 2
                Dim BegPnt As Point3d = AliCrv.GetPointAtParameter(ParLst(SegIdx))
                Dim EndPnt As Point3d = AliCrv.GetPointAtParameter(ParLst(SegIdx + 1))
                Dim BegSta As Double = AliInf.BegSta + AliCrv.GetDistanceAtParameter(ParLst(SegIdx))
                Dim EndSta As Double = AliInf.BegSta + AliCrv.GetDistanceAtParameter(ParLst(SegIdx + 1))
                Dim SegRad As Double = 0
                If TypeOf AliCrv Is Arc Then
                    SegRad = CType(AliCrv, Arc).Radius
                ElseIf TypeOf AliCrv Is Polyline AndAlso CType(AliCrv, Polyline).GetBulgeAt(SegIdx) <> 0 Then
                    ' * From the chord and the bulge (tangent of a quarter of the arc's angle)
                    Dim SegBlg As Double = Math.Abs(CType(AliCrv, Polyline).GetBulgeAt(SegIdx))
                    SegRad = ExtMath.Distance(BegPnt, EndPnt, False) * (1 + SegBlg * SegBlg) / (4 * SegBlg)
                End If
                RepGrd.Rows.Add((SegIdx + 1).ToString, If(SegRad = 0, "Line", "Arc"), AliCmdUtils.StaText(BegSta), AliCmdUtils.StaText(EndSta),
                                AliCmdUtils.OfsText(EndSta - BegSta), FmtBearing(ExtMath.Azimuth(BegPnt, EndPnt), 0, 0), If(SegRad = 0, "", AliCmdUtils.OfsText(SegRad)))
            Next
        End Using
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        For Each ColNam As String In {"Segment", "Type", "Start Station", "End Station", "Length", "Bearing", "Radius"}
            RepGrd.Columns.Add(ColNam.Replace(" ", ""), ColNam)
        Next
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

    Private Sub TbrTbl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrTbl.Click
        If RepGrd.Rows.Count = 0 Then Exit Sub
        FormHide(ActEdt, Me, False)
        SupExtDataGrid.SendToTable(RepGrd)
        FormShow(ActEdt, Me, False)
    End Sub

#End Region ' AutoCAD Procedures

End Class
