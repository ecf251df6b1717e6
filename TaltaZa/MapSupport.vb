''' <summary>
''' Map files: the file types MapFile reads.
''' </summary>
Public Module MapSupport

    ''' <summary>Open-dialog filters of the map files MapFile.Import reads</summary>
    Public Function MapImportFilters() As List(Of String)
        Return New List(Of String) From {
            "ESRI Shapefile (*.shp)|*.shp",
            "GPS Exchange (*.gpx)|*.gpx",
            "Google Earth (*.kml)|*.kml"}
    End Function

End Module
