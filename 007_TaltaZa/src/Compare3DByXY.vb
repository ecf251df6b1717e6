' Orders points by X and then by Y, ignoring Z, and passes each coordinate through
' GenDouble.RoundTo with 5 before comparing, so values that agree after that rounding tie.
Imports System.Collections.Generic

Imports Autodesk.AutoCAD.Geometry

'This class specifies how the grouped points are to be sorted.
Public Class Compare3dByXY : Implements IComparer(Of Point3d)

    Public Function Compare(ByVal PntOne As Point3d, ByVal PntTwo As Point3d) As Integer Implements System.Collections.Generic.IComparer(Of Point3d).Compare
        If DotNetSupp.GenDouble.RoundTo(PntOne.X, 5).Equals(DotNetSupp.GenDouble.RoundTo(PntTwo.X, 5)) AndAlso _
           DotNetSupp.GenDouble.RoundTo(PntOne.Y, 5).Equals(DotNetSupp.GenDouble.RoundTo(PntTwo.Y, 5)) Then Return 0
        ' Same X with smaller Y sorts first, e.g. (1, 2) before (1, 3); with same X and larger Y,
        ' the X test below fails and 1 is returned.
        If DotNetSupp.GenDouble.RoundTo(PntOne.X, 5).Equals(DotNetSupp.GenDouble.RoundTo(PntTwo.X, 5)) AndAlso _
           DotNetSupp.GenDouble.RoundTo(PntOne.Y, 5) < DotNetSupp.GenDouble.RoundTo(PntTwo.Y, 5) Then Return -1
        If DotNetSupp.GenDouble.RoundTo(PntOne.X, 5) < DotNetSupp.GenDouble.RoundTo(PntTwo.X, 5) Then Return -1
        Return 1
    End Function

End Class
