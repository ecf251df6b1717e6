Option Explicit On

Imports System.Globalization
Imports System.Text

''' <summary>
''' Date and time keys for naming things (groups, surfaces, files), GUID keys, and reading
''' dates stored as text.
''' </summary>
Public Module GenDateTime

    Private ReadOnly KeyLok As New Object
    Private LstKey As Date = Date.MinValue

    ''' <summary>
    ''' IFC base-64 digits for compressed GUIDs.
    ''' </summary>
    Private Const IfcChr As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz_$"

    ''' <summary>
    ''' A key made of the date and time digits "yyyyMMddHHmmssfff", safe in names and file
    ''' names. Without a date (Nothing) the current time is used, and each call returns a new
    ''' key: a second call within the same millisecond is moved on by one millisecond, so keys
    ''' handed out one after the other never repeat. A given date is formatted as it is.
    ''' </summary>
    Public Function DateTimeKey(Optional DatObj As Object = Nothing) As String
        If DatObj IsNot Nothing AndAlso TypeOf DatObj Is Date Then
            Return CDate(DatObj).ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture)
        End If
        Dim KeyDat As Date
        SyncLock KeyLok
            KeyDat = Now
            ' Keys are compared at millisecond precision, the precision they are written with.
            KeyDat = KeyDat.AddTicks(-(KeyDat.Ticks Mod TimeSpan.TicksPerMillisecond))
            If KeyDat <= LstKey Then KeyDat = LstKey.AddMilliseconds(1)
            LstKey = KeyDat
        End SyncLock
        Return KeyDat.ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A new GUID as text. LngKey True gives the 32 hexadecimal digits without dashes, usable
    ''' as a folder name; False gives the 22-character compressed form that IFC files use for
    ''' GlobalId values.
    ''' </summary>
    Public Function GuidKey(LngKey As Boolean) As String
        Dim NewGid As Guid = Guid.NewGuid
        If LngKey Then Return NewGid.ToString("N")
        Return CompressGuid(NewGid)
    End Function

    ''' <summary>
    ''' Reads a date stored as text, as DBF files ("yyyyMMdd") and data tables hold them. An
    ''' unreadable or blank value gives DBNull, so a DataRow cell stays empty.
    ''' </summary>
    Public Function DateFromString(DatStr As String) As Object
        If String.IsNullOrWhiteSpace(DatStr) Then Return DBNull.Value
        Dim RetDat As Date = GenStrings.ToDate(DatStr)
        If RetDat = Date.MinValue Then Return DBNull.Value
        Return RetDat
    End Function

    ''' <summary>
    ''' The IFC compression: the 128 bits of the GUID, in the order its text shows them, are
    ''' written as 22 base-64 digits, the first digit holding the top two bits.
    ''' </summary>
    Private Function CompressGuid(GidVal As Guid) As String
        Dim HexStr As String = GidVal.ToString("N")
        Dim BitBld As New StringBuilder(132)
        BitBld.Append("0000")
        For Each HexChr As Char In HexStr
            BitBld.Append(Convert.ToString(Convert.ToInt32(HexChr.ToString, 16), 2).PadLeft(4, "0"c))
        Next
        Dim BitStr As String = BitBld.ToString
        Dim RetBld As New StringBuilder(22)
        For ChrIdx As Integer = 0 To 21
            RetBld.Append(IfcChr(Convert.ToInt32(BitStr.Substring(ChrIdx * 6, 6), 2)))
        Next
        Return RetBld.ToString
    End Function

End Module
