''' <summary>
''' Elevation grid files: the file types GridFile reads.
''' </summary>
Public Module GridSupport

    ''' <summary>Open-dialog filters of the grid files GridFile.Import reads</summary>
    Public Function GrdImportFilters() As List(Of String)
        Return New List(Of String) From {
            "ESRI ASCII Grid (*.asc)|*.asc"}
    End Function

    ''' <summary>Save-dialog filters of the grid files GridFile.Export writes</summary>
    Public Function GrdExportFilters() As List(Of String)
        Return New List(Of String) From {
            "ESRI ASCII Grid (*.asc)|*.asc"}
    End Function

    ''' <summary>
    ''' The output option of a file name: 1 for a grid file, 2 for a point cloud, 3 for a surface
    ''' (TIN) file, 0 for any other.
    ''' </summary>
    Public Function GrdOutputOption(FilNam As String) As Integer
        Dim FilExt As String = IO.Path.GetExtension(FilNam)
        If DotNetSupp.GenSystem.ExtContains(GrdExportFilters, FilExt) Then Return 1
        If DotNetSupp.GenSystem.ExtContains(CloudSupport.CldExportFilters, FilExt) Then Return 2
        If DotNetSupp.GenSystem.ExtContains(TinSupport.TinExportFilters, FilExt) Then Return 3
        Return 0
    End Function

End Module
