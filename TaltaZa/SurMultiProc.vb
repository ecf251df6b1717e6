Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Two surfaces combined into a new one: merged (the second replaces the first where it lies),
''' or the lower (minimum) or higher (maximum) of the two wherever both lie. A merge is
''' triangulated from the points of both and keeps the second surface's triangles; the minimum
''' and maximum keep the triangle sides of both and follow the surfaces across where they cross.
''' </summary>
Partial Public Class SurMultiProc

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurMulPrc"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If GenStrings.IsInvalid(NewNam.Text) Then
            EchoString(ActEdt, "DS> Surface Name Missing!", True)
            Exit Sub
        End If
        Dim OneTin As TinSurface, TwoTin As TinSurface
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            OneTin = SurFormUtils.SurfaceTin(OneNam.Text)
            TwoTin = SurFormUtils.SurfaceTin(TwoNam.Text)
        End Using
        Dim TinSur As New TinSurface
        TinSur.Name = NewNam.Text.Trim
        Dim PntCnt As Integer
        If PrcMth.SelectedIndex = 0 Then
            TinSur.SetPoints(Combine(OneTin, TwoTin))
            ' * A merge keeps the second surface as it is: its triangles' sides are break lines
            TinSur.BreakLines = SideLines(TwoTin)
            PntCnt = TinSur.Points.Count
        Else
            TinSur.SetTriangles(Process(OneTin, TwoTin, PrcMth.SelectedIndex))
            PntCnt = TinSur.Triangles(0.0).SelectMany(Function(CurTri) CurTri.Points).Distinct.Count
        End If
        EchoString(ActEdt, "DS> [" & OneNam.Text & "] and [" & TwoNam.Text & "] " & PrcMth.Text & ": (" & PntCnt & ") Points", True)
        If PrcMth.SelectedIndex = 0 Then TinSur.Build(True) Else TinSur.WriteBlock()
        SurFormUtils.DrawSettings(TinSur.Name)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OneNam", OneNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TwoNam", TwoNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PrcMth", PrcMth.SelectedIndex)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "NewNam", NewNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        PrcMth.SelectedIndex = Math.Min(2, Math.Max(0, CInt(RegGetValue("TaltaZa", ObjKey, "PrcMth", 0))))
        NewNam.Text = RegGetValue("TaltaZa", ObjKey, "NewNam", "COMBINED")

        ' With no surfaces there is nothing to combine, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(OneNam, ObjKey) And SurFormUtils.FillNames(TwoNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

#Region " Surface Procedures "

    ''' <summary>The points of a merge: the second surface's points and those of the first outside it</summary>
    Friend Shared Function Combine(OneTin As TinSurface, TwoTin As TinSurface) As List(Of Point3d)
        Combine = TwoTin.Triangles(0.0).SelectMany(Function(CurTri) CurTri.Points).ToList
        Combine.AddRange(OneTin.Triangles(0.0).SelectMany(Function(CurTri) CurTri.Points).Where(Function(CurPnt) TwoTin.TriangleAt(CurPnt) Is Nothing))
    End Function

    ''' <summary>The sides of a surface's triangles, each triangle as a closed line</summary>
    Friend Shared Function SideLines(CurTin As TinSurface) As List(Of List(Of Point3d))
        Return CurTin.Triangles(0.0).Select(Function(CurTri) CurTri.Points.Concat({CurTri.PointA}).ToList).ToList
    End Function

    ''' <summary>
    ''' The triangles of the minimum (1), maximum (2) or mean (3, SurOfsAvg's Average) of two
    ''' surfaces. The triangle sides of both, cut where they cross, are triangulated as break lines,
    ''' so that each new triangle lies in one triangle of each surface; where both lie its corners
    ''' take the lower, higher or mean of the two, and the minimum and maximum cut it again where the
    ''' surfaces cross. Where one surface lies alone the minimum and maximum keep it (a step where the
    ''' other one ends above or below it), the mean leaves it out.
    ''' </summary>
    Friend Shared Function Process(OneTin As TinSurface, TwoTin As TinSurface, PrcIdx As Integer) As List(Of Triangle)
        Process = New List(Of Triangle)
        Dim CutTin As New TinSurface
        CutTin.ShowPrompt(False)
        CutTin.BreakLines = Triangulation.CutLines(SideLines(OneTin), SideLines(TwoTin))
        CutTin.Build(False)
        Dim CutLst As List(Of Triangle) = CutTin.Triangles(0.0)
        Dim OneLst As List(Of Triangle) = CutLst.Select(Function(CutTri) OneTin.TriangleAt(CutTri(3))).ToList
        Dim TwoLst As List(Of Triangle) = CutLst.Select(Function(CutTri) TwoTin.TriangleAt(CutTri(3))).ToList
        ' * The elevation where both lie, from the planes of the surfaces' triangles holding a new one
        Dim BthElv = Function(TriIdx As Integer, CrnPnt As Point3d) As Double
                         Dim OneElv As Double = OneLst(TriIdx).ElevationAt(CrnPnt), TwoElv As Double = TwoLst(TriIdx).ElevationAt(CrnPnt)
                         Return If(PrcIdx = 1, Math.Min(OneElv, TwoElv), If(PrcIdx = 2, Math.Max(OneElv, TwoElv), (OneElv + TwoElv) / 2))
                     End Function
        For TriIdx As Integer = 0 To CutLst.Count - 1
            Dim OwnTri As Triangle = If(OneLst(TriIdx), TwoLst(TriIdx))
            Dim BthOnn As Boolean = OneLst(TriIdx) IsNot Nothing AndAlso TwoLst(TriIdx) IsNot Nothing
            If OwnTri Is Nothing OrElse (PrcIdx = 3 AndAlso Not BthOnn) Then Continue For
            ' * The corners in turn, with the points between where the surfaces cross (their gap changes sign)
            Dim CrnLst As New List(Of Point3d)
            Dim FanIdx As Integer = 0
            For CrnIdx As Integer = 0 To 2
                Dim BegPnt As Point3d = CutLst(TriIdx)(CrnIdx), EndPnt As Point3d = CutLst(TriIdx)((CrnIdx + 1) Mod 3)
                CrnLst.Add(New Point3d(BegPnt.X, BegPnt.Y, If(BthOnn, BthElv(TriIdx, BegPnt), OwnTri.ElevationAt(BegPnt))))
                If PrcIdx = 3 OrElse Not BthOnn Then Continue For
                Dim BegGap As Double = OneLst(TriIdx).ElevationAt(BegPnt) - TwoLst(TriIdx).ElevationAt(BegPnt)
                Dim EndGap As Double = OneLst(TriIdx).ElevationAt(EndPnt) - TwoLst(TriIdx).ElevationAt(EndPnt)
                If BegGap * EndGap >= 0 Then Continue For
                If FanIdx = 0 Then FanIdx = CrnLst.Count
                Dim CrsPnt As Point3d = BegPnt + (EndPnt - BegPnt) * (BegGap / (BegGap - EndGap))
                CrnLst.Add(New Point3d(CrsPnt.X, CrsPnt.Y, BthElv(TriIdx, CrsPnt)))
            Next
            ' * A fan from the first crossing point has the crossing line as a side
            For StpIdx As Integer = 1 To CrnLst.Count - 2
                Process.Add(New Triangle(CrnLst(FanIdx), CrnLst((FanIdx + StpIdx) Mod CrnLst.Count), CrnLst((FanIdx + StpIdx + 1) Mod CrnLst.Count)))
            Next
        Next
    End Function

#End Region ' Surface Procedures

End Class
