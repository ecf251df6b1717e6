Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Contours layered by index: of the chosen contours, those on a whole multiple of the index
''' interval go to the index layer, the others to the intermediate layer. The layers are the
''' major and minor layers PlcSetElv uses.
''' </summary>
Public Class PlcIndexLayer

    ''' <summary>
    ''' Registry key for this form's own setting, the index interval; the two layer names are kept
    ''' under the PlcSetElv key instead.
    ''' </summary>
    Private ObjKey As String = "PlcLayInd"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' With nothing saved, the interval is five times PlcSetElv's PrcInt, which itself defaults
        ' to 2.0, so the field shows 10.
        IndInt.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IndInt", 5 * CDbl(GenRegistry.RegGetValue("TaltaZa", "PlcSetElv", "PrcInt", 2.0))))
        ' The layer names are read from PlcSetElv's keys and written back to those same keys on
        ' selection, so a change here also changes what that command finds.
        LayInd.Text = GenRegistry.RegGetValue("TaltaZa", "PlcSetElv", "LayMaj", "CONTMAJ")
        LayInt.Text = GenRegistry.RegGetValue("TaltaZa", "PlcSetElv", "LayMin", "CONTMIN")
        ' KeyPreview lets the form see Escape before the focused control does, so MainForm_KeyDown
        ' can close it.
        Me.KeyPreview = True

    End Sub

    Private Sub CntSel_Click(sender As Object, e As EventArgs) Handles CntSel.Click

        ' This check runs before anything is saved or selected, so a rejected entry leaves both
        ' the registry and the drawing untouched.
        If IndInt.Value <= 0 OrElse Not GenStrings.IsValid(LayInd.Text) OrElse Not GenStrings.IsValid(LayInt.Text) Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Index Interval And Both Layers Needed !!!", True)
            Exit Sub
        End If
        ' The settings are saved before selection, so they persist even when nothing gets chosen.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IndInt", CDbl(IndInt.Value))
        GenRegistry.RegPutValue("TaltaZa", "PlcSetElv", "LayMaj", LayInd.Text)
        GenRegistry.RegPutValue("TaltaZa", "PlcSetElv", "LayMin", LayInt.Text)
        Dim CntLst As List(Of ObjectId) = PlcCmdUtils.ContourSelect(Me)
        Dim IndCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            ' Both layer ids are fetched once, before the loop, and reused for every contour.
            Dim IndOid As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, LayInd.Text, -1)
            Dim IntOid As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, LayInt.Text, -1)
            For Each CntOid As ObjectId In CntLst
                ' Each contour is opened for write at once, since every chosen contour gets one of
                ' the two layers.
                Dim CntPln As Polyline = ActTrn.GetObject(CntOid, OpenMode.ForWrite)
                ' With an interval of 10, a contour at 30 goes to the index layer and one at 32 to
                ' the intermediate layer.
                If PlcCmdUtils.OnInterval(CntPln.Elevation, CDbl(IndInt.Value)) Then
                    CntPln.LayerId = IndOid : IndCnt += 1
                Else
                    CntPln.LayerId = IntOid
                End If
            Next
            ' Without the commit, disposing the transaction would roll back every layer change
            ' together.
            ActTrn.Commit()
        End Using
        ' The intermediate count is the total less the index count: 12 chosen with 3 index
        ' contours reports 9.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Index Contours: " & IndCnt & "  Intermediate: " & (CntLst.Count - IndCnt), True)

    End Sub

    Private Sub CntCls_Click(sender As Object, e As EventArgs) Handles CntCls.Click

        Me.Close()

    End Sub

End Class
