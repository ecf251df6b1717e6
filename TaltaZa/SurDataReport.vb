Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' The data of a surface reported on the command line: triangles, points, extents, elevation
''' range, plan and surface (3D) area, and the lowest, average (by area) and steepest slope.
''' </summary>
Partial Public Class SurDataReport

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurDatRep"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each InfLin As String In SurManager.DataLines(SurNam.Text)
                EchoString(ActEdt, "DS> " & InfLin, True)
            Next
            Dim TriLst As List(Of Triangle) = Surfaces.Triangles(SurNam.Text)
            If TriLst.Count > 0 Then
                Dim AreSur As Double = 0, AreSlp As Double = 0, AreSum As Double = 0
                For Each CurTri As Triangle In TriLst
                    Dim PlnAre As Double = SupExtPoint3d.Area(CurTri.Points)
                    AreSur += (CurTri.PointB - CurTri.PointA).CrossProduct(CurTri.PointC - CurTri.PointA).Length / 2
                    AreSlp += PlnAre * CurTri.Slope
                    AreSum += PlnAre
                Next
                EchoString(ActEdt, "DS> Surface Area: " & AreSur.ToString("0.000"), True)
                EchoString(ActEdt, "DS> Slope (%): Minimum " & TriLst.Min(Function(CurTri) CurTri.Slope).ToString("0.00") &
                           ", Average " & If(AreSum > 0, AreSlp / AreSum, 0).ToString("0.00") &
                           ", Maximum " & TriLst.Max(Function(CurTri) CurTri.Slope).ToString("0.00"), True)
            End If
        End Using
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' With no surfaces there is nothing to report, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

End Class
