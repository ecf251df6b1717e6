Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Palette of the EntDatFlt command: the entity data of a picked object, one row per field.
''' </summary>
Public Class EntDataFloat

    ''' <summary>
    ''' Picks an object and lists the fields of every data table it carries; an object without data
    ''' leaves the list empty.
    ''' </summary>
    Private Sub ObjSel_Click(sender As Object, e As EventArgs) Handles ObjSel.Click
        If Application.DocumentManager.Count <= 0 Then Exit Sub
        Dim SelOpt As New PromptEntityOptions(vbLf & "DS> Select Object:")
        ' * The palette is modeless, so the document is locked for the transaction
        Using DocLck As DocumentLock = ActDoc.LockDocument
            Dim SelRes As PromptEntityResult = ActEdt.GetEntity(SelOpt)
            If SelRes.Status <> PromptStatus.OK Then Exit Sub
            DatGrd.Rows.Clear()
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                For Each DatKey As String In EntityData.TableList(SelRes.ObjectId)
                    For Each DatVal As KeyValuePair(Of String, String) In EntityData.GetDataDict(SelRes.ObjectId, DatKey)
                        DatGrd.Rows.Add(DatVal.Key, DatVal.Value)
                    Next
                Next
                ActTrn.Commit()
            End Using
            If DatGrd.Rows.Count = 0 Then EchoString(ActEdt, "DS> Object has no entity data !!!", True)
        End Using
    End Sub

End Class
