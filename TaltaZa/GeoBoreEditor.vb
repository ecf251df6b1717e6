Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Edit a borehole's log: choose the borehole by tag, set its ground elevation and its strata
''' (top depth, bottom depth, strata code per row); OK writes the log onto the borehole.
''' </summary>
Partial Public Class GeoBoreEditor

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "GeoBorEdt"
    ''' <summary>The drawing's boreholes, in the order of BorLst</summary>
    Dim LogLst As List(Of BoreLog)

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If BorLst.SelectedIndex < 0 Then Exit Sub
        Dim BorLog As BoreLog = LogLst(BorLst.SelectedIndex)
        ' * Rows are read in order; a row without a code is left out, a row whose depths do not read is refused
        Dim StrLst As New List(Of BoreLog.Stratum)
        For Each CurRow As DataGridViewRow In LogGrd.Rows
            If CurRow.IsNewRow Then Continue For
            Dim CodTxt As String = CStr(CurRow.Cells(CodCol.Index).Value)
            If Not GenStrings.IsValid(CodTxt) Then Continue For
            Dim TopDep As Double, BotDep As Double
            If Not (GeoBoreholes.ReadNum(CStr(CurRow.Cells(TopCol.Index).Value), TopDep) AndAlso GeoBoreholes.ReadNum(CStr(CurRow.Cells(BotCol.Index).Value), BotDep)) OrElse BotDep <= TopDep Then
                EchoString(ActEdt, "DS> Stratum " & CodTxt & ": Bottom Depth must be below Top Depth !", True)
                Exit Sub
            End If
            StrLst.Add(New BoreLog.Stratum With {.TopDep = TopDep, .BotDep = BotDep, .StrCod = CodTxt.Trim})
        Next
        Dim GrdElv As Double = BorLog.Location.Z
        If GenStrings.IsValid(BorElv.Text) AndAlso Not GeoBoreholes.ReadNum(BorElv.Text, GrdElv) Then
            EchoString(ActEdt, "DS> Invalid Ground Elevation !", True)
            Exit Sub
        End If
        BorLog.Strata = StrLst.OrderBy(Function(CurStr) CurStr.TopDep).ToList
        BorLog.Location = New Point3d(BorLog.Location.X, BorLog.Location.Y, GrdElv)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            GeoBoreholes.SetLog(BorLog.ObjectId.GetObject(OpenMode.ForWrite), BorLog)
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Borehole " & BorLog.Tag & ": " & StrLst.Count.ToString & " Strata Saved.", True)
        Me.Close()
    End Sub

    Private Sub BorLst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BorLst.SelectedIndexChanged
        LogGrd.Rows.Clear()
        If BorLst.SelectedIndex < 0 Then Exit Sub
        Dim BorLog As BoreLog = LogLst(BorLst.SelectedIndex)
        BorElv.Text = GeoBoreholes.Fmt(BorLog.Location.Z)
        For Each CurStr As BoreLog.Stratum In BorLog.Strata
            LogGrd.Rows.Add(GeoBoreholes.Fmt(CurStr.TopDep), GeoBoreholes.Fmt(CurStr.BotDep), CurStr.StrCod)
        Next
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "BorLst", BorLst.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)
        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text
        ' * The boreholes to choose from
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            LogLst = GeoBoreholes.GetAll()
            ActTrn.Commit()
        End Using
        For Each BorLog As BoreLog In LogLst
            BorLst.Items.Add(BorLog.Tag)
        Next
        Accept.Enabled = LogLst.Count > 0
        If LogLst.Count = 0 Then
            EchoString(ActEdt, "DS> No Boreholes Found !", True)
            Exit Sub
        End If
        BorLst.SelectedIndex = Math.Max(0, BorLst.Items.IndexOf(RegGetValue("TaltaZa", ObjKey, "BorLst", "")))
    End Sub

End Class
