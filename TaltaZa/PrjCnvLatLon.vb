Imports System.Globalization
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Converts between latitude/longitude (decimal degrees or degrees-minutes-seconds) and the grid
''' coordinates of a system (the drawing's by default), both ways; each result is also echoed.
''' </summary>
Public Class PrjCnvLatLon

    ''' <summary>
    ''' Invariant culture makes the shown results always use "." as the decimal separator, whatever
    ''' the user's locale.
    ''' </summary>
    Private ReadOnly InvCul As CultureInfo = CultureInfo.InvariantCulture

    Private Sub PrjCnvLatLon_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SysNam.Text = DwgCodeGet()
    End Sub

    Private Sub SysSel_Click(sender As Object, e As EventArgs) Handles SysSel.Click
        ' The current text goes to SelectSystem, and whatever it returns replaces the field.
        SysNam.Text = Project.SelectSystem(SysNam.Text)
    End Sub

    ''' <summary>The system typed, or empty with a notice when it is unknown</summary>
    Private Function GridSystem() As String
        Dim SysDet As New Project.PrjDatRec
        ' A blank name skips the lookup, so the fresh record's ValRes alone decides the outcome.
        If GenStrings.IsValid(SysNam.Text.Trim) Then SysDet = Project.SystemDetails(SysNam.Text.Trim)
        If SysDet.ValRes Then Return SysDet.AutCod
        EchoString(ActEdt, "DS> Unknown System: " & SysNam.Text, True)
        Return ""
    End Function

    Private Sub BtnGrd_Click(sender As Object, e As EventArgs) Handles BtnGrd.Click
        Dim GrdSys As String = GridSystem()
        ' An empty result means the system was unknown, and the notice has already been echoed.
        If GenStrings.IsInvalid(GrdSys) Then Exit Sub
        Dim LatDeg As Double, LonDeg As Double
        ' True marks angle input and False marks grid input in BtnGeo. Both values must read or
        ' nothing is changed, and OrElse skips the second read once the first fails.
        If Not PrjCoordEntry.ReadValue(LatVal.Text, True, LatDeg) OrElse Not PrjCoordEntry.ReadValue(LonVal.Text, True, LonDeg) Then
            EchoString(ActEdt, "DS> Invalid Latitude/Longitude!", True)
            Exit Sub
        End If
        ' Point3d takes longitude as X and latitude as Y, with height fixed at 0.
        Dim GrdPnt As Point3d = Project.TransformPoint(Project.GeoSys, GrdSys, New Point3d(LonDeg, LatDeg, 0))
        CrdX.Text = GrdPnt.X.ToString("F4", InvCul)
        CrdY.Text = GrdPnt.Y.ToString("F4", InvCul)
        ' The echo uses the rounded text shown, not the full-precision values.
        EchoString(ActEdt, "DS> " & GrdSys & " Northing: " & CrdY.Text & ", Easting: " & CrdX.Text, True)
    End Sub

    Private Sub BtnGeo_Click(sender As Object, e As EventArgs) Handles BtnGeo.Click
        Dim GrdSys As String = GridSystem()
        If GenStrings.IsInvalid(GrdSys) Then Exit Sub
        Dim GrdX As Double, GrdY As Double
        If Not PrjCoordEntry.ReadValue(CrdX.Text, False, GrdX) OrElse Not PrjCoordEntry.ReadValue(CrdY.Text, False, GrdY) Then
            EchoString(ActEdt, "DS> Invalid Northing/Easting!", True)
            Exit Sub
        End If
        Dim GeoPnt As Point3d = Project.TransformPoint(GrdSys, Project.GeoSys, New Point3d(GrdX, GrdY, 0))
        ' Eight decimals in degrees, so DMS input comes back as decimal degrees.
        LatVal.Text = GeoPnt.Y.ToString("F8", InvCul)
        LonVal.Text = GeoPnt.X.ToString("F8", InvCul)
        EchoString(ActEdt, "DS> Latitude: " & LatVal.Text & ", Longitude: " & LonVal.Text, True)
    End Sub

End Class
