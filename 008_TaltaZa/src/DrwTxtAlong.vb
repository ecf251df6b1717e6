Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Text drawn along a curve, one text object per character. A class with shared members rather
''' than a module, so its Text does not hide the System.Text namespace from the project's files.
''' </summary>
Public NotInheritable Class DrwTxtAlong

    ''' <summary>
    ''' The text to draw: string, position across the curve (0 above, 1 centred on, 2 below),
    ''' character spacing factor, height, text style, reversed direction and extra offset.
    ''' </summary>
    Public Structure TextParameters
        Public DrwStr As String
        Public LinPos As Integer
        Public SpcFac As Double
        Public TxtHgt As Double
        Public TxtSty As ObjectId
        Public TxtRev As Boolean
        Public VerOfs As Double
    End Structure

    ''' <summary>Return the characters of the text laid along a curve, centred at the point of the curve nearest to a point</summary>
    Public Shared Function Text(CurCrv As Curve, CtrPnt As Point3d, TxtPrm As TextParameters) As List(Of DBText)
        Text = New List(Of DBText)
        If String.IsNullOrEmpty(TxtPrm.DrwStr) OrElse TxtPrm.TxtHgt <= 0 Then Exit Function
        Dim ChrStp As Double = TxtPrm.TxtHgt * If(TxtPrm.SpcFac > 0, TxtPrm.SpcFac, 1.0)
        Dim CrvLen As Double = CurCrv.GetDistanceAtParameter(CurCrv.EndParam)
        Dim CtrDis As Double = CurCrv.GetDistAtPoint(CurCrv.GetClosestPointTo(CtrPnt, False))
        ' * Offset across the curve: above by default, centred or below by LinPos
        Dim AcrOfs As Double = TxtPrm.VerOfs
        Select Case TxtPrm.LinPos
            Case 0 : AcrOfs += TxtPrm.TxtHgt * 0.75
            Case 2 : AcrOfs -= TxtPrm.TxtHgt * 0.75
        End Select
        Dim TxtDir As Double = If(TxtPrm.TxtRev, -1, 1)
        Dim BegDis As Double = CtrDis - TxtDir * ChrStp * (TxtPrm.DrwStr.Length - 1) / 2
        For ChrIdx As Integer = 0 To TxtPrm.DrwStr.Length - 1
            Dim ChrDis As Double = Math.Max(0, Math.Min(CrvLen, BegDis + TxtDir * ChrStp * ChrIdx))
            Dim CrvPnt As Point3d = CurCrv.GetPointAtDist(ChrDis)
            Dim CrvDir As Vector3d = CurCrv.GetFirstDerivative(CurCrv.GetParameterAtPoint(CrvPnt)).GetNormal * TxtDir
            Dim LftVec As New Vector3d(-CrvDir.Y, CrvDir.X, 0)
            Dim ChrPnt As Point3d = CrvPnt + LftVec * AcrOfs
            Dim NewTxt As New DBText
            NewTxt.TextString = TxtPrm.DrwStr.Substring(ChrIdx, 1)
            NewTxt.Height = TxtPrm.TxtHgt
            If TxtPrm.TxtSty.IsValid Then NewTxt.TextStyleId = TxtPrm.TxtSty
            NewTxt.Rotation = Math.Atan2(CrvDir.Y, CrvDir.X)
            NewTxt.HorizontalMode = TextHorizontalMode.TextCenter
            NewTxt.VerticalMode = TextVerticalMode.TextVerticalMid
            NewTxt.Position = ChrPnt
            NewTxt.AlignmentPoint = ChrPnt
            Text.Add(NewTxt)
        Next
    End Function

End Class
