Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' 3D face support.
''' </summary>
Public Module SupExtFace

    ''' <summary>Return the corners of a face as a closed ring: A, B, C, D (left out when it equals C) and A again</summary>
    Public Function Points(CurFac As Face) As List(Of Point3d)
        Dim PntLst As New List(Of Point3d)
        For VtxIdx As Short = 0 To 3
            Dim VtxPnt As Point3d = CurFac.GetVertexAt(VtxIdx)
            If VtxIdx = 3 AndAlso VtxPnt.IsEqualTo(PntLst(2)) Then Exit For
            PntLst.Add(VtxPnt)
        Next
        PntLst.Add(PntLst(0))
        Return PntLst
    End Function

End Module
