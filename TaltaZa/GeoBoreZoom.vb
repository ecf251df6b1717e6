Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Modeless list of the drawing's boreholes: choosing one centres the view on it, while commands
''' go on; Close ends it.
''' </summary>
Partial Public Class GeoBoreZoom

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "GeoBorZom"
    ''' <summary>The drawing's boreholes, in the order of BorLst</summary>
    Dim LogLst As List(Of BoreLog)

    Private Sub BorLst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BorLst.SelectedIndexChanged
        If BorLst.SelectedIndex < 0 Then Exit Sub
        Dim BorLog As BoreLog = LogLst(BorLst.SelectedIndex)
        ' * The view is twenty borehole sizes high about the borehole
        ZoomCenter(ActEdt, BorLog.Location, 20 * If(MapDefault.GeoBorScl > 0, MapDefault.GeoBorScl, 1.0))
        EchoString(ActEdt, "DS> Borehole " & BorLog.Tag & " at " & GeoBoreholes.Fmt(BorLog.Location.X) & "," & GeoBoreholes.Fmt(BorLog.Location.Y), True)
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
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
        If LogLst.Count = 0 Then EchoString(ActEdt, "DS> No Boreholes Found !", True)
    End Sub

End Class
