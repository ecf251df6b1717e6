Imports System.Globalization
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' Palette page that follows the cursor: its position in the drawing system, as latitude and
''' longitude, and in the alternate system (the latter two only while the drawing has a system).
''' </summary>
Public Class PrjCursorTrack

    Private ReadOnly InvCul As CultureInfo = CultureInfo.InvariantCulture

    Public Sub New()
        InitializeComponent()
        AddHandler Application.DocumentManager.DocumentCreated, AddressOf DocCreated
        DocCreated(Nothing, Nothing)
    End Sub

    ''' <summary>Follows the cursor of the active drawing, also of one opened later</summary>
    Private Sub DocCreated(sender As Object, e As DocumentCollectionEventArgs)
        AddHandler ActEdt().PointMonitor, AddressOf CursorMoved
    End Sub

    Private Sub CursorMoved(sender As Object, e As PointMonitorEventArgs)
        If Not Visible Then Exit Sub
        Dim CurPnt As Point3d = e.Context.ComputedPoint
        DwgCrd.Text = CurPnt.X.ToString("F3", InvCul) & ", " & CurPnt.Y.ToString("F3", InvCul)
        If SystemAssigned() Then
            Dim GeoPnt As Point3d = Project.TransformPoint(DwgCodeGet(), Project.GeoSys, CurPnt)
            GeoCrd.Text = GeoPnt.Y.ToString("F8", InvCul) & ", " & GeoPnt.X.ToString("F8", InvCul)
            AltCrd.Text = PrjCmdUtils.AltText(Project.TransformPoint(DwgCodeGet(), AppAltSys, CurPnt)).Replace("\P", ", ")
        Else
            GeoCrd.Text = "No Drawing System"
            AltCrd.Text = ""
        End If
    End Sub

End Class
