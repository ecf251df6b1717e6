Imports System.IO
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Export map data to GIS files: the objects of the checked layers (or a selection) as points,
''' lines and polygons of a shapefile, GPX or KML file (MapFile.Export). Shapefiles keep the
''' drawing coordinates with the drawing system as .prj; GPX and KML take longitude, latitude.
''' </summary>
Partial Public Class MapExport

#Region " Class Members "

    Dim OidLst As New List(Of ObjectId)
    ''' <summary>Open-dialog filters of the formats, in the order of FilTyp</summary>
    Dim FltLst As List(Of String) = MapSupport.MapImportFilters
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "MapFilExp"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim FilExt As String = FltLst(FilTyp.SelectedIndex).Split("|"c)(1).TrimStart("*"c)
        Dim OutFil As String = Path.ChangeExtension(FilNam.Text, FilExt)
        ' * GPX and KML hold longitude, latitude: they need the drawing system
        Dim GeoFmt As Boolean = Not FilExt.Equals(".shp", StringComparison.OrdinalIgnoreCase)
        If GeoFmt AndAlso Not Project.SystemAssigned Then
            EchoString(ActEdt, "DS> Current Drawing System Not Assigned!", True)
            Exit Sub
        End If

        Dim MapFle As New MapFile
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * A selection wins over the checked layers
            Dim ExpIds As New List(Of ObjectId)(OidLst)
            If ExpIds.Count = 0 Then
                For Each CurOid As ObjectId In ModelSpace(ActDbs, OpenMode.ForRead)
                    Dim CurEnt As Entity = CurOid.GetObject(OpenMode.ForRead)
                    If LayLst.CheckedItems.Contains(CurEnt.Layer) Then ExpIds.Add(CurOid)
                Next
            End If
            For Each CurOid As ObjectId In ExpIds
                Dim CurEnt As Entity = CurOid.GetObject(OpenMode.ForRead)
                ' * Arcs as chords every 10 degrees; one point makes a point feature, a closed curve a polygon
                Dim PntLst As List(Of Point3d) = SupExtEntity.Points(CurEnt, New PointParms)
                If PntLst.Count = 0 Then Continue For
                Dim NewFea As New MapFile.Feature With {.Name = CurEnt.Layer, .Kind = 3}
                If PntLst.Count = 1 Then
                    NewFea.Kind = 1
                ElseIf SupExtEntity.IsClosed(CurEnt) Then
                    ' * A ring is kept without its repeated first point: the writers close it
                    NewFea.Kind = 5
                    PntLst = PntLst.Closed(False, 0.0)
                End If
                If GeoFmt Then PntLst = Project.ToLatLon(PntLst)
                NewFea.Parts.Add(PntLst)
                MapFle.Features.Add(NewFea)
            Next
            ActTrn.Commit()
        End Using
        If MapFle.Features.Count = 0 Then
            EchoString(ActEdt, "DS> No Objects To Export !!!", True)
            Exit Sub
        End If

        Dim ExpCnt As Integer = MapFle.Export(OutFil, If(GeoFmt, "", Project.WktInfo(Project.DwgCodeGet)))
        EchoString(ActEdt, "DS> " & ExpCnt.ToString & " Objects Exported to [" & OutFil & "]", True)
        FilNam.Text = OutFil
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = FltLst(FilTyp.SelectedIndex)
            SavDlg.FileName = FilNam.Text
            SavDlg.Title = "Export Map File"
            If SavDlg.ShowDialog = DialogResult.OK Then FilNam.Text = SavDlg.FileName
        End Using
    End Sub

    Private Sub FilTyp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilTyp.SelectedIndexChanged
        ' * The file name follows the format
        If GenStrings.IsValid(FilNam.Text) Then FilNam.Text = Path.ChangeExtension(FilNam.Text, FltLst(FilTyp.SelectedIndex).Split("|"c)(1).TrimStart("*"c))
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilTyp", FilTyp.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilNam", FilNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' * The layers holding model space objects
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each CurOid As ObjectId In ModelSpace(ActDbs, OpenMode.ForRead)
                Dim CurEnt As Entity = CurOid.GetObject(OpenMode.ForRead)
                If Not LayLst.Items.Contains(CurEnt.Layer) Then LayLst.Items.Add(CurEnt.Layer)
            Next
            ActTrn.Commit()
        End Using

        ' Set Option Variables
        For Each FltStr As String In FltLst
            FilTyp.Items.Add(FltStr.Split("|"c)(0))
        Next
        FilNam.Text = RegGetValue("TaltaZa", ObjKey, "FilNam", Path.ChangeExtension(DwgFull(ActEdt), ".shp"))
        FilTyp.Text = RegGetValue("TaltaZa", ObjKey, "FilTyp", FilTyp.Items(0))
        If FilTyp.SelectedIndex < 0 Then FilTyp.SelectedIndex = 0

    End Sub

    Private Sub SelObj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelObj.Click
        ' The dialog is hidden so the user can pick in the drawing, and it is shown again whatever
        ' the prompt returns.
        FormHide(ActEdt, Me, False)
        Dim SelRes = ActEdt.GetSelection()
        If SelRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            OidLst = New List(Of ObjectId)(SelRes.Value.GetObjectIds)
            ResStr.Text = "(" & OidLst.Count.ToString & ") Objects"
        End If
        FormShow(ActEdt, Me, False)
    End Sub

#End Region ' AutoCAD Procedures

End Class
