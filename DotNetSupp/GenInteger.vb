Option Explicit On

''' <summary>
''' Helpers for Integer values and lists.
''' </summary>
''' <remarks>
''' A class with shared members rather than a module: its names (ToDouble, Add, Subtract,
''' CheckAdd) also exist in GenStrings and GenDouble, and callers use those unqualified. Module
''' members with the same name in two modules would make such calls ambiguous. Callers always
''' write GenInteger.Member.
''' </remarks>
Public NotInheritable Class GenInteger

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Two Integers kept together, for example a first and last index of a run, or a row and a
    ''' column.
    ''' </summary>
    Public Structure IntegerPair
        Public Item1 As Integer
        Public Item2 As Integer

        Public Sub New(ValOne As Integer, ValTwo As Integer)
            Item1 = ValOne
            Item2 = ValTwo
        End Sub
    End Structure

    ''' <summary>
    ''' The value as a Double.
    ''' </summary>
    Public Shared Function ToDouble(IntVal As Integer) As Double
        Return CDbl(IntVal)
    End Function

    ''' <summary>
    ''' Returns the first value plus the second.
    ''' </summary>
    Public Shared Function Add(ValOne As Integer, ValTwo As Integer) As Integer
        Return ValOne + ValTwo
    End Function

    ''' <summary>
    ''' Returns the first value minus the second.
    ''' </summary>
    Public Shared Function Subtract(ValOne As Integer, ValTwo As Integer) As Integer
        Return ValOne - ValTwo
    End Function

    ''' <summary>
    ''' True when every item equals the value. An empty list gives False, so an empty set of
    ''' vertices matches no state.
    ''' </summary>
    Public Shared Function AllEquals(IntLst As List(Of Integer), ChkVal As Integer) As Boolean
        If IntLst Is Nothing OrElse IntLst.Count = 0 Then Return False
        For Each IntVal As Integer In IntLst
            If IntVal <> ChkVal Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Adds the value unless the list already holds it.
    ''' </summary>
    Public Shared Sub CheckAdd(IntLst As List(Of Integer), AddVal As Integer)
        If IntLst Is Nothing Then Exit Sub
        If Not IntLst.Contains(AddVal) Then IntLst.Add(AddVal)
    End Sub

    ''' <summary>
    ''' Index of the first pair whose range Item1 to Item2 (both included, either order) holds
    ''' the value, or -1: with pairs (4, 14) and (20, 30), 9 gives 0 and 17 gives -1.
    ''' </summary>
    Public Shared Function RangeOf(PirLst As List(Of IntegerPair), ChkVal As Integer) As Integer
        If PirLst Is Nothing Then Return -1
        For PirIdx As Integer = 0 To PirLst.Count - 1
            Dim LowVal As Integer = Math.Min(PirLst(PirIdx).Item1, PirLst(PirIdx).Item2)
            Dim HigVal As Integer = Math.Max(PirLst(PirIdx).Item1, PirLst(PirIdx).Item2)
            If ChkVal >= LowVal AndAlso ChkVal <= HigVal Then Return PirIdx
        Next
        Return -1
    End Function

End Class
