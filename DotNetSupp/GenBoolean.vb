Option Explicit On

''' <summary>
''' Helpers for Boolean values and lists.
''' </summary>
Public Module GenBoolean

    ''' <summary>
    ''' 1 for True and 0 for False, as KML flags and file fields take them.
    ''' </summary>
    Public Function ToByte(BolVal As Boolean) As Byte
        Return If(BolVal, CByte(1), CByte(0))
    End Function

    ''' <summary>
    ''' True when every item is True. An empty list gives False, as nothing was checked.
    ''' </summary>
    Public Function AllTrue(BolLst As List(Of Boolean)) As Boolean
        If BolLst Is Nothing OrElse BolLst.Count = 0 Then Return False
        Return Not BolLst.Contains(False)
    End Function

End Module
