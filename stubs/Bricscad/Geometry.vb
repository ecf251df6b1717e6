' Stand-in for the BricsCAD .NET API (Teigha.Geometry), written for the TaltaZa project from its
' callers and general CAD geometry. It is not BricsCAD's code: plain vector and matrix math.

Imports System.Globalization

Namespace Teigha.Geometry

    ''' <summary>Tolerances used by the Equals/IsEqualTo comparisons.</summary>
    Public Class Tolerance

        Public Sub New(equalVector As Double, equalPoint As Double)
            Me.EqualVector = equalVector
            Me.EqualPoint = equalPoint
        End Sub

        Public ReadOnly Property EqualVector As Double
        Public ReadOnly Property EqualPoint As Double

        ''' <summary>The default tolerance (1e-10 for points and vectors).</summary>
        Public Shared Property [Global] As New Tolerance(0.0000000001, 0.0000000001)
    End Class

    ''' <summary>A point in 3d space.</summary>
    Public Structure Point3d
        Implements IFormattable

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Sub New(xyz As Double())
            Me.X = xyz(0) : Me.Y = xyz(1) : Me.Z = If(xyz.Length > 2, xyz(2), 0.0)
        End Sub

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public Function GetVectorTo(point As Point3d) As Vector3d
            Return New Vector3d(point.X - X, point.Y - Y, point.Z - Z)
        End Function

        Public Function DistanceTo(point As Point3d) As Double
            Return GetVectorTo(point).Length
        End Function

        Public Function GetAsVector() As Vector3d
            Return New Vector3d(X, Y, Z)
        End Function

        Public Function Add(vector As Vector3d) As Point3d
            Return New Point3d(X + vector.X, Y + vector.Y, Z + vector.Z)
        End Function

        Public Function Subtract(vector As Vector3d) As Point3d
            Return New Point3d(X - vector.X, Y - vector.Y, Z - vector.Z)
        End Function

        Public Function MultiplyBy(value As Double) As Point3d
            Return New Point3d(X * value, Y * value, Z * value)
        End Function

        Public Function TransformBy(leftSide As Matrix3d) As Point3d
            Return leftSide.Apply(Me)
        End Function

        Public Function IsEqualTo(point As Point3d) As Boolean
            Return IsEqualTo(point, Tolerance.Global)
        End Function

        Public Function IsEqualTo(point As Point3d, tolerance As Tolerance) As Boolean
            Return DistanceTo(point) <= tolerance.EqualPoint
        End Function

        Public Overloads Function Equals(point As Point3d) As Boolean
            Return IsEqualTo(point)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Point3d AndAlso IsEqualTo(CType(obj, Point3d))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Math.Round(X, 8).GetHashCode() Xor (Math.Round(Y, 8).GetHashCode() << 1) Xor (Math.Round(Z, 8).GetHashCode() << 2)
        End Function

        Public Function ToArray() As Double()
            Return {X, Y, Z}
        End Function

        Public Overrides Function ToString() As String
            Return ToString(Nothing, CultureInfo.InvariantCulture)
        End Function

        Public Overloads Function ToString(format As String, provider As IFormatProvider) As String Implements IFormattable.ToString
            Return "(" & X.ToString(format, provider) & "," & Y.ToString(format, provider) & "," & Z.ToString(format, provider) & ")"
        End Function

        Public Shared Operator +(point As Point3d, vector As Vector3d) As Point3d
            Return point.Add(vector)
        End Operator

        Public Shared Operator -(point As Point3d, vector As Vector3d) As Point3d
            Return point.Subtract(vector)
        End Operator

        Public Shared Operator -(point As Point3d, other As Point3d) As Vector3d
            Return other.GetVectorTo(point)
        End Operator

        Public Shared Operator *(point As Point3d, value As Double) As Point3d
            Return point.MultiplyBy(value)
        End Operator

        Public Shared Operator *(matrix As Matrix3d, point As Point3d) As Point3d
            Return matrix.Apply(point)
        End Operator

        Public Shared Operator =(a As Point3d, b As Point3d) As Boolean
            Return a.IsEqualTo(b)
        End Operator

        Public Shared Operator <>(a As Point3d, b As Point3d) As Boolean
            Return Not a.IsEqualTo(b)
        End Operator
    End Structure

    ''' <summary>A vector in 3d space.</summary>
    Public Structure Vector3d
        Implements IFormattable

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property XAxis As Vector3d
            Get
                Return New Vector3d(1, 0, 0)
            End Get
        End Property

        Public Shared ReadOnly Property YAxis As Vector3d
            Get
                Return New Vector3d(0, 1, 0)
            End Get
        End Property

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Public Function IsZeroLength() As Boolean
            Return Length <= Tolerance.Global.EqualVector
        End Function

        Public Function GetNormal() As Vector3d
            Dim VecLen As Double = Length
            If VecLen = 0 Then Return Me
            Return New Vector3d(X / VecLen, Y / VecLen, Z / VecLen)
        End Function

        Public Function Negate() As Vector3d
            Return New Vector3d(-X, -Y, -Z)
        End Function

        Public Function MultiplyBy(value As Double) As Vector3d
            Return New Vector3d(X * value, Y * value, Z * value)
        End Function

        Public Function DivideBy(value As Double) As Vector3d
            Return New Vector3d(X / value, Y / value, Z / value)
        End Function

        Public Function Add(vector As Vector3d) As Vector3d
            Return New Vector3d(X + vector.X, Y + vector.Y, Z + vector.Z)
        End Function

        Public Function Subtract(vector As Vector3d) As Vector3d
            Return New Vector3d(X - vector.X, Y - vector.Y, Z - vector.Z)
        End Function

        Public Function DotProduct(vector As Vector3d) As Double
            Return X * vector.X + Y * vector.Y + Z * vector.Z
        End Function

        Public Function CrossProduct(vector As Vector3d) As Vector3d
            Return New Vector3d(Y * vector.Z - Z * vector.Y, Z * vector.X - X * vector.Z, X * vector.Y - Y * vector.X)
        End Function

        ''' <summary>Angle between the vectors, 0 to pi.</summary>
        Public Function GetAngleTo(vector As Vector3d) As Double
            Dim LenPrd As Double = Length * vector.Length
            If LenPrd = 0 Then Return 0
            Dim CosVal As Double = Math.Max(-1.0, Math.Min(1.0, DotProduct(vector) / LenPrd))
            Return Math.Acos(CosVal)
        End Function

        ''' <summary>Angle from this vector to another, counter-clockwise about a reference normal, 0 to 2 pi.</summary>
        Public Function GetAngleTo(vector As Vector3d, referenceVector As Vector3d) As Double
            Dim AngVal As Double = GetAngleTo(vector)
            If CrossProduct(vector).DotProduct(referenceVector) < 0 Then AngVal = 2 * Math.PI - AngVal
            Return AngVal
        End Function

        ''' <summary>A perpendicular vector by the arbitrary axis rule (the X axis of the plane with this normal).</summary>
        Public Function GetPerpendicularVector() As Vector3d
            Dim NrmVec As Vector3d = GetNormal()
            If Math.Abs(NrmVec.X) < 1.0 / 64 AndAlso Math.Abs(NrmVec.Y) < 1.0 / 64 Then
                Return YAxis.CrossProduct(NrmVec).GetNormal()
            End If
            Return ZAxis.CrossProduct(NrmVec).GetNormal()
        End Function

        ''' <summary>Angle of the vector projected on the plane, measured from the plane's X axis about its normal.</summary>
        Public Function AngleOnPlane(plane As Plane) As Double
            Dim NrmVec As Vector3d = plane.Normal
            Dim AxsX As Vector3d = NrmVec.GetPerpendicularVector()
            Dim AxsY As Vector3d = NrmVec.CrossProduct(AxsX)
            Dim AngVal As Double = Math.Atan2(DotProduct(AxsY), DotProduct(AxsX))
            If AngVal < 0 Then AngVal += 2 * Math.PI
            Return AngVal
        End Function

        Public Function IsParallelTo(vector As Vector3d) As Boolean
            Return CrossProduct(vector).Length <= Tolerance.Global.EqualVector * Math.Max(1.0, Length * vector.Length)
        End Function

        Public Function TransformBy(leftSide As Matrix3d) As Vector3d
            Return leftSide.Apply(Me)
        End Function

        Public Function IsEqualTo(vector As Vector3d) As Boolean
            Return Subtract(vector).Length <= Tolerance.Global.EqualVector
        End Function

        Public Overloads Function Equals(vector As Vector3d) As Boolean
            Return IsEqualTo(vector)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Vector3d AndAlso IsEqualTo(CType(obj, Vector3d))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Math.Round(X, 8).GetHashCode() Xor (Math.Round(Y, 8).GetHashCode() << 1) Xor (Math.Round(Z, 8).GetHashCode() << 2)
        End Function

        Public Overrides Function ToString() As String
            Return ToString(Nothing, CultureInfo.InvariantCulture)
        End Function

        Public Overloads Function ToString(format As String, provider As IFormatProvider) As String Implements IFormattable.ToString
            Return "(" & X.ToString(format, provider) & "," & Y.ToString(format, provider) & "," & Z.ToString(format, provider) & ")"
        End Function

        Public Shared Operator +(a As Vector3d, b As Vector3d) As Vector3d
            Return a.Add(b)
        End Operator

        Public Shared Operator -(a As Vector3d, b As Vector3d) As Vector3d
            Return a.Subtract(b)
        End Operator

        Public Shared Operator -(a As Vector3d) As Vector3d
            Return a.Negate()
        End Operator

        Public Shared Operator *(a As Vector3d, value As Double) As Vector3d
            Return a.MultiplyBy(value)
        End Operator

        Public Shared Operator *(value As Double, a As Vector3d) As Vector3d
            Return a.MultiplyBy(value)
        End Operator

        Public Shared Operator /(a As Vector3d, value As Double) As Vector3d
            Return a.DivideBy(value)
        End Operator

        Public Shared Operator *(matrix As Matrix3d, vector As Vector3d) As Vector3d
            Return matrix.Apply(vector)
        End Operator
    End Structure

    ''' <summary>A point in the plane.</summary>
    Public Structure Point2d
        Implements IFormattable

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub

        Public Shared ReadOnly Property Origin As Point2d
            Get
                Return New Point2d(0, 0)
            End Get
        End Property

        Public Function GetVectorTo(point As Point2d) As Vector2d
            Return New Vector2d(point.X - X, point.Y - Y)
        End Function

        Public Function GetDistanceTo(point As Point2d) As Double
            Return GetVectorTo(point).Length
        End Function

        Public Function Add(vector As Vector2d) As Point2d
            Return New Point2d(X + vector.X, Y + vector.Y)
        End Function

        Public Function Subtract(vector As Vector2d) As Point2d
            Return New Point2d(X - vector.X, Y - vector.Y)
        End Function

        Public Function IsEqualTo(point As Point2d) As Boolean
            Return GetDistanceTo(point) <= Tolerance.Global.EqualPoint
        End Function

        Public Overloads Function Equals(point As Point2d) As Boolean
            Return IsEqualTo(point)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Point2d AndAlso IsEqualTo(CType(obj, Point2d))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Math.Round(X, 8).GetHashCode() Xor (Math.Round(Y, 8).GetHashCode() << 1)
        End Function

        Public Overrides Function ToString() As String
            Return ToString(Nothing, CultureInfo.InvariantCulture)
        End Function

        Public Overloads Function ToString(format As String, provider As IFormatProvider) As String Implements IFormattable.ToString
            Return "(" & X.ToString(format, provider) & "," & Y.ToString(format, provider) & ")"
        End Function

        Public Shared Operator +(point As Point2d, vector As Vector2d) As Point2d
            Return point.Add(vector)
        End Operator

        Public Shared Operator -(point As Point2d, vector As Vector2d) As Point2d
            Return point.Subtract(vector)
        End Operator

        Public Shared Operator -(point As Point2d, other As Point2d) As Vector2d
            Return other.GetVectorTo(point)
        End Operator

        Public Shared Operator =(a As Point2d, b As Point2d) As Boolean
            Return a.IsEqualTo(b)
        End Operator

        Public Shared Operator <>(a As Point2d, b As Point2d) As Boolean
            Return Not a.IsEqualTo(b)
        End Operator
    End Structure

    ''' <summary>A vector in the plane.</summary>
    Public Structure Vector2d

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y)
            End Get
        End Property

        ''' <summary>Angle from the X axis, 0 to 2 pi.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Dim AngVal As Double = Math.Atan2(Y, X)
                If AngVal < 0 Then AngVal += 2 * Math.PI
                Return AngVal
            End Get
        End Property

        Public Function GetNormal() As Vector2d
            Dim VecLen As Double = Length
            If VecLen = 0 Then Return Me
            Return New Vector2d(X / VecLen, Y / VecLen)
        End Function

        Public Overrides Function ToString() As String
            Return "(" & X.ToString(CultureInfo.InvariantCulture) & "," & Y.ToString(CultureInfo.InvariantCulture) & ")"
        End Function
    End Structure

    ''' <summary>Scale factors of a block reference.</summary>
    Public Structure Scale3d

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(factor As Double)
            X = factor : Y = factor : Z = factor
        End Sub

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & X.ToString(CultureInfo.InvariantCulture) & "," & Y.ToString(CultureInfo.InvariantCulture) & "," & Z.ToString(CultureInfo.InvariantCulture) & ")"
        End Function
    End Structure

    ''' <summary>An affine transformation as a 4x4 matrix (points are columns: p' = M p).</summary>
    Public Structure Matrix3d

        Private ReadOnly Elm As Double()

        Private Sub New(values As Double())
            Elm = values
        End Sub

        Private ReadOnly Property Vals As Double()
            Get
                If Elm Is Nothing Then Return New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
                Return Elm
            End Get
        End Property

        ''' <summary>Element at a row and column.</summary>
        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Double
            Get
                Return Vals(row * 4 + column)
            End Get
        End Property

        ''' <summary>A matrix from 16 values, row by row (stand-in internal).</summary>
        Friend Shared Function FromValues(values As Double()) As Matrix3d
            Return New Matrix3d(values)
        End Function

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
            End Get
        End Property

        Public Shared Function Displacement(vector As Vector3d) As Matrix3d
            Return New Matrix3d(New Double() {1, 0, 0, vector.X, 0, 1, 0, vector.Y, 0, 0, 1, vector.Z, 0, 0, 0, 1})
        End Function

        Public Shared Function Scaling(scaleAll As Double, center As Point3d) As Matrix3d
            Dim S As Double = scaleAll
            Return New Matrix3d(New Double() {S, 0, 0, center.X * (1 - S), 0, S, 0, center.Y * (1 - S), 0, 0, S, center.Z * (1 - S), 0, 0, 0, 1})
        End Function

        ''' <summary>Rotation by an angle (radians, counter-clockwise) about an axis through a center.</summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            Dim U As Vector3d = axis.GetNormal()
            Dim C As Double = Math.Cos(angle), S As Double = Math.Sin(angle), T As Double = 1 - C
            Dim R As Double() = {
                T * U.X * U.X + C, T * U.X * U.Y - S * U.Z, T * U.X * U.Z + S * U.Y, 0,
                T * U.X * U.Y + S * U.Z, T * U.Y * U.Y + C, T * U.Y * U.Z - S * U.X, 0,
                T * U.X * U.Z - S * U.Y, T * U.Y * U.Z + S * U.X, T * U.Z * U.Z + C, 0,
                0, 0, 0, 1}
            Dim RotMat As New Matrix3d(R)
            Return Displacement(center.GetAsVector()) * RotMat * Displacement(center.GetAsVector().Negate())
        End Function

        ''' <summary>Mirror about a plane.</summary>
        Public Shared Function Mirroring(plane As Plane) As Matrix3d
            Dim N As Vector3d = plane.Normal
            Dim D As Double = N.DotProduct(plane.PointOnPlane.GetAsVector())
            Return New Matrix3d(New Double() {
                1 - 2 * N.X * N.X, -2 * N.X * N.Y, -2 * N.X * N.Z, 2 * D * N.X,
                -2 * N.X * N.Y, 1 - 2 * N.Y * N.Y, -2 * N.Y * N.Z, 2 * D * N.Y,
                -2 * N.X * N.Z, -2 * N.Y * N.Z, 1 - 2 * N.Z * N.Z, 2 * D * N.Z,
                0, 0, 0, 1})
        End Function

        ''' <summary>The matrix taking coordinate system one (origin, axes) to coordinate system two.</summary>
        Public Shared Function AlignCoordinateSystem(fromOrigin As Point3d, fromXAxis As Vector3d, fromYAxis As Vector3d, fromZAxis As Vector3d,
                                                     toOrigin As Point3d, toXAxis As Vector3d, toYAxis As Vector3d, toZAxis As Vector3d) As Matrix3d
            Dim FrmMat As Matrix3d = FromAxes(fromOrigin, fromXAxis, fromYAxis, fromZAxis)
            Dim ToMat As Matrix3d = FromAxes(toOrigin, toXAxis, toYAxis, toZAxis)
            Return ToMat * FrmMat.Inverse()
        End Function

        ''' <summary>From a plane's coordinates (normal by the arbitrary axis rule) to world coordinates.</summary>
        Public Shared Function PlaneToWorld(normal As Vector3d) As Matrix3d
            Dim N As Vector3d = normal.GetNormal()
            Dim AxsX As Vector3d = N.GetPerpendicularVector()
            Return FromAxes(Point3d.Origin, AxsX, N.CrossProduct(AxsX), N)
        End Function

        ''' <summary>From world coordinates to a plane's coordinates.</summary>
        Public Shared Function WorldToPlane(normal As Vector3d) As Matrix3d
            Return PlaneToWorld(normal).Inverse()
        End Function

        Private Shared Function FromAxes(Org As Point3d, AxsX As Vector3d, AxsY As Vector3d, AxsZ As Vector3d) As Matrix3d
            Return New Matrix3d(New Double() {AxsX.X, AxsY.X, AxsZ.X, Org.X, AxsX.Y, AxsY.Y, AxsZ.Y, Org.Y, AxsX.Z, AxsY.Z, AxsZ.Z, Org.Z, 0, 0, 0, 1})
        End Function

        Public Function Inverse() As Matrix3d
            ' Gauss-Jordan on the 4x4 matrix.
            Dim A As Double(,) = New Double(3, 7) {}
            Dim V As Double() = Vals
            For R As Integer = 0 To 3
                For C As Integer = 0 To 3
                    A(R, C) = V(R * 4 + C)
                Next
                A(R, R + 4) = 1
            Next
            For C As Integer = 0 To 3
                Dim PivRow As Integer = C
                For R As Integer = C + 1 To 3
                    If Math.Abs(A(R, C)) > Math.Abs(A(PivRow, C)) Then PivRow = R
                Next
                If Math.Abs(A(PivRow, C)) < 1.0E-300 Then Throw New Teigha.Runtime.Exception(Teigha.Runtime.ErrorStatus.InvalidInput, "Matrix is singular")
                If PivRow <> C Then
                    For K As Integer = 0 To 7
                        Dim TmpVal As Double = A(C, K) : A(C, K) = A(PivRow, K) : A(PivRow, K) = TmpVal
                    Next
                End If
                Dim PivVal As Double = A(C, C)
                For K As Integer = 0 To 7
                    A(C, K) /= PivVal
                Next
                For R As Integer = 0 To 3
                    If R <> C Then
                        Dim Fac As Double = A(R, C)
                        If Fac <> 0 Then
                            For K As Integer = 0 To 7
                                A(R, K) -= Fac * A(C, K)
                            Next
                        End If
                    End If
                Next
            Next
            Dim Res As Double() = New Double(15) {}
            For R As Integer = 0 To 3
                For C As Integer = 0 To 3
                    Res(R * 4 + C) = A(R, C + 4)
                Next
            Next
            Return New Matrix3d(Res)
        End Function

        Public Function PostMultiplyBy(rightSide As Matrix3d) As Matrix3d
            Return Me * rightSide
        End Function

        Public Function PreMultiplyBy(leftSide As Matrix3d) As Matrix3d
            Return leftSide * Me
        End Function

        ''' <summary>Uniform scale factor of the matrix (length of the transformed X axis).</summary>
        Public Function GetScale() As Double
            ' Only the length of the transformed X axis is measured, so under non-uniform scaling
            ' this can differ from the library's GetScale, which returns the largest absolute
            ' scale factor of the transformation.
            Return Apply(Vector3d.XAxis).Length
        End Function

        ''' <summary>The coordinate system the matrix takes the world system to (origin and axes).</summary>
        Public ReadOnly Property CoordinateSystem3d As CoordinateSystem3d
            Get
                Return New CoordinateSystem3d(Apply(Point3d.Origin), Apply(Vector3d.XAxis), Apply(Vector3d.YAxis))
            End Get
        End Property

        Friend Function Apply(P As Point3d) As Point3d
            Dim V As Double() = Vals
            Return New Point3d(V(0) * P.X + V(1) * P.Y + V(2) * P.Z + V(3),
                               V(4) * P.X + V(5) * P.Y + V(6) * P.Z + V(7),
                               V(8) * P.X + V(9) * P.Y + V(10) * P.Z + V(11))
        End Function

        Friend Function Apply(D As Vector3d) As Vector3d
            Dim V As Double() = Vals
            Return New Vector3d(V(0) * D.X + V(1) * D.Y + V(2) * D.Z,
                                V(4) * D.X + V(5) * D.Y + V(6) * D.Z,
                                V(8) * D.X + V(9) * D.Y + V(10) * D.Z)
        End Function

        Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
            Dim L As Double() = a.Vals, R As Double() = b.Vals
            Dim Res As Double() = New Double(15) {}
            For I As Integer = 0 To 3
                For J As Integer = 0 To 3
                    Dim Sum As Double = 0
                    For K As Integer = 0 To 3
                        Sum += L(I * 4 + K) * R(K * 4 + J)
                    Next
                    Res(I * 4 + J) = Sum
                Next
            Next
            Return New Matrix3d(Res)
        End Operator

        Public Overrides Function ToString() As String
            Dim V As Double() = Vals
            Return "((" & String.Join("),(", Enumerable.Range(0, 4).Select(Function(R) String.Join(",", Enumerable.Range(0, 4).Select(Function(C) V(R * 4 + C).ToString(CultureInfo.InvariantCulture))))) & "))"
        End Function
    End Structure

    ''' <summary>An infinite plane through a point with a normal.</summary>
    Public Class Plane

        Public Sub New()
            Me.New(Point3d.Origin, Vector3d.ZAxis)
        End Sub

        Public Sub New(origin As Point3d, normal As Vector3d)
            PointOnPlane = origin
            Me.Normal = normal.GetNormal()
        End Sub

        Public ReadOnly Property PointOnPlane As Point3d
        Public ReadOnly Property Normal As Vector3d

        ''' <summary>Signed distance of a point from the plane.</summary>
        Public Function DistanceTo(point As Point3d) As Double
            Return Math.Abs(PointOnPlane.GetVectorTo(point).DotProduct(Normal))
        End Function
    End Class

    ''' <summary>A list of points.</summary>
    Public Class Point2dCollection
        Inherits Teigha.Runtime.DisposableWrapper
        Implements IEnumerable(Of Point2d)

        Private ReadOnly PntLst As New List(Of Point2d)

        Public Function Add(value As Point2d) As Integer
            PntLst.Add(value)
            Return PntLst.Count - 1
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return PntLst.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Point2d) Implements IEnumerable(Of Point2d).GetEnumerator
            Return PntLst.GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return PntLst.GetEnumerator()
        End Function
    End Class

    Public Class Point3dCollection
        Inherits Teigha.Runtime.DisposableWrapper
        Implements IEnumerable(Of Point3d)

        Private ReadOnly PntLst As New List(Of Point3d)

        Public Sub New()
        End Sub

        Public Sub New(points As Point3d())
            PntLst.AddRange(points)
        End Sub

        Default Public Property Item(index As Integer) As Point3d
            Get
                Return PntLst(index)
            End Get
            Set(value As Point3d)
                PntLst(index) = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return PntLst.Count
            End Get
        End Property

        Public Function Add(value As Point3d) As Integer
            PntLst.Add(value)
            Return PntLst.Count - 1
        End Function

        Public Sub Clear()
            PntLst.Clear()
        End Sub

        Public Function Contains(value As Point3d) As Boolean
            Return PntLst.Contains(value)
        End Function

        Public Function IndexOf(value As Point3d) As Integer
            Return PntLst.IndexOf(value)
        End Function

        Public Sub RemoveAt(index As Integer)
            PntLst.RemoveAt(index)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Point3d) Implements IEnumerable(Of Point3d).GetEnumerator
            Return PntLst.GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return PntLst.GetEnumerator()
        End Function
    End Class

    ''' <summary>A list of numbers (e.g. the bulges of a 2d polyline).</summary>
    Public Class DoubleCollection
        Inherits Teigha.Runtime.DisposableWrapper
        Implements IEnumerable(Of Double)

        Private ReadOnly ValLst As New List(Of Double)

        Public Sub New()
        End Sub

        Public Sub New(values As Double())
            ValLst.AddRange(values)
        End Sub

        Default Public Property Item(index As Integer) As Double
            Get
                Return ValLst(index)
            End Get
            Set(value As Double)
                ValLst(index) = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return ValLst.Count
            End Get
        End Property

        Public Function Add(value As Double) As Integer
            ValLst.Add(value)
            Return ValLst.Count - 1
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Double) Implements IEnumerable(Of Double).GetEnumerator
            Return ValLst.GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ValLst.GetEnumerator()
        End Function
    End Class

    ''' <summary>A circular arc in 3d space. From three points the reference vector points at the start
    ''' point, the start angle is 0 and the normal makes the arc run counter-clockwise through the middle point.</summary>
    Public Class CircularArc3d
        Inherits Teigha.Runtime.DisposableWrapper

        Public Sub New()
            Center = Point3d.Origin : Normal = Vector3d.ZAxis : ReferenceVector = Vector3d.XAxis
            Radius = 1 : StartAngle = 0 : EndAngle = 2 * Math.PI
        End Sub

        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            Me.New()
            Me.Center = center : Me.Normal = normal.GetNormal() : Me.Radius = radius
            ReferenceVector = Me.Normal.GetPerpendicularVector()
        End Sub

        Public Sub New(startPoint As Point3d, point As Point3d, endPoint As Point3d)
            Dim VecA As Vector3d = startPoint.GetVectorTo(point), VecB As Vector3d = point.GetVectorTo(endPoint)
            Dim NrmVec As Vector3d = VecA.CrossProduct(VecB)
            If NrmVec.Length <= 1.0E-12 Then Throw New Teigha.Runtime.Exception(Teigha.Runtime.ErrorStatus.InvalidInput, "Points are collinear")
            NrmVec = NrmVec.GetNormal()
            ' Circumcenter of the three points.
            Dim VecU As Vector3d = startPoint.GetVectorTo(point), VecW As Vector3d = startPoint.GetVectorTo(endPoint)
            Dim CrsUW As Vector3d = VecU.CrossProduct(VecW)
            Dim CenOfs As Vector3d = (CrsUW.CrossProduct(VecU).MultiplyBy(VecW.DotProduct(VecW)) + VecW.CrossProduct(CrsUW).MultiplyBy(VecU.DotProduct(VecU))).DivideBy(2 * CrsUW.DotProduct(CrsUW))
            Center = startPoint + CenOfs
            Radius = CenOfs.Length
            Normal = NrmVec
            ReferenceVector = Center.GetVectorTo(startPoint).GetNormal()
            StartAngle = 0
            EndAngle = ReferenceVector.GetAngleTo(Center.GetVectorTo(endPoint), NrmVec)
        End Sub

        Public Property Center As Point3d
        Public Property Radius As Double
        Public Property Normal As Vector3d
        Public Property ReferenceVector As Vector3d
        Public Property StartAngle As Double
        Public Property EndAngle As Double

        Public ReadOnly Property StartPoint As Point3d
            Get
                Return PointAt(StartAngle)
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point3d
            Get
                Return PointAt(EndAngle)
            End Get
        End Property

        Private Function PointAt(Ang As Double) As Point3d
            Dim AxsY As Vector3d = Normal.CrossProduct(ReferenceVector).GetNormal()
            Return Center + ReferenceVector.GetNormal().MultiplyBy(Radius * Math.Cos(Ang)) + AxsY.MultiplyBy(Radius * Math.Sin(Ang))
        End Function

        ''' <summary>The point of the arc nearest to a point: the point's direction from the centre in the
        ''' arc's plane where that falls within the arc, else the nearer end.</summary>
        Public Function GetClosestPointTo(point As Point3d) As PointOnCurve3d
            Dim PntVec As Vector3d = Center.GetVectorTo(point)
            Dim PlnVec As Vector3d = PntVec - Normal.MultiplyBy(PntVec.DotProduct(Normal))
            If PlnVec.Length > 1.0E-12 Then
                ' * Angles run from the start angle round to the end angle
                Dim RelAng As Double = ReferenceVector.GetAngleTo(PlnVec, Normal) - StartAngle
                RelAng = RelAng Mod (2 * Math.PI)
                If RelAng < 0 Then RelAng += 2 * Math.PI
                If RelAng <= EndAngle - StartAngle Then Return New PointOnCurve3d(PointAt(StartAngle + RelAng))
            End If
            If point.DistanceTo(StartPoint) <= point.DistanceTo(EndPoint) Then Return New PointOnCurve3d(StartPoint)
            Return New PointOnCurve3d(EndPoint)
        End Function
    End Class

    ''' <summary>A point found on a curve (GetClosestPointTo).</summary>
    Public Class PointOnCurve3d
        Inherits Teigha.Runtime.DisposableWrapper

        Public Sub New(point As Point3d)
            Me.Point = point
        End Sub

        Public ReadOnly Property Point As Point3d
    End Class

    ''' <summary>A list of integers (viewport numbers of transient graphics).</summary>
    Public Class IntegerCollection
        Inherits List(Of Integer)
    End Class

    ''' <summary>A list of 32-bit integers (the face list of a subdivision mesh).</summary>
    Public Class Int32Collection
        Inherits List(Of Integer)
    End Class

    ''' <summary>An origin with an X and a Y axis (the Z axis is their cross product).</summary>
    Public Structure CoordinateSystem3d

        Public Sub New(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d)
            Me.Origin = origin
            Me.Xaxis = xAxis
            Me.Yaxis = yAxis
        End Sub

        Public ReadOnly Property Origin As Point3d
        Public ReadOnly Property Xaxis As Vector3d
        Public ReadOnly Property Yaxis As Vector3d

        Public ReadOnly Property Zaxis As Vector3d
            Get
                Return Xaxis.CrossProduct(Yaxis)
            End Get
        End Property
    End Structure

End Namespace
