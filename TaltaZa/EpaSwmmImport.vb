' Reads an EPA SWMM input file into tables and point dictionaries, then draws the network into
' model space. FilSel_Click clears and refills all the shared dictionaries and DatSet, and enables
' Accept once a file has been read. Accept_Click uses that state in one transaction to draw
' subcatchment polygons with templated labels and dashed lines to their outlet nodes, coordinate
' and symbol markers, and conduit polylines grouped with their labels. It also stores a
' subcatchment attribute table keyed by entity handle. Form settings are saved to the registry on
' close and restored on load.
Imports System.IO

Imports DotNetSupp
Imports DNS = DotNetSupp.GenStrings

Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface
Imports Teigha.LayerServices
Imports Teigha.TextEditorInterface

Public Class EpaSwmmImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds one table per section in the header-parsed list (CONDUITS, JUNCTIONS, SUBCATCHMENTS),
    ''' each named without its brackets.
    ''' </summary>
    Private DatSet As New DataSet
    ''' <summary>
    ''' Conduit name mapped to its end node names: Item1 comes from FromNode or InletNode, Item2
    ''' from ToNode or OutletNode.
    ''' </summary>
    Private ConDic As New Dictionary(Of String, DNS.StringPair)
    ''' <summary>
    ''' Node name mapped to its X,Y point; when a name repeats, the first point read is kept.
    ''' </summary>
    Private CrdDic As New Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Subcatchment name (column 0) mapped to the value in column 2 of its row, which Accept_Click
    ''' then looks up in CrdDic as a node name.
    ''' </summary>
    Private DasDic As New Dictionary(Of String, String)
    Private SymDic As New Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Polygon vertex lists per subcatchment name, kept in file order with exact repeated points
    ''' dropped.
    ''' </summary>
    Private GonDic As New Dictionary(Of String, List(Of Point3d))
    ''' <summary>
    ''' Intermediate conduit vertices per conduit name, placed between the two end nodes when the
    ''' conduit is drawn.
    ''' </summary>
    Private VtxDic As New Dictionary(Of String, List(Of Point3d))
    ''' <summary>
    ''' Used as the registry section for saved settings and as the help topic.
    ''' </summary>
    Private ObjKey As String = "EpaSwmImp"

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click

        ' Everything drawn below is committed together at the end; an exception before Commit
        ' leaves the drawing unchanged.
        Using DbsTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BlkRec As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            Dim ConPlyId As ObjectId = LtypeAdd(ActDbs, "DASHED")

            'Catchments
            If Not GonDic.Count = 0 Then

                'Build Data Table
                Dim CatDat As New DataTable
                ' CatDat gets columns only when a SUBCATCHMENTS table was parsed: first Handle,
                ' then a copy of every source column. Without that table it stays empty, and the
                ' check near the end skips saving it.
                If DatSet.Tables.Contains("SUBCATCHMENTS") Then
                    CatDat.TableName = "SubCatchments"
                    CatDat.Columns.Add("Handle", GetType(String))
                    Dim OutTab As DataTable = DatSet.Tables("SUBCATCHMENTS")
                    For Each ColOut As DataColumn In OutTab.Columns
                        CatDat.Columns.Add(ColOut.ColumnName, ColOut.DataType)
                    Next
                End If

                Dim TxtHgt As Double = DNS.ToDouble(CatSiz.Text)
                Dim CatLayId As ObjectId = LayerAdd(ActDbs, "Polygons", 7)

                For Each Amber As KeyValuePair(Of String, List(Of Point3d)) In GonDic
                    Dim TxtStr As String = LabTpl.Text
                    Dim CatPnt As New Point3d
                    Dim CatId As ObjectId = ObjectId.Null

                    Dim Gon As List(Of Point3d) = Amber.Value
                    ' With tab index 0, which MainForm_Load forces, each vertex list becomes a
                    ' closed polyline and the template's <Name> token takes the subcatchment key.
                    If TabCon.SelectedIndex = 0 Then
                        Dim Cat As Polyline = AddLwPolyline(BlkRec, Gon, Nothing)
                        Cat.LayerId = CatLayId
                        Cat.Closed = True
                        CatId = Cat.ObjectId
                        TxtStr = TxtStr.Replace("<Name>", Amber.Key)
                    ElseIf TabCon.SelectedIndex = 1 Then

                    End If

                    If DatSet.Tables.Contains("SUBCATCHMENTS") Then
                        Dim CatTab As DataTable = DatSet.Tables("SUBCATCHMENTS")
                        ' Single quotes are doubled so a name containing an apostrophe still forms
                        ' a valid filter expression. Only an exact single match adds a data row.
                        Dim CatRow() As DataRow = CatTab.Select("Name = '" & Amber.Key.Replace("'", "''") & "'")
                        If CatRow.Length = 1 Then
                            ' The polyline handle in hex becomes the row's Handle value, which
                            ' ties the stored attributes to the drawn entity.
                            Dim CatHan As String = CatId.Handle.Value.ToString("X")
                            Dim CatDtRow As DataRow = CatDat.Rows.Add(CatHan)
                            For Each ColTab As DataColumn In CatTab.Columns
                                Dim ColNam As String = ColTab.ColumnName
                                If Not IsDBNull(CatRow(0)(ColNam)) Then
                                    ' Each non-null column value fills the matching CatDat cell
                                    ' and replaces its <Column> token in the label. For example,
                                    ' Name S1 and Area 4.5 turn the default template into S1 and
                                    ' 4.5 on two lines. Tokens for null columns stay as literal
                                    ' text.
                                    Dim ActStr As String = CatRow(0)(ColNam)
                                    If CatDat.Columns.Contains(ColNam) Then CatDtRow(ColNam) = ActStr
                                    TxtStr = TxtStr.Replace("<" & ColNam & ">", ActStr)
                                End If
                                If ColNam.Equals("Name") Then
                                    ' Column 0 of the matched row is the DasDic key. The node
                                    ' named in column 2 supplies CatPnt, the far end of the leader
                                    ' line.
                                    Dim SubStr As String = CatRow(0)(0)
                                    If DasDic.ContainsKey(SubStr) Then
                                        If CrdDic.ContainsKey(DasDic(SubStr)) Then CatPnt = CrdDic(DasDic(SubStr))
                                    End If
                                End If
                            Next
                        End If
                    End If

                    'Add Text
                    Dim TxtPnt As New Point3d
                    If TabCon.SelectedIndex = 0 Then
                        ' The label sits at a centroid computed with the AlwaysInside method. The
                        ' alignment list index is passed plus one, so list index 0 becomes value
                        ' 1.
                        TxtPnt = Centroid(Gon, CentroidMethod.AlwaysInside)
                        Dim Txt As MText = AddMtext(BlkRec, TxtPnt, 0, AliLst.SelectedIndex + 1, TxtStr).GetObject(OpenMode.ForWrite)
                        Txt.TextHeight = TxtHgt
                    ElseIf TabCon.SelectedIndex = 1 Then

                    End If

                    'Add connecting line
                    If CatPnt.IsValid Then
                        ' A two-point dashed polyline runs from the label point to the outlet
                        ' node's coordinate.
                        Dim Pnts As New List(Of Point3d)(2)
                        Pnts.Add(TxtPnt)
                        Pnts.Add(CatPnt)
                        Dim ConLin As Polyline = AddLwPolyline(BlkRec, Pnts, Nothing)
                        ConLin.LayerId = CatLayId
                        ConLin.LinetypeId = ConPlyId

                        ' Two vertices at plus and minus 0.1×text height, each with bulge 1 (a
                        ' semicircle), close into a full circle at the label point. With text
                        ' height 50 the circle is 10 across and drawn 5 wide.
                        Dim CatCrs As New Polyline
                        CatCrs.SetDatabaseDefaults()
                        CatCrs.AddVertexAt(0, New Point2d(TxtPnt.X - TxtHgt * 0.1, TxtPnt.Y), 1, TxtHgt * 0.1, TxtHgt * 0.1)
                        CatCrs.AddVertexAt(1, New Point2d(TxtPnt.X + TxtHgt * 0.1, TxtPnt.Y), 1, TxtHgt * 0.1, TxtHgt * 0.1)
                        CatCrs.Closed = True
                        CatCrs.LayerId = CatLayId
                        BlkRec.AppendEntity(CatCrs)
                        DbsTrn.AddNewlyCreatedDBObject(CatCrs, True)

                    End If

                Next

                ' The table is saved only when it has both columns and rows, under the key
                ' EntityData derives from the name SubCatchments.
                If CatDat.Columns.Count > 0 AndAlso CatDat.Rows.Count > 0 Then
                    Dim DtaKey As String = EntityData.TableKey(CatDat.TableName)
                    EntityData.SetDataTable(DtaKey, CatDat)
                End If

            End If

            'Coordinates
            If Not CrdDic.Count = 0 Then
                Dim MrkLayId As ObjectId = LayerAdd(ActDbs, "EPA-SWMM-COORDINATES", 8)
                For Each Blue As KeyValuePair(Of String, Point3d) In CrdDic
                    ' Each node gets a marker labelled with its name, with an empty note string.
                    Dim CrdId As ObjectId = GeoMarker.Add(New GeoMarker.MarkerData With {.InsPnt = Blue.Value, .TxtStr = Blue.Key, .NotStr = ""})
                    Dim CrdObj As Entity = CrdId.GetObject(OpenMode.ForWrite)
                    CrdObj.LayerId = MrkLayId
                Next
            End If

            'Conduits
            If Not ConDic.Count = 0 AndAlso Not CrdDic.Count = 0 Then
                Dim ConSym As Double = DNS.ToDouble(ConSiz.Text)
                Dim ConLayId As ObjectId = LayerAdd(ActDbs, "EPA-SWMM-CONDUITS", 8)
                ' The current text style is read so each conduit label's annotative setting
                ' matches it.
                Dim ConTxtSty As TextStyleTableRecord = ActDbs.Textstyle.GetObject(OpenMode.ForRead)
                For Each Red As KeyValuePair(Of String, DNS.StringPair) In ConDic
                    Dim ConIds As New List(Of ObjectId)
                    'Polyline
                    Dim Pnts As New List(Of Point3d)
                    Pnts.Add(CrdDic(Red.Value.Item1))
                    ' Intermediate vertices go between the two end nodes in the order they were
                    ' read.
                    If VtxDic.ContainsKey(Red.Key) Then
                        For Each Orange As Point3d In VtxDic(Red.Key)
                            Pnts.Add(Orange)
                        Next
                    End If
                    Pnts.Add(CrdDic(Red.Value.Item2))
                    Dim ConPly As Polyline = AddLwPolyline(BlkRec, Pnts, Nothing)
                    ConPly.LayerId = ConLayId
                    ConIds.Add(ConPly.ObjectId)

                    'Text
                    Dim TxtPnt As Point3d = HalfWayTo(ConPly.StartPoint, ConPly.EndPoint)
                    Dim TxtAng As Double = AngleMath(ConPly.StartPoint, ConPly.EndPoint)
                    ' Angles in (π/2, 3π/2] are turned by π so labels never read upside down. A
                    ' conduit drawn right to left at π becomes 2π, which reads left to right.
                    If TxtAng > Math.PI / 2 AndAlso TxtAng <= 3 * Math.PI / 2 Then TxtAng += Math.PI
                    Dim ConTxt As MText = AddMtext(BlkRec, TxtPnt, TxtAng, 5, Red.Key).GetObject(OpenMode.ForWrite)
                    ConTxt.TextHeight = ConSym
                    ' The background fill, 1.1 times the text size and in the background colour,
                    ' masks the conduit line behind the label.
                    ConTxt.BackgroundFill = True
                    ConTxt.BackgroundScaleFactor = 1.1
                    ConTxt.UseBackgroundColor = True
                    ConTxt.LayerId = ConLayId
                    ConTxt.Annotative = ConTxtSty.Annotative
                    ConIds.Add(ConTxt.ObjectId)

                    ' The polyline and its label go into an anonymous group so they select and
                    ' move together.
                    Dim CrdGrp As Group = GroupAddAnon("")
                    AddObjectIds(CrdGrp, ConIds.ToArray)

                Next
            End If

            'Symbols
            If Not SymDic.Count = 0 Then
                Dim SymLayId As ObjectId = LayerAdd(ActDbs, "EPA-SWMM-SYMBOLS", 8)
                For Each Blue As KeyValuePair(Of String, Point3d) In SymDic
                    ' Symbols are drawn like coordinates: one named marker per entry on its own
                    ' layer.
                    Dim SymId As ObjectId = GeoMarker.Add(New GeoMarker.MarkerData With {.InsPnt = Blue.Value, .TxtStr = Blue.Key, .NotStr = ""})
                    Dim SymObj As Entity = SymId.GetObject(OpenMode.ForWrite)
                    SymObj.LayerId = SymLayId
                Next
            End If

            DbsTrn.Commit()

        End Using

        ' The form closes after the commit.
        Me.Close()

    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilSel_Click(sender As Object, e As EventArgs) Handles FilSel.Click

        Using FilDlg As New OpenFileDialog
            FilDlg.Filter = "EPA SWMM Input File (*.inp)|*.inp"
            FilDlg.Title = "Select Input File"
            ' Cancelling the dialog returns before anything is cleared, so previously loaded data
            ' stays usable.
            If Not FilDlg.ShowDialog = Windows.Forms.DialogResult.OK Then Exit Sub

            'Clear
            ConDic.Clear()
            CrdDic.Clear()
            SymDic.Clear()
            GonDic.Clear()
            VtxDic.Clear()
            DasDic.Clear()
            DatSet.Tables.Clear()

            CatGrd.Rows.Clear()
            FldLst.Items.Clear()
            TblLst.Items.Clear()
            CatGrd.Columns.Clear()
            Dim StrTim As Date = Now
            Cursor = Cursors.WaitCursor

            ' The data set takes the file name without its extension.
            DatSet.DataSetName = Path.GetFileNameWithoutExtension(FilDlg.FileName)
            EchoString(ActEdt, "DS> Reading SWMM Input File ... ", False) : GenSystem.DoEvents()

            Using InpStm As New FileStream(FilDlg.FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using InpTxt As New StreamReader(InpStm)

                    Dim ConPnt, CrdPnt, SymPnt, GonPnt As Point3d

                    Dim ObjCod As String = ""
                    Dim ArySet() As String = {"[CONDUITS]", "[JUNCTIONS]", "[SUBCATCHMENTS]"}

                    Dim DatLst As List(Of String)
                    Dim InpStr As String = ""
                    Dim VarLst As List(Of String)

                    Dim FieCnt As Integer
                    Dim TblNam, FieNam, StrTxt As String
                    Dim RowDat As DataRow
                    Dim AncRow, IntVal, FloVal As Integer
                    Dim FroToPar As DNS.StringPair

                    Dim SecLst As List(Of String) = New List(Of String)(ArySet)

                    Do While InpTxt.Peek >= 0

                        ' Tabs become spaces so that splitting on a single space works for every
                        ' section.
                        InpStr = InpTxt.ReadLine.Trim.Replace(vbTab, " ")

                        ' A blank line ends the current section. ObjCod is cleared, so later lines
                        ' are ignored until the next [header].
                        If DNS.IsInvalid(InpStr) Then
                            ObjCod = ""
                        ElseIf InpStr.StartsWith("[") And InpStr.EndsWith("]") Then
                            ObjCod = InpStr.ToUpper
                            SetStatus(ActEdt, ObjCod)

                            'Capture Section Fields
                            If SecLst.Contains(ObjCod) Then
                                Dim SecInf As New List(Of String)
                                Do While Not InpStr.StartsWith(";;-")
                                    InpStr = InpTxt.ReadLine.Trim.Replace(vbTab, " ")
                                    SecInf.Add(InpStr.Replace(";;", ""))
                                Loop
                                ' After the ;; marks are removed, each dash run separated by one
                                ' space defines a column. For example, -------- ------ gives
                                ' widths 8 and 6.
                                VarLst = New List(Of String)(SecInf(SecInf.Count - 1).Split(" "c))
                                TblNam = ObjCod.Replace("[", "").Replace("]", "")
                                Dim OutTab As DataTable = DatSet.Tables.Add(TblNam)
                                SecInf.RemoveAt(SecInf.Count - 1)
                                FieCnt = 0
                                AncRow = 0
                                For Each FieVar As String In VarLst
                                    StrTxt = ""
                                    ' For each column, the text in the same character span of
                                    ' every header line is joined and stripped of spaces. Inlet
                                    ' over Node becomes InletNode. The span includes one extra
                                    ' trailing character, and the start offset then advances past
                                    ' the run and its separator.
                                    AncRow = FieCnt + FieVar.Length
                                    For Each StrRow As String In SecInf
                                        If AncRow < StrRow.Length Then
                                            StrTxt &= StrRow.Substring(FieCnt, AncRow - FieCnt + 1).Trim
                                        Else
                                            StrTxt &= StrRow.Substring(FieCnt).Trim
                                        End If
                                    Next
                                    FieNam = DNS.StripSpaces(StrTxt)
                                    ' Name and node columns are typed String; every other column
                                    ' is Double.
                                    Select Case FieNam.ToUpper
                                        Case "NAME", "FROMNODE", "INLETNODE", "OUTLET", "OUTLETNODE", "TONODE", "RAINGAGE"
                                            OutTab.Columns.Add(FieNam, GetType(String))
                                        Case Else
                                            OutTab.Columns.Add(FieNam, GetType(Double))
                                    End Select
                                    ' Subcatchment field names fill FldLst for inserting tokens
                                    ' into the label template.
                                    If ObjCod = "[SUBCATCHMENTS]" Then FldLst.Items.Add(FieNam)
                                    FieCnt += FieVar.Length + 1
                                Next

                                ' Data rows are read until a blank line, skipping ;-comments. Runs
                                ' of spaces are collapsed, and the i-th token goes into the i-th
                                ' column.
                                Do
                                    InpStr = InpTxt.ReadLine.Trim.Replace(vbTab, " ")

                                    If DNS.IsValid(InpStr) AndAlso Not InpStr.StartsWith(";") Then
                                        DatLst = DNS.Trimmed(New List(Of String)(DNS.StripDouble(InpStr).Split(" "c)))
                                        RowDat = OutTab.Rows.Add()
                                        For FieInt As Integer = 0 To DatLst.Count - 1
                                            If OutTab.Columns(FieInt).DataType Is GetType(Boolean) Then
                                                IntVal = 1
                                            ElseIf OutTab.Columns(FieInt).DataType Is GetType(Double) Then
                                                ' An asterisk leaves a numeric cell DBNull.
                                                ' Otherwise Val reads the leading number, and text
                                                ' with no number gives 0.
                                                If Not DatLst(FieInt) = "*" Then RowDat(FieInt) = Val(DatLst(FieInt))
                                            ElseIf OutTab.Columns(FieInt).DataType Is GetType(Integer) Then
                                                FloVal = 1
                                            ElseIf OutTab.Columns(FieInt).DataType Is GetType(String) Then
                                                RowDat(FieInt) = DatLst(FieInt)
                                            End If
                                        Next
                                        ' Each conduit row adds its end node pair. The node
                                        ' columns are looked up by the names the header parsing
                                        ' produced.
                                        If ObjCod = "[CONDUITS]" Then
                                            FroToPar = New DNS.StringPair
                                            If OutTab.Columns.Contains("FromNode") Then
                                                FroToPar.Item1 = RowDat("FromNode")
                                            ElseIf OutTab.Columns.Contains("InletNode") Then
                                                FroToPar.Item1 = RowDat("InletNode")
                                            End If
                                            If OutTab.Columns.Contains("ToNode") Then
                                                FroToPar.Item2 = RowDat("ToNode")
                                            ElseIf OutTab.Columns.Contains("OutletNode") Then
                                                FroToPar.Item2 = RowDat("OutletNode")
                                            End If
                                            ConDic.Add(DatLst(0), FroToPar)
                                        ElseIf ObjCod = "[SUBCATCHMENTS]" Then
                                            DasDic.Add(RowDat(0), RowDat(2))
                                        End If
                                    End If
                                Loop Until DNS.IsInvalid(InpStr)

                                TblLst.Items.Add(TblNam)
                            End If
                        ElseIf Not InpStr.StartsWith(";") Then

                            ' Other sections are read directly as name, X, Y. COORDINATES and
                            ' SYMBOLS keep the first point per name. POLYGONS and VERTICES append
                            ' points but drop exact repeats, so a closing point equal to the first
                            ' is skipped; Accept_Click closes the polygon with Closed.
                            Select Case ObjCod
                                Case "[COORDINATES]"
                                    DatLst = DNS.Trimmed(New List(Of String)(DNS.StripDouble(InpStr).Split(" "c)))
                                    CrdPnt = New Point3d(DNS.ToDouble(DatLst(1)), DNS.ToDouble(DatLst(2)), 0)
                                    If Not CrdDic.ContainsKey(DatLst(0)) Then CrdDic.Add(DatLst(0), CrdPnt)
                                Case "[POLYGONS]"
                                    DatLst = DNS.Trimmed(New List(Of String)(DNS.StripDouble(InpStr).Split(" "c)))
                                    GonPnt = New Point3d(DNS.ToDouble(DatLst(1)), DNS.ToDouble(DatLst(2)), 0)
                                    If Not GonDic.ContainsKey(DatLst(0)) Then GonDic.Add(DatLst(0), New List(Of Point3d))
                                    If Not GonDic(DatLst(0)).Contains(GonPnt) Then GonDic(DatLst(0)).Add(GonPnt)
                                Case "[SYMBOLS]"
                                    DatLst = DNS.Trimmed(New List(Of String)(DNS.StripDouble(InpStr).Split(" "c)))
                                    SymPnt = New Point3d(DNS.ToDouble(DatLst(1)), DNS.ToDouble(DatLst(2)), 0)
                                    If Not SymDic.ContainsKey(DatLst(0)) Then SymDic.Add(DatLst(0), SymPnt)
                                Case "[VERTICES]"
                                    DatLst = DNS.Trimmed(New List(Of String)(DNS.StripDouble(InpStr).Split(" "c)))
                                    ConPnt = New Point3d(DNS.ToDouble(DatLst(1)), DNS.ToDouble(DatLst(2)), 0)
                                    If Not VtxDic.ContainsKey(DatLst(0)) Then VtxDic.Add(DatLst(0), New List(Of Point3d))
                                    If Not VtxDic(DatLst(0)).Contains(ConPnt) Then VtxDic(DatLst(0)).Add(ConPnt)
                            End Select
                        End If
                    Loop

                    InpTxt.Close()
                End Using
                InpStm.Close()
            End Using

            SetStatus(ActEdt, "")
            ' The elapsed read time is echoed in seconds to four decimals.
            EchoString(ActEdt, "DS> Reading SWMM Input File ... " & Now.Subtract(StrTim).TotalSeconds.ToString("0.0000 Seconds"), True) : GenSystem.DoEvents()

            FilNam.Text = FilDlg.FileName
            ' The subcatchment table is picked for display in the table list.
            TblLst.Text = "SUBCATCHMENTS"

            Cursor = Cursors.Default

            ' Drawing becomes possible only after a file has been read.
            Accept.Enabled = True

        End Using

    End Sub

    Private Sub FldIns_Click(sender As Object, e As EventArgs) Handles FldIns.Click
        ' The token is pasted through the clipboard at the template's caret, replacing any
        ' selected text and overwriting the clipboard's previous contents.
        Dim InsStr As String = "<" & FldLst.Text & ">"
        My.Computer.Clipboard.SetText(InsStr)
        LabTpl.Focus()
        LabTpl.Paste()
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' These are the settings that MainForm_Load restores.
        RegPutValue("TaltaZa", ObjKey, "AliOpt", AliLst.SelectedIndex)
        RegPutValue("TaltaZa", ObjKey, "CatSiz", CatSiz.Text)
        RegPutValue("TaltaZa", ObjKey, "ConSiz", ConSiz.Text)
        RegPutValue("TaltaZa", ObjKey, "LabTpl", LabTpl.Text)
        RegPutValue("TaltaZa", ObjKey, "TabCon", TabCon.SelectedIndex)

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)

        ' The default template is <Name> and <Area> on two lines, separated by CR LF.
        LabTpl.Text = RegGetValue("TaltaZa", ObjKey, "LabTpl", "<Name>" & Chr(13) & Chr(10) & "<Area>")
        AliLst.SelectedIndex = RegGetValue("TaltaZa", ObjKey, "AliOpt", 4)
        CatSiz.Text = RegGetValue("TaltaZa", ObjKey, "CatSiz", "50.0")
        ConSiz.Text = RegGetValue("TaltaZa", ObjKey, "ConSiz", "20.0")
        TabCon.SelectedIndex = RegGetValue("TaltaZa", ObjKey, "TabCon", 0)

        ' The tab is forced to 0 and locked whatever value was stored, so only the polygon drawing
        ' path in Accept_Click runs.
        TabCon.SelectedIndex = 0
        TabCon.Enabled = False

    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt, ObjKey)
    End Sub

    Private Sub TblLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TblLst.SelectedIndexChanged
        ' The grid shows the chosen parsed table, and the label is title-cased, so SUBCATCHMENTS
        ' becomes Subcatchments:.
        FillFromData(CatGrd, DatSet.Tables(TblLst.Text))
        CatGrd.AutoResizeColumns()
        CatGrd.AllowUserToAddRows = False
        TblLbl.Text = DNS.ToCase(TblLst.Text, DNS.CaseMethod.Title) & ":"
    End Sub

    Private Sub TbrBro_Click(sender As Object, e As EventArgs) Handles TbrBro.Click
        ' This and the following toolbar handlers export the grid's current table to a browser,
        ' clipboard, Excel, file, drawing table or Word.
        SendToBrowser(CatGrd)
    End Sub

    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        SendToClipboard(CatGrd)
    End Sub

    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        SendToExcel(CatGrd, False)
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        SendToFile(CatGrd)
    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click
        SendToTable(CatGrd)
    End Sub

    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        SendToWord(CatGrd, False)
    End Sub

End Class
