Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' A profile from a polyline: the stations of a chosen 3D polyline (or line, or polyline at
''' its elevation) along its plan length with the elevations of its vertices, drawn as a
''' profile graph at a picked point.
''' </summary>
Public Class ProPolyline

    ''' <summary>
    ''' Registry group under "TaltaZa" where this form keeps its grid step between uses; ProSample
    ''' uses its own group, so the two forms never share a stored step.
    ''' </summary>
    Private ObjKey As String = "ProFrmPln"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' This fires before the focused control sees the key because Load sets KeyPreview, so
        ' Escape closes the form from any control.
        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' On first use the step defaults to 10.0. The stored Double is converted with CDec because
        ' the control's Value is Decimal.
        GrdStp.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "GrdStp", 10.0))
        Me.KeyPreview = True

    End Sub

    Private Sub PthSel_Click(sender As Object, e As EventArgs) Handles PthSel.Click

        ' This check comes before the registry write, so a zero or negative step is never saved as
        ' the next default.
        If GrdStp.Value <= 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Grid Step Must Be Above Zero !!!", True)
            Exit Sub
        End If
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdStp", CDbl(GrdStp.Value))
        ' The form is hidden so the user can pick in the drawing. Every path that does not close
        ' it ends at FormShow below.
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Polyline:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Not A Polyline Or Line !!!")
        ' The True argument is an exact-type match, so only these three classes are accepted, not
        ' classes derived from them.
        EntOpt.AddAllowedClass(GetType(Polyline3d), True)
        EntOpt.AddAllowedClass(GetType(Polyline), True)
        EntOpt.AddAllowedClass(GetType(Line), True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status = PromptStatus.OK Then
            ' * Stations run along the plan length from the first vertex
            Dim ProLst As New List(Of Point2d)
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(ActTrn.GetObject(EntRes.ObjectId, OpenMode.ForRead))
                Dim CurSta As Double = 0.0
                For VtxIdx As Integer = 0 To VtxLst.Count - 1
                    ' Stations add up plan (XY) distances only. For example, vertices (0,0,10),
                    ' (3,4,12) and (3,10,11) give the profile points (0,10), (5,12) and (11,11).
                    If VtxIdx > 0 Then CurSta += SupExtPoint3d.To2D(VtxLst(VtxIdx - 1).Point).GetDistanceTo(SupExtPoint3d.To2D(VtxLst(VtxIdx).Point))
                    ProLst.Add(New Point2d(CurSta, VtxLst(VtxIdx).Point.Z))
                Next
                ActTrn.Commit()
            End Using
            ' A null id from DrawProfile counts as nothing drawn, and the form is shown again.
            If Not ComDrawing.DrawProfile(ProLst, CDbl(GrdStp.Value)).IsNull Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Profile Drawn: " & ProLst.Count & " Points, Length " & ProLst.Last.X.ToString("0.000"), True)
                Me.Close()
                ' Exit Sub keeps FormShow from running on a form that is already closed.
                Exit Sub
            End If
        End If
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    Private Sub ProCls_Click(sender As Object, e As EventArgs) Handles ProCls.Click

        Me.Close()

    End Sub

End Class
