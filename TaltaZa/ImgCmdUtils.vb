' Handles georeferenced raster images: it inserts geotagged photos as multileaders at their map
' positions, writes block positions and rotations back into photo GPS metadata, resamples image
' files, and reads or writes world files. The commands with options store their last answers with
' GenRegistry and read them back as the next defaults. Every command makes its drawing changes
' inside one transaction that is committed once, after the loop over the chosen files or selected
' objects. GpsUpdate writes each metadata value through PropItemPost, which encodes it to suit the
' property's type. Image files are saved over in place, each after BackupFile.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Windows.Forms

Imports Bricscad.EditorInput

Public Module ImgCmdUtils

    '**** MANAGE Images
    Public Sub GeoInsert()
        ' Inserts each chosen photo that has a position as a multileader whose block content holds
        ' the image, with the arrow at the photo's map point. A cancelled dialog or prompt ends
        ' the command before any transaction starts.
        SetCommandHelp(ActEdt, "")
        Dim CmdNam As String = "ImgGeoIns"
        Dim OpenFileDialog1 As New OpenFileDialog
        With OpenFileDialog1
            .Filter = "All Supported Formats|*.jpg;*.tif|Joint Photographic Experts Group (*.jpg)|*.jpg|Tagged Image File (*.tif)|*.tif"
            .Title = "Select Images"
            .Multiselect = True
            If .ShowDialog() = DialogResult.OK Then
                ' The scale factor sets the leader's block scale and landing gap, and its distance
                ' to the landing point.
                Dim PrmDis As New PromptDoubleOptions(vbCrLf & "DS> Scale Factor ") : PrmDis.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", CmdNam, "SclOpt", 1.0)
                Dim PrmDil As PromptDoubleResult = ActEdt.GetDouble(PrmDis)
                If PrmDil.Status = PromptStatus.OK Then
                    Dim PrmKey As New PromptKeywordOptions(vbLf & "DS> Simplify Names:")
                    PrmKey.Keywords.Add("Yes") : PrmKey.Keywords.Add("No") : PrmKey.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", CmdNam, "SimNam", "No")
                    Dim PrmRes As PromptResult = ActEdt.GetKeywords(PrmKey)
                    If PrmRes.Status = PromptStatus.OK Or PrmRes.Status = PromptStatus.Keyword Then
                        ' Both answers are stored only after both prompts succeed, so a cancelled
                        ' run keeps the previous defaults.
                        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", CmdNam, "SimNam", PrmRes.StringResult)
                        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", CmdNam, "SclOpt", PrmDil.Value)
                        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                            Dim ActBlt As BlockTable = ActDbs.BlockTableId.GetObject(OpenMode.ForWrite)
                            Dim ActMsp As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite), ImgCod As String = DwgCodeGet()
                            ' ImgKey is taken once per run, so all names made in one run share it
                            ' and differ only by ImgIdx.
                            Dim ImgKey As String = DateTimeKey(), ImgIdx As Integer = 1
                            ProgressInit(ActEdt, "Processing: ", .FileNames.Length)
                            For Each FilNam As String In .FileNames
                                Dim LatLon As Point3d = Nothing
                                Dim ImgInf As GenImage.ImageInfo = GenImage.GetGeoInfo(FilNam)
                                With ImgInf
                                    ' X holds longitude and Y latitude. A reading whose three
                                    ' values are all zero equals Point3d.Origin and is treated as
                                    ' having no position.
                                    LatLon = New Point3d(.LngVal, .LatVal, .AltVal)
                                    If Not LatLon.Equals(Point3d.Origin) Then
                                        'LOADS DEF AND CREATES AN IMAGE
                                        Dim LonLat As Point3d = FromLatLon(LatLon)
                                        ' Each image gets its own anonymous block ("*U" makes the
                                        ' database generate a unique name). It must be in the
                                        ' block table and the transaction before its ObjectId is
                                        ' given to the leader as block content.
                                        Dim TmpBtr As New BlockTableRecord
                                        TmpBtr.Name = "*U"
                                        ActBlt.Add(TmpBtr)
                                        ActTrn.AddNewlyCreatedDBObject(TmpBtr, True)
                                        ' With "Yes" the name is the run key plus the four-digit
                                        ' index, so the seventh file gives key & "-0007".
                                        ' Otherwise an empty name is passed to ImageLoad. ImgIdx
                                        ' counts skipped files too, so the numbers can have gaps.
                                        Dim ImgNam As String = IIf(PrmRes.StringResult = "Yes", ImgKey & "-" & ImgIdx.ToString("0000"), "")
                                        Dim ImgDef As RasterImageDef = ImageLoad(ActDbs, FilNam, ImgNam)
                                        ' The image sits at the block origin at scale 1. Its size
                                        ' in the drawing comes from the multileader's BlockScale
                                        ' set below.
                                        Dim RasImg As RasterImage = SupExtBlockRec.AddImage(TmpBtr, ImgDef, Point3d.Origin, 1)
                                        Dim rotval As Double = ToDegrees(ImgDef.Size.Angle)
                                        ' CamOri holds the photo's orientation value, where 1 is
                                        ' upright. Only the three plain rotations are undone here;
                                        ' any other value leaves the image unrotated.
                                        If .CamOri > 1 Then
                                            Select Case .CamOri
                                                Case 6 ' ROTATED 90 CW
                                                    RasImg.Rotation = Deg2Rad(270)
                                                Case 3 ' ROTATED 180 CW
                                                    RasImg.Rotation = Deg2Rad(180)
                                                Case 8 ' ROTATED 270 CW
                                                    RasImg.Rotation = Deg2Rad(90)
                                            End Select
                                        End If


                                        'CREATES LEADER FOR INSERTION
                                        Dim LndPnt, LndLed As Point3d
                                        LndPnt = LonLat
                                        ' The first vertex (the arrow) is the photo's map point.
                                        ' The landing end is found with PntPolar at 135, using
                                        ' twice the scale factor.
                                        LndLed = PntPolar(LndPnt, 135, MultiplyBy(PrmDil.Value, 2))
                                        Dim ActMlt As New MLeader
                                        ' Database defaults are applied first so the settings
                                        ' below are not overwritten by them.
                                        ActMlt.SetDatabaseDefaults()
                                        ' A leader and one leader line are created, and their
                                        ' indexes address the dogleg and the vertices.
                                        Dim LdrIdx As Integer = ActMlt.AddLeader
                                        Dim LinIdx As Integer = ActMlt.AddLeaderLine(LdrIdx)
                                        ActMlt.SetDogleg(LdrIdx, Vector3d.XAxis)
                                        ActMlt.SetTextAttachmentType(TextAttachmentType.AttachmentBottomOfTop, LeaderDirectionType.LeftLeader)
                                        ActMlt.AddFirstVertex(LinIdx, LndPnt)
                                        ActMlt.AddLastVertex(LinIdx, LndLed)
                                        ActMlt.ContentType = ContentType.BlockContent
                                        ActMlt.BlockContentId = TmpBtr.ObjectId
                                        With ActMlt
                                            .BlockScale = New Scale3d(PrmDil.Value)
                                            .LandingGap = PrmDil.Value
                                        End With
                                        ' The leader is appended to model space and then
                                        ' registered with the transaction, so it is kept on
                                        ' Commit.
                                        ActMsp.AppendEntity(ActMlt)
                                        ActTrn.AddNewlyCreatedDBObject(ActMlt, True)
                                    Else
                                        ' Skipped files are only reported; the run goes on with
                                        ' the next file.
                                        EchoString(ActEdt, "DS> [" & System.IO.Path.GetFileNameWithoutExtension(FilNam) & "] Ignored, Zero Lat/Long !!!", True)
                                    End If
                                End With
                                ' Progress moves for every file, skipped ones included, so it
                                ' reaches the count given to ProgressInit.
                                ProgressBump(ActEdt)
                                ImgIdx += 1
                            Next : ProgressStop(ActEdt) : ActTrn.Commit()
                        End Using
                    End If
                End If
            End If
        End With
    End Sub
    Public Sub GpsUpdate()
        ' Writes each selected block reference's position and rotation into the GPS metadata of
        ' the JPEG it hyperlinks to. Only the image files change; the drawing is only read.
        SetCommandHelp(ActEdt, "")
        ActEdt.WriteMessage(vbLf & "DS> Select GpsCamera Blocks ...")
        ' DXF code 0 with "INSERT" limits the selection to block references.
        Dim ActFlt As New SelectionFilter(New TypedValue() {New TypedValue(0, "INSERT")})
        Dim SelSet As PromptSelectionResult = ActEdt.GetSelection(ActFlt)
        If SelSet.Status = PromptStatus.OK Then
            Dim BlkCnt As Integer = 0
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                Dim ObjSet As New List(Of ObjectId)(SelSet.Value.GetObjectIds)
                Dim DwgCod As String = DwgCodeGet()
                ProgressInit(ActEdt, "Processing:", ObjSet.Count)
                For Each ObjIdx As ObjectId In ObjSet
                    Dim ObjEnt As Entity = ActTrn.GetObject(ObjIdx, OpenMode.ForRead)
                    If TypeOf (ObjEnt) Is BlockReference Then
                        Dim BlkRef As BlockReference = ObjEnt
                        With BlkRef
                            If .Hyperlinks.Count > 0 Then
                                Dim FilNam As String = ""
                                ' If several hyperlinks end in .JPG, the last one wins because the
                                ' loop keeps overwriting FilNam. With no JPEG link, FilNam stays
                                ' empty and fails the existence test below.
                                For Each HplRef As HyperLink In .Hyperlinks
                                    If HplRef.Name.ToUpper.EndsWith(".JPG") Then
                                        If HplRef.SubLocation = "" Then
                                            If Not IsRelativeName(HplRef.Name) Then
                                                FilNam = HplRef.Name
                                            Else
                                                ' A relative link is resolved against the drawing's
                                                ' full path. A link with a sublocation has that text
                                                ' joined directly in front of the name.
                                                FilNam = GetRelativeRev(DwgFull(ActEdt), HplRef.Name)
                                            End If
                                        Else
                                            FilNam = HplRef.SubLocation & HplRef.Name
                                        End If
                                    End If
                                Next
                                If Not File.Exists(FilNam) Then
                                    ' If the linked path is missing, the bare file name is
                                    ' searched for, and a valid result replaces it.
                                    Dim TmpNam As String = FindInPath(ActEdt, Path.GetFileName(FilNam))
                                    If IsValid(TmpNam) Then FilNam = TmpNam
                                End If
                                If File.Exists(FilNam) Then
                                    ' ToLatLon turns the insertion point into Y latitude, X
                                    ' longitude and Z altitude. The block rotation becomes a
                                    ' compass azimuth in degrees.
                                    Dim LonLat As Point3d = .Position, LatLon As Point3d = ToLatLon(LonLat), CrsDgr As Double = Math2Azimuth(.Rotation)
                                    Dim TmpNam As String = Path.GetTempPath & "tempfile.jpg"
                                    ' The Bitmap opens a temporary copy, so the original file is
                                    ' not locked and can be overwritten by Save below. The fixed
                                    ' temp name is overwritten on each pass.
                                    File.Copy(FilNam, TmpNam, True)

                                    Dim TmpBmp As New Bitmap(TmpNam)
                                    Try
                                    ' Through the type-1 branch, "2200" becomes the four bytes 2,
                                    ' 2, 0, 0.
                                    Call PropItemPost(TmpBmp, 0, 1, 4, "2200")

                                    ' Length 7 is the six characters of "WGS-84" plus the null
                                    ' terminator that the type-2 branch appends.
                                    Call PropItemPost(TmpBmp, 18, 2, 7, "WGS-84")
                                    ' Latitude and longitude are stored as absolute
                                    ' degrees-minutes-seconds, and the sign goes only into the
                                    ' reference letter. A value of exactly zero gets "S" or "W".
                                    Call PropItemPost(TmpBmp, 2, 5, 24, LatLon.Y.ToString)
                                    Call PropItemPost(TmpBmp, 1, 2, 2, IIf(LatLon.Y > 0, "N", "S"))
                                    Call PropItemPost(TmpBmp, 4, 5, 24, LatLon.X.ToString)
                                    Call PropItemPost(TmpBmp, 3, 2, 2, IIf(LatLon.X > 0, "E", "W"))
                                    Call PropItemPost(TmpBmp, 6, 5, 8, LatLon.Z.ToString)
                                    ' The altitude reference is byte 0 above zero and byte 1 at
                                    ' zero or below.
                                    Call PropItemPost(TmpBmp, 5, 1, 1, IIf(LatLon.Z > 0, "0", "1"))
                                    Call PropItemPost(TmpBmp, 17, 5, 8, CrsDgr.ToString)
                                    ' The azimuth goes into two properties. The second is updated
                                    ' only if the photo already has it, because AddAbs is False.
                                    Call PropItemPost(TmpBmp, 24, 5, 8, CrsDgr.ToString, False)

                                    BackupFile(FilNam)
                                    TmpBmp.Save(FilNam)
                                    Finally
                                    ' Disposing the bitmap releases the temp copy so it can be
                                    ' deleted. The Finally block runs even when a property write
                                    ' throws.
                                    TmpBmp.Dispose()
                                    File.Delete(TmpNam)
                                    End Try
                                    BlkCnt += 1
                                Else
                                    EchoString(ActEdt, "DS> (" & FilNam & ") No File Found", True)
                                End If
                            End If
                        End With
                    End If
                    ' Progress moves for every selected object, including references with no
                    ' hyperlinks or no file.
                    ProgressBump(ActEdt)
                Next : ProgressStop(ActEdt) : ActTrn.Commit()
            End Using
            EchoString(ActEdt, "DS> Total of (" & BlkCnt.ToString & ") Images Updated.", True)
        End If
    End Sub


    ''' <summary>
    ''' Sets one metadata property of the bitmap, chosen by Id. It reuses the existing item, or, if
    ''' there is none and AddAbs is True, builds a new one with the given type and length. With
    ''' AddAbs False, a missing property stays missing and nothing is written.
    ''' </summary>
    Private Sub PropItemPost(ByRef PrcBmp As Bitmap, ByVal PrpIdx As Integer, ByVal PrpTyp As Integer, ByVal PrpLen As Integer, ByVal SetVal As String, Optional ByVal AddAbs As Boolean = True)
        Dim ActPrp As PropertyItem = Nothing, PrpItm As PropertyItem
        Dim PrpFnd As Boolean = False
        ' The first item with a matching Id is the one updated.
        For Each PrpItm In PrcBmp.PropertyItems
            If PrpItm.Id = PrpIdx Then
                ActPrp = PrpItm : PrpFnd = True : Exit For
            End If
        Next
        If Not PrpFnd And AddAbs Then
            ' PropertyItem has no public constructor, so its parameterless one is invoked through
            ' reflection. Value starts as PrpLen zero bytes.
            Dim Constructor As ConstructorInfo = GetType(PropertyItem).GetConstructor(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance, Nothing, New Type() {}, Nothing)
            ActPrp = Constructor.Invoke(Nothing)
            ActPrp.Id = PrpIdx : ActPrp.Type = PrpTyp : ActPrp.Len = PrpLen
            Dim TmpByt As Byte() = New Byte(ActPrp.Len - 1) {}
            ActPrp.Value = TmpByt
        End If
        If ActPrp IsNot Nothing Then
            Dim Por As Integer
            ' Type 1 is a byte array, 2 is null-terminated ASCII, and 5 is rationals, each a
            ' 32-bit numerator followed by a 32-bit denominator.
            Select Case ActPrp.Type
                Case 1
                    ' Dots are removed and each remaining character is converted to a byte by its
                    ' digit value, so "1" gives {1}. Only digit characters convert.
                    Dim TmpTxt As String = SetVal.Replace(".", "")
                    Dim TmpAry(TmpTxt.Length - 1) As Byte
                    For Por = 0 To TmpTxt.Length - 1
                        TmpAry(Por) = TmpTxt.Substring(Por, 1)
                    Next
                    ActPrp.Value = TmpAry
                    PrcBmp.SetPropertyItem(ActPrp)
                Case 2
                    ActPrp.Value = System.Text.Encoding.ASCII.GetBytes(SetVal & vbNullChar)
                    PrcBmp.SetPropertyItem(ActPrp)
                Case 5
                    Select Case ActPrp.Id
                        Case 2, 4, 7
                            ' Ids 2, 4 and 7 are written as degrees, minutes and seconds. The sign
                            ' is dropped because the reference letters carry it.
                            Dim TmpLat As Double = Math.Abs(CDbl(SetVal)), TmpRem As Double = Math.Abs(TmpLat)

                            Dim DegVal As Double = Math.Truncate(TmpRem)
                            TmpRem = (TmpRem - DegVal) * 60
                            Dim MinVal As Double = Math.Truncate(TmpRem)
                            ' For 45.7625: degrees 45, then 0.7625 × 60 = 45.75 gives minutes 45,
                            ' then 0.75 × 60 = 45 gives seconds 45.
                            TmpRem = (TmpRem - MinVal) * 60 : Dim SecVal As Double = TmpRem

                            ' The value holds three numerator/denominator pairs, 4 bytes each in
                            ' BitConverter's byte order: degrees/1, minutes/1 and seconds×100/100.
                            ' Seconds therefore keep two decimals, so 45 s is stored as 4500/100.
                            Dim LatAry(24) As Byte
                            Array.Copy(BitConverter.GetBytes(CInt32(DegVal)), 0, LatAry, 0, 4)
                            Array.Copy(BitConverter.GetBytes(CInt32(1)), 0, LatAry, 4, 4)

                            Array.Copy(BitConverter.GetBytes(CInt32(MinVal)), 0, LatAry, 8, 4)
                            Array.Copy(BitConverter.GetBytes(CInt32(1)), 0, LatAry, 12, 4)

                            Array.Copy(BitConverter.GetBytes(CInt32(SecVal * 100)), 0, LatAry, 16, 4)
                            Array.Copy(BitConverter.GetBytes(CInt32(100)), 0, LatAry, 20, 4)
                            ActPrp.Value = LatAry
                            PrcBmp.SetPropertyItem(ActPrp)
                        Case Else
                            ' Other rational ids are written only when the value holds a single
                            ' rational, 8 bytes long. New items get that length from the callers'
                            ' PrpLen of 8.
                            Select Case ActPrp.Value.Length
                                Case 8
                                    Dim EslInt, EslFra As Integer
                                    Dim GaleAry(7) As Byte
                                    ' A value that prints as "NaN" is not parsed, so both parts
                                    ' stay 0.
                                    If SetVal <> "NaN" Then
                                        RationalEstimate(CDbl(SetVal), EslInt, EslFra)
                                        Array.Copy(BitConverter.GetBytes(CInt32(EslInt)), 0, GaleAry, 0, 4)
                                        Array.Copy(BitConverter.GetBytes(CInt32(EslFra)), 0, GaleAry, 4, 4)
                                    End If
                                    ' The property is replaced only when both parts are non-zero.
                                    ' A result with a zero part, and the NaN case, leave the
                                    ' property as it was.
                                    If EslInt <> 0 AndAlso EslFra <> 0 Then
                                        ActPrp.Value = GaleAry
                                        PrcBmp.SetPropertyItem(ActPrp)
                                    End If
                            End Select

                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Resamples the files of the selected images by a factor (0.5 halves the width and height in
    ''' pixels). The images keep their place and size in the drawing; a world file beside an image
    ''' is written again for the new pixel size. Each file is backed up before it is overwritten.
    ''' </summary>
    Public Sub Resolution()
        SetCommandHelp(ActEdt, "")
        Dim CmdNam As String = "ImgChgRes"
        ActEdt.WriteMessage(vbLf & "DS> Select Images ...")
        Dim ActFlt As New SelectionFilter(New TypedValue() {New TypedValue(0, "IMAGE")})
        Dim SelSet As PromptSelectionResult = ActEdt.GetSelection(ActFlt)
        If SelSet.Status = PromptStatus.OK Then
            ' The prompt refuses zero and negative factors, so the scaling always gets a positive
            ' value.
            Dim PrmDis As New PromptDoubleOptions(vbLf & "DS> Resolution Factor ") : PrmDis.DefaultValue = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", CmdNam, "ResFac", 0.5)
            PrmDis.AllowNegative = False : PrmDis.AllowZero = False
            Dim PrmDil As PromptDoubleResult = ActEdt.GetDouble(PrmDis)
            If PrmDil.Status = PromptStatus.OK Then
                DotNetSupp.GenRegistry.RegPutValue("TaltaZa", CmdNam, "ResFac", PrmDil.Value)
                ' DefLst lives across the whole selection, which is how an image definition
                ' already handled is recognized.
                Dim ImgCnt As Integer = 0, DefLst As New List(Of ObjectId)
                Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                    Dim ObjSet As New List(Of ObjectId)(SelSet.Value.GetObjectIds)
                    ProgressInit(ActEdt, "Processing:", ObjSet.Count)
                    For Each ObjIdx As ObjectId In ObjSet
                        ' The IMAGE filter ensures every selected object is a RasterImage, so it
                        ' is cast directly.
                        Dim RasImg As RasterImage = ActTrn.GetObject(ObjIdx, OpenMode.ForRead)
                        ' * Several images may show one file: it is resampled once
                        If Not DefLst.Contains(RasImg.ImageDefId) Then
                            DefLst.Add(RasImg.ImageDefId)
                            ' The definition is opened for write because Load below reloads it
                            ' from the new file.
                            Dim ImgDef As RasterImageDef = ActTrn.GetObject(RasImg.ImageDefId, OpenMode.ForWrite)
                            Dim FilNam As String = ImgDef.SourceFileName
                            If File.Exists(FilNam) Then
                                ' The world file's existence is checked before the image is saved,
                                ' so only world files that already exist are rewritten.
                                Dim WldFil As String = WorldFileName(FilNam), HasWld As Boolean = File.Exists(WldFil)
                                ' * The file is read from a copy of its bytes so it can be overwritten
                                Using OldBmp As Bitmap = GenImage.LoadByStream(FilNam)
                                    Using NewBmp As Bitmap = GenImage.ScalePercent(OldBmp, CSng(PrmDil.Value))
                                        BackupFile(FilNam)
                                        NewBmp.Save(FilNam, GenImage.FormatByExt(FilNam))
                                    End Using
                                End Using
                                ' After the reload the image keeps its size in the drawing but has
                                ' fewer or more pixels. For example, 10 units over 1000 px is 0.01
                                ' per pixel; with factor 0.5 it becomes 500 px at 0.02.
                                ' WorldFileParms is read after Load so it gives the new pixel
                                ' size.
                                ImgDef.Load()
                                If HasWld Then WorldFileWrite(WldFil, WorldFileParms(ObjIdx).Item2)
                                ImgCnt += 1
                            Else
                                EchoString(ActEdt, "DS> (" & FilNam & ") No File Found", True)
                            End If
                        End If
                        ' Images that share a definition already resampled still move the
                        ' progress.
                        ProgressBump(ActEdt)
                    Next : ProgressStop(ActEdt) : ActTrn.Commit()
                End Using
                EchoString(ActEdt, "DS> Total of (" & ImgCnt.ToString & ") Images Resampled.", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' World files of the selected images: Write puts each image's placement into the world file
    ''' beside its file, Read places each image by the world file (or GeoTIFF tags) of its file.
    ''' </summary>
    Public Sub WorldCommand()
        SetCommandHelp(ActEdt, "")
        Dim CmdNam As String = "ImgWldCmd"
        Dim PrmKey As New PromptKeywordOptions(vbLf & "DS> World File:")
        ' Write is the default on first use; after that the last choice is the default.
        PrmKey.Keywords.Add("Read") : PrmKey.Keywords.Add("Write") : PrmKey.Keywords.Default = DotNetSupp.GenRegistry.RegGetValue("TaltaZa", CmdNam, "WldOpt", "Write")
        Dim PrmRes As PromptResult = ActEdt.GetKeywords(PrmKey)
        If PrmRes.Status = PromptStatus.OK Or PrmRes.Status = PromptStatus.Keyword Then
            DotNetSupp.GenRegistry.RegPutValue("TaltaZa", CmdNam, "WldOpt", PrmRes.StringResult)
            ActEdt.WriteMessage(vbLf & "DS> Select Images ...")
            Dim ActFlt As New SelectionFilter(New TypedValue() {New TypedValue(0, "IMAGE")})
            Dim SelSet As PromptSelectionResult = ActEdt.GetSelection(ActFlt)
            If SelSet.Status = PromptStatus.OK Then
                Dim ImgCnt As Integer = 0
                Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                    For Each ObjIdx As ObjectId In SelSet.Value.GetObjectIds
                        Dim RasImg As RasterImage = ActTrn.GetObject(ObjIdx, OpenMode.ForRead)
                        Dim ImgDef As RasterImageDef = ActTrn.GetObject(RasImg.ImageDefId, OpenMode.ForRead)
                        Dim FilNam As String = ImgDef.SourceFileName
                        ' Write does not check that the image file exists. The world file name
                        ' comes from the file name that WorldFileParms returns.
                        If PrmRes.StringResult = "Write" Then
                            Dim ParLst As Tuple(Of String, List(Of Double)) = WorldFileParms(ObjIdx)
                            WorldFileWrite(WorldFileName(ParLst.Item1), ParLst.Item2)
                            ImgCnt += 1
                        ElseIf File.Exists(FilNam) Then
                            ' WorldFileRead receives the image's own file name and returns its
                            ' parameters in the order A, D, B, E, C, F.
                            Dim WldLst As List(Of Double) = WorldFileRead(FilNam)
                            ' Six values and a known pixel width are both needed; otherwise the
                            ' image is reported and left where it is.
                            If WldLst.Count = 6 AndAlso ImgDef.Size.X > 0 Then
                                ' * Columns run along (A,D) and rows along (B,E) from the top-left
                                ' corner (C,F): the inverse of WorldFileParms
                                Dim ColVec As New Vector3d(WldLst(0), WldLst(1), 0), RowVec As New Vector3d(WldLst(2), WldLst(3), 0)
                                Dim TopLft As New Point3d(WldLst(4), WldLst(5), 0)
                                Dim ImgWid As Double = ImgDef.Size.X, ImgHgt As Double = ImgDef.Size.Y
                                ' Only this branch opens the image for write; the Write branch
                                ' leaves the drawing unchanged.
                                RasImg.UpgradeOpen()
                                ' The origin is the bottom-left corner: top-left plus the row
                                ' vector times the height. For A=0.5, D=0, B=0, E=-0.5, C=100,
                                ' F=200 and 400×300 px, the origin is (100,50), U is (200,0) and V
                                ' is (0,150).
                                RasImg.Orientation = New CoordinateSystem3d(TopLft + RowVec * ImgHgt, ColVec * ImgWid, RowVec * -ImgHgt)
                                ImgCnt += 1
                            Else
                                EchoString(ActEdt, "DS> (" & FilNam & ") No World File", True)
                            End If
                        Else
                            EchoString(ActEdt, "DS> (" & FilNam & ") No File Found", True)
                        End If
                    Next
                    ' One commit applies every placement. A run with only Write changes nothing in
                    ' the drawing.
                    ActTrn.Commit()
                End Using
                ' The closing word matches the option: "Written." for Write and "Placed." for
                ' Read.
                EchoString(ActEdt, "DS> Total of (" & ImgCnt.ToString & ") Images " & IIf(PrmRes.StringResult = "Write", "Written.", "Placed."), True)
            End If
        End If
    End Sub

End Module
