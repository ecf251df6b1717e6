Imports DotNetSupp.EntitySupp
Public Class FaceX
    Inherits EntityX

    Public Sub Add(P1 As PointX, P2 As PointX, P3 As PointX)
        ' With three points the fourth corner repeats the first.
        _P1 = P1 : _P2 = P2 : _P3 = P3 : _P4 = P1
    End Sub

    ''' <summary>
    ''' Stores the four corners in the order given, replacing any corners set by an earlier Add
    ''' call.
    ''' </summary>
    Public Sub Add(P1 As PointX, P2 As PointX, P3 As PointX, P4 As PointX)
        _P1 = P1 : _P2 = P2 : _P3 = P3 : _P4 = P4
    End Sub

    ''' <summary>
    ''' The corners stay Nothing until one of the Add overloads runs.
    ''' </summary>
    Private Property _P1 As PointX
    Private Property _P2 As PointX
    Private Property _P3 As PointX
    Private Property _P4 As PointX
End Class
