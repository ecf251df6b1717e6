Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Objects crossing a path placed in a profile: where each chosen object (contours, breaklines,
''' 3D polylines) crosses the path, its elevation there is placed at the crossing's station along
''' the path, and the crossings, in station order, are drawn as a profile graph at a picked point.
''' </summary>
Public Class ProObjects

    ''' <summary>
    ''' The registry key under which this form's grid step is kept.
    ''' </summary>
    Private ObjKey As String = "ProIntObj"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' KeyPreview, set on load, lets the form see Escape before its focused control does.
        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' The last saved grid step is restored, or 10 on first use.
        GrdStp.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "GrdStp", 10.0))
        Me.KeyPreview = True

    End Sub

    Private Sub PthSel_Click(sender As Object, e As EventArgs) Handles PthSel.Click

        ' A zero or negative step is refused before it is saved, and the form stays open.
        If GrdStp.Value <= 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Grid Step Must Be Above Zero !!!", True)
            Exit Sub
        End If
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdStp", CDbl(GrdStp.Value))
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Path:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Not A Line, Arc Or Polyline !!!")
        ' Passing False accepts any class derived from Curve, not only Curve itself.
        EntOpt.AddAllowedClass(GetType(Curve), False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status = PromptStatus.OK Then
            SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Crossing Objects ...")
            Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "LINE,ARC,LWPOLYLINE,POLYLINE")}))
            If SelRes.Status = PromptStatus.OK Then
                Dim ProLst As New List(Of Point2d)
                Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim PthCrv As Curve = ActTrn.GetObject(EntRes.ObjectId, OpenMode.ForRead)
                    For Each ObjOid As ObjectId In SelRes.Value.GetObjectIds
                        ' The path is skipped if it is also in the crossing selection, so it is
                        ' not intersected with itself.
                        If ObjOid = EntRes.ObjectId Then Continue For
                        ' * The crossing carries the object's elevation there
                        For Each CrsPnt As Point3d In SupExtEntity.IntersectPoints(ActTrn.GetObject(ObjOid, OpenMode.ForRead), PthCrv)
                            ' The crossing is moved to the path's start elevation before the
                            ' closest point is found, so its station comes from its plan position;
                            ' for example, a crossing at (50,20,105) is looked up as (50,20,0),
                            ' and if that lies 60 along the path the profile point is (60,105).
                            ' False keeps the search on the path without extending it.
                            Dim PthPnt As Point3d = PthCrv.GetClosestPointTo(New Point3d(CrsPnt.X, CrsPnt.Y, PthCrv.StartPoint.Z), False)
                            ' Each crossing becomes one profile point, with the station as X and
                            ' the object's Z as Y, so an object crossing the path twice adds two
                            ' points.
                            ProLst.Add(New Point2d(PthCrv.GetDistAtPoint(PthPnt), CrsPnt.Z))
                        Next
                    Next
                    ActTrn.Commit()
                End Using
                ' Sorting by station makes the graph run along the path from start to end.
                ProLst = ProLst.OrderBy(Function(CurPnt) CurPnt.X).ToList
                If ProLst.Count < 2 Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Fewer Than Two Crossings Found !!!", True)
                ElseIf Not ComDrawing.DrawProfile(ProLst, CDbl(GrdStp.Value)).IsNull Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Profile Drawn: " & ProLst.Count & " Crossings", True)
                    Me.Close()
                    Exit Sub
                End If
            End If
        End If
        ' Every cancelled prompt, empty result or failed drawing ends here, so the user can try
        ' again.
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    Private Sub ProCls_Click(sender As Object, e As EventArgs) Handles ProCls.Click

        Me.Close()

    End Sub

End Class
