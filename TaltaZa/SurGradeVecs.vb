Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Grade vectors of a surface: per sloping triangle a line from its centre, on the surface,
''' a vector length downhill in plan, on layer SUR-VEC; the slope (percent) of each is echoed
''' in the summary as its lowest and highest.
''' </summary>
Partial Public Class SurGradeVecs

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurGrdVec"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim LenVal As Double = GenStrings.ToDouble(VecLen.Text)
        If LenVal <= 0 Then
            EchoString(ActEdt, "DS> Vector Length Must Be Greater Than Zero!", True)
            Exit Sub
        End If
        Dim VecCnt As Integer = 0, SlpLst As New List(Of Double)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each CurTri As Triangle In Surfaces.Triangles(SurNam.Text)
                Dim DwnVec As Vector3d = SurFormUtils.Downhill(CurTri)
                If DwnVec.Length < 0.000000001 Then Continue For
                Dim CtrPnt As New Point3d((CurTri.PointA.X + CurTri.PointB.X + CurTri.PointC.X) / 3, (CurTri.PointA.Y + CurTri.PointB.Y + CurTri.PointC.Y) / 3, 0)
                CtrPnt = New Point3d(CtrPnt.X, CtrPnt.Y, CurTri.ElevationAt(CtrPnt))
                ' * The vector keeps the plane's fall, so its end lies on the triangle's plane
                Dim EndPnt As Point3d = CtrPnt + DwnVec.GetNormal * LenVal
                EndPnt = New Point3d(EndPnt.X, EndPnt.Y, CurTri.ElevationAt(EndPnt))
                SurFormUtils.AddEntity(ActTrn, New Line(CtrPnt, EndPnt), "SUR-VEC")
                SlpLst.Add(CurTri.Slope)
                VecCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Surface [" & SurNam.Text & "] (" & VecCnt & ") Grade Vectors" &
                   If(VecCnt > 0, ", Slope " & SlpLst.Min.ToString("0.00") & "% to " & SlpLst.Max.ToString("0.00") & "%", ""), True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "VecLen", VecLen.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        VecLen.Text = RegGetValue("TaltaZa", ObjKey, "VecLen", "1.0")

        ' With no surfaces there is nothing to draw, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

End Class
