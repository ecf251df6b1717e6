Option Explicit On

Imports System.Runtime.CompilerServices

''' <summary>
''' Helpers for Double values: rounding to decimals or to steps, guarded arithmetic, list
''' statistics and angle units.
''' </summary>
Public Module GenDouble

    ''' <summary>
    ''' Three Doubles kept together, for example an X, Y and Z.
    ''' </summary>
    Public Structure DoubleTrio
        Public Item1 As Double
        Public Item2 As Double
        Public Item3 As Double

        Public Sub New(ValOne As Double, ValTwo As Double, ValThr As Double)
            Item1 = ValOne
            Item2 = ValTwo
            Item3 = ValThr
        End Sub
    End Structure

    ''' <summary>
    ''' Rounds to a number of decimals, halves away from zero. The value goes through Decimal
    ''' when it fits, so 2.675 rounds to 2.68 as written, not 2.67 as stored in binary. A
    ''' negative count rounds to tens, hundreds and so on: 1234.5 with -2 gives 1200.
    ''' </summary>
    Public Function RoundTo(DblVal As Double, DecNum As Integer) As Double
        If Double.IsNaN(DblVal) OrElse Double.IsInfinity(DblVal) Then Return DblVal
        If DecNum < 0 Then
            Dim SclFac As Double = Math.Pow(10, -DecNum)
            Return Math.Round(DblVal / SclFac, MidpointRounding.AwayFromZero) * SclFac
        End If
        If DecNum > 15 Then Return DblVal
        If Math.Abs(DblVal) < 7.9E+27 Then
            Dim DecVal As Decimal = CDec(DblVal)
            Return CDbl(Math.Round(DecVal, DecNum, MidpointRounding.AwayFromZero))
        End If
        Return Math.Round(DblVal, DecNum, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Rounds to a whole multiple of a step. A positive step rounds up and a negative step
    ''' rounds down, so RoundBy(Min, -Stp) and RoundBy(Max, +Stp) give a range that encloses
    ''' both values: 12.3 by 5 gives 15, 12.3 by -5 gives 10. A value already on a multiple is
    ''' kept. A zero step returns the value unchanged.
    ''' </summary>
    Public Function RoundBy(DblVal As Double, StpVal As Double) As Double
        If StpVal = 0.0 OrElse Double.IsNaN(StpVal) Then Return DblVal
        Dim StpAbs As Double = Math.Abs(StpVal)
        Dim QuoVal As Double = DblVal / StpAbs
        Dim QuoRnd As Double = Math.Round(QuoVal)
        ' A quotient within a hair of a whole number is taken as that number, so binary noise
        ' such as 240.00000000001 does not push the value one step further.
        If Math.Abs(QuoVal - QuoRnd) < 0.000000001 Then
            QuoVal = QuoRnd
        ElseIf StpVal > 0 Then
            QuoVal = Math.Ceiling(QuoVal)
        Else
            QuoVal = Math.Floor(QuoVal)
        End If
        Return RoundNoise(QuoVal * StpAbs)
    End Function

    ''' <summary>
    ''' Returns the first value plus the second.
    ''' </summary>
    Public Function Add(ValOne As Double, ValTwo As Double) As Double
        Return ValOne + ValTwo
    End Function

    ''' <summary>
    ''' Returns the first value minus the second.
    ''' </summary>
    Public Function Subtract(ValOne As Double, ValTwo As Double) As Double
        Return ValOne - ValTwo
    End Function

    ''' <summary>
    ''' Multiplies the value by a factor.
    ''' </summary>
    <Extension>
    Public Function MultiplyBy(DblVal As Double, FacVal As Double) As Double
        Return DblVal * FacVal
    End Function

    ''' <summary>
    ''' Divides the value by a divisor. A zero divisor gives 0 instead of Infinity or NaN, so a
    ''' report over an empty set shows 0.
    ''' </summary>
    <Extension>
    Public Function DivideBy(DblVal As Double, DivVal As Double) As Double
        If DivVal = 0.0 Then Return 0.0
        Return DblVal / DivVal
    End Function

    ''' <summary>
    ''' True when the two values differ by no more than the tolerance.
    ''' </summary>
    <Extension>
    Public Function FuzzEqual(ValOne As Double, ValTwo As Double, TolVal As Double) As Boolean
        Return Math.Abs(ValOne - ValTwo) <= Math.Abs(TolVal)
    End Function

    ''' <summary>
    ''' True when the value lies between the two limits, limits included. The limits may come
    ''' in either order, so a segment's end elevations can be passed as they are.
    ''' </summary>
    Public Function Between(DblVal As Double, LimOne As Double, LimTwo As Double) As Boolean
        Dim LimMin As Double = Math.Min(LimOne, LimTwo)
        Dim LimMax As Double = Math.Max(LimOne, LimTwo)
        Return DblVal >= LimMin AndAlso DblVal <= LimMax
    End Function

    ''' <summary>
    ''' Returns the value with its sign turned over: 5 gives -5 and -5 gives 5.
    ''' </summary>
    Public Function Inverted(DblVal As Double) As Double
        Return -DblVal
    End Function

    ''' <summary>
    ''' Returns the value made negative whatever its sign: 5 and -5 both give -5.
    ''' </summary>
    Public Function Negative(DblVal As Double) As Double
        Return -Math.Abs(DblVal)
    End Function

    ''' <summary>
    ''' Percentage by which a value differs from a target: 101 against 100 gives 1. A zero
    ''' target gives 0.
    ''' </summary>
    Public Function Variance(ActVal As Double, TgtVal As Double) As Double
        If TgtVal = 0.0 Then Return 0.0
        Return (ActVal - TgtVal) / TgtVal * 100.0
    End Function

    ''' <summary>
    ''' Converts radians to degrees.
    ''' </summary>
    <Extension>
    Public Function ToDegrees(RadVal As Double) As Double
        Return RadVal * 180.0 / Math.PI
    End Function

    ''' <summary>
    ''' Converts degrees to radians.
    ''' </summary>
    <Extension>
    Public Function ToRadians(DegVal As Double) As Double
        Return DegVal * Math.PI / 180.0
    End Function

    ''' <summary>
    ''' Smallest value of the list; 0 for an empty list.
    ''' </summary>
    Public Function Minimum(DblLst As List(Of Double)) As Double
        If DblLst Is Nothing OrElse DblLst.Count = 0 Then Return 0.0
        Return DblLst.Min
    End Function

    ''' <summary>
    ''' Largest value of the list; 0 for an empty list.
    ''' </summary>
    Public Function Maximum(DblLst As List(Of Double)) As Double
        If DblLst Is Nothing OrElse DblLst.Count = 0 Then Return 0.0
        Return DblLst.Max
    End Function

    ''' <summary>
    ''' Arithmetic mean of the list; 0 for an empty list.
    ''' </summary>
    Public Function Average(DblLst As List(Of Double)) As Double
        If DblLst Is Nothing OrElse DblLst.Count = 0 Then Return 0.0
        Return DblLst.Average
    End Function

    ''' <summary>
    ''' Middle value of the sorted list, or the mean of the two middle values for an even
    ''' count; 0 for an empty list. The list itself is left in its order.
    ''' </summary>
    Public Function Median(DblLst As List(Of Double)) As Double
        If DblLst Is Nothing OrElse DblLst.Count = 0 Then Return 0.0
        Dim SrtLst As New List(Of Double)(DblLst)
        SrtLst.Sort()
        Dim MidIdx As Integer = SrtLst.Count \ 2
        If SrtLst.Count Mod 2 = 1 Then Return SrtLst(MidIdx)
        Return (SrtLst(MidIdx - 1) + SrtLst(MidIdx)) / 2.0
    End Function

    ''' <summary>
    ''' Rounds away the last binary digits left by a multiplication, so 0.1 * 3 comes back as
    ''' 0.3. Values are kept to 12 significant digits.
    ''' </summary>
    Private Function RoundNoise(DblVal As Double) As Double
        If DblVal = 0.0 OrElse Double.IsNaN(DblVal) OrElse Double.IsInfinity(DblVal) Then Return DblVal
        Dim MagVal As Integer = CInt(Math.Floor(Math.Log10(Math.Abs(DblVal))))
        Dim DecNum As Integer = 11 - MagVal
        If DecNum < 0 OrElse DecNum > 15 Then Return DblVal
        Return Math.Round(DblVal, DecNum)
    End Function

End Module
