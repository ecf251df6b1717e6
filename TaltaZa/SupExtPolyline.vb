Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Light-weight polyline helpers.
''' </summary>
Public Module SupExtPolyline

    ''' <summary>Return True when the vertices run clockwise in plan (negative area by the shoelace rule)</summary>
    Public Function Clockwise(CurPln As Polyline) As Boolean
        Dim DblAre As Double = 0
        For VtxIdx As Integer = 0 To CurPln.NumberOfVertices - 1
            Dim OnePnt As Point2d = CurPln.GetPoint2dAt(VtxIdx), TwoPnt As Point2d = CurPln.GetPoint2dAt((VtxIdx + 1) Mod CurPln.NumberOfVertices)
            DblAre += OnePnt.X * TwoPnt.Y - TwoPnt.X * OnePnt.Y
        Next
        Return DblAre < 0
    End Function

    ''' <summary>Turn the polyline's direction around: vertices in reverse order, each arc bulging the other way</summary>
    Public Sub Reverse(CurPln As Polyline)
        Dim VtxCnt As Integer = CurPln.NumberOfVertices
        Dim PntLst As New List(Of Point2d), BulLst As New List(Of Double)
        For VtxIdx As Integer = 0 To VtxCnt - 1
            PntLst.Add(CurPln.GetPoint2dAt(VtxIdx)) : BulLst.Add(CurPln.GetBulgeAt(VtxIdx))
        Next
        ' * The piece from vertex i to i+1 becomes the piece from (reversed) i+1 to i
        Dim LstIdx As Integer = If(CurPln.Closed, VtxCnt - 1, VtxCnt - 2)
        For VtxIdx As Integer = 0 To VtxCnt - 1
            Dim OldIdx As Integer = VtxCnt - 1 - VtxIdx
            CurPln.SetPointAt(VtxIdx, PntLst(OldIdx))
            Dim PceIdx As Integer = If(CurPln.Closed, (OldIdx - 1 + VtxCnt) Mod VtxCnt, OldIdx - 1)
            CurPln.SetBulgeAt(VtxIdx, If(PceIdx >= 0 AndAlso PceIdx <= LstIdx, -BulLst(PceIdx), 0))
        Next
    End Sub

End Module
