Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Draws slope (hachure) lines between a top and a bottom line: at every spacing along the top
''' line a line runs square to the top line until it meets the bottom line, long and short ones
''' alternating (the short ones a percentage of the long).
''' </summary>
Partial Public Class DrwSlopeLines

#Region " Class Members "

    Dim TopOid As ObjectId = ObjectId.Null
    Dim BotOid As ObjectId = ObjectId.Null
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "DrwSlpLin"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim SpcDst As Double = Math.Abs(ToDouble(SpcVal.Text))
        Dim ShtFac As Double = ToDouble(ShtPct.Text) / 100
        If SpcDst = 0 OrElse TopOid.IsNull OrElse BotOid.IsNull Then
            EchoString(ActEdt, "DS> Select a top and a bottom line and give a spacing", True)
            Exit Sub
        End If

        Dim LinCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim TopCrv As Curve = TopOid.GetObject(OpenMode.ForRead)
            Dim BotCrv As Curve = BotOid.GetObject(OpenMode.ForRead)
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            Dim TopLen As Double = TopCrv.GetDistanceAtParameter(TopCrv.EndParam)
            ' * A ray longer than both lines together reaches the bottom line wherever it is
            Dim RayLen As Double = TopLen + BotCrv.GetDistanceAtParameter(BotCrv.EndParam) + ExtMath.Distance(TopCrv.StartPoint, BotCrv.StartPoint, False)
            Dim CurIdx As Integer = 0
            For CurDst As Double = 0 To TopLen + 0.000001 Step SpcDst
                Dim TopPnt As Point3d = TopCrv.GetPointAtDist(Math.Min(CurDst, TopLen))
                Dim TanVec As Vector3d = TopCrv.GetFirstDerivative(TopPnt)
                Dim PrpVec As Vector3d = New Vector3d(-TanVec.Y, TanVec.X, 0).GetNormal
                ' * Square to the top line, on the side of the bottom line
                Dim NeaPnt As Point3d = BotCrv.GetClosestPointTo(TopPnt, False)
                If (NeaPnt - TopPnt).DotProduct(PrpVec) < 0 Then PrpVec = PrpVec.Negate
                Dim IntPnt As Point3d
                Dim IntFnd As Boolean = False
                Using RayLin As New Line(TopPnt, TopPnt + PrpVec * RayLen)
                    Dim IntCol As New Point3dCollection
                    RayLin.IntersectWith(BotCrv, Intersect.OnBothOperands, IntCol, IntPtr.Zero, IntPtr.Zero)
                    For Each ColPnt As Point3d In IntCol
                        If Not IntFnd OrElse TopPnt.DistanceTo(ColPnt) < TopPnt.DistanceTo(IntPnt) Then IntPnt = ColPnt
                        IntFnd = True
                    Next
                End Using
                ' * Where the square misses the bottom line no line is drawn
                If IntFnd AndAlso TopPnt.DistanceTo(IntPnt) > 0.000001 Then
                    If CurIdx Mod 2 = 0 Then
                        AddLine(CurBtr, TopPnt, IntPnt)
                    Else
                        AddLine(CurBtr, TopPnt, TopPnt + (IntPnt - TopPnt) * ShtFac)
                    End If
                    LinCnt += 1
                End If
                CurIdx += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Slope lines: " & LinCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SpcVal", SpcVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ShtPct", ShtPct.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        SpcVal.Text = RegGetValue("TaltaZa", ObjKey, "SpcVal", "2.0")
        ShtPct.Text = RegGetValue("TaltaZa", ObjKey, "ShtPct", "50")
    End Sub

    Private Sub SelTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelTop.Click
        TopOid = PickCurve("DS> Select top line:", TopOid, TopStr)
    End Sub

    Private Sub SelBot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelBot.Click
        BotOid = PickCurve("DS> Select bottom line:", BotOid, BotStr)
    End Sub

    ''' <summary>
    ''' Picks a curve with the dialog hidden; a cancelled or non-curve pick keeps the old one.
    ''' </summary>
    Private Function PickCurve(PrmStr As String, OldOid As ObjectId, ResLbl As System.Windows.Forms.Label) As ObjectId
        PickCurve = OldOid
        FormHide(ActEdt, Me, False)
        Dim EntRes As Bricscad.EditorInput.PromptEntityResult = ActEdt.GetEntity(vbCrLf & PrmStr)
        If EntRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                If TypeOf EntRes.ObjectId.GetObject(OpenMode.ForRead) Is Curve Then
                    PickCurve = EntRes.ObjectId
                    ResLbl.Text = EntRes.ObjectId.ObjectClass.DxfName
                End If
            End Using
        End If
        FormShow(ActEdt, Me, False)
    End Function

#End Region ' AutoCAD Procedures

End Class
