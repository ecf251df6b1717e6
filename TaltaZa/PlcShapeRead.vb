Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Contours read from a line or polygon shapefile: each part of a record becomes a contour
''' polyline on the contour layer at the elevation held in the chosen field (at its points' Z
''' when no field is chosen).
''' </summary>
Public Class PlcShapeRead

    ''' <summary>
    ''' Registry key under which the contour layer name is saved.
    ''' </summary>
    Private ObjKey As String = "PlcShpRed"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' The default layer is CONTOURS when no name has been saved.
        CntLay.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "CntLay", "CONTOURS")
        Me.KeyPreview = True

    End Sub

    Private Sub ShpBrw_Click(sender As Object, e As EventArgs) Handles ShpBrw.Click

        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Shapefile (*.shp)|*.shp"
            OpnDlg.Title = "Select Contour Shapefile"
            ' Setting ShpFil.Text raises ShpFil_TextChanged, which refills the elevation field
            ' list from the chosen file.
            If OpnDlg.ShowDialog = DialogResult.OK Then ShpFil.Text = OpnDlg.FileName
        End Using

    End Sub

    ''' <summary>
    ''' This runs on every change to the path, typed or browsed; the list is cleared first, so a
    ''' path that does not exist leaves it empty, without even the blank item.
    ''' </summary>
    Private Sub ShpFil_TextChanged(sender As Object, e As EventArgs) Handles ShpFil.TextChanged

        ' * The file's fields offer the elevation; the first blank item takes the points' Z
        ElvFld.Items.Clear()
        If Not File.Exists(ShpFil.Text) Then Exit Sub
        ElvFld.Items.Add("")
        Using CurShp As New ShapeFile
            ' Echoing is turned off only for this field read, not for the read in ShpRed_Click.
            CurShp.EchoCmds = False
            CurShp.Open(ShpFil.Text)
            For Each CurFld As GenDataTable.DataField In CurShp.FieldList : ElvFld.Items.Add(CurFld.FldNam) : Next
        End Using
        ' Index 0 is the blank item, so the default elevation is the points' Z.
        ElvFld.SelectedIndex = 0

    End Sub

    Private Sub ShpRed_Click(sender As Object, e As EventArgs) Handles ShpRed.Click

        ' The file is checked again because the path may have been typed rather than browsed.
        If Not File.Exists(ShpFil.Text) OrElse Not GenStrings.IsValid(CntLay.Text) Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Shapefile And Layer Needed [" & ShpFil.Text & "]", True)
            Exit Sub
        End If
        ' The layer name is saved only after both checks pass.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CntLay", CntLay.Text)
        Dim CntCnt As Integer = 0
        Using CurShp As New ShapeFile
            CurShp.Open(ShpFil.Text)
            ' Point shapefiles are refused before any transaction opens; Exit Sub inside the Using
            ' still disposes the shapefile.
            If CurShp.FileType = ShapeSupport.ShapeType.Point OrElse CurShp.FileType = ShapeSupport.ShapeType.PointZ OrElse CurShp.FileType = ShapeSupport.ShapeType.PointM Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Shapefile Holds No Lines !!!", True)
                Exit Sub
            End If
            ' All contours are added in one transaction, and none appear unless it commits.
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
                Dim LayOid As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, CntLay.Text, -1)
                ' Records are read by index from 0 to Count - 1; one record may yield several
                ' parts, and each part becomes its own polyline.
                For RecIdx As Integer = 0 To CurShp.Count - 1
                    Dim RecDic As Dictionary(Of String, String) = CurShp.ReadData(RecIdx)
                    For Each PrtPnt As List(Of Point3d) In CurShp.ReadPoints(RecIdx)
                        ' A part with fewer than two points cannot make a polyline and is not
                        ' counted.
                        If PrtPnt.Count < 2 Then Continue For
                        ' The first point's Z is the fallback; a chosen field overrides it only
                        ' when the record holds that field.
                        Dim CntElv As Double = PrtPnt(0).Z
                        If ElvFld.Text <> "" AndAlso RecDic.ContainsKey(ElvFld.Text) Then CntElv = GenStrings.ToDouble(RecDic(ElvFld.Text))
                        ' * A ring's repeated end point closes the contour instead
                        Dim IsClo As Boolean = PrtPnt.Count > 3 AndAlso PrtPnt(0).IsEqualTo(PrtPnt.Last)
                        ' A five-point ring whose last point equals its first becomes four
                        ' vertices on a closed polyline; a three-point part A, B, A stays open as
                        ' read because of the Count > 3 test.
                        If IsClo Then PrtPnt.RemoveAt(PrtPnt.Count - 1)
                        Dim CntPln As New Polyline
                        CntPln.SetDatabaseDefaults()
                        For VtxIdx As Integer = 0 To PrtPnt.Count - 1
                            ' The vertices are 2D, so each point's own Z is dropped and only
                            ' Elevation carries the height.
                            CntPln.AddVertexAt(VtxIdx, SupExtPoint3d.To2D(PrtPnt(VtxIdx)), 0, 0, 0)
                        Next
                        CntPln.Closed = IsClo
                        CntPln.Elevation = CntElv
                        CntPln.LayerId = LayOid
                        ' The entity is appended to model space first, then registered with the
                        ' transaction so the transaction owns it.
                        ModSpc.AppendEntity(CntPln)
                        ActTrn.AddNewlyCreatedDBObject(CntPln, True)
                        CntCnt += 1
                    Next
                Next
                ActTrn.Commit()
            End Using
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Contours Read: " & CntCnt, True)
        ' Unlike the contour-selection forms, this form closes once the read is done.
        Me.Close()

    End Sub

    Private Sub ShpCls_Click(sender As Object, e As EventArgs) Handles ShpCls.Click

        Me.Close()

    End Sub

End Class
