Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Named view helpers.
''' </summary>
Public Module SupExtViews

    ''' <summary>
    ''' Set a view to show a rectangle given by its corners in order: centred on it, as wide as
    ''' its first side and as high as its second, twisted so the first side runs across the screen.
    ''' Fewer than three corners leave the view as it is.
    ''' </summary>
    Public Sub SetByRectangle(CurVue As ViewTableRecord, PntLst As List(Of Point3d))
        If PntLst.Count < 3 Then Exit Sub
        Dim SidOne As Vector3d = PntLst(1) - PntLst(0), SidTwo As Vector3d = PntLst(2) - PntLst(1)
        Dim CenPnt As Point3d = SupExtPoint3d.HalfWayTo(PntLst(0), PntLst(2))
        CurVue.CenterPoint = New Point2d(CenPnt.X, CenPnt.Y)
        CurVue.Target = New Point3d(CenPnt.X, CenPnt.Y, 0)
        CurVue.Width = Math.Sqrt(SidOne.X * SidOne.X + SidOne.Y * SidOne.Y)
        CurVue.Height = Math.Sqrt(SidTwo.X * SidTwo.X + SidTwo.Y * SidTwo.Y)
        ' * The twist turns the first side's direction back to the X axis
        CurVue.ViewTwist = (2 * Math.PI - Math.Atan2(SidOne.Y, SidOne.X)) Mod (2 * Math.PI)
    End Sub

End Module
