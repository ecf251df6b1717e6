' Converts a surface file from one format to another. Accept_Click checks both names, then takes
' the triangles straight from a TIN input, or triangulates the points collected from a grid or
' cloud input. It hands them to WriteSurface, which picks the output format from the output file's
' extension. Accept closes the dialog only when the write succeeds. The file names and cell size
' are saved when the dialog closes and restored when it loads.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A surface file (TIN, grid or point cloud) written as another type, chosen by the output
''' file's extension: a TIN file keeps its triangles, grids and clouds are triangulated; a grid
''' output is sampled every cell size.
''' </summary>
Partial Public Class SurFileConvert

#Region " Class Members "

    Dim ObjKey As String = "SurFilCvt"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        ' The input must already exist; the output only needs a name, since it is about to be
        ' written.
        If Not SurFormUtils.FileValid(InpFil.Text, True) OrElse Not SurFormUtils.FileValid(OutFil.Text, False) Then Exit Sub
        Dim TriLst As List(Of Triangle)
        ' A TIN input keeps its triangles as stored, with no new triangulation.
        If ComSupport.ImportType(InpFil.Text) = "TIN" Then
            TriLst = SurFormUtils.TinFileTriangles(InpFil.Text)
        Else
            TriLst = SurFormUtils.MakeTin(Surfaces.QuickCollect(New List(Of String) From {InpFil.Text})).Triangles(0.0)
        End If
        ' An empty result is reported and the dialog stays open, so another file can be chosen.
        If TriLst.Count = 0 Then
            EchoString(ActEdt, "DS> No Surface in File [" & IO.Path.GetFileName(InpFil.Text) & "]", True)
            Exit Sub
        End If
        ' A cell size of zero or less falls back to 1.0; for example, "0" or "-2" gives 1.0.
        ' WriteSurface uses the cell size only for grid output.
        Dim SizVal As Double = GenStrings.ToDouble(CelSiz.Text)
        ' The description is the input name without its extension, so "site.asc" gives "site". On
        ' an unsupported extension WriteSurface reports it and returns False, which leaves the
        ' dialog open.
        If SurFormUtils.WriteSurface(TriLst, OutFil.Text, If(SizVal > 0, SizVal, 1.0), IO.Path.GetFileNameWithoutExtension(InpFil.Text)) Then
            EchoString(ActEdt, "DS> (" & TriLst.Count & ") Triangles [" & IO.Path.GetFileName(InpFil.Text) & "] Written [" & IO.Path.GetFileName(OutFil.Text) & "]", True)
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub InpBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InpBrw.Click
        Dim FltLst As New List(Of String)(TinSupport.TinImportFilters)
        FltLst.AddRange(GridSupport.GrdImportFilters)
        FltLst.AddRange(CloudSupport.CldImportFilters)
        ' On cancel, BrowseFile returns the old name, so the field is left unchanged.
        InpFil.Text = SurFormUtils.BrowseFile(InpFil.Text, FltLst, False)
    End Sub

    Private Sub OutBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutBrw.Click
        Dim FltLst As New List(Of String)(TinSupport.TinExportFilters)
        FltLst.AddRange(GridSupport.GrdExportFilters)
        FltLst.AddRange(CloudSupport.CldExportFilters)
        OutFil.Text = SurFormUtils.BrowseFile(OutFil.Text, FltLst, True)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "InpFil", InpFil.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OutFil", OutFil.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CelSiz", CelSiz.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        InpFil.Text = RegGetValue("TaltaZa", ObjKey, "InpFil", "")
        OutFil.Text = RegGetValue("TaltaZa", ObjKey, "OutFil", "")
        ' A cell size of "1.0" is used until one has been saved.
        CelSiz.Text = RegGetValue("TaltaZa", ObjKey, "CelSiz", "1.0")

    End Sub

#End Region ' AutoCAD Procedures

End Class
