Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A grid surface sampled from a surface of the drawing every cell size over its extents and
''' written as an ESRI ASCII grid file; nodes off the surface hold no data.
''' </summary>
Partial Public Class SurGridCreate

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurGrdMak"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim SizVal As Double = GenStrings.ToDouble(CelSiz.Text)
        If SizVal <= 0 Then
            EchoString(ActEdt, "DS> Cell Size Must Be Greater Than Zero!", True)
            Exit Sub
        End If
        If Not SurFormUtils.FileValid(GrdFil.Text, False) Then Exit Sub
        Dim GrdSur As GridSurface
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim TriLst As List(Of Triangle) = Surfaces.Triangles(SurNam.Text)
            GrdSur = New GridSurface(SurNam.Text, TriangleList.Extents(TriLst), SizVal)
            GrdSur.ApplyTriangulation(TriLst)
        End Using
        GridFile.Export(GrdFil.Text, GrdSur)
        EchoString(ActEdt, "DS> Grid (" & GrdSur.ColumnCount & " x " & GrdSur.RowCount & ") Written [" & IO.Path.GetFileName(GrdFil.Text) & "]", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub GrdBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GrdBrw.Click
        GrdFil.Text = SurFormUtils.BrowseFile(GrdFil.Text, GridSupport.GrdExportFilters, True)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CelSiz", CelSiz.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdFil", GrdFil.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        CelSiz.Text = RegGetValue("TaltaZa", ObjKey, "CelSiz", "1.0")
        GrdFil.Text = RegGetValue("TaltaZa", ObjKey, "GrdFil", "")

        ' With no surfaces there is nothing to sample, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

End Class
