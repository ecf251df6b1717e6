' Works out, stores and converts coordinate systems for BricsCAD drawings and imported data files,
' and maps between latitude/longitude and web map tile numbers. The drawing's system comes from
' CGEOCS or, failing that, from a TaltaZa xrecord (DwgCodeGet), and DwgCodeSet writes a new one.
' FindProjection decides a file's system from its extension, from records inside LAS/LAZ or TIF
' files, or from sidecar files. It passes projection text to EvaluatePrjString and XML metadata to
' EvaluateXmlFile, which score the text against a word list and EPSG codes. Two module
' dictionaries, KeyDic and EpgDic, are filled lazily on first use and then shared for the rest of
' the process. DrawTileBox and the Tile functions draw data extents and translate them to tile
' rows and columns, relying on the caller's ActDbs, ActEdt and ActTrn.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Bricscad.ApplicationServices
Imports Core = Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp
Imports DotNetSupp.Logger
Imports TaltaZa.Project

Public Module Project
    ''' <summary>
    ''' The system used for latitude/longitude throughout: FromLatLon and ToLatLon convert to and
    ''' from it, and FindProjection and EvaluatePrjString return it for KML-like files and WGS 84
    ''' text. Loops further down declare a local variable also named GeoSys, which hides this
    ''' constant inside those loop bodies.
    ''' </summary>
    Public Const GeoSys As String = "LL84"

    ''' <summary>
    ''' Maps system IDs (keys) to underscore-separated word lists (values) read from
    ''' Projections.dat. EvaluatePrjString fills it on first need and never reloads it once it holds
    ''' entries. FindProjection declares a local KeyDic for LAS records that hides this one inside
    ''' that Case.
    ''' </summary>
    Private KeyDic As New Dictionary(Of String, String)
    ''' <summary>
    ''' EPSG code to system ID, filled once by InitEpsgDict; when several systems share a code, the
    ''' first one met in catalogue order is the one kept.
    ''' </summary>
    Private EpgDic As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Summary of one coordinate system as SystemDetails fills it: AutCod is the catalogue ID,
    ''' EpsCod the EPSG code, DesStr the description, GeoMin/GeoMax and CrdMin/CrdMax the geodetic
    ''' and cartesian extents, SysRef the datum ID, SysTyp G or P, and UniVal the unit. ValRes turns
    ''' True only when all of these could be read.
    ''' </summary>
    Public Structure PrjDatRec
        Public PriGrp As String
        Public SecGrp As String
        Public EpsCod As Integer
        Public AutCod As String
        Public DesStr As String
        Public GeoMin As Point3d
        Public GeoMax As Point3d
        Public CrdMin As Point3d
        Public CrdMax As Point3d
        Public SysRef As String
        Public SysAdj As String
        Public SysTyp As String
        Public UniVal As Integer
        Public ValRes As Boolean
    End Structure ' ----------------------------------------------------------------

    ''' <summary>
    ''' Inclusive block of web map tiles at one zoom level as TileWindow builds it; the counts
    ''' include both ends, so RowMin 3 and RowMax 5 give RowCnt 3, and TotCnt is RowCnt times
    ''' ColCnt.
    ''' </summary>
    Public Structure RowColWind
        Public RowMin As Integer
        Public ColMin As Integer
        Public RowMax As Integer
        Public ColMax As Integer
        Public RowCnt As Integer
        Public ColCnt As Integer
        Public TotCnt As Integer
    End Structure ' ----------------------------------------------------------------

    ''' <summary>
    ''' One tile's column and row, as TileNumbers returns it and the TileExtents overload takes it.
    ''' </summary>
    Public Structure RowColItem
        Public RowVal As Integer
        Public ColVal As Integer
    End Structure ' ----------------------------------------------------------------

    ''' <summary>
    ''' Returns the ID of every category in the catalogue, sorted; these IDs are the names that
    ''' Systems accepts as CatNam.
    ''' </summary>
    Public Function Categories() As List(Of String)
        Dim CurLst As New List(Of String)

        Dim AllCat() As GeoCoordinateCategory = GeoCoordinateCategory.CreateAll
        For Each GeoCat As GeoCoordinateCategory In AllCat
            CurLst.Add(GeoCat.ID) ' ID, Description
        Next
        CurLst.Sort()
        Return CurLst
    End Function ' -----------------------------------------------------------------

    ''' <summary>
    ''' Builds a one-line label of the form [ID/EPSG] description unit / datum. With AutCod UTM83-15
    ''' and EpsCod 26915 the prefix is [UTM83-15/26915]. Without a valid AutCod no bracket is
    ''' written at all, even when an EPSG code is present.
    ''' </summary>
    Public Function DisplayDescription(ByVal SysDet As PrjDatRec) As String
        Dim CurStr As String = ""

        ' The integer code is turned into a string here so the same IsValid test can judge both
        ' parts; a zero code becomes the text 0, not an empty string.
        Dim EpsCod As String = SysDet.EpsCod
        Dim AutCod As String = SysDet.AutCod
        If DotNetSupp.GenStrings.IsValid(AutCod) AndAlso DotNetSupp.GenStrings.IsValid(EpsCod) Then
            CurStr &= "[" & AutCod & "/" & EpsCod & "] "
        ElseIf DotNetSupp.GenStrings.IsValid(AutCod) Then
            CurStr &= "[" & AutCod & "] "
        End If

        CurStr &= SysDet.DesStr
        ' The unit name from UniVal is appended in every case, so a record holding only a
        ' description still shows a unit.
        CurStr &= " " & SupExtUnits.UnitName(SysDet.UniVal)
        If GenStrings.IsValid(SysDet.SysRef) Then CurStr &= " / " & SysDet.SysRef

        ' When the description already ends with the same unit word that UnitName adds, the two
        ' copies collapse into one; only Foot and Meter are handled this way.
        CurStr = CurStr.Replace("Foot Foot", "Foot")
        CurStr = CurStr.Replace("Meter Meter", "Meter")
        Return CurStr
    End Function ' ---------------------------------------------------------


    ''' <summary>
    ''' Draws a closed four-sided outline and a centred label for a data file's extents in model
    ''' space and gathers both into a named group; drawing the same file again reuses and empties
    ''' that group first. It needs an open transaction in ActTrn, and the ObjectId it returns
    ''' belongs to the group, not to either entity.
    ''' </summary>
    Public Function DrawTileBox(ByVal FilNam As String,
                                ByVal BoxSys As String,
                                ByVal BoxExt As Extents3d,
                                ByVal BoxStr As String) As ObjectId

        Dim CurRes As ObjectId = ObjectId.Null
        ' The group key is DSMT_ plus the bare file name, so files with the same name in different
        ' folders map to one group.
        Dim CurNam As String = "DSMT_" & Path.GetFileNameWithoutExtension(FilNam)
        Dim MapGrp As DBDictionary = ActDbs.GroupDictionaryId.GetObject(OpenMode.ForWrite)
        Dim BlkTab As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
        Dim CurGrp As Group = Nothing
        ' A new group gets the file path relative to the current drawing as its description (the
        ' first argument of the Group constructor) and is made selectable.
        If Not MapGrp.Contains(CurNam) Then
            Dim RelPth As String = GetRelativePath(DwgFull(ActEdt), FilNam)
            CurGrp = New Group(RelPth, True)
            MapGrp.SetAt(CurNam, CurGrp)
            ActTrn.AddNewlyCreatedDBObject(CurGrp, True)
        ElseIf MapGrp.Contains(CurNam) Then
            ' An existing group is opened for write and handed to SupExtGroup.RemoveAll before the
            ' new entities are added, so a redraw does not stack a second box on the first.
            CurGrp = GroupByName(CurNam)
            CurGrp.UpgradeOpen()
            SupExtGroup.RemoveAll(CurGrp)
        End If

        Dim IdsLst As New List(Of ObjectId)
        Dim CrnLst As New List(Of Point3d)
        ' Corners go in the order lower left, upper left, upper right, lower right; the polyline
        ' loop below reads indexes 0 to 3 of this list, so the two must stay in step.
        CrnLst.Add(LowerLeft(BoxExt, True))
        CrnLst.Add(UpperLeft(BoxExt, True))
        CrnLst.Add(UpperRight(BoxExt, True))
        CrnLst.Add(LowerRight(BoxExt, True))
        ' Corners are reprojected only when both the drawing system and BoxSys are set and differ
        ' ignoring case; otherwise the extents are drawn as given.
        Dim DwgSys As String = DwgCodeGet()
        If GenStrings.IsValid(DwgSys) AndAlso GenStrings.IsValid(BoxSys) AndAlso Not DwgSys.ToUpper.Equals(BoxSys.ToUpper) Then
            CrnLst = TransformPoints(BoxSys, DwgSys, CrnLst)
        End If

        ' Extents and centre are recomputed from the corners as drawn, because reprojection can
        ' skew the rectangle so its bounds no longer equal BoxExt.
        Dim BoxExt3 As Extents3d = SupExtPoint3d.Extents(CrnLst)
        Dim UseCnt As Point3d = SupExtExtents3d.Center(BoxExt3)
        Dim TxtSze As Double = ActDbs.Textsize
        ' The label height starts at the drawing's TEXTSIZE and is replaced by one fiftieth of the
        ' box width when the box is wide compared to it: width 10000 with TEXTSIZE 2.5 passes the
        ' first test, since 10000 > 125, and the height becomes RoundBy(200, 5).
        If BoxExt3.Width > (TxtSze * 50) OrElse TxtSze < (CLng(BoxExt3.Width) \ 50) Then
            TxtSze = RoundBy(BoxExt3.Width / 50, 5)
        End If

        Dim BoxPly As New Polyline(4)
        BoxPly.SetDatabaseDefaults()

        ' AddVertexAt takes 2D points, so corner Z values are dropped; the elevation set next
        ' carries the lowest Z of the extents instead.
        For RowIdx As Integer = 0 To 3
            BoxPly.AddVertexAt(RowIdx, SupExtPoint3d.To2D(CrnLst(RowIdx)), 0, 0, 0)
        Next
        BoxPly.Elevation = BoxExt3.MinPoint.Z
        BoxPly.Thickness = -BoxExt3.Thickness
        BoxPly.Closed = True
        BlkTab.AppendEntity(BoxPly)
        ActTrn.AddNewlyCreatedDBObject(BoxPly, True)
        IdsLst.Add(BoxPly.ObjectId)

        ' The DSMW_XDATA entries hold BoxSys and the original BoxExt corners, not the reprojected
        ' ones, so anything reading them back gets coordinates in BoxSys.
        Dim XtdDic As Dictionary(Of String, String) = BoxPly.GetExtended("DSMW_XDATA")
        DotNetSupp.SupGenDictionary.TrySetValue(XtdDic, "CrdSys", BoxSys)
        DotNetSupp.SupGenDictionary.TrySetValue(XtdDic, "MinHor", BoxExt.MinPoint.X)
        DotNetSupp.SupGenDictionary.TrySetValue(XtdDic, "MinVer", BoxExt.MinPoint.Y)
        DotNetSupp.SupGenDictionary.TrySetValue(XtdDic, "MaxHor", BoxExt.MaxPoint.X)
        DotNetSupp.SupGenDictionary.TrySetValue(XtdDic, "MaxVer", BoxExt.MaxPoint.Y)
        BoxPly.SetExtended(XtdDic, "DSMW_XDATA")

        Dim BoxTxt As New MText()
        BoxTxt.SetDatabaseDefaults()
        BoxTxt.Attachment = AttachmentPoint.MiddleCenter
        BoxTxt.TextHeight = TxtSze
        BoxTxt.Location = UseCnt
        BoxTxt.Contents = BoxStr
        BlkTab.AppendEntity(BoxTxt)
        ActTrn.AddNewlyCreatedDBObject(BoxTxt, True)
        IdsLst.Add(BoxTxt.ObjectId)

        ' Both entities join the group through AddObjectIds, and the caller receives the group's
        ' id.
        AddObjectIds(CurGrp, IdsLst)
        CurRes = CurGrp.ObjectId
        Return CurRes
    End Function ' ------------------------------------------------------------------

    ''' <summary>
    ''' An empty result means neither CGEOCS nor the xrecord yields a system; SystemAssigned depends
    ''' on exactly that empty-or-valid outcome.
    ''' </summary>
    Public Function DwgCodeGet() As String
        Dim PrjCod As String = ""

        ' When CGEOCS is empty, the system stored in the drawing's TaltaZa xrecord is used
        ' instead and written to the drawing. Calling this getter can therefore change the
        ' drawing.
        PrjCod = Core.Application.GetSystemVariable("CGEOCS").ToString
        If IsInvalid(PrjCod) Then
            PrjCod = EvaluateDwgXrecord()
            If GenStrings.IsValid(PrjCod) Then DwgCodeSet(PrjCod)
        End If
        Return PrjCod
    End Function ' ------------------------------------------------------------------

    ''' <summary>
    ''' Replaces the active document's geolocation object with a new model space one set to SysNam.
    ''' It uses MdiActiveDocument's database and its own transaction, not ActDbs and ActTrn.
    ''' </summary>
    Public Function DwgCodeSet(ByVal SysNam As String) As Boolean
        Dim IsSet As Boolean = False
        Dim cDwg As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
        Using cTrn As Transaction = cDwg.TransactionManager.StartTransaction()

            Try
                ' Any exception while opening or erasing the old object is ignored, so the new
                ' object is still created when the old one cannot be removed.
                Dim geoData As GeoLocationData = cDwg.GeoDataObject.GetObject(OpenMode.ForWrite)
                geoData.EraseFromDb()
            Catch ex As Exception

            End Try


            Try
                ' Now we must create a new GeoDataObject
                Using geoDataCM As GeoLocationData = New GeoLocationData()
                    ' In order to add it to the model space, the block table record id
                    ' (in this case the model space block)
                    ' must be previously set in the new created object.
                    geoDataCM.BlockTableRecordId =
                        SymbolUtilityServices.GetBlockModelSpaceId(cDwg)

                    ' Add it to model space
                    geoDataCM.PostToDb()

                    ' Set the coordinate system
                    geoDataCM.CoordinateSystem = SysNam

                End Using
            Catch ex As Exception
                ' Nothing is committed, so the drawing keeps its old geolocation.
                Return IsSet
            End Try

            cTrn.Commit()
        End Using
        ' Returns True whenever the transaction commits, including when the old geolocation
        ' object could not be erased.
        IsSet = True


        Return IsSet
    End Function ' ------------------------------------------------------------------

    ''' <summary>
    ''' Walks every category in order and returns the ID of the first system whose EPSG code equals
    ''' SysNum, or an empty string when none does.
    ''' </summary>
    Public Function FindAliasFromEpsg(ByVal SysNum As Integer) As String
        Dim IdsNam As String = ""
        Dim AllCat() As GeoCoordinateCategory = GeoCoordinateCategory.CreateAll

        For Each GeoCat As GeoCoordinateCategory In AllCat
            For DatIdx As Integer = 0 To GeoCat.NumOfCoordinate - 1
                Dim GeoSys As GeoCoordinateSystem = GeoCat.GetCoordinateAt(DatIdx)
                If GeoSys.EPSGcode = SysNum Then
                    IdsNam = GeoSys.ID
                    Exit For
                End If
            Next
            ' The inner Exit For leaves only the system loop; this test then stops the category
            ' loop once an ID has been found.
            If GenStrings.IsValid(IdsNam) Then Exit For
        Next
        Return IdsNam
    End Function ' ------------------------------------------------------------------

    ''' <summary>
    ''' Returns the ID of the first category holding a system whose ID equals SysNam, or an empty
    ''' string when no category does.
    ''' </summary>
    Public Function FindCategory(ByVal SysNam As String) As String
        Dim SysCat As String = ""
        Dim AllCat() As GeoCoordinateCategory = GeoCoordinateCategory.CreateAll

        For Each GeoCat As GeoCoordinateCategory In AllCat
            For DatIdx As Integer = 0 To GeoCat.NumOfCoordinate - 1
                Dim GeoSys As GeoCoordinateSystem = GeoCat.GetCoordinateAt(DatIdx)
                If GeoSys.ID = SysNam Then
                    SysCat = GeoCat.ID
                    Exit For
                End If
            Next
            If GenStrings.IsValid(SysCat) Then Exit For
        Next
        Return SysCat
    End Function ' ------------------------------------------------------------------

    ''' <summary>
    ''' Returns 0 for an empty or invalid name; otherwise it returns the catalogue's EPSG code for
    ''' the created system.
    ''' </summary>
    Public Function FindEpsgFromAlias(ByVal SysNam As String) As Integer
        Dim EpgNum As Integer = 0

        If GenStrings.IsValid(SysNam) Then
            Dim PrjSys As GeoCoordinateSystem = GeoCoordinateSystem.Create(SysNam)

            EpgNum = PrjSys.EPSGcode
        End If
        Return EpgNum
    End Function ' ----------------------------------------------------------------

    ''' <summary>
    ''' Decides the coordinate system ID of a data file, first by extension, then from records
    ''' inside LAS/LAZ or TIF files, and otherwise from sidecar projection or metadata files next to
    ''' it. An empty string means no source gave a result.
    ''' </summary>
    Public Function FindProjection(ByVal FilNam As String) As String
        Dim PrjId As String = ""

        ' The name is upper-cased first, so extension matching ignores case.
        Select Case Path.GetExtension(FilNam.ToUpper)
            Case ".DT0", ".DT1"
                PrjId = "LL83"

            Case ".KML", ".KMZ", ".GPX", ".OSM"
                PrjId = GeoSys

            Case ".LAS", ".LAZ"
                ' LASzip is used only for the header and its variable length records here; no
                ' point data is read.
                Dim LasUtl As New LASzip.Net.laszip

                LasUtl.open_reader(FilNam, True)

                Dim VarRec As LASzip.Net.laszip_vlr
                ' This local KeyDic maps record_id to the raw record bytes and hides the
                ' module-level KeyDic inside this Case.
                Dim KeyDic As New Dictionary(Of Integer, Byte())

                For VlrIdx As Integer = 0 To LasUtl.header.vlrs.Count - 1
                    VarRec = LasUtl.header.vlrs.Item(VlrIdx)
                    ' Only the first record for each record_id is kept, and regular VLRs are
                    ' gathered before extended ones, so a VLR wins over an EVLR with the same id.
                    If VarRec.data IsNot Nothing AndAlso Not KeyDic.ContainsKey(VarRec.record_id) Then KeyDic.Add(VarRec.record_id, VarRec.data)
                Next

                ' Extended records are read only when the header reports at least one of them.
                If LasUtl.header.number_of_extended_variable_length_records > 0 Then ' GetEvlr
                    LasUtl.read_evlrs()
                    If LasUtl.evlrs IsNot Nothing AndAlso LasUtl.evlrs.Count > 0 Then
                        For Each EvlRec As LASzip.Net.laszip_evlr In LasUtl.evlrs
                            If Not KeyDic.ContainsKey(EvlRec.record_id) Then KeyDic.Add(EvlRec.record_id, EvlRec.data)
                        Next
                    End If
                End If
                LasUtl.close_reader()
                LasUtl = Nothing

                ' Records are tried in a fixed priority: 2112 first, then 34735, then 34737. Only
                ' the first one present is evaluated, even if it gives no ID.
                If KeyDic.Count > 0 Then
                    Dim LasTxt As String = ""
                    If KeyDic.ContainsKey(2112) Then
                        ' The record bytes are read as ASCII text and handed to the same
                        ' projection-text matcher that .prj files use.
                        LasTxt = Encoding.ASCII.GetString(KeyDic(2112))
                        PrjId = EvaluatePrjString(LasTxt)
                    ElseIf KeyDic.ContainsKey(34735) Then
                        InitEpsgDict()
                        ' The 34735 bytes become a list of integers; the value three places after
                        ' the first 3072 in that list is used as an EPSG code and looked up in
                        ' EpgDic, which InitEpsgDict fills on first use.
                        Dim IntLst As List(Of Integer) = GenByteArray.ToIntList(KeyDic(34735))
                        Dim KeyIdx As Integer = IntLst.IndexOf(3072)
                        If KeyIdx > -1 AndAlso KeyIdx < IntLst.Count Then
                            Dim EpgCod As Integer = IntLst(KeyIdx + 3)
                            If EpgDic.ContainsKey(EpgCod) Then PrjId = EpgDic(EpgCod)
                        End If
                    ElseIf KeyDic.ContainsKey(34737) Then
                        LasTxt = Encoding.ASCII.GetString(KeyDic(34737))
                        PrjId = EvaluatePrjString(LasTxt)
                    End If
                End If

            Case ".TIF"
                Dim GrdFil As New GridFile
                ' TIF input is imported through GridFile, and its ProjectCode becomes the result
                ' as is.
                GrdFil.Import(FilNam, True)
                PrjId = GrdFil.ProjectCode
                GrdFil = Nothing

            Case Else
                ' Candidate sidecar files are listed in priority order, missing ones are skipped,
                ' and the loop stops at the first one that yields a valid ID. For roads.shp the
                ' order is roads.prj, roads.xml, roads_meta.xml, roads_meta.prj, then
                ' roads.shp.xml.
                Dim FilLst As New List(Of String)
                ' A grid stored as w001001.adf keeps its projection in prj.adf in the same folder,
                ' so that single file is the only candidate.
                If FilNam.ToUpper.EndsWith("W001001.ADF") Then
                    FilLst.Add(Path.GetDirectoryName(FilNam) & "\prj.adf")
                Else
                    FilLst.Add(Path.ChangeExtension(FilNam, ".prj"))
                    FilLst.Add(Path.ChangeExtension(FilNam, ".xml"))
                    FilLst.Add(Path.GetDirectoryName(FilNam) & "\" & Path.GetFileNameWithoutExtension(FilNam) & "_meta.xml")
                    FilLst.Add(Path.GetDirectoryName(FilNam) & "\" & Path.GetFileNameWithoutExtension(FilNam) & "_meta.prj")
                    FilLst.Add(FilNam & ".xml")
                End If
                For Each PrjFil As String In FilLst
                    If File.Exists(PrjFil) Then
                        Select Case Path.GetExtension(PrjFil).ToUpper
                            Case ".ADF"
                                Dim PrjDic As New Dictionary(Of String, String)
                                Using PrjStm As New StreamReader(PrjFil, Encoding.Default)
                                    Dim PrjTxt As String

                                    ' Each line is upper-cased, cleaned by BlankSpecial and
                                    ' StripDouble and split on spaces; only lines with exactly two
                                    ' words, such as PROJECTION STATEPLANE, become key and value.
                                    While PrjStm.Peek >= 0
                                        PrjTxt = StripDouble(BlankSpecial(PrjStm.ReadLine.Trim.ToUpper))
                                        Dim PrjLst As List(Of String) = New List(Of String)(PrjTxt.Trim.Split(" "))
                                        If PrjLst.Count = 2 Then PrjDic.Add(PrjLst(0), PrjLst(1))
                                    End While
                                    PrjStm.Close()
                                End Using
                                If PrjDic.Count > 0 Then
                                    If PrjDic.ContainsKey("PROJECTION") And PrjDic.ContainsKey("DATUM") Then
                                        ' GEOGRAPHIC gives LL83 for datum NAD83 and LL for any
                                        ' other datum.
                                        If PrjDic("PROJECTION") = "GEOGRAPHIC" Then
                                            PrjId = CType(IIf(PrjDic("DATUM") = "NAD83", "LL83", "LL"), String)
                                        ElseIf PrjDic("PROJECTION") = "STATEPLANE" Then
                                            If PrjDic.ContainsKey("FIPSZONE") And PrjDic.ContainsKey("UNITS") Then
                                                ' STATEPLANE needs FIPSZONE and UNITS as well: DATUM
                                                ' NAD83 becomes 83, UNITS FEET becomes F, and
                                                ' FIPSZONE 4203 then makes StateFips return TX-C.
                                                Dim UseNam As String = PrjDic("DATUM").Replace("NAD", "")
                                                PrjId = StateFips(PrjDic("FIPSZONE"), UseNam, PrjDic("UNITS").Substring(0, 1))
                                            End If
                                        End If
                                    End If
                                End If

                            Case ".PRJ"
                                ' The whole .prj text is upper-cased before matching, and an empty
                                ' file is skipped.
                                Dim PrjTxt As String = File.ReadAllText(PrjFil).ToUpper
                                If GenStrings.IsValid(PrjTxt) Then
                                    PrjId = EvaluatePrjString(PrjTxt)
                                End If

                            Case ".XML"
                                ' For an .xml source all XML candidates are skipped;
                                ' ChangeExtension would otherwise point straight back at the
                                ' source file itself.
                                If Not Path.GetExtension(FilNam.ToUpper).Equals(".XML") Then
                                    PrjId = EvaluateXmlFile(PrjFil)
                                End If
                        End Select
                    End If
                    If GenStrings.IsValid(PrjId) Then Exit For

                Next
        End Select
        Return PrjId
    End Function ' ------------------------------------------------------------------

    ''' <summary>
    ''' Returns, sorted and without duplicates, the ID of every system whose unit equals DwgUni and
    ''' whose cartesian extents enclose ChkPnt. The progress bar advances once per category, not
    ''' once per system.
    ''' </summary>
    Public Function FindEnclosed(ByVal ChkPnt As Point3d, ByVal DwgUni As UnitsValue) As List(Of String)
        Dim GeoLst As New List(Of String)
        Dim AllCat() As GeoCoordinateCategory = GeoCoordinateCategory.CreateAll

        ProgressInit(ActEdt(), "Evaluating:", AllCat.Length)

        For Each GeoCat As GeoCoordinateCategory In AllCat
            For DatIdx As Integer = 0 To GeoCat.NumOfCoordinate - 1
                Dim GeoSys As GeoCoordinateSystem = GeoCat.GetCoordinateAt(DatIdx)
                If GeoSys.Unit = DwgUni Then
                    ' Systems whose cartesian minimum X is 1e20 or more are skipped before any
                    ' extents are built for them.
                    If GeoSys.CartesianExtents.MinPoint.X < 1.0E+20 Then

                        Dim SysExt As New Extents3d(To3D(GeoSys.CartesianExtents.MinPoint), To3D(GeoSys.CartesianExtents.MaxPoint))
                        ' The Contains test and CheckAdd both guard against repeats, so an ID
                        ' listed in several categories still appears once.
                        If SysExt.Encloses(ChkPnt) AndAlso Not GeoLst.Contains(GeoSys.ID) Then GenStrings.CheckAdd(GeoLst, GeoSys.ID)
                    End If
                End If
            Next
            ProgressBump(ActEdt)
        Next
        ProgressStop(ActEdt)

        GeoLst.Sort()
        Return GeoLst
    End Function ' ------------------------------------------------------------------

    ''' <summary>
    ''' Converts a point from GeoSys to the drawing's CGEOCS system; when CGEOCS is empty or already
    ''' GeoSys the point passes through unchanged. NumDec of 0 or more rounds X and Y only: NumDec 2
    ''' turns (12.3456, 45.6789, 7.777) into (12.35, 45.68, 7.777).
    ''' </summary>
    Public Function FromLatLon(ByVal GeoPnt As Point3d,
                               Optional ByVal NumDec As Integer = -1) As Point3d

        Dim NewPnt As Point3d = GeoPnt
        Dim DwgSys As String = Core.Application.GetSystemVariable("CGEOCS")
        If GenStrings.IsValid(DwgSys) AndAlso Not DwgSys.Equals(GeoSys) Then
            NewPnt = GeoCoordinateTransformer.TransformPoint(GeoSys, DwgSys, GeoPnt)
        End If
        If NumDec > -1 Then NewPnt = New Point3d(Math.Round(NewPnt.X, NumDec), Math.Round(NewPnt.Y, NumDec), NewPnt.Z)
        Return NewPnt
    End Function ' ---------------------------------------------------------------------------------

    ''' <summary>
    ''' List form of FromLatLon. Unlike the single-point form it calls TransformPoints in every
    ''' case, including when CGEOCS is empty or equals GeoSys, then rounds X and Y into a new list
    ''' the same way.
    ''' </summary>
    Public Function FromLatLon(ByVal GeoPts As List(Of Point3d),
                               Optional ByVal NumDec As Integer = -1) As List(Of Point3d)

        Dim NewLst As New List(Of Point3d)
        Dim DwgSys As String = Core.Application.GetSystemVariable("CGEOCS")
        NewLst = SupExtPntCollection.ToList3D(GeoCoordinateTransformer.TransformPoints(GeoSys, DwgSys, SupExtPntCollection.ToCollection(GeoPts)))

        If NumDec > -1 Then
            Dim TemLst As New List(Of Point3d)
            For Each OldPnt As Point3d In NewLst
                Dim NewPnt As New Point3d(Math.Round(OldPnt.X, NumDec), Math.Round(OldPnt.Y, NumDec), OldPnt.Z)
                TemLst.Add(NewPnt)
            Next
            NewLst = New List(Of Point3d)(TemLst.ToArray)
        End If
        Return NewLst
    End Function ' --------------------------------------------------------------------------------

    ''' <summary>
    ''' True only for GeoCSType.Projected; a geographic system, any other type and an empty name all
    ''' give False.
    ''' </summary>
    Public Function IsProjected(ByVal SysNam As String) As Boolean
        Dim PrjOk As Boolean = False
        If GenStrings.IsValid(SysNam) Then
            Dim PrjSys As GeoCoordinateSystem = GeoCoordinateSystem.Create(SysNam)

            Select Case PrjSys.Type
                Case GeoCSType.Geographic
                    PrjOk = False

                Case GeoCSType.Projected
                    PrjOk = True
            End Select
        End If
        Return PrjOk
    End Function ' --------------------------------------------------------------------------------

    ''' <summary>
    ''' Shows the ComSysSelect dialog modally with OldVal preset in PasVal and returns whatever
    ''' PasVal holds when the dialog closes; this method does not itself tell a confirmed choice
    ''' from a cancelled one.
    ''' </summary>
    Public Function SelectSystem(Optional ByVal OldVal As String = "") As String
        Dim NewVal As String = ""

        Using SelDlg As New ComSysSelect
            SelDlg.PasVal.Text = OldVal
            Application.ShowModalDialog(SelDlg)
            NewVal = SelDlg.PasVal.Text
        End Using ' End Using --------------------------------------------
        Return NewVal
    End Function ' ------------------------------------------------------------------------

    ''' <summary>
    ''' Returns a PrjDatRec for every system in the first category whose ID matches CatNam ignoring
    ''' case, or an empty list for an unknown category. Each record comes from SystemDetails, so
    ''' every entry costs a catalogue lookup and its own TransPush/TransPop pair.
    ''' </summary>
    Public Function Systems(ByVal CatNam As String) As List(Of PrjDatRec)
        Dim GeoLst As New List(Of PrjDatRec)

        Dim AllCat() As GeoCoordinateCategory = GeoCoordinateCategory.CreateAll
        For Each GeoCat As GeoCoordinateCategory In AllCat
            If GeoCat.ID.ToString.ToUpper = CatNam.ToUpper Then
                For DatIdx As Integer = 0 To GeoCat.NumOfCoordinate - 1
                    Dim GeoSys As GeoCoordinateSystem = GeoCat.GetCoordinateAt(DatIdx)
                    GeoLst.Add(SystemDetails(GeoSys.ID))
                Next
                Exit For
            End If
        Next
        Return GeoLst
    End Function ' ------------------------------------------------------------------------

    ''' <summary>
    ''' True when DwgCodeGet yields a valid ID, including one recovered from the TaltaZa xrecord.
    ''' </summary>
    Public Function SystemAssigned() As Boolean
        Return GenStrings.IsValid(DwgCodeGet)
    End Function ' ------------------------------------------------------------------------

    ''' <summary>
    ''' Fills a PrjDatRec for SysNam, or for the drawing's own system when SysNam is empty.
    ''' Exceptions while reading the system are swallowed, so callers must check ValRes: False means
    ''' the name was empty or reading failed, and the fields set before the failure keep their
    ''' values.
    ''' </summary>
    Public Function SystemDetails(Optional ByVal SysNam As String = "") As PrjDatRec
        Dim NewItm As PrjDatRec

        ' TransPush and TransPop bracket the work; a swallowed exception inside the Try still
        ' reaches the TransPop at the end.
        TransPush(ActEdt)
        ' UniVal starts as the drawing's INSUNITS, so a record for an empty or unreadable system
        ' still carries a unit.
        NewItm.UniVal = Core.Application.GetSystemVariable("INSUNITS")
        If SysNam = "" Then SysNam = DwgCodeGet()
        If GenStrings.IsValid(SysNam) Then
            Try
                Dim PrjSys As GeoCoordinateSystem = GeoCoordinateSystem.Create(SysNam)

                NewItm.AutCod = PrjSys.ID
                NewItm.EpsCod = PrjSys.EPSGcode
                NewItm.DesStr = PrjSys.Description

                Select Case PrjSys.Type
                    Case GeoCSType.Geographic
                        NewItm.SysTyp = "G"
                    Case GeoCSType.Projected
                        NewItm.SysTyp = "P"
                End Select
                NewItm.CrdMin = To3D(PrjSys.CartesianExtents.MinPoint)
                NewItm.CrdMax = To3D(PrjSys.CartesianExtents.MaxPoint)
                NewItm.GeoMin = To3D(PrjSys.GeodeticExtents.MinPoint)
                NewItm.GeoMax = To3D(PrjSys.GeodeticExtents.MaxPoint)

                Dim DatSys As GeoDatum = PrjSys.Datum
                NewItm.SysRef = DatSys.Id
                NewItm.UniVal = PrjSys.Unit

                ' ValRes is set only after extents, datum and unit have been read, so a failure in
                ' any of those leaves it False.
                NewItm.ValRes = True

                ' Systems whose ID appears in this list get UniVal 21 instead of the catalogue's
                ' unit. The list is rebuilt on every call, and IDs not in it keep PrjSys.Unit.
                Dim LtuLst As New List(Of String)
                LtuLst.AddRange(
                    {"GHANA-C", "XY-FT", "AL83-EF", "AL83-WF", "AL-E", "ALHP-EF", "ALHP-WF", "AL-W",
                     "AK-1", "AK-10", "AK-2", "AK-3", "AK-4", "AK-5", "AK-6", "AK-7", "AK-8",
                     "AK83-10F", "AK83-1F", "AK83-2F", "AK83-3F", "AK83-4F", "AK83-5F", "AK83-6F", "AK83-7F",
                     "AK83-8F", "AK83-9F", "AR83-NF", "AR83-SF", "AR-N", "AR-S", "HARN/AR.AR-NF", "HARN/AR.AR-SF",
                     "NSRS07.AR-N", "NSRS07.AR-NF", "NSRS07.AR-S", "NSRS07.AR-SF", "NSRS11.AR-NF", "NSRS11.AR-S",
                     "NSRS11.AR-SF", "CA83-IF", "CA83-IIF", "CA83IIIF", "CA83-IVF", "CA83-VF", "CA83-VIF", "CA-I",
                     "CA-II", "CA-III", "CA-IV", "CA-V", "CA-VI", "HARN/CA.CA-IF", "HARN/CA.CA-IIF", "HARN/CA.CAIIIF",
                     "HARN/CA.CA-IVF", "HARN/CA.CA-VF", "HARN/CA.CAVIF", "NSRS07.CA-IF", "NSRS07.CA-IIF",
                     "NSRS07.CAIIIF", "NSRS07.CA-IVF", "NSRS07.CA-VF", "NSRS07.CAVIF", "NSRS11.CA-IF",
                     "NSRS11.CA-IIF", "NSRS11.CAIIIF", "NSRS11.CA-IVF", "NSRS11.CA-VF", "NSRS11.CAVIF", "CO83-CF",
                     "CO83-NF", "CO83-SF", "CO-N", "HARN/CO.COCF", "HARN/CO.CO-NF", "HARN/CO.CO-SF-MOD"})
                LtuLst.AddRange(
                    {"NSRS07.CO-NF", "NSRS07.CO-SF", "NSRS11.COCF", "NSRS11.CO-NF", "NSRS11.CO-SF", "CT", "CT83F",
                     "HARN/NE.CTF", "NSRS07.CTF", "NSRS11.CTF", "DE", "DE83F", "HARN/MD.DEF", "NSRS07.DEF",
                     "NSRS11.DEF", "FL83-EF", "FL83-NF", "FL83-WF", "FL-E", "FL-N", "FL-W", "HARN/FL.FL-EF",
                     "HARN/FL.FL-NF", "HARN/FL.FL-WF", "NSRS07.FL-EF", "NSRS07.FL-NF", "NSRS07.FL-WF",
                     "NSRS11.FL-EF", "NSRS11.FL-NF", "NSRS11.FL-WF", "GA83-EF", "GA83-WF", "GA-E", "GA-W",
                     "HARN/GA.GA-EF", "HARN/GA.GA-WF", "NSRS07.GA-EF", "NSRS07.GA-WF", "NSRS11.GA-EF",
                     "NSRS11.GA-WF", "HARN/HI.HI-3Fa", "HI-3", "HI83-3F", "IGN56/Lifou", "IGN72/NH", "K0/1949",
                     "HARN/MT.ID-CF", "HARN/MT.ID-EF", "HARN/MT.ID-WF", "ID83-CF", "ID83-EF", "ID83-WF", "ID-C",
                     "ID-E", "ID-W", "NSRS07.ID-CF", "NSRS07.ID-EF", "NSRS07.ID-WF", "NSRS11.ID-CF", "NSRS11.ID-EF",
                     "NSRS11.ID-WF", "HARN/IL.IL-EF", "HARN/IL.IL-WF", "IL83-EF", "IL83-WF", "IL-E", "IL-W",
                     "NSRS07.IL-EF", "NSRS07.IL-WF", "NSRS11.IL-EF", "NSRS11.IL-WF"})
                LtuLst.AddRange(
                    {"HARN/IN.IN-WF", "IN83-EF", "IN83-WF", "IN-E", "InGCS11-Adams-F", "InGCS11-Allen-F",
                     "InGCS11-Bartholomew-F", "InGCS11-Benton-F", "InGCS11-Brown-F", "InGCS11-Carroll-F",
                     "InGCS11-Cass-F", "InGCS11-Clay-F", "InGCS11-Clinton-F", "InGCS11-DeKalb-F", "InGCS11-Delaware-F",
                     "InGCS11-Gibson-F", "InGCS11-Grant-F", "InGCS11-Greene-F", "InGCS11-Hendricks-F", "InGCS11-Henry-F",
                     "InGCS11-Jackson-F", "InGCS11-Jay-F", "InGCS11-Jefferson-F", "InGCS11-Jennings-F", "InGCS11-Knox-F",
                     "InGCS11-Madison-F", "InGCS11-Marion-F", "InGCS11-Martin-F", "InGCS11-Miami-F", "InGCS11-Morgan-F",
                     "InGCS11-Newton-F", "InGCS11-Noble-F", "InGCS11-Orange-F", "InGCS11-Owen-F", "InGCS11-Perry-F",
                     "InGCS11-Porter-F", "InGCS11-Posey-F", "InGCS11-Putnam-F", "InGCS11-Ripley-F", "InGCS11-Rush-F",
                     "InGCS11-Scott-F", "InGCS11-Shelby-F", "InGCS11-Spencer-F", "InGCS11-St. Joseph-F",
                     "InGCS11-Starke-F", "InGCS11-Steuben-F", "InGCS11-Sullivan-F", "InGCS11-Switzerland-F"})
                LtuLst.AddRange(
                    {"InGCS11-Union-F", "InGCS11-Vanderburgh-F", "InGCS11-Vermillion-F", "InGCS11-Vigo-F",
                     "InGCS11-Wabash-F", "InGCS11-Warren-F", "InGCS11-Warrick-F", "InGCS11-Washington-F",
                     "InGCS11-Wayne-F", "InGCS11-Wells-F", "InGCS11-White-F", "InGCS11-Whitley-F", "IN-W", "NSRS07.IN-EF",
                     "NSRS07.IN-WF", "NSRS11.IN-EF", "NSRS11.IN-WF", "HARN/IA.IA-NF", "HARN/IA.IA-SF", "IA83-NF",
                     "IA83-SF", "NSRS07.IA-NF", "NSRS07.IA-SF", "NSRS11.IA-NF", "NSRS11.IA-SF", "HARN/KS.KS-NF",
                     "HARN/KS.KS-SF", "KS83-NF", "KS83-SF", "NAD83.KansasLCC-F", "NSRS07.KS-NF", "NSRS07.KS-SF",
                     "NSRS11.KS-NF", "NSRS11.KS-SF", "HARN/KY.KYF", "HARN/KY.KY-NF", "HARN/KY.KY-SF", "KY83F",
                     "KY83-NF", "KY83-SF", "KY-N", "KY-S", "NSRS07.KYF", "NSRS07.KY-NF", "NSRS07.KY-SF", "NSRS11.KYF",
                     "NSRS11.KY-NF", "NSRS11.KY-SF", "HARN/LA.LA-NF", "HARN/LA.LA-SF", "LA83-NF", "LA83-OF",
                     "LA83-SF-MOD", "NSRS07.LA-NF", "NSRS07.LA-SF", "NSRS11.LA-NF", "NSRS11.LA-SF", "HARN/ME.ME-EF",
                     "HARN/ME.ME-WF"})
                LtuLst.AddRange(
                    {"ME83-WF", "NSRS07.ME-EF", "NSRS07.ME-WF", "NSRS11.ME-EF", "NSRS11.ME-WF", "HARN/MD.MDF", "MD83F",
                     "NSRS07.MDF", "NSRS11.MDF", "HARN/NE.MAF", "HARN/NE.MA-ISF", "MA83F", "MA83-ISF", "NSRS07.MAF",
                     "NSRS07.MA-ISF", "NSRS11.MAF", "NSRS11.MA-ISF", "HARN/MI.MI-CF", "HARN/MI.MI-NF", "HARN/MI.MI-SF",
                     "MI83-CF", "MI83-SF", "AitkinMN-IF", "AnokaMN-IF", "BeckerMN-IF", "BeltramiNoMN-IF-MOD",
                     "BeltramiSoMN-IF", "BentonMN-IF", "BigStoneMN-IF", "BlueEarthMN-IF", "BrownMN-IF", "CarltonMN-IF",
                     "CarverMN-IF", "CassNoMN-IF", "CassSoMN-IF", "ChippewaMN-IF", "ChisagoMN-IF", "ClayMN-IF",
                     "ClearwaterMN-IF", "CookNoMN-IF", "CookSoMN-IF", "CottonwoodMN-IF", "CrowWingMN-IF", "DakotaMN-IF",
                     "DodgeMN-IF", "DouglasMN-IF", "FaribaultMN-IF", "FillmoreMN-IF", "FreebornMN-IF", "GoodhueMN-IF",
                     "GrantMN-IF", "HARN/MN.MN-CF", "HARN/MN.MN-NF", "HARN/MN.MN-SF", "HennepinMN-IF", "HoustonMN-IF",
                     "HubbardMN-IF", "IsantiMN-IF", "ItascaNoMN-IF", "ItascaSoMN-IF"})
                LtuLst.AddRange(
                    {"KanabecMN-IF", "KandiyohiMN-IF", "KittsonMN-IF", "KoochichingMN-IF", "LacQuiParleMN-IF",
                     "LakeMN-IF", "LakeWoodsNoMN-IF", "LakeWoodsSoMN-IF", "LeSueurMN-IF", "LincolnMN-IF", "LyonMN-IF",
                     "MahnomenMN-IF", "MarshallMN-IF", "MartinMN-IF", "McLeodMN-IF", "MeekerMN-IF", "MilleLacsMN-IF",
                     "MN83-CF", "MN83-NF", "MN83-SF", "MorrisonMN-IF", "MowerMN-IF", "MurrayMN-IF", "NicolletMN-IF",
                     "NoblesMN-IF", "NormanMN-IF", "NSRS07.MN-CF", "NSRS07.MN-NF", "NSRS07.MN-SF", "NSRS11.MN-CF",
                     "NSRS11.MN-NF", "NSRS11.MN-SF", "OlmstedMN-IF", "OttertailMN-IF", "PenningtonMN-IF", "PineMN-IF",
                     "PipestoneMN-IF", "PolkMN-IF", "PopeMN-IF", "RamseyMN-IF", "RedLakeMN-IF", "RedwoodMN-IF",
                     "RenvilleMN-IF", "RiceMN-IF", "RockMN-IF", "RoseauMN-IF", "ScottMN-IF", "SherburneMN-IF",
                     "SibleyMN-IF", "StearnsMN-IF", "SteeleMN-IF", "StevensMN-IF", "StLouisCntMN-IF", "StLouisNoMN-IF",
                     "StLouisSoMN-IF", "SwiftMN-IF", "ToddMN-IF", "TraverseMN-IF", "WabashaMN-IF"})
                LtuLst.AddRange(
                    {"WasecaMN-IF", "WashingtonMN-IF", "WatonwanMN-IF", "WilkinMN-IF", "WinonaMN-IF", "WrightMN-IF",
                     "YellowMedicineMN-IF", "HARN/MS.MS-EF", "HARN/MS.MS-WF/a", "MS83-EF", "MS83-WF", "NSRS07.MS-EF",
                     "NSRS07.MS-WF", "NSRS11.MS-EF", "NSRS11.MS-WF", "HARN/NB.NBF", "NE83F", "NSRS07.NBF",
                     "HARN/NV.NV-CF", "HARN/NV.NV-EF", "HARN/NV.NV-WF", "NSRS07.NV-CF", "NSRS07.NV-EF", "NSRS07.NV-WF",
                     "NSRS11.NV-CF", "NSRS11.NV-EF", "NSRS11.NV-WF", "NV83-CF", "NV83-EF", "NV83-WF", "HARN/NE.NHF",
                     "NH83F", "NSRS07.NHF", "NSRS11.NHF", "HARN/NJ.NJF", "NJ83F", "NSRS07.NJF", "NSRS11.NJF",
                     "HARN/NM.NM-CF", "HARN/NM.NM-EF", "HARN/NM.NM-WF", "NM83-CF", "NM83-EF", "NM83-WF",
                     "NSRS07.NM-CF", "NSRS07.NM-EF", "NSRS07.NM-WF", "NSRS11.NM-CF", "NSRS11.NM-EF", "NSRS11.NM-WF",
                     "HARN/NY.NY-CF", "HARN/NY.NY-EF", "HARN/NY.NY-LIF", "HARN/NY.NY-WF", "NSRS07.NY-CF",
                     "NSRS07.NY-EF", "NSRS07.NY-LIF", "NSRS07.NY-WF", "NSRS11.NY-CF", "NSRS11.NY-EF", "NSRS11.NY-LIF",
                     "NSRS11.NY-WF"})
                LtuLst.AddRange(
                    {"NY83-EF", "NY83-LIF", "NY83-WF", "HARN/NC.NCF", "NC83F", "NSRS07.NCF", "NSRS11.NCF",
                     "HARN/OH.OH-NF", "HARN/OH.OH-SF", "NSRS07.OH-NF", "NSRS07.OH-SF", "NSRS11.OH-NF", "NSRS11.OH-SF",
                     "OH83-NF", "OH83-SF", "HARN/OK.OK-NF", "HARN/OK.OK-SF", "NSRS07.OK-NF", "NSRS07.OK-SF",
                     "NSRS11.OK-NF", "NSRS11.OK-SF", "OK83-NF", "OK83-SF", "HARN/PA.PA-NF", "HARN/PA.PA-SF",
                     "NSRS07.PA-NF", "NSRS07.PA-SF", "NSRS11.PA-NF", "NSRS11.PA-SF", "PA83-NF", "PA83-SF",
                     "HARN/NE.RIF", "NSRS07.RIF", "NSRS11.RIF", "RI83F", "HARN/SD.SD-NF", "HARN/SD.SD-SF",
                     "NSRS07.SD-NF", "NSRS07.SD-SF", "NSRS11.SD-NF", "NSRS11.SD-SF", "SD83-NF", "SD83-SF",
                     "HARN/TN.TNF", "NSRS07.TNF", "NSRS11.TNF", "TN83F", "HARN/TX.TX-CF", "HARN/TX.TX-NCF",
                     "HARN/TX.TX-NF", "HARN/TX.TX-SCF", "HARN/TX.TX-SF", "NSRS07.TX-CF", "NSRS07.TX-NCF",
                     "NSRS07.TX-NF", "NSRS07.TX-SCF", "NSRS07.TX-SF", "NSRS11.TX-CF", "NSRS11.TX-NCF", "NSRS11.TX-NF",
                     "NSRS11.TX-SCF", "NSRS11.TX-SF", "TX83-CF", "TX83-NCF"})
                LtuLst.AddRange(
                    {"TX83-SCF", "TX83-SF", "TX-DOT83", "HARN/UT.UT-CF", "HARN/UT.UT-NF", "HARN/UT.UT-SF",
                     "NSRS07.UT-CF", "NSRS07.UT-NF", "NSRS07.UT-SF", "Reunion47", "Reunion92", "UT83-CF", "UT83-NF",
                     "UT83-SF", "NSRS07.VTF", "NSRS11.VTF", "HARN/VA.VA-NF", "HARN/VA.VA-SF", "NSRS07.VA-NF",
                     "NSRS07.VA-SF", "NSRS11.VA-NF", "NSRS11.VA-SF", "VA83-NF", "VA83-SF", "HARN/WO.WA-NF",
                     "HARN/WO.WA-SF", "NSRS07.WA-NF", "NSRS07.WA-SF", "NSRS11.WA-NF", "NSRS11.WA-SF", "WA83-NF",
                     "WA83-SF", "Antigua1943", "Dominica1945", "Grenada1953", "HARN/WV.WV-NF", "HARN/WV.WV-SF",
                     "NSRS07.WV-NF", "NSRS07.WV-SF", "WV83-NF", "WV83-SF", "AdamsWI-IF", "AdamsWI-M", "AshlandWI-IF",
                     "BarronWI-IF", "BayfieldWI-IF", "BrownWI-IF", "BuffaloWI-IF", "BurnettWI-IF", "CalumetWI-IF",
                     "CalumetWI-M", "ChippewaWI-IF", "ClarkWI-IF", "ColumbiaWI-IF", "CrawfordWI-IF/a", "CrawfordWI-M",
                     "DaneWI-IF", "DodgeWI-IF", "DodgeWI-M", "DoorWI-IF", "DouglasWI-IF", "DunnWI-IF", "DunnWI-M",
                     "EauClaireWI-IF"})
                LtuLst.AddRange(
                    {"FondDuLacWI-IF", "ForestWI-IF", "GrantWI-IF", "GreenLakeWI-IF", "GreenLakeWI-M", "GreenWI-IF",
                     "GreenWI-M", "HARN/WI.AdamsWI-IF", "HARN/WI.AshlandWI-IF", "HARN/WI.AshlandWI-M",
                     "HARN/WI.BarronWI-IF", "HARN/WI.BarronWI-M", "HARN/WI.BayfieldWI-IF", "HARN/WI.BayfieldWI-M",
                     "HARN/WI.BrownWI-IF", "HARN/WI.BrownWI-M", "HARN/WI.BuffaloWI-IF", "HARN/WI.BuffaloWI-M",
                     "HARN/WI.BurnettWI-IF", "HARN/WI.BurnettWI-M", "HARN/WI.CalumetWI-IF", "HARN/WI.ChippewaWI-IF",
                     "HARN/WI.ChippewaWI-M", "HARN/WI.ClarkWI-IF", "HARN/WI.ClarkWI-M", "HARN/WI.ColumbiaWI-IF",
                     "HARN/WI.ColumbiaWI-M", "HARN/WI.CrawfordWI-IF/a", "HARN/WI.DaneWI-IF", "HARN/WI.DaneWI-M",
                     "HARN/WI.DodgeWI-IF", "HARN/WI.DoorWI-IF", "HARN/WI.DoorWI-M", "HARN/WI.DouglasWI-IF",
                     "HARN/WI.DouglasWI-M", "HARN/WI.DunnWI-IF", "HARN/WI.DunnWI-M", "HARN/WI.EauClaireWI-IF",
                     "HARN/WI.FlorenceWI-IF", "HARN/WI.FlorenceWI-M", "HARN/WI.FondDuLacWI-IF", "HARN/WI.ForestWI-IF"})
                LtuLst.AddRange(
                    {"HARN/WI.GrantWI-IF", "HARN/WI.GrantWI-M", "HARN/WI.GreenLakeWI-IF", "HARN/WI.GreenWI-IF",
                     "HARN/WI.IowaWI-IF", "HARN/WI.IowaWI-M", "HARN/WI.IronWI-IF", "HARN/WI.IronWI-M",
                     "HARN/WI.JacksonWI-IF", "HARN/WI.JacksonWI-M", "HARN/WI.JeffersonWI-IF", "HARN/WI.JuneauWI-IF",
                     "HARN/WI.KenoshaWI-IF", "HARN/WI.KewauneeWI-IF", "HARN/WI.LaCrosseWI-IF", "HARN/WI.LafayetteWI-IF",
                     "HARN/WI.LangladeWI-IF", "HARN/WI.LangladeWI-M", "HARN/WI.LincolnWI-IF", "HARN/WI.LincolnWI-M",
                     "HARN/WI.ManitowocWI-IF", "HARN/WI.MarathonWI-IF", "HARN/WI.MarathonWI-M",
                     "HARN/WI.MarinetteWI-IF", "HARN/WI.MarinetteWI-M", "HARN/WI.MarquetteWI-IF",
                     "HARN/WI.MenomineeWI-IF", "HARN/WI.MenomineeWI-M", "HARN/WI.MilwaukeeWI-IF", "HARN/WI.MonroeWI-IF",
                     "HARN/WI.MonroeWI-M", "HARN/WI.OcontoWI-IF", "HARN/WI.OcontoWI-M", "HARN/WI.OneidaWI-IF",
                     "HARN/WI.OneidaWI-M", "HARN/WI.OutagamieWI-IF", "HARN/WI.OzaukeeWI-IF", "HARN/WI.PepinWI-IF",
                     "HARN/WI.PierceWI-IF"})
                LtuLst.AddRange(
                    {"HARN/WI.PolkWI-M", "HARN/WI.PortageWI-IF", "HARN/WI.PortageWI-M", "HARN/WI.PriceWI-IF",
                     "HARN/WI.PriceWI-M", "HARN/WI.RacineWI-IF", "HARN/WI.RichlandWI-IF", "HARN/WI.RichlandWI-M",
                     "HARN/WI.RockWI-IF", "HARN/WI.RockWI-M", "HARN/WI.RuskWI-IF", "HARN/WI.RuskWI-M",
                     "HARN/WI.SaukWI-IF", "HARN/WI.SaukWI-M", "HARN/WI.SawyerWI-IF", "HARN/WI.SawyerWI-M",
                     "HARN/WI.ShawanoWI-IF", "HARN/WI.ShawanoWI-M", "HARN/WI.SheboyganWI-IF", "HARN/WI.StCroixWI-IF",
                     "HARN/WI.StCroixWI-M", "HARN/WI.TaylorWI-IF", "HARN/WI.TaylorWI-M", "HARN/WI.TrempealeauWI-M",
                     "HARN/WI.TrempealeaWI-IF", "HARN/WI.VernonWI-IF", "HARN/WI.VernonWI-M", "HARN/WI.VilasWI-IF",
                     "HARN/WI.VilasWI-M", "HARN/WI.WalworthWI-IF", "HARN/WI.WalworthWI-M", "HARN/WI.WashburnWI-IF",
                     "HARN/WI.WashburnWI-M", "HARN/WI.WashingtonWI-IF", "HARN/WI.WashingtonWI-M", "HARN/WI.WaukeshaWI-IF",
                     "HARN/WI.WaukeshaWI-M", "HARN/WI.WaupacaWI-IF", "HARN/WI.WaupacaWI-M", "HARN/WI.WausharaWI-IF"})
                LtuLst.AddRange(
                    {"HARN/WI.WI-CF", "HARN/WI.WI-NF", "HARN/WI.WinnebagoWI-IF", "HARN/WI.WI-SF", "HARN/WI.WoodWI-IF",
                     "HARN/WI.WoodWI-M", "IowaWI-IF", "IronWI-IF", "JacksonWI-IF", "JeffersonWI-IF", "JuneauWI-IF",
                     "KenoshaWI-IF", "KenoshaWI-M", "KewauneeWI-IF", "KewauneeWI-M", "LaCrosseWI-IF", "LafayetteWI-IF",
                     "LangladeWI-IF", "LincolnWI-IF", "ManitowocWI-IF", "MarathonWI-IF", "MarinetteWI-IF",
                     "MarquetteWI-IF", "MenomineeWI-IF", "MilwaukeeWI-IF", "MonroeWI-IF", "NSRS07.WI-CF",
                     "NSRS07.WI-NF", "NSRS07.WI-SF", "OcontoWI-IF", "OneidaWI-IF", "OutagamieWI-IF", "OzaukeeWI-IF",
                     "PepinWI-IF", "PepinWI-M", "PierceWI-IF", "PolkWI-IF", "PortageWI-IF", "PriceWI-IF", "RacineWI-IF",
                     "RichlandWI-IF", "RockWI-IF", "RuskWI-IF", "SaukWI-IF", "SawyerWI-IF", "ShawanoWI-IF",
                     "SheboyganWI-IF", "StCroixWI-IF", "StKitts1955", "StVincent1945", "TaylorWI-IF", "TrempealeauWI-IF",
                     "VernonWI-IF", "VilasWI-IF", "WalworthWI-IF", "WashburnWI-IF", "WashingtonWI-IF"})
                LtuLst.AddRange(
                    {"WaupacaWI-IF", "WausharaWI-IF", "WI83-CF", "WI83-NF", "WI83-SF", "WinnebagoWI-IF",
                     "WI-S", "WISCRS2011-AshlandF", "WISCRS2011-BarronF", "WISCRS2011-BayfieldF",
                     "WISCRS2011-BrownF", "WISCRS2011-BuffaloF", "WISCRS2011-BurnettF",
                     "WISCRS2011-ChippewaF", "WISCRS2011-ClarkF", "WISCRS2011-ColumbiaF",
                     "WISCRS2011-CrawfordF", "WISCRS2011-DaneF", "WISCRS2011-DoorF", "WISCRS2011-DouglasF",
                     "WISCRS2011-DunnF", "WISCRS2011-EauClaireF", "WISCRS2011-FlorenceF",
                     "WISCRS2011-ForestF", "WISCRS2011-GrantF", "WISCRS2011-IowaF", "WISCRS2011-IronF",
                     "WISCRS2011-JacksonF", "WISCRS2011-JeffersonF", "WISCRS2011-JuneauF",
                     "WISCRS2011-LaCrosseF", "WISCRS2011-LafayetteF", "WISCRS2011-LangladeF",
                     "WISCRS2011-LincolnF", "WISCRS2011-MarathonF", "WISCRS2011-MarinetteF",
                     "WISCRS2011-MarquetteF", "WISCRS2011-MenomineeF", "WISCRS2011-MonroeF",
                     "WISCRS2011-OcontoF", "WISCRS2011-OneidaF", "WISCRS2011-PierceF", "WISCRS2011-PolkF",
                     "WISCRS2011-PortageF"})
                LtuLst.AddRange(
                    {"WISCRS2011-RacineF", "WISCRS2011-RichlandF", "WISCRS2011-RockF",
                     "WISCRS2011-RuskF", "WISCRS2011-SaukF", "WISCRS2011-SawyerF", "WISCRS2011-ShawanoF",
                     "WISCRS2011-SheboyganF", "WISCRS2011-SheboyganM", "WISCRS2011-StCroixF", "WISCRS2011-TaylorF",
                     "WISCRS2011-TrempealeauF", "WISCRS2011-VernonF", "WISCRS2011-VilasF", "WISCRS2011-WalworthF",
                     "WISCRS2011-WashburnF", "WISCRS2011-WashingtonF", "WISCRS2011-WaukeshaF", "WISCRS2011-WaupacaF",
                     "WISCRS2011-WausharaF", "WISCRS2011-WinnebagoF", "WISCRS2011-WoodF", "WoodWI-IF",
                     "HARN/WY.WY-ECF", "HARN/WY.WY-EF", "HARN/WY.WY-WCF", "HARN/WY.WY-WF", "JGD2000",
                     "NSRS07.WY-ECF", "NSRS07.WY-EF", "NSRS07.WY-WCF", "NSRS07.WY-WF", "QatarNtl95b",
                     "SAD69", "Selvagem", "WY83-ECF", "WY83-EF", "WY83-WCF", "WY83-WF",
                     "BLM-14", "BLM-15", "BLM-16", "BLM-17", "NAD27.BLM-14N.ft", "NAD27.BLM-14N.Ift",
                     "NAD27.BLM-15N.ft", "NAD27.BLM-15N.Ift", "NAD27.BLM-16N.ft", "NAD27.BLM-16N.Ift",
                     "NAD27.BLM-17N.ft"})
                LtuLst.AddRange({"WGS84.BLM-14NF", "WGS84.BLM-15NF", "WGS84.BLM-16NF", "WGS84.BLM-17NF", "UTM83-10F",
                                 "UTM83-11F", "UTM83-12F", "UTM83-13F", "UTM83-14F", "UTM83-15F", "UTM83-16F", "UTM83-17F",
                                 "UTM83-18F", "UTM83-19F", "UTM83-20F", "UTM83-21F", "UTM83-22F", "UTM83-3F", "UTM83-4F",
                                 "UTM83-5F", "UTM83-6F", "UTM83-7F", "UTM83-8F", "UTM83-9F", "NSRS11.SFO-CS13F",
                                 "NSRS11.UT-SIF", "RMTCRS11-WindRiverF"})
                ' List.Contains compares strings exactly and with case, so the catalogue ID must
                ' match an entry's spelling character for character.
                If LtuLst.Contains(NewItm.AutCod) Then NewItm.UniVal = 21

            Catch ex As Exception

            End Try

        End If
        TransPop(ActEdt)
        Return NewItm
    End Function ' ------------------------------------------------------------------------

    ''' <summary>
    ''' Converts a drawing point from the CGEOCS system to GeoSys. Unlike FromLatLon it calls the
    ''' transformer in every case, even when CGEOCS is empty or already GeoSys.
    ''' </summary>
    Public Function ToLatLon(ByVal WldPnt As Point3d,
                             Optional ByVal PrcElv As Boolean = False) As Point3d
        Dim NewPnt As New Point3d

        Dim DwgSys As String = Core.Application.GetSystemVariable("CGEOCS")
        NewPnt = GeoCoordinateTransformer.TransformPoint(DwgSys, GeoSys, WldPnt)

        Return NewPnt
    End Function ' ------------------------------------------------------------------------

    ''' <summary>
    ''' List form of ToLatLon; the whole list goes through one TransformPoints call from CGEOCS to
    ''' GeoSys.
    ''' </summary>
    Public Function ToLatLon(ByVal WldPts As List(Of Point3d),
                             Optional ByVal PrcElv As Boolean = False) As List(Of Point3d)
        Dim NewLst As New List(Of Point3d)

        Dim DwgSys As String = Core.Application.GetSystemVariable("CGEOCS")
        NewLst = SupExtPntCollection.ToList3D(GeoCoordinateTransformer.TransformPoints(DwgSys, GeoSys, SupExtPntCollection.ToCollection(WldPts)))

        Return NewLst
    End Function ' ------------------------------------------------------------------------

    ''' <summary>
    ''' Returns the box spanned by the transformed MinPoint and MaxPoint; the other two corners of
    ''' PrjExt are not transformed. A corner whose transform fails comes back from TransformPoint as
    ''' the origin and is added like any other point.
    ''' </summary>
    Public Function TransformExtents(ByVal SrcNam As String,
                                     ByVal TarNam As String,
                                     ByVal PrjExt As Extents3d) As Extents3d

        Dim NewExt As New Extents3d
        NewExt.AddPoint(TransformPoint(SrcNam, TarNam, PrjExt.MinPoint))
        NewExt.AddPoint(TransformPoint(SrcNam, TarNam, PrjExt.MaxPoint))
        Return NewExt
    End Function ' ----------------------------------------------------------------

    ''' <summary>
    ''' Rewrites a raw binary file of X, Y, Z doubles in place, converting each point from SrcNam to
    ''' TarNam. Output goes to a temporary file that is copied over FilNam only after both streams
    ''' close, so the source is never read and written at the same time. Nothing happens when the
    ''' file is missing or either name is invalid.
    ''' </summary>
    Public Sub TransformFile(ByVal SrcNam As String,
                             ByVal TarNam As String,
                             ByVal FilNam As String)
        If File.Exists(FilNam) AndAlso GenStrings.IsValid(SrcNam) AndAlso GenStrings.IsValid(TarNam) Then
            Dim TmpFil As String = System.IO.Path.GetTempFileName()
            ' One transformer is created for the whole file rather than one per point, and
            ' disposed once the copy is done.
            Dim PrjTrn As GeoCoordinateTransformer = GeoCoordinateTransformer.Create(SrcNam, TarNam)
            Using PrjBin As New BinaryReader(File.Open(FilNam, FileMode.Open, FileAccess.Read))
                Using DatBin As New BinaryWriter(File.Open(TmpFil, FileMode.Create))
                    ' Each record is three 8-byte doubles read in order, so a 48-byte file holds
                    ' exactly two points; the file length must be a multiple of 24 bytes for the
                    ' last ReadDouble calls to find data.
                    Do While PrjBin.BaseStream.Position < PrjBin.BaseStream.Length
                        Dim DatCrd As Double = PrjBin.ReadDouble
                        Dim DatCrd1 As Double = PrjBin.ReadDouble
                        Dim DatCrd2 As Double = PrjBin.ReadDouble

                        Dim NewPnt As Point3d = New Point3d(DatCrd, DatCrd1, DatCrd2)
                        Dim XfmPnt As Point3d = PrjTrn.TransformPoint(NewPnt)

                        DatBin.Write(CDbl(XfmPnt.X))
                        DatBin.Write(CDbl(XfmPnt.Y))
                        DatBin.Write(CDbl(XfmPnt.Z))
                    Loop
                    DatBin.Close()
                End Using
                PrjBin.Close()
            End Using
            File.Copy(TmpFil, FilNam, True)
            File.Delete(TmpFil)
            PrjTrn.Dispose()
        End If
    End Sub ' -----------------------------------------------------------------------------

    ''' <summary>
    ''' Returns the point unchanged when both names are equal under String.Equals, which compares
    ''' with case, and a new Point3d at the origin when the transformer throws.
    ''' </summary>
    Public Function TransformPoint(ByVal SrcNam As String,
                                   ByVal TarNam As String,
                                   ByVal PrjPnt As Point3d) As Point3d
        Dim NewPnt As Point3d

        If Not SrcNam.Equals(TarNam) Then
            Try
                NewPnt = GeoCoordinateTransformer.TransformPoint(SrcNam, TarNam, PrjPnt)
            Catch ex As Exception
                NewPnt = New Point3d
            End Try
        Else
            NewPnt = PrjPnt
        End If
        Return NewPnt
    End Function ' ----------------------------------------------------------------

    ''' <summary>
    ''' With equal names the caller's own list object is returned, not a new one, so changing the
    ''' result changes the input. Unlike TransformPoint, exceptions from the transformer are not
    ''' caught here.
    ''' </summary>
    Public Function TransformPoints(ByVal SrcNam As String,
                                    ByVal TarNam As String,
                                    ByVal PrjPts As List(Of Point3d)) As List(Of Point3d)
        Dim NewLst As New List(Of Point3d)

        If Not SrcNam.Equals(TarNam) Then
            NewLst = SupExtPntCollection.ToList3D(GeoCoordinateTransformer.TransformPoints(SrcNam, TarNam, SupExtPntCollection.ToCollection(PrjPts)))
        Else
            NewLst = PrjPts
        End If
        Return NewLst
    End Function ' ----------------------------------------------
    ''' <summary>
    ''' Returns the catalogue's WKT text for SysNam, or an empty string for an empty name.
    ''' </summary>
    Public Function WktInfo(ByVal SysNam As String) As String
        Dim WktPrj As String = ""
        If GenStrings.IsValid(SysNam) Then
            Dim PrjSys As GeoCoordinateSystem = GeoCoordinateSystem.Create(SysNam)
            WktPrj = PrjSys.WktRepresentation
        End If
        Return WktPrj
    End Function ' ----------------------------------------------------------------------------

    ''' <summary>
    ''' Returns the XML definition with every occurrence of the text UTF-16 replaced by UTF-8, which
    ''' also changes the encoding named in the XML declaration.
    ''' </summary>
    Public Function XmlInfo(ByVal SysNam As String) As String
        Dim XmlPrj As String = ""
        If GenStrings.IsValid(SysNam) Then
            Dim PrjSys As GeoCoordinateSystem = GeoCoordinateSystem.Create(SysNam)
            XmlPrj = PrjSys.XmlRepresentation.Replace("UTF-16", "UTF-8")

        End If
        Return XmlPrj
    End Function ' ----------------------------------------------------------------------------

    ''' <summary>
    ''' Fills EpgDic only while it is empty, so the whole catalogue is walked at most once per
    ''' process. The walk runs inside a transaction on ActDbs that is committed at the end.
    ''' </summary>
    Private Sub InitEpsgDict()
        If EpgDic.Count = 0 Then
            Using DwgTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                Dim AllCat() As GeoCoordinateCategory = GeoCoordinateCategory.CreateAll

                For Each GeoCat As GeoCoordinateCategory In AllCat
                    For DatIdx As Integer = 0 To GeoCat.NumOfCoordinate - 1
                        Dim GeoSys As GeoCoordinateSystem = GeoCat.GetCoordinateAt(DatIdx)
                        ' Keeps the first ID seen for each EPSG code; later systems sharing a
                        ' code, including code 0, are ignored.
                        If Not EpgDic.ContainsKey(GeoSys.EPSGcode) Then EpgDic.Add(GeoSys.EPSGcode, GeoSys.ID)
                    Next
                Next
                DwgTrn.Commit()
            End Using
        End If
    End Sub ' --------------------------------------------

    ''' <summary>
    ''' Matches the projection text against the known systems and returns a system ID, or an empty
    ''' string when nothing scores above zero. A geographic (not PROJCS) string containing WGS_1984
    ''' returns GeoSys at once, before any of the word matching below.
    ''' </summary>
    Public Function EvaluatePrjString(ByVal PrjStr As String) As String
        ' Only while a debugger is attached, the raw input text is written to a fixed file before
        ' parsing; the result does not depend on it.
        If Debugger.IsAttached Then File.WriteAllText("D:\TEMP\OUT.PRJ", PrjStr)

        Dim SrsNam As String = ""

        ' Geographic WGS 84 text, and short names of exactly 7 characters starting NAD83 or 8
        ' characters starting WGS 84, map straight to GeoSys with no word matching. The WGS_1984
        ' test looks at the text as given, while PROJCS is tested on an upper-cased copy.
        If PrjStr.Contains("WGS_1984") AndAlso Not PrjStr.ToUpper.Contains("PROJCS") Then
            SrsNam = GeoSys
        ElseIf PrjStr.Length = 7 And PrjStr.StartsWith("NAD83") Then
            SrsNam = GeoSys
        ElseIf PrjStr.Length = 8 And PrjStr.StartsWith("WGS 84") Then
            SrsNam = GeoSys
        End If
        If IsInvalid(SrsNam) Then
            Dim EpsLst As New List(Of Integer)

            ' Collects the EPSG authority codes in the text. For AUTHORITY["EPSG","26915"] the
            ' slice runs from EPSG to the character before ], dropping the closing quote; removing
            ' the remaining quotes leaves EPSG,26915, which splits into two parts and adds 26915.
            Dim KeyIdx As Integer = 1
            Dim DneFlg As Boolean = False
            Do Until DneFlg
                KeyIdx = PrjStr.IndexOf("EPSG", KeyIdx)
                If KeyIdx > -1 Then
                    Dim KeyEnd As Integer = PrjStr.IndexOf("]", KeyIdx)
                    ' An EPSG with no closing bracket after it (a proj-style init string) ends the search.
                    If KeyEnd < 0 Then Exit Do

                    Dim DatStr As String = PrjStr.Substring(KeyIdx, KeyEnd - KeyIdx - 1)
                    Dim EpsLst1 As List(Of String) = New List(Of String)(DatStr.Replace(Chr(34), "").Split(","))
                    If EpsLst1(0) = "EPSG" And EpsLst1.Count = 2 Then GenInteger.CheckAdd(EpsLst, GenStrings.ToInteger(EpsLst1(1)))
                    KeyIdx = KeyEnd + 1
                Else
                    DneFlg = True
                End If
            Loop
            ' VarStr is the upper-cased text with NUL characters blanked, cut down below to the
            ' part that names the system and then split into words.
            Dim VarStr As String = PrjStr.ToUpper.Replace(Chr(0), " ").Trim

            ' Three ways of trimming: text before a | is kept; a PROJCS at the start keeps only
            ' the name before GEOGCS[; a PROJCS further in keeps the text from PROJCS[ up to
            ' SPHEROID.
            If VarStr.Contains("|") Then
                VarStr = VarStr.Substring(0, VarStr.IndexOf("|"))
            ElseIf VarStr.StartsWith("PROJCS[") And VarStr.Contains("GEOGCS[") Then
                VarStr = VarStr.Substring(0, VarStr.IndexOf("GEOGCS["))
                VarStr = VarStr.Replace("PROJCS[", "")
            ElseIf VarStr.Contains("PROJCS[") Then
                VarStr = VarStr.Substring(VarStr.IndexOf("PROJCS["))
                If VarStr.Contains("SPHEROID") Then VarStr = VarStr.Substring(0, VarStr.IndexOf("SPHEROID"))
            End If

            ' Drops a leading PCS NAME = label, then folds NAD 1983, NAD_1983 and the 1927 forms
            ' into NAD83 and NAD27 so they compare equal to word-list entries spelled that way.
            If VarStr.StartsWith("PCS NAME = ") Then VarStr = VarStr.Substring(11)
            VarStr = VarStr.Replace("NAD 1983", "NAD83").Replace("NAD 1927", "NAD27")
            VarStr = VarStr.Replace("NAD_1983", "NAD83").Replace("NAD_1927", "NAD27")

            ' Punctuation becomes spaces so the text splits into plain words, while slashes are
            ' removed outright. FT US is joined into FTUS and FIPS followed by a space into FIPS-,
            ' so a unit or a FIPS code stays a single word.
            VarStr = VarStr.Replace(vbCrLf, " ").Replace(Chr(10), " ").Replace("_", " ").Replace(":", " ")
            VarStr = VarStr.Replace(Chr(34), "").Replace("/", "").Replace(",", " ").Replace("|", " ")
            VarStr = VarStr.Replace("[", " ").Replace("]", " ").Replace("+", " ").Replace("-", " ")
            VarStr = VarStr.Replace("(", " ").Replace(")", " ").Replace("METERS", "METER")
            VarStr = VarStr.Replace("FT US", "FTUS").Replace("FIPS ", "FIPS-")
            VarStr = StripDouble(VarStr.Replace(vbCrLf, "").Replace(vbTab, "")).Trim

            ' Zone numbers 1 to 10 followed by a space get a hyphen and two digits, so ZONE 5
            ' becomes ZONE-05; the trailing space keeps ZONE 1 from matching the start of ZONE 10.
            For ItmIdx As Integer = 1 To 10
                VarStr = VarStr.Replace("ZONE " & ItmIdx & " ", "ZONE-" & Format(ItmIdx, "00") & " ")
            Next
            Dim WrdLst As List(Of String) = New List(Of String)(VarStr.Trim.Split(" "))

            ' UTM names are resolved without the word list: NAD83 UTM ZONE 15N passes its fourth
            ' word, 15N, to Numbers, and a name starting UTM83 passes its second word.
            If VarStr.StartsWith("NAD83 UTM ZONE ") Then
                SrsNam = "UTM83-" & Numbers(WrdLst(3))
            ElseIf VarStr.StartsWith("UTM83 ") Then
                SrsNam = "UTM83-" & Numbers(WrdLst(1))
            Else
                ' The word list is read from Projections.dat in the program folder only while
                ' KeyDic is empty; if it stays empty, no scoring happens and the result remains
                ' empty.
                If KeyDic.Count = 0 Then
                    Dim KeyTxt As String = My.Application.Info.DirectoryPath & "\Projections.dat"
                    SupGenDictionary.ReadCsvFile(KeyDic, KeyTxt, True)
                End If
                If KeyDic.Count > 0 Then
                    ' Duplicate and filler words are dropped so they cannot add to any score. The
                    ' years are removed before the four-digit test below, so 1927 and 1983 are
                    ' never mistaken for FIPS codes.
                    WrdLst = RemoveDups(WrdLst)

                    Dim RemLst As List(Of String) = New List(Of String)({"1927", "1983", "COMPD", "CONUS", "CS", "D",
                                                                     "DATUM", "GEOGCS", "PROJCS"})
                    For Each ChkTxt As String In RemLst
                        GenStrings.RemoveAll(WrdLst, ChkTxt)
                    Next
                    RemLst.Clear()

                    Dim RepLst As New List(Of StringPair)
                    ' Scans the words in order. At the first state name, every four-digit number
                    ' in the text is queued to become FIPS-nnnn and the scan stops, so a ZONE
                    ' appearing after the state name is not handled. A ZONE followed by a word
                    ' starting with a digit is queued as ZONE-value, and that value word is
                    ' removed: ZONE 15N becomes ZONE-15N.
                    For Each ChkTxt As String In WrdLst
                        If StateCode.ContainsKey(ChkTxt) Then
                            For Each SubTxt As String In WrdLst
                                If SubTxt.Length = 4 AndAlso IsNumeric(SubTxt) Then
                                    RepLst.Add(New StringPair(SubTxt, "FIPS-" & SubTxt))
                                End If
                            Next
                            Exit For
                        ElseIf ChkTxt = "ZONE" Then
                            Dim ZonIdx As Integer = WrdLst.IndexOf("ZONE")
                            ' A ZONE that is the last word has no value to join to and is left as
                            ' it is.
                            If ZonIdx < (WrdLst.Count - 1) Then
                                Dim ZonVal As String = WrdLst(ZonIdx + 1)
                                If IsNumeric(ZonVal.Substring(0, 1)) Then
                                    RepLst.Add(New StringPair("ZONE", "ZONE-" & ZonVal))
                                    RemLst.Add(ZonVal)
                                End If
                            End If
                        End If
                    Next

                    For Each ChkTxt As String In RemLst
                        GenStrings.RemoveAll(WrdLst, ChkTxt)
                    Next
                    For Each OutSrs As StringPair In RepLst
                        ReplaceAll(WrdLst, OutSrs.Item1, OutSrs.Item2)
                    Next

                    ' Entries are scored in KeyDic's order after this sort; since only a strictly
                    ' higher score replaces the best so far, the first of several equal scorers
                    ' wins.
                    SupGenDictionary.Sort(KeyDic)

                    ' MtcVal starts at 0, so an entry needs a score of at least 1 to be chosen; if
                    ' none reaches it, SrsNam stays empty.
                    Dim MtcVal As Integer = 0
                    Dim RemLst1 As New List(Of String) From {"CSRS", "HARN", "NSRS"}
                    ' Each entry's value is split on underscores and scored: a matching EPSG- word
                    ' adds 3, a state name found in the text adds 3, any other shared word adds 1,
                    ' a shared FIPS- or ZONE- word adds 2 more, and CSRS, HARN or NSRS present in
                    ' the entry but not the text subtracts 3. NAD83_TEXAS_CENTRAL_FIPS-4203_FTUS
                    ' against text with all five words scores 1+3+1+3+1 = 9.
                    For Each KeyItm As KeyValuePair(Of String, String) In KeyDic
                        Dim PrjDat As String = KeyItm.Value
                        Dim WrdLst1 As New List(Of String)(PrjDat.Split("_"))
                        ' NSRS2007 and NSRS2011 in an entry are split into NSRS plus the year, so
                        ' they match text that writes the two apart.
                        If WrdLst1.Contains("NSRS2007") Then
                            WrdLst1.Remove("NSRS2007")
                            WrdLst1.Add("NSRS")
                            WrdLst1.Add("2007")
                        End If
                        If WrdLst1.Contains("NSRS2011") Then
                            WrdLst1.Remove("NSRS2011")
                            WrdLst1.Add("NSRS")
                            WrdLst1.Add("2011")
                        End If

                        Dim ChkVal As Integer = 0
                        For Each SubTxt As String In WrdLst1
                            ' EPSG- words are scored against EpsLst only when the text held at
                            ' least one EPSG code; otherwise they fall through to the ordinary
                            ' shared-word test.
                            If EpsLst.Count > 0 AndAlso SubTxt.StartsWith("EPSG-") Then
                                Dim EpsNum As Integer = GenStrings.ToInteger(SubTxt.Substring(5))
                                If EpsLst.Contains(EpsNum) Then ChkVal += 3
                            ElseIf WrdLst.Contains(SubTxt) Then
                                If StateCode.ContainsKey(SubTxt) Then
                                    ChkVal += 3
                                Else
                                    ChkVal += 1
                                End If
                                If SubTxt.StartsWith("FIPS-") OrElse SubTxt.StartsWith("ZONE-") Then ChkVal += 2
                            End If
                            If RemLst1.Contains(SubTxt) And Not WrdLst.Contains(SubTxt) Then ChkVal -= 3
                        Next
                        If ChkVal > MtcVal Then
                            SrsNam = KeyItm.Key.Trim
                            MtcVal = ChkVal
                        End If
                    Next
                End If
            End If
        End If
        Return SrsNam
    End Function ' --------------------------------------

    ''' <summary>
    ''' Reads the system from the drawing's TaltaZa/ProjCode xrecord, whose first value is a version
    ''' tag. Under 2.0A the second value is an EPSG code translated by FindAliasFromEpsg; under 7.0
    ''' it is the system ID itself. Any other tag, or no xrecord, gives an empty string, and the
    ''' buffer is disposed even when reading throws.
    ''' </summary>
    Private Function EvaluateDwgXrecord() As String
        Dim PrjVal As String = ""
        TransPush(ActEdt)
        Dim PrjDat As ResultBuffer = XRecordGet(ActDbs, "TaltaZa", "ProjCode")
        Try
            If PrjDat IsNot Nothing Then
                If PrjDat.AsArray().First.Value.ToString = "2.0A" Then
                    Dim PrjNum As Integer = PrjDat.AsArray()(1).Value
                    PrjVal = FindAliasFromEpsg(PrjNum)

                ElseIf PrjDat.AsArray().First.Value.ToString = "7.0" Then
                    PrjVal = PrjDat.AsArray()(1).Value
                End If
            End If
        Finally
            If PrjDat IsNot Nothing Then PrjDat.Dispose()
        End Try
        TransPop(ActEdt)
        Return PrjVal
    End Function ' ----------------------------------------------------------------------------

    ''' <summary>
    ''' Finds a system ID in an XML metadata file by recognising three layouts: a root whose inner
    ''' XML starts with &lt;Esri&gt;, USGS or FGDC metadata, and any other XML containing
    ''' EPSG::nnnn. Returns an empty string when none of them yields an ID.
    ''' </summary>
    Private Function EvaluateXmlFile(ByVal ChkFil As String) As String
        Dim PrjStr As String = ""
        Dim PrjDoc As New XmlDocument()

        ' With XmlResolver set to Nothing, the loader does not fetch external resources the
        ' document refers to.
        PrjDoc.XmlResolver = Nothing
        PrjDoc.Load(ChkFil)
        PrjDoc.Normalize()

        ' For this layout the EPSG code is the code attribute of the identCode element and is
        ' translated by FindAliasFromEpsg.
        If PrjDoc.DocumentElement.InnerXml.StartsWith("<Esri>") Then
            Dim RefInf As XmlElement = PrjDoc.SelectSingleNode("metadata/refSysInfo/RefSystem/refSysID/identCode")
            If RefInf IsNot Nothing Then
                Dim EpsNam As String = RefInf.GetAttribute("code")
                PrjStr = FindAliasFromEpsg(GenStrings.ToInteger(EpsNam))
            End If

        ElseIf PrjDoc.DocumentElement.InnerXml.ToUpper.Contains("USGS.GOV") Or PrjDoc.InnerXml.ToUpper.Contains("FGDC.GOV") Then
            If PrjDoc.DocumentType IsNot Nothing Then
                Dim PrjZon As XmlElement = PrjDoc.SelectSingleNode("metadata/spref/horizsys/planar/gridsys/utm/utmzone")
                Dim DatInf As XmlElement = PrjDoc.SelectSingleNode("metadata/spref/horizsys/geodetic/horizdn")
                If PrjZon IsNot Nothing AndAlso DatInf IsNot Nothing Then
                    Dim ZonNum As String = PrjZon.InnerText
                    Dim DatStr As String = DatInf.InnerText
                    Dim DatLst As New List(Of String)(DatStr.Split(" "))
                    DatLst = Trimmed(DatLst)
                    If DatLst.Contains("1983") Then
                        PrjStr = "UTM83-" & GenStrings.ToInteger(ZonNum.Trim)
                    End If
                End If
            Else
                ' Without a DOCTYPE, the text of Metadata/MapProjectionDefinition is passed to the
                ' projection-text matcher instead.
                Dim MapDef As XmlElement = PrjDoc.SelectSingleNode("Metadata/MapProjectionDefinition")

                If GenStrings.IsValid(MapDef.InnerText) Then
                    PrjStr = EvaluatePrjString(MapDef.InnerText)
                End If
            End If
        Else
            ' Fallback: the first EPSG:: in the upper-cased inner XML is read up to the next <, so
            ' ...EPSG::26915</code> yields 26915.
            Dim PrjTxt As String = PrjDoc.DocumentElement.InnerXml.ToString.ToUpper
            If PrjTxt.Contains("EPSG::") Then
                Dim KeyIdx As Integer = PrjTxt.IndexOf("EPSG::")
                If KeyIdx > -1 Then
                    Dim EndIdx As Integer = PrjTxt.IndexOf("<", KeyIdx)
                    Dim EpsStr As String = PrjTxt.Substring(KeyIdx + 6, EndIdx - KeyIdx - 6)
                    If GenStrings.IsValid(EpsStr) Then PrjStr = FindAliasFromEpsg(GenStrings.ToInteger(EpsStr))
                End If
            End If
        End If
        Return PrjStr
    End Function ' --------------------------------------

    ''' <summary>
    ''' Returns the longitude (X) and latitude (Y) of the north-west corner of web map tile
    ''' ColVal/RowVal at zoom Z, using the spherical Mercator tile formula. At Z 1 tile (1, 1) gives
    ''' (0, 0); at Z 0 row 0 gives a latitude of about 85.0511, the top edge of the tile grid.
    ''' </summary>
    Public Function TileCoordinates(ByVal ColVal As Integer, ByVal RowVal As Integer, ByVal Z As Integer) As Point3d
        Dim n As Double = Math.PI - (2 * Math.PI * GenInteger.ToDouble(RowVal)) / (Math.Pow(2, GenInteger.ToDouble(Z)))
        Dim resultY As Double = Rad2Deg(Math.Atan(Math.Sinh(n)))
        Dim resultX As Double = (GenInteger.ToDouble(ColVal)) / Math.Pow(2, GenInteger.ToDouble(Z)) * 360.0 - 180.0
        Dim LatLon As New Point3d(resultX, resultY, 0)
        Return LatLon
    End Function ' --------------------------------------

    ''' <summary>
    ''' Corners of a whole tile window in the same order DrawTileBox uses: lower left, upper left,
    ''' upper right, lower right. RowMax + 1 and ColMax + 1 are needed because each tile's own
    ''' corner is its north-west one, so the south and east edges come from the next row and column.
    ''' </summary>
    Public Function TileExtents(ByVal TilItm As RowColWind,
                                ByVal UseLev As Integer) As List(Of Point3d)

        Dim TilExt As New List(Of Point3d)

        TilExt.Add(TileCoordinates((TilItm.ColMin + 0), (TilItm.RowMax + 1), UseLev))
        TilExt.Add(TileCoordinates((TilItm.ColMin + 0), (TilItm.RowMin + 0), UseLev))
        TilExt.Add(TileCoordinates((TilItm.ColMax + 1), (TilItm.RowMin + 0), UseLev))
        TilExt.Add(TileCoordinates((TilItm.ColMax + 1), (TilItm.RowMax + 1), UseLev))

        Return TilExt
    End Function ' --------------------------------------

    ''' <summary>
    ''' Single-tile form; it takes the row before the column, while TileCoordinates takes the column
    ''' first.
    ''' </summary>
    Public Function TileExtents(ByVal RowVal As Integer,
                                ByVal ColVal As Integer,
                                ByVal UseLev As Integer) As List(Of Point3d)

        Dim TilExt As New List(Of Point3d)

        TilExt.Add(TileCoordinates((ColVal + 0), (RowVal + 1), UseLev))
        TilExt.Add(TileCoordinates((ColVal + 0), (RowVal + 0), UseLev))
        TilExt.Add(TileCoordinates((ColVal + 1), (RowVal + 0), UseLev))
        TilExt.Add(TileCoordinates((ColVal + 1), (RowVal + 1), UseLev))

        Return TilExt
    End Function ' --------------------------------------
    ''' <summary>
    ''' Passes RowVal and ColVal in the row-first order that the overload above expects.
    ''' </summary>
    Public Function TileExtents(ByVal TilItm As RowColItem,
                                ByVal UseLev As Integer) As List(Of Point3d)

        Return TileExtents(TilItm.RowVal, TilItm.ColVal, UseLev)
    End Function

    ''' <summary>
    ''' Inverse of TileCoordinates: returns the tile holding longitude X and latitude Y at UseLev.
    ''' At level 1, (0, 0) gives column floor(180/360*2) = 1 and row floor((1 - ln(1)/π)/2*2) = 1.
    ''' Latitudes must stay inside the grid, about ±85.05, and longitudes below 180, for the results
    ''' to fall within 0 to 2^UseLev - 1.
    ''' </summary>
    Public Function TileNumbers(ByVal LatLon As Point3d,
                                ByVal UseLev As Integer) As RowColItem
        Dim TilItm As RowColItem

        TilItm.ColVal = CInt(Math.Floor((LatLon.X + 180) / 360 * (2 ^ UseLev)))
        TilItm.RowVal = CInt(Math.Floor((1 - Math.Log(Math.Tan(Math.PI * LatLon.Y / 180) +
                                                   1 / Math.Cos(Math.PI * LatLon.Y / 180)) / Math.PI) /
                                 2 * (2 ^ UseLev)))

        Return TilItm
    End Function ' --------------------------------------

    ''' <summary>
    ''' Same calculation with latitude first and longitude second, the reverse of the X/Y order in
    ''' the Point3d form.
    ''' </summary>
    Public Function TileNumbers(ByVal LatDec As Double,
                                ByVal LonDec As Double,
                                ByVal UseLev As Integer) As RowColItem
        Dim TilItm As RowColItem

        TilItm.ColVal = CInt(Math.Floor((LonDec + 180) / 360 * (2 ^ UseLev)))
        TilItm.RowVal = CInt(Math.Floor((1 - Math.Log(Math.Tan(Math.PI * LatDec / 180) +
                                                   1 / Math.Cos(Math.PI * LatDec / 180)) / Math.PI) /
                                 2 * (2 ^ UseLev)))

        Return TilItm
    End Function ' --------------------------------------

    ''' <summary>
    ''' Tile range covering GeoExt at UseLev. Rows grow southward, so the maximum latitude gives the
    ''' smaller row, and mins and maxes are sorted again after conversion. Longitudes -10..10 and
    ''' latitudes -10..10 at level 1 give columns 0 and 1 and rows 0 and 1, so ColCnt 2, RowCnt 2
    ''' and TotCnt 4.
    ''' </summary>
    Public Function TileWindow(ByVal GeoExt As Extents3d,
                               ByVal UseLev As Integer) As RowColWind
        Dim TilWin As New RowColWind
        Dim ColMin As Integer = CInt(Math.Floor((GeoExt.MinPoint.X + 180) / 360 * (2 ^ UseLev)))
        Dim RowMin As Integer = CInt(Math.Floor((1 - Math.Log(Math.Tan(Math.PI * GeoExt.MinPoint.Y / 180) +
                                                        1 / Math.Cos(Math.PI * GeoExt.MinPoint.Y / 180)) / Math.PI) /
                                    2 * (2 ^ UseLev)))
        Dim ColMax As Integer = CInt(Math.Floor((GeoExt.MaxPoint.X + 180) / 360 * (2 ^ UseLev)))
        Dim RowMax As Integer = CInt(Math.Floor((1 - Math.Log(Math.Tan(Math.PI * GeoExt.MaxPoint.Y / 180) +
                                                        1 / Math.Cos(Math.PI * GeoExt.MaxPoint.Y / 180)) / Math.PI) /
                                    2 * (2 ^ UseLev)))
        TilWin.ColMin = Math.Min(ColMin, ColMax)
        TilWin.ColMax = Math.Max(ColMin, ColMax)
        TilWin.RowMin = Math.Min(RowMin, RowMax)
        TilWin.RowMax = Math.Max(RowMin, RowMax)
        TilWin.ColCnt = TilWin.ColMax - TilWin.ColMin + 1
        TilWin.RowCnt = TilWin.RowMax - TilWin.RowMin + 1
        TilWin.TotCnt = TilWin.RowCnt * TilWin.ColCnt
        Return TilWin
    End Function ' --------------------------------------

    ''' <summary>
    ''' Builds a new case-insensitive dictionary from state names to abbreviations on every call;
    ''' EvaluatePrjString uses only its keys, so TEXAS in upper-cased text matches Texas.
    ''' </summary>
    Private Function StateCode() As Dictionary(Of String, String)
        Dim StcLst As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        StcLst.Add("Alabama", "AL")
        StcLst.Add("Alaska", "AK")
        StcLst.Add("Arizona", "AZ")
        StcLst.Add("Arkansas", "AR")
        StcLst.Add("California", "CA")
        StcLst.Add("Colorado", "CO")
        StcLst.Add("Connecticut", "CT")
        StcLst.Add("Delaware", "DE")
        StcLst.Add("Florida", "FL")
        StcLst.Add("Georgia", "GA")
        StcLst.Add("Hawaii", "HI")
        StcLst.Add("Idaho", "ID")
        StcLst.Add("Illinois", "IL")
        StcLst.Add("Indiana", "IN")
        StcLst.Add("Iowa", "IA")
        StcLst.Add("Kansas", "KA")
        StcLst.Add("Kentucky", "KY")
        StcLst.Add("Louisiana", "LA")
        StcLst.Add("Maine", "ME")
        StcLst.Add("Maryland", "MD")
        StcLst.Add("Massachusetts", "MA")
        StcLst.Add("Michigan", "MI")
        StcLst.Add("Minnesota", "MN")
        StcLst.Add("Mississippi", "MS")
        StcLst.Add("Missouri", "MO")
        StcLst.Add("Montana", "MT")
        StcLst.Add("Nebraska", "??")
        StcLst.Add("Nevada", "NV")
        StcLst.Add("New Hampshire", "NH")
        StcLst.Add("New Jersey", "NJ")
        StcLst.Add("New Mexico", "NM")
        StcLst.Add("New York", "NY")
        StcLst.Add("North Carolina", "NC")
        StcLst.Add("North Dakota", "ND")
        StcLst.Add("Ohio", "OH")
        StcLst.Add("Oklahoma", "OK")
        StcLst.Add("Oregon", "OR")
        StcLst.Add("Pennsylvania", "PA")
        StcLst.Add("Rhode Island", "RI")
        StcLst.Add("South Carolina", "SC")
        StcLst.Add("South Dakota", "SD")
        StcLst.Add("Tennessee", "TN")
        StcLst.Add("Texas", "TX")
        StcLst.Add("Utah", "UT")
        StcLst.Add("Vermont", "VT")
        StcLst.Add("Virginia", "VA")
        StcLst.Add("Washington", "WA")
        StcLst.Add("West Virginia", "WV")
        StcLst.Add("Wisconsin", "WI")
        StcLst.Add("Wyoming", "WY")
        Return StcLst

    End Function

    ''' <summary>
    ''' Turns a four-character FIPS zone code from prj.adf into a state plane system ID; codes need
    ''' their leading zero, as in 0101, and any unlisted code returns ???. DatStr and UniSuf affect
    ''' only code 1601: datum 83 with unit F gives KY83-F, any other datum gives KY-F.
    ''' </summary>
    Private Function StateFips(ByVal FipVal As String,
                               ByVal DatStr As String,
                               ByVal UniSuf As String) As String
        Dim StcNam As String = "???"

        Select Case FipVal
            Case "0101"
                StcNam = "AL-E"
            Case "0102"
                StcNam = "AL-W"
            Case "0201"
                StcNam = "AZ-E"
            Case "0202"
                StcNam = "AZ-C"
            Case "0203"
                StcNam = "AZ-W"
            Case "0301"
                StcNam = "AR-N"
            Case "0302"
                StcNam = "AR-S"
            Case "0401"
                StcNam = "CA-I"
            Case "0402"
                StcNam = "CA-II"
            Case "0403"
                StcNam = "CA-III"
            Case "0404"
                StcNam = "CA-IV"
            Case "0405"
                StcNam = "CA-V"
            Case "0406"
                StcNam = "CA-VI"
            Case "0407"
                StcNam = "CA-VII"
            Case "0501"
                StcNam = "CO-N"
            Case "0502"
                StcNam = "CO-C"
            Case "0503"
                StcNam = "CO-S"
            Case "0600"
                StcNam = "CT"
            Case "0700"
                StcNam = "DE"
            Case "0901"
                StcNam = "FL-E"
            Case "0902"
                StcNam = "FL-W"
            Case "0903"
                StcNam = "FL-N"
            Case "1001"
                StcNam = "GA-E"
            Case "1002"
                StcNam = "GA-W"
            Case "1101"
                StcNam = "ID-E"
            Case "1102"
                StcNam = "ID-C"
            Case "1103"
                StcNam = "ID-W"
            Case "1201"
                StcNam = "IL-E"
            Case "1202"
                StcNam = "IL-W"
            Case "1301"
                StcNam = "IN-E"
            Case "1302"
                StcNam = "IN-W"
            Case "1401"
                StcNam = "IA-N"
            Case "1402"
                StcNam = "IA-S"
            Case "1501"
                StcNam = "KS-N"
            Case "1502"
                StcNam = "KS-S"
            Case "1600"
                StcNam = "KY"
            Case "1601"
                StcNam = "KY" & CType(IIf(DatStr = "83", "83-" & UniSuf, "-" & UniSuf), String)
            Case "1602"
                StcNam = "KY-S"
            Case "1701"
                StcNam = "LA-N"
            Case "1702"
                StcNam = "LA-S"
            Case "1703"
                StcNam = "LA-O"
            Case "1801"
                StcNam = "ME-E"
            Case "1802"
                StcNam = "ME-W"
            Case "1900"
                StcNam = "MD"
            Case "2001"
                StcNam = "MA-M"
            Case "2002"
                StcNam = "MA-I"
            Case "2101"
                StcNam = "MI-E"
            Case "2102"
                StcNam = "MI-C"
            Case "2103"
                StcNam = "MI-W"
            Case "2111"
                StcNam = "MI-N"
            Case "2112"
                StcNam = "MI-C"
            Case "2113"
                StcNam = "MI-S"
            Case "2201"
                StcNam = "MN-N"
            Case "2202"
                StcNam = "MN-C"
            Case "2203"
                StcNam = "MN-S"
            Case "2301"
                StcNam = "MS-E"
            Case "2302"
                StcNam = "MS-W"
            Case "2401"
                StcNam = "MO-E"
            Case "2402"
                StcNam = "MO-C"
            Case "2403"
                StcNam = "MO-W"
            Case "2500"
                StcNam = "MT"
            Case "2501"
                StcNam = "MT-N"
            Case "2502"
                StcNam = "MT-C"
            Case "2503"
                StcNam = "MT-S"
            Case "2600"
                StcNam = "NE"
            Case "2601"
                StcNam = "NE-N"
            Case "2602"
                StcNam = "NE-S"
            Case "2701"
                StcNam = "NV-E"
            Case "2702"
                StcNam = "NV-C"
            Case "2703"
                StcNam = "NV-W"
            Case "2800"
                StcNam = "NH"
            Case "2900"
                StcNam = "NJ"
            Case "3001"
                StcNam = "NM-E"
            Case "3002"
                StcNam = "NM-C"
            Case "3003"
                StcNam = "NM-W"
            Case "3101"
                StcNam = "NY-E"
            Case "3102"
                StcNam = "NY-C"
            Case "3103"
                StcNam = "NY-W"
            Case "3104"
                StcNam = "NY-LI"
            Case "3200"
                StcNam = "NC"
            Case "3301"
                StcNam = "ND-N"
            Case "3302"
                StcNam = "ND-S"
            Case "3400"
                StcNam = "VT"
            Case "3401"
                StcNam = "OH-N"
            Case "3402"
                StcNam = "OH-S"
            Case "3501"
                StcNam = "OK-N"
            Case "3502"
                StcNam = "OK-S"
            Case "3601"
                StcNam = "OR-N"
            Case "3602"
                StcNam = "OR-S"
            Case "3701"
                StcNam = "PA-N"
            Case "3702"
                StcNam = "PA-S"
            Case "3800"
                StcNam = "RI"
            Case "3900"
                StcNam = "SC"
            Case "3901"
                StcNam = "SC-N"
            Case "3902"
                StcNam = "SC-S"
            Case "4001"
                StcNam = "SD-N"
            Case "4002"
                StcNam = "SD-S"
            Case "4100"
                StcNam = "TN"
            Case "4201"
                StcNam = "TX-N"
            Case "4202"
                StcNam = "TX-N-C"
            Case "4203"
                StcNam = "TX-C"
            Case "4204"
                StcNam = "TX-S-C"
            Case "4205"
                StcNam = "TX-S"
            Case "4301"
                StcNam = "UT-N"
            Case "4302"
                StcNam = "UT-C"
            Case "4303"
                StcNam = "UT-S"
            Case "4400"
                StcNam = "VT"
            Case "4501"
                StcNam = "VA-N"
            Case "4502"
                StcNam = "VA-S"
            Case "4601"
                StcNam = "WA-N"
            Case "4602"
                StcNam = "WA-S"
            Case "4701"
                StcNam = "WV-N"
            Case "4702"
                StcNam = "WV-S"
            Case "4801"
                StcNam = "WI-N"
            Case "4802"
                StcNam = "WI-C"
            Case "4803"
                StcNam = "WI-S"
            Case "4901"
                StcNam = "WY-E"
            Case "4902"
                StcNam = "WY-E-C"
            Case "4903"
                StcNam = "WY-W-C"
            Case "4904"
                StcNam = "WY-W"

            Case "5001"
                StcNam = "AK-01"
            Case "5002"
                StcNam = "AK-02"
            Case "5003"
                StcNam = "AK-03"
            Case "5004"
                StcNam = "AK-04"
            Case "5005"
                StcNam = "AK-05"
            Case "5006"
                StcNam = "AK-06"
            Case "5007"
                StcNam = "AK-07"
            Case "5008"
                StcNam = "AK-08"
            Case "5009"
                StcNam = "AK-09"
            Case "5010"
                StcNam = "AK-10"
            Case "5101"
                StcNam = "HI-1"
            Case "5102"
                StcNam = "HI-2"
            Case "5103"
                StcNam = "HI-3"
            Case "5104"
                StcNam = "HI-4"
            Case "5105"
                StcNam = "HI-5"
        End Select
        Return StcNam
    End Function

End Module
