''' <summary>
''' Copies the points of a LAS file into a new file point by point, with the header's scale,
''' offsets, point format and VLRs (the coordinate system records among them).
''' </summary>
Public Module LidarConverter

    ''' <summary>Copy InpFil to OutFil (an output named .laz is asked to be compressed)</summary>
    Public Sub ProcessFile(InpFil As String, OutFil As String)
        Dim LasRdr As New LASzip.Net.laszip
        Dim IsComp As Boolean
        If LasRdr.open_reader(InpFil, IsComp) <> 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Error Reading [" & InpFil & "]: " & LasRdr.get_error, True)
            Exit Sub
        End If
        Dim LasWtr As New LASzip.Net.laszip
        With LasWtr.header
            .version_major = LasRdr.header.version_major : .version_minor = LasRdr.header.version_minor
            .point_data_format = LasRdr.header.point_data_format
            .x_scale_factor = LasRdr.header.x_scale_factor : .y_scale_factor = LasRdr.header.y_scale_factor : .z_scale_factor = LasRdr.header.z_scale_factor
            .x_offset = LasRdr.header.x_offset : .y_offset = LasRdr.header.y_offset : .z_offset = LasRdr.header.z_offset
            .file_creation_day = LasRdr.header.file_creation_day : .file_creation_year = LasRdr.header.file_creation_year
            .system_identifier = LasRdr.header.system_identifier : .generating_software = LasRdr.header.generating_software
            .vlrs = LasRdr.header.vlrs
        End With
        If LasWtr.open_writer(OutFil, IO.Path.GetExtension(OutFil).ToUpper = ".LAZ") <> 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Error Creating [" & OutFil & "]: " & LasWtr.get_error, True)
            LasRdr.close_reader()
            Exit Sub
        End If
        For PntIdx As Long = 1 To LasRdr.npoints
            If LasRdr.read_point() <> 0 Then Exit For
            LasWtr.point = LasRdr.point
            LasWtr.write_point()
            LasWtr.update_inventory()
        Next
        LasWtr.close_writer()
        LasRdr.close_reader()
    End Sub

End Module
