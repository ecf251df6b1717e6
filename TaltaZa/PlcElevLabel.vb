Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Contour elevation labels: every chosen contour gets its elevation as text at the middle of
''' its length, turned along the contour, on the label layer.
''' </summary>
Public Class PlcElevLabel

    ''' <summary>
    ''' Registry key under which this form keeps its text height and layer.
    ''' </summary>
    Private ObjKey As String = "PlcLabElv"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' With nothing stored, the text height defaults to the editor's text size and the layer to
        ' CONTLABEL.
        TxtHgt.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TxtHgt", SupExtEditor.TextSize(SupExtEditor.ActEdt)))
        LabLay.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LabLay", "CONTLABEL")
        Me.KeyPreview = True

    End Sub

    Private Sub CntSel_Click(sender As Object, e As EventArgs) Handles CntSel.Click

        ' A positive height and a valid layer name are both needed before anything is saved.
        If TxtHgt.Value <= 0 OrElse Not GenStrings.IsValid(LabLay.Text) Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Text Height And Layer Needed !!!", True)
            Exit Sub
        End If
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TxtHgt", CDbl(TxtHgt.Value))
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LabLay", LabLay.Text)
        Dim CntLst As List(Of ObjectId) = PlcCmdUtils.ContourSelect(Me)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Dim LayOid As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, LabLay.Text, -1)
            For Each CntOid As ObjectId In CntLst
                Dim CntPln As Polyline = ActTrn.GetObject(CntOid, OpenMode.ForRead)
                ' * The label sits at half the length, along the contour, kept readable
                Dim MidDis As Double = CntPln.GetDistanceAtParameter(CntPln.EndParam) / 2
                Dim MidPnt As Point3d = CntPln.GetPointAtDist(MidDis)
                ' The tangent at the midpoint gives the direction the text follows.
                Dim DirVec As Vector3d = CntPln.GetFirstDerivative(MidPnt)
                Dim TxtRot As Double = Math.Atan2(DirVec.Y, DirVec.X)
                ' The rotation is folded into -90 to 90 degrees so the text never reads upside
                ' down: a 150-degree tangent gives -30, and -120 gives 60.
                If TxtRot > Math.PI / 2 Then TxtRot -= Math.PI
                If TxtRot < -Math.PI / 2 Then TxtRot += Math.PI
                ' The elevation is shown with up to two decimals: 125.0 prints "125" and 125.456
                ' prints "125.46".
                Dim TxtOid As ObjectId = SupExtBlockRec.AddMtext(ModSpc, MidPnt, TxtRot, AttachmentPoint.MiddleCenter, CntPln.Elevation.ToString("0.##"))
                Dim TxtEnt As MText = ActTrn.GetObject(TxtOid, OpenMode.ForWrite)
                ' Height and layer are set on the new text after it is created.
                TxtEnt.TextHeight = CDbl(TxtHgt.Value)
                TxtEnt.LayerId = LayOid
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Contour Labels Added: " & CntLst.Count, True)

    End Sub

    Private Sub CntCls_Click(sender As Object, e As EventArgs) Handles CntCls.Click

        Me.Close()

    End Sub

End Class
