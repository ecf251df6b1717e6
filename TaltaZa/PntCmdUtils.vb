Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' TaltaZa Point Commands Utility Module: survey points added, intersected, converted, drawn,
''' edited and inquired from the command line. Points are the point symbols of the Points module.
''' </summary>
Partial Public Module PntCmdUtils

#Region "Helpers"

    ''' <summary>Return the survey point of a number (name), Nothing when the drawing has none</summary>
    Private Function FindPoint(PntNam As String) As SurveyPoint
        Return Points.GetAll.FirstOrDefault(Function(CurPnt) String.Equals(CurPnt.Point, PntNam.Trim, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The number new points start at: the one PntSetNxt set while it is still free, else the
    ''' next number after the highest.
    ''' </summary>
    Private Function NextNumber() As Integer
        Dim SetNum As Integer = CInt(GenRegistry.RegGetValue("TaltaZa", "PntSetNxt", "NxtNum", 0))
        If SetNum > 0 AndAlso Not Points.GetNumbers.Contains(SetNum) Then Return SetNum
        Return Points.GetNext
    End Function

    ''' <summary>
    ''' Add survey points at locations, numbered on from a starting number the user confirms, with
    ''' a description when the settings ask for one (and an elevation for a single point when
    ''' AskElv and the settings ask for it); descriptions of their own (DesLst) are not asked.
    ''' Runs inside the caller's transaction; returns the new points (none when a prompt was
    ''' cancelled or a number is taken).
    ''' </summary>
    Private Function AddNew(LocLst As List(Of Point3d), DesStr As String, Optional AskElv As Boolean = True, Optional DesLst As List(Of String) = Nothing) As List(Of SurveyPoint)
        AddNew = New List(Of SurveyPoint)
        If LocLst.Count = 0 Then Exit Function
        Dim NumOpt As New PromptIntegerOptions(vbCrLf & "DS> Starting Point Number:")
        NumOpt.DefaultValue = NextNumber()
        NumOpt.UseDefaultValue = True
        NumOpt.AllowNegative = False
        NumOpt.AllowZero = False
        Dim NumRes As PromptIntegerResult = SupExtEditor.ActEdt.GetInteger(NumOpt)
        If NumRes.Status <> PromptStatus.OK Then Exit Function
        ' * Every number of the run must be free
        Dim UseNum As List(Of Integer) = Points.GetNumbers
        For NumIdx As Integer = 0 To LocLst.Count - 1
            If UseNum.Contains(NumRes.Value + NumIdx) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point Number " & (NumRes.Value + NumIdx) & " Exists !", True)
                Exit Function
            End If
        Next
        If MapDefault.Current.PntPmtDes AndAlso DesLst Is Nothing Then
            Dim DesOpt As New PromptStringOptions(vbCrLf & "DS> Description:")
            DesOpt.AllowSpaces = True
            DesOpt.DefaultValue = DesStr
            DesOpt.UseDefaultValue = True
            Dim DesRes As PromptResult = SupExtEditor.ActEdt.GetString(DesOpt)
            If DesRes.Status <> PromptStatus.OK Then Exit Function
            DesStr = DesRes.StringResult
        End If
        If AskElv AndAlso LocLst.Count = 1 AndAlso MapDefault.Current.PntPmtElv Then
            Dim ElvOpt As New PromptDoubleOptions(vbCrLf & "DS> Elevation:")
            ElvOpt.DefaultValue = LocLst(0).Z
            ElvOpt.UseDefaultValue = True
            Dim ElvRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(ElvOpt)
            If ElvRes.Status <> PromptStatus.OK Then Exit Function
            LocLst(0) = New Point3d(LocLst(0).X, LocLst(0).Y, ElvRes.Value)
        End If
        For NumIdx As Integer = 0 To LocLst.Count - 1
            Dim SurPnt As New SurveyPoint
            SurPnt.Point = (NumRes.Value + NumIdx).ToString
            SurPnt.Location = LocLst(NumIdx)
            SurPnt.RawDescription = If(DesLst Is Nothing, If(DesStr, ""), DesLst(NumIdx))
            SurPnt.FullDescription = SurPnt.RawDescription
            AddNew.Add(SurPnt)
        Next
        Points.Add(AddNew, False, "")
        GenRegistry.RegPutValue("TaltaZa", "PntSetNxt", "NxtNum", NumRes.Value + LocLst.Count)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Added " & AddNew.Count & " Point(s): " &
                                Points.RangeString(AddNew.Select(Function(SurPnt) SurPnt.Point).ToList), True)
    End Function

    ''' <summary>Ask for a location: a point number or a picked point (Points.SelectPoint); Nothing on cancel</summary>
    Private Function AskLocation(PmtStr As String, Optional BasPnt As Point3d = Nothing) As Point3d?
        Dim PikPnt As Points.PickPoint = Points.SelectPoint("DS> " & PmtStr & " (Number or Pick):", BasPnt)
        If Not PikPnt.ValPik Then Return Nothing
        Return PikPnt.PntLoc
    End Function

    ''' <summary>Ask for a positive distance; NaN on cancel</summary>
    Private Function AskDistance(PmtStr As String, RegKey As String, DefVal As Double, Optional BasPnt As Point3d? = Nothing) As Double
        Dim DstOpt As New PromptDistanceOptions(vbCrLf & "DS> " & PmtStr & ":")
        DstOpt.DefaultValue = CDbl(GenRegistry.RegGetValue("TaltaZa", "PntCmdUtl", RegKey, DefVal))
        DstOpt.UseDefaultValue = True
        DstOpt.AllowNegative = False
        DstOpt.AllowZero = False
        If BasPnt.HasValue Then
            DstOpt.UseBasePoint = True
            DstOpt.BasePoint = BasPnt.Value
        End If
        Dim DstRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(DstOpt)
        If DstRes.Status <> PromptStatus.OK Then Return Double.NaN
        GenRegistry.RegPutValue("TaltaZa", "PntCmdUtl", RegKey, DstRes.Value)
        Return DstRes.Value
    End Function

    ''' <summary>A direction (azimuth in degrees) written as an azimuth or a bearing, as the settings ask</summary>
    Private Function FmtDirection(AziDeg As Double) As String
        If MapDefault.GenUseAzi Then Return GenFormat.FmtDmsAng(GenMath.AzimuthNormal(AziDeg), 0)
        Dim SpcStr As String = If(String.IsNullOrEmpty(MapDefault.GenBrgSpc), " ", MapDefault.GenBrgSpc)
        Return GenFormat.FmtBearing(AziDeg, 0, 0).Replace(" ", SpcStr)
    End Function

    ''' <summary>The point numbers in a range string such as "1-5,7,A1", in the order given</summary>
    Private Function RangeNames(RngStr As String) As List(Of String)
        RangeNames = New List(Of String)
        For Each CurPrt As String In RngStr.Split({","c, " "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim DshIdx As Integer = CurPrt.IndexOf("-"c, 1)
            Dim BegNum As Long, EndNum As Long
            If DshIdx > 0 AndAlso Long.TryParse(CurPrt.Substring(0, DshIdx), BegNum) AndAlso Long.TryParse(CurPrt.Substring(DshIdx + 1), EndNum) Then
                ' * A range may run down as well as up
                Dim StpVal As Long = If(EndNum >= BegNum, 1, -1)
                For CurNum As Long = BegNum To EndNum Step StpVal
                    RangeNames.Add(CurNum.ToString)
                Next
            Else
                RangeNames.Add(CurPrt.Trim)
            End If
        Next
    End Function

    ''' <summary>Ask a keyword out of a list, the last one chosen (kept under RegKey) offered first</summary>
    Private Function AskKeyword(PmtStr As String, KeyLst As String(), RegKey As String) As String
        Dim KeyOpt As New PromptKeywordOptions(vbCrLf & "DS> " & PmtStr & ":")
        For Each KeyNam As String In KeyLst
            KeyOpt.Keywords.Add(KeyNam)
        Next
        KeyOpt.Keywords.Default = CStr(GenRegistry.RegGetValue("TaltaZa", "PntCmdUtl", RegKey, KeyLst(0)))
        Dim KeyRes As PromptResult = SupExtEditor.ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Return ""
        GenRegistry.RegPutValue("TaltaZa", "PntCmdUtl", RegKey, KeyRes.StringResult)
        Return KeyRes.StringResult
    End Function

    ''' <summary>
    ''' Offer the solutions of an intersection: one is taken as it is, of two the user keeps the
    ''' first, the second or both (each is marked on screen first).
    ''' </summary>
    Private Function ChooseSolution(SolLst As List(Of Point3d)) As List(Of Point3d)
        If SolLst.Count < 2 Then Return SolLst
        SupExtEditor.DrawDot(SupExtEditor.ActEdt, SolLst(0), 1)
        SupExtEditor.DrawDot(SupExtEditor.ActEdt, SolLst(1), 3)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> First: " & SupExtPoint3d.ToStringXY(SolLst(0), "0.000") &
                                "  Second: " & SupExtPoint3d.ToStringXY(SolLst(1), "0.000"), True)
        Dim KeyStr As String = AskKeyword("Keep Solution", {"First", "Second", "Both"}, "IntSol")
        SupExtEditor.DrawClear(SupExtEditor.ActEdt)
        Select Case KeyStr
            Case "First" : Return New List(Of Point3d) From {SolLst(0)}
            Case "Second" : Return New List(Of Point3d) From {SolLst(1)}
            Case "Both" : Return SolLst
        End Select
        Return New List(Of Point3d)
    End Function

    ''' <summary>Where the line through a point at an angle (radians) meets a circle, in plan</summary>
    Private Function LineCircle(BasPnt As Point3d, DirAng As Double, CenPnt As Point3d, CirRad As Double) As List(Of Point3d)
        LineCircle = New List(Of Point3d)
        Dim DirX As Double = Math.Cos(DirAng), DirY As Double = Math.Sin(DirAng)
        ' * The foot of the centre on the line and the half chord about it
        Dim PrjDst As Double = (CenPnt.X - BasPnt.X) * DirX + (CenPnt.Y - BasPnt.Y) * DirY
        Dim FooX As Double = BasPnt.X + PrjDst * DirX, FooY As Double = BasPnt.Y + PrjDst * DirY
        Dim SqrVal As Double = CirRad ^ 2 - ((CenPnt.X - FooX) ^ 2 + (CenPnt.Y - FooY) ^ 2)
        If SqrVal < 0 Then Exit Function
        Dim HlfChd As Double = Math.Sqrt(SqrVal)
        LineCircle.Add(New Point3d(FooX + HlfChd * DirX, FooY + HlfChd * DirY, BasPnt.Z))
        If HlfChd > 0 Then LineCircle.Add(New Point3d(FooX - HlfChd * DirX, FooY - HlfChd * DirY, BasPnt.Z))
    End Function

    ''' <summary>Where two lines, each through a point at an angle (radians), meet in plan; Nothing when parallel</summary>
    Private Function LineLine(OnePnt As Point3d, OneAng As Double, TwoPnt As Point3d, TwoAng As Double) As Point3d?
        Dim OneX As Double = Math.Cos(OneAng), OneY As Double = Math.Sin(OneAng)
        Dim TwoX As Double = Math.Cos(TwoAng), TwoY As Double = Math.Sin(TwoAng)
        Dim DenVal As Double = OneX * TwoY - OneY * TwoX
        If Math.Abs(DenVal) < 0.000000001 Then Return Nothing
        Dim OneT As Double = ((TwoPnt.X - OnePnt.X) * TwoY - (TwoPnt.Y - OnePnt.Y) * TwoX) / DenVal
        Return New Point3d(OnePnt.X + OneT * OneX, OnePnt.Y + OneT * OneY, OnePnt.Z)
    End Function

#End Region

#Region "Input"

    ''' <summary>
    ''' Transparent point input: a point number typed while another command asks for a point
    ''' answers that prompt with the survey point's location, in 2D (elevation 0) or 3D.
    ''' </summary>
    Public Sub TransCmd(DimNum As Integer)
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim NamOpt As New PromptStringOptions(vbCrLf & "DS> Point Number:")
        NamOpt.AllowSpaces = False
        Dim NamRes As PromptResult = SupExtEditor.ActEdt.GetString(NamOpt)
        If NamRes.Status <> PromptStatus.OK OrElse GenStrings.IsInvalid(NamRes.StringResult) Then Exit Sub
        Dim PntStr As String = ""
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim SurPnt As SurveyPoint = FindPoint(NamRes.StringResult)
            If SurPnt Is Nothing Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point " & NamRes.StringResult & " Not Found !", True)
                Exit Sub
            End If
            PntStr = SurPnt.Easting.ToString(Globalization.CultureInfo.InvariantCulture) & "," &
                     SurPnt.Northing.ToString(Globalization.CultureInfo.InvariantCulture) &
                     If(DimNum > 2, "," & SurPnt.Elevation.ToString(Globalization.CultureInfo.InvariantCulture), "")
        End Using
        ' * The coordinates answer the prompt of the command that is waiting
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point " & NamRes.StringResult & ": " & PntStr, True)
        SupExtEditor.ActDoc.SendStringToExecute(PntStr & " ", True, False, False)
    End Sub

    ''' <summary>Set the number the next new point takes (it must be free)</summary>
    Public Sub SetNext()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim NumOpt As New PromptIntegerOptions(vbCrLf & "DS> Next Point Number:")
            NumOpt.DefaultValue = NextNumber()
            NumOpt.UseDefaultValue = True
            NumOpt.AllowNegative = False
            NumOpt.AllowZero = False
            Dim NumRes As PromptIntegerResult = SupExtEditor.ActEdt.GetInteger(NumOpt)
            If NumRes.Status <> PromptStatus.OK Then Exit Sub
            If Points.GetNumbers.Contains(NumRes.Value) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point Number " & NumRes.Value & " Exists !", True)
                Exit Sub
            End If
            GenRegistry.RegPutValue("TaltaZa", "PntSetNxt", "NxtNum", NumRes.Value)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Next Point Number: " & NumRes.Value, True)
        End Using

    End Sub

#End Region

#Region "Add"

    ''' <summary>Add points at the centroids of closed objects, at their elevation</summary>
    Public Sub Centroids()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Closed Objects ...")
        Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "CIRCLE,ELLIPSE,LWPOLYLINE,POLYLINE,SPLINE")})
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)
        If SelRes.Status <> PromptStatus.OK Then Exit Sub

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim LocLst As New List(Of Point3d)
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                ' * Open objects have no centroid
                If Not SupExtEntity.IsClosed(CurEnt) Then Continue For
                If TypeOf CurEnt Is Circle Then
                    LocLst.Add(CType(CurEnt, Circle).Center)
                Else
                    Dim VtxLst As List(Of Point3d) = SupExtEntity.Points(CurEnt, New PointParms())
                    ' * A closed outline ends on its first vertex: count it once
                    If VtxLst.Count > 1 AndAlso VtxLst.First.IsEqualTo(VtxLst.Last) Then VtxLst.RemoveAt(VtxLst.Count - 1)
                    If VtxLst.Count < 3 Then Continue For
                    Dim CenPnt As Point3d = SupExtPoint3d.Centroid(VtxLst, SupExtPoint3d.CentroidMethod.Standard)
                    LocLst.Add(New Point3d(CenPnt.X, CenPnt.Y, VtxLst.Average(Function(CurPnt) CurPnt.Z)))
                End If
            Next
            If LocLst.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Closed Objects Selected !", True)
                Exit Sub
            End If
            If AddNew(LocLst, "CEN", False).Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>Add points between two points, by count or by spacing, their elevations graded between the ends</summary>
    Public Sub Interp()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BegPnt As Point3d? = AskLocation("First Point")
            If Not BegPnt.HasValue Then Exit Sub
            Dim EndPnt As Point3d? = AskLocation("Second Point", BegPnt.Value)
            If Not EndPnt.HasValue Then Exit Sub
            Dim HorDst As Double = SupExtPoint3d.DistanceTo(BegPnt.Value, EndPnt.Value, False)
            If HorDst = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points Coincide !", True)
                Exit Sub
            End If

            ' * Fractions along the line of the points between the ends
            Dim FrcLst As New List(Of Double)
            Select Case AskKeyword("Interpolate By", {"Count", "Spacing"}, "IntMth")
                Case "Count"
                    Dim CntOpt As New PromptIntegerOptions(vbCrLf & "DS> Number of Points Between:")
                    CntOpt.DefaultValue = CInt(GenRegistry.RegGetValue("TaltaZa", "PntCmdUtl", "IntCnt", 1))
                    CntOpt.UseDefaultValue = True
                    CntOpt.AllowNegative = False
                    CntOpt.AllowZero = False
                    Dim CntRes As PromptIntegerResult = SupExtEditor.ActEdt.GetInteger(CntOpt)
                    If CntRes.Status <> PromptStatus.OK Then Exit Sub
                    GenRegistry.RegPutValue("TaltaZa", "PntCmdUtl", "IntCnt", CntRes.Value)
                    For PntIdx As Integer = 1 To CntRes.Value
                        FrcLst.Add(PntIdx / (CntRes.Value + 1))
                    Next
                Case "Spacing"
                    Dim SpcDst As Double = AskDistance("Spacing", "IntSpc", 10.0)
                    If Double.IsNaN(SpcDst) Then Exit Sub
                    Dim CurDst As Double = SpcDst
                    Do While CurDst < HorDst - 0.0000001
                        FrcLst.Add(CurDst / HorDst)
                        CurDst += SpcDst
                    Loop
                Case Else
                    Exit Sub
            End Select
            If FrcLst.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Spacing Exceeds Distance, No Points !", True)
                Exit Sub
            End If

            Dim DifVec As Vector3d = BegPnt.Value.GetVectorTo(EndPnt.Value)
            Dim LocLst As List(Of Point3d) = FrcLst.Select(Function(CurFrc) BegPnt.Value + DifVec * CurFrc).ToList
            If AddNew(LocLst, "INT", False).Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>Add points on the line between two points at distances along it from the first, elevations graded</summary>
    Public Sub OnLine()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BegPnt As Point3d? = AskLocation("Line Begin Point")
            If Not BegPnt.HasValue Then Exit Sub
            Dim EndPnt As Point3d? = AskLocation("Line End Point", BegPnt.Value)
            If Not EndPnt.HasValue Then Exit Sub
            Dim HorDst As Double = SupExtPoint3d.DistanceTo(BegPnt.Value, EndPnt.Value, False)
            If HorDst = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points Coincide !", True)
                Exit Sub
            End If
            Dim DifVec As Vector3d = BegPnt.Value.GetVectorTo(EndPnt.Value)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Line Length: " & HorDst.ToString("0.000"), True)

            ' * Distances until Enter; beyond the end the line is extended
            Dim LocLst As New List(Of Point3d)
            Do
                Dim DstOpt As New PromptDoubleOptions(vbCrLf & "DS> Distance Along Line <Enter to End>:")
                DstOpt.AllowNone = True
                Dim DstRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(DstOpt)
                If DstRes.Status = PromptStatus.Cancel Then Exit Sub
                If DstRes.Status <> PromptStatus.OK Then Exit Do
                Dim NewPnt As Point3d = BegPnt.Value + DifVec * (DstRes.Value / HorDst)
                LocLst.Add(NewPnt)
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, NewPnt, 8)
            Loop
            SupExtEditor.DrawClear(SupExtEditor.ActEdt)
            If AddNew(LocLst, "LIN", False).Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Add points by station and offset from the line between two points (offsets right of the
    ''' line positive), elevations graded along the line.
    ''' </summary>
    Public Sub Offset()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BegPnt As Point3d? = AskLocation("Baseline Begin Point")
            If Not BegPnt.HasValue Then Exit Sub
            Dim EndPnt As Point3d? = AskLocation("Baseline End Point", BegPnt.Value)
            If Not EndPnt.HasValue Then Exit Sub
            Dim HorDst As Double = SupExtPoint3d.DistanceTo(BegPnt.Value, EndPnt.Value, False)
            If HorDst = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points Coincide !", True)
                Exit Sub
            End If
            Dim DifVec As Vector3d = BegPnt.Value.GetVectorTo(EndPnt.Value)
            ' * The unit vector right of the line, in plan
            Dim RgtVec As New Vector3d(DifVec.Y / HorDst, -DifVec.X / HorDst, 0)

            Dim LocLst As New List(Of Point3d)
            Do
                Dim StaOpt As New PromptDoubleOptions(vbCrLf & "DS> Station (Distance Along) <Enter to End>:")
                StaOpt.AllowNone = True
                Dim StaRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(StaOpt)
                If StaRes.Status = PromptStatus.Cancel Then Exit Sub
                If StaRes.Status <> PromptStatus.OK Then Exit Do
                Dim OfsOpt As New PromptDoubleOptions(vbCrLf & "DS> Offset (Right +, Left -):")
                Dim OfsRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(OfsOpt)
                If OfsRes.Status <> PromptStatus.OK Then Exit Sub
                Dim NewPnt As Point3d = BegPnt.Value + DifVec * (StaRes.Value / HorDst) + RgtVec * OfsRes.Value
                LocLst.Add(NewPnt)
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, NewPnt, 8)
            Loop
            SupExtEditor.DrawClear(SupExtEditor.ActEdt)
            If AddNew(LocLst, "OFS", False).Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>Add points from a base point along a direction on a slope: elevation rises by the slope over the distance</summary>
    Public Sub OnSlope()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim BasPnt As Point3d? = AskLocation("Base Point")
            If Not BasPnt.HasValue Then Exit Sub
            Dim DirAng As Double = ComSupport.GetDirection(SupExtEditor.ActEdt, "Slope Direction", "PntAddSlp")
            If Double.IsNaN(DirAng) Then Exit Sub
            Dim SlpVal As Double = CDbl(GenRegistry.RegGetValue("TaltaZa", "PntCmdUtl", "SlpVal", -2.0))
            If Not ComSupport.GetSlope(SupExtEditor.ActEdt, "Slope", SlpVal) Then Exit Sub
            GenRegistry.RegPutValue("TaltaZa", "PntCmdUtl", "SlpVal", SlpVal)

            Dim LocLst As New List(Of Point3d)
            Do
                Dim DstOpt As New PromptDoubleOptions(vbCrLf & "DS> Horizontal Distance <Enter to End>:")
                DstOpt.AllowNone = True
                Dim DstRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDouble(DstOpt)
                If DstRes.Status = PromptStatus.Cancel Then Exit Sub
                If DstRes.Status <> PromptStatus.OK Then Exit Do
                Dim NewPnt As New Point3d(BasPnt.Value.X + DstRes.Value * Math.Cos(DirAng), BasPnt.Value.Y + DstRes.Value * Math.Sin(DirAng),
                                          BasPnt.Value.Z + DstRes.Value * SlpVal / 100.0)
                LocLst.Add(NewPnt)
                SupExtEditor.DrawDot(SupExtEditor.ActEdt, NewPnt, 8)
            Loop
            SupExtEditor.DrawClear(SupExtEditor.ActEdt)
            If AddNew(LocLst, "SLP", False).Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

#End Region

#Region "Intersections"

    ''' <summary>Add the point where the lines from two points along two directions meet</summary>
    Public Sub IsectBrgBrg()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim OnePnt As Point3d? = AskLocation("First Point")
            If Not OnePnt.HasValue Then Exit Sub
            Dim OneAng As Double = ComSupport.GetDirection(SupExtEditor.ActEdt, "Direction From First Point", "PntIntBrg")
            If Double.IsNaN(OneAng) Then Exit Sub
            Dim TwoPnt As Point3d? = AskLocation("Second Point")
            If Not TwoPnt.HasValue Then Exit Sub
            Dim TwoAng As Double = ComSupport.GetDirection(SupExtEditor.ActEdt, "Direction From Second Point", "PntIntBrg")
            If Double.IsNaN(TwoAng) Then Exit Sub
            Dim IntPnt As Point3d? = LineLine(OnePnt.Value, OneAng, TwoPnt.Value, TwoAng)
            If Not IntPnt.HasValue Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Directions Are Parallel, No Intersection !", True)
                Exit Sub
            End If
            If AddNew(New List(Of Point3d) From {IntPnt.Value}, "INT").Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>Add the point(s) where the line from one point along a direction meets the circle of a distance about another</summary>
    Public Sub IsectBrgDis()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim OnePnt As Point3d? = AskLocation("Direction Point")
            If Not OnePnt.HasValue Then Exit Sub
            Dim OneAng As Double = ComSupport.GetDirection(SupExtEditor.ActEdt, "Direction From Point", "PntIntBrd")
            If Double.IsNaN(OneAng) Then Exit Sub
            Dim TwoPnt As Point3d? = AskLocation("Distance Point")
            If Not TwoPnt.HasValue Then Exit Sub
            Dim TwoDst As Double = AskDistance("Distance From Point", "IntDs2", 10.0, TwoPnt)
            If Double.IsNaN(TwoDst) Then Exit Sub
            Dim SolLst As List(Of Point3d) = LineCircle(OnePnt.Value, OneAng, TwoPnt.Value, TwoDst)
            If SolLst.Count = 0 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Direction Misses the Distance, No Intersection !", True)
                Exit Sub
            End If
            SolLst = ChooseSolution(SolLst)
            If SolLst.Count = 0 Then Exit Sub
            If AddNew(SolLst, "INT").Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>Add the point(s) where the circles of two distances about two points meet (both solutions offered)</summary>
    Public Sub IsectDisDis()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim OnePnt As Point3d? = AskLocation("First Point")
            If Not OnePnt.HasValue Then Exit Sub
            Dim OneDst As Double = AskDistance("Distance From First Point", "IntDs1", 10.0, OnePnt)
            If Double.IsNaN(OneDst) Then Exit Sub
            Dim TwoPnt As Point3d? = AskLocation("Second Point")
            If Not TwoPnt.HasValue Then Exit Sub
            Dim TwoDst As Double = AskDistance("Distance From Second Point", "IntDs2", 10.0, TwoPnt)
            If Double.IsNaN(TwoDst) Then Exit Sub

            ' * Along the centre line to the chord, then half the chord either side
            Dim CenDst As Double = SupExtPoint3d.DistanceTo(OnePnt.Value, TwoPnt.Value, False)
            If CenDst = 0 OrElse CenDst > OneDst + TwoDst OrElse CenDst < Math.Abs(OneDst - TwoDst) Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Distances Do Not Meet, No Intersection !", True)
                Exit Sub
            End If
            Dim AlgDst As Double = (OneDst ^ 2 - TwoDst ^ 2 + CenDst ^ 2) / (2 * CenDst)
            Dim HlfChd As Double = Math.Sqrt(Math.Max(0, OneDst ^ 2 - AlgDst ^ 2))
            Dim DirX As Double = (TwoPnt.Value.X - OnePnt.Value.X) / CenDst, DirY As Double = (TwoPnt.Value.Y - OnePnt.Value.Y) / CenDst
            Dim MidX As Double = OnePnt.Value.X + AlgDst * DirX, MidY As Double = OnePnt.Value.Y + AlgDst * DirY
            Dim SolLst As New List(Of Point3d) From {New Point3d(MidX - HlfChd * DirY, MidY + HlfChd * DirX, OnePnt.Value.Z)}
            If HlfChd > 0 Then SolLst.Add(New Point3d(MidX + HlfChd * DirY, MidY - HlfChd * DirX, OnePnt.Value.Z))
            SolLst = ChooseSolution(SolLst)
            If SolLst.Count = 0 Then Exit Sub
            If AddNew(SolLst, "INT").Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>Add the point where the line through points one and two meets the line through points three and four</summary>
    Public Sub Isect4Points()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntLst As New List(Of Point3d)
            For Each PmtStr As String In {"First Line Begin Point", "First Line End Point", "Second Line Begin Point", "Second Line End Point"}
                Dim CurPnt As Point3d? = AskLocation(PmtStr, If(PntLst.Count Mod 2 = 1, PntLst.Last, Nothing))
                If Not CurPnt.HasValue Then Exit Sub
                PntLst.Add(CurPnt.Value)
            Next
            Dim IntPnt As Point3d? = Nothing
            If PntLst(0).DistanceTo(PntLst(1)) > 0 AndAlso PntLst(2).DistanceTo(PntLst(3)) > 0 Then
                IntPnt = LineLine(PntLst(0), SupExtPoint3d.To2D(PntLst(0)).GetVectorTo(SupExtPoint3d.To2D(PntLst(1))).Angle,
                                  PntLst(2), SupExtPoint3d.To2D(PntLst(2)).GetVectorTo(SupExtPoint3d.To2D(PntLst(3))).Angle)
            End If
            If Not IntPnt.HasValue Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Lines Are Parallel, No Intersection !", True)
                Exit Sub
            End If
            ' * The elevation graded along the first line
            Dim OneLen As Double = SupExtPoint3d.DistanceTo(PntLst(0), PntLst(1), False)
            Dim AlgDst As Double = SupExtPoint3d.DistanceTo(PntLst(0), IntPnt.Value, False)
            If (IntPnt.Value.X - PntLst(0).X) * (PntLst(1).X - PntLst(0).X) + (IntPnt.Value.Y - PntLst(0).Y) * (PntLst(1).Y - PntLst(0).Y) < 0 Then AlgDst = -AlgDst
            Dim IntElv As Double = PntLst(0).Z + (PntLst(1).Z - PntLst(0).Z) * AlgDst / OneLen
            If AddNew(New List(Of Point3d) From {New Point3d(IntPnt.Value.X, IntPnt.Value.Y, IntElv)}, "INT").Count > 0 Then ActTrn.Commit()
        End Using

    End Sub

#End Region

End Module
