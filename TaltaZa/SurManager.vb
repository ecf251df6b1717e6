Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' The surfaces of the drawing listed with their data (triangles, points, extents, elevation
''' range, plan area); the one chosen can be renamed or deleted with its insertions.
''' </summary>
Partial Public Class SurManager

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurManDia"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' An empty name is never in the list, so ListFill selects the first surface.
        ListFill("")

    End Sub

    Private Sub SurLst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SurLst.SelectedIndexChanged
        ' Without a selection the info box is cleared and the rename box keeps its text.
        If SurLst.SelectedItem Is Nothing Then
            InfTxt.Text = ""
            Exit Sub
        End If
        ' DataLines reads the surface's data from the drawing, so it runs inside a transaction
        ' that is left uncommitted because nothing is changed.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            InfTxt.Text = String.Join(vbCrLf, DataLines(SurLst.SelectedItem.ToString))
        End Using
        ' The rename box starts from the current name; SurRen_Click ignores it unless it is edited
        ' to something different.
        NewNam.Text = SurLst.SelectedItem.ToString
    End Sub

    Private Sub SurRen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SurRen.Click
        If SurLst.SelectedItem Is Nothing Then Exit Sub
        ' The new name is trimmed before it is checked, so " Site " and "Site" count as the same
        ' name.
        Dim OldNam As String = SurLst.SelectedItem.ToString, NewStr As String = NewNam.Text.Trim
        If GenStrings.IsInvalid(NewStr) OrElse NewStr = OldNam Then Exit Sub
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = ActDbs.BlockTableId.GetObject(OpenMode.ForRead)
            ' A surface is a block table record, so a name already used by any block is refused,
            ' and the transaction is left uncommitted.
            If BlkTbl.Has(NewStr) Then
                EchoString(ActEdt, "DS> Name Already Used [" & NewStr & "]", True)
                Exit Sub
            End If
            Dim SurBtr As BlockTableRecord = BlkTbl(OldNam).GetObject(OpenMode.ForWrite)
            SurBtr.Name = NewStr
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Surface [" & OldNam & "] Renamed [" & NewStr & "]", True)
        ' Refilling the list sorts the new name into place and selects it, which also refreshes
        ' the info box.
        ListFill(NewStr)
    End Sub

    Private Sub SurDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SurDel.Click
        If SurLst.SelectedItem Is Nothing Then Exit Sub
        Dim OldNam As String = SurLst.SelectedItem.ToString
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The definition is opened for write up front because it is erased last in this same
            ' transaction.
            Dim SurBtr As BlockTableRecord = SupExtDatabase.BlockRecByName(ActDbs, OldNam, OpenMode.ForWrite)
            ' * The insertions go first, then the faces and the definition
            For Each EntOid As ObjectId In SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead)
                Dim SurRef As BlockReference = TryCast(EntOid.GetObject(OpenMode.ForRead), BlockReference)
                ' Only block references in model space are checked, and each one is opened for
                ' read and upgraded only when it points at this surface.
                If SurRef IsNot Nothing AndAlso SurRef.BlockTableRecord = SurBtr.ObjectId Then SurRef.UpgradeOpen() : SurRef.Erase()
            Next
            For Each EntOid As ObjectId In SurBtr
                ' The faces inside the definition are erased before the definition itself.
                EntOid.GetObject(OpenMode.ForWrite).Erase()
            Next
            SurBtr.Erase()
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Surface [" & OldNam & "] Deleted", True)
        ListFill("")
    End Sub

#End Region ' AutoCAD Procedures

#Region " Surface Procedures "

    ''' <summary>List the surfaces and choose one by name, else the first</summary>
    Private Sub ListFill(SelNam As String)
        ' After the clear nothing is selected, so the SelectedIndex set at the end moves from -1
        ' and raises SelectedIndexChanged.
        SurLst.Items.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SurLst.Items.AddRange(KeyArray(Surfaces.GetNameDict))
        End Using
        If SurLst.Items.Count = 0 Then
            InfTxt.Text = "(No Surfaces)"
            ' With no surfaces, there is nothing to rename or delete.
            SurRen.Enabled = False : SurDel.Enabled = False
            Exit Sub
        End If
        ' IndexOf returns -1 for a missing name and Math.Max turns that into 0, so a missing name
        ' selects the first surface.
        SurLst.SelectedIndex = Math.Max(0, SurLst.Items.IndexOf(SelNam))
    End Sub

    ''' <summary>The data of a surface as lines of text: triangles, points, extents, elevations, plan area</summary>
    Friend Shared Function DataLines(SurNam As String) As List(Of String)
        Dim TriLst As List(Of Triangle) = Surfaces.Triangles(SurNam)
        Dim InfLst As New List(Of String) From {"Surface: " & SurNam, "Triangles: " & TriLst.Count}
        ' A surface with no triangles shows only its name and a triangle count of 0.
        If TriLst.Count = 0 Then Return InfLst
        ' The extents give both the X/Y corners and the Z range shown in the lines below.
        Dim SurExt As Extents3d = TriangleList.Extents(TriLst)
        Dim AreSum As Double = 0
        For Each CurTri As Triangle In TriLst
            ' Abs makes each triangle add a positive area whatever sign Area returns, so two
            ' triangles of 50 each give "Plan Area: 100.000".
            AreSum += Math.Abs(SupExtPoint3d.Area(CurTri.Points))
        Next
        InfLst.Add("Points: " & SurFormUtils.SurfacePoints(SurNam).Count)
        InfLst.Add("Minimum: " & SupExtPoint3d.ToStringXY(SurExt.MinPoint, "0.000"))
        InfLst.Add("Maximum: " & SupExtPoint3d.ToStringXY(SurExt.MaxPoint, "0.000"))
        InfLst.Add("Elevations: " & SurExt.MinPoint.Z.ToString("0.000") & " to " & SurExt.MaxPoint.Z.ToString("0.000"))
        InfLst.Add("Plan Area: " & AreSum.ToString("0.000"))
        Return InfLst
    End Function

#End Region ' Surface Procedures

End Class
