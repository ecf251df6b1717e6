Imports System.Globalization
Imports DotNetSupp

''' <summary>
''' Palette strip of the GenDmsDec command: an angle typed as degrees-minutes-seconds, as
''' decimal degrees or as a surveyor's bearing is shown at once in the other two forms.
''' </summary>
Public Class GenDmsConv

    ''' <summary>
    ''' Used as the registry key for saved settings.
    ''' </summary>
    Private ObjKey As String = "GenDmsDec"
    ''' <summary>Set while the boxes are filled from code, so their changes convert nothing</summary>
    Private IsBusy As Boolean = True
    ''' <summary>The last angle converted (decimal degrees) and the box it was typed in</summary>
    Private AngVal As Double = 0
    Private SrcTxt As TextBox = Nothing

    Private Sub GenDmsConv_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' * The decimals of the seconds are kept between sessions
        SecDec.Value = Math.Max(0, Math.Min(8, CInt(GenRegistry.RegGetValue("TaltaZa", ObjKey, "SecDec", 2))))
        IsBusy = False
    End Sub

    Private Sub DmsTxt_TextChanged(sender As Object, e As EventArgs) Handles DmsTxt.TextChanged
        If IsBusy OrElse String.IsNullOrWhiteSpace(DmsTxt.Text) Then Exit Sub
        ShowAngle(GenConvert.Dms2DD(DmsTxt.Text), DmsTxt)
    End Sub

    Private Sub DecTxt_TextChanged(sender As Object, e As EventArgs) Handles DecTxt.TextChanged
        If IsBusy Then Exit Sub
        Dim DecVal As Double
        If Not Double.TryParse(DecTxt.Text, NumberStyles.Float, CultureInfo.InvariantCulture, DecVal) Then Exit Sub
        ShowAngle(DecVal, DecTxt)
    End Sub

    Private Sub BrgTxt_TextChanged(sender As Object, e As EventArgs) Handles BrgTxt.TextChanged
        If IsBusy OrElse String.IsNullOrWhiteSpace(BrgTxt.Text) Then Exit Sub
        ShowAngle(GenConvert.Brg2Az(BrgTxt.Text), BrgTxt)
    End Sub

    Private Sub SecDec_ValueChanged(sender As Object, e As EventArgs) Handles SecDec.ValueChanged
        If IsBusy Then Exit Sub
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SecDec", CInt(SecDec.Value))
        If SrcTxt IsNot Nothing Then ShowAngle(AngVal, SrcTxt)
    End Sub

    ''' <summary>Write an angle in decimal degrees into the boxes other than the one it was typed in</summary>
    Private Sub ShowAngle(DegVal As Double, InpTxt As TextBox)
        AngVal = DegVal
        SrcTxt = InpTxt
        IsBusy = True
        Try
            Dim DecNum As Integer = CInt(SecDec.Value)
            ' * The DMS form has no sign of its own, so a negative angle gets a leading minus
            If InpTxt IsNot DmsTxt Then DmsTxt.Text = If(DegVal < 0, "-", "") & GenFormat.FmtDmsAng(DegVal, DecNum)
            If InpTxt IsNot DecTxt Then DecTxt.Text = DegVal.ToString("0.00000000", CultureInfo.InvariantCulture)
            ' * The bearing reads the angle as an azimuth
            If InpTxt IsNot BrgTxt Then BrgTxt.Text = GenFormat.FmtBearing(DegVal, DecNum, 0)
        Finally
            IsBusy = False
        End Try
    End Sub

End Class
