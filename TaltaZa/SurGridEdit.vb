' Reads a grid file, walks every node by column and row, and either sets its elevation to a value
' or adds the value to it, then exports the grid back to the same file. A closed curve picked in
' the drawing limits the edit to the nodes whose plan position it encloses; with no boundary,
' every node with data is edited. The boundary list is filled by the boundary pick and read by OK,
' so a boundary stays in force until the next pick. The dialog's settings are stored in the
' registry on close and restored on load.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' The nodes of a grid file, inside a closed boundary or all of them, set to an elevation or
''' raised (lowered) by a value; nodes without data stay so. The file is written back.
''' </summary>
Partial Public Class SurGridEdit

#Region " Class Members "

    ''' <summary>Boundary vertices in plan, empty when none is selected</summary>
    Dim BndLst As New List(Of Point3d)
    Dim ObjKey As String = "SurGrdEdt"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If Not SurFormUtils.FileValid(GrdFil.Text, True) Then Exit Sub
        Dim GrdSur As GridSurface = SurFormUtils.GridRead(GrdFil.Text)
        If GrdSur Is Nothing Then
            EchoString(ActEdt, "DS> No Grid in File [" & IO.Path.GetFileName(GrdFil.Text) & "]", True)
            Exit Sub
        End If
        ' One value serves both methods: a node at 12.5 with a value of 0.5 becomes 0.5 when set
        ' and 13.0 when raised.
        Dim NewVal As Double = GenStrings.ToDouble(ElvVal.Text), EdtCnt As Integer = 0
        For ColIdx As Integer = 0 To GrdSur.ColumnCount - 1
            For RowIdx As Integer = 0 To GrdSur.RowCount - 1
                Dim NodVal As Double = GrdSur.NodeValue(ColIdx, RowIdx)
                ' Nodes without data are skipped, so neither method gives them an elevation.
                If NodVal = GridSurface.NoData Then Continue For
                ' Plan position of the node: with origin (100, 200) and cell size 2, column 3 and
                ' row 4 lie at (106, 208); Z is zero because the enclosure test works in plan.
                Dim NodPnt As New Point3d(GrdSur.Origin.X + ColIdx * GrdSur.CellSize, GrdSur.Origin.Y + RowIdx * GrdSur.CellSize, 0)
                ' Fewer than three vertices enclose no area, so the edit then applies to all
                ' nodes.
                If BndLst.Count >= 3 AndAlso Not SupExtPoint3d.Encloses(BndLst, NodPnt) Then Continue For
                ' Index 0 sets the node to the value; any other index adds the value to it.
                GrdSur.SetNodeValue(ColIdx, RowIdx, If(EdtMth.SelectedIndex = 0, NewVal, NodVal + NewVal))
                EdtCnt += 1
            Next
        Next
        ' The edited grid overwrites the file it was read from.
        GridFile.Export(GrdFil.Text, GrdSur)
        EchoString(ActEdt, "DS> Grid (" & EdtCnt & ") Nodes Edited [" & IO.Path.GetFileName(GrdFil.Text) & "]", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub GrdBrw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GrdBrw.Click
        GrdFil.Text = SurFormUtils.BrowseFile(GrdFil.Text, GridSupport.GrdImportFilters, False)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdFil", GrdFil.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "EdtMth", EdtMth.SelectedIndex)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ElvVal", ElvVal.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        GrdFil.Text = RegGetValue("TaltaZa", ObjKey, "GrdFil", "")
        ' The stored index is clamped to 0 or 1, so an out-of-range registry value still selects a
        ' valid method.
        EdtMth.SelectedIndex = Math.Min(1, Math.Max(0, CInt(RegGetValue("TaltaZa", ObjKey, "EdtMth", 0))))
        ElvVal.Text = RegGetValue("TaltaZa", ObjKey, "ElvVal", "0.0")

    End Sub

    Private Sub SelBnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelBnd.Click
        ' The dialog steps aside so the user can pick in the drawing.
        FormHide(ActEdt, Me, False)
        ' Cleared before the pick, so a cancelled pick or an open curve leaves the edit applying
        ' to all nodes, as the label shows.
        BndLst.Clear()
        BndStr.Text = "(All Nodes)"
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(New PromptEntityOptions(vbLf & "DS> Select Closed Boundary: "))
        If EntRes.Status = PromptStatus.OK Then
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim BndCrv As Curve = TryCast(EntRes.ObjectId.GetObject(OpenMode.ForRead), Curve)
                If BndCrv IsNot Nothing AndAlso BndCrv.Closed Then
                    ' The curve's vertices become the list used by the enclosure test when OK is
                    ' pressed.
                    BndLst = SupExtCurve.DeCurved(BndCrv)
                    BndStr.Text = "(" & BndLst.Count.ToString & ") Vertices"
                Else
                    EchoString(ActEdt, "DS> Boundary Not Closed!", True)
                End If
            End Using
        End If
        ' The dialog comes back whether or not a boundary was taken.
        FormShow(ActEdt, Me, False)
    End Sub

#End Region ' AutoCAD Procedures

End Class
