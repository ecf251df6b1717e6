Imports System.Runtime.CompilerServices
Imports Teigha.Geometry

''' <summary>
''' CircularArc3d helpers: direction, included angle, plan length and sample points.
''' </summary>
Public Module ExtCircularArc

    ''' <summary>Turning direction of an arc from its start to its end</summary>
    Public Enum ArcDirection
        ClockWise = 0
        CounterClockWise = 1
    End Enum

    ''' <summary>Return the direction of a turn keyword: "Left" (or "L") turns counter-clockwise, anything else clockwise</summary>
    Public Function TurnFromString(TrnStr As String) As ArcDirection
        Return If(TrnStr.Trim.ToUpper.StartsWith("L"), ArcDirection.CounterClockWise, ArcDirection.ClockWise)
    End Function

    ''' <summary>Return the direction a polyline bulge turns: negative bulges turn clockwise</summary>
    Public Function ArcDirFromBulge(BulVal As Double) As ArcDirection
        Return If(BulVal < 0, ArcDirection.ClockWise, ArcDirection.CounterClockWise)
    End Function

    ''' <summary>Return the included angle of an arc in radians (0 for an empty arc)</summary>
    Public Function InteriorAngle(CurArc As CircularArc3d) As Double
        Return Math.Abs(CurArc.EndAngle - CurArc.StartAngle)
    End Function

    ''' <summary>Return the plan length of an arc: radius times included angle</summary>
    Public Function ArcLength2D(CurArc As CircularArc3d) As Double
        Return CurArc.Radius * InteriorAngle(CurArc)
    End Function

    ''' <summary>Return the length along an arc in its own plane (which may be tilted): radius times included angle</summary>
    Public Function ArcLength3D(CurArc As CircularArc3d) As Double
        Return CurArc.Radius * InteriorAngle(CurArc)
    End Function

    ''' <summary>Return points along an arc between its ends (ends excluded), in equal chords that lie within the middle ordinate of the arc</summary>
    <Extension>
    Public Function Points(CurArc As CircularArc3d, Optional MidOrd As Double = 0.01) As List(Of Point3d)
        Points = New List(Of Point3d)
        Dim IncAng As Double = InteriorAngle(CurArc)
        If IncAng = 0 OrElse MidOrd <= 0 Then Exit Function
        ' * A chord over the angle A lies R (1 - cos(A / 2)) inside the arc
        Dim AngStp As Double = 2 * Math.Acos(Math.Max(-1, 1 - MidOrd / CurArc.Radius))
        Dim StpCnt As Integer = CInt(Math.Ceiling(IncAng / AngStp))
        ' * Points turn from the reference vector about the normal, by the arc's angles
        Dim AxsX As Vector3d = CurArc.ReferenceVector.GetNormal
        Dim AxsY As Vector3d = CurArc.Normal.CrossProduct(AxsX).GetNormal
        For StpIdx As Integer = 1 To StpCnt - 1
            Dim CurAng As Double = CurArc.StartAngle + (CurArc.EndAngle - CurArc.StartAngle) * StpIdx / StpCnt
            Points.Add(CurArc.Center + AxsX * (CurArc.Radius * Math.Cos(CurAng)) + AxsY * (CurArc.Radius * Math.Sin(CurAng)))
        Next
    End Function

    ''' <summary>Return True when an arc turns clockwise seen from above (its normal points down)</summary>
    Public Function Clockwise(CurArc As CircularArc3d) As Boolean
        Return CurArc.Normal.Z < 0
    End Function

    ''' <summary>Return True when an arc lies in a level plane (normal along Z)</summary>
    Public Function IsFlat(CurArc As CircularArc3d) As Boolean
        Return Math.Abs(Math.Abs(CurArc.Normal.GetNormal.Z) - 1) < 0.000000001
    End Function

    ''' <summary>Return the point halfway along an arc</summary>
    Public Function ArcMidPoint(CurArc As CircularArc3d) As Point3d
        Dim AxsX As Vector3d = CurArc.ReferenceVector.GetNormal
        Dim AxsY As Vector3d = CurArc.Normal.CrossProduct(AxsX).GetNormal
        Dim MidAng As Double = (CurArc.StartAngle + CurArc.EndAngle) / 2
        Return CurArc.Center + AxsX * (CurArc.Radius * Math.Cos(MidAng)) + AxsY * (CurArc.Radius * Math.Sin(MidAng))
    End Function

    ''' <summary>Return the azimuth (degrees) from the arc centre to its start point</summary>
    Public Function BeginAzimuth(CurArc As CircularArc3d) As Double
        Return ExtMath.Azimuth(CurArc.Center, CurArc.StartPoint)
    End Function

    ''' <summary>Return the azimuth (degrees) from the arc centre to its end point</summary>
    Public Function EndAzimuth(CurArc As CircularArc3d) As Double
        Return ExtMath.Azimuth(CurArc.Center, CurArc.EndPoint)
    End Function

    ''' <summary>
    ''' Fit an arc to points by weighted least squares (centre and radius of the best circle in
    ''' plan), running from the first point to the last in the turn the points follow.
    ''' </summary>
    Public Sub SetWeighted(CurArc As CircularArc3d, PntLst As List(Of Point3d), WeiLst As List(Of Double))
        ' * Circle x² + y² + D x + E y + F = 0: normal equations of the weighted algebraic fit,
        ' * centred on the mean point for conditioning
        Dim SumWei As Double = 0, MeaX As Double = 0, MeaY As Double = 0, MeaZ As Double = 0
        For PntIdx As Integer = 0 To PntLst.Count - 1
            SumWei += WeiLst(PntIdx)
            MeaX += WeiLst(PntIdx) * PntLst(PntIdx).X
            MeaY += WeiLst(PntIdx) * PntLst(PntIdx).Y
            MeaZ += WeiLst(PntIdx) * PntLst(PntIdx).Z
        Next
        MeaX /= SumWei : MeaY /= SumWei : MeaZ /= SumWei
        Dim NrmMat(2, 3) As Double
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim PntX As Double = PntLst(PntIdx).X - MeaX, PntY As Double = PntLst(PntIdx).Y - MeaY
            Dim RowVal() As Double = {PntX, PntY, 1, -(PntX * PntX + PntY * PntY)}
            For RowIdx As Integer = 0 To 2
                For ColIdx As Integer = 0 To 3
                    NrmMat(RowIdx, ColIdx) += WeiLst(PntIdx) * RowVal(RowIdx) * RowVal(ColIdx)
                Next
            Next
        Next
        ' * Gauss elimination with partial pivoting
        For PivIdx As Integer = 0 To 2
            Dim MaxRow As Integer = PivIdx
            For RowIdx As Integer = PivIdx + 1 To 2
                If Math.Abs(NrmMat(RowIdx, PivIdx)) > Math.Abs(NrmMat(MaxRow, PivIdx)) Then MaxRow = RowIdx
            Next
            For ColIdx As Integer = 0 To 3
                Dim TmpVal As Double = NrmMat(PivIdx, ColIdx) : NrmMat(PivIdx, ColIdx) = NrmMat(MaxRow, ColIdx) : NrmMat(MaxRow, ColIdx) = TmpVal
            Next
            If NrmMat(PivIdx, PivIdx) = 0 Then Exit Sub
            For RowIdx As Integer = 0 To 2
                If RowIdx = PivIdx Then Continue For
                Dim FacVal As Double = NrmMat(RowIdx, PivIdx) / NrmMat(PivIdx, PivIdx)
                For ColIdx As Integer = PivIdx To 3
                    NrmMat(RowIdx, ColIdx) -= FacVal * NrmMat(PivIdx, ColIdx)
                Next
            Next
        Next
        Dim CofD As Double = NrmMat(0, 3) / NrmMat(0, 0)
        Dim CofE As Double = NrmMat(1, 3) / NrmMat(1, 1)
        Dim CofF As Double = NrmMat(2, 3) / NrmMat(2, 2)
        Dim CenPnt As New Point3d(MeaX - CofD / 2, MeaY - CofE / 2, MeaZ)
        CurArc.Center = CenPnt
        CurArc.Radius = Math.Sqrt(Math.Max(0, CofD * CofD / 4 + CofE * CofE / 4 - CofF))
        ' * The turn of first, middle and last point sets the normal, so the arc runs
        ' * counter-clockwise about it from the first point to the last
        Dim BegPnt As Point3d = PntLst(0), EndPnt As Point3d = PntLst(PntLst.Count - 1)
        Dim TrnLst As New List(Of Point3d)({BegPnt, PntLst(PntLst.Count \ 2), EndPnt})
        CurArc.Normal = If(SupExtPoint3d.Clockwise(TrnLst), -Vector3d.ZAxis, Vector3d.ZAxis)
        Dim BegVec As New Vector3d(BegPnt.X - CenPnt.X, BegPnt.Y - CenPnt.Y, 0)
        Dim EndVec As New Vector3d(EndPnt.X - CenPnt.X, EndPnt.Y - CenPnt.Y, 0)
        CurArc.ReferenceVector = BegVec.GetNormal
        CurArc.StartAngle = 0
        CurArc.EndAngle = BegVec.GetAngleTo(EndVec, CurArc.Normal)
    End Sub

    ''' <summary>Return the polyline bulge of an arc: the tangent of a quarter of its included angle, negative when it turns clockwise</summary>
    Public Function BulgeFactor(CurArc As CircularArc3d) As Double
        Dim BulVal As Double = Math.Tan(InteriorAngle(CurArc) / 4)
        Return If(Clockwise(CurArc), -BulVal, BulVal)
    End Function

End Module
