Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' Steepest-descent (flow) paths over a surface: from each picked point the path steps downhill
''' by the step length until it leaves the surface or reaches a low point, drawn as a 3D
''' polyline on layer SUR-PTH.
''' </summary>
Partial Public Class SurGradePath

#Region " Class Members "

    ''' <summary>Most steps of one path</summary>
    Const MaxStp As Integer = 100000
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurGrdPth"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim StpVal As Double = GenStrings.ToDouble(StpLen.Text)
        If StpVal <= 0 Then
            EchoString(ActEdt, "DS> Step Length Must Be Greater Than Zero!", True)
            Exit Sub
        End If
        Dim TinSur As TinSurface
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            TinSur = SurFormUtils.SurfaceTin(SurNam.Text)
        End Using
        Me.Hide()
        Do
            Dim PntRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Path Start Point: "))
            If PntRes.Status <> PromptStatus.OK Then Exit Do
            Dim PthLst As List(Of Point3d) = TracePath(TinSur, PntRes.Value, StpVal)
            If PthLst.Count < 2 Then
                EchoString(ActEdt, "DS> No Path from Point (Off Surface or Level)!", True)
                Continue Do
            End If
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                SurFormUtils.AddPoly3d(ActTrn, PthLst, False, "SUR-PTH")
                ActTrn.Commit()
            End Using
            EchoString(ActEdt, "DS> Path (" & PthLst.Count & ") Vertices, Length " & SupExtPoint3d.Length(PthLst, False).ToString("0.000") &
                       ", Elevation " & PthLst.First.Z.ToString("0.000") & " to " & PthLst.Last.Z.ToString("0.000"), True)
        Loop
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "StpLen", StpLen.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        StpLen.Text = RegGetValue("TaltaZa", ObjKey, "StpLen", "1.0")

        ' With no surfaces there is nothing to trace, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

#Region " Path Procedures "

    ''' <summary>
    ''' The path down a surface from a point: steps of a length along the downhill direction of
    ''' the triangle under the point; a step that would leave the surface or not descend ends it.
    ''' </summary>
    Friend Shared Function TracePath(TinSur As TinSurface, BegPnt As Point3d, StpVal As Double) As List(Of Point3d)
        TracePath = New List(Of Point3d)
        Dim CurElv As Double = TinSur.ElevationAt(BegPnt)
        If CurElv = Surfaces.OffSur Then Exit Function
        Dim CurPnt As New Point3d(BegPnt.X, BegPnt.Y, CurElv)
        TracePath.Add(CurPnt)
        For StpIdx As Integer = 1 To MaxStp
            Dim CurTri As Triangle = TinSur.TriangleAt(CurPnt)
            If CurTri Is Nothing Then Exit For
            Dim DwnVec As Vector3d = SurFormUtils.Downhill(CurTri)
            If DwnVec.Length < 0.000000001 Then Exit For
            Dim NxtPnt As Point3d = CurPnt + DwnVec.GetNormal * StpVal
            Dim NxtElv As Double = TinSur.ElevationAt(NxtPnt)
            ' * A low point (the next step climbs) or the surface's edge ends the path
            If NxtElv = Surfaces.OffSur OrElse NxtElv >= CurPnt.Z Then Exit For
            CurPnt = New Point3d(NxtPnt.X, NxtPnt.Y, NxtElv)
            TracePath.Add(CurPnt)
        Next
    End Function

#End Region ' Path Procedures

End Class
