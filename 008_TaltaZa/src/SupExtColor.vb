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

End Module
