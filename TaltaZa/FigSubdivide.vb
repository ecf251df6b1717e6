Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' Splits the area of a closed figure into parts by parallel cut lines at a given azimuth: either
''' a count of equal parts or parts of a given area (the last part takes what is left). Each part
''' is drawn as a closed polyline with the figure's properties.
''' </summary>
Public Class FigSubdivide

    ''' <summary>
    ''' Registry subkey under which the division settings are kept between sessions.
    ''' </summary>
    Private ObjKey As String = "FigSubDiv"
    ''' <summary>
    ''' Set by SelObj only when a closed curve is picked; Accept refuses to run while it is still
    ''' Null.
    ''' </summary>
    Private BasOid As ObjectId = ObjectId.Null

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        DivNum.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "DivNum", True)
        ' Only DivNum is stored, so the area option is restored as its opposite.
        DivAre.Checked = Not DivNum.Checked
        CntVal.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "CntVal", "4")
        AreVal.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "AreVal", "43560.0")
        CutAzi.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "CutAzi", "0.0")

    End Sub

    ''' <summary>
    ''' The texts are saved as typed; they are checked only when Accept parses them.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DivNum", DivNum.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CntVal", CntVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "AreVal", AreVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CutAzi", CutAzi.Text)

    End Sub

    Private Sub SelObj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelObj.Click

        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Figure: ")
        EntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
        ' Passing False allows any class derived from Curve, not just Curve itself.
        EntOpt.AddAllowedClass(GetType(Curve), False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status = PromptStatus.OK Then
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim CurEnt As Entity = ActTrn.GetObject(EntRes.ObjectId, OpenMode.ForRead)
                ' An open figure is refused and BasOid keeps whatever figure was picked before.
                If SupExtEntity.IsClosed(CurEnt) Then
                    BasOid = EntRes.ObjectId
                    ResStr.Text = "Area: " & Vertex3dList.Area(GenFigures.GetData(CurEnt)).ToString("N4")
                Else
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Selected Figure is Not Closed !!!", True)
                End If
                ActTrn.Commit()
            End Using
        End If
        SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

    End Sub

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click

        Dim CntNum As Integer, AreNum As Double, AziNum As Double
        ' Besides the figure and the azimuth, only the input of the chosen mode is checked: a
        ' count of at least 1 or an area above zero.
        If BasOid.IsNull OrElse Not Double.TryParse(CutAzi.Text, AziNum) OrElse
            (DivNum.Checked AndAlso (Not Integer.TryParse(CntVal.Text, CntNum) OrElse CntNum < 1)) OrElse
            (DivAre.Checked AndAlso (Not Double.TryParse(AreVal.Text, AreNum) OrElse AreNum <= 0)) Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Select a Closed Figure and Enter the Division !!!", True)
            Exit Sub
        End If

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim CurEnt As Entity = ActTrn.GetObject(BasOid, OpenMode.ForRead)
            Dim PntLst As New List(Of Point3d)
            ' Only vertex points are taken, so every side, arcs included, is handled as a straight
            ' chord in the cuts and in the parts.
            For Each CurVtx As Vertex3d In GenFigures.GetData(CurEnt) : PntLst.Add(CurVtx.Point) : Next
            ' * Cut lines run along the azimuth; positions are measured square to them (to the right)
            Dim AziRad As Double = AziNum * Math.PI / 180.0
            ' NrmVec is the cut direction turned a quarter to the right: azimuth 0 gives (1, 0),
            ' so positions are X values and parts run west to east; azimuth 90 gives (0, -1), so
            ' parts run north to south.
            Dim NrmVec As New Vector2d(Math.Cos(AziRad), -Math.Sin(AziRad))
            ' The span of the vertex positions along NrmVec; a strip from MinPos to MaxPos holds
            ' the whole figure.
            Dim MinPos As Double = Double.MaxValue, MaxPos As Double = Double.MinValue
            For Each CurPnt As Point3d In PntLst
                MinPos = Math.Min(MinPos, CurPnt.X * NrmVec.X + CurPnt.Y * NrmVec.Y)
                MaxPos = Math.Max(MaxPos, CurPnt.X * NrmVec.X + CurPnt.Y * NrmVec.Y)
            Next
            ' The total is measured with the same clip and shoelace as the parts, so the cut
            ' targets and the part areas agree.
            Dim TotAre As Double = PartArea(StripPart(PntLst, NrmVec, MinPos, MaxPos))
            ' * By area: as many whole parts as fit, e.g. 5000 in parts of 1500 gives 1500, 1500, 1500, 500
            If DivAre.Checked Then CntNum = CInt(Math.Ceiling(TotAre / AreNum - 0.000001)) Else AreNum = TotAre / CntNum
            ' CutLst ends up with CntNum + 1 positions, and part i lies between CutLst(i) and
            ' CutLst(i + 1).
            Dim CutLst As New List(Of Double) From {MinPos}
            For CutIdx As Integer = 1 To CntNum - 1
                ' * Bisection on the cut position: the area before it grows with the position
                Dim LowPos As Double = MinPos, HigPos As Double = MaxPos
                ' Each cut is searched afresh over the whole span against the running total AreNum
                ' * CutIdx, so errors do not pile up; 100 halvings shrink the span by 2^100. In
                ' area mode there is no cut after the last target, so the last part takes the
                ' remainder.
                For IntCnt As Integer = 1 To 100
                    Dim MidPos As Double = (LowPos + HigPos) / 2.0
                    If PartArea(StripPart(PntLst, NrmVec, MinPos, MidPos)) < AreNum * CutIdx Then LowPos = MidPos Else HigPos = MidPos
                Next
                CutLst.Add((LowPos + HigPos) / 2.0)
            Next
            CutLst.Add(MaxPos)

            ' The parts go into the same block table record that owns the figure.
            Dim OwnBtr As BlockTableRecord = ActTrn.GetObject(CurEnt.OwnerId, OpenMode.ForWrite)
            For PrtIdx As Integer = 0 To CntNum - 1
                Dim PrtLst As List(Of Point3d) = StripPart(PntLst, NrmVec, CutLst(PrtIdx), CutLst(PrtIdx + 1))
                ' A strip that clips to fewer than three points is skipped, but PrtIdx still
                ' advances, so the echoed part numbers can have a gap.
                If PrtLst.Count < 3 Then Continue For
                Dim PrtPln As New Polyline()
                For VtxIdx As Integer = 0 To PrtLst.Count - 1
                    PrtPln.AddVertexAt(VtxIdx, New Point2d(PrtLst(VtxIdx).X, PrtLst(VtxIdx).Y), 0, 0, 0)
                Next
                PrtPln.Closed = True
                PrtPln.SetPropertiesFrom(CurEnt)
                ' A light-weight polyline has a single elevation, so it takes the Z of the
                ' figure's first vertex and the clipped Z values are dropped.
                PrtPln.Elevation = PntLst(0).Z
                OwnBtr.AppendEntity(PrtPln)
                ActTrn.AddNewlyCreatedDBObject(PrtPln, True)
                ' The area echoed is that of the clipped polygon, so it shows how close the
                ' bisection came to the target.
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Part " & (PrtIdx + 1).ToString & " Area: " & PartArea(PrtLst).ToString("0.0000"), True)
            Next
            ActTrn.Commit()
        End Using

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>Return the piece of a polygon between two lines square to NrmVec at positions LowPos and HigPos</summary>
    Private Function StripPart(PntLst As List(Of Point3d), NrmVec As Vector2d, LowPos As Double, HigPos As Double) As List(Of Point3d)
        ' The first clip keeps positions at or above LowPos; the second, with the normal and the
        ' limit negated, keeps -position >= -HigPos, which means position <= HigPos.
        Return HalfPlane(HalfPlane(PntLst, NrmVec, LowPos), New Vector2d(-NrmVec.X, -NrmVec.Y), -HigPos)
    End Function

    ''' <summary>Clip a polygon to the side of a line where the position along NrmVec is at least LimPos</summary>
    Private Function HalfPlane(PntLst As List(Of Point3d), NrmVec As Vector2d, LimPos As Double) As List(Of Point3d)
        HalfPlane = New List(Of Point3d)
        ' This is one pass of Sutherland–Hodgman clipping: each edge runs to the next point,
        ' wrapping to the first, and the output stays in the polygon's order. An empty list gives
        ' an empty result.
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim CurPnt As Point3d = PntLst(PntIdx), NxtPnt As Point3d = PntLst((PntIdx + 1) Mod PntLst.Count)
            ' NrmVec is built from a cosine and a sine, so it has unit length and these are signed
            ' distances from the cut line.
            Dim CurPos As Double = CurPnt.X * NrmVec.X + CurPnt.Y * NrmVec.Y - LimPos
            Dim NxtPos As Double = NxtPnt.X * NrmVec.X + NxtPnt.Y * NrmVec.Y - LimPos
            If CurPos >= 0 Then HalfPlane.Add(CurPnt)
            ' * The edge crosses the line: add the crossing point
            If (CurPos >= 0) <> (NxtPos >= 0) Then
                ' The fraction of the way to the crossing: CurPos 2 and NxtPos -3 give 2 / 5 =
                ' 0.4. The signs differ, so the divisor is never zero, and Z is interpolated along
                ' with X and Y.
                Dim FacVal As Double = CurPos / (CurPos - NxtPos)
                HalfPlane.Add(CurPnt + (NxtPnt - CurPnt) * FacVal)
            End If
        Next
    End Function

    ''' <summary>Return the plan area of a polygon (shoelace)</summary>
    Private Function PartArea(PntLst As List(Of Point3d)) As Double
        ' Shoelace sum: the square (0,0), (2,0), (2,2), (0,2) gives 0 + 4 + 4 + 0 = 8, so an area
        ' of 4. Abs makes the result the same for either winding, and an empty list gives 0.
        Dim SumVal As Double = 0
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim NxtPnt As Point3d = PntLst((PntIdx + 1) Mod PntLst.Count)
            SumVal += PntLst(PntIdx).X * NxtPnt.Y - NxtPnt.X * PntLst(PntIdx).Y
        Next
        Return Math.Abs(SumVal) / 2.0
    End Function

End Class
