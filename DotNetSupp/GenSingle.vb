Option Explicit On

''' <summary>
''' Helpers for Single values.
''' </summary>
''' <remarks>
''' A class with shared members rather than a module, because ToDouble also exists in
''' GenStrings and callers use that one unqualified; see GenInteger.
''' </remarks>
Public NotInheritable Class GenSingle

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The value widened to Double, exactly as the compiler widens it, so it compares equal to
    ''' other Singles read from the same file and widened the same way.
    ''' </summary>
    Public Shared Function ToDouble(SngVal As Single) As Double
        Return CDbl(SngVal)
    End Function

End Class
