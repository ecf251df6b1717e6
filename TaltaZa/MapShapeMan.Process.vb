' Imports shapefile records into the active drawing and exports grouped drawing objects back to
' shapefiles, driven by two button handlers on the form. Import walks each checked grid row,
' registers the selected attribute fields under a data key, reads every shape record, builds the
' entity kind chosen by the row's drawing type, then sets its layer and attaches the record's
' attributes. Ids created from each file are collected under a label that carries the shape code,
' and are optionally turned into groups. Export walks the ExpDic entries listed in ExpSho,
' rewrites the shapefile companion files, writes geometry plus the ExpSet row matched by handle,
' and adds a projection file when one is known. Each handler does its drawing work inside one
' transaction committed at the end.
Imports System.Data
Imports System.IO
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports DotNetSupp
Imports Bricscad.Windows
Imports AcadApp = Bricscad.ApplicationServices.Application

Partial Public Class MapShapeMan
  Inherits System.Windows.Forms.Form

#Region "Class Level Fields"
#End Region

#Region "Controls"
#End Region

#Region "Import Events"
  Private Sub ImpPrc_Click(
                        ByVal sender As System.Object,
                        ByVal e As System.EventArgs) _
                        Handles ImpPrc.Click

    Dim Msg As String = ""
    Dim StaTim As Date = Now
    ' Holds point numbers already taken from record fields during this click, so a repeated number
    ' in any file keeps the BigPnt-derived number instead.
    Dim DupKey As New List(Of Integer)
    ' Maps a "file (code)" label to the ids created from that file; Dictionary.Add throws if the
    ' same label is produced twice.
    Dim GrpKey As New Dictionary(Of String, List(Of ObjectId))
    ' Source field name to drawing field name; the same map renames both the field definitions and
    ' the record keys so they line up.
    Dim Fields As Dictionary(Of String, String) = TranslateDict()
    ' Default layer for rows whose properties give no Layer entry.
    Dim LayNam As String = AcadApp.GetSystemVariable("CLAYER")

    ActEdt.EchoString("DS> Processing Folder ... ", False)
    GenSystem.DoEvents()

    ' All import work shares this transaction; if an exception escapes before Commit, disposal
    ' rolls everything back.
    Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
      Dim BlkTbl As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
      For I1 As Integer = 0 To ImpGrd.RowCount - 1
        If ImpGrd.Item(ChkCol.Index, I1).Value = True Then
          ' The row Tag holds the path handed to ShpFil.Open.
          Dim Fol As String = ImpGrd.Rows(I1).Tag
          Dim Fil As String = ImpGrd.Item(FilCol.Index, I1).Value
          Dim Enu As String = ImpGrd.Item(DrwCol.Index, I1).Value
          Dim Strg As String = ImpGrd.Item(PrpCol.Index, I1).Value
          Dim PrpDic As Dictionary(Of String, String) = ImportPropToDict(Strg)

          ' Every entity built from this file stores its attributes under BasKey, the table named
          ' by TblPre plus the file name.
          Dim BasKey As String = EntityData.SetDataInit(TblPre & Fil, ImportPropCodes(Enu))

          Dim ImpTbl As DataTable = ImpDat.Tables(Fil)
          For Each ImpRow As DataRow In ImpTbl.Rows
            ' Columns are: 0 selection flag, 1 name, 2 type, 3 length, 4 decimals; only selected
            ' fields are added, renamed first so they match the translated record keys used later.
            If ImpRow(0) = True Then
              Dim FldDef As New GenDataTable.DataField
              FldDef.FldNam = ImpRow(1)
              If Fields.ContainsKey(FldDef.FldNam) Then
                FldDef.FldNam = Fields(FldDef.FldNam)
              End If
              FldDef.FldTyp = ImpRow(2)
              FldDef.FldLen = ImpRow(3)
              FldDef.FldDec = ImpRow(4)
              Dim TypDsc As String = ShapeSupport.ShapeDataType(FldDef)
              Dim TypDes As String = "Added " & Now.ToString
              EntityData.FieldAdd(BasKey, FldDef.FldNam, TypDsc, TypDes, Nothing)
            End If
          Next
          Dim ObjLst As New List(Of ObjectId)

          Using ShpFil As New ShapeFile
            ShpFil.EchoCmds = False
            ShpFil.Open(Fol)
            ' Record count, used both as the progress range and the loop bound.
            Dim CurRow As Integer = ShpFil.Count
            ActEdt.ProgressInit("Processing:", CurRow)
            GenSystem.DoEvents()
            For I2 As Integer = 0 To CurRow - 1
              Dim NewObjs As New List(Of ObjectId)
              ' Keeps the processed row visible while records are read; DoEvents lets the form
              ' repaint.
              ImpGrd.FirstDisplayedScrollingRowIndex = I1
              ImpGrd.CurrentCell = ImpGrd.Rows(I1).Cells(0)
              GenSystem.DoEvents()
              Dim RecDic As Dictionary(Of String, String) = ShpFil.ReadData(I2)
              ' Standard shapefile type codes: 1/11/21 are point kinds, 3/5/13/15/23/25 are
              ' polyline and polygon kinds; any other code builds nothing but still advances
              ' progress.
              Select Case ShpFil.FileCode
                Case 1, 11, 21
                  Dim Position As Point3d = ShpFil.ReadPoint(I2)
                  Select Case Enu
                    Case "CogoPoint"
                      Dim NewSho As New SurveyPoint
                      NewSho.Point = BigPnt.ToString
                      NewSho.Location = ShpFil.ReadPoint(I2)
                      ' A Z outside the Int32 range is flattened, e.g. a Z of -1E+38 is below
                      ' about -2.1E+9 and becomes 0.
                      If NewSho.Location.Z < Int32.MinValue OrElse NewSho.Location.Z > Int32.MaxValue Then
                        NewSho.Location = New Point3d(NewSho.Location.X, NewSho.Location.Y, 0.0)
                      End If
                      ' The Number property names a field in brackets, e.g. "[PNT]" becomes "PNT";
                      ' its value is used only when numeric and not already in DupKey.
                      If PrpDic.ContainsKey("Number") Then
                        Dim NumFld As String = PrpDic("Number").Replace("[", "").Replace("]", "")
                        If RecDic.ContainsKey(NumFld) Then
                          Dim Translate As String = FieldParse(NumFld, RecDic)
                          Dim NumVal As String = RecDic(NumFld)
                          If IsNumeric(NumVal) Then
                            Dim NewNum As Integer = RecDic(NumFld)
                            If Not DupKey.Contains(NewNum) Then
                              NewSho.Point = NewNum
                              DupKey.Add(NewNum)
                            End If
                          End If
                        End If
                      End If
                      If PrpDic.ContainsKey("Description") Then NewSho.RawDescription = FieldParse(PrpDic("Description"), RecDic)
                      ' Points.Add receives a one-item list and returns the ids it created; BigPnt
                      ' then counts down so each point that kept the default number gets a
                      ' distinct one.
                      NewObjs.AddRange(Points.Add(New List(Of SurveyPoint)({NewSho}), False, Fil))
                      BigPnt -= 1
                    Case "Point"
                      Dim NewPnt As New DBPoint
                      NewPnt.SetDatabaseDefaults()
                      NewPnt.Position = Position
                      BlkTbl.AppendEntity(NewPnt)
                      ActTrn.AddNewlyCreatedDBObject(NewPnt, True)
                      NewObjs.Add(NewPnt.ObjectId)
                  End Select
                Case 3, 5, 13, 15, 23, 25
                  Dim Segments As List(Of List(Of Point3d)) = ShpFil.ReadPoints(I2)
                  ' Each part of a multi-part record becomes its own entity.
                  For Each Pnts As List(Of Point3d) In Segments
                    Dim BolVal As Boolean = False
                    ' A ring whose last point equals its first is stored open with a closure flag,
                    ' e.g. A,B,C,A becomes A,B,C closed.
                    If Pnts(Pnts.Count - 1).Equals(Pnts(0)) Then
                      Pnts.RemoveAt(Pnts.Count - 1)
                      BolVal = True
                    End If
                    Select Case Enu
                      Case "MultiLine"
                        Dim NewMln As New Mline
                        NewMln.SetDatabaseDefaults(ActDbs)
                        NewMln.Style = ActDbs.CmlstyleID
                        NewMln.Scale = AcadApp.GetSystemVariable("CMLSCALE")
                        NewMln.Normal = Vector3d.ZAxis
                        For K As Integer = 0 To Pnts.Count - 1
                          NewMln.AppendSegment(Pnts(K))
                        Next
                        NewMln.IsClosed = BolVal
                        BlkTbl.AppendEntity(NewMln)
                        ActTrn.AddNewlyCreatedDBObject(NewMln, True)
                        NewObjs.Add(NewMln.ObjectId)
                      Case "Parcel"
                        Dim NewPly As New Polyline
                        NewPly.SetDatabaseDefaults()
                        For K As Integer = 0 To Pnts.Count - 1
                          ' To2D drops Z; vertices get zero bulge and width.
                          NewPly.AddVertexAt(K, SupExtPoint3d.To2D(Pnts(K)), 0, 0, 0)
                        Next
                        ' Parcels are closed regardless of the ring check.
                        NewPly.Closed = True
                        BlkTbl.AppendEntity(NewPly)
                        ActTrn.AddNewlyCreatedDBObject(NewPly, True)
                        ' A date-time key names the parcel when the row has no Name property.
                        Dim NewNam As String = GenDateTime.DateTimeKey(Nothing)
                        Dim NewDes As String = ""
                        If PrpDic.ContainsKey("Name") Then NewNam = FieldParse(PrpDic("Name"), RecDic)
                        If PrpDic.ContainsKey("Description") Then NewDes = FieldParse(PrpDic("Description"), RecDic)
                        ' The id returned by Parcels.AddPolyline, not NewPly's id, receives the
                        ' layer and attribute data below.
                        Dim AddPly As ObjectId = Parcels.AddPolyline(NewNam, NewPly.ObjectId, NewDes)
                        NewObjs.Add(AddPly)
                      Case "Polyline2d"
                        Dim CurVtx As Integer = 0
                        Dim NewPly As New Polyline
                        NewPly.SetDatabaseDefaults()
                        For Each Pnt As Point3d In Pnts
                          NewPly.AddVertexAt(CurVtx, SupExtPoint3d.To2D(Pnt), 0, 0, 0)
                          CurVtx += 1
                        Next
                        ' Elevation and Width are field expressions resolved against the record,
                        ' then converted to Double.
                        If PrpDic.ContainsKey("Elevation") Then _
                        NewPly.Elevation = GenStrings.ToDouble(FieldParse(PrpDic("Elevation"), RecDic))
                        If PrpDic.ContainsKey("Width") Then _
                        NewPly.ConstantWidth = GenStrings.ToDouble(FieldParse(PrpDic("Width"), RecDic))
                        NewPly.Closed = BolVal
                        BlkTbl.AppendEntity(NewPly)
                        ActTrn.AddNewlyCreatedDBObject(NewPly, True)
                        NewObjs.Add(NewPly.ObjectId)
                      Case "Polyline3d"
                        ' Unlike the 2D cases, this keeps each vertex's Z.
                        Dim NewPly As New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(Pnts), BolVal)
                        NewPly.SetDatabaseDefaults()
                        BlkTbl.AppendEntity(NewPly)
                        ActTrn.AddNewlyCreatedDBObject(NewPly, True)
                        NewObjs.Add(NewPly.ObjectId)
                      Case "Spline"
                        ' The same tangent is used at both ends; order 4 and zero fit tolerance
                        ' make the curve pass through the points.
                        Dim StaTan As Vector3d = New Point3d(0.5, 0.5, 0.0).GetAsVector()
                        Dim CurCrv As New Spline(SupExtPntCollection.ToCollection(Pnts), StaTan, StaTan, 4, 0.0)
                        CurCrv.SetDatabaseDefaults()
                        BlkTbl.AppendEntity(CurCrv)
                        ActTrn.AddNewlyCreatedDBObject(CurCrv, True)
                        NewObjs.Add(CurCrv.ObjectId)
                    End Select
                  Next
              End Select
              If NewObjs.Count > 0 Then
                For Each PntId As ObjectId In NewObjs
                  Dim CurEnt As Entity = PntId.GetObject(OpenMode.ForWrite)
                  ' Color index 256 is ByLayer, so color follows the layer assigned next.
                  CurEnt.ColorIndex = 256
                  Dim LayStr As String = LayNam
                  If PrpDic.ContainsKey("Layer") Then
                    LayStr = PrpDic("Layer")
                    ' Bracketed field names in the layer are replaced by record values, e.g.
                    ' "Roads_[TYPE]" with TYPE=Main gives "Roads_Main".
                    If LayStr.Contains("[") AndAlso LayStr.Contains("]") Then
                      For Each KvpRec As KeyValuePair(Of String, String) In RecDic
                        LayStr = LayStr.Replace("[" & KvpRec.Key & "]", KvpRec.Value)
                      Next
                    End If
                  End If
                  ' LayDic caches layer ids across records, so each layer name is created only
                  ' once.
                  If Not LayDic.ContainsKey(LayStr) Then
                    Dim NewLay As ObjectId = LayerAdd(ActDbs, LayStr, -1)
                    LayDic.Add(LayStr, NewLay)
                  End If
                  CurEnt.LayerId = LayDic(LayStr)
                  ' RecDic is rebuilt in place with translated keys so SetDataDict sees names
                  ' matching the fields added to BasKey.
                  If Fields.Count > 0 Then
                    Dim TmpDic As New Dictionary(Of String, String)
                    For Each KvpRec As KeyValuePair(Of String, String) In RecDic
                      Dim TmpKey As String = KvpRec.Key
                      Dim TmpVal As String = KvpRec.Value
                      If Fields.ContainsKey(TmpKey) Then
                        TmpKey = Fields(TmpKey)
                      End If
                      TmpDic.Add(TmpKey, TmpVal)
                    Next
                    RecDic.Clear()
                    For Each KvpRec As KeyValuePair(Of String, String) In TmpDic
                      RecDic.Add(KvpRec.Key, KvpRec.Value)
                    Next
                  End If
                  EntityData.SetDataDict(PntId, BasKey, RecDic)
                  ImportHyperCheck(CurEnt, RecDic)
                Next
                ' Collected per file for the optional grouping after all rows.
                ObjLst.AddRange(NewObjs.ToArray)
              End If
              ActEdt.ProgressBump()
              GenSystem.DoEvents()
            Next
            ActEdt.ProgressStop()
            ' Two-digit code label, e.g. file "Roads" with code 3 gives "Roads (03)"; export reads
            ' this number back from between the parentheses.
            Dim LblStr As String = "(" & ShpFil.FileCode.ToString("00") & ")"
            GrpKey.Add(Fil & " " & LblStr, ObjLst)
            ActEdt.SetStatus("")
          End Using
        End If
      Next
      ImpGrd.CurrentCell = Nothing
      GenSystem.DoEvents()
      ' One group per processed file, named by its label.
      If ImpGrp.Checked = True Then
        For Each KvpRec As KeyValuePair(Of String, List(Of ObjectId)) In GrpKey
          Dim GrpDes As String = "AlreMex Shapefile Manager Group"
          Dim ActGrp As Group = GroupAdd(KvpRec.Key, GrpDes)
          AddObjectIds(ActGrp, KvpRec.Value)
        Next
        ActEdt.EchoString("DS> Handle Information Stored in Drawing.", True)
      End If
      ActTrn.Commit()
    End Using
    ' Elapsed time covers field setup, entity creation and grouping.
    Dim EndTim As TimeSpan = Now.Subtract(StaTim)
    Dim Elapse As Double = EndTim.TotalSeconds
    ActEdt.EchoString("DS> Processing Folder ... " & Elapse.ToString("0.0000 Seconds"), True)
    GenSystem.DoEvents()

    ' The form closes only when no message was collected.
    If GenStrings.IsValid(Msg) Then
      MsgBox(Msg, vbOKOnly + vbExclamation, Me.Text)
    Else
      Me.Close()
    End If
  End Sub
#End Region

#Region "Export Events"
  Private Sub ExpPrc_Click(
                        ByVal sender As System.Object,
                        ByVal e As System.EventArgs) _
                        Handles ExpPrc.Click

    Dim BotMsg As String = ""
    ' Both sources must be populated before any file is touched.
    If ExpLst.Items.Count = 0 Then
      BotMsg = "No Source Grouping Designated"
    ElseIf ExpDic.Count = 0 Then
      BotMsg = "Export Dictionary Not Initialized"
    End If
    If GenStrings.IsInvalid(BotMsg) Then
      ' Projection text for the drawing's code; written beside each output only when valid.
      Dim PrjWkt As String = Project.WktInfo(Project.DwgCodeGet())
      Dim Fields As Dictionary(Of String, String) = TranslateDict()
      ' Swapped so drawing field names map back to source field names.
      Fields = SupGenDictionary.Swapped(Fields)
      If Not Directory.Exists(ExpFol.Text) Then
        Directory.CreateDirectory(ExpFol.Text)
        ActEdt.EchoString("Output Folder [" & ExpFol.Text & "] Created !!!", True)
        GenSystem.DoEvents()
      End If
      ActEdt.ProgressInit("Processing:", ExpSho.Count)
      ' Entities are only read here; the transaction scopes the GetObject calls.
      Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
        Dim TblTyp As List(Of String) = EntityData.TableList(ObjectId.Null)
        For Each KvpRec As KeyValuePair(Of String, List(Of ObjectId)) In ExpDic
          If ExpSho.Contains(KvpRec.Key) Then
            Dim TmpLst As List(Of ObjectId) = KvpRec.Value
            ' The upper-case key serves as file name, DataSet table name and tree node key.
            Dim TmpKey As String = KvpRec.Key.ToUpper
            ExpLst.SelectedItem = TmpKey
            ActEdt.SetStatus(TmpKey)
            ' Shape code from the label, e.g. "ROADS (03)" gives 3, passed to Create.
            Dim EntNum As Integer = GenStrings.Extract(TmpKey, "(", ")")
            Dim OutPth As String = ExpFol.Text & "\" & TmpKey & ".shp"
            Dim RecTyp As String
            ' Object-type naming uses ExpSub on the key's first word plus the two-digit code
            ' instead of the full key.
            If ExpNam.Checked = True Then
              Select Case ExpSrc.Text
                Case "Object Type"
                  RecTyp = ExpSub(GenStrings.SplitFirst(TmpKey, ""))
                  OutPth = ExpFol.Text & "\" & RecTyp & EntNum.ToString("00") & ".shp"
              End Select
            End If
            ' Locked outputs are skipped with a message and the loop moves on.
            If GenSystem.FileInUse(OutPth) = False Then
              If TmpLst.Count > 0 Then
                ' The companion files are deleted first so Create starts from nothing.
                For Each Extension As String In {".dbf", ".prj", ".shp", ".shx"}
                  File.Delete(Path.ChangeExtension(OutPth, Extension))
                Next
                Dim ExpTbl As DataTable = ExpSet.Tables(TmpKey)
                ' Unchecked field nodes drop their columns from the table held in ExpSet, so later
                ' use of that table sees the reduced columns.
                Dim TmpNod As TreeNode() = ExpTre.Nodes(0).Nodes.Find(TmpKey, True)
                For Each PrpNod As TreeNode In TmpNod(0).Nodes
                  For Each FldNod As TreeNode In PrpNod.Nodes
                    If FldNod.Checked = False AndAlso ExpTbl.Columns.Contains(FldNod.Text) Then
                      ExpTbl.Columns.Remove(FldNod.Text)
                    End If
                  Next
                Next
                ' Field definitions come from the remaining columns, named through the swapped
                ' map.
                Dim FldLst As List(Of GenDataTable.DataField) =
                         GenDataTable.FieldAnalyzeTable(ExpTbl, Fields, True)

                Using ShpFil As New ShapeFile
                  ShpFil.Create(OutPth, EntNum)
                  ShpFil.AddFields(FldLst)
                  For Each CurId As ObjectId In TmpLst
                    Dim CurEnt As Entity = CurId.GetObject(OpenMode.ForRead)
                    ' Points write the entity's first location; lines and polygons write all
                    ' locations as a single part.
                    Select Case ShpFil.FileCode
                      Case 1, 11, 21
                        Dim Locations As List(Of Point3d) = SupExtEntity.Points(CurEnt, New PointParms(-1))
                        ShpFil.WritePoint(Locations(0))
                      Case 3, 5, 13, 15, 23, 25
                        Dim Locations As List(Of Point3d) = SupExtEntity.Points(CurEnt, New PointParms(-1))
                        Dim Segments As New List(Of List(Of Point3d))({Locations})
                        ShpFil.WritePoints(Segments)
                    End Select
                    If ExpTbl IsNot Nothing Then
                      Dim TmpDic As New Dictionary(Of String, String)
                      ' Handle in hex, e.g. 42 becomes "2A", matched against the Handle column.
                      Dim TmpStr As String = CurId.Handle.Value.ToString("X")
                      Dim CurRec As DataRow() = ExpTbl.Select("Handle = '" & TmpStr & "'")
                      If CurRec.Length = 1 Then
                        For Each Col As DataColumn In ExpTbl.Columns
                          Dim ColKey As String = Col.ColumnName
                          Dim ColVal As String = ""
                          If Not IsDBNull(CurRec(0)(ColKey)) Then ColVal = CurRec(0)(ColKey)
                          If Fields.ContainsKey(ColKey) Then ColKey = Fields(ColKey)
                          TmpDic.Add(ColKey, ColVal)
                        Next
                      End If
                      ' WriteData runs even when no single row matched, then with an empty
                      ' dictionary.
                      ShpFil.WriteData(TmpDic)
                    End If
                  Next
                End Using
                ' Written after the shapefile is closed, using the output's base name.
                If GenStrings.IsValid(PrjWkt) Then
                  Dim PrjFil As String = Path.ChangeExtension(OutPth, ".prj")
                  IO.File.WriteAllText(PrjFil, PrjWkt)
                End If
              End If
            Else
              ActEdt.EchoString("DS> Error: File [" & TmpKey & "] Appears Locked (In Use)" & " !!!", True)
            End If
          End If
          ' Progress advances for every ExpDic entry, whether or not it is in ExpSho.
          ActEdt.ProgressBump()
          GenSystem.DoEvents()
        Next
        ExpLst.SelectedItem = Nothing
        ActEdt.SetStatus("")
        ActTrn.Commit()
      End Using
      ActEdt.ProgressStop()
      Me.Close()
    Else
      MsgBox(BotMsg, vbOKOnly + vbExclamation, Me.Text)
    End If
  End Sub
#End Region


End Class
