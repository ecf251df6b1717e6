' Exchanges drawing geometry with Esri File Geodatabase folders through helper executables and the
' FileGDB API libraries. On load these are unpacked from a compressed bundle into the system temp
' folder, and on close they are deleted. Import runs the import executable, which writes an
' XSD/XML pair that is read into DatSet; the user can then merge tables and draw the checked ones.
' Export groups the selected entities into ExpDic and ExtDic, builds a data set in which each
' table points into a shared coordinate table, writes it as XML and runs the export executable on
' it. The _ALLPRJ_ table lists the layer tables in both directions and must exist before any
' merge, list reset or accept.
Imports System.Runtime.Versioning

Imports Teigha.GraphicsInterface
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.BoundaryRepresentation
Imports Teigha.Runtime

Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices

Imports DotNetSupp

''' <summary>
''' Form class whose event handlers are wired through Handles clauses; the designer-created controls
''' it uses (grids, tabs, text boxes) are referenced by name throughout.
''' </summary>
Public Class MapFileGdb
  ''' <summary>
  ''' Coordinate system code of the drawing, read on load. When it is not valid, the import
  ''' coordinate-system column and selector are disabled. It is turned into an EPSG code for every
  ''' exported table.
  ''' </summary>
  Private DwgCod As String = ""
  ''' <summary>
  ''' Registry subkey for the saved form settings and the key passed to the help viewer.
  ''' </summary>
  Private ObjKey As String = "MapFilGdb"

  ''' <summary>
  ''' Import data set, filled from the extracted XML on the import tab and then changed by merges
  ''' and by Accept.
  ''' </summary>
  Private DatSet As New DataSet
  ''' <summary>
  ''' Union of geometric extents for each export key, grown entity by entity during selection.
  ''' </summary>
  Private ExtDic As New Dictionary(Of String, Extents3d)
  ''' <summary>
  ''' Export key (upper-case layer plus a type suffix) mapped to the selected object ids, rebuilt on
  ''' each selection.
  ''' </summary>
  Private ExpDic As New Dictionary(Of String, List(Of ObjectId))

  Private ExpFil As String = IO.Path.GetTempPath + "FileGDBEXP.exe"
  Private ImpFil As String = IO.Path.GetTempPath + "FileGDBIMP.exe"
  Private WrpFil As String = IO.Path.GetTempPath + "Esri.FileGDBAPI.dll"
  Private DllFil As String = IO.Path.GetTempPath + "FileGDBAPI.dll"
  ''' <summary>
  ''' Unique subfolder for this form, holding the import XML and the .blob attachment files; it is
  ''' deleted recursively on close.
  ''' </summary>
  Private TmpFol As String = IO.Path.GetTempPath + GenDateTime.GuidKey(True)

  ''' <summary>
  ''' Handles both tabs: import converts attachments and draws, export writes XML and runs the
  ''' export executable.
  ''' </summary>
  Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click

    Dim TabNam As String

    TabNam = TabCon.SelectedTab.Name
    Select Case TabNam
      Case "ImpPag"
        If ImpGrd.RowCount > 0 Then
          '
          ' Add Selection
          '
          Dim TblNamLst As New List(Of String)
          For RowNdx As Integer = 0 To ImpGrd.RowCount - 1
            If ImpGrd.Item(0, RowNdx).Value = True Then
              Dim TblKey As String = ImpGrd.Item(1, RowNdx).Value
              TblNamLst.Add(ImpGrd.Item(1, RowNdx).Value)
            End If
          Next

          ' The first column of type Byte[] in each listed table is treated as the attachment
          ' column; later byte columns are left alone.
          Dim FilTab = DatSet.Tables("_ALLPRJ_")
          Dim FilTyp As String
          For Each FilRow As DataRow In FilTab.Rows
            FilTyp = ""
            Dim TblNam As String = FilRow("TblNam")
            Dim TblDat As DataTable = DatSet.Tables(TblNam)
            For Each DatCol As DataColumn In TblDat.Columns
              If DatCol.DataType.Name = "Byte[]" Then
                FilTyp = DatCol.ColumnName
                Exit For
              End If
            Next
            If GenStrings.IsValid(FilTyp) Then
              '
              ' Build Attachments ...
              '
              If System.IO.Directory.Exists(AttFol.Text) = False Then
                System.IO.Directory.CreateDirectory(AttFol.Text)
              End If
              '
              ' Write Files
              '
              Dim FilTab2 As DataTable = TblDat.Clone()
              FilTab2.Columns(FilTyp).DataType = GetType(String)
              Dim DatRow2 As DataRow
              For Each DatRow As DataRow In TblDat.Rows
                DatRow2 = FilTab2.Rows.Add
                For Each DatCol As DataColumn In TblDat.Columns
                  If DatCol.ColumnName = FilTyp Then
                    ' The bytes are read as ASCII text naming a blob. For example, a value
                    ' spelling A12 copies TmpFol\A12.blob to AttFol\A12 plus the AttExt extension.
                    Dim ValObj As Object = DatRow.Item(FilTyp)
                    ' This placeholder stays when the value is null, either path falls outside its
                    ' folder, or the blob file is absent.
                    DatRow2.Item(FilTyp) = "PATH\FILE ERROR"
                    If IsDBNull(ValObj) = False Then
                      Dim ValBin() As Byte = CType(ValObj, Byte())
                      Dim ValStr = System.Text.Encoding.ASCII.GetString(ValBin)
                      Dim CopFil As String = TmpFol + "\" + ValStr + ".blob"
                      Dim OutFil As String = AttFol.Text + "\" + ValStr + AttExt.Text
                      ' Both paths must resolve inside their folders, so a name containing ".."
                      ' can't reach elsewhere. File.Copy throws when the target exists and AttOvr
                      ' is unchecked.
                      If IsWithinFolder(TmpFol, CopFil) AndAlso IsWithinFolder(AttFol.Text, OutFil) AndAlso IO.File.Exists(CopFil) Then
                        IO.File.Copy(CopFil, OutFil, AttOvr.Checked)
                        DatRow2.Item(FilTyp) = OutFil
                      End If
                    End If
                  Else
                    DatRow2.Item(DatCol.ColumnName) = DatRow.Item(DatCol.ColumnName)
                  End If
                Next
              Next
              '
              DatSet.Tables.Remove(TblDat.TableName)
              DatSet.Tables.Add(FilTab2)
            End If
          Next
          '
          ' Draw Cartography
          '
          ComSupport.DrawDataSet(DatSet, TblNamLst, ImpExt.Checked, ImpZom.Checked)
          '
          ' Close
          '
          Me.Close()
        Else
          MsgBox("Nothing To Do!", MsgBoxStyle.Exclamation, Me.Text)
        End If
      ' Export needs at least one grid row and an output folder.
      Case "ExpPag"
        If ExpGrd.RowCount > 0 Then
          If GenStrings.IsValid(FilFol.Text) Then

            Dim ElpChk As Date = Now()

            ' The set is named after the last path segment without extension, e.g.
            ' C:\Out\Roads.gdb gives Roads.
            Dim AppSet As New DataSet
            AppSet.DataSetName = IO.Path.GetFileNameWithoutExtension(FilFol.Text)
            ' One row per export key, holding its extents, shape type, entity count and EPSG code.
            Dim FilTab As DataTable = AppSet.Tables.Add
            FilTab.TableName = "_ALLPRJ_"
            FilTab.Columns.Add("TblNam", GetType(String))
            FilTab.Columns.Add("EasMin", GetType(Double))
            FilTab.Columns.Add("EasMax", GetType(Double))
            FilTab.Columns.Add("NorMin", GetType(Double))
            FilTab.Columns.Add("NorMax", GetType(Double))
            FilTab.Columns.Add("ElvMin", GetType(Double))
            FilTab.Columns.Add("ElvMax", GetType(Double))
            FilTab.Columns.Add("ShpTyp", GetType(String))
            FilTab.Columns.Add("RowCnt", GetType(Integer))
            FilTab.Columns.Add("EpsCod", GetType(Integer))
            Dim AllPts As DataTable = AppSet.Tables.Add
            AllPts.TableName = "_ALLPTS_"
            AllPts.Columns.Add("I", GetType(Integer))
            AllPts.Columns.Add("X", GetType(Double))
            AllPts.Columns.Add("Y", GetType(Double))
            AllPts.Columns.Add("Z", GetType(Double))

            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Evaluating Geometry ... ", False)
            GenSystem.DoEvents()

            Dim ActDwg As Database = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
            Using ActTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
              ' Each key collected by the last selection becomes one table.
              For Each DicKvp As KeyValuePair(Of String, List(Of ObjectId)) In ExpDic

                Dim TblNam As String = DicKvp.Key
                ' The last two characters are the suffix added in ExpSel, e.g. ROADS_PL gives PL.
                Dim TypStr As String = TblNam.Substring(TblNam.Length - 2)
                Dim OidLst As List(Of ObjectId) = DicKvp.Value
                Dim ExtKey As Extents3d = ExtDic.Item(TblNam)
                '
                ' Populate ALLPRJ
                '
                Dim FilRow As DataRow = FilTab.Rows.Add
                FilRow.Item("TblNam") = TblNam
                FilRow.Item("EasMin") = ExtKey.MinPoint.X
                FilRow.Item("EasMax") = ExtKey.MaxPoint.X
                FilRow.Item("NorMin") = ExtKey.MinPoint.Y
                FilRow.Item("NorMax") = ExtKey.MaxPoint.Y
                FilRow.Item("ElvMin") = ExtKey.MinPoint.Z
                FilRow.Item("ElvMax") = ExtKey.MaxPoint.Z
                FilRow.Item("RowCnt") = OidLst.Count
                ' BI has no case here, so block tables keep a null ShpTyp.
                Select Case TypStr
                  Case "CI", "PT"
                    FilRow.Item("ShpTyp") = "Point"
                  Case "PL"
                    FilRow.Item("ShpTyp") = "Polyline"
                  Case "PG"
                    FilRow.Item("ShpTyp") = "Polygon"
                  Case Else
                    Dim BreWhere As Integer = 0
                End Select
                FilRow.Item("EpsCod") = Project.FindEpsgFromAlias(DwgCod)
                '
                ' Fill Points
                '
                Dim DataTab As DataTable = AppSet.Tables.Add
                DataTab.TableName = TblNam
                DataTab.Columns.Add("_CRDBEG_", GetType(Integer))
                DataTab.Columns.Add("_CRDEND_", GetType(Integer))
                DataTab.Columns.Add("ObjHndVal", GetType(Integer))
                DataTab.Columns.Add("ObjElvVal", GetType(Double))
                '
                ' Add Specific Columns
                '
                If TypStr = "CI" Then
                  DataTab.Columns.Add("CirRadVal", GetType(Double))
                End If
                '
                ' Add Extended Fields
                '
                Dim AllFld As List(Of GenDataTable.DataField) = ExtendedFields(OidLst)
                ' Type codes from ExtendedFields map C to String and F or N to Double; any other
                ' code adds no column.
                For Each SpeFld As GenDataTable.DataField In AllFld
                  Select Case SpeFld.FldTyp
                    Case "C"
                      DataTab.Columns.Add(SpeFld.FldNam, GetType(String))
                    Case "F"
                      DataTab.Columns.Add(SpeFld.FldNam, GetType(Double))
                    Case "N"
                      DataTab.Columns.Add(SpeFld.FldNam, GetType(Double))
                  End Select
                Next
                '
                For Each SelOid As ObjectId In OidLst

                  ' Entities are opened read-only inside the transaction started above, which must
                  ' stay open while they are read.
                  Dim SelEnt As Entity = SelOid.GetObject(OpenMode.ForRead)
                  '
                  ' Insert Point
                  '
                  Dim DatRow As DataRow = DataTab.Rows.Add
                  DatRow.Item("ObjHndVal") = SelEnt.ObjectId.Handle.Value

                  Select Case TypStr

                    Case "BI", "CI", "PT"
                      '
                      ' Extract Point
                      '
                      Dim CrdPnt As New Point3d
                      If TypStr = "BI" Then
                        Dim BrfEnt As BlockReference = CType(SelEnt, BlockReference)
                        CrdPnt = BrfEnt.Position
                      ElseIf TypStr = "CI" Then
                        Dim CirEnt As Circle = CType(SelEnt, Circle)
                        DatRow.Item("CirRadVal") = CirEnt.Radius
                        CrdPnt = CirEnt.Center
                      ElseIf TypStr = "PT" Then
                        Dim DbpEnt As DBPoint = CType(SelEnt, DBPoint)
                        CrdPnt = DbpEnt.Position
                      End If
                      DatRow.Item("ObjElvVal") = CrdPnt.Z
                      ' Worked case: with 10 rows already in _ALLPTS_, the point gets I = 11, and
                      ' both begin and end are 11.
                      Dim CrdNdx As Integer = AllPts.Rows.Count + 1
                      DatRow.Item("_CRDBEG_") = CrdNdx
                      DatRow.Item("_CRDEND_") = CrdNdx
                      Dim CrdRow As DataRow = AllPts.Rows.Add
                      CrdRow.Item("I") = CrdNdx
                      CrdRow.Item("X") = CrdPnt.X
                      CrdRow.Item("Y") = CrdPnt.Y
                      CrdRow.Item("Z") = CrdPnt.Z

                    Case "PL", "PG"

                      '
                      ' Extract Vertices
                      '
                      Dim PolClo As Boolean = SupExtEntity.IsClosed(SelEnt)
                      ' For polygons the final point of the returned list is dropped before
                      ' indexing. For example, a 5-point list keeps 4, and with 10 existing rows
                      ' the range is 11 to 14.
                      Dim PolLst As List(Of Point3d) = SupExtEntity.Points(SelEnt, New PointParms(-1.0))
                      If TypStr = "PG" Then
                        PolLst.RemoveAt(PolLst.Count - 1)
                      End If
                      Dim CrdNdx As Integer = AllPts.Rows.Count + 1
                      DatRow.Item("_CRDBEG_") = CrdNdx
                      DatRow.Item("_CRDEND_") = CrdNdx + (PolLst.Count - 1)
                      ' Elevation is taken from the first vertex kept.
                      DatRow.Item("ObjElvVal") = PolLst(0).Z
                      Dim CrdRow As DataRow
                      For Each PolPnt As Point3d In PolLst
                        CrdRow = AllPts.Rows.Add
                        CrdRow.Item("I") = CrdNdx
                        CrdRow.Item("X") = PolPnt.X
                        CrdRow.Item("Y") = PolPnt.Y
                        CrdRow.Item("Z") = PolPnt.Z
                        CrdNdx += 1
                      Next

                  End Select

                  ' Extended data values are written into the columns of the same name that
                  ' ExtendedFields created for this table.
                  Dim SpeVal As Dictionary(Of String, String) = SupExtEntity.GetExtended(SelEnt, "DSMW_XDATA")
                  For Each CurKvp As KeyValuePair(Of String, String) In SpeVal
                    DatRow(CurKvp.Key) = CurKvp.Value
                  Next

                Next
              Next
              '
              ' Commit Data
              '
              ActTrx.Commit()
            End Using

            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Evaluating Geometry ... " + Now.Subtract(ElpChk).TotalSeconds.ToString("0.0000 Seconds"), True)
            GenSystem.DoEvents()

            '
            ' Write XML
            '
            Dim TmpPfx As String = IO.Path.GetTempPath + "tempfile"
            Dim TmpXsd As String = TmpPfx + ".xsd"
            Dim TmpXml As String = TmpPfx + ".xml"
            AppSet.WriteXmlSchema(TmpXsd)
            AppSet.WriteXml(TmpXml)

            Me.Cursor = Cursors.WaitCursor
            Dim FolNam As String = GenStrings.SplitLast(FilFol.Text, "\")
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Preparing FileGeodatabase [" + FolNam + "] ... ", False)
            GenSystem.DoEvents()
            '
            ' Run Executable
            '
            Using ImpOrc As New System.Diagnostics.Process
              With ImpOrc
                ' UseShellExecute must be False for output redirection; the form blocks until the
                ' process exits.
                .StartInfo.UseShellExecute = False
                .StartInfo.RedirectStandardOutput = True
                .StartInfo.CreateNoWindow = True
                .StartInfo.Arguments = GenStrings.InQuotes(TmpPfx, """") + " " + GenStrings.InQuotes(FilFol.Text, """")
                .StartInfo.FileName = ExpFil
                .Start()
                .WaitForExit()
              End With
            End Using
            '
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Preparing FileGeodatabase [" + FolNam + "] ... " + Now.Subtract(ElpChk).TotalSeconds.ToString("0.0000 Seconds"), True)
            GenSystem.DoEvents()
            Me.Cursor = Cursors.Default
            '
            ' Remove Temporary Files
            '
            If Not System.Diagnostics.Debugger.IsAttached Then
              IO.File.Delete(TmpXsd)
              IO.File.Delete(TmpXml)
            End If
            AppSet = Nothing
            '
            ' Close
            '
            Me.Close()
          Else
            MsgBox("No Output Folder Designated!", MsgBoxStyle.Exclamation, Me.Text)
          End If
        Else
          MsgBox("Nothing To Do!", MsgBoxStyle.Exclamation, Me.Text)
        End If
    End Select

  End Sub

  ''' <summary>
  ''' Picks the attachment folder, starting the dialog at the drawing's folder.
  ''' </summary>
  Private Sub AttSel_Click(sender As Object, e As EventArgs) Handles AttSel.Click
    '
    ' Determine Default File
    '
    Using FolDlg As New FolderBrowserDialog
      '
      ' Set Opening Folder
      '
      FolDlg.Description = "Select Folder"
      FolDlg.SelectedPath = SupExtEditor.DwgPath(SupExtEditor.ActEdt)
      FolDlg.ShowNewFolderButton = True
      Dim FolRes As DialogResult = FolDlg.ShowDialog()
      If FolRes = DialogResult.OK Then
        AttFol.Text = FolDlg.SelectedPath
      End If
    End Using

  End Sub

  Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Checks column 0 of every export row; ExpNon below clears it.
  ''' </summary>
  Private Sub ExpAll_Click(sender As Object, e As EventArgs) Handles ExpAll.Click
    For RowNdx As Integer = 0 To ExpGrd.Rows.Count - 1
      ExpGrd.Item(0, RowNdx).Value = True
    Next
  End Sub

  Private Sub ExpNon_Click(sender As Object, e As EventArgs) Handles ExpNon.Click
    For RowNdx As Integer = 0 To ExpGrd.Rows.Count - 1
      ExpGrd.Item(0, RowNdx).Value = False
    Next
  End Sub

  ''' <summary>
  ''' The form is hidden while the user picks entities and shown again whether or not the selection
  ''' succeeds.
  ''' </summary>
  Private Sub ExpSel_Click(sender As Object, e As EventArgs) Handles ExpSel.Click

    SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
    Dim SelSet As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection()

    If SelSet.Status = PromptStatus.OK Then

      ExpDic.Clear()

      Dim EspCod As Integer = Project.FindEpsgFromAlias(DwgCod)
      Dim OidLst As New List(Of ObjectId)(SelSet.Value.GetObjectIds())
      ExpRes.Text = "(" + Format(OidLst.Count, "") + ") Objects Selected"

      '
      ' Build Dictionary
      '
      Dim ActDwg As Database = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
      Using ActTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
        Dim TypStr As String
        Dim FilStr As String
        Dim SelEnt As Entity
        For Each SelOid As ObjectId In OidLst
          SelEnt = SelOid.GetObject(OpenMode.ForRead)
          ' The key is the upper-cased layer plus a type suffix, e.g. a closed polyline on layer
          ' Roads gives ROADS_PG. Other entity types are keyed by the bare layer name.
          TypStr = SelEnt.Layer.ToUpper
          Dim CloPln As Boolean = SupExtEntity.IsClosed(SelEnt)
          FilStr = GenStrings.SplitLast(SelEnt.GetType.ToString, "")
          If FilStr = "BlockReference" Then
            Dim BrfEnt As BlockReference = CType(SelEnt, BlockReference)
            Dim BtrEnt As BlockTableRecord = BrfEnt.BlockTableRecord.GetObject(OpenMode.ForRead)
            TypStr += "_BI"
          ElseIf FilStr = "Circle" Then
            TypStr += "_CI"
          ElseIf FilStr = "DBPoint" Then
            TypStr += "_PT"
          ElseIf FilStr = "Polyline" Then
            ' Closed polylines become polygons (PG) and open ones polylines (PL).
            TypStr += If(CloPln = True, "_PG", "_PL")
          Else
            Dim BreWhere As Integer = 0
          End If
          ' SupExtObjectId.ToList starts a new list from the first id.
          If ExpDic.ContainsKey(TypStr) = False Then
            ExpDic.Add(TypStr, SupExtObjectId.ToList(SelOid))
          Else
            ExpDic.Item(TypStr).Add(SelOid)
          End If
          '
          ' Layer Extents
          '
          If ExtDic.ContainsKey(TypStr) = False Then
            ExtDic.Add(TypStr, SelEnt.GeometricExtents())
          Else
            ' Extents3d is a structure, so it is copied out, widened and stored back; changing the
            ' copy alone would not update the dictionary.
            Dim LayExt As Extents3d = ExtDic.Item(TypStr)
            LayExt.AddExtents(SelEnt.GeometricExtents)
            ExtDic.Item(TypStr) = LayExt
          End If
        Next
        ActTrx.Commit()
      End Using
      '
      ' Update Collector
      '
      ExpGrd.Rows.Clear()
      Dim TypNam As String
      For Each DicKvp As KeyValuePair(Of String, List(Of ObjectId)) In ExpDic
        TypNam = OutputType(DicKvp.Key)
        ' Grid columns: check, key, count, output type, EPSG code and drawing code; rows are then
        ' sorted by the key column.
        ExpGrd.Rows.Add(True, DicKvp.Key, DicKvp.Value.Count, TypNam, EspCod, DwgCod)
      Next
      GenDataGrid.Sort(ExpGrd, 1, "A")
      ExpGrd.CurrentCell = Nothing
    End If
    SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)

  End Sub

  ''' <summary>
  ''' On the import tab it extracts a geodatabase and lists its tables; on the export tab it only
  ''' chooses the output folder.
  ''' </summary>
  Private Sub FilSel_Click(sender As Object, e As EventArgs) Handles FilSel.Click

    '
    ' Which Tab
    '
    Dim TabNam As String = TabCon.SelectedTab.Name
    Select Case TabNam
      Case "ImpPag"
        '
        ' Determine Default File
        '
        Using FolDlg As New FolderBrowserDialog
          '
          ' Set Opening Folder
          '
          FolDlg.Description = "Select Folder"
          FolDlg.ShowNewFolderButton = False
          FolDlg.SelectedPath = FilFol.Text
          Dim FolRes As DialogResult = FolDlg.ShowDialog()

          If FolRes = Windows.Forms.DialogResult.OK Then
            FilFol.Text = FolDlg.SelectedPath
            Me.Cursor = Cursors.WaitCursor
            GenSystem.DoEvents()
            Dim FolNam As String = GenStrings.SplitLast(FilFol.Text, "\")
            '
            ' Run Executable
            '
            System.IO.Directory.CreateDirectory(TmpFol)
            Dim TmpPfx As String = TmpFol + "\tempfile"
            Dim TmpXsd As String = TmpPfx + ".xsd"
            Dim TmpXml As String = TmpPfx + ".xml"
            IO.File.Delete(TmpXsd)
            IO.File.Delete(TmpXml)
            '
            Dim ElpChk As Date = Now
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Extracting [" + FolNam + "] ... ", False)
            GenSystem.DoEvents()
            '
            Using ImpPrc As New System.Diagnostics.Process
              With ImpPrc
                .StartInfo.UseShellExecute = False
                .StartInfo.RedirectStandardOutput = True
                .StartInfo.CreateNoWindow = True
                ' Arguments are the source folder and then the output prefix, the reverse of the
                ' export order.
                .StartInfo.Arguments = GenStrings.InQuotes(FilFol.Text, """") + " " + GenStrings.InQuotes(TmpPfx, """")
                .StartInfo.FileName = ImpFil
                .Start()
                .WaitForExit()
              End With
            End Using
            '
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Extracting [" + FolNam + "] ... " + Now.Subtract(ElpChk).TotalSeconds.ToString("0.0000 Seconds"), True)
            GenSystem.DoEvents()
            Me.Cursor = Cursors.Default

            GenSystem.DoEvents()
            ' Both files must exist; otherwise the extraction is reported as failed.
            If IO.File.Exists(TmpXsd) AndAlso IO.File.Exists(TmpXml) Then
              '
              ' Load Fileset
              '
              Dim ElpChe As Date = Now
              Me.Cursor = Cursors.WaitCursor
              SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Listing Extracted Tables ... ", False)
              GenSystem.DoEvents()
              '
              DatSet.ReadXmlSchema(TmpXsd)
              DatSet.ReadXml(TmpXml)
              '
              ' Add Tables
              '
              ImpGrd.Rows.Clear()
              Dim FilTab As DataTable = DatSet.Tables("_ALLPRJ_")
              ' Each _ALLPRJ_ row becomes a grid row. EPSG 0 means no system: the code cell is
              ' blanked and no alias is looked up.
              For Each FilRow As DataRow In FilTab.Rows
                Dim LayNam As String = FilRow.Item("TblNam")
                Dim EpsCod As String = FilRow.Item("EpsCod")
                Dim ShpTyp As String = FilRow.Item("ShpTyp")
                Dim CrdSys As String = ""
                If EpsCod <> "0" Then
                  CrdSys = Project.FindAliasFromEpsg(CInt(EpsCod))
                Else
                  EpsCod = ""
                End If
                ImpGrd.Rows.Add(True, LayNam, ShpTyp, EpsCod, CrdSys)
              Next
              SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Listing Extracted Tables ... " + Now.Subtract(ElpChe).TotalSeconds.ToString("0.0000 Seconds"), True)
              GenSystem.DoEvents()
              Me.Cursor = Cursors.Default
              GenSystem.DoEvents()

              SupExtEditor.ActEdt.UpdateScreen()
              GenSystem.DoEvents()
              '
              ' Reset Merge Dropdowns
              '
              ResetMerge()
            Else
              MsgBox("Error Reading Source FileGBD Folder", MsgBoxStyle.Exclamation, Me.Text)
            End If
          End If
        End Using
        '
        ' Reset Info Grid
        '
        ImpGrd.CurrentCell = Nothing
      Case "ExpPag"
        '
        ' Determine Default File
        '
        Using FolDlg As New FolderBrowserDialog
          '
          ' Set Opening Folder
          '
          FolDlg.Description = "Output Folder"
          ' Export output folder dialog; cancelling leaves FilFol unchanged.
          FolDlg.ShowNewFolderButton = True
          Dim FolRes As DialogResult = FolDlg.ShowDialog()
          If FolRes = Windows.Forms.DialogResult.OK Then
            FilFol.Text = FolDlg.SelectedPath
          End If
        End Using
        '
    End Select
    GenSystem.DoEvents()

  End Sub

  ''' <summary>
  ''' Checks column 0 of every import row; ImpNon below clears it.
  ''' </summary>
  Private Sub ImpAll_Click(sender As Object, e As EventArgs) Handles ImpAll.Click
    For RowNdx As Integer = 0 To ImpGrd.Rows.Count - 1
      ImpGrd.Item(0, RowNdx).Value = True
    Next
  End Sub

  Private Sub ImpNon_Click(sender As Object, e As EventArgs) Handles ImpNon.Click
    For RowNdx As Integer = 0 To ImpGrd.Rows.Count - 1
      ImpGrd.Item(0, RowNdx).Value = False
    Next
  End Sub

  ''' <summary>
  ''' Saves the current import data set, with the format chosen by extension. An unmatched extension
  ''' saves nothing.
  ''' </summary>
  Private Sub ImpSav_Click(sender As Object, e As EventArgs) Handles ImpSav.Click

    Using SavDlg As New SaveFileDialog
      SavDlg.Filter = "All Supported Formats|*.dtz;*.xlsx;*.xml|" +
                      "Data Set Zip (*.dsz)|*.dsz|" +
                      "Extensible Markup Language (*.xml)|*.xml|" +
                      "Microsoft Excel OpenXML (*.xlsx)|*.xlsx"
      SavDlg.Title = "Specify Output File"
      SavDlg.FileName = IO.Path.ChangeExtension(SupExtEditor.DwgFull(SupExtEditor.ActEdt), ".dsz")
      Dim DlgAns As DialogResult = SavDlg.ShowDialog
      If DlgAns = DialogResult.OK Then
        Select Case IO.Path.GetExtension(SavDlg.FileName).ToUpper
          Case ".DSZ"
            GenDataTable.SaveData(DatSet, SavDlg.FileName)
          Case ".XLSX"
            GenDataTable.SaveXLSx(DatSet, SavDlg.FileName, True)
          Case ".XML"
            GenDataTable.SaveXML(DatSet, SavDlg.FileName)
        End Select
      End If
    End Using

  End Sub

  ''' <summary>
  ''' Applies a chosen system to the selected import rows: column 3 gets the EPSG code and column 4
  ''' the alias. Only a non-empty choice is applied.
  ''' </summary>
  Private Sub ImpSys_Click(sender As Object, e As EventArgs) Handles ImpSys.Click

    Dim SelSys As String = Project.SelectSystem("")
    If SelSys.Length > 0 Then
      For RowNdx As Integer = 0 To ImpGrd.RowCount - 1
        If ImpGrd.Rows(RowNdx).Selected Then
          ImpGrd.Item(3, RowNdx).Value = Project.FindEpsgFromAlias(SelSys)
          ImpGrd.Item(4, RowNdx).Value = SelSys
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Saves the settings, then deletes TmpFol and the six files unpacked on load.
  ''' </summary>
  Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    GenRegistry.RegPutValue("TaltaZa", ObjKey, "AttExt", AttExt.Text)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "AttOvr", AttOvr.Checked)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "ImpExt", ImpExt.Checked)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "ImpZom", ImpZom.Checked)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "LstPag", TabCon.SelectedTab.Name)

    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Removing Temporary Files ... ", False)
    GenSystem.DoEvents()

    If System.IO.Directory.Exists(TmpFol) Then System.IO.Directory.Delete(TmpFol, True)
    IO.File.Delete(ExpFil)
    IO.File.Delete(ExpFil + ".config")
    IO.File.Delete(ImpFil)
    IO.File.Delete(ImpFil + ".config")
    IO.File.Delete(WrpFil)
    IO.File.Delete(DllFil)

    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Removing Temporary Files ... Done", True)
    GenSystem.DoEvents()

  End Sub

  ''' <summary>
  ''' Order: theme, saved settings, drawing code, unpacking the helper files, then default folders.
  ''' </summary>
  Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) = True Then Call GenForms.SetDark(Me, AppSupport.AppUseBlu)
    If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " + Me.Text
    '
    ' Recall Property Settings
    '
    AttExt.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "AttExt", ".jpg")
    AttOvr.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "AttOvr", True)
    ImpExt.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ImpExt", True)
    ImpZom.Checked = GenRegistry.RegGetValue("TaltaZa", ObjKey, "ImpZom", False)
    Dim LstPag As String = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LstPag", "ImpPag")
    ' The saved tab is looked up by its page name.
    TabCon.SelectedTab = TabCon.TabPages.Item(LstPag)

    Using ActTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
      DwgCod = Project.DwgCodeGet
      If GenStrings.IsValid(DwgCod) Then
        Dim SpsRec As Project.PrjDatRec = Project.SystemDetails(DwgCod)
        Me.Text += " - " + Project.DisplayDescription(SpsRec)
      Else
        ImpGrd.Columns("CrdSys").Visible = False
        ImpSys.Enabled = False
      End If
      ActTrx.Commit()
    End Using

    GenSystem.DoEvents()
    '
    ' Extract Executable
    '
    Dim Source As String = My.Application.Info.DirectoryPath + "\SupportExec.bin"
    ' Each file is pulled by name from the bundle into the temp folder, where ExpFil, ImpFil,
    ' WrpFil and DllFil point; the libraries end up beside the executables.
    GenCompression.DecompressFile(Source, IO.Path.GetFileName(ExpFil), IO.Path.GetTempPath)
    GenCompression.DecompressFile(Source, IO.Path.GetFileName(ExpFil + ".config"), IO.Path.GetTempPath)
    GenCompression.DecompressFile(Source, IO.Path.GetFileName(ImpFil), IO.Path.GetTempPath)
    GenCompression.DecompressFile(Source, IO.Path.GetFileName(ImpFil + ".config"), IO.Path.GetTempPath)
    GenCompression.DecompressFile(Source, IO.Path.GetFileName(WrpFil), IO.Path.GetTempPath)
    GenCompression.DecompressFile(Source, IO.Path.GetFileName(DllFil), IO.Path.GetTempPath)
    '
    ' Export Folder
    '
    FilFol.Text = SupExtEditor.DwgPath(SupExtEditor.ActEdt)
    AttFol.Text = FilFol.Text + "Attachments"

    ' With a debugger attached the folder is preset to a fixed path.
    If System.Diagnostics.Debugger.IsAttached Then FilFol.Text = "D:\UserData\Sample_User\Sample Data\Sample.gdb"

  End Sub

  ''' <summary>
  ''' Copies checked fields from the secondary table (MrgSet) into the primary (MrgPrt) by key
  ''' match, then drops the secondary table. Choosing the same table for both does nothing.
  ''' </summary>
  Private Sub MrgBtn_Click(sender As Object, e As EventArgs) Handles MrgBtn.Click
    If MrgPrt.Text.Equals(MrgSet.Text) = False Then

      Dim EchStr As String = "DS> Merging [" + MrgSet.Text + "] > [" + MrgPrt.Text + "] ..."
      SupExtEditor.EchoString(SupExtEditor.ActEdt, vbCrLf + EchStr, False)
      GenSystem.DoEvents()

      Dim PrtTab As DataTable = DatSet.Tables.Item(MrgPrt.Text)
      Dim SetTab As DataTable = DatSet.Tables.Item(MrgSet.Text)

      Dim FldLst As New List(Of String)
      For Each FldNam As String In MrgFds.CheckedItems
        FldLst.Add(FldNam)
      Next

      If FldLst.Count > 0 Then

        Dim PrtCol As DataColumn
        Dim SetCol As DataColumn
        ' Columns missing from the primary are added with the secondary's type and caption, so the
        ' copied values fit.
        For Each FldNam As String In FldLst
          SetCol = SetTab.Columns.Item(FldNam)
          If PrtTab.Columns.Contains(FldNam) = False Then
            PrtCol = PrtTab.Columns.Add(FldNam, SetTab.Columns.Item(FldNam).DataType)
            PrtCol.Caption = SetTab.Columns.Item(FldNam).Caption
          End If
        Next

        Dim RowNdx As Integer = 1
        Dim MrgPrm As String = MrgPrf.Text
        Dim MrgScd As String = MrgSef.Text
        Dim PrmVal As Object
        Dim PrmRws() As DataRow
        For Each SetRow As DataRow In SetTab.Rows

          ' The key value read from the MrgSef column is searched in the primary's MrgPrf column.
          PrmVal = SetRow.Item(MrgScd)
          PrmRws = Nothing

          ' Integers go into the filter unquoted. Strings are quoted with embedded quotes doubled,
          ' e.g. it's becomes 'it''s'. Other types get no lookup, and the row is skipped.
          If PrmVal.GetType.Name = "Int32" Then
            PrmRws = PrtTab.Select(MrgPrm + " = " & PrmVal)
          ElseIf PrmVal.GetType.Name = "Int64" Then
            PrmRws = PrtTab.Select(MrgPrm + " = " & PrmVal)
          ElseIf PrmVal.GetType.Name = "String" Then
            PrmRws = PrtTab.Select(MrgPrm + " = '" & CStr(PrmVal).Replace("'", "''") & "'")
          Else
            Dim BreApt As Integer = 1
          End If
          '
          ' Add Columns to Match
          '
          If PrmRws IsNot Nothing AndAlso PrmRws.Length = 1 Then
            For Each FldNam As String In FldLst
              PrmRws(0).Item(FldNam) = SetRow.Item(FldNam)
            Next
          End If
          '
          RowNdx += 1
        Next
        '
        ' Remove Rows
        '
        Dim SetNam As String = SetTab.TableName
        Dim SetRws() As DataRow
        Dim AllTab As DataTable = DatSet.Tables("_ALLPRJ_")
        SetRws = AllTab.Select("TblNam = '" + SetNam.Replace("'", "''") + "'")
        AllTab.Rows.Remove(SetRws(0))

        ImpGrd.Rows.RemoveAt(GenDataGrid.RowFind(ImpGrd, "LayNam", SetNam))

        DatSet.Tables.Remove(SetNam)
        ResetMerge()
      Else
        MsgBox("No Non-Key Columns to Merge !!!")
      End If

      SupExtEditor.EchoString(SupExtEditor.ActEdt, EchStr + " Done", False)
      GenSystem.DoEvents()

    End If
  End Sub

  Private Sub MrgPrt_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MrgPrt.SelectedIndexChanged
    ' Lists the primary's key candidates, leaving out columns encased in underscores such as
    ' _CRDBEG_, and selects the first.
    If MrgPrt.SelectedIndex > -1 Then
      MrgPrf.Items.Clear()
      Dim PrtTab As DataTable = DatSet.Tables.Item(MrgPrt.Text)
      For Each DatCol As DataColumn In PrtTab.Columns
        If GenStrings.EncasedIn(DatCol.ColumnName, "_") = False Then
          MrgPrf.Items.Add(DatCol.ColumnName)
        End If
      Next
      If MrgPrf.Items.Count > 0 Then
        MrgPrf.SelectedIndex = 0
      End If
    End If
  End Sub

  Private Sub MrgSef_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MrgSef.SelectedIndexChanged

    ' Lists every secondary column except the key. A column is pre-checked only when the primary
    ' lacks it; e.g. with key ID, columns NAME and AREA, and NAME already in the primary, only
    ' AREA is checked.
    MrgFds.Items.Clear()
    For Each ColNam As String In MrgSef.Items
      If ColNam.Equals(MrgSef.Text) = False Then
        MrgFds.Items.Add(ColNam, MrgPrf.Items.Contains(ColNam) = False)
      End If
    Next

  End Sub

  Private Sub MrgSet_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MrgSet.SelectedIndexChanged
    ' Fills the secondary key list the same way; selecting index 0 fires the MrgSef handler, which
    ' fills the field list.
    If MrgSet.SelectedIndex > -1 Then
      MrgSef.Items.Clear()
      Dim PrtTab As DataTable = DatSet.Tables.Item(MrgSet.Text)
      For Each DatCol As DataColumn In PrtTab.Columns
        If GenStrings.EncasedIn(DatCol.ColumnName, "_") = False Then
          MrgSef.Items.Add(DatCol.ColumnName)
        End If
      Next
      If MrgSef.Items.Count > 0 Then
        MrgSef.SelectedIndex = 0
      End If
    End If
  End Sub

  Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
    SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
  End Sub

  ''' <summary>
  ''' Collects extended data values per key across all entities, with keys matched ignoring case.
  ''' The first value for a key is split on commas; later values are added whole. FieldAnalyze turns
  ''' the map into named fields with type codes.
  ''' </summary>
  Private Function ExtendedFields(OidLst As List(Of ObjectId)) As List(Of GenDataTable.DataField)

    Dim ExtDic As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
    For Each OidObj As ObjectId In OidLst
      Dim EntObj As Entity = OidObj.GetObject(OpenMode.ForRead)
      Dim SpeVal As Dictionary(Of String, String) = SupExtEntity.GetExtended(EntObj, "DSMW_XDATA")
      For Each SpeKvp As KeyValuePair(Of String, String) In SpeVal
        If ExtDic.ContainsKey(SpeKvp.Key) Then
          ' The ToUpper lookups still find the key because the dictionary ignores case.
          Dim XtdLst As List(Of String) = ExtDic.Item(SpeKvp.Key.ToUpper)
          XtdLst.Add(SpeKvp.Value)
          ExtDic.Item(SpeKvp.Key.ToUpper) = XtdLst
        Else
          ExtDic.Add(SpeKvp.Key, GenStrings.ToList(SpeKvp.Value, ","))
        End If
      Next
    Next

    Return GenDataTable.FieldAnalyze(ExtDic)

  End Function

  Private Sub ImpGrd_SelectionChanged(sender As Object, e As EventArgs) Handles ImpGrd.SelectionChanged
  End Sub

  ''' <summary>
  ''' Both paths are made absolute. The base is trimmed and given exactly one trailing backslash, so
  ''' C:\Tmp does not match C:\Tmp2\x. Case is ignored, and any exception, such as from invalid path
  ''' characters, returns False.
  ''' </summary>
  Private Function IsWithinFolder(BasFol As String, FilPth As String) As Boolean
    Try
      Dim BasFul As String = IO.Path.GetFullPath(BasFol).TrimEnd("\"c, "/"c) + "\"
      Dim FilFul As String = IO.Path.GetFullPath(FilPth)
      Return FilFul.StartsWith(BasFul, StringComparison.OrdinalIgnoreCase)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Private Function OutputType(LayNam As String) As String

    Dim [Default] As String = "???"
    ' Takes the text after the last underscore, e.g. ROADS_PL gives Polyline. A name with no
    ' underscore is used whole, and unmatched suffixes such as BI give ???.
    Dim TypPrt As String = LayNam.Substring(LayNam.LastIndexOf("_") + 1)

    Select Case TypPrt
      Case "CI"
        [Default] = "Point"
      Case "PL"
        [Default] = "Polyline"
      Case "PG"
        [Default] = "Polygon"
      Case "PT"
        [Default] = "Point"
    End Select

    Return [Default]

  End Function

  ''' <summary>
  ''' Clears all five merge lists and fills the primary and secondary lists with every table name in
  ''' _ALLPRJ_.
  ''' </summary>
  Private Sub ResetMerge()
    '
    ' Reset Merge Lists
    '
    MrgPrt.Items.Clear()
    MrgPrf.Items.Clear()
    MrgSet.Items.Clear()
    MrgSef.Items.Clear()
    MrgFds.Items.Clear()

    Dim AllTab As DataTable = DatSet.Tables("_ALLPRJ_")
    Dim TblNam As String
    For Each AllRow As DataRow In AllTab.Rows
      TblNam = AllRow.Item("TblNam")
      MrgPrt.Items.Add(TblNam)
      MrgSet.Items.Add(TblNam)
    Next
  End Sub

End Class
