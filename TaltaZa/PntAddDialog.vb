Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' One survey point by its coordinates: number, northing, easting, elevation and description,
''' into a point group when one is named. The number offered is the drawing's next free number.
''' </summary>
Partial Public Class PntAddDialog

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "PntAddSng"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        ' * A point needs a number and both coordinates
        If GenStrings.IsInvalid(PntNum.Text) OrElse Not IsNumeric(PntNor.Text) OrElse Not IsNumeric(PntEas.Text) Then
            EchoString(ActEdt, "DS> Point Number, Northing and Easting are Required !!!", True)
            Exit Sub
        End If
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * The number must be free; the dialog stays open to change it
            If Points.GetAll.Any(Function(CurPnt) String.Equals(CurPnt.Point, PntNum.Text.Trim, StringComparison.OrdinalIgnoreCase)) Then
                EchoString(ActEdt, "DS> Point " & PntNum.Text.Trim & " Exists !!!", True)
                Exit Sub
            End If
            Dim SrvPnt As New SurveyPoint
            SrvPnt.Point = PntNum.Text.Trim
            SrvPnt.Location = New Point3d(GenStrings.ToDouble(PntEas.Text), GenStrings.ToDouble(PntNor.Text), GenStrings.ToDouble(PntElv.Text))
            SrvPnt.RawDescription = PntDes.Text
            SrvPnt.FullDescription = PntDes.Text
            Points.Add(New List(Of SurveyPoint) From {SrvPnt}, False, PntGrp.Text)
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Point " & PntNum.Text.Trim & " Added.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PntDes", PntDes.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        PntDes.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PntDes", ""))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            PntNum.Text = Points.GetNext.ToString
            PntGrp.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
    End Sub

#End Region ' AutoCAD Procedures

End Class
