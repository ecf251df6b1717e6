' Groups the points of a chosen point group into clusters, works out one merged position,
' elevation and description for each cluster from the option buttons, and lists the proposed
' result in WrkGrd. Accept_Click then either adds one new point per cluster, or changes the kept
' point (rows flagged "C") and deletes the other members (rows flagged "X"). Nearly every option
' or radius change reruns GrpLst_SelectedIndexChanged, which rebuilds TotLst and the whole grid,
' so the grid always matches the current settings. Accept depends on that rebuild, because it
' finds points through the ObjectIds stored in the cell tags and through TotLst. The search radius
' is saved under ObjKey when the form closes and read back when it loads.
#Region "Imports"

Imports DotNetSupp
Imports Teigha
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

#End Region

Partial Public Class PntEditClusters
#Region "Declarations"

    ''' <summary>
    ''' Holds every point of the selected group and is refilled on each rebuild. Accept_Click finds
    ''' the point to change in this list by ObjectId, so it must come from the same rebuild as the
    ''' grid rows.
    ''' </summary>
    Private TotLst As List(Of SurveyPoint)
    ''' <summary>
    ''' Key for the saved settings and for the help topic.
    ''' </summary>
    Private ObjKey As String = "PntEdtClu"

#End Region


#Region "Form Control"

    ''' <summary>
    ''' The grid columns are used as follows: 0 is the action flag with the ObjectId in its Tag, 1
    ''' is the point number, 2-4 are the old N/E/Z, 5-7 the new N/E/Z, 8-10 the azimuth, distance
    ''' and elevation change, and 11 the description.
    ''' </summary>
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If WrkGrd.Rows.Count > 0 Then
            Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
                With WrkGrd
                    For Inx As Integer = 0 To .RowCount - 1
                        ' In new-point mode each row is one cluster, and column 1 already holds
                        ' the next free number that was given out during the rebuild.
                        If PntNew.Checked Then
                            Dim NewPnt As New SurveyPoint
                            NewPnt.Point = .Item(1, Inx).Value
                            NewPnt.Northing = .Item(5, Inx).Value
                            NewPnt.Easting = .Item(6, Inx).Value
                            NewPnt.Elevation = .Item(7, Inx).Value
                            NewPnt.RawDescription = .Item(11, Inx).Value
                            NewPnt.FullDescription = .Item(11, Inx).Value
                            Dim NewLst As New List(Of SurveyPoint)({NewPnt})
                            ' A failure is only reported when Add returns fewer points than it was
                            ' given. The loop still goes on with the remaining rows.
                            If TaltaZa.Points.Add(NewLst, True, "").Count < NewLst.Count Then
                                'Error Adding Point
                                EchoString(ActEdt, "DS> Error Adding Point [" & NewPnt.Point & "]", True)
                            End If
                        Else
                            Dim PointId As ObjectId = .Item(0, Inx).Tag
                            Select Case CStr(.Item(0, Inx).Value)
                                Case "C"
                                    Dim UpdPnt As SurveyPoint = TotLst(TaltaZa.PointList.IndexOf(TotLst, PointId))
                                    UpdPnt.Northing = .Item(5, Inx).Value
                                    UpdPnt.Easting = .Item(6, Inx).Value
                                    UpdPnt.Elevation = .Item(7, Inx).Value
                                    UpdPnt.RawDescription = .Item(11, Inx).Value
                                    UpdPnt.FullDescription = .Item(11, Inx).Value
                                    TaltaZa.Points.Update(UpdPnt)
                                ' "X" rows are the cluster members that were not kept.
                                Case "X"
                                    Points.Delete(PointId)
                            End Select
                        End If
                    Next
                End With
                ' All adds, updates and deletes are committed together before the form closes.
                Trans.Commit()
            End Using
            Me.Close()
        Else
            MsgBox("Nothing to Process", MsgBoxStyle.Exclamation, Me.Text)
        End If
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Columns 2-4 and 8-10 (old coordinates and the change from old to new) are filled with blanks
    ''' for new points, so they are hidden in new-point mode.
    ''' </summary>
    Private Sub ColumnShow()
        For Each Inx As Integer In New List(Of Integer)({2, 3, 4, 8, 9, 10})
            If PntNew.Checked Then
                WrkGrd.Columns(Inx).Visible = False
            Else
                WrkGrd.Columns(Inx).Visible = True
            End If
        Next
    End Sub

    Private Sub DesMat_CheckedChanged(sender As Object, e As EventArgs) Handles DesMat.CheckedChanged
        GrpLst_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub FndRad_Validated(sender As Object, e As EventArgs) Handles FndRad.Validated
        GrpLst_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clustering is greedy. The first remaining point becomes the seed, every remaining point
    ''' closer to the seed than the radius joins it, and those points leave the pool. Distances are
    ''' measured from the seed, not between members. With a radius of 1.0, points 0.8 away on
    ''' opposite sides of the seed both join, even though they are 1.6 apart. Clusters with a single
    ''' point produce no rows.
    ''' </summary>
    Private Sub GrpLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GrpLst.SelectedIndexChanged
        Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
            '*** Get Point List
            TotLst = TaltaZa.Points.GetGroup(GrpLst.Text)
            ' A copy is taken so that removing clustered points does not shrink TotLst, which
            ' Accept still needs.
            Dim LocLst As New List(Of SurveyPoint)(TotLst.ToArray)
            WrkGrd.Rows.Clear()
            If LocLst.Count > 0 Then
                WrkGrd.SuspendLayout()
                '*** Set Next Point
                Dim NxtPnt As Integer = Points.GetNext
                '*** Sort by Catagorize
                Dim TmpLst As New List(Of SurveyPoint)
                ' A radius of zero or less means no distance passes the strict "<" test, so no
                ' clusters form.
                Dim TmpRad As Double = ToDouble(FndRad.Text)
                Cursor = Cursors.WaitCursor : DoEvents
                ' The loop stops when one point is left, because a single point cannot form a
                ' cluster.
                While LocLst.Count > 1
                    TmpLst.Clear() : TmpLst.Add(LocLst(0)) : LocLst.Remove(TmpLst(0))
                    '*** Find All Points Within Radius
                    Dim TmpRem As New List(Of SurveyPoint)
                    Dim TmpLoc As Point3d = TmpLst(0).Location
                    For Each Item As SurveyPoint In LocLst
                        Dim Valid As Boolean = True
                        ' With DesMat on, only points whose description matches the seed's,
                        ' ignoring case, can join.
                        If DesMat.Checked Then If Not Item.FullDescription.ToUpper() = TmpLst(0).FullDescription.ToUpper() Then Valid = False
                        If Valid AndAlso Distance(TmpLoc, Item.Location, False) < TmpRad Then
                            TmpLst.Add(Item) : TmpRem.Add(Item)
                        End If
                    Next
                    ' Points are removed after the scan because removing them from LocLst inside
                    ' its own For Each would throw.
                    If TmpRem.Count > 0 Then For Each Item As SurveyPoint In TmpRem : LocLst.Remove(Item) : Next
                    '*** Add Update Row
                    If TmpLst.Count > 1 Then
                        '*** Update Description
                        Dim TmpDes As String = ""
                        ' The lowest and highest point numbers are looked up to give their
                        ' positions inside TmpLst. These indexes choose the kept point and the
                        ' sources for "lowest/highest" description, coordinates and elevation.
                        Dim LowPnt As Integer = TaltaZa.PointList.IndexOf(TmpLst, CStr(TaltaZa.PointList.LowNumber(TmpLst)))
                        Dim HghPnt As Integer = TaltaZa.PointList.IndexOf(TmpLst, CStr(TaltaZa.PointList.HighNumber(TmpLst)))
                        Dim NewPnt As Integer = IIf(PntLow.Checked, LowPnt, HghPnt)
                        If DesCmb.Checked Then
                            For Each Item As SurveyPoint In TmpLst
                                Dim TmpItm As String = Item.FullDescription.Trim
                                ' This is a substring test. For example, "EP", "EP", "CURB" gives
                                ' "EP CURB", but "TREE" is also skipped when "TREES" is already
                                ' present.
                                If Not TmpDes.Contains(TmpItm) Then
                                    TmpDes &= IIf(TmpDes.Length > 0, " ", "")
                                    TmpDes &= Item.FullDescription.Trim
                                End If
                            Next
                        Else
                            If DesLon.Checked Then
                                TmpDes = TmpLst(LowPnt).FullDescription
                            Else
                                TmpDes = TmpLst(HghPnt).FullDescription
                            End If
                        End If
                        '*** Update Coordinates and Elevation
                        Dim TmpExt As New Extents3D(TmpLst(0).Location, TmpLst(0).Location)
                        For Each Item As SurveyPoint In TmpLst : TmpExt.AddPoint(Item.Location) : Next
                        ' Only TmpExt is passed in, so this centre depends on the cluster's
                        ' extreme coordinates alone. Adding interior points does not move it.
                        Dim CtrPnt As Point3D = SupExtExtents3d.Center(TmpExt)
                        ' If none of the coordinate options is checked, ActPnt stays at the
                        ' default origin.
                        Dim ActPnt As New Point3D
                        If CrdAvg.Checked Then
                            ActPnt = CtrPnt
                        ElseIf CrdLon.Checked Then
                            ActPnt = TmpLst(LowPnt).Location
                        ElseIf CrdHin.Checked Then
                            ActPnt = TmpLst(HghPnt).Location
                        ElseIf CrdLov.Checked Then
                            ' MinPoint and MaxPoint take each axis separately, so the result need
                            ' not be any actual member's location.
                            ActPnt = TmpExt.MinPoint
                        ElseIf CrdHiv.Checked Then
                            ActPnt = TmpExt.MaxPoint
                        End If
                        '*** Update Elevation
                        If ElvAvg.Checked Then
                            ' The elevation option is applied on its own terms and replaces the Z
                            ' of whichever position was chosen above.
                            SupExtPoint3d.SetElevAbsolute(ActPnt, CtrPnt.Z)
                        ElseIf ElvLon.Checked Then
                            SupExtPoint3d.SetElevAbsolute(ActPnt, TmpLst(LowPnt).Location.Z)
                        ElseIf ElvHin.Checked Then
                            SupExtPoint3d.SetElevAbsolute(ActPnt, TmpLst(HghPnt).Location.Z)
                        ElseIf ElvLov.Checked Then
                            SupExtPoint3d.SetElevAbsolute(ActPnt, TmpExt.MinPoint.Z)
                        ElseIf ElvHiv.Checked Then
                            SupExtPoint3d.SetElevAbsolute(ActPnt, TmpExt.MaxPoint.Z)
                        End If
                        '*** Add New Row (if Point)
                        If PntNew.Checked Then
                            ' Numbers are handed out one after another per cluster. They are not
                            ' reserved until Accept adds the points.
                            Dim NewNum As Integer = NxtPnt
                            WrkGrd.Rows.Add("A", NewNum.ToString, "", "", "", ActPnt.Y, ActPnt.X, ActPnt.Z, "", "", "", TmpDes)
                            NxtPnt += 1
                        Else
                            '*** Add Rows for all other Values
                            For Inx As Integer = 0 To TmpLst.Count - 1
                                Dim TmpInf As SurveyPoint = TmpLst(Inx)
                                Dim PntLoc As Point3d = TmpInf.Location
                                ' Points with non-numeric numbers get no row, so Accept leaves
                                ' them unchanged and does not delete them.
                                If IsNumeric(TmpInf.Point) Then
                                    ' The kept point's row shows the azimuth, horizontal distance
                                    ' and elevation change from its old location to the merged
                                    ' one.
                                    If Inx = NewPnt Then
                                        '*** New Point
                                        Dim AzmVal As String = FmtDmsAng(Azimuth(PntLoc, ActPnt), 0)
                                        Dim DisVal As Double = Distance(PntLoc, ActPnt, False)
                                        Dim ElvVal As Double = ActPnt.Z - PntLoc.Z
                                        WrkGrd.Rows.Add("C", TmpInf.Point, PntLoc.Y, PntLoc.X, PntLoc.Z, ActPnt.Y, ActPnt.X, ActPnt.Z, AzmVal, DisVal, ElvVal, TmpDes)
                                    Else
                                        '*** Old Point / Remove Info
                                        WrkGrd.Rows.Add("X", TmpInf.Point, PntLoc.Y, PntLoc.X, PntLoc.Z, "", "", "", "", "", "", TmpDes)
                                        ' The whole row is shown in red to mark it for deletion.
                                        For CellNum As Integer = 0 To WrkGrd.Columns.Count - 1
                                            WrkGrd.Item(CellNum, WrkGrd.RowCount - 1).Style.ForeColor = Color.Red
                                        Next
                                    End If
                                    WrkGrd.Item(0, WrkGrd.RowCount - 1).Tag = TmpInf.ObjectId
                                End If
                            Next
                        End If
                    End If
                End While
                Cursor = Cursors.Default : DoEvents
            End If
            ' Clearing the current cell leaves no row selected after the rebuild.
            WrkGrd.CurrentCell = Nothing
            WrkGrd.ResumeLayout()
            Trans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The form is hidden while GroupMakeTemp runs and shown again afterwards. On success the
    ''' temporary group is added if it is missing and then selected, which triggers a rebuild.
    ''' </summary>
    Private Sub GrpTmp_Click(sender As Object, e As EventArgs) Handles GrpTmp.Click
        FormHide(ActEdt, Me, False)
        Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
            If Points.GroupMakeTemp Then
                GrpLst.CheckAdd("TempPointGroup")
                GrpLst.Text = "TempPointGroup"
            End If
            Trans.Commit()
        End Using
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only the radius is kept between sessions. The option buttons start from their designer
        ' defaults.
        RegPutValue("TaltaZa", ObjKey, "FndRad", FndRad.Text)
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '*** Set Dark / Light Mode
        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)
        '*** Check Version
        If Not System.Diagnostics.Debugger.IsAttached Then Text = My.Application.Info.ProductName & " " & Text
        '*** Get Default Variables
        FndRad.Text = RegGetValue("TaltaZa", ObjKey, "FndRad", "1.0")
        '*** Load Group List
        Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Accept is enabled only when at least one group exists. Selecting index 0 fires
            ' SelectedIndexChanged and builds the first grid.
            Dim GrpNam As List(Of String) = TaltaZa.Points.GroupNames
            If GrpNam.Count > 0 Then
                GrpLst.Items.AddRange(GrpNam.ToArray)
                PntGrp.Items.AddRange(GrpNam.ToArray)
                GrpLst.SelectedIndex = 0
                Accept.Enabled = True
            End If
        End Using
    End Sub
    ''' <summary>
    ''' This one handler rebuilds the grid on any option change. PntNew, PntLow and PntHgh also have
    ''' their own handlers for column visibility, and both handlers run.
    ''' </summary>
    Private Sub ParametersChanged(sender As Object, e As EventArgs) Handles PntLow.CheckedChanged, PntHgh.CheckedChanged, PntNew.CheckedChanged, DesCmb.CheckedChanged,
            CrdAvg.CheckedChanged, CrdLon.CheckedChanged, CrdHin.CheckedChanged, CrdHiv.CheckedChanged, CrdLov.CheckedChanged,
            ElvAvg.CheckedChanged, ElvLon.CheckedChanged, ElvHin.CheckedChanged, ElvHiv.CheckedChanged, ElvLov.CheckedChanged, DesHin.CheckedChanged, DesLon.CheckedChanged
        GrpLst_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Column visibility depends only on PntNew.Checked.
    ''' </summary>
    Private Sub PntNew_CheckedChanged(sender As Object, e As EventArgs) Handles PntNew.CheckedChanged
        ColumnShow()
    End Sub

    Private Sub PntLow_CheckedChanged(sender As Object, e As EventArgs) Handles PntLow.CheckedChanged
        ColumnShow()
    End Sub

    Private Sub PntHgh_CheckedChanged(sender As Object, e As EventArgs) Handles PntHgh.CheckedChanged
        ColumnShow()
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt, ObjKey)
    End Sub


#End Region

#Region "Toolbar Events"

    ''' <summary>
    ''' Each toolbar button exports the grid as it is currently shown, including the flags and the
    ''' red "X" rows.
    ''' </summary>
    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        SendToClipboard(WrkGrd)
    End Sub

    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        SendToExcel(WrkGrd, False)
    End Sub

    Private Sub TbrPrt_Click(sender As Object, e As EventArgs) Handles TbrPrt.Click
        SendToBrowser(WrkGrd)
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        SendToFile(WrkGrd)
    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click
        SendToTable(WrkGrd)
    End Sub

    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        SendToWord(WrkGrd, False)
    End Sub

#End Region

End Class
