Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Hatch helpers.
''' </summary>
Public Module SupExtHatch

    ''' <summary>
    ''' Draw each boundary loop of a hatch as a closed polyline at the hatch's elevation, on its
    ''' layer, in the block that holds it; returns their ids. Needs an open top transaction.
    ''' </summary>
    Public Function CreateBoundaries(CurHat As Hatch) As List(Of ObjectId)
        Dim OidLst As New List(Of ObjectId)
        Dim OwnBtr As BlockTableRecord = CurHat.OwnerId.GetObject(OpenMode.ForWrite)
        For LopIdx As Integer = 0 To CurHat.NumberOfLoops - 1
            Dim NewPln As Polyline = LoopPolyline(CurHat, LopIdx)
            OidLst.Add(OwnBtr.AppendEntity(NewPln))
            SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(NewPln, True)
        Next
        Return OidLst
    End Function

    ''' <summary>
    ''' Return each boundary loop of a hatch as a closed polyline at the hatch's elevation, not in the
    ''' database, keyed "O" for an outer loop (outermost or external) and "I" for any other.
    ''' </summary>
    Public Function ToPolylines(CurHat As Hatch) As List(Of KeyValuePair(Of String, Polyline))
        Dim PlnLst As New List(Of KeyValuePair(Of String, Polyline))
        For LopIdx As Integer = 0 To CurHat.NumberOfLoops - 1
            Dim OutFlg As Boolean = (CurHat.LoopTypeAt(LopIdx) And (HatchLoopTypes.Outermost Or HatchLoopTypes.External)) <> 0
            PlnLst.Add(New KeyValuePair(Of String, Polyline)(If(OutFlg, "O", "I"), LoopPolyline(CurHat, LopIdx)))
        Next
        Return PlnLst
    End Function

    ''' <summary>Return the pattern lines of a hatch as straight segments at its elevation</summary>
    Public Function ToSegments(CurHat As Hatch) As List(Of Segment)
        Dim SegLst As New List(Of Segment)
        For LinIdx As Integer = 0 To CurHat.NumberOfHatchLines - 1
            Dim HatLin As Line2d = CurHat.GetHatchLineDataAt(LinIdx)
            SegLst.Add(New Segment(New Point3d(HatLin.StartPoint.X, HatLin.StartPoint.Y, CurHat.Elevation), New Point3d(HatLin.EndPoint.X, HatLin.EndPoint.Y, CurHat.Elevation)))
        Next
        Return SegLst
    End Function

    ''' <summary>A boundary loop of a hatch as a closed polyline at its elevation with its properties, not in the database</summary>
    Private Function LoopPolyline(CurHat As Hatch, LopIdx As Integer) As Polyline
        Dim CurLop As HatchLoop = CurHat.GetLoopAt(LopIdx)
        Dim NewPln As New Polyline
        NewPln.SetDatabaseDefaults()
        NewPln.SetPropertiesFrom(CurHat)
        If CurLop.IsPolyline Then
            For Each CurVtx As BulgeVertex In CurLop.Polyline
                NewPln.AddVertexAt(NewPln.NumberOfVertices, CurVtx.Vertex, CurVtx.Bulge, 0, 0)
            Next
        Else
            ' * Loops of curves: the start of each line piece
            For Each CurCrv As Curve2d In CurLop.Curves
                If TypeOf CurCrv Is LineSegment2d Then NewPln.AddVertexAt(NewPln.NumberOfVertices, CType(CurCrv, LineSegment2d).StartPoint, 0, 0, 0)
            Next
        End If
        ' * A closed loop may repeat its first vertex at the end
        If NewPln.NumberOfVertices > 1 AndAlso NewPln.GetPoint2dAt(0).GetDistanceTo(NewPln.GetPoint2dAt(NewPln.NumberOfVertices - 1)) < 0.00000001 Then NewPln.RemoveVertexAt(NewPln.NumberOfVertices - 1)
        NewPln.Closed = True
        NewPln.Elevation = CurHat.Elevation
        Return NewPln
    End Function

End Module
