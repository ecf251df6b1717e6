Option Explicit On

''' <summary>
''' Helpers for byte arrays read from files.
''' </summary>
Public Module GenByteArray

    ''' <summary>
    ''' Reads the bytes as unsigned 16-bit little-endian values, as a GeoTIFF key directory
    ''' stores them: bytes {1, 0, 0, 12} give {1, 3072}. An odd last byte is ignored.
    ''' </summary>
    Public Function ToIntList(BytAry() As Byte) As List(Of Integer)
        Dim RetLst As New List(Of Integer)
        If BytAry Is Nothing Then Return RetLst
        For BytIdx As Integer = 0 To BytAry.Length - 2 Step 2
            RetLst.Add(CInt(BytAry(BytIdx)) Or (CInt(BytAry(BytIdx + 1)) << 8))
        Next
        Return RetLst
    End Function

End Module
