' Compares the points of a primary point group with those of a secondary group and lists, under
' each primary point, the secondary points that lie within the search radius FndRad. Matches can
' also be filtered by description. GenRep_Click fills SvyLst with every point and builds PrcDic,
' which maps each primary point name to a sorted list of matching secondary names. AddRow, the
' report grid and TbrLab_Click all read those two fields, so markers can only be drawn after a
' report has been generated. Choosing an alignment switches the grid from northing/easting to
' station/offset. Radius, label gap and checkbox settings persist in the registry between
' MainForm_Load and MainForm_FormClosing.
Imports DotNetSupp
Imports SupExtDatabase
Imports SupExtEditor

Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Public Class PntInqCompare
    ''' <summary>
    ''' Set by choosing an alignment from the list or picking one in the drawing; it is read only
    ''' when AliLst has a selected index.
    ''' </summary>
    Private AliInf As Alignments.AlignInfo = Nothing
    ''' <summary>
    ''' Serves three purposes: the registry section for saved settings, the help topic key, and the
    ''' name of the marker block definition that TbrLab_Click creates.
    ''' </summary>
    Private ObjKey As String = "PntInqCmp"

    ''' <summary>
    ''' Refreshed with every point on each report run; names stored in PrcDic are resolved back to
    ''' points through PointList.IndexOf on this list, so a secondary point is found even if it
    ''' belongs to neither group.
    ''' </summary>
    Private SvyLst As List(Of SurveyPoint) = New List(Of SurveyPoint)
    ''' <summary>
    ''' Holds only primary points with at least one match. It is cleared only after both groups are
    ''' found to be non-empty, so a failed run leaves the previous result for TbrLab_Click.
    ''' </summary>
    Private PrcDic As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' MainForm_Load sets this and GraBak to light or dark colours depending on the editor theme.
    ''' </summary>
    Private NorBak As Color
    Private GraBak As Color

#Region "Events"
    ''' <summary>
    ''' Loads the chosen alignment and regenerates the report at once, so the station/offset columns
    ''' reflect the new alignment.
    ''' </summary>
    Private Sub AliLst_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AliLst.SelectedIndexChanged
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliInf = Alignments.GetInfo(AliLst.Text)
        End Using

        GenRep.PerformClick()
    End Sub
    ''' <summary>
    ''' If the prompt is cancelled, nothing changes. The combo text and echoed station range (e.g.
    ''' "(0.00 &gt; 1250.00)") are updated only when the picked entity gives a valid horizontal
    ''' alignment id.
    ''' </summary>
    Private Sub AliPik_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AliPik.Click
        Dim PnpOpn As PromptEntityOptions = Nothing
        Dim PnpRes As PromptEntityResult = Nothing

        PnpOpn = New PromptEntityOptions(ControlChars.Lf & "DS> Select Alignment: ")
        PnpOpn.SetRejectMessage(ControlChars.Lf & "DS> Selection Error !")

        PnpRes = ActEdt.GetEntity(PnpOpn)
        If Not PnpRes.Status = PromptStatus.OK Then Return

        Dim EntOid As ObjectId = PnpRes.ObjectId

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliInf = Alignments.GetInfo(EntOid)
            If AliInf.HorOid.IsValid Then
                AliLst.Text = AliInf.AliNam
                EchoString(ActEdt(), "DS> Alignment: " & AliInf.AliNam & " (" & AliInf.BegSta.ToString("0.00") & " > " & AliInf.EndSta.ToString("0.00") & ")", True)
            End If
        End Using
    End Sub

    Private Sub GenRep_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GenRep.Click
        If Not Me.PriLst.Text.IsValid Then Return
        If Not Me.SecLst.Text.IsValid Then Return

        Dim PriLst As List(Of SurveyPoint) = New List(Of SurveyPoint)
        Dim SecLst As List(Of SurveyPoint) = New List(Of SurveyPoint)

        ' Reads all points and both groups in one transaction, so SvyLst and the two group lists
        ' come from the same database state.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SvyLst = Points.GetAll
            PriLst = Points.GetGroup(Me.PriLst.Text)
            SecLst = Points.GetGroup(Me.SecLst.Text)
            ActTrn.Commit()
        End Using

        ' If either group is empty, the run stops before PrcDic is cleared, and the grid keeps its
        ' old rows.
        If Not (PriLst.Count > 0 AndAlso SecLst.Count > 0) Then
            EchoString(ActEdt(), "DS> Zero Points Found in Primary or Secondary Group !!!", True)
            DoEvents()
            Return
        End If

        PrcDic.Clear()

        Dim CurTim As DateTime = Now
        EchoString(ActEdt(), "DS> Comparing (" & PriLst.Count & ") Primary to (" & SecLst.Count & ") Secondary Points ... ", False)
        DoEvents()

        ' The MthDes pattern filter applies only when MthDes passes IsValid. The PriDes text
        ' filter is a plain substring test on the secondary description.
        Dim UseMth As Boolean = MthDes.Text.IsValid
        Dim UsePri As Boolean = PriDes.Text.IsValid
        Dim FndRad As Double = Me.FndRad.Text.ToDouble

        For Each PriPnt As SurveyPoint In PriLst
            Dim SecInq As List(Of String) = New List(Of String)
            For Each SecPnt As SurveyPoint In SecLst
                ' Skips pairing a point with itself when the two groups share points.
                If Not PriPnt.ObjectId.Equals(SecPnt.ObjectId) Then
                    Dim UsePnt As Boolean = True
                    If UseMth AndAlso PriPnt.RawDescription.IsValid Then
                        ' Uses the VB Like operator, so MthDes holds a wildcard pattern: "CP*"
                        ' matches a secondary description "CP12". The test runs only when the
                        ' primary point has a valid raw description.
                        UsePnt = SecPnt.RawDescription Like MthDes.Text
                    End If
                    If UsePnt Then
                        If UsePri Then
                            UsePnt = SecPnt.RawDescription.Contains(PriDes.Text)
                        End If
                        If UsePnt Then
                            Dim PntDst As Double = ExtMath.Distance(PriPnt.Location, SecPnt.Location, False)
                            ' The radius is inclusive. With FndRad 1.0, points 0.8 or exactly 1.0
                            ' away are kept, and one 1.2 away is dropped.
                            If PntDst <= FndRad Then
                                SecInq.Add(SecPnt.Point)
                            End If
                        End If
                    End If
                End If
            Next
            If SecInq.Count > 0 Then
                ' Sorted so the report lists each primary point's matches in numeric-then-alpha
                ' name order.
                SecInq.SortNumericAlpha()
                PrcDic.Add(PriPnt.Point, SecInq)
            End If
        Next

        EchoString(ActEdt(), "DS> Comparing (" & PriLst.Count & ") Primary to (" & SecLst.Count & ") Secondary Points ... " & Now.Subtract(CurTim).TotalSeconds.ToString("0.0000 Seconds"), True)
        DoEvents()

        If Not PrcDic.Count > 0 Then Return

        CurTim = Now
        EchoString(ActEdt(), "DS> Generating Report, Please Wait ... ", False)
        DoEvents()

        ' The header texts follow the mode: no selected alignment gives coordinate columns,
        ' otherwise station/offset columns in the same positions 1, 2, 5 and 6.
        If AliLst.SelectedIndex = -1 Then
            WrkGrd.Columns(1).HeaderText = "Northing"
            WrkGrd.Columns(2).HeaderText = "Easting"
            WrkGrd.Columns(5).HeaderText = "DeltaX"
            WrkGrd.Columns(6).HeaderText = "DeltaY"
        Else
            WrkGrd.Columns(1).HeaderText = "Station"
            WrkGrd.Columns(2).HeaderText = "Offset"
            WrkGrd.Columns(5).HeaderText = "StaDiff"
            WrkGrd.Columns(6).HeaderText = "OfsDiff"
        End If

        WrkGrd.SuspendLayout()
        WrkGrd.Rows.Clear()

        ' Toggled after each primary block, so blocks alternate plain, GraBak, plain, and so on,
        ' keeping each primary point and its matches visually grouped.
        Dim AddBak As Boolean = False

        For Each RowPnt As KeyValuePair(Of String, List(Of String)) In PrcDic
            Dim IntPnt As SurveyPoint = SvyLst(PointList.IndexOf(SvyLst, RowPnt.Key))

            ' The primary point gets its own row, with itself as base point and empty delta
            ' columns.
            AddRow(WrkGrd.Rows.Add(), IntPnt.Point, IntPnt, AddBak)

            For Each SecHld As String In RowPnt.Value
                Dim SecPnt As SurveyPoint = SvyLst(PointList.IndexOf(SvyLst, SecHld))

                AddRow(WrkGrd.Rows.Add(), IntPnt.Point, SecPnt, AddBak)
                If AliLst.SelectedIndex = -1 Then
                    ' DeltaX is the easting difference and DeltaY the northing difference,
                    ' secondary minus primary: easting 1000.000 to 1000.250 gives 0.250.
                    WrkGrd.Item(5, WrkGrd.RowCount - 1).Value = GenDouble.Subtract(SecPnt.Easting, IntPnt.Easting).ToString("0.000")
                    WrkGrd.Item(6, WrkGrd.RowCount - 1).Value = GenDouble.Subtract(SecPnt.Northing, IntPnt.Northing).ToString("0.000")
                Else
                    Dim BegSta As Double = 0
                    Dim EndSta As Double = 0
                    Dim BegDst As Double = 0
                    Dim EndDst As Double = 0
                    ' Difference cells are filled only if both points project onto the alignment;
                    ' otherwise columns 5 and 6 stay empty for that row.
                    If Alignments.StationOffset(AliInf.HorOid, IntPnt.Northing, IntPnt.Easting, BegSta, BegDst) Then
                        If Alignments.StationOffset(AliInf.HorOid, SecPnt.Northing, SecPnt.Easting, EndSta, EndDst) Then
                            WrkGrd.Item(5, WrkGrd.RowCount - 1).Value = GenDouble.Subtract(EndSta, BegSta).ToString("0.000")
                            WrkGrd.Item(6, WrkGrd.RowCount - 1).Value = GenDouble.Subtract(EndDst, BegDst).ToString("0.000")
                        End If
                    End If
                End If
                ' Elevation difference is secondary minus primary: 100.000 to 99.950 gives -0.050.
                WrkGrd.Item(7, WrkGrd.RowCount - 1).Value = GenDouble.Subtract(SecPnt.Elevation, IntPnt.Elevation).ToString("0.000")

                ' Azimuth is measured from the primary to the secondary point and shown in DMS.
                Dim DirAng As Double = ExtMath.Azimuth(IntPnt.Location, SecPnt.Location)
                Dim PntDst As Double = ExtMath.Distance(IntPnt.Location, SecPnt.Location, False)

                WrkGrd.Item(8, WrkGrd.RowCount - 1).Value = GenFormat.FmtDmsAng(DirAng, 0)
                WrkGrd.Item(9, WrkGrd.RowCount - 1).Value = Format(PntDst, "0.000")
            Next
            AddBak = Not AddBak
        Next

        ' Columns are sized after all rows exist. Clearing CurrentCell leaves no cell highlighted.
        WrkGrd.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        WrkGrd.CurrentCell = Nothing
        WrkGrd.ResumeLayout()

        EchoString(ActEdt, "DS> Generating Report, Please Wait ... " & Now.Subtract(CurTim).TotalSeconds.ToString("0.0000 Seconds"), True)
        DoEvents()
    End Sub
    ''' <summary>
    ''' Hides the form while GroupMakeTemp runs and shows it again afterwards. Only on success is
    ''' "TempPointGroup" added once to the primary list and selected.
    ''' </summary>
    Private Sub PriTmp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PriTmp.Click
        FormHide(ActEdt(), Me, False)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            If Points.GroupMakeTemp() Then
                Me.PriLst.CheckAdd("TempPointGroup")
                Me.PriLst.Text = "TempPointGroup"
            End If
            ActTrn.Commit()
        End Using
        FormShow(ActEdt(), Me, False)
    End Sub

    ''' <summary>
    ''' Saves the four settings that MainForm_Load reads back, with their defaults.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FndRad", FndRad.Text)
        RegPutValue("TaltaZa", ObjKey, "ShoNom", ShoNom.Checked)
        RegPutValue("TaltaZa", ObjKey, "TbrOld", TbrOld.Checked)
        RegPutValue("TaltaZa", ObjKey, "TbrGap", TbrGap.Text)
    End Sub
    ''' <summary>
    ''' Works from any control because MainForm_Load sets KeyPreview.
    ''' </summary>
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        NorBak = Color.White
        GraBak = Color.Gainsboro
        If DarkTheme(ActEdt) Then
            NorBak = Color.FromArgb(50, 50, 50)
            GraBak = Color.Black
            SetDark(Me, AppSupport.AppUseBlu)
        End If

        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text

        ' Defaults apply when the registry holds no value: a 1.0 radius, a 1.0 label gap and both
        ' boxes checked.
        Me.FndRad.Text = RegGetValue("TaltaZa", ObjKey, "FndRad", "1.0")
        Me.ShoNom.Checked = RegGetValue("TaltaZa", ObjKey, "ShoNom", True)
        Me.TbrOld.Checked = RegGetValue("TaltaZa", ObjKey, "TbrOld", True)
        Me.TbrGap.Text = RegGetValue("TaltaZa", ObjKey, "TbrGap", "1.0")

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' With no alignments, the alignment controls are disabled, so the report always stays
            ' in northing/easting mode.
            Dim AliLst As List(Of String) = Alignments.GetList()
            If AliLst.Count > 0 Then
                Me.AliLst.Items.AddRange(AliLst.ToArray)
            Else
                Me.AliLbl.Enabled = False
                Me.AliLst.Enabled = False
                Me.AliPik.Enabled = False
            End If

            ' Both group lists get the same names, so a group can be compared with itself;
            ' self-pairs are skipped in GenRep_Click.
            Dim GrpLst As List(Of String) = Points.GroupNames()
            If GrpLst.Count > 0 Then
                Me.PriLst.Items.AddRange(GrpLst.ToArray)
                Me.SecLst.Items.AddRange(GrpLst.ToArray)
            End If

            ActTrn.Commit()
        End Using

        Me.KeyPreview = True
    End Sub
    Private Sub SecTmp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SecTmp.Click
        FormHide(ActEdt(), Me, False)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            If Points.GroupMakeTemp() Then
                Me.SecLst.CheckAdd("TempPointGroup")
                Me.SecLst.Text = "TempPointGroup"
            End If
            ActTrn.Commit()
        End Using
        FormShow(ActEdt(), Me, False)
    End Sub

#End Region

    Private Sub ShoHlp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt(), ObjKey)
    End Sub

    Private Sub TbrCpy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrCpy.Click
        SendToClipboard(WrkGrd)
    End Sub
    Private Sub TbrExl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrExl.Click
        SendToExcel(WrkGrd, False)
    End Sub

    ''' <summary>
    ''' Draws one marker per pair stored in PrcDic, using the last report's results.
    ''' </summary>
    Private Sub TbrLab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrLab.Click
        If Not PrcDic.Count > 0 Then
            MsgBox("No calculated points to label !!!", MsgBoxStyle.Information)
            Return
        End If

        Dim CurTim As DateTime = Now
        Dim NewLst As List(Of ObjectId) = New List(Of ObjectId)
        Dim AppNam As String = "TALNEREL_PNTINQCMP"
        ' Pairs no farther apart than SpnDst get a block insert at their midpoint; farther pairs
        ' get an aligned dimension between the points.
        Dim SpnDst As Double = TbrGap.Text.ToDouble

        EchoString(ActEdt(), "DS> Generating Markers, Please Wait ... ", False)
        DoEvents()

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = DirectCast(ActDbs.BlockTableId.GetObject(OpenMode.ForWrite), BlockTable)
            Dim BlkMdl As BlockTableRecord = ModelSpace(ActDbs(), OpenMode.ForWrite)

            ' The block definition is created only the first time in a drawing. Its attribute tags
            ' VERT, HORZ and ELEV must match the keys filled in AttLst below.
            If Not BlkTbl.Has(ObjKey) Then
                Using BlkRec As BlockTableRecord = New BlockTableRecord()
                    BlkRec.Name = ObjKey
                    BlkTbl.Add(BlkRec)
                    ActTrn.AddNewlyCreatedDBObject(BlkRec, True)

                    Dim BlkStr As List(Of String) = New List(Of String)
                    BlkStr.Add("LL,0,-0.5,0.0,0.5,0.0")
                    BlkStr.Add("LL,0,0.0,-0.5,0.0,0.5")
                    BlkStr.Add("TA,0,0.75,0.25,VERT,1.0,BL")
                    BlkStr.Add("TA,0,0.75,-1.00,HORZ,1.0,BL")
                    BlkStr.Add("TA,0,0.75,-2.25,ELEV,1.0,BL")

                    AddStrings(BlkRec, BlkStr)
                End Using
            End If

            ' Previous markers are found by the XData application name attached to every marker at
            ' the end of this method, then erased before the new ones are drawn.
            If TbrOld.Checked Then
                Dim BegFlt As List(Of TypedValue) = New List(Of TypedValue)
                BegFlt.Add(New TypedValue(1001, AppNam))

                Dim FltTst As SelectionFilter = New SelectionFilter(BegFlt.ToArray)
                Dim SelRes As PromptSelectionResult = ActEdt.SelectAll(FltTst)
                If Not SelRes.Value Is Nothing Then
                    ObjectErase(ActDbs(), SelRes.Value.GetObjectIds)
                End If
            End If

            For Each RowKvp As KeyValuePair(Of String, List(Of String)) In PrcDic
                Dim StartPnt As SurveyPoint = SvyLst(PointList.IndexOf(SvyLst, RowKvp.Key))
                Dim AliBlr As BlockTableRecord = BlockRecByName(ActDbs, ObjKey, OpenMode.ForWrite)

                For Each EndStr As String In RowKvp.Value
                    Dim EndPnt As SurveyPoint = SvyLst(PointList.IndexOf(SvyLst, EndStr))
                    Dim SpnHrz As Double = ExtMath.Distance(StartPnt.Location, EndPnt.Location, False)
                    Dim SpnVrt As Double = EndPnt.Location.Z - StartPnt.Location.Z
                    Dim GapHrz As Double = GenDouble.Subtract(EndPnt.Location.X, StartPnt.Location.X)
                    Dim GapVrt As Double = GenDouble.Subtract(EndPnt.Location.Y, StartPnt.Location.Y)
                    Dim GapElv As Double = GenDouble.Subtract(EndPnt.Location.Z, StartPnt.Location.Z)
                    ' Direction letters come from the sign of each gap: an easting gap of -0.120
                    ' shows "0.120 W". A zero gap gets an empty attribute, because of the Abs > 0
                    ' checks below.
                    Dim FixHrz As String = IIf(GapHrz > 0, "E", "W")
                    Dim FixVrt As String = IIf(GapVrt > 0, "N", "S")
                    Dim FixElv As String = IIf(GapElv > 0, "+", "-")
                    If SpnHrz <= SpnDst Then
                        Dim MidPnt As Point3d = SupExtPoint3d.HalfWayTo(StartPnt.Location, EndPnt.Location)
                        ' The insert's Z is set to the elevation difference, not to either point's
                        ' elevation.
                        MidPnt = New Point3d(MidPnt.X, MidPnt.Y, GapElv)

                        Dim AttLst As Dictionary(Of String, String) = New Dictionary(Of String, String)
                        AttLst.Add("VERT", IIf(Math.Abs(GapVrt) > 0, Math.Abs(GapVrt).ToString("0.000") & " " & FixVrt, ""))
                        AttLst.Add("HORZ", IIf(Math.Abs(GapHrz) > 0, Math.Abs(GapHrz).ToString("0.000") & " " & FixHrz, ""))
                        AttLst.Add("ELEV", IIf(Math.Abs(GapElv) > 0, Math.Abs(GapElv).ToString("0.000") & " " & FixElv, ""))

                        ' The marker is scaled by ActDbs.Textsize and has no rotation.
                        Dim ResAli As BlockReference = AddInsert(BlkMdl, AliBlr, MidPnt, ActDbs.Textsize, 0, Nothing)
                        SetAttributes(ResAli, AttLst)
                        NewLst.Add(ResAli.ObjectId)
                        ResAli.Update()
                    Else
                        Dim DimTxt As String = ""
                        Dim DirAng As Double = ExtMath.Azimuth(StartPnt.Location, EndPnt.Location)
                        Dim PntDst As Double = ExtMath.Distance(StartPnt.Location, EndPnt.Location, False)
                        ' "\P" is the MText paragraph break, so the text reads "AZ:<dms>" over
                        ' "HD:2.345  VD:-0.050".
                        DimTxt &= "AZ:" & GenFormat.FmtDmsAng(DirAng, 0) & "\P"
                        DimTxt = DimTxt + "HD:" + Format(PntDst, "0.000") + "  VD:" + Format(GapElv, "0.000")
                        Dim ResAli As AlignedDimension = AddDimAli(BlkMdl, StartPnt.Location, EndPnt.Location, DimTxt)
                        ' Both extension lines are suppressed, and the text is aligned with the
                        ' dimension line rather than kept horizontal.
                        ResAli.Dimse1 = True
                        ResAli.Dimse2 = True
                        ResAli.Dimtih = False
                        ResAli.Dimtoh = False
                        NewLst.Add(ResAli.ObjectId)
                    End If

                Next
            Next

            ' The application name must be registered before XData naming it can be attached.
            RegAppAdd(ActDbs, AppNam)

            ' Every new marker gets the same XData, tagged with AppNam, which the filter above
            ' matches on the next run when TbrOld is checked.
            Using NewBuf As ResultBuffer = New ResultBuffer()
                NewBuf.Add(New TypedValue(1001, AppNam))
                NewBuf.Add(New TypedValue(1000, ""))

                For Each AliEnc As ObjectId In NewLst
                    Dim DbjAli As Entity = DirectCast(AliEnc.GetObject(OpenMode.ForWrite), Entity)
                    DbjAli.XData = NewBuf
                Next
            End Using
            ActTrn.Commit()
        End Using
        EchoString(ActEdt(), "DS> Generating Markers, Please Wait ... " & Now.Subtract(CurTim).TotalSeconds.ToString("0.0000 Seconds"), True)
        DoEvents()
    End Sub

    Private Sub TbrPrt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TbrPrt.Click
        SendToBrowser(WrkGrd)
    End Sub
    Private Sub TbrSav_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TbrSav.Click
        SendToFile(WrkGrd)
    End Sub

    Private Sub TbrTbl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TbrTbl.Click
        SendToTable(WrkGrd)
    End Sub
    Private Sub TbrWrd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrWrd.Click
        SendToWord(WrkGrd, False)
    End Sub

    ''' <summary>
    ''' Fills one grid row. BasPnt goes into the Tag of column 0, so every row records its primary
    ''' point. In alignment mode the station and offset go to the last row, which is the row the
    ''' callers have just added. If projection fails, those cells stay empty.
    ''' </summary>
    Public Sub AddRow(ByVal RowInd As Integer, ByVal BasPnt As String, ByVal SvyPnt As SurveyPoint, ByVal UseGra As Boolean)
        WrkGrd.Item(0, RowInd).Tag = BasPnt
        WrkGrd.Item(0, RowInd).Value = SvyPnt.Point
        If AliLst.SelectedIndex = -1 Then
            WrkGrd.Item(1, RowInd).Value = SvyPnt.Northing.ToString("0.000")
            WrkGrd.Item(2, RowInd).Value = SvyPnt.Easting.ToString("0.000")
        Else
            Dim CurOff As Double = 0
            Dim CurSta As Double = 0
            If Alignments.StationOffset(AliInf.HorOid, SvyPnt.Northing, SvyPnt.Easting, CurSta, CurOff) Then
                WrkGrd.Item(1, WrkGrd.RowCount - 1).Value = CurSta.ToString("0.000")
                WrkGrd.Item(2, WrkGrd.RowCount - 1).Value = CurOff.ToString("0.000")
            End If
        End If
        WrkGrd.Item(3, RowInd).Value = SvyPnt.Elevation.ToString("0.000")
        WrkGrd.Item(4, RowInd).Value = SvyPnt.RawDescription

        ' Shading covers every cell of the row, so a whole primary block shares one background.
        If UseGra Then
            For ColIdx As Integer = 0 To WrkGrd.Columns.Count - 1
                WrkGrd.Item(ColIdx, RowInd).Style.BackColor = GraBak
            Next
        End If
    End Sub

End Class
