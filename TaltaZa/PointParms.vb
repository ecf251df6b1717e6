''' <summary>
''' How points are taken from an object: MaxDist is the longest chord along arcs (0 gives a
''' chord every 10 degrees, below 0 only the vertices are taken); above 0 it also divides straight
''' segments when TarSeg is not set.
''' </summary>
Public Class PointParms

    Public MaxDist As Double
    ''' <summary>Target length of the parts straight segments are divided into (0 none)</summary>
    Public TarSeg As Double
    ''' <summary>Divide each segment into equal parts near TarSeg rather than parts of TarSeg and a remainder</summary>
    Public BalPts As Boolean

    Public Sub New(Optional MaxDist As Double = 0)
        Me.MaxDist = MaxDist
    End Sub

End Class
