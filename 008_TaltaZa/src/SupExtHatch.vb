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
            OidLst.Add(OwnBtr.AppendEntity(NewPln))
            SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(NewPln, True)
        Next
        Return OidLst
    End Function

End Module
