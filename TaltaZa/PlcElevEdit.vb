Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' Contour elevations raised or lowered: every chosen contour's elevation is changed by the
''' given amount (negative lowers).
''' </summary>
Public Class PlcElevEdit

    ''' <summary>
    ''' Registry key under which this form keeps its last elevation change.
    ''' </summary>
    Private ObjKey As String = "PlcEdtElv"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ' The last change used is restored, or 0 when none is stored.
        ElvChg.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ElvChg", 0.0))
        Me.KeyPreview = True

    End Sub

    Private Sub CntSel_Click(sender As Object, e As EventArgs) Handles CntSel.Click

        ' A zero change is refused before anything is saved or selected.
        If ElvChg.Value = 0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Elevation Change Is Zero !!!", True)
            Exit Sub
        End If
        ' The value is saved before selection, so it is kept even when the selection brings no
        ' contours.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ElvChg", CDbl(ElvChg.Value))
        Dim CntLst As List(Of ObjectId) = PlcCmdUtils.ContourSelect(Me)
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each CntOid As ObjectId In CntLst
                Dim CntPln As Polyline = ActTrn.GetObject(CntOid, OpenMode.ForWrite)
                ' Each selected polyline's elevation shifts by the amount: 120.5 with a change of
                ' -0.5 becomes 120.0.
                CntPln.Elevation += CDbl(ElvChg.Value)
            Next
            ActTrn.Commit()
        End Using
        ' The count is that of the selection, echoed together with the amount.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Contour Elevations Changed: " & CntLst.Count & " By " & ElvChg.Value.ToString, True)

    End Sub

    Private Sub CntCls_Click(sender As Object, e As EventArgs) Handles CntCls.Click

        Me.Close()

    End Sub

End Class
