Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' TaltaZa Point Commands Utility Module: point groups, inquiries about survey points and their
''' labels.
''' </summary>
Partial Public Module PntCmdUtils

#Region "Inquire"

    ''' <summary>A survey point on one line: number, northing, easting, elevation, description</summary>
    Private Function PointString(SurPnt As SurveyPoint) As String
        Return "DS> Point: " & SurPnt.Point & "  N: " & SurPnt.Northing.ToString("0.000") & "  E: " & SurPnt.Easting.ToString("0.000") &
               "  Z: " & SurPnt.Elevation.ToString("0.000") & "  D: " & SurPnt.RawDescription
    End Function

    ''' <summary>Ask a group name, the last one used offered</summary>
    Private Function AskGroup() As String
        ' The prompt accepts spaces so that a group name may contain them.
        Dim GrpOpt As New PromptStringOptions(vbCrLf & "DS> Group Name:")
        GrpOpt.AllowSpaces = True
        ' The default is the name last accepted here, kept in the registry, and "Points" when none
        ' is stored yet.
        GrpOpt.DefaultValue = CStr(GenRegistry.RegGetValue("TaltaZa", "PntGrpCmd", "GrpNam", "Points"))
        GrpOpt.UseDefaultValue = True
        Dim GrpRes As PromptResult = SupExtEditor.ActEdt.GetString(GrpOpt)
        ' An empty string signals a cancelled prompt, or an answer GenStrings.IsInvalid rejects;
        ' every caller checks for it and ends its command.
        If GrpRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(GrpRes.StringResult) Then Return ""
        ' The name is saved only after an accepted answer, so a cancelled prompt leaves the
        ' previous default in place.
        GenRegistry.RegPutValue("TaltaZa", "PntGrpCmd", "GrpNam", GrpRes.StringResult.Trim)
        Return GrpRes.StringResult.Trim
    End Function

    ''' <summary>Point groups: add points to a group (made when missing), remove points from one, list them</summary>
    Public Sub GroupCommands()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Each early Exit Sub leaves the Using block without Commit, so disposing the transaction
        ' drops any change; only the Add and Remove branches commit.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' AskKeyword returns "" on cancel, which matches no Case, so the command ends and
            ' nothing is changed.
            Select Case AskKeyword("Group Option", {"Add", "Remove", "List"}, "GrpOpt")
                Case "Add"
                    Dim GrpNam As String = AskGroup()
                    If GrpNam = "" Then Exit Sub
                    Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points to Add ...")
                    If PntLst.Count = 0 Then Exit Sub
                    ' Unlike Remove, Add goes through GroupAdd rather than GroupByName, so the
                    ' named group is obtained even when the drawing lacks it.
                    Dim CurGrp As Group = SupExtGroup.GroupAdd(GrpNam, "Point Group")
                    ' A set of the current members filters the picked points, so none is appended
                    ' twice. For example, if the group holds A and B and the user picks B and C,
                    ' only C is added.
                    Dim OldOid As New HashSet(Of ObjectId)(CurGrp.GetAllEntityIds)
                    SupExtGroup.AddObjectIds(CurGrp, PntLst.Select(Function(SurPnt) SurPnt.ObjectId).Where(Function(PntOid) Not OldOid.Contains(PntOid)).ToList)
                    ' NumEntities is read after the commit, from the group object still held here,
                    ' so the echo shows the new total.
                    ActTrn.Commit()
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Group " & GrpNam & ": " & CurGrp.NumEntities & " Points", True)
                Case "Remove"
                    Dim GrpNam As String = AskGroup()
                    If GrpNam = "" Then Exit Sub
                    ' Remove looks the group up only and never creates one; a missing name is
                    ' reported instead.
                    Dim CurGrp As Group = SupExtGroup.GroupByName(GrpNam)
                    If CurGrp Is Nothing Then
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Group " & GrpNam & " Not Found !", True)
                        Exit Sub
                    End If
                    Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points to Remove ...")
                    If PntLst.Count = 0 Then Exit Sub
                    ' The group is reopened for write before any Remove call changes its
                    ' membership.
                    CurGrp.UpgradeOpen()
                    ' Membership is tested against a snapshot taken before any removal, so picked
                    ' points outside the group are skipped.
                    Dim GrpOid As New HashSet(Of ObjectId)(CurGrp.GetAllEntityIds)
                    For Each SurPnt As SurveyPoint In PntLst
                        If GrpOid.Contains(SurPnt.ObjectId) Then CurGrp.Remove(SurPnt.ObjectId)
                    Next
                    ActTrn.Commit()
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Group " & GrpNam & ": " & CurGrp.NumEntities & " Points", True)
                Case "List"
                    ' List only reads, so this branch never commits.
                    Dim GrpLst As List(Of String) = Points.GroupNames
                    If GrpLst.Count = 0 Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Point Groups", True)
                    For Each GrpNam As String In GrpLst
                        Dim PntLst As List(Of SurveyPoint) = Points.GetGroup(GrpNam)
                        ' Each group's point names are condensed by Points.RangeString, the same
                        ' form Selects and Status print.
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Group " & GrpNam & ": " & PntLst.Count & " Points: " &
                                                Points.RangeString(PntLst.Select(Function(SurPnt) SurPnt.Point).ToList), True)
                    Next
            End Select
        End Using

    End Sub

    ''' <summary>Show the hyperlinks of a survey point</summary>
    Public Sub HyperLink()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Point:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Not a Point !")
        ' Passing True matches BlockReference exactly, so only block references can be picked;
        ' other entities get the reject message.
        EntOpt.AddAllowedClass(GetType(BlockReference), True)
        ' The pick happens before the transaction starts, so cancelling here opens nothing.
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BlkRef As BlockReference = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            ' Block2Survey gives Nothing for a block that is not a survey point, which is reported
            ' like a wrong pick.
            Dim SurPnt As SurveyPoint = Points.Block2Survey(BlkRef)
            If SurPnt Is Nothing Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Not a Point !", True)
                Exit Sub
            End If
            If BlkRef.Hyperlinks.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point " & SurPnt.Point & " Has No Hyperlink", True)
                Exit Sub
            End If
            For LnkIdx As Integer = 0 To BlkRef.Hyperlinks.Count - 1
                Dim CurLnk As HyperLink = BlkRef.Hyperlinks(LnkIdx)
                ' A hyperlink's description is added in brackets only when GenStrings.IsValid
                ' accepts it.
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point " & SurPnt.Point & " Hyperlink: " & CurLnk.Name &
                                        If(GenStrings.IsValid(CurLnk.Description), " [" & CurLnk.Description & "]", ""), True)
            Next
        End Using

    End Sub

    ''' <summary>Direction, distances and slope from point to point, on until Enter</summary>
    Public Sub Inverse()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' AskLocation takes a point number or a pick and returns Nothing on cancel.
            Dim BegPnt As Point3d? = AskLocation("From Point")
            If Not BegPnt.HasValue Then Exit Sub
            Do
                ' The previous point is passed as base point for the next pick. Enter or cancel
                ' ends the loop, and since nothing is written, the transaction is never committed.
                Dim EndPnt As Point3d? = AskLocation("To Point <Enter to End>", BegPnt.Value)
                If Not EndPnt.HasValue Then Exit Do
                ' The False argument gives the plan distance used for the slope, while the slope
                ' distance below uses Point3d.DistanceTo with Z included.
                Dim HorDst As Double = SupExtPoint3d.DistanceTo(BegPnt.Value, EndPnt.Value, False)
                Dim ElvDif As Double = EndPnt.Value.Z - BegPnt.Value.Z
                ' Atan2(dY, dX) gives the math angle in radians from the east axis, for example
                ' π/2 for a point due north. Math2Azimuth converts it to the azimuth FmtDirection
                ' formats.
                Dim AziDeg As Double = GenMath.Math2Azimuth(Math.Atan2(EndPnt.Value.Y - BegPnt.Value.Y, EndPnt.Value.X - BegPnt.Value.X))
                ' The slope is the height difference over the plan distance in percent, so 2 up
                ' over 50 gives 4.00%. Coincident plan positions print "-" rather than dividing by
                ' zero.
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & If(MapDefault.GenUseAzi, "Azimuth: ", "Bearing: ") & FmtDirection(AziDeg) &
                                        "  Distance: " & HorDst.ToString("0.000") &
                                        "  Slope Distance: " & BegPnt.Value.DistanceTo(EndPnt.Value).ToString("0.000") &
                                        "  Elev Diff: " & ElvDif.ToString("0.000") &
                                        "  Slope: " & If(HorDst = 0, "-", (ElvDif / HorDst * 100).ToString("0.00") & "%"), True)
                ' Legs chain: the end of one leg becomes the start of the next, so A to B is
                ' followed by B to C.
                BegPnt = EndPnt
            Loop
        End Using

    End Sub

    ''' <summary>List survey points on the command line, in the order of their numbers</summary>
    Public Sub List()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As List(Of SurveyPoint) = ChoosePoints("DS> Select Points to List ...")
            ' ChoosePoints returns an empty list when nothing survey-like was picked, and the
            ' command then prints nothing.
            If PntLst.Count = 0 Then Exit Sub
            ' Numeric names sort by value and all others go after them, ordered by their text. For
            ' example, "10", "2", "B", "A1" come out as 2, 10, A1, B.
            For Each SurPnt As SurveyPoint In PntLst.OrderBy(Function(CurPnt) If(IsNumeric(CurPnt.Point), CDbl(CurPnt.Point), Double.MaxValue)).ThenBy(Function(CurPnt) CurPnt.Point)
                SupExtEditor.EchoString(SupExtEditor.ActEdt, PointString(SurPnt), True)
            Next
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & PntLst.Count & " Points Listed", True)
        End Using

    End Sub

    ''' <summary>Select survey points by numbers, description, elevation range or group (the pick-first selection)</summary>
    Public Sub Selects()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Every branch starts from all survey points in the drawing and narrows this list; the
            ' Group branch replaces it outright.
            Dim PntLst As List(Of SurveyPoint) = Points.GetAll
            Select Case AskKeyword("Select By", {"Number", "Description", "Elevation", "Group"}, "SelOpt")
                Case "Number"
                    Dim RngOpt As New PromptStringOptions(vbCrLf & "DS> Point Numbers (e.g. 1-5,7):")
                    Dim RngRes As PromptResult = SupExtEditor.ActEdt.GetString(RngOpt)
                    If RngRes.Status <> PromptStatus.OK Then Exit Sub
                    ' RangeNames expands "1-5,7" into 1, 2, 3, 4, 5, 7. The set ignores case, so
                    ' "a1" finds point A1, and an empty answer selects nothing.
                    Dim NamLst As New HashSet(Of String)(RangeNames(RngRes.StringResult), StringComparer.OrdinalIgnoreCase)
                    ' The drawing's order is kept, not the order of the typed range.
                    PntLst = PntLst.Where(Function(SurPnt) NamLst.Contains(SurPnt.Point)).ToList
                Case "Description"
                    Dim DesOpt As New PromptStringOptions(vbCrLf & "DS> Description Pattern (* and ? wildcards):")
                    DesOpt.AllowSpaces = True
                    Dim DesRes As PromptResult = SupExtEditor.ActEdt.GetString(DesOpt)
                    If DesRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(DesRes.StringResult) Then Exit Sub
                    Dim DesPat As String = DesRes.StringResult.Trim.ToUpper
                    ' Both sides are uppercased, so the Like match ignores case. The pattern must
                    ' cover the whole description, so "TREE*" matches "tree oak" but "TREE" alone
                    ' does not. Like also gives # and [ ] special meaning.
                    PntLst = PntLst.Where(Function(SurPnt) SurPnt.RawDescription.ToUpper Like DesPat).ToList
                Case "Elevation"
                    Dim MinOpt As New PromptDoubleOptions(vbCrLf & "DS> Lowest Elevation:")
                    Dim MinRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(MinOpt)
                    If MinRes.Status <> PromptStatus.OK Then Exit Sub
                    Dim MaxOpt As New PromptDoubleOptions(vbCrLf & "DS> Highest Elevation:")
                    Dim MaxRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(MaxOpt)
                    If MaxRes.Status <> PromptStatus.OK Then Exit Sub
                    ' Both bounds are inclusive; a lowest value above the highest lets no point
                    ' through.
                    PntLst = PntLst.Where(Function(SurPnt) SurPnt.Elevation >= MinRes.Value AndAlso SurPnt.Elevation <= MaxRes.Value).ToList
                Case "Group"
                    Dim GrpNam As String = AskGroup()
                    If GrpNam = "" Then Exit Sub
                    PntLst = Points.GetGroup(GrpNam)
                ' This case catches a cancelled keyword prompt, which returns "".
                Case Else
                    Exit Sub
            End Select
            ' The result becomes the pick-first selection even when it is empty, replacing any
            ' earlier one.
            SupExtEditor.SetSelection(SupExtEditor.ActEdt, PntLst.Select(Function(SurPnt) SurPnt.ObjectId).ToList)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & PntLst.Count & " Points Selected" &
                                    If(PntLst.Count > 0, ": " & Points.RangeString(PntLst.Select(Function(SurPnt) SurPnt.Point).ToList), ""), True)
        End Using

    End Sub

    ''' <summary>The state of the drawing's survey points: count, numbers, next number, extents, elevations, groups, symbols</summary>
    Public Sub Status()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Nothing here is written, so the transaction is never committed.
            Dim PntLst As List(Of SurveyPoint) = Points.GetAll
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points: " & PntLst.Count, True)
            ' Stopping on an empty drawing also keeps Min and Max below from running on an empty
            ' sequence, which would throw.
            If PntLst.Count = 0 Then Exit Sub
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Numbers: " & Points.RangeString(PntLst.Select(Function(SurPnt) SurPnt.Point).ToList), True)
            ' NextNumber gives the number stored by SetNext while it is still free, else
            ' Points.GetNext.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Next Number: " & NextNumber(), True)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Northing: " & PntLst.Min(Function(SurPnt) SurPnt.Northing).ToString("0.000") & " to " &
                                    PntLst.Max(Function(SurPnt) SurPnt.Northing).ToString("0.000") &
                                    "  Easting: " & PntLst.Min(Function(SurPnt) SurPnt.Easting).ToString("0.000") & " to " &
                                    PntLst.Max(Function(SurPnt) SurPnt.Easting).ToString("0.000"), True)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Elevation: " & PntLst.Min(Function(SurPnt) SurPnt.Elevation).ToString("0.000") & " to " &
                                    PntLst.Max(Function(SurPnt) SurPnt.Elevation).ToString("0.000"), True)
            For Each GrpNam As String In Points.GroupNames
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Group " & GrpNam & ": " & Points.GetGroup(GrpNam).Count & " Points", True)
            Next
            ' Each pair is a symbol name and the count of points using it.
            For Each SymPar As KeyValuePair(Of String, Integer) In Points.GetSymbols
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Symbol " & SymPar.Key & ": " & SymPar.Value & " Points", True)
            Next
        End Using

    End Sub

    ''' <summary>Zoom to a survey point by its number</summary>
    Public Sub ZoomTo()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim NamOpt As New PromptStringOptions(vbCrLf & "DS> Point Number:")
        Dim NamRes As PromptResult = SupExtEditor.ActEdt.GetString(NamOpt)
        ' The number is asked before the transaction opens; a cancelled or invalid answer ends the
        ' command at once.
        If NamRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(NamRes.StringResult) Then Exit Sub
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' FindPoint trims the answer and compares names ignoring case, taking the first match.
            Dim SurPnt As SurveyPoint = FindPoint(NamRes.StringResult)
            If SurPnt Is Nothing Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point " & NamRes.StringResult & " Not Found !", True)
                Exit Sub
            End If
            ' * A view twenty text heights high around the point
            SupExtEditor.ZoomCenter(SupExtEditor.ActEdt, SurPnt.Location, SupExtEditor.TextSize(SupExtEditor.ActEdt) * 20)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, PointString(SurPnt), True)
        End Using

    End Sub

    ''' <summary>Label the survey point nearest each picked place with a leader to it (number and description)</summary>
    Public Sub LabelNear()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' The points are read once, and every pick in the loop searches this same list.
            Dim PntLst As List(Of SurveyPoint) = Points.GetAll
            ' This check also protects First below, which throws on an empty list.
            If PntLst.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Points in Drawing !", True)
                Exit Sub
            End If
            ' Model space is opened for write so that each leader can be appended to it.
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Dim LabCnt As Integer = 0
            Do
                Dim PntOpt As New PromptPointOptions(vbCrLf & "DS> Label Location <Enter to End>:")
                ' With AllowNone, Enter gives a None status, which ends the loop and commits the
                ' labels made so far.
                PntOpt.AllowNone = True
                Dim PntRes As PromptPointResult = SupExtEditor.ActEdt.GetPoint(PntOpt)
                ' Escape leaves without committing, so every label of this run is discarded.
                If PntRes.Status = PromptStatus.Cancel Then Exit Sub
                If PntRes.Status <> PromptStatus.OK Then Exit Do
                ' The nearest point is found by plan distance over all points; on a tie, OrderBy
                ' keeps the first in Points.GetAll order.
                Dim NeaPnt As SurveyPoint = PntLst.OrderBy(Function(SurPnt) SupExtPoint3d.DistanceTo(SurPnt.Location, PntRes.Value, False)).First
                ' "\P" is the MText paragraph break: the number is on the first line and the
                ' description, when valid, on the second.
                Dim LabStr As String = NeaPnt.Point & If(GenStrings.IsValid(NeaPnt.RawDescription), "\P" & NeaPnt.RawDescription, "")
                ' The leader runs from the point to the picked X and Y at the point's own
                ' elevation, so both ends share one height.
                SupExtBlockRec.AddMleader(MdlSpc, NeaPnt.Location, New Point3d(PntRes.Value.X, PntRes.Value.Y, NeaPnt.Elevation), LabStr)
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Labelled Point " & NeaPnt.Point, True)
                LabCnt += 1
            Loop
            ' One commit after the loop keeps all labels of the run together.
            ActTrn.Commit()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & LabCnt & " Labels Added", True)
        End Using

    End Sub

#End Region

End Module
