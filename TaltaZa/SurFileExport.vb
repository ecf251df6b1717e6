Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A surface of the drawing written to a file of the type its extension names: a surface (TIN)
''' file with its triangles, a grid sampled every cell size, or a point cloud of its points.
''' </summary>
Partial Public Class SurFileExport

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurFilExp"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If Not SurFormUtils.FileValid(OutFil.Text, False) Then Exit Sub
        Dim TriLst As List(Of Triangle)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            TriLst = Surfaces.Triangles(SurNam.Text)
        End Using
        Dim SizVal As Double = GenStrings.ToDouble(CelSiz.Text)
        If SurFormUtils.WriteSurface(TriLst, OutFil.Text, If(SizVal > 0, SizVal, 1.0), SurNam.Text) Then
            EchoString(ActEdt, "DS> Surface [" & SurNam.Text & "] (" & TriLst.Count & ") Triangles Written [" & IO.Path.GetFileName(OutFil.Text) & "]", True)
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub OutBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutBrw.Click
        Dim FltLst As New List(Of String)(TinSupport.TinExportFilters)
        FltLst.AddRange(GridSupport.GrdExportFilters)
        FltLst.AddRange(CloudSupport.CldExportFilters)
        OutFil.Text = SurFormUtils.BrowseFile(OutFil.Text, FltLst, True)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OutFil", OutFil.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CelSiz", CelSiz.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        OutFil.Text = RegGetValue("TaltaZa", ObjKey, "OutFil", "")
        CelSiz.Text = RegGetValue("TaltaZa", ObjKey, "CelSiz", "1.0")

        ' With no surfaces there is nothing to write, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

#End Region ' AutoCAD Procedures

End Class
