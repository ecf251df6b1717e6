Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Mesh helpers.
''' </summary>
Public Module SupExtMesh

    ''' <summary>
    ''' Return the faces of a subdivision mesh as 3D faces, not in the database (the caller disposes
    ''' them): a triangle repeats its third corner as the fourth, a face of more than four corners
    ''' becomes a fan of triangles.
    ''' </summary>
    Public Function ToFaces(CurMsh As SubDMesh) As List(Of Face)
        Dim FacLst As New List(Of Face)
        Dim VtxCol As Point3dCollection = CurMsh.Vertices
        Dim FacArr As Int32Collection = CurMsh.FaceArray
        Dim ArrIdx As Integer = 0
        ' * Per face: its corner count, then that many vertex indices
        While ArrIdx < FacArr.Count
            Dim CrnCnt As Integer = FacArr(ArrIdx)
            Dim CrnPts As New List(Of Point3d)
            For CrnIdx As Integer = 1 To CrnCnt
                CrnPts.Add(VtxCol(FacArr(ArrIdx + CrnIdx)))
            Next
            If CrnCnt = 4 Then
                FacLst.Add(New Face(CrnPts(0), CrnPts(1), CrnPts(2), CrnPts(3), True, True, True, True))
            Else
                For CrnIdx As Integer = 1 To CrnCnt - 2
                    FacLst.Add(New Face(CrnPts(0), CrnPts(CrnIdx), CrnPts(CrnIdx + 1), CrnPts(CrnIdx + 1), True, True, True, True))
                Next
            End If
            ArrIdx += CrnCnt + 1
        End While
        Return FacLst
    End Function

End Module
