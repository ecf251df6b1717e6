Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports DotNetSupp

''' <summary>
''' Point3d helpers: validity, text forms, midpoints, flattening, 2D/3D distances, and lists of
''' points (extents, orientation, averages).
''' </summary>
Public Module SupExtPoint3d

    ''' <summary>Return True for a point other than the origin; the origin stands for "no point"</summary>
    <Extension>
    Public Function IsValid(ChkPnt As Point3d) As Boolean
        If Double.IsNaN(ChkPnt.X) OrElse Double.IsNaN(ChkPnt.Y) OrElse Double.IsNaN(ChkPnt.Z) Then Return False
        Return Not (ChkPnt.X = 0 AndAlso ChkPnt.Y = 0 AndAlso ChkPnt.Z = 0)
    End Function

    ''' <summary>Return True for extents that span something: minimum not above maximum and not both at the origin</summary>
    <Extension>
    Public Function IsValid(CurExt As Extents3d) As Boolean
        If CurExt.MinPoint.X > CurExt.MaxPoint.X OrElse CurExt.MinPoint.Y > CurExt.MaxPoint.Y OrElse CurExt.MinPoint.Z > CurExt.MaxPoint.Z Then Return False
        Return Not (CurExt.MinPoint.IsEqualTo(Point3d.Origin) AndAlso CurExt.MaxPoint.IsEqualTo(Point3d.Origin))
    End Function

    ''' <summary>Return True for a string with content (DotNetSupp's GenStrings.IsValid); here so unqualified IsValid calls find all overloads in one module</summary>
    Public Function IsValid(InpStr As String) As Boolean
        Return GenStrings.IsValid(InpStr)
    End Function

    ''' <summary>Return the point's X and Y as a Point2d</summary>
    <Extension>
    Public Function To2D(CurPnt As Point3d) As Point2d
        Return New Point2d(CurPnt.X, CurPnt.Y)
    End Function

    ''' <summary>Return the point half way between two points</summary>
    Public Function HalfWayTo(OnePnt As Point3d, TwoPnt As Point3d) As Point3d
        Return New Point3d((OnePnt.X + TwoPnt.X) / 2, (OnePnt.Y + TwoPnt.Y) / 2, (OnePnt.Z + TwoPnt.Z) / 2)
    End Function

    ''' <summary>Return the point with its Z set to an elevation</summary>
    Public Function Flattened(CurPnt As Point3d, ElvVal As Double) As Point3d
        Return New Point3d(CurPnt.X, CurPnt.Y, ElvVal)
    End Function

    ''' <summary>Return the distance between two points, horizontal unless Use3d</summary>
    Public Function DistanceTo(OnePnt As Point3d, TwoPnt As Point3d, Use3d As Boolean) As Double
        Return ExtMath.Distance(OnePnt, TwoPnt, Use3d)
    End Function

    ''' <summary>Return "X,Y,Z" with each value in a number format ("" = full precision), invariant culture</summary>
    Public Function ToStringXYZ(CurPnt As Point3d, NumFmt As String) As String
        If GenStrings.IsInvalid(NumFmt) Then NumFmt = "R"
        Return CurPnt.X.ToString(NumFmt, CultureInfo.InvariantCulture) & "," &
               CurPnt.Y.ToString(NumFmt, CultureInfo.InvariantCulture) & "," &
               CurPnt.Z.ToString(NumFmt, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Read a point from comma separated values in the order given, e.g. "XYZ" or "YXZ"</summary>
    Public Function Str2P3D(PntStr As String, OrdStr As String) As Point3d
        Dim ValLst() As String = PntStr.Split(","c)
        Dim CrdX As Double = 0, CrdY As Double = 0, CrdZ As Double = 0
        For ValIdx As Integer = 0 To Math.Min(ValLst.Length, OrdStr.Length) - 1
            Dim CrdVal As Double = Double.Parse(ValLst(ValIdx).Trim, CultureInfo.InvariantCulture)
            Select Case Char.ToUpper(OrdStr(ValIdx))
                Case "X"c : CrdX = CrdVal
                Case "Y"c : CrdY = CrdVal
                Case "Z"c : CrdZ = CrdVal
            End Select
        Next
        Return New Point3d(CrdX, CrdY, CrdZ)
    End Function

    ''' <summary>Return True when the points run clockwise in plan (negative signed area)</summary>
    <Extension>
    Public Function Clockwise(PntLst As List(Of Point3d)) As Boolean
        Dim SgnAre As Double = 0
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim CurPnt As Point3d = PntLst(PntIdx)
            Dim NxtPnt As Point3d = PntLst((PntIdx + 1) Mod PntLst.Count)
            SgnAre += CurPnt.X * NxtPnt.Y - NxtPnt.X * CurPnt.Y
        Next
        Return SgnAre < 0
    End Function

    ''' <summary>Return the extents enclosing every point of a list</summary>
    <Extension>
    Public Function Extents(PntLst As List(Of Point3d)) As Extents3d
        If PntLst.Count = 0 Then Return New Extents3d
        Dim CurExt As New Extents3d(PntLst(0), PntLst(0))
        For Each CurPnt As Point3d In PntLst
            CurExt.AddPoint(CurPnt)
        Next
        Return CurExt
    End Function

    ''' <summary>Return True when all points share one Z, compared at a number of decimals (-1 = exactly)</summary>
    <Extension>
    Public Function IsFlat(PntLst As List(Of Point3d), DecNum As Integer) As Boolean
        If PntLst.Count = 0 Then Return True
        Dim FstZ As Double = PntLst(0).Z
        For Each CurPnt As Point3d In PntLst
            If DecNum < 0 Then
                If CurPnt.Z <> FstZ Then Return False
            ElseIf Math.Round(CurPnt.Z, DecNum) <> Math.Round(FstZ, DecNum) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>Return True when two points coincide within the global point tolerance, in plan when Use2d</summary>
    <Extension>
    Public Function FuzzEquals(OnePnt As Point3d, TwoPnt As Point3d, Use2d As Boolean) As Boolean
        Return DistanceTo(OnePnt, TwoPnt, Not Use2d) <= Tolerance.Global.EqualPoint
    End Function

    ''' <summary>Add a point to a list unless the list holds it already</summary>
    Public Sub CheckAdd(PntLst As List(Of Point3d), AddPnt As Point3d)
        If Not PntLst.Contains(AddPnt) Then PntLst.Add(AddPnt)
    End Sub

    ''' <summary>Return the last point of a list</summary>
    Public Function Last(PntLst As List(Of Point3d)) As Point3d
        Return PntLst(PntLst.Count - 1)
    End Function

    ''' <summary>Return the average of a list of points</summary>
    Public Function Average(PntLst As List(Of Point3d)) As Point3d
        If PntLst.Count = 0 Then Return New Point3d
        Dim SumX As Double = 0, SumY As Double = 0, SumZ As Double = 0
        For Each CurPnt As Point3d In PntLst
            SumX += CurPnt.X : SumY += CurPnt.Y : SumZ += CurPnt.Z
        Next
        Return New Point3d(SumX / PntLst.Count, SumY / PntLst.Count, SumZ / PntLst.Count)
    End Function

    ''' <summary>
    ''' Weed a vertex list in place: an inner vertex goes when it lies closer than MinDis to the
    ''' last kept vertex, or when the line turns there by less than DefAng degrees and the last
    ''' kept vertex is less than MaxDis away. Ends are always kept.
    ''' </summary>
    Public Sub Weed(PntLst As List(Of Point3d), DefAng As Double, MinDis As Double, MaxDis As Double)
        If PntLst.Count < 3 Then Exit Sub
        Dim KepLst As New List(Of Point3d) From {PntLst(0)}
        For PntIdx As Integer = 1 To PntLst.Count - 2
            Dim PrvPnt As Point3d = KepLst(KepLst.Count - 1)
            Dim CurPnt As Point3d = PntLst(PntIdx)
            Dim PrvDis As Double = DistanceTo(PrvPnt, CurPnt, False)
            If PrvDis < MinDis Then Continue For
            Dim TrnAng As Double = Math.Abs(ExtMath.Azimuth(CurPnt, PntLst(PntIdx + 1)) - ExtMath.Azimuth(PrvPnt, CurPnt))
            If TrnAng > 180.0 Then TrnAng = 360.0 - TrnAng
            If TrnAng < DefAng AndAlso PrvDis < MaxDis Then Continue For
            KepLst.Add(CurPnt)
        Next
        KepLst.Add(PntLst(PntLst.Count - 1))
        PntLst.Clear()
        PntLst.AddRange(KepLst)
    End Sub

    ''' <summary>How Centroid picks its point: the area centroid, or a point surely inside the outline</summary>
    Public Enum CentroidMethod
        Standard = 0
        AlwaysInside = 1
    End Enum

    ''' <summary>
    ''' Return the area centroid of a closed outline (the average for fewer than three points or no
    ''' area). AlwaysInside moves a centroid that falls outside (e.g. of an L or U shape) to the
    ''' middle of the widest inside span on the centroid's Y line. Z is the average Z.
    ''' </summary>
    Public Function Centroid(PntLst As List(Of Point3d), CtrMth As CentroidMethod) As Point3d
        Dim AvgPnt As Point3d = Average(PntLst)
        If PntLst.Count < 3 Then Return AvgPnt
        ' * Area centroid about the first point (shoelace)
        Dim OrgPnt As Point3d = PntLst(0), AreSum As Double = 0, CenX As Double = 0, CenY As Double = 0
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim OnePnt As Point3d = PntLst(PntIdx), TwoPnt As Point3d = PntLst((PntIdx + 1) Mod PntLst.Count)
            Dim OneX As Double = OnePnt.X - OrgPnt.X, OneY As Double = OnePnt.Y - OrgPnt.Y
            Dim TwoX As Double = TwoPnt.X - OrgPnt.X, TwoY As Double = TwoPnt.Y - OrgPnt.Y
            Dim CrsVal As Double = OneX * TwoY - TwoX * OneY
            AreSum += CrsVal
            CenX += (OneX + TwoX) * CrsVal
            CenY += (OneY + TwoY) * CrsVal
        Next
        If Math.Abs(AreSum) < 0.000000001 Then Return AvgPnt
        Dim CtrPnt As New Point3d(OrgPnt.X + CenX / (3 * AreSum), OrgPnt.Y + CenY / (3 * AreSum), AvgPnt.Z)
        If CtrMth = CentroidMethod.Standard OrElse IsInside(PntLst, CtrPnt) Then Return CtrPnt
        ' * Crossings of the outline with the centroid's Y line, paired into inside spans
        Dim CrsLst As New List(Of Double)
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim OnePnt As Point3d = PntLst(PntIdx), TwoPnt As Point3d = PntLst((PntIdx + 1) Mod PntLst.Count)
            If (OnePnt.Y > CtrPnt.Y) <> (TwoPnt.Y > CtrPnt.Y) Then
                CrsLst.Add(OnePnt.X + (CtrPnt.Y - OnePnt.Y) * (TwoPnt.X - OnePnt.X) / (TwoPnt.Y - OnePnt.Y))
            End If
        Next
        CrsLst.Sort()
        Dim BstWid As Double = -1
        For CrsIdx As Integer = 0 To CrsLst.Count - 2 Step 2
            If CrsLst(CrsIdx + 1) - CrsLst(CrsIdx) > BstWid Then
                BstWid = CrsLst(CrsIdx + 1) - CrsLst(CrsIdx)
                CtrPnt = New Point3d((CrsLst(CrsIdx) + CrsLst(CrsIdx + 1)) / 2, CtrPnt.Y, CtrPnt.Z)
            End If
        Next
        Return CtrPnt
    End Function

    ''' <summary>True when a point lies inside a closed outline, in plan (even-odd rule)</summary>
    Private Function IsInside(PntLst As List(Of Point3d), ChkPnt As Point3d) As Boolean
        Dim InsFlg As Boolean = False
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim OnePnt As Point3d = PntLst(PntIdx), TwoPnt As Point3d = PntLst((PntIdx + 1) Mod PntLst.Count)
            If (OnePnt.Y > ChkPnt.Y) <> (TwoPnt.Y > ChkPnt.Y) AndAlso
               ChkPnt.X < OnePnt.X + (ChkPnt.Y - OnePnt.Y) * (TwoPnt.X - OnePnt.X) / (TwoPnt.Y - OnePnt.Y) Then InsFlg = Not InsFlg
        Next
        Return InsFlg
    End Function

    ''' <summary>True for a list of three or more points whose last point repeats the first (in plan)</summary>
    <Extension>
    Public Function IsClosed(PntLst As List(Of Point3d)) As Boolean
        If PntLst.Count < 3 Then Return False
        Return FuzzEquals(PntLst(0), PntLst(PntLst.Count - 1), True)
    End Function

    ''' <summary>
    ''' Return the points of a ring without its closing repeats (trailing points within Tol of the
    ''' first); with AddCls one copy of the first point is put back at the end.
    ''' </summary>
    <Extension>
    Public Function Closed(PntLst As List(Of Point3d), AddCls As Boolean, Tol As Double) As List(Of Point3d)
        Dim NewLst As New List(Of Point3d)(PntLst)
        Do While NewLst.Count > 1 AndAlso NewLst(0).DistanceTo(NewLst(NewLst.Count - 1)) <= Tol
            NewLst.RemoveAt(NewLst.Count - 1)
        Loop
        If AddCls AndAlso NewLst.Count > 0 Then NewLst.Add(NewLst(0))
        Return NewLst
    End Function

    ''' <summary>
    ''' Return True when a point lies inside a polygon in plan (crossing count; the polygon may or
    ''' may not repeat its first point). A point on an edge counts as inside when OnEdge.
    ''' </summary>
    Public Function Encloses(PolLst As List(Of Point3d), ChkPnt As Point3d, Optional OnEdge As Boolean = True) As Boolean
        If PolLst Is Nothing OrElse PolLst.Count < 3 Then Return False
        Dim IsInns As Boolean = False
        Dim PrvIdx As Integer = PolLst.Count - 1
        For CurIdx As Integer = 0 To PolLst.Count - 1
            Dim CurPnt As Point3d = PolLst(CurIdx), PrvPnt As Point3d = PolLst(PrvIdx)
            ' * A point on this edge
            Dim CrsVal As Double = (PrvPnt.X - CurPnt.X) * (ChkPnt.Y - CurPnt.Y) - (PrvPnt.Y - CurPnt.Y) * (ChkPnt.X - CurPnt.X)
            If Math.Abs(CrsVal) < 0.000000001 AndAlso ChkPnt.X >= Math.Min(CurPnt.X, PrvPnt.X) AndAlso ChkPnt.X <= Math.Max(CurPnt.X, PrvPnt.X) AndAlso
               ChkPnt.Y >= Math.Min(CurPnt.Y, PrvPnt.Y) AndAlso ChkPnt.Y <= Math.Max(CurPnt.Y, PrvPnt.Y) Then Return OnEdge
            If (CurPnt.Y > ChkPnt.Y) <> (PrvPnt.Y > ChkPnt.Y) AndAlso
               ChkPnt.X < (PrvPnt.X - CurPnt.X) * (ChkPnt.Y - CurPnt.Y) / (PrvPnt.Y - CurPnt.Y) + CurPnt.X Then IsInns = Not IsInns
            PrvIdx = CurIdx
        Next
        Return IsInns
    End Function

    ''' <summary>Set a point's Z to an elevation</summary>
    <Extension>
    Public Sub SetElevAbsolute(ByRef CurPnt As Point3d, ElvVal As Double)
        CurPnt = New Point3d(CurPnt.X, CurPnt.Y, ElvVal)
    End Sub

    ''' <summary>Raise a point's Z by a difference</summary>
    <Extension>
    Public Sub SetElevRelative(ByRef CurPnt As Point3d, ElvDif As Double)
        CurPnt = New Point3d(CurPnt.X, CurPnt.Y, CurPnt.Z + ElvDif)
    End Sub

    ''' <summary>Remove repeated points, keeping the first; in plan only when Use2d</summary>
    Public Sub PurgeDups(PntLst As List(Of Point3d), Use2d As Boolean)
        Dim SeeSet As New HashSet(Of String)
        Dim KepLst As New List(Of Point3d)
        For Each CurPnt As Point3d In PntLst
            Dim PntKey As String = Math.Round(CurPnt.X, 8).ToString("R", CultureInfo.InvariantCulture) & "," & Math.Round(CurPnt.Y, 8).ToString("R", CultureInfo.InvariantCulture) &
                If(Use2d, "", "," & Math.Round(CurPnt.Z, 8).ToString("R", CultureInfo.InvariantCulture))
            If SeeSet.Add(PntKey) Then KepLst.Add(CurPnt)
        Next
        PntLst.Clear()
        PntLst.AddRange(KepLst)
    End Sub

    ''' <summary>Return the elevations (Z) of the points, in order</summary>
    Public Function Elevations(PntLst As List(Of Point3d)) As List(Of Double)
        Return PntLst.Select(Function(CurPnt) CurPnt.Z).ToList
    End Function

    ''' <summary>Two points, e.g. the ends of a piece</summary>
    Public Structure Point3dPair
        Dim Item1 As Point3d
        Dim Item2 As Point3d
        Public Sub New(ValOne As Point3d, ValTwo As Point3d)
            Me.Item1 = ValOne
            Me.Item2 = ValTwo
        End Sub
        ''' <summary>Return the plan distance between the two points</summary>
        Public Function Distance2D() As Double
            Return ExtMath.Distance(Item1, Item2, False)
        End Function
    End Structure

    ''' <summary>Return the point of a list nearest to a point in plan; RnkIdx 1 gives the second nearest and so on</summary>
    Public Function ClosestTo(PntLst As List(Of Point3d), RefPnt As Point3d, RnkIdx As Integer) As Point3d
        Return PntLst.OrderBy(Function(CurPnt) ExtMath.Distance(CurPnt, RefPnt, False)).ElementAt(Math.Min(RnkIdx, PntLst.Count - 1))
    End Function

    ''' <summary>Return the point scaled about a base point, each axis by its own factor</summary>
    Public Function ScaleBy(CurPnt As Point3d, BasPnt As Point3d, SclFac As Scale3d) As Point3d
        Return New Point3d(BasPnt.X + (CurPnt.X - BasPnt.X) * SclFac.X, BasPnt.Y + (CurPnt.Y - BasPnt.Y) * SclFac.Y, BasPnt.Z + (CurPnt.Z - BasPnt.Z) * SclFac.Z)
    End Function

    ''' <summary>Set a point from "X,Y,Z" text (see ToStringXYZ); a missing Z is 0</summary>
    Public Sub SetByString(ByRef CurPnt As Point3d, PntStr As String)
        CurPnt = Str2P3D(PntStr, "XYZ")
    End Sub

    ''' <summary>Remove the points that are no point (the origin, see IsValid)</summary>
    Public Sub PurgeZero(PntLst As List(Of Point3d))
        PntLst.RemoveAll(Function(CurPnt) Not IsValid(CurPnt))
    End Sub

    ''' <summary>Return the points inside extents in plan, edges included</summary>
    Public Function InteriorPts(PntLst As List(Of Point3d), LimExt As Extents3d) As List(Of Point3d)
        Return PntLst.Where(Function(CurPnt) CurPnt.X >= LimExt.MinPoint.X AndAlso CurPnt.X <= LimExt.MaxPoint.X AndAlso
                                             CurPnt.Y >= LimExt.MinPoint.Y AndAlso CurPnt.Y <= LimExt.MaxPoint.Y).ToList
    End Function

    ''' <summary>Return the side of the line from BegPnt to EndPnt a point lies on in plan: 1 left, -1 right, 0 on it</summary>
    Public Function WhichSide(ChkPnt As Point3d, BegPnt As Point3d, EndPnt As Point3d) As Integer
        Dim CrsVal As Double = (EndPnt.X - BegPnt.X) * (ChkPnt.Y - BegPnt.Y) - (EndPnt.Y - BegPnt.Y) * (ChkPnt.X - BegPnt.X)
        If Math.Abs(CrsVal) <= Tolerance.Global.EqualPoint Then Return 0
        Return Math.Sign(CrsVal)
    End Function

    ''' <summary>
    ''' Return the horizontal distance from BegPnt to where the grade from BegPnt to EndPnt reaches
    ''' an elevation, e.g. 25 for elevation 105 between Z 100 and Z 120 over 100 units. A level
    ''' line gives 0.
    ''' </summary>
    Public Function DistOnLine(BegPnt As Point3d, EndPnt As Point3d, ElvVal As Double) As Double
        If EndPnt.Z = BegPnt.Z Then Return 0
        Return ExtMath.Distance(BegPnt, EndPnt, False) * (ElvVal - BegPnt.Z) / (EndPnt.Z - BegPnt.Z)
    End Function

    ''' <summary>Return a point with its coordinates rounded to a number of decimals</summary>
    Public Function Rounded(CurPnt As Point3d, DecNum As Integer) As Point3d
        Return New Point3d(Math.Round(CurPnt.X, DecNum), Math.Round(CurPnt.Y, DecNum), Math.Round(CurPnt.Z, DecNum))
    End Function

    ''' <summary>Return a point moved east (along X) by a distance</summary>
    Public Function East(CurPnt As Point3d, DstVal As Double) As Point3d
        Return New Point3d(CurPnt.X + DstVal, CurPnt.Y, CurPnt.Z)
    End Function

    ''' <summary>Return a point moved north (along Y) by a distance</summary>
    Public Function North(CurPnt As Point3d, DstVal As Double) As Point3d
        Return New Point3d(CurPnt.X, CurPnt.Y + DstVal, CurPnt.Z)
    End Function

    ''' <summary>Compare two points by X, then by Y (for List.Sort)</summary>
    Public Function Point3dByXY(OnePnt As Point3d, TwoPnt As Point3d) As Integer
        Dim CmpVal As Integer = OnePnt.X.CompareTo(TwoPnt.X)
        If CmpVal <> 0 Then Return CmpVal
        Return OnePnt.Y.CompareTo(TwoPnt.Y)
    End Function

    ''' <summary>Sort points by their plan distance from a base point, nearest first</summary>
    Public Sub SortByDist(PntLst As List(Of Point3d), BasPnt As Point3d)
        Dim SrtLst As List(Of Point3d) = PntLst.OrderBy(Function(CurPnt) ExtMath.Distance(BasPnt, CurPnt, False)).ToList
        PntLst.Clear()
        PntLst.AddRange(SrtLst)
    End Sub

    ''' <summary>
    ''' Return one segment per point of a line of points, from the point out to one side: along the
    ''' bisector of the angle between the segments meeting there (square to the first or last
    ''' segment at the ends), a length long, to the right of the line's direction when RgtSid,
    ''' else to the left. The segment ends keep the point's elevation.
    ''' </summary>
    Public Function Bisectors(PntLst As List(Of Point3d), SegLen As Double, RgtSid As Boolean) As List(Of Segment)
        Bisectors = New List(Of Segment)
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim CurPnt As Point3d = PntLst(PntIdx)
            ' * Unit directions of the segments arriving at and leaving the point (plan)
            Dim InnVec As Vector3d = If(PntIdx > 0, PlanUnit(PntLst(PntIdx - 1), CurPnt), New Vector3d)
            Dim OutVec As Vector3d = If(PntIdx < PntLst.Count - 1, PlanUnit(CurPnt, PntLst(PntIdx + 1)), New Vector3d)
            Dim DirVec As Vector3d = InnVec + OutVec
            If DirVec.Length = 0 Then DirVec = If(OutVec.Length > 0, OutVec, InnVec)
            If DirVec.Length = 0 Then Continue For
            DirVec = DirVec.GetNormal
            ' * Right normal of the mean direction (left one when not RgtSid)
            Dim NrmVec As Vector3d = If(RgtSid, New Vector3d(DirVec.Y, -DirVec.X, 0), New Vector3d(-DirVec.Y, DirVec.X, 0))
            Bisectors.Add(New Segment(CurPnt, CurPnt + NrmVec * SegLen))
        Next
    End Function

    ''' <summary>Unit vector in plan from one point to another (zero when they coincide in plan)</summary>
    Private Function PlanUnit(BegPnt As Point3d, EndPnt As Point3d) As Vector3d
        Dim DirVec As New Vector3d(EndPnt.X - BegPnt.X, EndPnt.Y - BegPnt.Y, 0)
        If DirVec.Length = 0 Then Return DirVec
        Return DirVec.GetNormal
    End Function

    ''' <summary>Return "X,Y" with each value in a number format ("" = full precision), invariant culture: KML's "longitude,latitude" when X holds longitude</summary>
    Public Function ToStringXY(CurPnt As Point3d, NumFmt As String) As String
        If GenStrings.IsInvalid(NumFmt) Then NumFmt = "R"
        Return CurPnt.X.ToString(NumFmt, CultureInfo.InvariantCulture) & "," &
               CurPnt.Y.ToString(NumFmt, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Return "Y,X" at full precision, invariant culture: "latitude,longitude" for web maps when X holds longitude</summary>
    Public Function ToStringYX(CurPnt As Point3d) As String
        Return CurPnt.Y.ToString("R", CultureInfo.InvariantCulture) & "," &
               CurPnt.X.ToString("R", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Return the points turned about a base point by an angle in degrees (counter-clockwise)</summary>
    Public Function Rotated(PntLst As List(Of Point3d), BasPnt As Point3d, AngDeg As Double) As List(Of Point3d)
        Dim RotMat As Matrix3d = Matrix3d.Rotation(AngDeg * Math.PI / 180, Vector3d.ZAxis, BasPnt)
        Return PntLst.Select(Function(P) P.TransformBy(RotMat)).ToList
    End Function

    ''' <summary>Return the points in the other order</summary>
    Public Function Reversed(PntLst As IEnumerable(Of Point3d)) As List(Of Point3d)
        Reversed = New List(Of Point3d)(PntLst)
        Reversed.Reverse()
    End Function

    ''' <summary>Set the Z of every point of the list to an elevation</summary>
    Public Sub SetElevation(PntLst As List(Of Point3d), ElvVal As Double)
        For PntIdx As Integer = 0 To PntLst.Count - 1
            PntLst(PntIdx) = New Point3d(PntLst(PntIdx).X, PntLst(PntIdx).Y, ElvVal)
        Next
    End Sub

    ''' <summary>Return True when every point of the list lies at Z 0 (a plan figure)</summary>
    Public Function IsZero(PntLst As List(Of Point3d)) As Boolean
        Return PntLst.All(Function(CurPnt) CurPnt.Z = 0)
    End Function

    ''' <summary>Return the first point of a list</summary>
    Public Function First(PntLst As List(Of Point3d)) As Point3d
        Return PntLst(0)
    End Function

    ''' <summary>Return the plan area the points enclose as a polygon (closing side included, winding ignored)</summary>
    Public Function Area(PntLst As List(Of Point3d)) As Double
        Dim SgnAre As Double = 0
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim CurPnt As Point3d = PntLst(PntIdx)
            Dim NxtPnt As Point3d = PntLst((PntIdx + 1) Mod PntLst.Count)
            SgnAre += CurPnt.X * NxtPnt.Y - NxtPnt.X * CurPnt.Y
        Next
        Return Math.Abs(SgnAre) / 2
    End Function

    ''' <summary>Return the length of the path through the points, in plan or in 3D</summary>
    Public Function Length(PntLst As List(Of Point3d), Use3d As Boolean) As Double
        Dim PthLen As Double = 0
        For PntIdx As Integer = 1 To PntLst.Count - 1
            PthLen += ExtMath.Distance(PntLst(PntIdx - 1), PntLst(PntIdx), Use3d)
        Next
        Return PthLen
    End Function

    ''' <summary>
    ''' Return the spacing at each point, one per point: its plan distance from the point before it,
    ''' the first point taking its distance to the second. So a short entry at index 5 means points
    ''' 4 and 5 are close.
    ''' </summary>
    Public Function Distances(PntLst As List(Of Point3d)) As List(Of Double)
        Dim DstLst As New List(Of Double)
        For PntIdx As Integer = 1 To PntLst.Count - 1
            DstLst.Add(ExtMath.Distance(PntLst(PntIdx - 1), PntLst(PntIdx), False))
        Next
        If DstLst.Count > 0 Then DstLst.Insert(0, DstLst(0))
        Return DstLst
    End Function

    ''' <summary>
    ''' Return the grade from one point to another: rise over plan run, rising positive (0.75 for 30
    ''' up over 40). Points above one another give 0.
    ''' </summary>
    Public Function SlopeTo(BegPnt As Point3d, EndPnt As Point3d) As Double
        Dim RunDst As Double = ExtMath.Distance(BegPnt, EndPnt, False)
        If RunDst = 0 Then Return 0
        Return (EndPnt.Z - BegPnt.Z) / RunDst
    End Function

    ''' <summary>Return a point moved south (along -Y) by a distance</summary>
    Public Function South(CurPnt As Point3d, DstVal As Double) As Point3d
        Return New Point3d(CurPnt.X, CurPnt.Y - DstVal, CurPnt.Z)
    End Function

End Module
