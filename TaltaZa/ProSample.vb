Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' A surface sampled along a path into a profile: the chosen surface's elevation every interval
''' along a chosen path, and at its end, drawn as a profile graph at a picked point. Stations off
''' the surface are left out.
''' </summary>
Public Class ProSample

    ''' <summary>
    ''' Registry group under "TaltaZa" for this form's interval and grid step, kept apart from
    ''' ProPolyline's group.
    ''' </summary>
    Private ObjKey As String = "ProSmpSur"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' The combo lists each key of the surface name dictionary, read inside a transaction
            ' on the active database.
            For Each SurNam As String In Surfaces.GetNameDict.Keys : SurCmb.Items.Add(SurNam) : Next
            ActTrn.Commit()
        End Using
        ' Selecting the first surface makes SurCmb.Text non-empty. With no surfaces the text stays
        ' empty, and the check in PthSel_Click stops any sampling.
        If SurCmb.Items.Count > 0 Then SurCmb.SelectedIndex = 0
        SmpInt.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "SmpInt", 5.0))
        GrdStp.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "GrdStp", 10.0))
        Me.KeyPreview = True

    End Sub

    Private Sub PthSel_Click(sender As Object, e As EventArgs) Handles PthSel.Click

        ' All three inputs are checked before anything is stored, so only a usable interval and
        ' step become the next defaults.
        If SurCmb.Text = "" OrElse SmpInt.Value <= 0 OrElse GrdStp.Value <= 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Surface, Interval And Grid Step Needed !!!", True)
            Exit Sub
        End If
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SmpInt", CDbl(SmpInt.Value))
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdStp", CDbl(GrdStp.Value))
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Path:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Not A Line, Arc Or Polyline !!!")
        ' False here means any class derived from Curve is accepted, so lines, arcs and polylines
        ' all qualify.
        EntOpt.AddAllowedClass(GetType(Curve), False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status = PromptStatus.OK Then
            Dim ProLst As New List(Of Point2d)
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim PthCrv As Curve = ActTrn.GetObject(EntRes.ObjectId, OpenMode.ForRead)
                Dim PthLen As Double = PthCrv.GetDistanceAtParameter(PthCrv.EndParam)
                Dim StaLst As New List(Of Double)
                ' Stations step from 0 by the interval up to the length. With length 23 and
                ' interval 5 this gives 0, 5, 10, 15 and 20, and the next line adds 23. When the
                ' length is a whole multiple, the tolerance there keeps a near-duplicate end
                ' station out.
                For CurSta As Double = 0.0 To PthLen Step CDbl(SmpInt.Value) : StaLst.Add(CurSta) : Next
                If PthLen - StaLst.Last > 0.000001 Then StaLst.Add(PthLen)
                For Each CurSta As Double In StaLst
                    Dim SurElv As Double = Surfaces.ElevAtPoint(PthCrv.GetPointAtDist(CurSta), SurCmb.Text)
                    ' A station returning the OffSur value adds no point, so the profile has
                    ' nothing at that station.
                    If SurElv <> OffSur Then ProLst.Add(New Point2d(CurSta, SurElv))
                Next
                ActTrn.Commit()
            End Using
            ' Fewer than two samples cannot form a profile line, so the user is told and the form
            ' comes back.
            If ProLst.Count < 2 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Path Lies Off The Surface !!!", True)
            ElseIf Not ComDrawing.DrawProfile(ProLst, CDbl(GrdStp.Value)).IsNull Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Profile Drawn: " & ProLst.Count & " Samples", True)
                Me.Close()
                ' Exit Sub skips FormShow once the form is closed.
                Exit Sub
            End If
        End If
        ' Reached after a cancelled pick, a path off the surface, or a profile that was not drawn.
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    Private Sub ProCls_Click(sender As Object, e As EventArgs) Handles ProCls.Click

        Me.Close()

    End Sub

End Class
