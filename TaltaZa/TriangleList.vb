Imports Teigha.DatabaseServices

''' <summary>
''' Helpers for lists of triangles.
''' </summary>
Public Module TriangleList

    ''' <summary>Return the extents of the corners of all triangles</summary>
    Public Function Extents(TriLst As List(Of Triangle)) As Extents3d
        Dim TriExt As New Extents3d
        For Each CurTri As Triangle In TriLst
            TriExt.AddPoint(CurTri.PointA)
            TriExt.AddPoint(CurTri.PointB)
            TriExt.AddPoint(CurTri.PointC)
        Next
        Return TriExt
    End Function

End Module
