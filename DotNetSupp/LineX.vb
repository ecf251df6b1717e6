' Line entity that stores start and end points in private properties; Add sets both at once, just
' as setting StartPoint and EndPoint would.
Imports DotNetSupp.EntitySupp
Public Class LineX
    Inherits EntityX

    Public Sub Add(P1 As PointX, P2 As PointX)
        _P1 = P1 : _P2 = P2
    End Sub


    Public Property StartPoint As PointX
        Get
            Return _P1
        End Get
        Set(value As PointX)
            _P1 = value
        End Set
    End Property

    Public Property EndPoint As PointX
        Get
            Return _P2
        End Get
        Set(value As PointX)
            _P2 = value
        End Set
    End Property

    ''' <summary>
    ''' PointX is a structure, so the getters return copies, and changing a returned point's fields
    ''' leaves the line unchanged.
    ''' </summary>
    Private Property _P1 As PointX
    Private Property _P2 As PointX
End Class
