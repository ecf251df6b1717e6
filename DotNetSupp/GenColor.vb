Option Explicit On

Imports System.Globalization

''' <summary>
''' Colour helpers: brightness, inversion and the text forms used by HTML, JavaScript and KML.
''' </summary>
Public Module GenColor

    ''' <summary>
    ''' Two colours kept together, for example a line colour (Item1) and a fill colour (Item2).
    ''' </summary>
    Public Structure ColorPair
        Public Item1 As Color
        Public Item2 As Color

        Public Sub New(ValOne As Color, ValTwo As Color)
            Item1 = ValOne
            Item2 = ValTwo
        End Sub
    End Structure

    ''' <summary>
    ''' Scales the red, green and blue parts by a factor, keeping alpha: 0.95 darkens a little,
    ''' 1.2 brightens, 1 keeps the colour. Parts are rounded and held within 0 to 255. An empty
    ''' colour stays empty.
    ''' </summary>
    Public Function Adjust(ColVal As Color, FacVal As Single) As Color
        If ColVal.IsEmpty Then Return ColVal
        Return Color.FromArgb(ColVal.A, ScalePart(ColVal.R, FacVal), ScalePart(ColVal.G, FacVal), ScalePart(ColVal.B, FacVal))
    End Function

    ''' <summary>
    ''' The opposite colour (255 minus each of red, green and blue), keeping alpha, so a stroke
    ''' drawn on its own colour becomes visible.
    ''' </summary>
    Public Function Reversed(ColVal As Color) As Color
        Return Color.FromArgb(ColVal.A, 255 - ColVal.R, 255 - ColVal.G, 255 - ColVal.B)
    End Function

    ''' <summary>
    ''' KML colour text: alpha, blue, green, red as eight lower-case hex digits. Opaque red
    ''' gives "ff0000ff".
    ''' </summary>
    Public Function ToEarthABGR(ColVal As Color) As String
        Return ColVal.A.ToString("x2") & ColVal.B.ToString("x2") & ColVal.G.ToString("x2") & ColVal.R.ToString("x2")
    End Function

    ''' <summary>
    ''' HTML colour text "#RRGGBB" in upper-case hex. Red gives "#FF0000".
    ''' </summary>
    Public Function ToHtmlRGB(ColVal As Color) As String
        Return "#" & ColVal.R.ToString("X2") & ColVal.G.ToString("X2") & ColVal.B.ToString("X2")
    End Function

    ''' <summary>
    ''' JavaScript/CSS colour text "rgb(r, g, b)". Red gives "rgb(255, 0, 0)".
    ''' </summary>
    Public Function ToJavaRGB(ColVal As Color) As String
        Return String.Format(CultureInfo.InvariantCulture, "rgb({0}, {1}, {2})", ColVal.R, ColVal.G, ColVal.B)
    End Function

    Private Function ScalePart(PrtVal As Byte, FacVal As Single) As Integer
        Dim NewVal As Double = Math.Round(PrtVal * CDbl(FacVal), MidpointRounding.AwayFromZero)
        If NewVal < 0 Then Return 0
        If NewVal > 255 Then Return 255
        Return CInt(NewVal)
    End Function

End Module
