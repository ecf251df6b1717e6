Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' The header data of a surface file (TIN, grid or point cloud) shown and echoed: its type,
''' point and triangle (or row and column) counts, extents and elevation range, description.
''' </summary>
Partial Public Class SurReview

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurFilRev"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only the file path is kept between sessions; MainForm_Load restores it, with an empty path
    ''' as the default.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SrcFil", SrcFil.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        SrcFil.Text = RegGetValue("TaltaZa", ObjKey, "SrcFil", "")

    End Sub

    ''' <summary>
    ''' The filter list is built from the TIN, grid and point cloud import filters in that order,
    ''' and the chosen file is reviewed at once, so browsing alone fills the info box.
    ''' </summary>
    Private Sub SrcBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrcBrw.Click
        Dim FltLst As New List(Of String)(TinSupport.TinImportFilters)
        FltLst.AddRange(GridSupport.GrdImportFilters)
        FltLst.AddRange(CloudSupport.CldImportFilters)
        SrcFil.Text = SurFormUtils.BrowseFile(SrcFil.Text, FltLst, False)
        SrcRev_Click(sender, e)
    End Sub

    Private Sub SrcRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrcRev.Click
        ' The box is cleared before the path check, so a missing or invalid file leaves it empty
        ' and nothing is echoed.
        InfTxt.Text = ""
        If Not SurFormUtils.FileValid(SrcFil.Text, True) Then Exit Sub
        Dim InfLst As New List(Of String) From {"File: " & IO.Path.GetFileName(SrcFil.Text)}
        ' HasExt starts True and each branch sets it, so FilExt is only read after a branch has
        ' assigned it from a file.
        Dim FilExt As Extents3d, HasExt As Boolean = True
        ' Each branch imports the file with its own reader and adds a type line and counts; the
        ' extent lines are added after the Select.
        Select Case ComSupport.ImportType(SrcFil.Text)
            Case "TIN"
                Dim TinFil As New TinFile
                TinFil.EchoOutput = False
                TinFil.Import(SrcFil.Text, False)
                InfLst.Add("Type: Surface (TIN)")
                InfLst.Add("Points: " & TinFil.PointCount & ", Triangles: " & TinFil.Triangles.Count)
                If GenStrings.IsValid(TinFil.Description) Then InfLst.Add("Description: " & TinFil.Description)
                FilExt = TinFil.Extents
                ' A TIN with no points gets no extent lines.
                HasExt = TinFil.PointCount > 0
            Case "GRD"
                Dim GrdFil As New GridFile
                GrdFil.Import(SrcFil.Text, False)
                InfLst.Add("Type: Grid")
                InfLst.Add("Columns: " & GrdFil.ColumnCount & ", Rows: " & GrdFil.RowCount)
                FilExt = GrdFil.Extents
                ' A grid's extents are reported only when the grid reports itself valid.
                HasExt = GrdFil.IsValid
            Case "CLD"
                ' The cloud file is disposed at the end of the Using block, so its count and
                ' extents are read inside it.
                Using CldFil As New CloudFile
                    CldFil.Import(SrcFil.Text, True)
                    InfLst.Add("Type: Point Cloud")
                    InfLst.Add("Points: " & CldFil.HeaderCount)
                    FilExt = CldFil.Extents
                    HasExt = CldFil.HeaderCount > 0
                End Using
            Case Else
                ' An unrecognised file still lists its name and this type line, but gets no extent
                ' lines.
                InfLst.Add("Type: Not a Surface File")
                HasExt = False
        End Select
        If HasExt Then
            ' Minimum and maximum are given in plan to three decimals; their Z values are given
            ' separately as the elevation range.
            InfLst.Add("Minimum: " & SupExtPoint3d.ToStringXY(FilExt.MinPoint, "0.000"))
            InfLst.Add("Maximum: " & SupExtPoint3d.ToStringXY(FilExt.MaxPoint, "0.000"))
            InfLst.Add("Elevations: " & FilExt.MinPoint.Z.ToString("0.000") & " to " & FilExt.MaxPoint.Z.ToString("0.000"))
        End If
        ' The lines shown in the box are also echoed one by one, each with the command prefix.
        InfTxt.Text = String.Join(vbCrLf, InfLst)
        For Each InfLin As String In InfLst
            EchoString(ActEdt, "DS> " & InfLin, True)
        Next
    End Sub

#End Region ' AutoCAD Procedures

End Class
