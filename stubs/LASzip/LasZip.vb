' Stand-in for the LASzip.Net library (namespace LASzip.Net), which is not served here. Written
' for the TaltaZa project from the ASPRS LAS 1.0-1.4 format and from the project's callers; it is
' not LASzip's code. It reads and writes UNCOMPRESSED LAS point records only: the public header,
' variable length records (VLRs), extended VLRs, and point data formats 0, 1, 2, 3, 6, 7 and 8.
' A compressed (LAZ) file is refused by open_reader; open_writer with compress = True writes the
' points uncompressed whatever the file's extension. Members follow LASzip.Net's names: methods
' return 0 on success and non-zero on failure, with the message in get_error.

Imports System.Text

''' <summary>A variable length record: user id, record id, description and data</summary>
Public Class laszip_vlr
    Public reserved As UShort
    Public user_id As Byte() = New Byte(15) {}
    Public record_id As UShort
    Public record_length_after_header As UShort
    Public description As Byte() = New Byte(31) {}
    Public data As Byte()
End Class

''' <summary>An extended variable length record (LAS 1.4), stored after the point records</summary>
Public Class laszip_evlr
    Public reserved As UShort
    Public user_id As Byte() = New Byte(15) {}
    Public record_id As UShort
    Public record_length_after_header As ULong
    Public description As Byte() = New Byte(31) {}
    Public data As Byte()
End Class

''' <summary>The LAS public header block</summary>
Public Class laszip_header
    Public file_source_ID As UShort
    Public global_encoding As UShort
    Public project_ID_GUID_data As Byte() = New Byte(15) {}
    Public version_major As Byte = 1
    Public version_minor As Byte = 2
    Public system_identifier As Byte() = New Byte(31) {}
    Public generating_software As Byte() = New Byte(31) {}
    Public file_creation_day As UShort
    Public file_creation_year As UShort
    Public header_size As UShort
    Public offset_to_point_data As UInteger
    Public number_of_variable_length_records As UInteger
    Public point_data_format As Byte
    Public point_data_record_length As UShort
    Public number_of_point_records As UInteger
    Public number_of_points_by_return As UInteger() = New UInteger(4) {}
    Public x_scale_factor As Double = 0.01
    Public y_scale_factor As Double = 0.01
    Public z_scale_factor As Double = 0.01
    Public x_offset As Double
    Public y_offset As Double
    Public z_offset As Double
    Public max_x As Double
    Public min_x As Double
    Public max_y As Double
    Public min_y As Double
    Public max_z As Double
    Public min_z As Double
    Public start_of_waveform_data_packet_record As ULong
    Public start_of_first_extended_variable_length_record As ULong
    Public number_of_extended_variable_length_records As UInteger
    Public extended_number_of_point_records As ULong
    Public extended_number_of_points_by_return As ULong() = New ULong(14) {}
    Public vlrs As New List(Of laszip_vlr)
End Class

''' <summary>
''' One point record. X, Y and Z are the stored integers (coordinate = integer * scale + offset);
''' classification is the class number (5 bits in formats 0-3, a full byte in formats 6-8); rgb
''' holds red, green, blue and near infrared.
''' </summary>
Public Class laszip_point
    Public X As Integer
    Public Y As Integer
    Public Z As Integer
    Public intensity As UShort
    Public return_number As Byte = 1
    Public number_of_returns As Byte = 1
    Public classification As Byte
    Public scan_angle_rank As SByte
    Public user_data As Byte
    Public point_source_ID As UShort
    Public gps_time As Double
    Public rgb As UShort() = New UShort(3) {}
End Class

''' <summary>Reader and writer of one LAS file at a time</summary>
Public Class laszip

    Public header As New laszip_header
    Public point As New laszip_point
    Public evlrs As List(Of laszip_evlr)
    ''' <summary>Index of the next point to read or write</summary>
    Public p_count As Long
    ''' <summary>Number of points of the open file</summary>
    Public npoints As Long

    Private ErrMsg As String = ""
    Private RdrStr As FileStream
    Private RdrBin As BinaryReader
    Private WtrStr As FileStream
    Private WtrBin As BinaryWriter
    Private InvCnt As ULong
    Private InvRet As ULong() = New ULong(14) {}
    Private InvMin As Integer() = New Integer(2) {}
    Private InvMax As Integer() = New Integer(2) {}

    ''' <summary>Message of the last failure</summary>
    Public Function get_error() As String
        Return ErrMsg
    End Function

    Private Function Fail(MsgTxt As String) As Integer
        ErrMsg = MsgTxt
        Return 1
    End Function

    ''' <summary>Record length of a point data format</summary>
    Private Shared Function FormatLength(PntFmt As Byte) As Integer
        ' Formats 4, 5, 9 and 10 (with wave packets) give -1 and are refused by open_reader and
        ' open_writer, though LASzip reads and writes them.
        Select Case PntFmt
            Case 0 : Return 20
            Case 1 : Return 28
            Case 2 : Return 26
            Case 3 : Return 34
            Case 6 : Return 30
            Case 7 : Return 36
            Case 8 : Return 38
        End Select
        Return -1
    End Function

#Region "Reader"

    ''' <summary>Open a LAS file: reads the header and the VLRs and stands before the first point</summary>
    Public Function open_reader(file_name As String, ByRef is_compressed As Boolean) As Integer
        close_reader()
        ErrMsg = ""
        Try
            RdrStr = New FileStream(file_name, FileMode.Open, FileAccess.Read, FileShare.Read)
        Catch ex As Exception
            Return Fail("cannot open file '" & file_name & "': " & ex.Message)
        End Try
        RdrBin = New BinaryReader(RdrStr)
        Dim NewHdr As New laszip_header
        Try
            If Encoding.ASCII.GetString(RdrBin.ReadBytes(4)) <> "LASF" Then
                close_reader()
                Return Fail("wrong file signature: not a LAS file")
            End If
            With NewHdr
                .file_source_ID = RdrBin.ReadUInt16
                .global_encoding = RdrBin.ReadUInt16
                .project_ID_GUID_data = RdrBin.ReadBytes(16)
                .version_major = RdrBin.ReadByte
                .version_minor = RdrBin.ReadByte
                .system_identifier = RdrBin.ReadBytes(32)
                .generating_software = RdrBin.ReadBytes(32)
                .file_creation_day = RdrBin.ReadUInt16
                .file_creation_year = RdrBin.ReadUInt16
                .header_size = RdrBin.ReadUInt16
                .offset_to_point_data = RdrBin.ReadUInt32
                .number_of_variable_length_records = RdrBin.ReadUInt32
                .point_data_format = RdrBin.ReadByte
                .point_data_record_length = RdrBin.ReadUInt16
                .number_of_point_records = RdrBin.ReadUInt32
                For RetIdx As Integer = 0 To 4
                    .number_of_points_by_return(RetIdx) = RdrBin.ReadUInt32
                Next
                .x_scale_factor = RdrBin.ReadDouble : .y_scale_factor = RdrBin.ReadDouble : .z_scale_factor = RdrBin.ReadDouble
                .x_offset = RdrBin.ReadDouble : .y_offset = RdrBin.ReadDouble : .z_offset = RdrBin.ReadDouble
                .max_x = RdrBin.ReadDouble : .min_x = RdrBin.ReadDouble
                .max_y = RdrBin.ReadDouble : .min_y = RdrBin.ReadDouble
                .max_z = RdrBin.ReadDouble : .min_z = RdrBin.ReadDouble
                ' * LAS 1.3 adds the waveform start, LAS 1.4 the extended records and counts
                If .header_size >= 235 Then .start_of_waveform_data_packet_record = RdrBin.ReadUInt64
                If .header_size >= 375 Then
                    .start_of_first_extended_variable_length_record = RdrBin.ReadUInt64
                    .number_of_extended_variable_length_records = RdrBin.ReadUInt32
                    .extended_number_of_point_records = RdrBin.ReadUInt64
                    For RetIdx As Integer = 0 To 14
                        .extended_number_of_points_by_return(RetIdx) = RdrBin.ReadUInt64
                    Next
                End If
                RdrStr.Seek(.header_size, SeekOrigin.Begin)
                For VlrIdx As Integer = 1 To CInt(.number_of_variable_length_records)
                    Dim CurVlr As New laszip_vlr
                    CurVlr.reserved = RdrBin.ReadUInt16
                    CurVlr.user_id = RdrBin.ReadBytes(16)
                    CurVlr.record_id = RdrBin.ReadUInt16
                    CurVlr.record_length_after_header = RdrBin.ReadUInt16
                    CurVlr.description = RdrBin.ReadBytes(32)
                    CurVlr.data = RdrBin.ReadBytes(CurVlr.record_length_after_header)
                    .vlrs.Add(CurVlr)
                Next
            End With
        Catch ex As EndOfStreamException
            close_reader()
            Return Fail("file too short for a LAS header")
        End Try
        ' * Compressed point records are marked by the high bits of the format byte
        If (NewHdr.point_data_format And &HC0) <> 0 OrElse NewHdr.vlrs.Any(Function(CurVlr) CurVlr.record_id = 22204) Then
            is_compressed = True
            close_reader()
            Return Fail("compressed (LAZ) point records are not supported by this stand-in")
        End If
        is_compressed = False
        If FormatLength(NewHdr.point_data_format) < 0 Then
            close_reader()
            Return Fail("point data format " & NewHdr.point_data_format & " not supported")
        End If
        header = NewHdr
        npoints = If(NewHdr.number_of_point_records > 0UI, CLng(NewHdr.number_of_point_records), CLng(NewHdr.extended_number_of_point_records))
        p_count = 0
        point = New laszip_point
        evlrs = Nothing
        RdrStr.Seek(NewHdr.offset_to_point_data, SeekOrigin.Begin)
        Return 0
    End Function

    ''' <summary>Read the next point record into point</summary>
    Public Function read_point() As Integer
        If RdrBin Is Nothing Then Return Fail("no reader open")
        If p_count >= npoints Then Return Fail("no more points")
        ' Each record is found from offset_to_point_data plus p_count times the header's record
        ' length, so extra bytes beyond the format's fields are skipped, while LASzip hands them
        ' over in the point's extra bytes.
        Dim RecBeg As Long = CLng(header.offset_to_point_data) + p_count * header.point_data_record_length
        If RdrStr.Position <> RecBeg Then RdrStr.Seek(RecBeg, SeekOrigin.Begin)
        Dim NewPnt As New laszip_point
        Dim PntFmt As Byte = header.point_data_format
        Try
            NewPnt.X = RdrBin.ReadInt32 : NewPnt.Y = RdrBin.ReadInt32 : NewPnt.Z = RdrBin.ReadInt32
            NewPnt.intensity = RdrBin.ReadUInt16
            If PntFmt < 6 Then
                ' Only the return bits are kept: the scan direction and edge of flight line bits
                ' (6 and 7) are dropped, which LASzip keeps as point flags.
                Dim RetByt As Byte = RdrBin.ReadByte
                NewPnt.return_number = CByte(RetByt And 7)
                NewPnt.number_of_returns = CByte((RetByt >> 3) And 7)
                ' Masking with 31 drops the synthetic, key point and withheld bits, which LASzip
                ' keeps in their own flags; for a byte of 130 (128 + 2) the class read here is 2
                ' and the withheld bit is lost.
                NewPnt.classification = CByte(RdrBin.ReadByte And 31)
                NewPnt.scan_angle_rank = RdrBin.ReadSByte
                NewPnt.user_data = RdrBin.ReadByte
                NewPnt.point_source_ID = RdrBin.ReadUInt16
                If PntFmt = 1 OrElse PntFmt = 3 Then NewPnt.gps_time = RdrBin.ReadDouble
                If PntFmt = 2 OrElse PntFmt = 3 Then
                    For ClrIdx As Integer = 0 To 2
                        NewPnt.rgb(ClrIdx) = RdrBin.ReadUInt16
                    Next
                End If
            Else
                Dim RetByt As Byte = RdrBin.ReadByte
                NewPnt.return_number = CByte(RetByt And 15)
                NewPnt.number_of_returns = CByte((RetByt >> 4) And 15)
                ' Dropped here, while LASzip keeps these values in the point's extended fields.
                RdrBin.ReadByte() ' classification flags, scanner channel, scan direction, edge
                NewPnt.classification = RdrBin.ReadByte
                NewPnt.user_data = RdrBin.ReadByte
                ' Skipped, so scan_angle_rank stays 0 for formats 6-8, while LASzip returns this
                ' angle.
                RdrBin.ReadInt16() ' scan angle in 0.006 degree steps
                NewPnt.point_source_ID = RdrBin.ReadUInt16
                NewPnt.gps_time = RdrBin.ReadDouble
                If PntFmt >= 7 Then
                    For ClrIdx As Integer = 0 To 2
                        NewPnt.rgb(ClrIdx) = RdrBin.ReadUInt16
                    Next
                End If
                If PntFmt = 8 Then NewPnt.rgb(3) = RdrBin.ReadUInt16
            End If
        Catch ex As EndOfStreamException
            Return Fail("end of file inside point " & p_count)
        End Try
        point = NewPnt
        p_count += 1
        Return 0
    End Function

    ''' <summary>Go to a point index: the next read_point reads that point</summary>
    Public Function seek_point(index As Long) As Integer
        If RdrBin Is Nothing Then Return Fail("no reader open")
        If index < 0 OrElse index > npoints Then Return Fail("point index out of range")
        p_count = index
        Return 0
    End Function

    ''' <summary>Read the extended VLRs (LAS 1.4) into evlrs; the reading position is kept</summary>
    Public Function read_evlrs() As Integer
        If RdrBin Is Nothing Then Return Fail("no reader open")
        evlrs = New List(Of laszip_evlr)
        If header.number_of_extended_variable_length_records = 0UI Then Return 0
        Dim KepPos As Long = RdrStr.Position
        Try
            RdrStr.Seek(CLng(header.start_of_first_extended_variable_length_record), SeekOrigin.Begin)
            For EvlIdx As Integer = 1 To CInt(header.number_of_extended_variable_length_records)
                Dim CurEvl As New laszip_evlr
                CurEvl.reserved = RdrBin.ReadUInt16
                CurEvl.user_id = RdrBin.ReadBytes(16)
                CurEvl.record_id = RdrBin.ReadUInt16
                CurEvl.record_length_after_header = RdrBin.ReadUInt64
                CurEvl.description = RdrBin.ReadBytes(32)
                CurEvl.data = RdrBin.ReadBytes(CInt(CurEvl.record_length_after_header))
                evlrs.Add(CurEvl)
            Next
        Catch ex As EndOfStreamException
            Return Fail("end of file inside the extended records")
        Finally
            RdrStr.Seek(KepPos, SeekOrigin.Begin)
        End Try
        Return 0
    End Function

    ''' <summary>Coordinates of the current point, scaled and offset: X, Y, Z</summary>
    Public Function get_coordinates(coordinates As Double()) As Integer
        coordinates(0) = point.X * header.x_scale_factor + header.x_offset
        coordinates(1) = point.Y * header.y_scale_factor + header.y_offset
        coordinates(2) = point.Z * header.z_scale_factor + header.z_offset
        Return 0
    End Function

    Public Function close_reader() As Integer
        If RdrBin IsNot Nothing Then RdrBin.Close()
        RdrBin = Nothing
        RdrStr = Nothing
        Return 0
    End Function

#End Region

#Region "Writer"

    ''' <summary>Store coordinates in the current point as integers of the header's scale and offset</summary>
    Public Function set_coordinates(coordinates As Double()) As Integer
        ' Math.Round rounds halves to even, whereas LASzip rounds them away from zero: with scale
        ' 1 and offset 0, a coordinate of 0.5 is stored as 0 here and as 1 by LASzip, and 2.5
        ' gives 2 here and 3 there.
        point.X = CInt(Math.Round((coordinates(0) - header.x_offset) / header.x_scale_factor))
        point.Y = CInt(Math.Round((coordinates(1) - header.y_offset) / header.y_scale_factor))
        point.Z = CInt(Math.Round((coordinates(2) - header.z_offset) / header.z_scale_factor))
        Return 0
    End Function

    ''' <summary>
    ''' Create a LAS file from header: writes the header and VLRs; counts and bounds are written
    ''' by close_writer from update_inventory. compress is ignored (records are never compressed).
    ''' </summary>
    Public Function open_writer(file_name As String, compress As Boolean) As Integer
        close_writer()
        ErrMsg = ""
        If FormatLength(header.point_data_format) < 0 Then Return Fail("point data format " & header.point_data_format & " not supported")
        Try
            WtrStr = New FileStream(file_name, FileMode.Create, FileAccess.ReadWrite)
        Catch ex As Exception
            Return Fail("cannot create file '" & file_name & "': " & ex.Message)
        End Try
        WtrBin = New BinaryWriter(WtrStr)
        With header
            .header_size = CUShort(If(.version_minor >= 4, 375, If(.version_minor = 3, 235, 227)))
            ' The record length is reset to the format's own length on every open, so records with
            ' extra bytes cannot be written, unlike with LASzip.
            .point_data_record_length = CUShort(FormatLength(.point_data_format))
            .number_of_variable_length_records = CUInt(.vlrs.Count)
            .offset_to_point_data = CUInt(.header_size + .vlrs.Sum(Function(CurVlr) 54 + If(CurVlr.data Is Nothing, 0, CurVlr.data.Length)))
        End With
        InvCnt = 0
        InvRet = New ULong(14) {}
        InvMin = {Integer.MaxValue, Integer.MaxValue, Integer.MaxValue}
        InvMax = {Integer.MinValue, Integer.MinValue, Integer.MinValue}
        WriteHeader()
        For Each CurVlr As laszip_vlr In header.vlrs
            Dim VlrDat As Byte() = If(CurVlr.data, New Byte() {})
            WtrBin.Write(CurVlr.reserved)
            WtrBin.Write(FixBytes(CurVlr.user_id, 16))
            WtrBin.Write(CurVlr.record_id)
            WtrBin.Write(CUShort(VlrDat.Length))
            WtrBin.Write(FixBytes(CurVlr.description, 32))
            WtrBin.Write(VlrDat)
        Next
        p_count = 0
        npoints = 0
        Return 0
    End Function

    Private Shared Function FixBytes(SrcByt As Byte(), FixLen As Integer) As Byte()
        Dim FixByt(FixLen - 1) As Byte
        If SrcByt IsNot Nothing Then Array.Copy(SrcByt, FixByt, Math.Min(FixLen, SrcByt.Length))
        Return FixByt
    End Function

    Private Sub WriteHeader()
        WtrStr.Seek(0, SeekOrigin.Begin)
        With header
            WtrBin.Write(Encoding.ASCII.GetBytes("LASF"))
            WtrBin.Write(.file_source_ID)
            WtrBin.Write(.global_encoding)
            WtrBin.Write(FixBytes(.project_ID_GUID_data, 16))
            WtrBin.Write(.version_major)
            WtrBin.Write(.version_minor)
            WtrBin.Write(FixBytes(.system_identifier, 32))
            WtrBin.Write(FixBytes(.generating_software, 32))
            WtrBin.Write(.file_creation_day)
            WtrBin.Write(.file_creation_year)
            WtrBin.Write(.header_size)
            WtrBin.Write(.offset_to_point_data)
            WtrBin.Write(.number_of_variable_length_records)
            WtrBin.Write(.point_data_format)
            WtrBin.Write(.point_data_record_length)
            WtrBin.Write(.number_of_point_records)
            For RetIdx As Integer = 0 To 4
                WtrBin.Write(.number_of_points_by_return(RetIdx))
            Next
            WtrBin.Write(.x_scale_factor) : WtrBin.Write(.y_scale_factor) : WtrBin.Write(.z_scale_factor)
            WtrBin.Write(.x_offset) : WtrBin.Write(.y_offset) : WtrBin.Write(.z_offset)
            WtrBin.Write(.max_x) : WtrBin.Write(.min_x)
            WtrBin.Write(.max_y) : WtrBin.Write(.min_y)
            WtrBin.Write(.max_z) : WtrBin.Write(.min_z)
            If .header_size >= 235 Then WtrBin.Write(.start_of_waveform_data_packet_record)
            If .header_size >= 375 Then
                WtrBin.Write(.start_of_first_extended_variable_length_record)
                WtrBin.Write(.number_of_extended_variable_length_records)
                WtrBin.Write(.extended_number_of_point_records)
                For RetIdx As Integer = 0 To 14
                    WtrBin.Write(.extended_number_of_points_by_return(RetIdx))
                Next
            End If
        End With
    End Sub

    ''' <summary>Append the current point as a record of the header's point data format</summary>
    Public Function write_point() As Integer
        If WtrBin Is Nothing Then Return Fail("no writer open")
        Dim PntFmt As Byte = header.point_data_format
        With point
            WtrBin.Write(.X) : WtrBin.Write(.Y) : WtrBin.Write(.Z)
            WtrBin.Write(.intensity)
            If PntFmt < 6 Then
                WtrBin.Write(CByte((.return_number And 7) Or ((.number_of_returns And 7) << 3)))
                WtrBin.Write(CByte(.classification And 31))
                WtrBin.Write(.scan_angle_rank)
                WtrBin.Write(.user_data)
                WtrBin.Write(.point_source_ID)
                If PntFmt = 1 OrElse PntFmt = 3 Then WtrBin.Write(.gps_time)
                If PntFmt = 2 OrElse PntFmt = 3 Then
                    For ClrIdx As Integer = 0 To 2
                        WtrBin.Write(.rgb(ClrIdx))
                    Next
                End If
            Else
                WtrBin.Write(CByte((.return_number And 15) Or ((.number_of_returns And 15) << 4)))
                ' The classification flags byte here and the scan angle below are always written
                ' as 0 for formats 6-8, since the point keeps no value for them, while LASzip
                ' writes the values set on the point.
                WtrBin.Write(CByte(0))
                WtrBin.Write(.classification)
                WtrBin.Write(.user_data)
                WtrBin.Write(CShort(0))
                WtrBin.Write(.point_source_ID)
                WtrBin.Write(.gps_time)
                If PntFmt >= 7 Then
                    For ClrIdx As Integer = 0 To 2
                        WtrBin.Write(.rgb(ClrIdx))
                    Next
                End If
                If PntFmt = 8 Then WtrBin.Write(.rgb(3))
            End If
        End With
        p_count += 1
        npoints += 1
        Return 0
    End Function

    ''' <summary>Count the current point into the header's counts and bounds</summary>
    Public Function update_inventory() As Integer
        InvCnt += 1UL
        Dim RetIdx As Integer = Math.Max(1, CInt(point.return_number)) - 1
        If RetIdx < 15 Then InvRet(RetIdx) += 1UL
        Dim PntVal As Integer() = {point.X, point.Y, point.Z}
        For AxsIdx As Integer = 0 To 2
            InvMin(AxsIdx) = Math.Min(InvMin(AxsIdx), PntVal(AxsIdx))
            InvMax(AxsIdx) = Math.Max(InvMax(AxsIdx), PntVal(AxsIdx))
        Next
        Return 0
    End Function

    ''' <summary>Write the counts and bounds of the inventory into the header and close the file</summary>
    Public Function close_writer() As Integer
        If WtrBin Is Nothing Then Return 0
        If InvCnt > 0UL Then
            With header
                .extended_number_of_point_records = InvCnt
                .number_of_point_records = If(InvCnt <= UInteger.MaxValue AndAlso .point_data_format < 6, CUInt(InvCnt), 0UI)
                For RetIdx As Integer = 0 To 14
                    .extended_number_of_points_by_return(RetIdx) = InvRet(RetIdx)
                    If RetIdx < 5 Then .number_of_points_by_return(RetIdx) = If(.number_of_point_records > 0UI, CUInt(InvRet(RetIdx)), 0UI)
                Next
                .min_x = InvMin(0) * .x_scale_factor + .x_offset : .max_x = InvMax(0) * .x_scale_factor + .x_offset
                .min_y = InvMin(1) * .y_scale_factor + .y_offset : .max_y = InvMax(1) * .y_scale_factor + .y_offset
                .min_z = InvMin(2) * .z_scale_factor + .z_offset : .max_z = InvMax(2) * .z_scale_factor + .z_offset
            End With
            WriteHeader()
        End If
        WtrBin.Close()
        WtrBin = Nothing
        WtrStr = Nothing
        Return 0
    End Function

#End Region

End Class
