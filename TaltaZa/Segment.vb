Imports Teigha.Geometry

''' <summary>
''' A straight or arc segment between two points; BulFac is the bulge of an arc segment.
''' </summary>
Public Class Segment

    Public Property BegPnt As Point3d
    Public Property EndPnt As Point3d
    Public Property BulFac As Double

    Public Sub New(SegBeg As Point3d, SegEnd As Point3d, Optional SegBul As Double = 0)
        BegPnt = SegBeg
        EndPnt = SegEnd
        BulFac = SegBul
    End Sub

    ''' <summary>The point half way along the chord</summary>
    Public ReadOnly Property MidPnt As Point3d
        Get
            Return SupExtPoint3d.HalfWayTo(BegPnt, EndPnt)
        End Get
    End Property

    ''' <summary>The same segment run the other way: ends swapped, bulge negated</summary>
    Public ReadOnly Property Reversed As Segment
        Get
            Return New Segment(EndPnt, BegPnt, -BulFac)
        End Get
    End Property

End Class
