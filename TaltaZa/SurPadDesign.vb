Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' A level pad on a closed outline with side slopes run out from it (each square to its side)
''' until they meet the ground surface: up at the cut slope where the ground lies above
''' the pad, down at the fill slope where it lies below. The pad and its daylight line make a
''' new surface; the daylight line is drawn, and cut and fill against the ground are reported.
''' </summary>
Partial Public Class SurPadDesign

#Region " Class Members "

    ''' <summary>Pad outline vertices in plan, empty when none is selected</summary>
    Dim PadLst As New List(Of Point3d)
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurPadDes"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim ElvVal As Double = GenStrings.ToDouble(PadElv.Text)
        Dim CutVal As Double = GenStrings.ToDouble(CutSlp.Text), FilVal As Double = GenStrings.ToDouble(FilSlp.Text)
        If PadLst.Count < 3 Then
            EchoString(ActEdt, "DS> No Pad Outline Selected!", True)
            Exit Sub
        End If
        If CutVal <= 0 OrElse FilVal <= 0 Then
            EchoString(ActEdt, "DS> Slopes Must Be Greater Than Zero!", True)
            Exit Sub
        End If
        If GenStrings.IsInvalid(NewNam.Text) Then
            EchoString(ActEdt, "DS> Surface Name Missing!", True)
            Exit Sub
        End If
        Dim GrdTin As TinSurface
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            GrdTin = SurFormUtils.SurfaceTin(SurNam.Text)
        End Using
        Dim PadPts As List(Of Point3d) = PadLst.Select(Function(CurPnt) New Point3d(CurPnt.X, CurPnt.Y, ElvVal)).ToList
        Dim DayPts As List(Of Point3d) = Daylight(GrdTin, PadPts, CutVal, FilVal)
        If DayPts.Count < PadPts.Count Then
            EchoString(ActEdt, "DS> Side Slopes Do Not Meet the Surface!", True)
            Exit Sub
        End If
        ' * The pad surface: the pad as break lines, the daylight line around it
        Dim PadTin As New TinSurface
        PadTin.Name = NewNam.Text.Trim
        PadTin.SetPoints(New List(Of Point3d)(DayPts))
        PadTin.BreakLines = New List(Of List(Of Point3d)) From {PadPts.Concat({PadPts(0)}).ToList, DayPts.Concat({DayPts(0)}).ToList}
        PadTin.Build(True)
        Dim CutVol As Double, FilVol As Double, AreVal As Double
        SurVolumes.Calculate(GrdTin.Triangles(0.0), PadTin.Triangles(0.0), 0, DayPts, CutVol, FilVol, AreVal)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SurFormUtils.AddPoly3d(ActTrn, DayPts, True, PadTin.Name & "-DAY")
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Pad [" & PadTin.Name & "] at " & ElvVal.ToString("0.000") & ": Cut: " & CutVol.ToString("0.000") &
                   ", Fill: " & FilVol.ToString("0.000") & ", Area: " & AreVal.ToString("0.000"), True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PadElv", PadElv.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CutSlp", CutSlp.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilSlp", FilSlp.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "NewNam", NewNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        PadElv.Text = RegGetValue("TaltaZa", ObjKey, "PadElv", "0.0")
        CutSlp.Text = RegGetValue("TaltaZa", ObjKey, "CutSlp", "2.0")
        FilSlp.Text = RegGetValue("TaltaZa", ObjKey, "FilSlp", "3.0")
        NewNam.Text = RegGetValue("TaltaZa", ObjKey, "NewNam", "PAD")

        ' With no surfaces there is nothing to daylight to, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

    Private Sub SelPad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelPad.Click
        ' The dialog steps aside so the user can pick in the drawing.
        FormHide(ActEdt, Me, False)
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(New PromptEntityOptions(vbLf & "DS> Select Closed Pad Outline: "))
        If EntRes.Status = PromptStatus.OK Then
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim PadCrv As Curve = TryCast(EntRes.ObjectId.GetObject(OpenMode.ForRead), Curve)
                If PadCrv IsNot Nothing AndAlso PadCrv.Closed Then
                    PadLst = SupExtCurve.DeCurved(PadCrv)
                    ' * A repeated closing vertex is dropped
                    If PadLst.Count > 1 AndAlso SupExtPoint3d.FuzzEquals(PadLst.First, PadLst.Last, True) Then PadLst.RemoveAt(PadLst.Count - 1)
                    PadStr.Text = "(" & PadLst.Count.ToString & ") Vertices"
                Else
                    EchoString(ActEdt, "DS> Outline Not Closed!", True)
                End If
            End Using
        End If
        FormShow(ActEdt, Me, False)
    End Sub

#End Region ' AutoCAD Procedures

#Region " Design Procedures "

    ''' <summary>
    ''' The daylight points of a pad: from each pad corner out along the line where the side slopes
    ''' of its two sides meet (rising 1 in CutVal over cut, falling 1 in FilVal over fill, square to
    ''' each side), where that line meets the ground; corners whose line leaves the surface first give none.
    ''' </summary>
    Friend Shared Function Daylight(GrdTin As TinSurface, PadPts As List(Of Point3d), CutVal As Double, FilVal As Double) As List(Of Point3d)
        Daylight = New List(Of Point3d)
        ' * The outward side of the outline: right of its sides when it runs counter-clockwise
        Dim SidSgn As Integer = Math.Sign(PadPts.Select(Function(CurPnt, PntIdx) CurPnt.X * PadPts((PntIdx + 1) Mod PadPts.Count).Y - PadPts((PntIdx + 1) Mod PadPts.Count).X * CurPnt.Y).Sum)
        Dim SurExt As Extents3d = TriangleList.Extents(GrdTin.Triangles(0.0))
        Dim MaxDst As Double = SurExt.MinPoint.DistanceTo(SurExt.MaxPoint)
        For PadIdx As Integer = 0 To PadPts.Count - 1
            Dim PadPnt As Point3d = PadPts(PadIdx)
            Dim GrdElv As Double = GrdTin.ElevationAt(PadPnt)
            If GrdElv = Surfaces.OffSur Then Continue For
            ' * The side slopes meet midway between the sides' outward squares, rising there slower by its cosine to each
            Dim PrvVec As Vector3d = PadPnt - PadPts((PadIdx + PadPts.Count - 1) Mod PadPts.Count), NxtVec As Vector3d = PadPts((PadIdx + 1) Mod PadPts.Count) - PadPnt
            Dim PrvNrm As Vector3d = New Vector3d(PrvVec.Y, -PrvVec.X, 0).GetNormal * SidSgn, NxtNrm As Vector3d = New Vector3d(NxtVec.Y, -NxtVec.X, 0).GetNormal * SidSgn
            Dim OutVec As Vector3d = (PrvNrm + NxtNrm).GetNormal
            Dim SlpVal As Double = If(GrdElv > PadPnt.Z, 1 / CutVal, -1 / FilVal) * OutVec.DotProduct(NxtNrm)
            ' * The gap (slope line less ground) changes sign at the daylight point: step out, then halve
            Dim GapAt = Function(DstVal As Double) As Double
                            Dim GrdZ As Double = GrdTin.ElevationAt(PadPnt + OutVec * DstVal)
                            If GrdZ = Surfaces.OffSur Then Return Double.NaN
                            Return PadPnt.Z + SlpVal * DstVal - GrdZ
                        End Function
            Dim BegGap As Double = PadPnt.Z - GrdElv, BegDst As Double = 0, StpDst As Double = MaxDst / 1000
            Dim EndDst As Double = -1
            For DstVal As Double = StpDst To MaxDst Step StpDst
                Dim CurGap As Double = GapAt(DstVal)
                If Double.IsNaN(CurGap) Then Exit For
                If Math.Sign(CurGap) <> Math.Sign(BegGap) OrElse CurGap = 0 Then EndDst = DstVal : Exit For
                BegDst = DstVal
            Next
            If EndDst < 0 Then Continue For
            For HlvIdx As Integer = 1 To 50
                Dim MidDst As Double = (BegDst + EndDst) / 2
                If Math.Sign(GapAt(MidDst)) = Math.Sign(BegGap) Then BegDst = MidDst Else EndDst = MidDst
            Next
            Dim DayPnt As Point3d = PadPnt + OutVec * EndDst
            Daylight.Add(New Point3d(DayPnt.X, DayPnt.Y, GrdTin.ElevationAt(DayPnt)))
        Next
    End Function

#End Region ' Design Procedures

End Class
