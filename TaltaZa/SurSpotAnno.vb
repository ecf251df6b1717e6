Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' Spot elevations of a surface at picked points: a point and a text of the elevation in the
''' spot format of the settings (SurSptFmt) at the surface elevation, on layer SUR-SPT.
''' </summary>
Partial Public Class SurSpotAnno

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurSptAnn"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim HgtVal As Double = GenStrings.ToDouble(TxtHgt.Text)
        If HgtVal <= 0 Then
            EchoString(ActEdt, "DS> Text Height Must Be Greater Than Zero!", True)
            Exit Sub
        End If
        Dim SptFmt As String = If(GenStrings.IsValid(MapDefault.SurSptFmt), MapDefault.SurSptFmt, "0.00")
        Me.Hide()
        Do
            Dim PntRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> Spot Location: "))
            If PntRes.Status <> PromptStatus.OK Then Exit Do
            Dim SptElv As Double
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                SptElv = Surfaces.ElevAtPoint(PntRes.Value, SurNam.Text)
                If SptElv = Surfaces.OffSur Then
                    EchoString(ActEdt, "DS> Point Off Surface!", True)
                    Continue Do
                End If
                Dim SptPnt As New Point3d(PntRes.Value.X, PntRes.Value.Y, SptElv)
                SurFormUtils.AddEntity(ActTrn, New DBPoint(SptPnt), "SUR-SPT")
                Dim SptTxt As New DBText
                SptTxt.Position = SptPnt + New Vector3d(HgtVal / 2, HgtVal / 2, 0)
                SptTxt.Height = HgtVal
                SptTxt.TextString = SptElv.ToString(SptFmt)
                SurFormUtils.AddEntity(ActTrn, SptTxt, "SUR-SPT")
                ActTrn.Commit()
                EchoString(ActEdt, "DS> Spot Elevation: " & SptTxt.TextString, True)
            End Using
        Loop
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TxtHgt", TxtHgt.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables: the drawing's text size until a height is kept here
        TxtHgt.Text = RegGetValue("TaltaZa", ObjKey, "TxtHgt", TextSize(ActEdt).ToString)

        ' With no surfaces there is nothing to annotate, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

End Class
