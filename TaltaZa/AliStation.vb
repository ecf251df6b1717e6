' Accept walks the stations from AliCmdUtils.Stations and calls Alignments.PointAt twice at each,
' at minus and plus half the tick length, to get the tick ends. A line joins the two ends, and an
' MText label sits at the left end, rotated along the tick so that it points away from the
' alignment. Its height is taken from the editor's text size. Everything goes into model space,
' opened for write, within one transaction that is committed after the loop.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Stations a centreline: at its start, every interval and its end, a tick square to the
''' alignment and the station (AliStaFmt) written along the tick on the left.
''' </summary>
Partial Public Class AliStation

#Region " Class Members "

    Dim ObjKey As String = "AliStaCen"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim IntDst As Double = ToDouble(IntVal.Text)
        ' The sign of the entered length does not matter. A zero length passes the check, and both
        ' tick ends then fall on the centreline point.
        Dim TikDst As Double = Math.Abs(ToDouble(TikLen.Text))
        If AliLst.SelectedIndex = -1 OrElse IntDst <= 0 Then
            EchoString(ActEdt, "DS> Choose an alignment and give an interval", True)
            Exit Sub
        End If
        Dim StaCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            For Each StaVal As Double In AliCmdUtils.Stations(AliInf, IntDst)
                Dim LftPnt As Point3d, RgtPnt As Point3d
                ' A negative offset is to the left, because PointAt turns the direction clockwise
                ' for the right. Heading east with a tick of 2, the right vector is (0,-1), so
                ' LftPnt lies 1 north and RgtPnt 1 south.
                Alignments.PointAt(AliInf, StaVal, -TikDst / 2, LftPnt)
                Alignments.PointAt(AliInf, StaVal, TikDst / 2, RgtPnt)
                AddLine(CurBtr, RgtPnt, LftPnt)
                ' * The text reads from the tick's left end outwards
                Dim TikVec As Vector3d = RgtPnt.GetVectorTo(LftPnt)
                ' In that eastbound case TikVec is (0,2), so Atan2 gives π/2. With MiddleLeft
                ' attachment at LftPnt, the label starts at the tick's north end and runs north.
                Dim TxtOid As ObjectId = AddMtext(CurBtr, LftPnt, Math.Atan2(TikVec.Y, TikVec.X), AttachmentPoint.MiddleLeft, AliCmdUtils.StaText(StaVal))
                ' The text height is set after creation, by reopening the new MText for write in
                ' the same transaction.
                CType(TxtOid.GetObject(OpenMode.ForWrite), MText).TextHeight = TextSize(ActEdt)
                StaCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Stations: " & StaCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TikLen", TikLen.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        IntVal.Text = RegGetValue("TaltaZa", ObjKey, "IntVal", "100.0")
        ' The defaults are an interval of 100.0 and a tick of 2.0 when nothing is stored.
        TikLen.Text = RegGetValue("TaltaZa", ObjKey, "TikLen", "2.0")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
