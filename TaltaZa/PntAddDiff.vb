' Adds one survey point offset from an existing point by the east, north and elevation differences
' typed into the form. Loading fills in the suggested next number, the group list and the last
' description. Accept checks both numbers against the drawing's points, then adds the point and
' commits in one transaction before closing. The description is kept in the registry between uses.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' One survey point by coordinate differences from an existing point: the new point lies the
''' given north, east and elevation differences away from the point named.
''' </summary>
Partial Public Class PntAddDiff

#Region " Class Members "

    Dim ObjKey As String = "PntAddDif"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AllPnt As List(Of SurveyPoint) = Points.GetAll
            ' * The base point must exist and the new number must be free; the dialog stays open otherwise
            Dim BasSrv As SurveyPoint = AllPnt.FirstOrDefault(Function(CurPnt) String.Equals(CurPnt.Point, BasPnt.Text.Trim, StringComparison.OrdinalIgnoreCase))
            ' Point names are matched trimmed and ignoring case; on a miss the transaction is
            ' disposed uncommitted and the form stays open for correction.
            If BasSrv Is Nothing Then
                EchoString(ActEdt, "DS> From Point " & BasPnt.Text.Trim & " Not Found !!!", True)
                Exit Sub
            End If
            ' The clash test also ignores case, so "a1" is refused when "A1" exists.
            If GenStrings.IsInvalid(PntNum.Text) OrElse AllPnt.Any(Function(CurPnt) String.Equals(CurPnt.Point, PntNum.Text.Trim, StringComparison.OrdinalIgnoreCase)) Then
                EchoString(ActEdt, "DS> Point Number Missing or Exists !!!", True)
                Exit Sub
            End If
            Dim SrvPnt As New SurveyPoint
            SrvPnt.Point = PntNum.Text.Trim
            ' X is east and Y is north: a base at (100,200,10) with east 5, north -3 and elevation
            ' 1.5 gives (105,197,11.5).
            SrvPnt.Location = BasSrv.Location + New Vector3d(GenStrings.ToDouble(DifEas.Text), GenStrings.ToDouble(DifNor.Text), GenStrings.ToDouble(DifElv.Text))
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
        ' Runs on every close, Cancel included, so the description typed last is offered again
        ' when the form next loads.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PntDes", PntDes.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        PntDes.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PntDes", ""))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The next number and the group names are read inside an open transaction, which is
            ' committed even though nothing is written.
            PntNum.Text = Points.GetNext.ToString
            PntGrp.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
    End Sub

#End Region ' AutoCAD Procedures

End Class
