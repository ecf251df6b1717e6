''' <summary>
''' Orders points by X, then by Y, after DotNetSupp.GenDouble.RoundTo rounds each to 5 places, so
''' points that agree in rounded X and Y compare equal whatever their Z. The else branch returns 1
''' whenever the first point is neither lower in X nor, at equal X, lower in Y.
''' </summary>
Public Class Compare3dByXY
Implements IComparer(Of Teigha.Geometry.Point3d)
    Public Function Compare(ByVal PntOne As Teigha.Geometry.Point3d, ByVal PntTwo As Teigha.Geometry.Point3d) As Integer Implements System.Collections.Generic.IComparer(Of Teigha.Geometry.Point3d).Compare
        If DotNetSupp.GenDouble.RoundTo(PntOne.X, 5).Equals(DotNetSupp.GenDouble.RoundTo(PntTwo.X, 5)) Then
            If DotNetSupp.GenDouble.RoundTo(PntOne.Y, 5).Equals(DotNetSupp.GenDouble.RoundTo(PntTwo.Y, 5)) Then
                Return 0
            End If
        End If
        If DotNetSupp.GenDouble.RoundTo(PntOne.X, 5).Equals(DotNetSupp.GenDouble.RoundTo(PntTwo.X, 5)) Then
            If DotNetSupp.GenDouble.RoundTo(PntOne.Y, 5) < DotNetSupp.GenDouble.RoundTo(PntTwo.Y, 5) Then
                Return -1
            End If
        End If
        If DotNetSupp.GenDouble.RoundTo(PntOne.X, 5) < DotNetSupp.GenDouble.RoundTo(PntTwo.X, 5) Then
            Return -1
        Else '< not = implicit
            Return 1
        End If
    End Function
End Class
