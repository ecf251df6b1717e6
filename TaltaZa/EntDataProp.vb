Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Dialog of the EntDatPrp command: the entity data of one picked object, one row per field of
''' each data table it carries, with the values editable and written back on Accept.
''' </summary>
Public Class EntDataProp
    Private PrpOid As ObjectId = ObjectId.Null

    ''' <summary>
    ''' Writes every row whose value was changed back to its table on the picked object; the
    ''' Handle field is shown but never written.
    ''' </summary>
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If PrpOid.IsNull Then Exit Sub
        ' * Changed values gathered per table key (kept in the row's Tag)
        Dim TblDic As New Dictionary(Of String, Dictionary(Of String, String))
        For Each DatRow As DataGridViewRow In DatGrd.Rows
            Dim DatVal As String = CStr(If(DatRow.Cells("ValCol").Value, ""))
            If DatVal = CStr(DatRow.Cells("ValCol").Tag) Then Continue For
            Dim DatKey As String = CStr(DatRow.Tag)
            If Not TblDic.ContainsKey(DatKey) Then TblDic.Add(DatKey, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
            TblDic(DatKey)(CStr(DatRow.Cells("FldCol").Value)) = DatVal
        Next
        Dim ModCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each TblVal As KeyValuePair(Of String, Dictionary(Of String, String)) In TblDic
                EntityData.SetDataDict(PrpOid, TblVal.Key, TblVal.Value)
                ModCnt += TblVal.Value.Count
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of (" & ModCnt & ") Fields Modified.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)
        If Not System.Diagnostics.Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        KeyPreview = True
    End Sub

    ''' <summary>
    ''' Hides the dialog for the pick and lists the picked object's fields; an object without data
    ''' leaves the list empty.
    ''' </summary>
    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        FormHide(ActEdt, Me, False)
        Dim SelOpt As New PromptEntityOptions(vbLf & "DS> Select Object:")
        Dim SelRes As PromptEntityResult = ActEdt.GetEntity(SelOpt)
        If SelRes.Status = PromptStatus.OK Then
            PrpOid = SelRes.ObjectId
            DatGrd.Rows.Clear()
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                For Each DatKey As String In EntityData.TableList(PrpOid)
                    For Each DatVal As KeyValuePair(Of String, String) In EntityData.GetDataDict(PrpOid, DatKey)
                        Dim RowIdx As Integer = DatGrd.Rows.Add(DatVal.Key, DatVal.Value)
                        ' * The table key and the first value mark what Accept has to write
                        DatGrd.Rows(RowIdx).Tag = DatKey
                        DatGrd.Rows(RowIdx).Cells("ValCol").Tag = DatVal.Value
                        DatGrd.Rows(RowIdx).ReadOnly = DatVal.Key.Equals("Handle", StringComparison.OrdinalIgnoreCase)
                    Next
                Next
                ActTrn.Commit()
            End Using
            If DatGrd.Rows.Count = 0 Then EchoString(ActEdt, "DS> Object has no entity data !!!", True)
        End If
        FormShow(ActEdt, Me, False)
    End Sub

End Class
