''' <summary>
''' Point cloud files: the file types CloudFile reads.
''' </summary>
Public Module CloudSupport

    ''' <summary>Open-dialog filters of the point cloud files CloudFile.Import reads</summary>
    Public Function CldImportFilters() As List(Of String)
        Return New List(Of String) From {
            "LAS Point Cloud (*.las)|*.las",
            "XYZ Point Cloud (*.xyz)|*.xyz"}
    End Function

    ''' <summary>Save-dialog filters of the point cloud files CloudFile.Export writes</summary>
    Public Function CldExportFilters() As List(Of String)
        Return New List(Of String) From {
            "LAS Point Cloud (*.las)|*.las",
            "LAZ Point Cloud (*.laz)|*.laz",
            "XYZ Point Cloud (*.xyz)|*.xyz"}
    End Function

    ''' <summary>One lidar record: location, class, intensity and 8-bit colour</summary>
    Public Structure CloudPoint
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public C As Byte
        Public I As UShort
        Public R As Byte
        Public G As Byte
        Public B As Byte
    End Structure

    ''' <summary>The class number of a LAS classification byte (its low five bits; the high three are flags)</summary>
    Public Function ClassValue(ClsVal As Byte) As Byte
        Return CByte(ClsVal And 31)
    End Function

    ''' <summary>The ASPRS name of a LAS class</summary>
    Public Function CldClassString(ClsVal As Byte) As String
        Select Case ClsVal
            Case 0 : Return "Created, never classified"
            Case 1 : Return "Unclassified"
            Case 2 : Return "Ground"
            Case 3 : Return "Low vegetation"
            Case 4 : Return "Medium vegetation"
            Case 5 : Return "High vegetation"
            Case 6 : Return "Building"
            Case 7 : Return "Low point (noise)"
            Case 8 : Return "Model key point"
            Case 9 : Return "Water"
            Case 10 : Return "Rail"
            Case 11 : Return "Road surface"
            Case 13 : Return "Wire - guard (shield)"
            Case 14 : Return "Wire - conductor (phase)"
            Case 15 : Return "Transmission tower"
            Case 16 : Return "Wire-structure connector"
            Case 17 : Return "Bridge deck"
            Case 18 : Return "High noise"
            Case Else : Return "Reserved"
        End Select
    End Function

End Module
