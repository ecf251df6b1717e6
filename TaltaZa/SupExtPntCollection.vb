Imports System.Runtime.CompilerServices
Imports Teigha.Geometry

''' <summary>
''' Conversions between point lists and Point3dCollection.
''' </summary>
Public Module SupExtPntCollection

    ''' <summary>Return a Point3dCollection holding the points of a list, in order</summary>
    <Extension>
    Public Function ToCollection(PntLst As List(Of Point3d)) As Point3dCollection
        Dim PntCol As New Point3dCollection
        For Each CurPnt As Point3d In PntLst
            PntCol.Add(CurPnt)
        Next
        Return PntCol
    End Function

    ''' <summary>Return the points of a Point3dCollection as a list, in order</summary>
    Public Function ToList3D(PntCol As Point3dCollection) As List(Of Point3d)
        Dim PntLst As New List(Of Point3d)
        For Each CurPnt As Point3d In PntCol
            PntLst.Add(CurPnt)
        Next
        Return PntLst
    End Function

End Module
