Imports Teigha.Geometry

''' <summary>
''' A coordinate transformation fitted from three point pairs, system A (old) to system B (new):
''' Affine (six parameters in plan), Helmert (similarity in plan: one scale, one rotation, shift)
''' or Sixparm (in space: three rotations and three shifts, no scale). In plan the heights are
''' shifted by the mean height difference of the pairs. Scales are held as offsets from 1,
''' rotations in radians.
''' </summary>
Public Class CoordTransform

    Public Property FirstPointSystemA As Point3d
    Public Property FirstPointSystemB As Point3d
    Public Property SecondPointSystemA As Point3d
    Public Property SecondPointSystemB As Point3d
    Public Property ThirdPointSystemA As Point3d
    Public Property ThirdPointSystemB As Point3d

    Public Property ScaleX As Double
    Public Property ScaleY As Double
    Public Property ScaleZ As Double
    Public Property RotationX As Double
    Public Property RotationY As Double
    Public Property RotationZ As Double
    Public Property TranslationX As Double
    Public Property TranslationY As Double
    Public Property TranslationZ As Double

    ' * Rows of the 3x3 matrix applied before the translation
    Private TrnMat(2, 2) As Double

    ''' <summary>Fit the transformation to the three pairs: 1 Affine, 2 Helmert, 3 Sixparm</summary>
    Public Sub Interpolate(CalOpt As Integer)
        Dim PntOld() As Point3d = {FirstPointSystemA, SecondPointSystemA, ThirdPointSystemA}
        Dim PntNew() As Point3d = {FirstPointSystemB, SecondPointSystemB, ThirdPointSystemB}
        Dim CenOld As Point3d = Centroid(PntOld), CenNew As Point3d = Centroid(PntNew)
        ScaleX = 0 : ScaleY = 0 : ScaleZ = 0 : RotationX = 0 : RotationY = 0 : RotationZ = 0
        TrnMat = New Double(,) {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}
        Select Case CalOpt
            Case 1 ' * Affine: exact through the three pairs
                Dim OneOld As Vector3d = PntOld(1) - PntOld(0), TwoOld As Vector3d = PntOld(2) - PntOld(0)
                Dim OneNew As Vector3d = PntNew(1) - PntNew(0), TwoNew As Vector3d = PntNew(2) - PntNew(0)
                Dim DetVal As Double = OneOld.X * TwoOld.Y - TwoOld.X * OneOld.Y
                TrnMat(0, 0) = (OneNew.X * TwoOld.Y - TwoNew.X * OneOld.Y) / DetVal
                TrnMat(0, 1) = (TwoNew.X * OneOld.X - OneNew.X * TwoOld.X) / DetVal
                TrnMat(1, 0) = (OneNew.Y * TwoOld.Y - TwoNew.Y * OneOld.Y) / DetVal
                TrnMat(1, 1) = (TwoNew.Y * OneOld.X - OneNew.Y * TwoOld.X) / DetVal
                ScaleX = Math.Sqrt(TrnMat(0, 0) ^ 2 + TrnMat(1, 0) ^ 2) - 1
                ScaleY = Math.Sqrt(TrnMat(0, 1) ^ 2 + TrnMat(1, 1) ^ 2) - 1
                RotationZ = Math.Atan2(TrnMat(1, 0), TrnMat(0, 0))
            Case 2 ' * Helmert: least squares similarity in plan
                Dim SumCos As Double = 0, SumSin As Double = 0, SumSqr As Double = 0
                For PntIdx As Integer = 0 To 2
                    Dim DifOld As Vector3d = PntOld(PntIdx) - CenOld, DifNew As Vector3d = PntNew(PntIdx) - CenNew
                    SumCos += DifOld.X * DifNew.X + DifOld.Y * DifNew.Y
                    SumSin += DifOld.X * DifNew.Y - DifOld.Y * DifNew.X
                    SumSqr += DifOld.X * DifOld.X + DifOld.Y * DifOld.Y
                Next
                Dim ValCos As Double = SumCos / SumSqr, ValSin As Double = SumSin / SumSqr
                TrnMat(0, 0) = ValCos : TrnMat(0, 1) = -ValSin
                TrnMat(1, 0) = ValSin : TrnMat(1, 1) = ValCos
                ScaleX = Math.Sqrt(ValCos * ValCos + ValSin * ValSin) - 1
                ScaleY = ScaleX
                RotationZ = Math.Atan2(ValSin, ValCos)
            Case 3 ' * Sixparm: the rotation that turns the old triangle's axes onto the new one's
                Dim AxsOld(,) As Double = Triad(PntOld), AxsNew(,) As Double = Triad(PntNew)
                For RowIdx As Integer = 0 To 2
                    For ColIdx As Integer = 0 To 2
                        TrnMat(RowIdx, ColIdx) = 0
                        For AxsIdx As Integer = 0 To 2
                            TrnMat(RowIdx, ColIdx) += AxsNew(RowIdx, AxsIdx) * AxsOld(ColIdx, AxsIdx)
                        Next
                    Next
                Next
                ' * As rotations about X, then Y, then Z
                RotationY = Math.Asin(Math.Max(-1, Math.Min(1, -TrnMat(2, 0))))
                RotationX = Math.Atan2(TrnMat(2, 1), TrnMat(2, 2))
                RotationZ = Math.Atan2(TrnMat(1, 0), TrnMat(0, 0))
        End Select
        Dim MovCen As Point3d = Apply(CenOld)
        TranslationX = CenNew.X - MovCen.X
        TranslationY = CenNew.Y - MovCen.Y
        TranslationZ = CenNew.Z - MovCen.Z
    End Sub

    ''' <summary>Transform the points of a list in place</summary>
    Public Sub Transform(PntLst As List(Of Point3d))
        For PntIdx As Integer = 0 To PntLst.Count - 1
            PntLst(PntIdx) = Apply(PntLst(PntIdx)) + New Vector3d(TranslationX, TranslationY, TranslationZ)
        Next
    End Sub

    Private Function Apply(CurPnt As Point3d) As Point3d
        Return New Point3d(TrnMat(0, 0) * CurPnt.X + TrnMat(0, 1) * CurPnt.Y + TrnMat(0, 2) * CurPnt.Z,
                           TrnMat(1, 0) * CurPnt.X + TrnMat(1, 1) * CurPnt.Y + TrnMat(1, 2) * CurPnt.Z,
                           TrnMat(2, 0) * CurPnt.X + TrnMat(2, 1) * CurPnt.Y + TrnMat(2, 2) * CurPnt.Z)
    End Function

    Private Shared Function Centroid(PntArr() As Point3d) As Point3d
        Return New Point3d(PntArr.Average(Function(CurPnt) CurPnt.X), PntArr.Average(Function(CurPnt) CurPnt.Y), PntArr.Average(Function(CurPnt) CurPnt.Z))
    End Function

    ''' <summary>Unit axes of a triangle as matrix columns: along its first side, in its plane, along its normal</summary>
    Private Shared Function Triad(PntArr() As Point3d) As Double(,)
        Dim AxsOne As Vector3d = (PntArr(1) - PntArr(0)).GetNormal
        Dim AxsThr As Vector3d = AxsOne.CrossProduct(PntArr(2) - PntArr(0)).GetNormal
        Dim AxsTwo As Vector3d = AxsThr.CrossProduct(AxsOne)
        Return New Double(,) {{AxsOne.X, AxsTwo.X, AxsThr.X}, {AxsOne.Y, AxsTwo.Y, AxsThr.Y}, {AxsOne.Z, AxsTwo.Z, AxsThr.Z}}
    End Function

End Class
