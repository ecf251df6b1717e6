Imports Teigha.Geometry

''' <summary>
''' A surface triangle: its corners, slope, aspect, elevations inside it and contour crossings.
''' </summary>
Public Class Triangle

    Public Property PointA As Point3d
    Public Property PointB As Point3d
    Public Property PointC As Point3d

    ''' <summary>The triangle's number in its surface, -1 when it has none</summary>
    Public Property TriIdx As Integer

    Public Sub New(TriOne As Point3d, TriTwo As Point3d, TriThr As Point3d, Optional TriNum As Integer = -1)
        TriIdx = TriNum
        PointA = TriOne
        PointB = TriTwo
        PointC = TriThr
    End Sub

    ''' <summary>Corners 0, 1 and 2 (A, B, C); any other index gives the centroid</summary>
    Default Public ReadOnly Property Item(ItmIdx As Integer) As Point3d
        Get
            Select Case ItmIdx
                Case 0 : Return PointA
                Case 1 : Return PointB
                Case 2 : Return PointC
                Case Else : Return SupExtPoint3d.Average(New List(Of Point3d) From {PointA, PointB, PointC})
            End Select
        End Get
    End Property

    ''' <summary>Plane coefficients z = a x + b y + c of the triangle</summary>
    Private Sub PlaneOf(ByRef CofA As Double, ByRef CofB As Double, ByRef CofC As Double)
        Dim NrmVec As Vector3d = (PointB - PointA).CrossProduct(PointC - PointA)
        If NrmVec.Z = 0 Then CofA = 0 : CofB = 0 : CofC = PointA.Z : Exit Sub
        CofA = -NrmVec.X / NrmVec.Z
        CofB = -NrmVec.Y / NrmVec.Z
        CofC = PointA.Z - CofA * PointA.X - CofB * PointA.Y
    End Sub

    ''' <summary>Return True when a point lies inside the triangle in plan, edges counted when OnEdge</summary>
    Public Function Encloses(ChkPnt As Point3d, OnEdge As Boolean) As Boolean
        Dim SidOne As Double = (PointB.X - PointA.X) * (ChkPnt.Y - PointA.Y) - (PointB.Y - PointA.Y) * (ChkPnt.X - PointA.X)
        Dim SidTwo As Double = (PointC.X - PointB.X) * (ChkPnt.Y - PointB.Y) - (PointC.Y - PointB.Y) * (ChkPnt.X - PointB.X)
        Dim SidThr As Double = (PointA.X - PointC.X) * (ChkPnt.Y - PointC.Y) - (PointA.Y - PointC.Y) * (ChkPnt.X - PointC.X)
        If OnEdge Then
            Return (SidOne >= 0 AndAlso SidTwo >= 0 AndAlso SidThr >= 0) OrElse (SidOne <= 0 AndAlso SidTwo <= 0 AndAlso SidThr <= 0)
        End If
        Return (SidOne > 0 AndAlso SidTwo > 0 AndAlso SidThr > 0) OrElse (SidOne < 0 AndAlso SidTwo < 0 AndAlso SidThr < 0)
    End Function

    ''' <summary>Return the elevation of the triangle's plane at a point</summary>
    Public Function ElevationAt(ChkPnt As Point3d) As Double
        Dim CofA As Double, CofB As Double, CofC As Double
        PlaneOf(CofA, CofB, CofC)
        Return CofA * ChkPnt.X + CofB * ChkPnt.Y + CofC
    End Function

    ''' <summary>Steepest grade of the triangle in percent</summary>
    Public ReadOnly Property Slope As Double
        Get
            Dim CofA As Double, CofB As Double, CofC As Double
            PlaneOf(CofA, CofB, CofC)
            Return Math.Sqrt(CofA * CofA + CofB * CofB) * 100.0
        End Get
    End Property

    ''' <summary>Azimuth (degrees) of the downhill direction</summary>
    Public ReadOnly Property Aspect As Double
        Get
            Dim CofA As Double, CofB As Double, CofC As Double
            PlaneOf(CofA, CofB, CofC)
            Return ExtMath.Azimuth(Point3d.Origin, New Point3d(-CofA, -CofB, 0))
        End Get
    End Property

    ''' <summary>Return the contour segments crossing the triangle at multiples of an interval; each segment's Z is its elevation</summary>
    Public Function Contours(CntInt As Double) As List(Of Segment)
        Contours = New List(Of Segment)
        If CntInt <= 0 Then Exit Function
        Dim CrnLst As New List(Of Point3d) From {PointA, PointB, PointC}
        Dim MinZ As Double = CrnLst.Min(Function(CrnPnt) CrnPnt.Z)
        Dim MaxZ As Double = CrnLst.Max(Function(CrnPnt) CrnPnt.Z)
        Dim CntElv As Double = Math.Ceiling(MinZ / CntInt) * CntInt
        While CntElv <= MaxZ
            ' * Where the level crosses each edge
            Dim CrsLst As New List(Of Point3d)
            For EdgIdx As Integer = 0 To 2
                Dim EdgBeg As Point3d = CrnLst(EdgIdx)
                Dim EdgEnd As Point3d = CrnLst((EdgIdx + 1) Mod 3)
                If EdgBeg.Z = EdgEnd.Z Then Continue For
                Dim EdgFac As Double = (CntElv - EdgBeg.Z) / (EdgEnd.Z - EdgBeg.Z)
                If EdgFac < 0 OrElse EdgFac > 1 Then Continue For
                Dim CrsPnt As New Point3d(EdgBeg.X + (EdgEnd.X - EdgBeg.X) * EdgFac, EdgBeg.Y + (EdgEnd.Y - EdgBeg.Y) * EdgFac, CntElv)
                If Not CrsLst.Any(Function(OldPnt) OldPnt.IsEqualTo(CrsPnt)) Then CrsLst.Add(CrsPnt)
            Next
            If CrsLst.Count = 2 Then Contours.Add(New Segment(CrsLst(0), CrsLst(1)))
            CntElv += CntInt
        End While
    End Function

    ''' <summary>Length of the longest side in plan</summary>
    Public ReadOnly Property MaxSide As Double
        Get
            Return Math.Max(ExtMath.Distance(PointA, PointB, False), Math.Max(ExtMath.Distance(PointB, PointC, False), ExtMath.Distance(PointC, PointA, False)))
        End Get
    End Property

    ''' <summary>The corners A, B and C</summary>
    Public ReadOnly Property Points As List(Of Point3d)
        Get
            Return New List(Of Point3d) From {PointA, PointB, PointC}
        End Get
    End Property

End Class
