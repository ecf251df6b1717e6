Imports System.Globalization
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Survey points entered by their coordinates in any system (longitude and latitude for a
''' geographic one, in decimal degrees or degrees-minutes-seconds), placed in the drawing system.
''' The dialog stays open for the next point.
''' </summary>
Public Class PrjCoordEntry

    Private Const CmdNam As String = "PrjCrdEnt"

    Private Sub PrjCoordEntry_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SrcSys.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "SrcSys", "LL84")
    End Sub

    Private Sub SysSel_Click(sender As Object, e As EventArgs) Handles SysSel.Click
        SrcSys.Text = Project.SelectSystem(SrcSys.Text)
    End Sub

    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        ' * The drawing needs a system to take points from another one
        If Not SystemAssigned() Then
            EchoString(ActEdt, "DS> Current Drawing System Not Assigned!", True)
            Exit Sub
        End If
        Dim SysDet As Project.PrjDatRec = Project.SystemDetails(SrcSys.Text.Trim)
        If GenStrings.IsInvalid(SrcSys.Text) OrElse Not SysDet.ValRes Then
            EchoString(ActEdt, "DS> Unknown System: " & SrcSys.Text, True)
            Exit Sub
        End If
        Dim CrdVal(2) As Double
        Dim CrdTxt() As TextBox = {CrdX, CrdY, CrdZ}
        For CrdIdx As Integer = 0 To 2
            If Not ReadValue(CrdTxt(CrdIdx).Text, SysDet.SysTyp = "G" AndAlso CrdIdx < 2, CrdVal(CrdIdx)) Then
                EchoString(ActEdt, "DS> Invalid Coordinate: " & CrdTxt(CrdIdx).Text, True)
                Exit Sub
            End If
        Next
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "SrcSys", SysDet.AutCod)
        Dim DwgPnt As Point3d = Project.TransformPoint(SysDet.AutCod, DwgCodeGet(), New Point3d(CrdVal(0), CrdVal(1), CrdVal(2)))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim SurPnt As New SurveyPoint With {.Point = Points.GetNext().ToString, .Location = DwgPnt, .RawDescription = PntDes.Text}
            Points.Add(New List(Of SurveyPoint) From {SurPnt}, False, "")
            ActTrn.Commit()
            EchoString(ActEdt, "DS> Point " & SurPnt.Point & " Added At " & PrjCmdUtils.PointText(DwgPnt), True)
        End Using
    End Sub

    ''' <summary>A number, or for an angle also degrees-minutes-seconds text (N/E/S/W)</summary>
    Friend Shared Function ReadValue(ValTxt As String, IsAng As Boolean, ByRef NewVal As Double) As Boolean
        If GenStrings.IsInvalid(ValTxt) Then Return False
        If Double.TryParse(ValTxt.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, NewVal) Then Return True
        If Not IsAng OrElse Not ValTxt.Any(AddressOf Char.IsDigit) Then Return False
        NewVal = GenConvert.Dms2DD(ValTxt)
        Return True
    End Function

End Class
