Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A surface of the drawing triangulated again from its own points and triangle sides together
''' with the points and break lines the user selects; the surface keeps its name, its faces are replaced.
''' </summary>
Partial Public Class SurTinRecon

#Region " Class Members "

    Dim PntLst As New List(Of Point3d)
    Dim BrkLst As New List(Of List(Of Point3d))
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurTinRec"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim SurPts As List(Of Point3d), SurTin As TinSurface
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SurPts = SurFormUtils.SurfacePoints(SurNam.Text)
            SurTin = SurFormUtils.SurfaceTin(SurNam.Text)
        End Using
        EchoString(ActEdt, "DS> Surface [" & SurNam.Text & "] (" & SurPts.Count & ") Points, Adding (" & PntLst.Count & ") Points, (" & BrkLst.Count & ") Break Lines", True)
        ' * Points selected again replace the surface's own at the same place
        SurPts.InsertRange(0, PntLst)
        Dim TinSur As New TinSurface
        TinSur.Name = SurNam.Text
        TinSur.SetPoints(SurPts)
        ' * The surface's own triangle sides stay as break lines (as SurMulPrc's merge keeps its second
        ' * surface), cut where a new break line crosses them
        TinSur.BreakLines = Triangulation.CutLines(BrkLst, SurMultiProc.SideLines(SurTin))
        TinSur.Build(True)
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

        ' With no surfaces there is nothing to rebuild, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

    Private Sub SelObj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelObj.Click
        ' The dialog steps aside so the user can pick in the drawing.
        FormHide(ActEdt, Me, False)
        PntLst.Clear() : BrkLst.Clear()
        SurFormUtils.SelectSources("DS> Select Points and Break Lines to Add: ", PntLst, BrkLst)
        ObjStr.Text = "(" & PntLst.Count & ") Points, (" & BrkLst.Count & ") Lines"
        FormShow(ActEdt, Me, False)
    End Sub

#End Region ' AutoCAD Procedures

End Class
