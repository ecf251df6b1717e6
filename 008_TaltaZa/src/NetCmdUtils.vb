Imports Framework
Imports Entities
Imports Connectivity
Imports Data
Imports ExtendedEntities
Module NetCmdUtils
    '''<summary>Rename Network Model pipes and nodes
    ''' </summary>
    Public Sub NetworkRename()
        ' Clears the active editor's command help before the rename starts.
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt,"")
        Dim Command As String = "PipNetRen"

    End Sub

End Module
