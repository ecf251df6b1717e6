Imports System.IO
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Import a GIS map file (shapefile, GPX or KML, as MapFile reads them) into model space on one
''' layer: points as points, lines and polygon rings as polylines (closed when the last point
''' repeats the first; 3D polylines when the heights differ). GPX and KML longitude, latitude
''' are projected into the drawing system.
''' </summary>
Partial Public Class MapImport

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "MapFilImp"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        ' * GPX and KML hold longitude, latitude: they need the drawing system
        Dim GeoFmt As Boolean = Not Path.GetExtension(FilNam.Text).Equals(".shp", StringComparison.OrdinalIgnoreCase)
        If GeoFmt AndAlso Not Project.SystemAssigned Then
            EchoString(ActEdt, "DS> Current Drawing System Not Assigned!", True)
            Exit Sub
        End If

        Dim MapFle As New MapFile
        MapFle.Import(FilNam.Text, False)
        Dim ImpCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            Dim LayOid As ObjectId = LayerAdd(ActDbs, LayNam.Text, -1)
            For Each CurFea As MapFile.Feature In MapFle.Features
                For Each PrtPts As List(Of Point3d) In CurFea.Parts
                    If PrtPts.Count = 0 Then Continue For
                    If GeoFmt Then PrtPts = PrtPts.Select(Function(GeoPnt) Project.FromLatLon(GeoPnt)).ToList
                    Dim NewEnt As Entity
                    If CurFea.Kind = 1 Then
                        Dim NewPnt As New DBPoint
                        NewPnt.Position = PrtPts(0)
                        NewEnt = NewPnt
                    Else
                        ' * A part whose last point repeats its first is closed and loses the duplicate
                        Dim IsCls As Boolean = PrtPts.Count > 2 AndAlso PrtPts(PrtPts.Count - 1).IsEqualTo(PrtPts(0))
                        If IsCls Then PrtPts.RemoveAt(PrtPts.Count - 1)
                        If PrtPts.All(Function(CurPnt) CurPnt.Z = PrtPts(0).Z) Then
                            Dim NewPly As New Polyline
                            For VtxIdx As Integer = 0 To PrtPts.Count - 1
                                NewPly.AddVertexAt(VtxIdx, SupExtPoint3d.To2D(PrtPts(VtxIdx)), 0, 0, 0)
                            Next
                            NewPly.Elevation = PrtPts(0).Z
                            NewPly.Closed = IsCls
                            NewEnt = NewPly
                        Else
                            NewEnt = New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(PrtPts), IsCls)
                        End If
                    End If
                    NewEnt.SetDatabaseDefaults()
                    NewEnt.LayerId = LayOid
                    BlkTbl.AppendEntity(NewEnt)
                    ActTrn.AddNewlyCreatedDBObject(NewEnt, True)
                    ImpCnt += 1
                Next
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & ImpCnt.ToString & " Objects Imported from [" & FilNam.Text & "]", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilNam_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilNam.TextChanged
        ' * A map file of a known type shows its feature count and names the layer
        Accept.Enabled = File.Exists(FilNam.Text) AndAlso ExtContains(MapSupport.MapImportFilters, Path.GetExtension(FilNam.Text))
        If Accept.Enabled Then
            Dim MapFle As New MapFile
            MapFle.Import(FilNam.Text, True)
            FilInf.Text = "(" & MapFle.Count.ToString & ") Features"
            LayNam.Text = Path.GetFileNameWithoutExtension(FilNam.Text)
        End If
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = ExtFilters(MapSupport.MapImportFilters)
            OpnDlg.FileName = FilNam.Text
            OpnDlg.Title = "Import Map File"
            If OpnDlg.ShowDialog = DialogResult.OK Then FilNam.Text = OpnDlg.FileName
        End Using
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilNam", FilNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        FilNam.Text = RegGetValue("TaltaZa", ObjKey, "FilNam", "")

    End Sub

#End Region ' AutoCAD Procedures

End Class
