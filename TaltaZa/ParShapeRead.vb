Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Parcels read from a polygon shapefile: each record's outer ring becomes a parcel boundary,
''' named by the chosen field (a GUID when it is empty or in use), with the record's fields
''' written to the boundary's data.
''' </summary>
Public Class ParShapeRead

    ''' <summary>
    ''' Escape closes the form from any control, because MainForm_Load sets KeyPreview and the form
    ''' then sees keys before its controls do.
    ''' </summary>
    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The form follows the editor's dark theme, and its title gets the "TaltaZa " prefix only
        ' when no debugger is attached.
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        Me.KeyPreview = True

    End Sub

    Private Sub ShpBrw_Click(sender As Object, e As EventArgs) Handles ShpBrw.Click

        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Shapefile (*.shp)|*.shp"
            OpnDlg.Title = "Select Parcel Shapefile"
            If OpnDlg.ShowDialog = DialogResult.OK Then ShpFil.Text = OpnDlg.FileName
        End Using

    End Sub

    ''' <summary>
    ''' The name-field list is rebuilt on every change of the path text and stays empty while the
    ''' text is not an existing file, so a half-typed path leaves no stale fields.
    ''' </summary>
    Private Sub ShpFil_TextChanged(sender As Object, e As EventArgs) Handles ShpFil.TextChanged

        ' * The fields of the chosen file offer the parcel name
        NamFld.Items.Clear()
        If Not File.Exists(ShpFil.Text) Then Exit Sub
        Using CurShp As New ShapeFile
            CurShp.EchoCmds = False
            CurShp.Open(ShpFil.Text)
            For Each CurFld As GenDataTable.DataField In CurShp.FieldList : NamFld.Items.Add(CurFld.FldNam) : Next
        End Using
        ' A file with no fields leaves nothing selected, so NamFld.Text stays "" and every parcel
        ' read falls back to a GUID name.
        If NamFld.Items.Count > 0 Then NamFld.SelectedIndex = 0

    End Sub

    Private Sub ShpRed_Click(sender As Object, e As EventArgs) Handles ShpRed.Click

        ' A missing file is reported on the command line, and the form stays open so the path can
        ' be corrected.
        If Not File.Exists(ShpFil.Text) Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Shapefile Not Found [" & ShpFil.Text & "]", True)
            Exit Sub
        End If
        Dim ParCnt As Integer = 0
        Using CurShp As New ShapeFile
            CurShp.Open(ShpFil.Text)
            ' Only plain, Z and M polygon files are read; on any other type the Using blocks
            ' dispose the shapefile and nothing is added to the drawing.
            If CurShp.FileType <> ShapeSupport.ShapeType.Polygon AndAlso CurShp.FileType <> ShapeSupport.ShapeType.PolygonZ AndAlso CurShp.FileType <> ShapeSupport.ShapeType.PolygonM Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Shapefile Holds No Polygons !!!", True)
                Exit Sub
            End If
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                ' The name list is fetched once and then grows with each parcel made, so a name
                ' repeated inside the same file also turns into a GUID.
                Dim ParLst As List(Of String) = Parcels.List
                For RecIdx As Integer = 0 To CurShp.Count - 1
                    Dim PrtLst As List(Of List(Of Point3d)) = CurShp.ReadPoints(RecIdx)
                    ' A record without parts makes no parcel and is not counted.
                    If PrtLst.Count = 0 Then Continue For
                    ' * The outer ring, without its repeated closing point
                    Dim RngPnt As List(Of Point3d) = PrtLst(0)
                    ' The polyline's Closed flag supplies the closing course, so a repeated last
                    ' point is dropped: a square ring of 5 points, last equal to first, becomes 4
                    ' vertices. The Count > 1 guard keeps a single-point ring as it is.
                    If RngPnt.Count > 1 AndAlso RngPnt(0).IsEqualTo(RngPnt.Last) Then RngPnt.RemoveAt(RngPnt.Count - 1)
                    Dim RecDic As Dictionary(Of String, String) = CurShp.ReadData(RecIdx)
                    Dim ParNam As String = ""
                    ' The name comes from the chosen field with the listed characters removed,
                    ' spaces included; a record without that field leaves the name "".
                    If NamFld.Text <> "" AndAlso RecDic.ContainsKey(NamFld.Text) Then ParNam = GenStrings.RemoveChars(RecDic(NamFld.Text), "<>/\:;=|,*?` ")
                    If ParNam = "" OrElse ParLst.Contains(ParNam) Then ParNam = Guid.NewGuid.ToString.ToUpper
                    Dim ParPln As New Polyline
                    ParPln.SetDatabaseDefaults()
                    For VtxIdx As Integer = 0 To RngPnt.Count - 1
                        ' Each vertex is flattened to 2D with zero bulge and zero widths, so any Z
                        ' in the shapefile is dropped.
                        ParPln.AddVertexAt(VtxIdx, SupExtPoint3d.To2D(RngPnt(VtxIdx)), 0, 0, 0)
                    Next
                    ' The polyline must be in model space and known to the transaction before
                    ' AddPolyline, which opens it by its id.
                    Dim PlnOid As ObjectId = ModSpc.AppendEntity(ParPln)
                    ActTrn.AddNewlyCreatedDBObject(ParPln, True)
                    ' AddPolyline gives Null for fewer than 3 vertices, a name in use or no
                    ' enclosed area; the record is then reported and not counted, while its
                    ' polyline remains in model space.
                    If Parcels.AddPolyline(ParNam, PlnOid, "").IsNull Then
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Record " & RecIdx & " Failed To Produce Parcel !!!", True)
                        Continue For
                    End If
                    ' Every field of the record is stored on the boundary under the default
                    ' application name.
                    Parcels.SetExtended(ParNam, RecDic, Nothing)
                    ParLst.Add(ParNam) : ParCnt += 1
                Next
                ' One commit covers all records, so an exception before it leaves the drawing
                ' without any of them.
                ActTrn.Commit()
            End Using
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcels Read: " & ParCnt, True)
        Me.Close()

    End Sub

    Private Sub ShpCls_Click(sender As Object, e As EventArgs) Handles ShpCls.Click

        Me.Close()

    End Sub

End Class
