Imports DotNetSupp
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Strata columns in 2D: the drawing's boreholes side by side from a picked point, each a column
''' of boxes (one per stratum, in its strata file colour, labelled with its code) under the
''' borehole tag. The picked point stands at the highest ground elevation, so the columns line up
''' by elevation; the vertical scale stretches them.
''' </summary>
Partial Public Class GeoBoreColumns

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "GeoBorCol"

    ''' <summary>Add a text to a block table record</summary>
    Private Sub AddText(CurBtr As BlockTableRecord, TxtPnt As Point3d, TxtStr As String, TxtHgt As Double)
        Dim NewTxt As New DBText With {.Position = TxtPnt, .TextString = TxtStr, .Height = TxtHgt}
        CurBtr.AppendEntity(NewTxt)
        CurBtr.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(NewTxt, True)
    End Sub

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim WidVal As Double, SclVal As Double
        If Not GeoBoreholes.ReadNum(ColWid.Text, WidVal) OrElse WidVal <= 0 OrElse Not GeoBoreholes.ReadNum(VerScl.Text, SclVal) OrElse SclVal <= 0 Then
            EchoString(ActEdt, "DS> Column Width and Vertical Scale must be above zero !", True)
            Exit Sub
        End If
        Dim PntOpt As New PromptPointOptions(vbCrLf & "DS> Pick Top Left of Columns:")
        Dim PntRes As PromptPointResult = ActEdt.GetPoint(PntOpt)
        If PntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim BasPnt As Point3d = PntRes.Value
        Dim ColCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim LogLst As List(Of BoreLog) = GeoBoreholes.GetAll()
            If LogLst.Count = 0 Then
                EchoString(ActEdt, "DS> No Boreholes Found !", True)
                Exit Sub
            End If
            Dim StrCol As Dictionary(Of String, Short) = GeoBoreholes.StrataColors()
            Dim MdlSpc As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            Dim TxtHgt As Double = TextSize(ActEdt)
            Dim TopElv As Double = LogLst.Max(Function(BorLog) BorLog.Location.Z)
            ' * Y of an elevation: down from the picked point by the scaled drop below the highest ground
            Dim ElvY As Func(Of Double, Double) = Function(ElvVal) BasPnt.Y - (TopElv - ElvVal) * SclVal
            For Each BorLog As BoreLog In LogLst
                Dim ColX As Double = BasPnt.X + ColCnt * WidVal * 3
                AddText(MdlSpc, New Point3d(ColX, ElvY(BorLog.Location.Z) + TxtHgt * 0.5, 0), BorLog.Tag, TxtHgt)
                For Each CurStr As BoreLog.Stratum In BorLog.Strata
                    Dim TopY As Double = ElvY(BorLog.Elevation(CurStr.TopDep)), BotY As Double = ElvY(BorLog.Elevation(CurStr.BotDep))
                    Dim BoxPln As Polyline = SupExtBlockRec.AddLwPolyline(MdlSpc, New List(Of Point3d) From {
                        New Point3d(ColX, TopY, 0), New Point3d(ColX + WidVal, TopY, 0), New Point3d(ColX + WidVal, BotY, 0), New Point3d(ColX, BotY, 0)}, Nothing)
                    BoxPln.Closed = True
                    If StrCol.ContainsKey(CurStr.StrCod) Then BoxPln.ColorIndex = StrCol(CurStr.StrCod)
                    AddText(MdlSpc, New Point3d(ColX + WidVal * 1.1, (TopY + BotY) / 2, 0), CurStr.StrCod, TxtHgt)
                Next
                ColCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & ColCnt.ToString & " Strata Columns Drawn.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ColWid", ColWid.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "VerScl", VerScl.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)
        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text
        ' Set Option Variables
        ColWid.Text = RegGetValue("TaltaZa", ObjKey, "ColWid", "2")
        VerScl.Text = RegGetValue("TaltaZa", ObjKey, "VerScl", "1")
    End Sub

End Class
