Imports System.Globalization
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports SupExtEditor
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Curve calculator of the CrvCalDia command: two known parts of a circular curve (checked)
''' give all the others. Delta and degree of curve (arc definition, per 100 units of arc) are
''' angles in degrees-minutes-seconds, the other parts lengths. The solved curve can be drawn
''' from a beginning point along a tangent direction, turning left or right.
''' </summary>
Public Class CrvCalcDia

    ''' <summary>
    ''' Used as the registry key for saved settings.
    ''' </summary>
    Private ObjKey As String = "CrvCalcDia"
    ''' <summary>The solved curve's radius and delta (radians); 0 until a curve is solved</summary>
    Private CrvRad As Double = 0
    Private CrvDlt As Double = 0

    Private Sub CrvCalcDia_Load(sender As Object, e As EventArgs) Handles Me.Load
        TrnLft.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TrnLft", False))
        TrnRgt.Checked = Not TrnLft.Checked
    End Sub

    Private Sub Solve_Click(sender As Object, e As EventArgs) Handles Solve.Click
        CrvRad = 0 : CrvDlt = 0
        DrwCrv.Enabled = False
        ' * The checked parts are the known ones, keyed by the first three letters of their names
        Dim KnwDic As New Dictionary(Of String, Double)
        For Each PrtChk As CheckBox In {RadChk, DltChk, LenChk, ChdChk, TanChk, DegChk, MidChk, ExtChk}
            If Not PrtChk.Checked Then Continue For
            Dim PrtKey As String = PrtChk.Name.Substring(0, 3)
            Dim PrtTxt As String = PrtLyo.Controls(PrtKey & "Txt").Text
            KnwDic.Add(PrtKey, If(PrtKey = "Dlt" OrElse PrtKey = "Deg", GenConvert.Dms2DD(PrtTxt), GenStrings.ToDouble(PrtTxt)))
        Next
        If KnwDic.Count <> 2 Then
            EchoString(ActEdt, "DS> Check two known parts!", True)
            Exit Sub
        End If
        If KnwDic.Values.Any(Function(PrtVal) PrtVal <= 0) Then
            EchoString(ActEdt, "DS> Known parts must be greater than zero!", True)
            Exit Sub
        End If
        ' * The degree of curve stands for the radius: 100 units of arc per degree
        If KnwDic.ContainsKey("Deg") Then
            If KnwDic.ContainsKey("Rad") Then
                EchoString(ActEdt, "DS> Radius and degree of curve give the same part!", True)
                Exit Sub
            End If
            KnwDic.Add("Rad", 18000.0 / (Math.PI * KnwDic("Deg")))
            KnwDic.Remove("Deg")
        End If
        If KnwDic.ContainsKey("Dlt") Then
            CrvDlt = GenMath.Deg2Rad(KnwDic("Dlt"))
            Dim OthKey As String = KnwDic.Keys.First(Function(PrtKey) PrtKey <> "Dlt")
            CrvRad = KnwDic(OthKey) / PartRatio(OthKey, CrvDlt)
        Else
            Dim OneKey As String = KnwDic.Keys(0), TwoKey As String = KnwDic.Keys(1)
            CrvDlt = SolveDelta(OneKey, KnwDic(OneKey), TwoKey, KnwDic(TwoKey))
            If CrvDlt > 0 Then CrvRad = KnwDic(OneKey) / PartRatio(OneKey, CrvDlt)
        End If
        If Not (CrvRad > 0 AndAlso CrvDlt > 0 AndAlso CrvDlt < 2 * Math.PI) OrElse Double.IsInfinity(CrvRad) Then
            CrvRad = 0 : CrvDlt = 0
            EchoString(ActEdt, "DS> No curve fits the known parts!", True)
            Exit Sub
        End If
        ' * The other parts follow from the radius and delta: a curve of the chord and the bulge
        ' * (tangent of a quarter of the delta)
        Using CurCrv As New ExtCurveX("BC", Math.Tan(CrvDlt / 4), 2 * CrvRad * Math.Sin(CrvDlt / 2))
            RadTxt.Text = FmtLen(CurCrv.Radius)
            DltTxt.Text = GenFormat.FmtDmsAng(CurCrv.TotDeg, 2)
            LenTxt.Text = FmtLen(CurCrv.ArcLen)
            ChdTxt.Text = FmtLen(CurCrv.ChdDis)
            TanTxt.Text = FmtLen(CurCrv.TanLen)
            MidTxt.Text = FmtLen(CurCrv.MidOrd)
        End Using
        DegTxt.Text = GenFormat.FmtDmsAng(18000.0 / (Math.PI * CrvRad), 2)
        ExtTxt.Text = FmtLen(CrvRad * (1 / Math.Cos(CrvDlt / 2) - 1))
        DrwCrv.Enabled = True
    End Sub

    Private Sub DrwCrv_Click(sender As Object, e As EventArgs) Handles DrwCrv.Click
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TrnLft", TrnLft.Checked)
        ' * The dialog is hidden so the user can pick in the drawing, and shown again afterwards
        FormHide(ActEdt, Me, False)
        Dim BegPik As Points.PickPoint = Points.SelectPoint("DS> Beginning Point:", Nothing)
        If BegPik.ValPik Then
            Dim AziOpt As New PromptAngleOptions(vbLf & "DS> Tangent Direction:")
            AziOpt.UseBasePoint = True
            AziOpt.BasePoint = BegPik.PntLoc
            Dim AziRes As PromptDoubleResult = ActEdt.GetAngle(AziOpt)
            If AziRes.Status = PromptStatus.OK Then
                ' * A point behind the beginning on the tangent gives the course the curve leaves
                Dim BakPnt As Point3d = ExtMath.PntPolar(BegPik.PntLoc, GenMath.Math2Azimuth(AziRes.Value) + 180.0, 1.0)
                Dim TrnDir As ExtCircularArc.ArcDirection = If(TrnLft.Checked, ExtCircularArc.ArcDirection.CounterClockWise, ExtCircularArc.ArcDirection.ClockWise)
                Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Using CurArc As CircularArc3d = CircularArcBy.DeltaRadius(BegPik.PntLoc, BakPnt, GenMath.Rad2Deg(CrvDlt), CrvRad, TrnDir)
                        SupExtBlockRec.AddArc(SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite), CurArc)
                    End Using
                    ActTrn.Commit()
                End Using
            End If
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    ''' <summary>A length part of a curve divided by its radius, at a delta in radians</summary>
    Private Function PartRatio(PrtKey As String, DltRad As Double) As Double
        Select Case PrtKey
            Case "Len" : Return DltRad
            Case "Chd" : Return 2 * Math.Sin(DltRad / 2)
            Case "Tan" : Return Math.Tan(DltRad / 2)
            Case "Mid" : Return 1 - Math.Cos(DltRad / 2)
            Case "Ext" : Return 1 / Math.Cos(DltRad / 2) - 1
        End Select
        Return 1.0
    End Function

    ''' <summary>
    ''' The smallest delta (radians) at which two known parts (radius or lengths) stand in their
    ''' given ratio, or 0 when none does. Tangent and external grow without end towards a half
    ''' circle, so curves given by them stay below it.
    ''' </summary>
    Private Function SolveDelta(OneKey As String, OneVal As Double, TwoKey As String, TwoVal As Double) As Double
        Dim MaxAng As Double = If({OneKey, TwoKey}.Any(Function(PrtKey) PrtKey = "Tan" OrElse PrtKey = "Ext"), Math.PI, 2 * Math.PI)
        Dim DifFun As Func(Of Double, Double) = Function(DltRad) OneVal * PartRatio(TwoKey, DltRad) - TwoVal * PartRatio(OneKey, DltRad)
        ' * Scan for the first change of sign, in steps growing from very small deltas, then bisect
        Const StpNum As Integer = 3600
        Dim LowAng As Double = MaxAng / StpNum ^ 2, LowDif As Double = DifFun(LowAng)
        For StpIdx As Integer = 2 To StpNum - 1
            Dim HghAng As Double = MaxAng * (StpIdx / StpNum) ^ 2, HghDif As Double = DifFun(HghAng)
            If Math.Sign(HghDif) <> Math.Sign(LowDif) Then
                For IteIdx As Integer = 1 To 60
                    Dim MidAng As Double = (LowAng + HghAng) / 2, MidDif As Double = DifFun(MidAng)
                    If Math.Sign(MidDif) = Math.Sign(LowDif) Then
                        LowAng = MidAng : LowDif = MidDif
                    Else
                        HghAng = MidAng
                    End If
                Next
                Return (LowAng + HghAng) / 2
            End If
            LowAng = HghAng : LowDif = HghDif
        Next
        Return 0
    End Function

    ''' <summary>A length with four decimals</summary>
    Private Function FmtLen(LenVal As Double) As String
        Return LenVal.ToString(GenFormat.FormatStr(4, False), CultureInfo.InvariantCulture)
    End Function

End Class
