' Reads an input grid file, triangulates its nodes and samples a new grid at the chosen cell size
' from that triangulation, then exports it to the output file. The new grid spans the extents of
' the old grid's node points and keeps its name. Both files are checked before anything is read,
' and an input file holding no grid ends the command with a message. The dialog's settings are
' stored in the registry on close and restored on load.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A grid file built again at another cell size: its nodes triangulated and the new nodes, over
''' the same extents, taken from that TIN; written to the output grid file.
''' </summary>
Partial Public Class SurGridRecon

#Region " Class Members "

    Dim ObjKey As String = "SurGrdRec"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim SizVal As Double = GenStrings.ToDouble(CelSiz.Text)
        If SizVal <= 0 Then
            EchoString(ActEdt, "DS> Cell Size Must Be Greater Than Zero!", True)
            Exit Sub
        End If
        ' The flag passed is True for the file read and False for the file written, as in the
        ' other grid dialogs.
        If Not SurFormUtils.FileValid(InpFil.Text, True) OrElse Not SurFormUtils.FileValid(OutFil.Text, False) Then Exit Sub
        Dim OldGrd As GridSurface = SurFormUtils.GridRead(InpFil.Text)
        If OldGrd Is Nothing Then
            EchoString(ActEdt, "DS> No Grid in File [" & IO.Path.GetFileName(InpFil.Text) & "]", True)
            Exit Sub
        End If
        Dim OldPts As List(Of Point3d) = OldGrd.Points
        ' The extents come from the old grid's points, so a larger cell size gives fewer columns
        ' and rows over the same area.
        Dim NewGrd As New GridSurface(OldGrd.Name, SupExtPoint3d.Extents(OldPts), SizVal)
        ' Triangulating the old nodes lets new nodes that fall between them take elevations from
        ' the triangle under each one.
        NewGrd.ApplyTriangulation(SurFormUtils.MakeTin(OldPts))
        GridFile.Export(OutFil.Text, NewGrd)
        ' The echo reports both sizes so the change in resolution can be checked.
        EchoString(ActEdt, "DS> Grid (" & OldGrd.ColumnCount & " x " & OldGrd.RowCount & ") to (" & NewGrd.ColumnCount & " x " & NewGrd.RowCount &
                   ") Written [" & IO.Path.GetFileName(OutFil.Text) & "]", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub InpBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InpBrw.Click
        InpFil.Text = SurFormUtils.BrowseFile(InpFil.Text, GridSupport.GrdImportFilters, False)
    End Sub

    Private Sub OutBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutBrw.Click
        OutFil.Text = SurFormUtils.BrowseFile(OutFil.Text, GridSupport.GrdExportFilters, True)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "InpFil", InpFil.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CelSiz", CelSiz.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OutFil", OutFil.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        InpFil.Text = RegGetValue("TaltaZa", ObjKey, "InpFil", "")
        CelSiz.Text = RegGetValue("TaltaZa", ObjKey, "CelSiz", "1.0")
        OutFil.Text = RegGetValue("TaltaZa", ObjKey, "OutFil", "")

    End Sub

#End Region ' AutoCAD Procedures

End Class
