Option Explicit On

Imports System.IO

''' <summary>
''' Helpers for streams.
''' </summary>
Public Module GenStream

    ''' <summary>
    ''' How far a reader has got through its file, in whole percent from 0 to 100, from the
    ''' position of the underlying stream. The reader buffers ahead, so the figure runs a little
    ''' early; it is meant for progress bars. A stream without a length gives 0.
    ''' </summary>
    Public Function Percentage(StmRdr As StreamReader) As Integer
        If StmRdr Is Nothing OrElse StmRdr.BaseStream Is Nothing Then Return 0
        Dim BasStm As Stream = StmRdr.BaseStream
        If Not BasStm.CanSeek OrElse BasStm.Length <= 0 Then Return 0
        Dim PctVal As Integer = CInt(Math.Floor(BasStm.Position * 100.0 / BasStm.Length))
        Return Math.Max(0, Math.Min(100, PctVal))
    End Function

End Module
