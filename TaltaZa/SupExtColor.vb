Imports Teigha.Colors

''' <summary>
''' Colour conversions.
''' </summary>
Public Module SupExtColor

    ''' <summary>Return a true colour from a System.Drawing colour</summary>
    Public Function System2Color(SysCol As System.Drawing.Color) As Color
        Return Color.FromRgb(SysCol.R, SysCol.G, SysCol.B)
    End Function

    ''' <summary>Return the ByLayer colour</summary>
    Public Function ByLayerColor() As Color
        Return Color.FromColorIndex(ColorMethod.ByLayer, 256)
    End Function

    ''' <summary>Return the System.Drawing colour of an AutoCAD colour index given as text</summary>
    Public Function ACI2System(AciTxt As String) As System.Drawing.Color
        Return Color.FromColorIndex(ColorMethod.ByAci, CShort(AciTxt)).ColorValue
    End Function

End Module
