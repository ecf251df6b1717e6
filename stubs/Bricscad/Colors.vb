' Stand-in for the BricsCAD .NET API (Teigha.Colors), written for the TaltaZa project from its
' callers. It is not BricsCAD's code: a plain colour holder (method, index, RGB).

Namespace Teigha.Colors

    ''' <summary>How a colour is given.</summary>
    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
        ByPen = 196
        Foreground = 197
        None = 200
    End Enum

    ''' <summary>An entity or layer colour: ByLayer, ByBlock, an index (1-255) or true colour.</summary>
    Public NotInheritable Class Color
        Inherits Teigha.Runtime.RXObject

        ' Standard colours 1-9 of the index palette; the rest are computed from the usual hue wheel.
        Private Shared ReadOnly AciBas As Integer() = {&H0, &HFF0000, &HFFFF00, &HFF00, &HFFFF, &HFF, &HFF00FF, &HFFFFFF, &H808080, &HC0C0C0}

        Private Sub New(method As ColorMethod, index As Short, rgb As Integer)
            ColorMethod = method
            ColorIndex = index
            RgbVal = rgb
        End Sub

        Private ReadOnly RgbVal As Integer

        Public ReadOnly Property ColorMethod As ColorMethod

        ''' <summary>256 for ByLayer, 0 for ByBlock, 1-255 for an index colour; for a true colour the nearest standard index.</summary>
        Public ReadOnly Property ColorIndex As Short

        Public ReadOnly Property Red As Byte
            Get
                Return CByte((RgbVal >> 16) And &HFF)
            End Get
        End Property

        Public ReadOnly Property Green As Byte
            Get
                Return CByte((RgbVal >> 8) And &HFF)
            End Get
        End Property

        Public ReadOnly Property Blue As Byte
            Get
                Return CByte(RgbVal And &HFF)
            End Get
        End Property

        ''' <summary>The colour as a System.Drawing colour.</summary>
        Public ReadOnly Property ColorValue As System.Drawing.Color
            Get
                Return System.Drawing.Color.FromArgb(255, Red, Green, Blue)
            End Get
        End Property

        Public ReadOnly Property IsByLayer As Boolean
            Get
                Return ColorMethod = ColorMethod.ByLayer
            End Get
        End Property

        Public ReadOnly Property IsByBlock As Boolean
            Get
                Return ColorMethod = ColorMethod.ByBlock
            End Get
        End Property

        Public ReadOnly Property IsByAci As Boolean
            Get
                Return ColorMethod = ColorMethod.ByAci
            End Get
        End Property

        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Select Case colorMethod
                Case ColorMethod.ByLayer
                    Return New Color(ColorMethod.ByLayer, 256, &HFFFFFF)
                Case ColorMethod.ByBlock
                    Return New Color(ColorMethod.ByBlock, 0, &HFFFFFF)
                Case ColorMethod.None
                    Return New Color(ColorMethod.None, 257, 0)
            End Select
            If colorIndex = 256 Then Return New Color(ColorMethod.ByLayer, 256, &HFFFFFF)
            If colorIndex = 0 Then Return New Color(ColorMethod.ByBlock, 0, &HFFFFFF)
            If colorIndex < 0 OrElse colorIndex > 257 Then Throw New Teigha.Runtime.Exception(Teigha.Runtime.ErrorStatus.InvalidInput, "Color index out of range")
            Return New Color(ColorMethod.ByAci, colorIndex, AciRgb(colorIndex))
        End Function

        Public Shared Function FromRgb(red As Byte, green As Byte, blue As Byte) As Color
            Dim RgbNew As Integer = (CInt(red) << 16) Or (CInt(green) << 8) Or blue
            Return New Color(ColorMethod.ByColor, NearestIndex(RgbNew), RgbNew)
        End Function

        Public Shared Function FromColor(color As System.Drawing.Color) As Color
            Return FromRgb(color.R, color.G, color.B)
        End Function

        ''' <summary>RGB value of an index colour (1-9 standard, 10-249 hue wheel, 250-255 greys).</summary>
        Friend Shared Function AciRgb(Idx As Integer) As Integer
            If Idx >= 1 AndAlso Idx <= 9 Then Return AciBas(Idx)
            ' Index colours 10-249 are computed here from a hue, value and saturation formula, and
            ' 250-255 as evenly spaced greys from 51 to 255. BricsCAD takes its index palette from
            ' a fixed table, so the RGB values of these indices need not match it. A true colour's
            ' nearest index from NearestIndex can therefore also differ from BricsCAD's.
            If Idx >= 250 Then
                Dim GryVal As Integer = CInt(Math.Round(51 + (Idx - 250) * (204.0 / 5)))
                Return (GryVal << 16) Or (GryVal << 8) Or GryVal
            End If
            If Idx < 10 Then Return &HFFFFFF
            Dim HueVal As Double = ((Idx - 10) \ 10) * 15.0
            Dim Sub10 As Integer = (Idx - 10) Mod 10
            Dim ValLvl As Double = {1.0, 1.0, 0.8, 0.8, 0.6, 0.6, 0.5, 0.5, 0.3, 0.3}(Sub10)
            Dim SatLvl As Double = If(Sub10 Mod 2 = 0, 1.0, 0.5)
            Dim C As Double = ValLvl * SatLvl, Xc As Double = C * (1 - Math.Abs((HueVal / 60) Mod 2 - 1)), M As Double = ValLvl - C
            Dim R As Double, G As Double, B As Double
            Select Case CInt(Math.Floor(HueVal / 60)) Mod 6
                Case 0 : R = C : G = Xc : B = 0
                Case 1 : R = Xc : G = C : B = 0
                Case 2 : R = 0 : G = C : B = Xc
                Case 3 : R = 0 : G = Xc : B = C
                Case 4 : R = Xc : G = 0 : B = C
                Case Else : R = C : G = 0 : B = Xc
            End Select
            Return (CInt((R + M) * 255) << 16) Or (CInt((G + M) * 255) << 8) Or CInt((B + M) * 255)
        End Function

        Private Shared Function NearestIndex(RgbNew As Integer) As Short
            Dim BstIdx As Short = 7, BstDst As Double = Double.MaxValue
            For Idx As Short = 1 To 255
                Dim AciVal As Integer = AciRgb(Idx)
                Dim DstR As Integer = ((AciVal >> 16) And &HFF) - ((RgbNew >> 16) And &HFF)
                Dim DstG As Integer = ((AciVal >> 8) And &HFF) - ((RgbNew >> 8) And &HFF)
                Dim DstB As Integer = (AciVal And &HFF) - (RgbNew And &HFF)
                Dim DstVal As Double = DstR * DstR + DstG * DstG + DstB * DstB
                If DstVal < BstDst Then BstDst = DstVal : BstIdx = Idx
            Next
            Return BstIdx
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim OthClr As Color = TryCast(obj, Color)
            Return OthClr IsNot Nothing AndAlso OthClr.ColorMethod = ColorMethod AndAlso OthClr.ColorIndex = ColorIndex AndAlso OthClr.RgbVal = RgbVal
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ColorMethod.GetHashCode() Xor ColorIndex Xor RgbVal
        End Function

        ''' <summary>BYLAYER, BYBLOCK, the index, or "r,g,b".</summary>
        Public Overrides Function ToString() As String
            Select Case ColorMethod
                Case ColorMethod.ByLayer : Return "BYLAYER"
                Case ColorMethod.ByBlock : Return "BYBLOCK"
                Case ColorMethod.ByColor : Return Red & "," & Green & "," & Blue
                Case ColorMethod.None : Return "NONE"
                Case Else : Return ColorIndex.ToString
            End Select
        End Function

        ''' <summary>Reads what <see cref="ToString"/> writes.</summary>
        Friend Shared Function Parse(Txt As String) As Color
            Dim UppTxt As String = Txt.Trim.ToUpperInvariant
            If UppTxt = "BYLAYER" Then Return FromColorIndex(ColorMethod.ByLayer, 256)
            If UppTxt = "BYBLOCK" Then Return FromColorIndex(ColorMethod.ByBlock, 0)
            If UppTxt = "NONE" Then Return FromColorIndex(ColorMethod.None, 257)
            Dim PrtLst As String() = UppTxt.Split(","c)
            If PrtLst.Length = 3 Then Return FromRgb(CByte(PrtLst(0)), CByte(PrtLst(1)), CByte(PrtLst(2)))
            Return FromColorIndex(ColorMethod.ByAci, CShort(UppTxt))
        End Function
    End Class

    ''' <summary>How a transparency is given.</summary>
    Public Enum TransparencyMethod
        ByLayer = 0
        ByBlock = 1
        ByAlpha = 2
        ErrorValue = 3
    End Enum

    ''' <summary>Transparency: ByLayer, ByBlock or an alpha value (0 clear to 255 opaque).</summary>
    Public Structure Transparency
        Private ReadOnly TrnMtd As TransparencyMethod
        Private ReadOnly AlpVal As Byte

        Public Sub New(transparencyMethod As TransparencyMethod)
            TrnMtd = transparencyMethod
            AlpVal = 255
        End Sub

        Public Sub New(alpha As Byte)
            TrnMtd = TransparencyMethod.ByAlpha
            AlpVal = alpha
        End Sub

        Public ReadOnly Property IsByAlpha As Boolean
            Get
                Return TrnMtd = TransparencyMethod.ByAlpha
            End Get
        End Property

        Public ReadOnly Property IsByLayer As Boolean
            Get
                Return TrnMtd = TransparencyMethod.ByLayer
            End Get
        End Property

        ''' <summary>The alpha value; only an alpha transparency has one.</summary>
        Public ReadOnly Property Alpha As Byte
            Get
                If Not IsByAlpha Then Throw New Teigha.Runtime.Exception(Teigha.Runtime.ErrorStatus.NotApplicable)
                Return AlpVal
            End Get
        End Property
    End Structure

End Namespace
