Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' The geometry of every surface of the drawing drawn into model space, as the surface
''' settings preset it: triangles as 3D faces (SurDrwTin, on NAME-TIN), outlines (SurDrwBnd,
''' on NAME-BND) and contours at the interval (SurDrwCon, SurDrwInt, major every fifth).
''' </summary>
Partial Public Class SurPlotAll

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurPltAll"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim IntVal As Double = GenStrings.ToDouble(ConInt.Text)
        If DrwCon.Checked AndAlso IntVal <= 0 Then
            EchoString(ActEdt, "DS> Interval Must Be Greater Than Zero!", True)
            Exit Sub
        End If
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each SurNam As String In Surfaces.GetNameDict.Keys
                Dim TriLst As List(Of Triangle) = Surfaces.Triangles(SurNam)
                Dim FacCnt As Integer = 0, BndCnt As Integer = 0, ConCnt As Integer = 0
                If DrwTin.Checked Then
                    For Each CurTri As Triangle In TriLst
                        SurFormUtils.AddEntity(ActTrn, New Face(CurTri.PointA, CurTri.PointB, CurTri.PointC, CurTri.PointC, True, True, True, True), SurNam & "-TIN")
                        FacCnt += 1
                    Next
                End If
                If DrwBnd.Checked Then BndCnt = SurFormUtils.DrawOutline(ActTrn, TriLst, SurNam & "-BND")
                If DrwCon.Checked Then ConCnt = SurFormUtils.DrawContours(ActTrn, TriLst, IntVal, 5, SurNam & "-CON")
                EchoString(ActEdt, "DS> Surface [" & SurNam & "] (" & FacCnt & ") Faces, (" & BndCnt & ") Boundaries, (" & ConCnt & ") Contours", True)
            Next
            ActTrn.Commit()
        End Using
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables: the surface settings
        DrwTin.Checked = MapDefault.Current.SurDrwTin
        DrwBnd.Checked = MapDefault.Current.SurDrwBnd
        DrwCon.Checked = MapDefault.Current.SurDrwCon
        ConInt.Text = If(MapDefault.Current.SurDrwInt > 0, MapDefault.Current.SurDrwInt, 1.0).ToString

        ' With no surfaces there is nothing to draw, so OK stays disabled.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Accept.Enabled = Surfaces.GetNameDict.Count > 0
        End Using

    End Sub

#End Region ' AutoCAD Procedures

End Class
