' The form adds one survey point per Add click and stays open for the next. Form load fills the
' alignment list and the next free point number, both read inside a transaction. Each Add turns
' the station and offset into a plan position with Alignments.PointAt, takes Z from the elevation
' box and passes a one-point list to Points.Add, which returns the points it actually added. The
' description is kept in the registry under ObjKey between sessions.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Adds survey points by station, offset (positive to the right) and elevation on an
''' alignment, one per Add, numbered on from the next free number; the dialog stays open.
''' </summary>
Partial Public Class AliPntAdd

#Region " Class Members "

    ''' <summary>
    ''' Registry subkey under which this form keeps its remembered values.
    ''' </summary>
    Dim ObjKey As String = "AliPntAdd"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub AddPnt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddPnt.Click
        ' SelectedIndex is -1 when no alignment is chosen; both checks run before any transaction
        ' is started.
        If AliLst.SelectedIndex = -1 OrElse PntNum.Text.IsInvalid Then
            EchoString(ActEdt, "DS> Choose an alignment and give a point number", True)
            Exit Sub
        End If
        ' The lookup and the add share one transaction, and only the success path commits it. Each
        ' Exit Sub below leaves the Using block with the transaction uncommitted.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim PntLoc As Point3d
            ' PointAt fails when the name has no curve or when the station lies outside
            ' BegSta..EndSta, allowing 1e-6 of slack. For example, with BegSta 1000 and a 250-long
            ' curve, EndSta is 1250, so station 1260 is refused.
            If Not Alignments.PointAt(AliInf, ToDouble(StaVal.Text), ToDouble(OfsVal.Text), PntLoc) Then
                EchoString(ActEdt, "DS> Station Beyond the Alignment !", True)
                Exit Sub
            End If
            ' X and Y come from the alignment, but the typed elevation replaces the curve's Z that
            ' PointAt gives.
            Dim SurPnt As New SurveyPoint With {.Point = PntNum.Text.Trim, .Location = New Point3d(PntLoc.X, PntLoc.Y, ToDouble(ElvVal.Text)),
                                               .RawDescription = DesVal.Text, .FullDescription = DesVal.Text}
            ' * A number the drawing has already is not added again
            If Points.Add(New List(Of SurveyPoint) From {SurPnt}, True, "").Count = 0 Then
                EchoString(ActEdt, "DS> Point " & SurPnt.Point & " Exists !", True)
                Exit Sub
            End If
            EchoString(ActEdt, "DS> Point: " & SurPnt.Point & "  N: " & AliCmdUtils.OfsText(SurPnt.Northing) & "  E: " & AliCmdUtils.OfsText(SurPnt.Easting) & "  Z: " & AliCmdUtils.OfsText(SurPnt.Elevation), True)
            ' The next number is read after the add and inside the same transaction, so repeated
            ' clicks number on.
            PntNum.Text = Points.GetNext.ToString
            ActTrn.Commit()
        End Using
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DesVal", DesVal.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        DesVal.Text = RegGetValue("TaltaZa", ObjKey, "DesVal", "")
        ' Station, offset and elevation restart at 0.0 on each open; only the description is
        ' restored.
        StaVal.Text = "0.0"
        OfsVal.Text = "0.0"
        ElvVal.Text = "0.0"
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
            PntNum.Text = Points.GetNext.ToString
        End Using
        ' The first alignment is preselected when there is one; an empty list leaves SelectedIndex
        ' at -1, and Add then refuses.
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
