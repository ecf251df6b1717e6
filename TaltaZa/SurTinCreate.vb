Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A TIN surface made from the points (survey points, point objects) and break
''' lines (curves) the user selects, built by the TIN method of the settings (SurTinMth) and
''' stored in the drawing under its name; the outline and contours follow the settings.
''' </summary>
Partial Public Class SurTinCreate

#Region " Class Members "

    Dim PntLst As New List(Of Point3d)
    Dim BrkLst As New List(Of List(Of Point3d))
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurTinMak"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If GenStrings.IsInvalid(SurNam.Text) Then
            EchoString(ActEdt, "DS> Surface Name Missing!", True)
            Exit Sub
        End If
        If PntLst.Count + BrkLst.Count = 0 Then
            EchoString(ActEdt, "DS> No Points or Break Lines Selected!", True)
            Exit Sub
        End If
        Dim TinMth As String = If(GenStrings.IsValid(MapDefault.Current.SurTinMth), MapDefault.Current.SurTinMth, "Delaunay")
        EchoString(ActEdt, "DS> Method: " & TinMth & ", (" & PntLst.Count & ") Points, (" & BrkLst.Count & ") Break Lines", True)
        Dim TinSur As New TinSurface
        TinSur.Name = SurNam.Text.Trim
        TinSur.SetPoints(PntLst)
        TinSur.BreakLines = BrkLst
        TinSur.Build(True)
        If TinSur.Triangles(0.0).Count = 0 Then
            EchoString(ActEdt, "DS> Surface Not Created!", True)
            Exit Sub
        End If
        SurFormUtils.DrawSettings(TinSur.Name)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        SurNam.Text = RegGetValue("TaltaZa", ObjKey, "SurNam", "EG")

    End Sub

    Private Sub SelObj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelObj.Click
        ' The dialog steps aside so the user can pick in the drawing.
        FormHide(ActEdt, Me, False)
        PntLst.Clear() : BrkLst.Clear()
        SurFormUtils.SelectSources("DS> Select Points and Break Lines: ", PntLst, BrkLst)
        ObjStr.Text = "(" & PntLst.Count & ") Points, (" & BrkLst.Count & ") Lines"
        FormShow(ActEdt, Me, False)
    End Sub

#End Region ' AutoCAD Procedures

End Class
