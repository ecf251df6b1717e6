Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Intermediate contours deleted: of the chosen contours, those whose elevation is not a whole
''' multiple of the index interval are erased, the index contours stay.
''' </summary>
Public Class PlcIntermediate

    Private ObjKey As String = "PlcDelInt"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' * Every fifth contour of the elevation interval is an index contour unless set otherwise
        IndInt.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IndInt", 5 * CDbl(GenRegistry.RegGetValue("TaltaZa", "PlcSetElv", "PrcInt", 2.0))))
        Me.KeyPreview = True

    End Sub

    Private Sub CntSel_Click(sender As Object, e As EventArgs) Handles CntSel.Click

        If IndInt.Value <= 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Index Interval Must Be Above Zero !!!", True)
            Exit Sub
        End If
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IndInt", CDbl(IndInt.Value))
        Dim CntLst As List(Of ObjectId) = PlcCmdUtils.ContourSelect(Me)
        Dim DelCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each CntOid As ObjectId In CntLst
                Dim CntPln As Polyline = ActTrn.GetObject(CntOid, OpenMode.ForRead)
                If Not PlcCmdUtils.OnInterval(CntPln.Elevation, CDbl(IndInt.Value)) Then
                    CntPln.UpgradeOpen() : CntPln.Erase() : DelCnt += 1
                End If
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Intermediate Contours Deleted: " & DelCnt & " Of " & CntLst.Count, True)

    End Sub

    Private Sub CntCls_Click(sender As Object, e As EventArgs) Handles CntCls.Click

        Me.Close()

    End Sub

End Class
