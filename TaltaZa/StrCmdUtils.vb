Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports DotNetSupp

''' <summary>
''' Pipe network structure commands: structures are StructRound inserts whose NAME attribute
''' (read by the pipes at their ends) and DSMW_XDATA NAME field hold the structure's name.
''' </summary>
Module StrCmdUtils

    ''' <summary>Rename a structure; a name another structure has is refused</summary>
    Public Sub Rename()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Structure:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Not A Structure !!!")
        ' Passing True accepts only exact BlockReference objects, so derived classes are rejected
        ' at the prompt.
        EntOpt.AddAllowedClass(GetType(BlockReference), True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim StrRef As BlockReference = ActTrn.GetObject(EntRes.ObjectId, OpenMode.ForRead)
            Dim XdaBuf As ResultBuffer = StrRef.GetXDataForApplication("DSMW_UPDATE")
            ' A structure is recognised by DSMW_UPDATE extended data with at least two values;
            ' other block references end the command here without any change.
            If XdaBuf Is Nothing OrElse XdaBuf.AsArray.Length < 2 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Not A Structure !!!", True)
                Exit Sub
            End If
            Dim OldNam As String = ComPipes.StructureGetInfo(StrRef).StrNam
            Dim StrOpt As New PromptStringOptions(vbCrLf & "DS> New Name: ") With {.DefaultValue = OldNam, .AllowSpaces = False}
            Dim StrRes As PromptResult = SupExtEditor.ActEdt.GetString(StrOpt)
            ' Cancelling, a name GenStrings.IsValid rejects, or the unchanged name ends the
            ' command; the transaction is disposed without a commit.
            If StrRes.Status <> PromptStatus.OK OrElse Not GenStrings.IsValid(StrRes.StringResult) OrElse StrRes.StringResult = OldNam Then Exit Sub
            Dim NewNam As String = StrRes.StringResult
            ' * Names stay unique among the drawing's structures
            Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(New SelectionFilter({New TypedValue(DxfCode.Start, "INSERT"), New TypedValue(DxfCode.ExtendedDataRegAppName, "DSMW_XDATA")}))
            ' The filter returns every insert carrying DSMW_XDATA, so the picked structure itself
            ' is among the results.
            If SelRes.Status = PromptStatus.OK Then
                For Each RefOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim OthDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(ActTrn.GetObject(RefOid, OpenMode.ForRead), "DSMW_XDATA")
                    ' The picked structure is skipped, so only another structure holding the same
                    ' NAME value blocks the rename.
                    If RefOid <> StrRef.ObjectId AndAlso OthDic.ContainsKey("NAME") AndAlso OthDic("NAME") = NewNam Then
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Structure Name In Use: " & NewNam, True)
                        Exit Sub
                    End If
                Next
            End If
            ' The reference was opened for read, so it must be upgraded before its attributes and
            ' extended data are written.
            StrRef.UpgradeOpen()
            SupExtBlockRef.SetAttributes(StrRef, New Dictionary(Of String, String) From {{"NAME", NewNam}})
            ' Reading the whole DSMW_XDATA dictionary and writing it back replaces NAME and keeps
            ' the other fields.
            Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(StrRef, "DSMW_XDATA")
            XdaDic("NAME") = NewNam
            SupExtEntity.SetExtended(StrRef, XdaDic, "DSMW_XDATA")
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Structure " & OldNam & " Renamed " & NewNam, True)
            ' Both the NAME attribute and the DSMW_XDATA NAME field are saved together only here.
            ActTrn.Commit()
        End Using
    End Sub

End Module
