''' <summary>
''' Value types for entity geometry. PointX holds X, Y and Z, and its two-argument constructor sets
''' Z to 0. VertexX adds B, which its constructor sets to 0. Both are structures, so assignment
''' copies them, and a changed copy must be stored back.
''' </summary>
Public Module EntitySupp

    Public Structure PointX
        Public X As Double
        Public Y As Double
        Public Z As Double

        Sub New(XV As Double, YV As Double)
            X = XV : Y = YV : Z = 0
        End Sub

        Sub New(XV As Double, YV As Double, ZV As Double)
            X = XV : Y = YV : Z = ZV
        End Sub
    End Structure

    Public Structure VertexX
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public B As Double

        Sub New(XV As Double, YV As Double, ZV As Double)
            X = XV : Y = YV : Z = ZV : B = 0
        End Sub
    End Structure

End Module
