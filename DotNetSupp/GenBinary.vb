Option Explicit On

Imports System.IO

''' <summary>
''' Writers for binary file fields with a chosen byte order. ByteOrd 1 writes little-endian
''' (Intel) order, the order BinaryReader reads back directly; any other value writes
''' big-endian (Motorola) order, which GenConvert.EndianXxx turns back after a plain read.
''' </summary>
Public Module GenBinary

    ''' <summary>
    ''' Writes one byte. The byte order does not apply to a single byte; the parameter is kept
    ''' so every field writer is called the same way.
    ''' </summary>
    Public Sub WriteByte(BinWtr As BinaryWriter, BytVal As Byte, ByteOrd As Integer)
        BinWtr.Write(BytVal)
    End Sub

    ''' <summary>
    ''' Writes a 2-byte integer in the chosen byte order.
    ''' </summary>
    Public Sub WriteInt16(BinWtr As BinaryWriter, IntVal As Short, ByteOrd As Integer)
        WriteOrdered(BinWtr, BitConverter.GetBytes(IntVal), ByteOrd)
    End Sub

    ''' <summary>
    ''' Writes a 4-byte integer in the chosen byte order.
    ''' </summary>
    Public Sub WriteInt32(BinWtr As BinaryWriter, IntVal As Integer, ByteOrd As Integer)
        WriteOrdered(BinWtr, BitConverter.GetBytes(IntVal), ByteOrd)
    End Sub

    ''' <summary>
    ''' Writes a 4-byte Single in the chosen byte order.
    ''' </summary>
    Public Sub WriteSingle(BinWtr As BinaryWriter, SngVal As Single, ByteOrd As Integer)
        WriteOrdered(BinWtr, BitConverter.GetBytes(SngVal), ByteOrd)
    End Sub

    ''' <summary>
    ''' Writes an 8-byte Double in the chosen byte order.
    ''' </summary>
    Public Sub WriteDouble(BinWtr As BinaryWriter, DblVal As Double, ByteOrd As Integer)
        WriteOrdered(BinWtr, BitConverter.GetBytes(DblVal), ByteOrd)
    End Sub

    ''' <summary>
    ''' Writes text through the writer's encoding. FixLen above 0 makes a fixed-width field: the
    ''' text is cut to FixLen characters or padded with nulls up to it ("tin02" in 5 stays as it
    ''' is); 0 writes the text as it is. LenPfx adds the BinaryWriter length prefix that
    ''' BinaryReader.ReadString expects; without it only the characters are written, as fixed
    ''' file headers need.
    ''' </summary>
    Public Sub WriteString(BinWtr As BinaryWriter, StrVal As String, FixLen As Integer, LenPfx As Boolean)
        If StrVal Is Nothing Then StrVal = ""
        If FixLen > 0 Then
            If StrVal.Length > FixLen Then
                StrVal = StrVal.Substring(0, FixLen)
            Else
                StrVal = StrVal.PadRight(FixLen, ControlChars.NullChar)
            End If
        End If
        If LenPfx Then
            BinWtr.Write(StrVal)
        ElseIf StrVal.Length > 0 Then
            BinWtr.Write(StrVal.ToCharArray)
        End If
    End Sub

    ''' <summary>
    ''' Writes bytes produced by BitConverter, reversing them when the requested order differs
    ''' from the machine's.
    ''' </summary>
    Private Sub WriteOrdered(BinWtr As BinaryWriter, BytAry() As Byte, ByteOrd As Integer)
        Dim WntLit As Boolean = (ByteOrd = 1)
        If WntLit <> BitConverter.IsLittleEndian Then Array.Reverse(BytAry)
        BinWtr.Write(BytAry)
    End Sub

End Module
