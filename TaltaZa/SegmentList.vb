Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Lists of straight and arc segments, as outlines are taken apart into.
''' </summary>
Public Module SegmentList

    ''' <summary>
    ''' A polyline through segments given in order, end to start: each vertex carries the bulge of
    ''' the segment starting there and the last end is one more vertex; when the chain ends where it
    ''' began, that vertex is dropped and the polyline closed. The elevation is the first point's Z.
    ''' </summary>
    Public Function ToPolyline(SegLst As List(Of Segment)) As Polyline

        Dim NewPly As New Polyline(SegLst.Count + 1)
        NewPly.SetDatabaseDefaults()
        If SegLst.Count = 0 Then Return NewPly
        ' * Start of each segment, then the end of the last one
        For SegIdx As Integer = 0 To SegLst.Count - 1
            NewPly.AddVertexAt(SegIdx, SupExtPoint3d.To2D(SegLst(SegIdx).BegPnt), SegLst(SegIdx).BulFac, 0, 0)
        Next
        Dim EndPnt As Point3d = SegLst(SegLst.Count - 1).EndPnt
        If SegLst.Count > 1 AndAlso EndPnt.IsEqualTo(SegLst(0).BegPnt) Then
            NewPly.Closed = True
        Else
            NewPly.AddVertexAt(SegLst.Count, SupExtPoint3d.To2D(EndPnt), 0, 0, 0)
        End If
        NewPly.Elevation = SegLst(0).BegPnt.Z
        Return NewPly

    End Function

End Module
