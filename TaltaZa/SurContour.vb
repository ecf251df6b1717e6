Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Contours of a surface every interval, drawn as polylines at their elevation: every n-th
''' one (by elevation) a major contour on layer NAME-CON-MAJ in the major colour of the
''' settings, the others on NAME-CON-MIN in the minor colour.
''' </summary>
Partial Public Class SurContour

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurConGen"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim IntVal As Double = GenStrings.ToDouble(ConInt.Text)
        If IntVal <= 0 Then
            EchoString(ActEdt, "DS> Interval Must Be Greater Than Zero!", True)
            Exit Sub
        End If
        Dim ConCnt As Integer
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ConCnt = SurFormUtils.DrawContours(ActTrn, Surfaces.Triangles(SurNam.Text), IntVal, CInt(MajMul.Value), SurNam.Text & "-CON")
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Surface [" & SurNam.Text & "] (" & ConCnt & ") Contours at " & IntVal.ToString("0.###"), True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ConInt", ConInt.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "MajMul", MajMul.Value)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables: the interval of the settings until one is kept here
        Dim DefInt As Double = If(MapDefault.Current.SurDrwInt > 0, MapDefault.Current.SurDrwInt, 1.0)
        ConInt.Text = RegGetValue("TaltaZa", ObjKey, "ConInt", DefInt.ToString)
        MajMul.Value = GenStrings.ToDouble(RegGetValue("TaltaZa", ObjKey, "MajMul", "5"))

        ' With no surfaces there is nothing to contour, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

End Class
