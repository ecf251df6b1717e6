Imports System.Globalization
Imports System.Windows.Forms
Imports TaltaZa

' The calculator jobs: the curve calculator dialog (CrvCalDia) and the DMS/decimal angle
' converter palette (GenDmsDec), run through their command names in the host.

Public Class CalculatorTests

    ''' <summary>The text of a named control on a form</summary>
    Private Shared Function BoxText(CurFrm As Form, CtlNam As String) As String
        Return CurFrm.Controls.Find(CtlNam, True)(0).Text
    End Function

    Private Shared Function BoxValue(CurFrm As Form, CtlNam As String) As Double
        Return Double.Parse(BoxText(CurFrm, CtlNam), CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub CurveSolvedFromArcAndChordAndDrawn()
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "calculator_test.dwg")
        File.WriteAllText(DwgFil, "")
        HostRun.Run("OPEN " & DwgFil)
        ' * The dialog closes at the end of the script: its form is caught while it is shown
        Dim CalFrm As Form = Nothing
        Dim IdlHdl As EventHandler = Sub(S, E)
                                         If CalFrm Is Nothing Then CalFrm = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(F) F.Name = "CrvCalcDia")
                                     End Sub
        AddHandler Application.Idle, IdlHdl
        Dim CmdOut As String
        Try
            ' * R 100, delta 90°: arc 157.0796, chord 141.4214, tangent 100, middle ordinate
            ' * 29.2893, external 41.4214, degree 5729.578/100 = 57°17'44.81"
            CmdOut = HostRun.Run("CrvCalDia" & vbLf & "@LenChk=1" & vbLf & "@LenTxt=157.079633" & vbLf & "@ChdChk=1" & vbLf &
                                 "@ChdTxt=141.421356" & vbLf & "@Solve" & vbLf & "@TrnLft=1" & vbLf & "@DrwCrv" & vbLf & "10,20" & vbLf & "0" & vbLf &
                                 "@Cancel" & vbLf & "DUMP")
        Finally
            RemoveHandler Application.Idle, IdlHdl
        End Try
        Assert.NotNull(CalFrm)
        Assert.InRange(BoxValue(CalFrm, "RadTxt"), 99.999, 100.001)
        Assert.StartsWith("90°00'0", BoxText(CalFrm, "DltTxt"))
        Assert.InRange(BoxValue(CalFrm, "TanTxt"), 99.999, 100.001)
        Assert.InRange(BoxValue(CalFrm, "MidTxt"), 29.2883, 29.2903)
        Assert.InRange(BoxValue(CalFrm, "ExtTxt"), 41.4204, 41.4224)
        Assert.StartsWith("57°17'4", BoxText(CalFrm, "DegTxt"))
        ' * Drawn from 10,20 heading east, turning left: the centre lies 100 north
        Dim ArcLin As String = CmdOut.Split(ControlChars.Lf).First(Function(L) L.StartsWith("ARC "))
        Dim CenTxt As String() = Text.RegularExpressions.Regex.Match(ArcLin, "center=([^ ]+)").Groups(1).Value.Split(","c)
        Assert.InRange(Double.Parse(CenTxt(0), CultureInfo.InvariantCulture), 9.99, 10.01)
        Assert.InRange(Double.Parse(CenTxt(1), CultureInfo.InvariantCulture), 119.99, 120.01)
    End Sub

    <Fact>
    Public Sub AnglesConvertEachWayInPalette()
        SpineRun.LoadTaltaZa()
        HostRun.Run("GenDmsDec" & vbLf & "@SecDec=2")
        Dim PalFrm As Form = Application.OpenForms.OfType(Of Form).First(Function(F) F.Name = "GenDmsDec")
        Try
            HostRun.Run("@DmsTxt=45°30'15""")
            Assert.Equal("45.50416667", BoxText(PalFrm, "DecTxt"))
            Assert.Equal("N 45°30'15.00"" E", BoxText(PalFrm, "BrgTxt"))
            HostRun.Run("@DecTxt=-12.5")
            Assert.Equal("-12°30'00.00""", BoxText(PalFrm, "DmsTxt"))
            Assert.Equal("N 12°30'00.00"" W", BoxText(PalFrm, "BrgTxt"))
            HostRun.Run("@BrgTxt=S 45°30'15"" W")
            Assert.Equal("225.50416667", BoxText(PalFrm, "DecTxt"))
        Finally
            ' * A hidden palette takes no more @ lines meant for other palettes
            PalFrm.Hide()
        End Try
    End Sub

End Class
