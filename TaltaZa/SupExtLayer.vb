Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

''' <summary>
''' Layer helpers.
''' </summary>
Public Module SupExtLayer

    ''' <summary>Return the ids of the locked layers of the editor's drawing</summary>
    Public Function LockedLayers(CurEdt As Editor) As List(Of ObjectId)
        LockedLayers = New List(Of ObjectId)
        Dim LayTbl As LayerTable = CurEdt.Document.Database.LayerTableId.GetObject(OpenMode.ForRead)
        For Each LayOid As ObjectId In LayTbl
            Dim LayRec As LayerTableRecord = LayOid.GetObject(OpenMode.ForRead)
            If LayRec.IsLocked Then LockedLayers.Add(LayOid)
        Next
    End Function

End Module
