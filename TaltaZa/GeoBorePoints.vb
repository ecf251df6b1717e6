Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Survey points at the boreholes: at each borehole's ground (collar), or at the top of a chosen
''' stratum (its first occurrence down the log), numbered on from a first number and described by
''' the borehole tag and the strata code, e.g. to build a surface of that stratum.
''' </summary>
Partial Public Class GeoBorePoints

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "GeoBorPts"
    ''' <summary>The first item of StrCod: the ground at the collar</summary>
    Const GrdItm As String = "(Ground)"

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim CurNum As Integer
        If Not Integer.TryParse(PntNum.Text.Trim, CurNum) OrElse CurNum < 1 Then
            EchoString(ActEdt, "DS> Invalid Point Number !", True)
            Exit Sub
        End If
        Dim NewCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim PntLst As New List(Of SurveyPoint)
            For Each BorLog As BoreLog In GeoBoreholes.GetAll()
                Dim PntElv As Double = BorLog.Location.Z, PntDes As String = BorLog.Tag
                If StrCod.Text <> GrdItm Then
                    Dim StrIdx As Integer = BorLog.Strata.FindIndex(Function(CurStr) CurStr.StrCod.Equals(StrCod.Text, StringComparison.OrdinalIgnoreCase))
                    ' * A borehole without the stratum gets no point
                    If StrIdx < 0 Then Continue For
                    PntElv = BorLog.Elevation(BorLog.Strata(StrIdx).TopDep)
                    PntDes = BorLog.Tag & " " & BorLog.Strata(StrIdx).StrCod
                End If
                Dim NewPnt As New SurveyPoint
                NewPnt.Point = CurNum.ToString
                NewPnt.Location = New Point3d(BorLog.Location.X, BorLog.Location.Y, PntElv)
                NewPnt.RawDescription = PntDes
                NewPnt.FullDescription = PntDes
                PntLst.Add(NewPnt)
                CurNum += 1
            Next
            NewCnt = Points.Add(PntLst, True, "").Count
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & NewCnt.ToString & " Borehole Points Added.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "StrCod", StrCod.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)
        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text
        ' * The strata codes the logs hold, and the next free point number
        StrCod.Items.Add(GrdItm)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each BorLog As BoreLog In GeoBoreholes.GetAll()
                For Each CurStr As BoreLog.Stratum In BorLog.Strata
                    If Not StrCod.Items.Contains(CurStr.StrCod) Then StrCod.Items.Add(CurStr.StrCod)
                Next
            Next
            PntNum.Text = Points.GetNext().ToString
            ActTrn.Commit()
        End Using
        StrCod.SelectedIndex = Math.Max(0, StrCod.Items.IndexOf(RegGetValue("TaltaZa", ObjKey, "StrCod", GrdItm)))
    End Sub

End Class
