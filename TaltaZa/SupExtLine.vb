Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Line helpers.
''' </summary>
Public Module SupExtLine

    ''' <summary>
    ''' Return the point of a line (extended) nearest to a point in plan, its elevation on the
    ''' line's grade there.
    ''' </summary>
    Public Function SnapPoint(CurLin As Line, PntVal As Point3d) As Point3d
        Dim BegPnt As Point3d = CurLin.StartPoint, EndPnt As Point3d = CurLin.EndPoint
        Dim DirX As Double = EndPnt.X - BegPnt.X, DirY As Double = EndPnt.Y - BegPnt.Y
        Dim LenSqr As Double = DirX * DirX + DirY * DirY
        If LenSqr = 0 Then Return BegPnt
        Dim LinPrm As Double = ((PntVal.X - BegPnt.X) * DirX + (PntVal.Y - BegPnt.Y) * DirY) / LenSqr
        Return BegPnt + BegPnt.GetVectorTo(EndPnt) * LinPrm
    End Function

End Module
