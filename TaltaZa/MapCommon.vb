Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Label templates and curved label text. Template tokens take a precision n from 0 to 8:
''' curves [RA,n] radius, [AL,n] arc length, [CH,n] chord, [CB,n] chord bearing, [DE,n] delta,
''' [TA,n] tangent, [MO,n] middle ordinate; lines [BR,n] bearing, [HD,n] horizontal distance,
''' [SD,n] slope distance, [NA,n] north azimuth, [SA,n] south azimuth; slopes [SP,n] percent,
''' [SR,n] run per unit rise, [VD,n] height difference, [HD,n] horizontal distance.
''' </summary>
Public Module MapCommon

    ''' <summary>Fixed format with n decimals</summary>
    Private Function Fix(NumVal As Double, DecNum As Integer) As String
        Return NumVal.ToString("F" & DecNum.ToString)
    End Function

    ''' <summary>Fill a curve label template</summary>
    Public Function CrvTplEval(CurCrv As ExtCurveX, TplStr As String) As String
        If String.IsNullOrEmpty(TplStr) Then Return ""
        For DecNum As Integer = 0 To 8
            Dim DecStr As String = "," & DecNum.ToString & "]"
            TplStr = TplStr.Replace("[RA" & DecStr, Fix(CurCrv.Radius, DecNum))
            TplStr = TplStr.Replace("[AL" & DecStr, Fix(CurCrv.ArcLen, DecNum))
            TplStr = TplStr.Replace("[CH" & DecStr, Fix(CurCrv.ChdDis, DecNum))
            TplStr = TplStr.Replace("[CB" & DecStr, GenFormat.FmtBearing(CurCrv.ChdAzi, DecNum, 0))
            TplStr = TplStr.Replace("[DE" & DecStr, GenFormat.FmtDmsAng(CurCrv.TotDeg, DecNum))
            TplStr = TplStr.Replace("[TA" & DecStr, Fix(CurCrv.TanLen, DecNum))
            TplStr = TplStr.Replace("[MO" & DecStr, Fix(CurCrv.MidOrd, DecNum))
        Next
        Return TplStr
    End Function

    ''' <summary>Fill a line label template for the line from one point to another</summary>
    Public Function LinTplEval(BegPnt As Point3d, EndPnt As Point3d, TplStr As String) As String
        If String.IsNullOrEmpty(TplStr) Then Return ""
        Dim AziVal As Double = ExtMath.Azimuth(BegPnt, EndPnt)
        For DecNum As Integer = 0 To 8
            Dim DecStr As String = "," & DecNum.ToString & "]"
            TplStr = TplStr.Replace("[BR" & DecStr, GenFormat.FmtBearing(AziVal, DecNum, 0))
            TplStr = TplStr.Replace("[HD" & DecStr, Fix(ExtMath.Distance(BegPnt, EndPnt, False), DecNum))
            TplStr = TplStr.Replace("[SD" & DecStr, Fix(ExtMath.Distance(BegPnt, EndPnt, True), DecNum))
            TplStr = TplStr.Replace("[NA" & DecStr, GenFormat.FmtDmsAng(AziVal, DecNum))
            TplStr = TplStr.Replace("[SA" & DecStr, GenFormat.FmtDmsAng(ExtMath.AzimuthSouth(AziVal), DecNum))
        Next
        Return TplStr
    End Function

    ''' <summary>Fill a slope label template for the slope from one point to another</summary>
    Public Function SlpTplEval(BegPnt As Point3d, EndPnt As Point3d, TplStr As String) As String
        If String.IsNullOrEmpty(TplStr) Then Return ""
        Dim HorDis As Double = ExtMath.Distance(BegPnt, EndPnt, False)
        Dim VerDif As Double = EndPnt.Z - BegPnt.Z
        For DecNum As Integer = 0 To 8
            Dim DecStr As String = "," & DecNum.ToString & "]"
            TplStr = TplStr.Replace("[SP" & DecStr, Fix(ExtMath.GradePerc(BegPnt, EndPnt), DecNum))
            TplStr = TplStr.Replace("[SR" & DecStr, If(VerDif = 0, "-", Fix(HorDis / Math.Abs(VerDif), DecNum)))
            TplStr = TplStr.Replace("[VD" & DecStr, Fix(VerDif, DecNum))
            TplStr = TplStr.Replace("[HD" & DecStr, Fix(HorDis, DecNum))
        Next
        Return TplStr
    End Function

    ''' <summary>
    ''' Return one text per character of a label line laid on a circle about a centre through a
    ''' label point: line 1 outside the circle, line 2 inside, at TxtFac times TEXTSIZE, centred
    ''' on the label point and reading clockwise unless reversed.
    ''' </summary>
    Public Function TextRadial(TxtStr As String, CenPnt As Point3d, LabPnt As Point3d, StyNam As String, TxtFac As Double, LinNum As Integer, TxtRev As Boolean) As List(Of DBText)
        TextRadial = New List(Of DBText)
        If String.IsNullOrEmpty(TxtStr) Then Exit Function
        Dim TxtHgt As Double = SupExtDatabase.ActDbs.Textsize * TxtFac
        Dim CirRad As Double = ExtMath.Distance(CenPnt, LabPnt, False) + If(LinNum = 1, 0.75, -0.75) * TxtHgt
        If CirRad <= 0 Then Exit Function
        Dim LabAng As Double = Math.Atan2(LabPnt.Y - CenPnt.Y, LabPnt.X - CenPnt.X)
        ' * Characters a text height apart; clockwise reading steps the angle down
        Dim AngStp As Double = TxtHgt / CirRad * If(TxtRev, 1, -1)
        Dim BegAng As Double = LabAng - AngStp * (TxtStr.Length - 1) / 2
        For ChrIdx As Integer = 0 To TxtStr.Length - 1
            Dim ChrAng As Double = BegAng + AngStp * ChrIdx
            Dim ChrPnt As New Point3d(CenPnt.X + CirRad * Math.Cos(ChrAng), CenPnt.Y + CirRad * Math.Sin(ChrAng), LabPnt.Z)
            Dim NewTxt As New DBText
            NewTxt.TextString = TxtStr.Substring(ChrIdx, 1)
            NewTxt.Height = TxtHgt
            NewTxt.Rotation = ChrAng + If(TxtRev, Math.PI / 2, -Math.PI / 2)
            NewTxt.HorizontalMode = TextHorizontalMode.TextCenter
            NewTxt.VerticalMode = TextVerticalMode.TextVerticalMid
            NewTxt.Position = ChrPnt
            NewTxt.AlignmentPoint = ChrPnt
            TextRadial.Add(NewTxt)
        Next
    End Function

End Module
