Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A grid of survey points: rows northward and columns eastward from an origin at the given
''' spacings, all at one elevation, numbered row by row from the first point number.
''' </summary>
Partial Public Class PntAddGrid

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "PntAddGrd"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    ''' <summary>
    ''' The whole grid is built in memory first, then added in a single call inside one transaction.
    ''' </summary>
    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim RowCnt As Integer = GenStrings.ToInteger(CntRow.Text)
        Dim ColCnt As Integer = GenStrings.ToInteger(CntCol.Text)
        ' Bad counts are refused before any transaction opens, and the dialog stays open.
        If RowCnt < 1 OrElse ColCnt < 1 Then
            EchoString(ActEdt, "DS> Rows and Columns Must be at Least One !!!", True)
            Exit Sub
        End If
        Dim PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * Only the first number is checked, as PntAddObj does
            Dim PtsNum As Integer = GenStrings.ToInteger(BegNum.Text)
            ' A start of 100 on a 2-by-3 grid uses numbers 100 to 105, but only 100 is looked up
            ' here.
            If Points.GetNumbers.Contains(PtsNum) Then
                EchoString(ActEdt, "DS> Specified Starting Point Exists !!!", True)
                Exit Sub
            End If
            ' X holds the easting and Y the northing, and the one elevation is given to every
            ' point.
            Dim OrgPnt As New Point3d(GenStrings.ToDouble(OrgEas.Text), GenStrings.ToDouble(OrgNor.Text), GenStrings.ToDouble(PntElv.Text))
            Dim SrvLst As New List(Of SurveyPoint)
            For RowIdx As Integer = 0 To RowCnt - 1
                For ColIdx As Integer = 0 To ColCnt - 1
                    Dim SrvPnt As New SurveyPoint
                    SrvPnt.Point = PtsNum.ToString
                    ' With northing spacing 10 and easting spacing 5 from the origin (0,0), row 1,
                    ' column 2 lands at easting 10, northing 10; a negative spacing runs south or
                    ' west.
                    SrvPnt.Location = OrgPnt + New Vector3d(ColIdx * GenStrings.ToDouble(SpcEas.Text), RowIdx * GenStrings.ToDouble(SpcNor.Text), 0)
                    SrvPnt.RawDescription = PntDes.Text
                    SrvPnt.FullDescription = PntDes.Text
                    SrvLst.Add(SrvPnt)
                    ' Numbering runs along each row: from 100 on a 2-by-3 grid, row 0 gets 100 to
                    ' 102 and row 1 gets 103 to 105.
                    PtsNum += 1
                Next
            Next
            ' The count reported is whatever Points.Add returns, which need not equal rows times
            ' columns.
            PntCnt = Points.Add(SrvLst, False, PntGrp.Text).Count
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & PntCnt & ") Grid Points Added.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The spacings, counts and description are saved on every close, Cancel included, but not the
    ''' origin or the elevation.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SpcNor", SpcNor.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SpcEas", SpcEas.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CntRow", CntRow.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CntCol", CntCol.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PntDes", PntDes.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        SpcNor.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "SpcNor", "10.0"))
        SpcEas.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "SpcEas", "10.0"))
        CntRow.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "CntRow", "2"))
        CntCol.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "CntCol", "2"))
        PntDes.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PntDes", ""))
        ' The origin and elevation start at zero each time, since they are never saved.
        OrgNor.Text = "0.0" : OrgEas.Text = "0.0" : PntElv.Text = "0.0"
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The offered start is the drawing's next free number, read inside a transaction.
            BegNum.Text = Points.GetNext.ToString
            PntGrp.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
    End Sub

#End Region ' AutoCAD Procedures

End Class
