' Import helpers map each source file listed in ImpGrd to a drawing object type and a property
' string, save and restore those mappings as a "SET-SMI" DataTable through SaveData and LoadData,
' show the current row's properties in PrpGrd, and attach a relative hyperlink to an entity when
' its photo is found under the drawing folder. Export handlers fill ExpLst with categories read
' from the active database (group names, layer groups or model-space object classes) and rebuild
' ExpDic, which maps each category name to the ObjectIds it covers. Property strings are "key:
' value" fields separated by "|" or by line breaks. ExpAll and the Object Type scan raise IsInit
' while they fill or check ExpLst, and every export handler that changes the list then calls
' ExpLst_ItemCheck once with Nothing arguments.
Imports System.IO

Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.LayerManager

Imports DotNetSupp

Imports SupGenDictionary = DotNetSupp.SupGenDictionary

Partial Public Class MapShapeMan
    Inherits System.Windows.Forms.Form

#Region " IMPORT Code "
    ''' <summary>
    ''' Adds a hyperlink only when ImpHyp is checked and the source record holds a valid "Photo"
    ''' value. It searches DwgFol.Text and all of its subfolders for that file name. A link is added
    ''' only when exactly one file matches, so a missing or ambiguous photo leaves the entity
    ''' unchanged. The link name is the found path made relative to the active drawing's full path,
    ''' and the description is that name without its extension.
    ''' </summary>
    Public Sub ImportHyperCheck(ByRef AddEnt As Entity, SrcDic As Dictionary(Of String, String))
        Dim LnkNam As String
        Dim RelFls As List(Of String)

        If ImpHyp.Checked AndAlso
           SrcDic.ContainsKey("Photo") AndAlso
           GenStrings.IsValid(SrcDic("Photo")) Then

            ' Only the file name part of Photo is used as the search pattern, so "img/P001.jpg"
            ' searches for "P001.jpg" anywhere below the drawing folder.
            RelFls = New List(Of String)(Directory.GetFiles(DwgFol.Text, System.IO.Path.GetFileName(SrcDic("Photo")).Replace("/", "\"), SearchOption.AllDirectories))
            If RelFls.Count = 1 Then
                LnkNam = GenSystem.GetRelativePath(DwgFull(ActEdt), RelFls(0))
                Using Hyprs As HyperLinkCollection = AddEnt.Hyperlinks
                    Using NewHypr As HyperLink = New HyperLink
                        NewHypr.Name = LnkNam
                        NewHypr.Description = System.IO.Path.GetFileNameWithoutExtension(LnkNam)
                        Hyprs.Add(NewHypr)
                    End Using
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores saved mappings onto rows already in ImpGrd. Each saved row is matched to the first
    ''' grid row whose Fil cell equals the saved Fil, and saved rows with no such grid row are
    ''' ignored. Prp is always copied to the matched row, but Drw is copied only when DrwCol offers
    ''' that value as one of its items, so a stale object type does not reach the cell.
    ''' </summary>
    Private Sub ImportLoadSet(FilNam As String)
        Dim CurTab As DataTable
        Dim CurRow As DataRow

        CurTab = New DataTable("SET-SMI")
        Call LoadData(CurTab, FilNam)

        For Each CurRow In CurTab.Rows
            For ItmIdx As Integer = 0 To ImpGrd.RowCount - 1
                If ImpGrd(FilCol.Index, ItmIdx).Value.Equals(CurRow("Fil")) Then
                    If DrwCol.Items.Contains(CurRow("Drw")) Then ImpGrd(DrwCol.Index, ItmIdx).Value = CurRow("Drw")
                    ImpGrd(PrpCol.Index, ItmIdx).Value = CurRow("Prp")
                    For ColIdx As Integer = 1 To ImpGrd.ColumnCount - 1
                        ' Replaces DBNull values from column 1 onward with "", so the matched row
                        ' holds strings for later string handling such as the Trim in
                        ' ImportMainToGrid.
                        If IsDBNull(ImpGrd(ColIdx, ItmIdx).Value) Then ImpGrd(ColIdx, ItmIdx).Value = ""
                    Next
                    ' Stops at the first matching grid row, so a file listed twice in the grid
                    ' gets the saved values only once.
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds PrpGrd from the Prp cell of the current ImpGrd row, one grid row per parsed key,
    ''' with the key shown followed by a colon. It does nothing when no cell is current, and it
    ''' leaves PrpGrd empty when the cell is blank.
    ''' </summary>
    Private Sub ImportMainToGrid()
        Dim CelStr As String
        Dim PrpDic As Dictionary(Of String, String)

        If ImpGrd.CurrentCell IsNot Nothing Then

            PrpGrd.Rows.Clear()

            CelStr = ImpGrd(PrpCol.Index, ImpGrd.CurrentCell.RowIndex).FormattedValue.Trim
            If GenStrings.IsValid(CelStr) Then
                PrpDic = ImportPropToDict(CelStr)
                For Each FldPar As KeyValuePair(Of String, String) In PrpDic
                    PrpGrd.Rows.Add(FldPar.Key & ":", FldPar.Value)
                Next
            End If

            ' Clears the selection so that no property cell starts out active after the rebuild.
            PrpGrd.CurrentCell = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Turns a numeric file type code into an object type name, and returns "" for any unlisted
    ''' code. These are the same codes that the Object Type export appends as suffixes: (03) and
    ''' (05) for open and closed 2D or lightweight polylines, and (13) and (15) for open and closed
    ''' 3D polylines.
    ''' </summary>
    Private Function ImportObjectType(FilTyp As Integer) As String
        Dim Rtn As String

        Rtn = ""
        Select Case FilTyp
            Case 1 : Rtn = "Point"
            Case 3 : Rtn = "Polyline2d"
            Case 5 : Rtn = "Polyline2d"
            Case 11 : Rtn = "CogoPoint"
            Case 13 : Rtn = "Polyline3d"
            Case 15 : Rtn = "Polyline3d"
        End Select

        Return Rtn
    End Function

    ''' <summary>
    ''' Returns a one-element list holding the display label for a type name, for example
    ''' "Polyline3d" gives "Polyline (3D)". Names not listed pass through unchanged.
    ''' </summary>
    Private Function ImportPropCodes(SrcStr As String) As List(Of String)
        Dim Rtn As List(Of String)

        Rtn = New List(Of String)

        Select Case SrcStr
            Case "CogoPoint" : Rtn.Add("Cogo Point")
            Case "FeatureLine" : Rtn.Add("Feature Line")
            Case "MultiLine" : Rtn.Add("MLine")
            Case "Polyline2d" : Rtn.Add("Polyline")
            Case "Polyline3d" : Rtn.Add("Polyline (3D)")
            Case Else : Rtn.Add(SrcStr)
        End Select

        Return Rtn
    End Function

    ''' <summary>
    ''' Parses a property string into a dictionary. The key and value of each field are split on ":"
    ''' using GenStrings.SplitFirst and SplitLast, then trimmed, so "Layer: Roads" gives the key
    ''' "Layer" and the value "Roads". Dictionary.Add raises an exception if the same key appears
    ''' twice in the string.
    ''' </summary>
    Private Function ImportPropToDict(PrpStr As String) As Dictionary(Of String, String)
        Dim Rtn As Dictionary(Of String, String)
        Dim PrpLst As List(Of String)
        Dim PrpKey As String
        Dim PrpVal As String

        Rtn = New Dictionary(Of String, String)

        ' Normalising line breaks to "|" first lets multi-line cell text and pipe-separated text
        ' be parsed the same way.
        PrpStr = PrpStr.Replace(Environment.NewLine, "|")
        PrpLst = New List(Of String)(PrpStr.Split("|"))
        For Each FldStr As String In PrpLst
            PrpKey = GenStrings.SplitFirst(FldStr, ":").Trim
            PrpVal = GenStrings.SplitLast(FldStr, ":").Trim
            Rtn.Add(PrpKey, PrpVal)
        Next

        Return Rtn
    End Function

    ''' <summary>
    ''' Writes one row per ImpGrd row into the Fil, Drw and Prp columns under the table name
    ''' "SET-SMI". These are exactly the names that ImportLoadSet reads back.
    ''' </summary>
    Private Sub ImportSaveSet(FilNam As String)
        Dim CurTab As DataTable
        Dim CurRow As DataRow

        CurTab = New DataTable("SET-SMI")
        CurTab.Columns.Add("Fil", GetType(String))
        CurTab.Columns.Add("Drw", GetType(String))
        CurTab.Columns.Add("Prp", GetType(String))

        For ItmIdx As Integer = 0 To ImpGrd.RowCount - 1
            CurRow = CurTab.Rows.Add
            CurRow("Fil") = ImpGrd(FilCol.Index, ItmIdx).Value
            CurRow("Drw") = ImpGrd(DrwCol.Index, ItmIdx).Value
            CurRow("Prp") = ImpGrd(PrpCol.Index, ItmIdx).Value
        Next

        Call SaveData(CurTab, FilNam)
    End Sub
#End Region

#Region " EXPORT Code "
    ''' <summary>
    ''' Checks only the direct child nodes of ExpNod; deeper nodes keep their state.
    ''' </summary>
    Private Sub ConAll_Click(sender As Object, e As EventArgs) Handles ConAll.Click
        For Each SubNod As TreeNode In ExpNod.Nodes
            SubNod.Checked = True
        Next
    End Sub

    Private Sub ConNon_Click(sender As Object, e As EventArgs) Handles ConNon.Click
        For Each SubNod As TreeNode In ExpNod.Nodes
            SubNod.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Checks every ExpLst item with IsInit raised, then calls ExpLst_ItemCheck once afterwards.
    ''' </summary>
    Private Sub ExpAll_Click(sender As Object, e As EventArgs) Handles ExpAll.Click
        IsInit = True
        For LstIdx As Integer = 0 To ExpLst.Items.Count - 1
            ExpLst.SetItemChecked(LstIdx, True)
        Next
        IsInit = False
        ExpLst_ItemCheck(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clears ExpLst and refills it according to ExpSrc.Text. For an unrecognised source the list
    ''' stays empty and ExpDic is left untouched.
    ''' </summary>
    Private Sub ExpSrc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ExpSrc.SelectedIndexChanged
        Dim CurGrp As Group
        Dim RelNam As String
        Dim GrpDic As DBDictionary

        ExpLst.Items.Clear()

        Select Case ExpSrc.Text

            Case "Group Name"

                ' Lists each group, limited to names containing both "(" and ")" when ExpNum is
                ' checked. Every listed group is added checked, so the loop below fills ExpDic for
                ' all of them, using ObjectIds with the "*" filter.
                Using AcTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                    GrpDic = ActDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
                    For Each ObjPar As DictionaryEntry In GrpDic
                        CurGrp = ObjPar.Value.GetObject(OpenMode.ForRead)
                        If ExpNum.Checked Then
                            If CurGrp.Name.Contains("(") AndAlso
                               CurGrp.Name.Contains(")") Then
                                ExpLst.Items.Add(CurGrp.Name, True)
                            End If
                        Else
                            ExpLst.Items.Add(CurGrp.Name, True)
                        End If
                    Next

                    ExpDic.Clear()
                    For Each ExpStr As String In CheckedStrings(ExpLst)
                        CurGrp = GroupByName(ExpStr)
                        ExpDic.Add(ExpStr, ObjectIds(CurGrp, "*"))
                    Next

                    Call AcTrn.Commit()
                End Using

            ' Maps layer groups to the model-space entities that lie on their layers.
            Case "Layer Group"

                Dim StpTim As Date
                Dim NamLst As List(Of ObjectId)
                Dim LrgDic As Dictionary(Of String, List(Of ObjectId))
                Dim MdlBlk As BlockTableRecord
                Dim LyrFil As LayerFilter
                Dim LyrGrp As LayerGroup
                Dim CurIds As List(Of ObjectId)
                Dim CurObj As ObjectId
                Dim LrgObj As Entity

                StpTim = Now
                Call EchoString(ActEdt, "DS> Scanning Model Space Objects ... ", False)
                DoEvents()

                Using AcTrn As Transaction = ActDbs.TransactionManager.StartTransaction

                    MdlBlk = ModelSpace(ActDbs, OpenMode.ForRead)
                    Dim LyrFilTre As LayerFilterTree = ActDbs.LayerFilters

                    Dim LayFilClc As LayerFilterCollection = LyrFilTre.Root.NestedFilters

                    LrgDic = New Dictionary(Of String, List(Of ObjectId))
                    NamLst = New List(Of ObjectId)
                    ' Only the ID filters directly under the root filter are read; groups nested
                    ' inside other filters are not visited. Groups that share a name have their
                    ' layer lists merged.
                    For Each LyrFil In LayFilClc
                        If LyrFil.IsIdFilter Then
                            LyrGrp = Nothing
                            If ExpNum.Checked Then
                                If LyrFil.Name.Contains("(") AndAlso
                                   LyrFil.Name.Contains(")") Then
                                    LyrGrp = CType(LyrFil, LayerGroup)
                                End If
                            Else
                                LyrGrp = CType(LyrFil, LayerGroup)
                            End If

                            If LyrGrp IsNot Nothing Then
                                CurIds = New List(Of ObjectId)
                                For Each CurObj In LyrGrp.LayerIds
                                    CurIds.Add(CurObj)
                                Next
                                If Not LrgDic.ContainsKey(CType(LyrGrp, LayerFilter).Name) Then
                                    LrgDic.Add(CType(LyrGrp, LayerFilter).Name, CurIds)
                                Else
                                    LrgDic(CType(LyrGrp, LayerFilter).Name).AddRange(CurIds)
                                End If
                                ' NamLst gathers the layers of all groups, so entities on other
                                ' layers are skipped before the per-group search.
                                NamLst.AddRange(CurIds)
                            End If
                        End If
                    Next

                    For Each LrgPar As KeyValuePair(Of String, List(Of ObjectId)) In LrgDic
                        ExpLst.Items.Add(LrgPar.Key, True)
                    Next

                    ExpDic.Clear()
                    ' An entity is added to every group containing its layer, so one entity can
                    ' appear under several keys. A group with no entities in model space is still
                    ' listed in ExpLst but gets no ExpDic key.
                    For Each CurObj In MdlBlk
                        LrgObj = CType(CurObj.GetObject(OpenMode.ForRead), Entity)
                        If NamLst.Contains(LrgObj.LayerId) Then
                            For Each LrgPar As KeyValuePair(Of String, List(Of ObjectId)) In LrgDic
                                If LrgPar.Value.Contains(LrgObj.LayerId) Then
                                    If Not ExpDic.ContainsKey(LrgPar.Key) Then
                                        ExpDic.Add(LrgPar.Key, New List(Of ObjectId))
                                    End If
                                    ExpDic(LrgPar.Key).Add(CurObj)
                                End If
                            Next
                        End If
                    Next

                    Call AcTrn.Commit()
                End Using

                ' Echoes the elapsed scan time measured from StpTim, for example "2.5000 Seconds".
                Call EchoString(ActEdt, "DS> Scanning Model Space Objects ... " & Now.Subtract(StpTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                DoEvents()

            ' Groups model-space objects by class. Classes not found in ExtProperties.DxfNameDict
            ' are skipped. A mapped class gets its dictionary name plus a code suffix, and
            ' TryAddValue records a prefix for that name in ExpSub.
            Case "Object Type"
                Dim StpTim As Date
                Dim CurNam As String
                Dim PrpLst As String
                Dim GrpChk As Boolean
                Dim DxfNam As Dictionary(Of String, String)
                Dim CurObj As ObjectId
                Dim MdlBlk As BlockTableRecord

                IsInit = True

                ExpDic.Clear()

                StpTim = Now
                DxfNam = ExtProperties.DxfNameDict
                Call EchoString(ActEdt, "DS> Scanning Model Space Objects ... ", False)
                DoEvents()

                Using AcTrn As Transaction = ActDbs.TransactionManager.StartTransaction

                    MdlBlk = ModelSpace(ActDbs, OpenMode.ForRead)
                    For Each CurObj In MdlBlk

                        RelNam = CurObj.ObjectClass.Name
                        CurNam = RelNam
                        GrpChk = True

                        If DxfNam.ContainsKey(RelNam) Then

                            PrpLst = DxfNam(RelNam)

                            Select Case RelNam

                                Case "AcDbBlockReference" : CurNam = PrpLst & " (11)" : TryAddValue(ExpSub, PrpLst, "CADBI-")

                                Case "AcDbLine" : CurNam = PrpLst & " (13)" : TryAddValue(ExpSub, PrpLst, "CADLI-")

                                Case "AcDbMText" : CurNam = PrpLst & " (11)" : TryAddValue(ExpSub, PrpLst, "CADMT-")

                                Case "AcDbPolyline"
                                    Dim PolObj As Polyline = CType(CurObj.GetObject(OpenMode.ForRead), Polyline)
                                    ' Closed state picks the suffix: a closed lightweight polyline
                                    ' whose class maps to name N is keyed "N (05)", and an open
                                    ' one is keyed "N (03)".
                                    CurNam = PrpLst & " " & IIf(PolObj.Closed, "(05)", "(03)")
                                    TryAddValue(ExpSub, PrpLst, "CADLW-")

                                Case "AcDb2dPolyline"
                                    Dim PolObj As Polyline2d = CType(CurObj.GetObject(OpenMode.ForRead), Polyline2d)
                                    CurNam = PrpLst & " " & IIf(PolObj.Closed, "(05)", "(03)")
                                    TryAddValue(ExpSub, PrpLst, "CADP2-")

                                Case "AcDb3dPolyline"
                                    Dim PolObj As Polyline3d = CType(CurObj.GetObject(OpenMode.ForRead), Polyline3d)
                                    CurNam = PrpLst & " " & IIf(PolObj.Closed, "(15)", "(13)")
                                    TryAddValue(ExpSub, PrpLst, "CADP3-")

                                Case "AcDbRasterImage" : CurNam = PrpLst & " (05)" : TryAddValue(ExpSub, PrpLst, "CADRI-")

                                Case "AcDbText" : CurNam = PrpLst & " (11)" : TryAddValue(ExpSub, PrpLst, "CADTX-")

                                ' Mapped classes without a specific case get "(00)", which the
                                ' listing below adds unchecked.
                                Case Else : CurNam = PrpLst & " (00)"

                            End Select


                            If GrpChk Then
                                If Not ExpDic.ContainsKey(CurNam) Then
                                    ExpDic.Add(CurNam, New List(Of ObjectId)({CurObj}))
                                Else
                                    ExpDic(CurNam).Add(CurObj)
                                End If
                            End If

                        End If

                    Next

                    Call AcTrn.Commit()
                End Using


                '... Add Dictionary to ListBox
                For Each DicPar As KeyValuePair(Of String, List(Of ObjectId)) In ExpDic
                    ' Entries ending in "(00)" are added unchecked, while every other type is
                    ' checked by default.
                    If DicPar.Key.EndsWith("(00)") Then
                        ExpLst.Items.Add(DicPar.Key, False)
                    Else
                        ExpLst.Items.Add(DicPar.Key, True)
                    End If
                Next

                Call EchoString(ActEdt, "DS> Scanning Model Space Objects ... " & Now.Subtract(StpTim).TotalSeconds.ToString("0.0000 Seconds"), True)
                DoEvents()

                IsInit = False

        End Select

        ' Runs once after any source change, including the case where ExpLst was left empty.
        Call ExpLst_ItemCheck(Nothing, Nothing)
    End Sub

#End Region

End Class
