Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Strata cylinders in 3D: for each stratum of each borehole a solid cylinder of the given radius
''' about the borehole, from the stratum's top to its bottom elevation, in its strata file colour.
''' </summary>
Partial Public Class GeoBoreCylinders

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "GeoBorCyl"

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim RadVal As Double
        If Not GeoBoreholes.ReadNum(CylRad.Text, RadVal) OrElse RadVal <= 0 Then
            EchoString(ActEdt, "DS> Cylinder Radius must be above zero !", True)
            Exit Sub
        End If
        Dim CylCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim StrCol As Dictionary(Of String, Short) = GeoBoreholes.StrataColors()
            Dim MdlSpc As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            For Each BorLog As BoreLog In GeoBoreholes.GetAll()
                For Each CurStr As BoreLog.Stratum In BorLog.Strata
                    ' * A frustum is made about the origin; it is moved to the middle of the stratum
                    Dim CylHgt As Double = CurStr.BotDep - CurStr.TopDep
                    Dim CylSol As New Solid3d
                    CylSol.CreateFrustum(CylHgt, RadVal, RadVal, RadVal)
                    CylSol.TransformBy(Matrix3d.Displacement(New Vector3d(BorLog.Location.X, BorLog.Location.Y, BorLog.Elevation(CurStr.TopDep) - CylHgt / 2)))
                    If StrCol.ContainsKey(CurStr.StrCod) Then CylSol.ColorIndex = StrCol(CurStr.StrCod)
                    MdlSpc.AppendEntity(CylSol)
                    ActTrn.AddNewlyCreatedDBObject(CylSol, True)
                    CylCnt += 1
                Next
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & CylCnt.ToString & " Strata Cylinders Drawn.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CylRad", CylRad.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)
        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text
        ' Set Option Variables
        CylRad.Text = RegGetValue("TaltaZa", ObjKey, "CylRad", "0.5")
    End Sub

End Class
