' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: TypedValue, ResultBuffer, DxfCode),
' written for the TaltaZa project from its callers. It is not BricsCAD's code.

Imports System.Globalization
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    ''' <summary>DXF group codes the project names.</summary>
    Public Enum DxfCode
        ''' <summary>
        ''' Only these codes are named here, while BricsCAD's DxfCode has many more, so a member
        ''' missing from this list compiles against BricsCAD but not against this stub.
        ''' </summary>
        XDictionary = -6
        PReactors = -5
        [Operator] = -4
        XDataStart = -3
        Start = 0
        Text = 1
        BlockName = 2
        Handle = 5
        LinetypeName = 6
        LayerName = 8
        Color = 62
        LayoutName = 410
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
        ExtendedDataControlString = 1002
        ExtendedDataLayerName = 1003
        ExtendedDataBinaryChunk = 1004
        ExtendedDataHandle = 1005
        ExtendedDataXCoordinate = 1010
        ExtendedDataWorldXCoordinate = 1011
        ExtendedDataReal = 1040
        ExtendedDataDist = 1041
        ExtendedDataScale = 1042
        ExtendedDataInteger16 = 1070
        ExtendedDataInteger32 = 1071
    End Enum

    ''' <summary>A group code with its value.</summary>
    Public Structure TypedValue

        Private ReadOnly CodVal As Short
        Private ReadOnly ObjVal As Object

        Public Sub New(typeCode As Integer, value As Object)
            CodVal = CShort(typeCode)
            ObjVal = value
        End Sub

        Public Sub New(typeCode As Integer)
            CodVal = CShort(typeCode)
        End Sub

        Public ReadOnly Property TypeCode As Short
            Get
                Return CodVal
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return ObjVal
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is TypedValue Then Return False
            Dim OthVal As TypedValue = CType(obj, TypedValue)
            Return OthVal.CodVal = CodVal AndAlso Object.Equals(OthVal.ObjVal, ObjVal)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return CodVal.GetHashCode() Xor If(ObjVal Is Nothing, 0, ObjVal.GetHashCode())
        End Function

        Public Overrides Function ToString() As String
            Return "(" & CodVal.ToString(CultureInfo.InvariantCulture) & "," & Convert.ToString(ObjVal, CultureInfo.InvariantCulture) & ")"
        End Function

        Public Shared Operator =(a As TypedValue, b As TypedValue) As Boolean
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As TypedValue, b As TypedValue) As Boolean
            Return Not a.Equals(b)
        End Operator
    End Structure

    ''' <summary>A list of typed values (XData, Xrecord data, LISP arguments and results).</summary>
    Public NotInheritable Class ResultBuffer
        Inherits DisposableWrapper
        Implements IEnumerable(Of TypedValue)

        ''' <summary>
        ''' Values live in a managed list here, while BricsCAD's ResultBuffer holds a native resbuf
        ''' chain, which this stub never allocates.
        ''' </summary>
        Private ReadOnly ValLst As New List(Of TypedValue)

        Public Sub New()
        End Sub

        Public Sub New(ParamArray values As TypedValue())
            If values IsNot Nothing Then ValLst.AddRange(values)
        End Sub

        Public Sub Add(value As TypedValue)
            ValLst.Add(value)
        End Sub

        Public Function AsArray() As TypedValue()
            Return ValLst.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TypedValue) Implements IEnumerable(Of TypedValue).GetEnumerator
            Return ValLst.GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ValLst.GetEnumerator()
        End Function

        Public Overrides Function ToString() As String
            Return "(" & String.Join(",", ValLst.Select(Function(V) V.ToString())) & ")"
        End Function
    End Class

End Namespace
