Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Overlapping survey points spread apart: the selected points that lie within the spread
''' distance of one another form a cluster, and the labels (attributes) of each member of a
''' cluster are moved the spread distance out from its symbol, each in its own direction around
''' the circle, so the labels no longer cover each other. The points keep their locations.
''' </summary>
Partial Public Class PntEditSpread

#Region " Class Members "

    ''' <summary>The points selected</summary>
    Dim PntLst As New List(Of SurveyPoint)
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "PntEdtSpr"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim SprVal As Double = GenStrings.ToDouble(SprDis.Text)
        If SprVal <= 0 Then
            EchoString(ActEdt, "DS> Spread Distance Must be Positive !!!", True)
            Exit Sub
        End If
        Dim MovCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim RemLst As New List(Of SurveyPoint)(PntLst)
            Do While RemLst.Count > 0
                ' * A cluster: the first point left and those within the distance of it
                Dim FstPnt As SurveyPoint = RemLst(0)
                Dim CluLst As List(Of SurveyPoint) = RemLst.Where(Function(CurPnt) ExtMath.Distance(FstPnt.Location, CurPnt.Location, False) < SprVal).ToList
                RemLst.RemoveAll(Function(CurPnt) CluLst.Contains(CurPnt))
                If CluLst.Count < 2 Then Continue Do
                For CluIdx As Integer = 0 To CluLst.Count - 1
                    Dim MovAng As Double = 2 * Math.PI * CluIdx / CluLst.Count
                    Dim MovMtx As Matrix3d = Matrix3d.Displacement(New Vector3d(SprVal * Math.Cos(MovAng), SprVal * Math.Sin(MovAng), 0))
                    Dim BlkRef As BlockReference = CluLst(CluIdx).ObjectId.GetObject(OpenMode.ForRead)
                    For Each AtrOid As ObjectId In BlkRef.AttributeCollection
                        Dim CurAtr As AttributeReference = AtrOid.GetObject(OpenMode.ForWrite)
                        CurAtr.TransformBy(MovMtx)
                    Next
                    MovCnt += 1
                Next
            Loop
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & MovCnt & ") Point Labels Spread.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub PntSel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PntSel.Click
        FormHide(ActEdt, Me, False)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntLst = Points.SelectPoints("DS> Select Points ...")
            ActTrn.Commit()
        End Using
        PntRes.Text = "(" & PntLst.Count & ") Points Selected"
        Accept.Enabled = PntLst.Count > 0
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SprDis", SprDis.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        SprDis.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "SprDis", "1.0"))
        ' * Nothing to spread until points are selected
        Accept.Enabled = False
    End Sub

#End Region ' AutoCAD Procedures

End Class
