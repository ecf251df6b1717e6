' Polyline entity built on a list of VertexX values, where B is the value Bulge reads and writes.
' Vertices are appended through the Add overloads and read or replaced by index. VertexX is a
' structure, so each setter copies a vertex out, changes it and stores it back. Elevation returns
' the first vertex's Z only when IsFlat finds that every Z matches it after RoundTo.
Imports DotNetSupp.EntitySupp
Public Class PolylineX
    Inherits EntityX

    Public Sub Add(AddVtx As VertexX)
        _VtxLst.Add(AddVtx)
    End Sub

    ''' <summary>
    ''' Stores Z as 0 and B as 0, through the VertexX constructor.
    ''' </summary>
    Public Sub Add(X As Double, Y As Double)
        _VtxLst.Add(New VertexX(X, Y, 0))
    End Sub

    Public Sub Add(X As Double, Y As Double, Z As Double)
        _VtxLst.Add(New VertexX(X, Y, Z))
    End Sub

    ''' <summary>
    ''' Sets the fields directly because no VertexX constructor takes B.
    ''' </summary>
    Public Sub Add(X As Double, Y As Double, Z As Double, B As Double)
        Dim AddVtx As New VertexX

        With AddVtx
            .X = X : .Y = Y : .Z = Z : .B = B
        End With

        _VtxLst.Add(AddVtx)
    End Sub

    ''' <summary>
    ''' Default property, so P(2) reads or writes the B of vertex 2; an index outside the list
    ''' throws.
    ''' </summary>
    Default Public Property Bulge(VtxInd As Integer) As Double
        Get
            Return _VtxLst(VtxInd).B
        End Get
        Set(value As Double)
            Dim Vtx As VertexX = _VtxLst(VtxInd)
            Vtx.B = value
            _VtxLst(VtxInd) = Vtx
        End Set
    End Property

    Public Property Closed As Boolean
        Get
            Return _ClsFlg
        End Get
        Set(value As Boolean)
            _ClsFlg = value
        End Set
    End Property

    Public Property ConstantWidth As Double
        Get
            Return _PlnWid
        End Get
        Set(value As Double)
            _PlnWid = value
        End Set
    End Property

    Function NumberOfVertices() As Integer
        Return _VtxLst.Count
    End Function

    Public Property Elevation As Double
        Get
            ' With no vertices IsFlat returns True, and reading _VtxLst(0) then throws.
            If IsFlat() Then
                Return _VtxLst(0).Z
            Else
                Return Double.NaN
            End If
        End Get
        Set(value As Double)
            For V = 0 To _VtxLst.Count - 1
                Dim Vtx As VertexX = _VtxLst(V)
                Vtx.Z = value
                _VtxLst(V) = Vtx
            Next
        End Set
    End Property

    Function IsFlat() As Boolean
        IsFlat = True

        ' Starts at 1 because vertex 0 is the reference, so with zero or one vertices the result
        ' stays True.
        For V = 1 To _VtxLst.Count - 1
            If Not (RoundTo(_VtxLst(V).Z, 8)).Equals(RoundTo((_VtxLst(0).Z), 8)) Then
                IsFlat = False
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Runs after the base constructor and replaces its color index 256 with 255.
    ''' </summary>
    Sub New()
        Layer = ""
        ColorIndex = 255
    End Sub

    Public Property Plinegen As Boolean
        Get
            Return _GenFlg
        End Get
        Set(value As Boolean)
            _GenFlg = value
        End Set
    End Property

    Public Property Vertex(VtxInd As Integer) As VertexX
        Get
            Return _VtxLst(VtxInd)
        End Get
        Set(SetVal As VertexX)
            _VtxLst(VtxInd) = SetVal
        End Set
    End Property

    ''' <summary>
    ''' Returns the internal list itself, so changes made to it change this polyline's vertices.
    ''' </summary>
    Function Points() As List(Of VertexX)
        Return _VtxLst
    End Function

    Private _VtxLst As New List(Of VertexX)
    Private Property _ClsFlg As Boolean = False
    Private Property _GenFlg As Boolean = True
    Private Property _PlnWid As Double = 0

End Class
