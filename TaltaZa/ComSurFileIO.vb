''' <summary>
''' Surface file helpers.
''' </summary>
Public Module ComSurFileIO

    ''' <summary>The triangles across the three edges of a triangle (1-based, 0 = none): edge 1-2, 2-3 and 3-1</summary>
    Public Structure TinNeighbor
        Public Id1 As Integer
        Public Id2 As Integer
        Public Id3 As Integer
    End Structure

    ''' <summary>Return the neighbours of every triangle, in the order of the triangles</summary>
    Public Function TinGetNeighbors(TriArr As TinSupport.TinTriangle()) As List(Of TinNeighbor)
        ' * Each edge, keyed by its sorted point indices, remembers the triangles that use it
        Dim EdgDic As New Dictionary(Of Long, List(Of Integer))
        Dim EdgKey = Function(IdxOne As Integer, IdxTwo As Integer) CLng(Math.Min(IdxOne, IdxTwo)) << 32 Or CLng(Math.Max(IdxOne, IdxTwo))
        For TriIdx As Integer = 0 To TriArr.Length - 1
            For Each CurKey As Long In {EdgKey(TriArr(TriIdx).Id1, TriArr(TriIdx).Id2), EdgKey(TriArr(TriIdx).Id2, TriArr(TriIdx).Id3), EdgKey(TriArr(TriIdx).Id3, TriArr(TriIdx).Id1)}
                If Not EdgDic.ContainsKey(CurKey) Then EdgDic.Add(CurKey, New List(Of Integer))
                EdgDic(CurKey).Add(TriIdx)
            Next
        Next
        Dim NeiLst As New List(Of TinNeighbor)
        Dim OthTri = Function(CurKey As Long, TriIdx As Integer) EdgDic(CurKey).Where(Function(OthIdx) OthIdx <> TriIdx).Select(Function(OthIdx) OthIdx + 1).FirstOrDefault
        For TriIdx As Integer = 0 To TriArr.Length - 1
            Dim CurNei As New TinNeighbor
            CurNei.Id1 = OthTri(EdgKey(TriArr(TriIdx).Id1, TriArr(TriIdx).Id2), TriIdx)
            CurNei.Id2 = OthTri(EdgKey(TriArr(TriIdx).Id2, TriArr(TriIdx).Id3), TriIdx)
            CurNei.Id3 = OthTri(EdgKey(TriArr(TriIdx).Id3, TriArr(TriIdx).Id1), TriIdx)
            NeiLst.Add(CurNei)
        Next
        Return NeiLst
    End Function

End Module
