Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Survey points from a point shapefile: one point per record at its shape's point, the
''' number, description and elevation read from the fields chosen (the elevation from the
''' shape's Z when no field is chosen). Records whose number is missing or taken get the next
''' free number from the first point number on.
''' </summary>
Partial Public Class PntShapeRead

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "PntShpRed"
    ''' <summary>Entry of the field lists for no field</summary>
    Const NonFld As String = "(None)"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim PntCnt As Integer = 0
        Using ShpDat As New ShapeFile
            ShpDat.Open(ShpFil.Text)
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim NumLst As New HashSet(Of String)(Points.GetAll.Select(Function(CurPnt) CurPnt.Point), StringComparer.OrdinalIgnoreCase)
                Dim PtsNum As Integer = GenStrings.ToInteger(BegNum.Text)
                Dim SrvLst As New List(Of SurveyPoint)
                For RecIdx As Integer = 0 To ShpDat.Count - 1
                    Dim RecDic As Dictionary(Of String, String) = ShpDat.ReadData(RecIdx)
                    Dim SrvPnt As New SurveyPoint
                    SrvPnt.Location = ShpDat.ReadPoint(RecIdx)
                    If RecDic.ContainsKey(NumFld.Text) Then SrvPnt.Point = RecDic(NumFld.Text).Trim
                    ' * A missing or taken number gives way to the next free one
                    If GenStrings.IsInvalid(SrvPnt.Point) OrElse NumLst.Contains(SrvPnt.Point) Then
                        Do While NumLst.Contains(PtsNum.ToString) : PtsNum += 1 : Loop
                        SrvPnt.Point = PtsNum.ToString
                    End If
                    NumLst.Add(SrvPnt.Point)
                    If RecDic.ContainsKey(DesFld.Text) Then SrvPnt.RawDescription = RecDic(DesFld.Text).Trim
                    SrvPnt.FullDescription = SrvPnt.RawDescription
                    If RecDic.ContainsKey(ElvFld.Text) AndAlso IsNumeric(RecDic(ElvFld.Text)) Then SrvPnt.Elevation = CDbl(RecDic(ElvFld.Text))
                    SrvLst.Add(SrvPnt)
                Next
                PntCnt = Points.Add(SrvLst, False, PntGrp.Text).Count
                ActTrn.Commit()
            End Using
        End Using
        EchoString(ActEdt, "DS> (" & PntCnt & ") Points Read from " & Path.GetFileName(ShpFil.Text) & ".", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilSel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FilSel.Click
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Shapefiles (*.shp)|*.shp"
            OpnDlg.InitialDirectory = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ShpFol", ""))
            If OpnDlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ' * Only point shapefiles hold survey points
            Using ShpDat As New ShapeFile
                ShpDat.Open(OpnDlg.FileName)
                If ShpDat.FileCode Mod 10 <> 1 Then
                    EchoString(ActEdt, "DS> " & Path.GetFileName(OpnDlg.FileName) & " Holds No Points !!!", True)
                    Exit Sub
                End If
                ShpFil.Text = OpnDlg.FileName
                For Each FldCmb As ComboBox In {NumFld, DesFld, ElvFld}
                    FldCmb.Items.Clear()
                    FldCmb.Items.Add(NonFld)
                    FldCmb.Items.AddRange(ShpDat.FieldList.Select(Function(CurFld) CurFld.FldNam).ToArray)
                    FldCmb.SelectedIndex = 0
                Next
            End Using
            GenRegistry.RegPutValue("TaltaZa", ObjKey, "ShpFol", Path.GetDirectoryName(OpnDlg.FileName))
            Accept.Enabled = True
        End Using
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            BegNum.Text = Points.GetNext.ToString
            PntGrp.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        ' * Nothing to read until a shapefile is chosen
        Accept.Enabled = False
    End Sub

#End Region ' AutoCAD Procedures

End Class
