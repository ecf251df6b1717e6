Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' The body between a surface and a datum elevation as 3D solids, one per triangle: lofted
''' from the triangle taken down to the datum up to the triangle itself, on layer NAME-SOL.
''' The volume (above the datum less below it) is reported.
''' </summary>
Partial Public Class SurMakeSolid

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurSolMak"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim DatVal As Double = GenStrings.ToDouble(DatElv.Text)
        Dim SolCnt As Integer = 0, VolSum As Double = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each CurTri As Triangle In Surfaces.Triangles(SurNam.Text)
                Dim TopPts As List(Of Point3d) = CurTri.Points
                Dim BotPts As List(Of Point3d) = TopPts.Select(Function(CurPnt) New Point3d(CurPnt.X, CurPnt.Y, DatVal)).ToList
                ' * The plan area times the mean height over the datum is the prism's volume
                VolSum += SupExtPoint3d.Area(TopPts) * (TopPts.Average(Function(CurPnt) CurPnt.Z) - DatVal)
                Using BotPly As New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection(BotPts.ToArray), True),
                      TopPly As New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection(TopPts.ToArray), True)
                    Dim NewSol As New Solid3d
                    NewSol.CreateLoftedSolid(New Entity() {BotPly, TopPly}, New Entity() {}, Nothing, New LoftOptions)
                    SurFormUtils.AddEntity(ActTrn, NewSol, SurNam.Text & "-SOL")
                End Using
                SolCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Surface [" & SurNam.Text & "] to Datum " & DatVal.ToString("0.000") & ": (" & SolCnt & ") Solids, Volume " & VolSum.ToString("0.000"), True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DatElv", DatElv.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        DatElv.Text = RegGetValue("TaltaZa", ObjKey, "DatElv", "0.0")

        ' With no surfaces there is nothing to fill, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

End Class
