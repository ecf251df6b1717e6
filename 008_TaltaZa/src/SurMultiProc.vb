Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Two surfaces combined into a new one: merged (the second replaces the first where it lies),
''' or the lower (minimum) or higher (maximum) of the two wherever both lie. The new surface is
''' triangulated from the points of both, their elevations taken by the process (a merge keeps
''' the second surface's triangles).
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
        Dim PntLst As List(Of Point3d)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntLst = Combine(SurFormUtils.SurfaceTin(OneNam.Text), SurFormUtils.SurfaceTin(TwoNam.Text), PrcMth.SelectedIndex)
        End Using
        EchoString(ActEdt, "DS> [" & OneNam.Text & "] and [" & TwoNam.Text & "] " & PrcMth.Text & ": (" & PntLst.Count & ") Points", True)
        Dim TinSur As New TinSurface
        TinSur.Name = NewNam.Text.Trim
        TinSur.SetPoints(PntLst)
        ' * A merge keeps the second surface as it is: its triangles' sides are break lines
        If PrcMth.SelectedIndex = 0 Then TinSur.BreakLines = SurFormUtils.SurfaceTin(TwoNam.Text).Triangles(0.0).Select(Function(CurTri) CurTri.Points.Concat({CurTri.PointA}).ToList).ToList
        TinSur.Build(True)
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

    ''' <summary>
    ''' The points of the combined surface: for a merge (0) the second surface's points and those
    ''' of the first outside it; for the minimum (1) or maximum (2) the points of both, each at
    ''' the lower or higher of the two surfaces where both lie.
    ''' </summary>
    Friend Shared Function Combine(OneTin As TinSurface, TwoTin As TinSurface, PrcIdx As Integer) As List(Of Point3d)
        Combine = New List(Of Point3d)
        Dim OnePts As List(Of Point3d) = OneTin.Triangles(0.0).SelectMany(Function(CurTri) CurTri.Points).ToList
        Dim TwoPts As List(Of Point3d) = TwoTin.Triangles(0.0).SelectMany(Function(CurTri) CurTri.Points).ToList
        If PrcIdx = 0 Then
            Combine.AddRange(TwoPts)
            Combine.AddRange(OnePts.Where(Function(CurPnt) TwoTin.TriangleAt(CurPnt) Is Nothing))
            Exit Function
        End If
        For Each CurPnt As Point3d In OnePts.Concat(TwoPts)
            Dim OneElv As Double = OneTin.ElevationAt(CurPnt), TwoElv As Double = TwoTin.ElevationAt(CurPnt)
            Dim NewElv As Double = CurPnt.Z
            If OneElv <> Surfaces.OffSur AndAlso TwoElv <> Surfaces.OffSur Then
                NewElv = If(PrcIdx = 1, Math.Min(OneElv, TwoElv), Math.Max(OneElv, TwoElv))
            End If
            Combine.Add(New Point3d(CurPnt.X, CurPnt.Y, NewElv))
        Next
    End Function

#End Region ' Surface Procedures

End Class
