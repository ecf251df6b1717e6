' Writes survey points to a PointZ shapefile. Loading the form fills the point list with an
' every-point entry followed by the drawing's point group names, and keeps Accept off. Choosing a
' file name in FilSel_Click turns Accept on. Accept_Click then reads the chosen points inside a
' transaction and creates the shapefile. For each point it writes one shape record plus its POINT,
' DESC and ELEV data, then closes the form.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Survey points written to a point shapefile (PointZ): all points of the drawing or those of a
''' point group, each record with its POINT, DESC and ELEV fields.
''' </summary>
Partial Public Class PntShapeWrite

#Region " Class Members "

    ''' <summary>
    ''' Registry key under which the folder of the last chosen shapefile is kept as ShpFol.
    ''' </summary>
    Dim ObjKey As String = "PntShpWrt"
    ''' <summary>Entry of the point list for every point</summary>
    Const AllPts As String = "(All Points)"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim PntLst As List(Of SurveyPoint)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Index 0 is the AllPts entry added first in MainForm_Load; any other entry is a group
            ' name.
            PntLst = If(PntSrc.SelectedIndex = 0, Points.GetAll, Points.GetGroup(PntSrc.Text))
            ActTrn.Commit()
        End Using
        ' With no points, no file is created and the form stays open.
        If PntLst.Count = 0 Then
            EchoString(ActEdt, "DS> No Points to Write !!!", True)
            Exit Sub
        End If
        Using ShpDat As New ShapeFile
            ' Shape type 11 is PointZ, so each location keeps its Z. Since 11 Mod 10 = 1,
            ' PntShapeRead accepts these files as point shapefiles.
            ShpDat.Create(ShpFil.Text, 11)
            ShpDat.AddFields(New List(Of GenDataTable.DataField) From {New GenDataTable.DataField("POINT", "C", 16, 0),
                                                                     New GenDataTable.DataField("DESC", "C", 64, 0),
                                                                     New GenDataTable.DataField("ELEV", "N", 16, AppSupport.AppPntDec)})
            For Each SrvPnt As SurveyPoint In PntLst
                ShpDat.WritePoint(SrvPnt.Location)
                ' The ELEV text uses AppPntDec decimals, matching the field definition; with 3
                ' decimals, 12.3456 is written as "12.346".
                ShpDat.WriteData(New Dictionary(Of String, String) From {{"POINT", SrvPnt.Point}, {"DESC", SrvPnt.RawDescription},
                                                                         {"ELEV", SrvPnt.Elevation.ToString("F" & AppSupport.AppPntDec.ToString)}})
            Next
        End Using
        EchoString(ActEdt, "DS> (" & PntLst.Count & ") Points Written to " & Path.GetFileName(ShpFil.Text) & ".", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilSel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FilSel.Click
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Shapefiles (*.shp)|*.shp"
            SavDlg.InitialDirectory = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ShpFol", ""))
            If SavDlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "ShpFol", Path.GetDirectoryName(SavDlg.FileName))
            ShpFil.Text = SavDlg.FileName
            ' Accept stays off until a target file is named.
            Accept.Enabled = True
        End Using
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        ' Added before the group names so that SelectedIndex 0 always means every point.
        PntSrc.Items.Add(AllPts)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntSrc.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        PntSrc.SelectedIndex = 0
        ' * Nothing to write until a file is named
        Accept.Enabled = False
    End Sub

#End Region ' AutoCAD Procedures

End Class
