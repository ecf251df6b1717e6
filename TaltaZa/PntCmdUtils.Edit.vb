Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' TaltaZa Point Commands Utility Module: editing survey points (attributes, elevations,
''' numbers, symbols, positions).
''' </summary>
Partial Public Module PntCmdUtils

#Region "Edit"

    ''' <summary>Select survey points, echoing when none were chosen</summary>
    Private Function ChoosePoints(PmtStr As String) As List(Of SurveyPoint)
        ' The echo gives every caller the same message, but each caller must still test the count
        ' and return.
        ChoosePoints = Points.SelectPoints(PmtStr)
        If ChoosePoints.Count = 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Points Selected !", True)
    End Function

    ''' <summary>Set an attribute (by tag) of survey points to a value</summary>
    Public Sub Attribute()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points ...")
            If PntLst.Count = 0 Then Exit Sub
            Dim TagOpt As New PromptStringOptions(vbCrLf & "DS> Attribute Tag:")
            ' The last tag used is offered as the default, or DESC when none has been saved.
            TagOpt.DefaultValue = CStr(GenRegistry.RegGetValue("TaltaZa", "PntEdtAtt", "AtrTag", "DESC"))
            TagOpt.UseDefaultValue = True
            Dim TagRes As PromptResult = SupExtEditor.ActEdt.GetString(TagOpt)
            If TagRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(TagRes.StringResult) Then Exit Sub
            ' The tag is trimmed and upper-cased before lookup and before saving, since attribute
            ' tags are held in upper case. Typing desc therefore finds DESC.
            Dim TagNam As String = TagRes.StringResult.Trim.ToUpper
            GenRegistry.RegPutValue("TaltaZa", "PntEdtAtt", "AtrTag", TagNam)
            Dim ValOpt As New PromptStringOptions(vbCrLf & "DS> New Value:")
            ' Spaces are allowed so a value can hold several words.
            ValOpt.AllowSpaces = True
            Dim ValRes As PromptResult = SupExtEditor.ActEdt.GetString(ValOpt)
            If ValRes.Status <> PromptStatus.OK Then Exit Sub

            Dim SetCnt As Integer = 0
            For Each SurPnt As SurveyPoint In PntLst
                Dim BlkRef As BlockReference = SurPnt.ObjectId.GetObject(OpenMode.ForWrite)
                ' All of the point's attributes are read into a dictionary, one entry is replaced,
                ' and the whole set is written back. Points lacking the tag are left as they were.
                Dim AtrDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(BlkRef)
                If Not AtrDic.ContainsKey(TagNam) Then Continue For
                AtrDic(TagNam) = ValRes.StringResult
                SupExtBlockRef.SetAttributes(BlkRef, AtrDic)
                SetCnt += 1
            Next
            ' When no point has the tag, the command ends without committing.
            If SetCnt = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Point Has Attribute " & TagNam & " !", True)
                Exit Sub
            End If
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Attribute " & TagNam & " Set on " & SetCnt & " Points", True)
        End Using

    End Sub

    ''' <summary>Add a point at the average position of survey points, echoing their spread about it</summary>
    Public Sub Average()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points to Average ...")
            If PntLst.Count < 2 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> At Least Two Points Needed !", True)
                Exit Sub
            End If
            Dim AvgPnt As Point3d = SupExtPoint3d.Average(PntLst.Select(Function(SurPnt) SurPnt.Location).ToList)
            ' * The spread: root mean square of the plan distances from the average
            Dim RmsDst As Double = Math.Sqrt(PntLst.Average(Function(SurPnt) SupExtPoint3d.DistanceTo(SurPnt.Location, AvgPnt, False) ^ 2))
            ' Northing is reported before easting, so Y comes before X. For example, points at
            ' plan (0,0) and (6,8) average to (3,4); each lies 5 away, so the RMS is 5.000.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Average of " & PntLst.Count & " Points: N " & AvgPnt.Y.ToString("0.000") &
                                    "  E " & AvgPnt.X.ToString("0.000") & "  Z " & AvgPnt.Z.ToString("0.000") & "  RMS " & RmsDst.ToString("0.000"), True)
            ' The transaction is committed only when AddNew returns the new point. Otherwise the
            ' command ends with nothing added.
            If AddNew(New List(Of Point3d) From {AvgPnt}, "AVG", False).Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Report survey points sharing a number, and points at the same place (to the point decimal
    ''' tolerance, in plan); the later of coincident points may be erased.
    ''' </summary>
    Public Sub Duplicates()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = Points.GetAll
            ' Numbers are grouped ignoring case, so a1 and A1 count as one duplicated number.
            Dim NumDup As List(Of String) = PntLst.GroupBy(Function(SurPnt) SurPnt.Point, StringComparer.OrdinalIgnoreCase).
                                            Where(Function(PntGrp) PntGrp.Count > 1).Select(Function(PntGrp) PntGrp.Key).ToList
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Duplicate Numbers: " & If(NumDup.Count = 0, "None", Points.RangeString(NumDup)), True)

            ' A negative decimal setting is clamped to 0, which gives a valid F format and
            ' rounding to whole units.
            Dim DecNum As Integer = Math.Max(0, AppSupport.AppPntDec)
            ' Points are grouped by their rounded plan position; Z is ignored. With 2 decimals,
            ' (10.004, 4.998) and (10.001, 5.001) both round to (10.00, 5.00) and match. Points at
            ' 10.004 and 10.006, though closer, round apart and are not matched.
            Dim LocGrp As List(Of List(Of SurveyPoint)) = PntLst.GroupBy(Function(SurPnt) SupExtPoint3d.ToStringXY(SupExtPoint3d.Rounded(SurPnt.Location, DecNum), "F" & DecNum)).
                                                          Where(Function(PntGrp) PntGrp.Count > 1).Select(Function(PntGrp) PntGrp.ToList).ToList
            ' With no coincident points nothing has changed, so the command exits without
            ' committing.
            If LocGrp.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Coincident Points: None", True)
                Exit Sub
            End If
            For Each CurGrp As List(Of SurveyPoint) In LocGrp
                ' Each group is reported at its first point's unrounded position, to three
                ' decimals.
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Coincident Points: " & Points.RangeString(CurGrp.Select(Function(SurPnt) SurPnt.Point).ToList) &
                                        " at " & SupExtPoint3d.ToStringXY(CurGrp(0).Location, "0.000"), True)
            Next
            ' Only an answer of Yes erases anything. Any other answer ends the command after the
            ' report.
            If AskKeyword("Erase Coincident Duplicates", {"No", "Yes"}, "DupEra") <> "Yes" Then Exit Sub
            ' * The lowest number of each place stays
            Dim EraCnt As Integer = 0
            For Each CurGrp As List(Of SurveyPoint) In LocGrp
                ' The point with the lowest numeric number is kept; non-numeric numbers sort last.
                ' OrderBy keeps the group's order for ties. For example, a group of 12, 7 and A5
                ' keeps 7 and erases 12 and A5.
                Dim KepPnt As SurveyPoint = CurGrp.OrderBy(Function(SurPnt) If(IsNumeric(SurPnt.Point), CDbl(SurPnt.Point), Double.MaxValue)).First
                For Each SurPnt As SurveyPoint In CurGrp
                    ' Points are compared by reference, so only the chosen instance is kept, even
                    ' if another point in the group has an equal number.
                    If SurPnt Is KepPnt Then Continue For
                    Points.Delete(SurPnt.ObjectId)
                    EraCnt += 1
                Next
            Next
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Erased " & EraCnt & " Duplicate Points", True)
        End Using

    End Sub

    ''' <summary>Set the elevations of survey points, to a value or by a difference</summary>
    Public Sub Elevation()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points ...")
            If PntLst.Count = 0 Then Exit Sub
            Dim ElvMth As String = AskKeyword("Elevation", {"Absolute", "Relative"}, "ElvMth")
            ' An empty keyword ends the command before the value prompt.
            If ElvMth = "" Then Exit Sub
            Dim ElvOpt As New PromptDoubleOptions(vbCrLf & If(ElvMth = "Absolute", "DS> New Elevation:", "DS> Elevation Difference:"))
            Dim ElvRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(ElvOpt)
            If ElvRes.Status <> PromptStatus.OK Then Exit Sub
            For Each SurPnt As SurveyPoint In PntLst
                ' Absolute gives every point the same elevation, while Relative shifts each one by
                ' the difference. For example, 100.250 with a difference of -0.5 becomes 99.750.
                SurPnt.Elevation = If(ElvMth = "Absolute", ElvRes.Value, SurPnt.Elevation + ElvRes.Value)
                ' Changing the elevation alone does not alter the drawing; each point is written
                ' back through Update.
                Points.Update(SurPnt)
            Next
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Elevations of " & PntLst.Count & " Points Changed", True)
        End Using

    End Sub

    ''' <summary>Show and edit the number, description and elevation of one survey point</summary>
    Public Sub Properties()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Point:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Not a Point !")
        ' Any block reference passes the prompt. Block2Survey then returns Nothing for one that is
        ' not a survey point.
        EntOpt.AddAllowedClass(GetType(BlockReference), True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim SurPnt As SurveyPoint = Points.Block2Survey(EntRes.ObjectId.GetObject(OpenMode.ForRead))
            If SurPnt Is Nothing Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Not a Point !", True)
                Exit Sub
            End If
            SupExtEditor.PumpPntString(SupExtEditor.ActEdt, SurPnt.Location)

            Dim NumOpt As New PromptStringOptions(vbCrLf & "DS> Point Number:")
            NumOpt.DefaultValue = SurPnt.Point
            NumOpt.UseDefaultValue = True
            Dim NumRes As PromptResult = SupExtEditor.ActEdt.GetString(NumOpt)
            If NumRes.Status <> PromptStatus.OK Then Exit Sub
            ' The duplicate check applies only when the number actually changes, ignoring case.
            ' Changing a1 to A1 is therefore allowed, while taking another point's number is
            ' refused before anything is edited.
            Dim NewNum As String = NumRes.StringResult.Trim
            If Not String.Equals(NewNum, SurPnt.Point, StringComparison.OrdinalIgnoreCase) AndAlso FindPoint(NewNum) IsNot Nothing Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point Number " & NewNum & " Exists !", True)
                Exit Sub
            End If
            Dim DesOpt As New PromptStringOptions(vbCrLf & "DS> Description:")
            DesOpt.AllowSpaces = True
            DesOpt.DefaultValue = SurPnt.RawDescription
            DesOpt.UseDefaultValue = True
            Dim DesRes As PromptResult = SupExtEditor.ActEdt.GetString(DesOpt)
            If DesRes.Status <> PromptStatus.OK Then Exit Sub
            Dim ElvOpt As New PromptDoubleOptions(vbCrLf & "DS> Elevation:")
            ElvOpt.DefaultValue = SurPnt.Elevation
            ElvOpt.UseDefaultValue = True
            Dim ElvRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(ElvOpt)
            If ElvRes.Status <> PromptStatus.OK Then Exit Sub

            ' Nothing is assigned until all three prompts have succeeded, so cancelling any one of
            ' them leaves the point unchanged.
            SurPnt.Point = NewNum
            SurPnt.RawDescription = DesRes.StringResult
            SurPnt.Elevation = ElvRes.Value
            Points.Update(SurPnt)
            ActTrn.Commit()
            SupExtEditor.PumpPntString(SupExtEditor.ActEdt, SurPnt.Location)
        End Using

    End Sub

    ''' <summary>Renumber survey points in the order of their numbers, from a starting number on</summary>
    Public Sub Renumber()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points to Renumber ...")
            If PntLst.Count = 0 Then Exit Sub
            Dim NumOpt As New PromptIntegerOptions(vbCrLf & "DS> Starting Point Number:")
            ' NextNumber supplies the default start, and zero and negative values are refused.
            NumOpt.DefaultValue = NextNumber()
            NumOpt.UseDefaultValue = True
            NumOpt.AllowNegative = False
            NumOpt.AllowZero = False
            Dim NumRes As PromptIntegerResult = SupExtEditor.ActEdt.GetInteger(NumOpt)
            If NumRes.Status <> PromptStatus.OK Then Exit Sub

            ' * The new numbers may reuse the selected points' own, not the others'
            Dim SelOid As New HashSet(Of ObjectId)(PntLst.Select(Function(SurPnt) SurPnt.ObjectId))
            ' Numbers held by unselected points are collected, ignoring case. The selected points'
            ' own numbers are left out because they are about to be freed.
            Dim OthNum As New HashSet(Of String)(Points.GetAll.Where(Function(SurPnt) Not SelOid.Contains(SurPnt.ObjectId)).Select(Function(SurPnt) SurPnt.Point), StringComparer.OrdinalIgnoreCase)
            ' Every new number is checked before any point is changed. For example, starting at
            ' 100 with 3 points checks 100, 101 and 102, and any clash aborts the whole
            ' renumbering.
            For NumIdx As Integer = 0 To PntLst.Count - 1
                If OthNum.Contains((NumRes.Value + NumIdx).ToString) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point Number " & (NumRes.Value + NumIdx) & " Exists !", True)
                    Exit Sub
                End If
            Next
            ' The old numbers are captured before renumbering so the report can show them.
            Dim OldNam As List(Of String) = PntLst.Select(Function(SurPnt) SurPnt.Point).ToList
            ' Numeric numbers come first in ascending order, and other names follow in string
            ' order. For example, 10, 9, B and A become 9, 10, A, B and are renumbered 100 to 103.
            Dim SrtLst As List(Of SurveyPoint) = PntLst.OrderBy(Function(SurPnt) If(IsNumeric(SurPnt.Point), CDbl(SurPnt.Point), Double.MaxValue)).
                                                 ThenBy(Function(SurPnt) SurPnt.Point).ToList
            For NumIdx As Integer = 0 To SrtLst.Count - 1
                SrtLst(NumIdx).Point = (NumRes.Value + NumIdx).ToString
                Points.Update(SrtLst(NumIdx))
            Next
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Renumbered " & PntLst.Count & " Points: " & Points.RangeString(OldNam) & " -> " &
                                    Points.RangeString(SrtLst.Select(Function(SurPnt) SurPnt.Point).ToList), True)
        End Using

    End Sub

    ''' <summary>Turn point symbols (with their attributes) to a rotation about their insertion points</summary>
    Public Sub Rotate()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points to Rotate ...")
            If PntLst.Count = 0 Then Exit Sub
            Dim AngOpt As New PromptAngleOptions(vbCrLf & "DS> Symbol Rotation:")
            AngOpt.DefaultValue = 0
            AngOpt.UseDefaultValue = True
            Dim AngRes As PromptDoubleResult = SupExtEditor.ActEdt.GetAngle(AngOpt)
            If AngRes.Status <> PromptStatus.OK Then Exit Sub
            For Each SurPnt As SurveyPoint In PntLst
                Dim BlkRef As BlockReference = SurPnt.ObjectId.GetObject(OpenMode.ForWrite)
                ' The block is rotated by the difference between the target and its current
                ' rotation about its insertion point, so each point ends at the target whatever it
                ' started at. For example, 30° with a target of 90° turns 60°. TransformBy carries
                ' the attribute references along with the block.
                BlkRef.TransformBy(Matrix3d.Rotation(AngRes.Value - BlkRef.Rotation, Vector3d.ZAxis, BlkRef.Position))
            Next
            ActTrn.Commit()
            ' The angle is stored in radians and reported in degrees.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Rotated " & PntLst.Count & " Points to " & GenMath.Rad2Deg(AngRes.Value).ToString("0.0000") & "°", True)
        End Using

    End Sub

    ''' <summary>Scale point symbols to a size (the text size offered)</summary>
    Public Sub Scale()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points to Scale ...")
            If PntLst.Count = 0 Then Exit Sub
            Dim SclOpt As New PromptDistanceOptions(vbCrLf & "DS> Symbol Size:")
            ' The current text size is offered as the default size, and only positive sizes are
            ' accepted.
            SclOpt.DefaultValue = SupExtEditor.TextSize(SupExtEditor.ActEdt)
            SclOpt.UseDefaultValue = True
            SclOpt.AllowNegative = False
            SclOpt.AllowZero = False
            Dim SclRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(SclOpt)
            If SclRes.Status <> PromptStatus.OK Then Exit Sub
            Points.SetScale(PntLst, SclRes.Value)
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Scaled " & PntLst.Count & " Points to " & SclRes.Value.ToString("0.000"), True)
        End Using

    End Sub

    ''' <summary>Move survey points onto the nearest place of a curve, in plan (elevations kept)</summary>
    Public Sub Snap()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points to Snap ...")
            If PntLst.Count = 0 Then Exit Sub
            Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Object to Snap To:")
            EntOpt.SetRejectMessage(vbCrLf & "DS> Not a Curve !")
            ' Passing False allows any class derived from Curve, such as lines, arcs and
            ' polylines, not only Curve itself.
            EntOpt.AddAllowedClass(GetType(Curve), False)
            Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
            If EntRes.Status <> PromptStatus.OK Then Exit Sub
            Dim CurCrv As Curve = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            Dim MaxDst As Double = 0
            For Each SurPnt As SurveyPoint In PntLst
                ' Projecting along the Z axis finds the nearest curve point in plan. Passing False
                ' keeps the result on the curve rather than on its extension past either end.
                Dim CrvPnt As Point3d = CurCrv.GetClosestPointTo(SurPnt.Location, Vector3d.ZAxis, False)
                ' The largest plan move is tracked for the report only.
                MaxDst = Math.Max(MaxDst, SupExtPoint3d.DistanceTo(SurPnt.Location, CrvPnt, False))
                ' X and Y come from the curve while the point's own elevation is kept, so the
                ' curve's Z never changes a point's height.
                SurPnt.Location = New Point3d(CrvPnt.X, CrvPnt.Y, SurPnt.Elevation)
                Points.Update(SurPnt)
            Next
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Snapped " & PntLst.Count & " Points, Largest Move " & MaxDst.ToString("0.000"), True)
        End Using

    End Sub

#End Region

End Module
