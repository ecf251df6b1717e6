Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports BrxApp = Bricscad.ApplicationServices.Application
Imports BrxDbMgr = Bricscad.DatabaseServices.DatabaseManager
Imports BrxEdt = Bricscad.EditorInput.Editor
Imports BrxEdtCmds = Bricscad.EditorInput.EditorCommands

''' <summary>
''' Commands that carry attribute tables across edits, and that clear, search or mark them on
''' selected objects.
''' </summary>
Public Module EntDataCmds

  ''' <summary>
  ''' Picks one object and two points on it, splits the object at those points, puts each piece in
  ''' model space with a copy of every table the original had, then erases the original. If either
  ''' point prompt is cancelled, the transaction still commits with nothing changed.
  ''' </summary>
  Public Sub Break()
    SetCommandHelp(ActEdt, "")
    '
    Dim PrEntOpt As New PromptEntityOptions(vbLf & "DS> Select Object to Break:")
    PrEntOpt.SetRejectMessage(vbLf & "DS> Selection Error !")
    Dim PrEntRes As PromptEntityResult = ActEdt.GetEntity(PrEntOpt)
    If PrEntRes.Status <> PromptStatus.OK Then Exit Sub
    '
    Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
      ' Model space is opened for write because the split pieces are appended to it.
      Dim BlkTbl As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
      '
      Dim Entt As Entity = PrEntRes.ObjectId.GetObject(OpenMode.ForWrite)
      ' Only curves can be split; anything else gets the message below.
      Dim EntCur As Curve = TryCast(Entt, Curve)
      '
      If EntCur IsNot Nothing Then
        Dim SelOp1 As New PromptPointOptions(vbCrLf & "DS> First Break Point:")
        Dim SelRe1 As PromptPointResult = ActEdt.GetPoint(SelOp1)
        Select SelRe1.Status
          Case PromptStatus.OK
            Dim SelOp2 As New PromptPointOptions(vbCrLf & "DS> Second Break Point:")
            Dim SelRe2 As PromptPointResult = ActEdt.GetPoint(SelOp2)
            Select SelRe2.Status
              Case PromptStatus.OK
                ' Any failure in the split or the copy is reported, and the transaction is abandoned
                ' so nothing is committed.
                Try
                  ' The table names are read before splitting, because the data is copied from the
                  ' original object.
                  Dim BrkLst As List(Of String) = TableList(PrEntRes.ObjectId)
                  '
                  Dim BrkPt1 As Point3d = EntCur.GetClosestPointTo(SelRe1.Value, False)
                  ' Passing False means the curve is not extended, so a pick beside the object is
                  ' pulled onto the object itself. For example, a pick a little off a line lands
                  ' on the nearest point of that line.
                  Dim BrkPt2 As Point3d = EntCur.GetClosestPointTo(SelRe2.Value, False)
                  '
                  Dim BrkPts As New Point3dCollection
                  BrkPts.Add(BrkPt1)
                  ' Two equal points would give a repeated split point, so only one is kept. A
                  ' single point still splits the curve in two.
                  If Not BrkPt1.Equals(BrkPt2) Then BrkPts.Add(BrkPt2)
                  '
                  Dim BrkCrvs As DBObjectCollection = EntCur.GetSplitCurves(BrkPts)
                  ' Every piece must be appended and registered with the transaction before its
                  ' ObjectId can receive table data.
                  If BrkCrvs.Count > 0 Then
                    For Each SubEnt As DBObject In BrkCrvs
                      BlkTbl.AppendEntity(SubEnt)
                      Trans.AddNewlyCreatedDBObject(SubEnt, True)
                      '
                      For Each DatTab As String In BrkLst
                        ' Data is read from the original for each piece, so the copy has to run
                        ' before the erase below.
                        Dim DataDct As Dictionary(Of String, String) = GetDataDict(PrEntRes.ObjectId, DatTab)
                        ' Each piece gets the full table, with the same values, not a share of it.
                        ' For example, a line with a length field of 10 split in two gives two
                        ' pieces that both read 10.
                        SetDataDict(SubEnt.ObjectId, DatTab, DataDct)
                      Next
                    Next
                  End If
                  '
                  EntCur.Erase()
                  EntCur.Dispose()
                Catch ex As Exception
                  EchoString(ActEdt, "DS> " & ex.Message, True)
                  Trans.Abort()
                  Exit Sub
                End Try
              ' A cancelled second point leaves the curve untouched.
              Case Else
            End Select
          Case Else
        End Select
      Else
        EchoString(ActEdt, "DS> Selected object is not linear !!!", True)
      End If
      Trans.Commit()
    End Using
  End Sub

  ''' <summary>
  ''' Copies table data from one picked source object onto every object in a second selection, all
  ''' in one transaction, so the changes are committed together.
  ''' </summary>
  Public Sub Copy()
    SetCommandHelp(ActEdt, "")
    Dim SelOpt As New PromptEntityOptions(vbLf & "DS> Select Source Object:")
    Dim SelRes As PromptEntityResult = ActEdt.GetEntity(SelOpt)
    If SelRes.Status <> PromptStatus.OK Then Exit Sub
    '
    ActEdt.WriteMessage(vbLf & "DS> Select Target Objects ...")
    ' The "*" start filter accepts every entity type.
    Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "*")})
    Dim PrSset As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
    If PrSset.Status <> PromptStatus.OK Then Exit Sub
    '
    Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
      For Each TrgEnt As ObjectId In PrSset.Value.GetObjectIds()
        CopyData(SelRes.ObjectId, TrgEnt)
      Next
      Trans.Commit()
    End Using
  End Sub

  Public Sub Delete()
    ' RegKey names the registry group that holds this command's remembered answer.
    SetCommandHelp(ActEdt, "") : Dim RegKey As String = "EntDatDel"
    '
    ActEdt.WriteMessage(vbLf & "DS> Select Objects ...")
    Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "*")})
    Dim PrSset As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
    If PrSset.Status <> PromptStatus.OK Then Exit Sub
    '
    Dim AlwPmt As New PromptKeywordOptions(vbCrLf & "DS> Remove Field Names:") : AlwPmt.Keywords.Add("Yes") : AlwPmt.Keywords.Add("No")
    ' The last answer is stored in the registry and offered as the default next time.
    AlwPmt.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", RegKey, "RemFld", "No")
    ' Pressing Enter takes the default keyword, which is the answer stored last time.
    Dim AlwRes As PromptResult = ActEdt.GetKeywords(AlwPmt)
    If AlwRes.Status <> PromptStatus.OK Then Exit Sub
    '
    Dim ModCnt As Integer = 0
    ' The answer is saved only after the prompt succeeds, so a cancelled prompt keeps the old
    ' default.
    GenRegistry.RegPutValue("TaltaZa", RegKey, "RemFld", AlwRes.StringResult)
    '
    Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
      For Each ObjId As ObjectId In PrSset.Value.GetObjectIds
        For Each TblNam As String In TableList(ObjId)
          ' The values are read before the branch, so in the No case the current field names are
          ' available to rebuild the table.
          Dim DatDic As Dictionary(Of String, String) = GetDataDict(ObjId, TblNam)
          '
          If AlwRes.StringResult = "Yes" Then
            ' Yes drops the whole table from the object, field names included.
            TableRemove(TblNam, ObjId)
          ElseIf AlwRes.StringResult = "No" Then
            ' Keeps the field names but gives every value an empty string.
            Dim NewDic As New Dictionary(Of String, String)
            For Each KeyVal As KeyValuePair(Of String, String) In DatDic
              NewDic.Add(KeyVal.Key, "")
            Next
            SetDataDict(ObjId, TblNam, NewDic)
          End If
          '
          ModCnt += 1
        Next
      Next
      Trans.Commit()
    End Using
    ' ModCnt goes up once per table handled, not once per object. For example, one object carrying
    ' two tables adds 2.
    EchoString(ActEdt, "DS> Object data modified on " & ModCnt.ToString & " objects.", True)
  End Sub

  ''' <summary>
  ''' Lets the user pick one field of a table, then sets each selected object's elevation from that
  ''' field's value. Objects whose data lacks the field keep their elevation and are not counted.
  ''' </summary>
  Public Sub Elevate()
    SetCommandHelp(ActEdt, "")
    '
    ActEdt.WriteMessage(vbLf & "DS> Select Objects ...")
    Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "*")})
    Dim PrSset As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
    If PrSset.Status <> PromptStatus.OK Then Exit Sub
    '
    Dim ProCnt As Integer = 0
    '
    Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
      Dim BlkTbl As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForRead)
      '
      Dim TabLst As List(Of String) = TableList(ObjectId.Null)
      ' Leaving here ends the Using block without Commit, so the transaction is disposed with
      ' nothing written.
      If TabLst.Count = 0 Then Exit Sub
      Dim DatTab As String = TabLst(0)
      Dim DatLst As List(Of DataColumn) = FieldList(DatTab)
      ' The names are sorted only so the picker shows them in order.
      Dim FldLst As List(Of String) = GenDataTable.Names(DatLst) : FldLst.Sort()
      '
      Dim ElvFld As String = GenSelectMod.SelectItem("Select Elevation Field", FldLst, False)
      ' An empty result means the picker was closed without a choice.
      If String.IsNullOrEmpty(ElvFld) Then Exit Sub
      '
      For Each ObjId As ObjectId In PrSset.Value.GetObjectIds
        Dim Ent As Entity = ObjId.GetObject(OpenMode.ForWrite)
        '
        Dim DatDic As Dictionary(Of String, String) = GetDataDict(ObjId, DatTab)
        '
        If DatDic.ContainsKey(ElvFld) Then
          Dim ElvVal As String = DatDic(ElvFld), NumVal As Double = GenStrings.ToDouble(ElvVal)
          '
          Call SupExtEntity.SetElevation(Ent, NumVal)
          ProCnt += 1
        End If
      Next
      '
      Trans.Commit()
      '
      If ProCnt > 0 Then
        ' When no object carried the field, nothing is echoed.
        EchoString(ActEdt, "DS> Total of (" & ProCnt & ") Objects Elevated.", True)
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Explodes each selected object into its pieces, adds the pieces to model space, copies the
  ''' original's data onto each piece and erases the original.
  ''' </summary>
  Public Sub Explode()
    SetCommandHelp(ActEdt, "")
    ActEdt.WriteMessage(vbLf & "DS> Select Objects to Explode ...")
    '
    Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "*")})
    Dim PrSset As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
    If PrSset.Status <> PromptStatus.OK Then Exit Sub
    '
    Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
      Dim BlkTbl As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
      '
      For Each ObjId As ObjectId In PrSset.Value.GetObjectIds
        Dim ObjEnt As Entity = ObjId.GetObject(OpenMode.ForWrite)
        ' The table names are read before exploding, while the original is still intact.
        Dim ObjLst As List(Of String) = TableList(ObjId)
        Dim ExpSet As New DBObjectCollection
        ' A failure on one object skips it, and the remaining objects still go through.
        Try
          ' Explode fills ExpSet with new objects and leaves the original in place. The original
          ' is erased only at the end of the loop.
          ObjEnt.Explode(ExpSet)
          ' Objects that give no pieces are left as they are and keep their data.
          If ExpSet.Count > 0 Then
            For Each SubEnt As DBObject In ExpSet
              BlkTbl.AppendEntity(SubEnt)
              Trans.AddNewlyCreatedDBObject(SubEnt, True)
              '
              For Each DatTab As String In ObjLst
                Dim DataDic As Dictionary(Of String, String) = GetDataDict(ObjId, DatTab)
                '
                CopyData(ObjId, SubEnt.ObjectId)
              Next
            Next
            ObjEnt.Erase()
          End If
        Catch ex As Exception
          For Each SubEnt As DBObject In ExpSet
            ' Pieces that have no ObjectId were never added to the database, so they are disposed.
            ' Pieces already appended are erased. The original is never erased on this path, so it
            ' keeps its data.
            If SubEnt.ObjectId.IsNull Then SubEnt.Dispose() Else SubEnt.Erase()
          Next
        End Try
      Next
      Trans.Commit()
    End Using
  End Sub

  ''' <summary>
  ''' Asks for a field-name pattern and a value, then looks at every table on every selected object
  ''' and selects the objects that have a matching field and value. The selection is replaced with
  ''' the matches, or a message says none were found.
  ''' </summary>
  Public Sub FindValue()
    SetCommandHelp(ActEdt, "")
    '
    ActEdt.WriteMessage(vbLf & "DS> Select Objects to Evaluate ...")
    Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "*")})
    Dim PrSset As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
    If PrSset.Status <> PromptStatus.OK Then Exit Sub
    '
    Dim FldPmt As New PromptStringOptions(vbCrLf & "DS> Field Name: ") : FldPmt.DefaultValue = "*"
    Dim FldRes As PromptResult = ActEdt.GetString(FldPmt)
    If FldRes.Status <> PromptStatus.OK Then Exit Sub
    '
    Dim ValPmt As New PromptStringOptions(vbCrLf & "DS> Field Value: ") : ValPmt.AllowSpaces = True
    Dim ValRes As PromptResult = ActEdt.GetString(ValPmt)
    If ValRes.Status <> PromptStatus.OK Then Exit Sub
    '
    Dim ObjIds As New List(Of ObjectId)
    '
    Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
      Dim BlkTbl As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
      '
      For Each ObjId As ObjectId In PrSset.Value.GetObjectIds
        Dim ObjLst As List(Of String) = TableList(ObjId)
        For Each TblNam As String In ObjLst
          Dim DatDic As Dictionary(Of String, String) = GetDataDict(ObjId, TblNam)
          '
          If DatDic.Count > 0 Then
            For Each KeyVal As KeyValuePair(Of String, String) In DatDic
              ' The name test uses the VB Like pattern. For example, "ELEV*" accepts "ELEV_TOP",
              ' and the value test finds "ab" inside "CAB".
              Dim FldStr As String = KeyVal.Key, ValStr As String = KeyVal.Value
              '
              If FldStr Like FldRes.StringResult Then
                ' Both the stored value and the typed text are upper-cased, so case is ignored. An
                ' empty value matches every field that passes the name test, since Contains("") is
                ' true.
                If ValStr.ToUpper.Contains(ValRes.StringResult.ToUpper) Then
                  ' An object is added only once, however many of its fields match.
                  If Not ObjIds.Contains(ObjId) Then ObjIds.Add(ObjId)
                End If
              End If
            Next
          End If
        Next
      Next
      Trans.Commit()
    End Using
    '
    If ObjIds.Count > 0 Then
      ' The matched objects become the editor's current selection, ready for a following command.
      SetSelection(ActEdt, ObjIds)
      EchoString(ActEdt, "DS> Total of (" & ObjIds.Count & ") Figures Selected", True)
    Else
      EchoString(ActEdt, "DS> No Qualifying Figures Found !!!", True)
    End If
  End Sub

  ''' <summary>
  ''' Asks whether to mark objects with or without table data, then highlights the qualifying
  ''' objects in the selection and unhighlights the others. The number highlighted is echoed at the
  ''' end.
  ''' </summary>
  Public Sub Highlight()
    SetCommandHelp(ActEdt, "")
    Dim AlwPmt As New PromptKeywordOptions(vbCrLf & "DS> Highlight Objects with Entity Data:") : AlwPmt.Keywords.Add("Absent") : AlwPmt.Keywords.Add("Present")
    AlwPmt.Keywords.Default = "Present"
    Dim AlwRes As PromptResult = ActEdt.GetKeywords(AlwPmt)
    If AlwRes.Status <> PromptStatus.OK Then Exit Sub
    ' The help text is reset again before the selection prompt.
    SetCommandHelp(ActEdt, "")
    ActEdt.WriteMessage(vbLf & "DS> Select Objects to Evaluate ...")
    '
    Dim SelFlt As New SelectionFilter({New TypedValue(DxfCode.Start, "*")})
    Dim PrSset As PromptSelectionResult = ActEdt.GetSelection(SelFlt)
    If PrSset.Status <> PromptStatus.OK Then Exit Sub
    '
    Dim HilCnt As Integer = 0
    '
    Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
      For Each ObjId As ObjectId In PrSset.Value.GetObjectIds
        Dim HilFlg As Boolean = False, DatFlg As Boolean = False
        Dim ObjLst As List(Of String) = TableList(ObjId)
        For Each TblNam As String In ObjLst
          Dim DatDic As Dictionary(Of String, String) = GetDataDict(ObjId, TblNam)
          ' An object whose tables are all empty counts as having no data.
          If DatDic.Count > 0 Then DatFlg = True
        Next
        Select Case AlwRes.StringResult
          Case "Absent"
            ' IIf returns an Object, which is converted back to Boolean for HilFlg.
            HilFlg = IIf(Not DatFlg, True, False)
          Case "Present"
            HilFlg = IIf(DatFlg, True, False)
        End Select
        '
        Dim Entt As Entity = ObjId.GetObject(OpenMode.ForWrite)
        If HilFlg Then
          Entt.Highlight()
        Else
          ' Objects that do not qualify are unhighlighted, which clears any earlier highlight on
          ' them.
          Entt.Unhighlight()
        End If
        ' Adds 1 only for highlighted objects. For example, three of five selected objects
        ' qualifying gives 3.
        HilCnt = HilCnt + IIf(HilFlg, 1, 0)
      Next
      Trans.Commit()
    End Using
    EchoString(ActEdt, "DS> " & HilCnt.ToString & " Qualifying Objects Found.", True)
  End Sub

End Module
