Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Pipe network commands on the 2D parts ComPipes draws: pipes are multilines, structures
''' StructRound inserts, both tagged in their DSMW_UPDATE xdata and described in DSMW_XDATA.
''' </summary>
Module PipCmdUtils

    ''' <summary>
    ''' Connect a pipe to a structure: the pipe's end nearer the structure moves onto it and the
    ''' pipe records the structure as its begin or end structure.
    ''' </summary>
    Public Sub Connect()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim PipOid As ObjectId = PickPart("DS> Select Pipe:", GetType(Mline))
        If PipOid.IsNull Then Exit Sub
        Dim StrOid As ObjectId = PickPart("DS> Select Structure:", GetType(BlockReference))
        If StrOid.IsNull Then Exit Sub
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PipMln As Mline = ActTrn.GetObject(PipOid, OpenMode.ForWrite)
            Dim StrRef As BlockReference = ActTrn.GetObject(StrOid, OpenMode.ForRead)
            Dim StrPnt As Point3d = StrRef.Position
            ' * The nearer end is the one connected; the xdata keeps begin at 2 and end at 3
            Dim LstIdx As Integer = PipMln.NumberOfVertices - 1
            Dim UseBeg As Boolean = SupExtPoint3d.To2D(PipMln.VertexAt(0)).GetDistanceTo(SupExtPoint3d.To2D(StrPnt)) <= SupExtPoint3d.To2D(PipMln.VertexAt(LstIdx)).GetDistanceTo(SupExtPoint3d.To2D(StrPnt))
            Dim VtxIdx As Integer = If(UseBeg, 0, LstIdx)
            PipMln.MoveVertexAt(VtxIdx, New Point3d(StrPnt.X, StrPnt.Y, PipMln.VertexAt(VtxIdx).Z))
            Dim XdaArr As TypedValue() = PipMln.GetXDataForApplication("DSMW_UPDATE").AsArray
            XdaArr(If(UseBeg, 2, 3)) = New TypedValue(DxfCode.ExtendedDataHandle, StrRef.Handle)
            PipMln.XData = New ResultBuffer(XdaArr)
            Dim StrInf As NetStructure = ComPipes.StructureGetInfo(StrRef)
            Dim PipInf As NetPipe = ComPipes.PipeGetInfo(PipMln)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Pipe " & PipInf.PipNam & " " & If(UseBeg, "Begins", "Ends") & " At Structure " & StrInf.StrNam, True)
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Draw the chosen pipes and structures as 3D solids from their plan positions, elevations and
    ''' sizes; solids drawn for them before are replaced.
    ''' </summary>
    Public Sub Draw3DGeom()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Pipes and Structures ...")
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "MLINE,INSERT"), New TypedValue(DxfCode.ExtendedDataRegAppName, "DSMW_UPDATE")}))
        If SelRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PipCnt As Integer = 0, StrCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PrtLst As New List(Of ObjectId)(SelRes.Value.GetObjectIds)
            ComPipes.Remove3D(PrtLst)
            For Each PrtOid As ObjectId In PrtLst
                Dim PrtEnt As Entity = ActTrn.GetObject(PrtOid, OpenMode.ForRead)
                If TypeOf PrtEnt Is Mline Then
                    ' * A pipe needs both of its end structures to be read
                    Try
                        If Not ComPipes.PipeAdd3D(ComPipes.PipeGetInfo(PrtEnt), Draw3dMode.UseSol).IsNull Then PipCnt += 1
                    Catch ex As Exception
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Pipe (" & PrtEnt.Handle.ToString & ") Not Connected At Both Ends !!!", True)
                    End Try
                ElseIf TypeOf PrtEnt Is BlockReference Then
                    If Not ComPipes.StructureAdd3D(ComPipes.StructureGetInfo(PrtEnt), Draw3dMode.UseSol).IsNull Then StrCnt += 1
                End If
            Next
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Solids Drawn: (" & PipCnt & ") Pipes, (" & StrCnt & ") Structures", True)
    End Sub

    ''' <summary>
    ''' List a pipe segment's properties: name, end structures, plan length, size, inverts, slope
    ''' and material.
    ''' </summary>
    Public Sub SegmentProps()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")
        Dim PipOid As ObjectId = PickPart("DS> Select Pipe:", GetType(Mline))
        If PipOid.IsNull Then Exit Sub
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PipInf As NetPipe = ComPipes.PipeGetInfo(ActTrn.GetObject(PipOid, OpenMode.ForRead))
            Dim PipLen As Double = PipInf.BegPnt.GetDistanceTo(PipInf.EndPnt)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Pipe: " & PipInf.PipNam & "  " & PipInf.PipDes, True)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> From: " & PipInf.BegStr & "  To: " & PipInf.EndStr, True)
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Length: " & PipLen.ToString("0.000") & "  Size: " & PipInf.PipSiz.ToString("0.000") & "  Type: " & PipInf.TypNam & "  Material: " & PipInf.PipMat, True)
            ' * Slope falls from begin to end, in percent of the plan length
            Dim PipSlp As String = If(PipLen > 0, ((PipInf.BegElv - PipInf.EndElv) / PipLen * 100).ToString("0.00") & "%", "-")
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Inverts: " & PipInf.BegElv.ToString("0.000") & " / " & PipInf.EndElv.ToString("0.000") & "  Slope: " & PipSlp, True)
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>Pick one network part of a type carrying DSMW_UPDATE xdata; Null when cancelled or not a part</summary>
    Private Function PickPart(PrmTxt As String, PrtTyp As Type) As ObjectId
        Dim EntOpt As New PromptEntityOptions(vbCrLf & PrmTxt)
        EntOpt.SetRejectMessage(vbCrLf & "DS> Not A Network Part !!!")
        EntOpt.AddAllowedClass(PrtTyp, True)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Return ObjectId.Null
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PrtEnt As Entity = ActTrn.GetObject(EntRes.ObjectId, OpenMode.ForRead)
            Dim XdaBuf As ResultBuffer = PrtEnt.GetXDataForApplication("DSMW_UPDATE")
            ActTrn.Commit()
            If XdaBuf Is Nothing OrElse XdaBuf.AsArray.Length < 2 Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Not A Network Part !!!", True)
                Return ObjectId.Null
            End If
        End Using
        Return EntRes.ObjectId
    End Function

End Module
