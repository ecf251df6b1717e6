Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Samples objects along the sample lines of an alignment: where a sample line crosses a chosen
''' curve in plan, a section point at the curve's elevation there, described by the curve's
''' name (its layer without one). The section gets the given name.
''' </summary>
Partial Public Class SecSampleObjects

#Region " Class Members "

    ''' <summary>
    ''' Filled by ObjSel_Click, and each successful selection replaces it; Accept_Click refuses to
    ''' run while it is empty.
    ''' </summary>
    Dim ObjLst As New List(Of ObjectId)
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SecIntObj"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    ''' <summary>
    ''' Each sample line becomes a temporary line at Z 0 between its ends, which is crossed in plan
    ''' with each chosen curve, also flattened; each crossing gives one section point at the real
    ''' curve's elevation.
    ''' </summary>
    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        ' Needs an alignment, at least one selected object, and a section name that
        ' GenStrings.IsInvalid does not reject.
        If AliLst.SelectedIndex = -1 OrElse ObjLst.Count = 0 OrElse GenStrings.IsInvalid(SecNam.Text) Then
            EchoString(ActEdt, "DS> Choose an alignment with sample lines and objects and give a section name", True)
            Exit Sub
        End If
        Dim SecCnt As Integer = 0, PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each SmpDat As SecCmdUtils.SampleData In SecCmdUtils.SampleLines(AliLst.Text)
                Dim SecLst As New List(Of SecCmdUtils.SecPoint)
                ' Both ends are flattened so the crossing is found in plan whatever their heights;
                ' the line is never added to the database and is disposed after each sample line.
                Using CutLin As New Line(SupExtPoint3d.Flattened(SmpDat.BegPnt, 0), SupExtPoint3d.Flattened(SmpDat.EndPnt, 0))
                    For Each ObjOid As ObjectId In ObjLst
                        Dim ObjCrv As Curve = ObjOid.GetObject(OpenMode.ForRead)
                        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(ObjCrv, "DSMW_XDATA")
                        ' The description is the NAME entry of the curve's DSMW_XDATA extended
                        ' data when there is one, otherwise the curve's layer.
                        Dim DesStr As String = If(XdaDic.ContainsKey("NAME"), XdaDic("NAME"), ObjCrv.Layer)
                        ' * Crossed in plan; the point of the curve above the crossing
                        Using FltCrv As Curve = SupExtCurve.Flattened(ObjCrv)
                            Dim IntCol As New Point3dCollection
                            ' OnBothOperands keeps only crossings that lie on both the sample line
                            ' and the curve, so a curve passing beyond the line's ends adds
                            ' nothing, and a curve crossing twice adds two points.
                            CutLin.IntersectWith(FltCrv, Intersect.OnBothOperands, IntCol, IntPtr.Zero, IntPtr.Zero)
                            For Each IntPnt As Point3d In IntCol
                                ' Projecting along the Z axis finds the 3D curve's point straight
                                ' above or below the plan crossing, which supplies the elevation.
                                Dim CrvPnt As Point3d = ObjCrv.GetClosestPointTo(IntPnt, Vector3d.ZAxis, False)
                                Dim DstVal As Double
                                ' DstVal is not used here, since the crossing already lies on the
                                ' sample line in plan.
                                SecLst.Add(New SecCmdUtils.SecPoint With {.OfsVal = SecCmdUtils.OffsetOf(SmpDat, CrvPnt, DstVal), .ElvVal = CrvPnt.Z, .DesStr = DesStr})
                            Next
                        End Using
                    Next
                End Using
                ' One crossing is enough for a section here, unlike the surface and LAS samplers,
                ' which need two points.
                If SecLst.Count = 0 Then Continue For
                ' Points go in the order of the selected objects, then of their crossings, not by
                ' offset.
                SecCmdUtils.SectionSet(SmpDat.SmpOid, SecNam.Text, SecLst)
                SecCnt += 1
                PntCnt += SecLst.Count
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Sections Sampled: " & SecCnt & "  Points: " & PntCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub ObjSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObjSel.Click
        FormHide(ActEdt, Me, False)
        ' The filter admits only lines, arcs and both kinds of polyline, by DXF entity name.
        Dim SelFlt As New Bricscad.EditorInput.SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, "LINE,ARC,LWPOLYLINE,POLYLINE")})
        ActEdt.WriteMessage(vbLf & "DS> Select Objects ...")
        Dim SelRes As Bricscad.EditorInput.PromptSelectionResult = ActEdt.GetSelection(SelFlt)
        ' A cancelled or empty selection keeps the previously selected objects.
        If SelRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            ObjLst = SelRes.Value.GetObjectIds.ToList
            ObjStr.Text = ObjLst.Count & " Objects"
        End If
        ' The form comes back whether or not the selection succeeded.
        FormShow(ActEdt, Me, False)
    End Sub

    ''' <summary>
    ''' Only the section name is saved; the selected objects are chosen again each time the form
    ''' opens.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SecNam", SecNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        SecNam.Text = RegGetValue("TaltaZa", ObjKey, "SecNam", "OBJECTS")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Only alignments that already have sample lines are listed, since only those can be
            ' sampled.
            AliLst.Items.AddRange(SecCmdUtils.SampleAlignments.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
