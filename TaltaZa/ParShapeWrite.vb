Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' The drawing's parcels written to a polygon shapefile: one record per parcel with its name,
''' description and area. A curve course is written by points along its arc, one every 10 degrees.
''' </summary>
Public Class ParShapeWrite

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Escape closes the form from any control, because Load sets KeyPreview.
        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        Me.KeyPreview = True

    End Sub

    Private Sub ShpBrw_Click(sender As Object, e As EventArgs) Handles ShpBrw.Click

        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Shapefile (*.shp)|*.shp"
            SavDlg.Title = "Designate Parcel Shapefile"
            If SavDlg.ShowDialog = DialogResult.OK Then ShpFil.Text = SavDlg.FileName
        End Using

    End Sub

    Private Sub ShpWrt_Click(sender As Object, e As EventArgs) Handles ShpWrt.Click

        ' The path text must be valid and its folder must exist; GetFullPath resolves a relative
        ' path against the current directory first.
        If Not GenStrings.IsValid(ShpFil.Text) OrElse Not Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(ShpFil.Text))) Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Output File Not Valid [" & ShpFil.Text & "]", True)
            Exit Sub
        End If
        Dim ParCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Using CurShp As New ShapeFile
                ' The extension is forced to .shp, whatever the user typed.
                CurShp.Create(Path.ChangeExtension(ShpFil.Text, ".shp"), 5)
                ' NAME is text of width 64, DESC text of width 128, and AREA numeric of width 18
                ' with 4 decimals.
                CurShp.AddFields(New List(Of GenDataTable.DataField) From {
                    New GenDataTable.DataField("NAME", "C", 64, 0),
                    New GenDataTable.DataField("DESC", "C", 128, 0),
                    New GenDataTable.DataField("AREA", "N", 18, 4)})
                ' Parcels.List and GetData work inside the open transaction.
                For Each ParNam As String In Parcels.List
                    Dim ParInf As Parcels.ParcelInfo = Parcels.GetData(ParNam, False)
                    ' A parcel whose group holds no boundary polyline writes no record and is not
                    ' counted.
                    If ParInf.PlnObj Is Nothing Then Continue For
                    ' GetData with False returns a copy outside the drawing, and the Using
                    ' disposes that copy.
                    Using ParInf.PlnObj
                        Dim RngPnt As List(Of Point3d) = SupExtEntity.Points(ParInf.PlnObj, New PointParms).Closed(False, 0.0)
                        ' Each record has one part, the boundary ring; WritePoints and WriteData
                        ' are called as a pair, so each parcel's geometry and fields form one
                        ' record.
                        CurShp.WritePoints(New List(Of List(Of Point3d)) From {RngPnt})
                        CurShp.WriteData(New Dictionary(Of String, String) From {
                            {"NAME", ParNam}, {"DESC", Parcels.Description(ParNam)},
                            {"AREA", Math.Abs(ParInf.PlnObj.Area).ToString(Globalization.CultureInfo.InvariantCulture)}})
                    End Using
                    ParCnt += 1
                Next
            End Using
            ActTrn.Commit()
        End Using
        ' The echo shows the path as typed, not with the forced .shp extension.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcels Written: " & ParCnt & " [" & ShpFil.Text & "]", True)
        Me.Close()

    End Sub

    Private Sub ShpCls_Click(sender As Object, e As EventArgs) Handles ShpCls.Click

        Me.Close()

    End Sub

End Class
