Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.GraphicsInterface
Imports DotNetSupp
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports Bricscad.GraphicsSystem

Imports DotNetSupp.GenImage
Imports DotNetSupp.GenMath

''' <summary>
''' Dialog that gathers image files or drawing points into PrcGrd. On OK it inserts one reference of
''' the chosen block into model space for every ticked row. Grid cells are read and written by
''' column name ("PrcTog", "ImgIdn", "PntEas" and so on), so renaming a designer column breaks those
''' lookups at run time, not at build. Rows.Add calls pass values in designer column order: tick,
''' ID, latitude, longitude, altitude, northing, easting, elevation, direction, distance, file.
''' Reordering the columns shifts every value. Settings are stored under "TaltaZa" and ObjKey when
''' the form closes and are read back in Load.
''' </summary>
Public Class ImgSymPlace
    '
    '=====================================================================================================================================
    '
    Dim DwgCod As String = ""
    '
    '=====================================================================================================================================
    '
    Dim IsInit As Boolean = True
    '
    '=====================================================================================================================================
    '
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (PrcGrd.Rows.Count > 0) Then
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Dim DwgPth As String = DwgFull(ActEdt)
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Using DbsTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                Dim PntBtr As BlockTableRecord
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                Dim DbsBlt As BlockTable = ActDbs.BlockTableId.GetObject(OpenMode.ForRead, False)
                ' The name comes from BlkNam, a drop-down list that Load fills with the drawing's
                ' blocks plus DefBlk, creating DefBlk when it is missing. Every placement runs
                ' inside this one transaction. If any row throws, nothing is committed, no symbol
                ' is added and the dialog stays open.
                PntBtr = DbsBlt(BlkNam.Text).GetObject(OpenMode.ForRead)
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                Dim CurBtr As BlockTableRecord = DbsBlt(BlockTableRecord.ModelSpace).GetObject(OpenMode.ForWrite)
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                ProgressInit(ActEdt, "Processing:", PrcGrd.RowCount)
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                For LstIdx As Integer = 0 To PrcGrd.RowCount - 1
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    If (PrcGrd.Item("PrcTog", LstIdx).Value = True) Then
                        '
                        '---------------------------------------------------------------------------------------------------------------------
                        '
                        Dim ImgIdn As String = PrcGrd.Item("ImgIdn", LstIdx).Value
                        ' Rows whose file no longer exists are skipped without a message.
                        ' ProgressBump still runs for every row, ticked or not, so the progress
                        ' count matches RowCount.
                        Dim ImgFil As String = PrcGrd.Item("ImgFil", LstIdx).Value
                        '
                        '---------------------------------------------------------------------------------------------------------------------
                        '
                        Dim VueEas As Double = PrcGrd.Item("PntEas", LstIdx).Value
                        ' Northing, Easting and Elevation cells are editable, so these are
                        ' whatever values the user left in the grid. A cell holding non-numeric
                        ' text makes the implicit conversion to Double throw.
                        Dim VueNor As Double = PrcGrd.Item("PntNor", LstIdx).Value
                        ' Elevation becomes the Z of the insertion point built below, with easting
                        ' as X and northing as Y, even though the grid lists Northing before
                        ' Easting. A row with Northing 5000.0, Easting 2000.0 and Elevation 12.0
                        ' gives Point3d(2000.0, 5000.0, 12.0). Rows from LoadFileList hold the Z
                        ' that Project.FromLatLon returns for GPS images. They hold the raw
                        ' altitude when DwgCod is "LL84" and 0 for images given the Place point.
                        ' Rows taken from drawing points keep that entity's own Z.
                        Dim VueElv As Double = PrcGrd.Item("PntElv", LstIdx).Value
                        ' Direction is kept in the grid as an azimuth. Azimuth2Math turns it into
                        ' the angle that block Rotation takes, the reverse of the Math2Azimuth
                        ' used when rows come from drawing blocks.
                        Dim VueDir As Double = Azimuth2Math(PrcGrd.Item("PntDir", LstIdx).Value)
                        '
                        '---------------------------------------------------------------------------------------------------------------------
                        '
                        Dim VuePnt As New Point3d(VueEas, VueNor, VueElv)
                        '
                        '---------------------------------------------------------------------------------------------------------------------
                        '
                        If (System.IO.File.Exists(ImgFil) = True) Then
                            '
                            '-----------------------------------------------------------------------------------------------------------------
                            '
                            Dim ImgTag As String = ImgFil
                            '
                            '-----------------------------------------------------------------------------------------------------------------
                            '
                            Dim ItmDic As New Dictionary(Of String, String)
                            '
                            '-----------------------------------------------------------------------------------------------------------------
                            '
                            Using ImgBmp As System.Drawing.Image = System.Drawing.Image.FromFile(ImgFil)
                                '
                                '-------------------------------------------------------------------------------------------------------------
                                '
                                For Each ImgPro As PropertyItem In ImgBmp.PropertyItems
                                    '
                                    '---------------------------------------------------------------------------------------------------------
                                    '
                                    If (ImgPro.Value IsNot Nothing) Then
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        Dim ImgVal As String = GenStrings.StripSpecial(Encoding.ASCII.GetString(ImgPro.Value), "").Trim
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        ItmDic.Add(ImgPro.Id.ToString, ImgVal)
                                    End If
                                Next

                            End Using
                            '
                            '-----------------------------------------------------------------------------------------------------------------
                            '
                            Dim CamBlr As New BlockReference(VuePnt, PntBtr.ObjectId)
                            '
                            '-----------------------------------------------------------------------------------------------------------------
                            '
                            Using CamBlr

                                ' SetDatabaseDefaults puts the reference on the current layer with
                                ' the drawing's default properties. It has to run before the
                                ' LayerId assignment below, or it would undo the templated layer.
                                ' When BlkLay is empty the reference stays on the current layer.
                                CamBlr.SetDatabaseDefaults(ActDbs)
                                ' BlkScl.Value is applied on all three axes, so the symbol keeps
                                ' its proportions. A value of 20 makes a definition that is 1 unit
                                ' long come out 20 drawing units long. The control is read again
                                ' for each ticked row, but nothing in the loop changes it, so
                                ' every symbol placed by one OK shares the same scale. BlkScl is
                                ' saved as Text on closing and restored through Text in Load, so
                                ' the value used here is the one shown in the control.
                                CamBlr.ScaleFactors = New Scale3d(BlkScl.Value, BlkScl.Value, BlkScl.Value)
                                ' Rotation is set here, before any attribute work, so the
                                ' BlockTransform passed to SetAttributeFromBlock already includes
                                ' it and attribute text turns with the symbol. A block reference's
                                ' Rotation is an angle in radians about its normal, which is why
                                ' the grid's azimuth goes through Azimuth2Math first. The same
                                ' VueDir is assigned again just before this reference's Using
                                ' block ends, so the reference keeps this rotation.
                                CamBlr.Rotation = VueDir
                                '
                                '-------------------------------------------------------------------------------------------------------------
                                '
                                If (GenStrings.IsValid(BlkLay.Text) = True) Then
                                    '
                                    '---------------------------------------------------------------------------------------------------------
                                    '
                                    Dim LayNam As String = BlkLay.Text
                                    '
                                    '---------------------------------------------------------------------------------------------------------
                                    '
                                    If (LayNam.Contains("[FOLDER]")) Then
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        Dim FolPth As String = IO.Path.GetDirectoryName(ImgFil)
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        LayNam = LayNam.Replace("[FOLDER]", GenStrings.SplitLast(FolPth, "\"))
                                        '
                                    End If
                                    '
                                    '---------------------------------------------------------------------------------------------------------
                                    '
                                    For Each ImgVal As KeyValuePair(Of String, String) In ItmDic
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        Dim TxtSrc As String = ""
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        Dim SrcIdx As Integer = LayNam.IndexOf("[")
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        If (SrcIdx >= 0) Then
                                            '
                                            '-------------------------------------------------------------------------------------------------
                                            '
                                            Dim EndIdx As Integer = LayNam.IndexOf("]", SrcIdx)
                                            '
                                            '-------------------------------------------------------------------------------------------------
                                            '
                                            TxtSrc = LayNam.Substring(SrcIdx, EndIdx - SrcIdx + 1)
                                            '
                                            '-------------------------------------------------------------------------------------------------
                                            '
                                            If (TxtSrc.Contains(",")) Then
                                                '
                                                '---------------------------------------------------------------------------------------------
                                                '
                                                Dim TxtTmp As String = TxtSrc.Replace("[", "").Replace("]", "")
                                                '
                                                '---------------------------------------------------------------------------------------------
                                                '
                                                Dim DatLst As New List(Of String)(TxtTmp.Split(","))
                                                '
                                                '---------------------------------------------------------------------------------------------
                                                '
                                                If (DatLst(0).Equals(ImgVal.Key)) Then
                                                    '
                                                    '-----------------------------------------------------------------------------------------
                                                    '
                                                    Dim TxtVal As String = ImgVal.Value
                                                    '
                                                    '-----------------------------------------------------------------------------------------
                                                    '
                                                    Dim SubIdx As Integer = Math.Min(CInt(DatLst(1)), TxtVal.Length)
                                                    ' A token of the form [key,start,length] copies part
                                                    ' of an image property's text into the layer name.
                                                    ' With LayNam "Cam_[5,2,3]" and an entry whose key
                                                    ' is "5" and value is "ABCDEFG", SubIdx is Min(2, 7)
                                                    ' = 2 and the length is Min(3, 7 - 2) = 3, giving
                                                    ' "CDE" and the layer "Cam_CDE". A start past the
                                                    ' end is clamped: start 10 gives SubIdx 7, length
                                                    ' Min(3, 0) = 0, and the token becomes an empty
                                                    ' string. Only the first "[" in LayNam is examined
                                                    ' for each entry. A start or length that CInt cannot
                                                    ' convert throws and ends the whole OK.
                                                    Dim NewTxt As String = TxtVal.Substring(SubIdx, Math.Min(CInt(DatLst(2)), TxtVal.Length - SubIdx))
                                                    '
                                                    '-----------------------------------------------------------------------------------------
                                                    '
                                                    LayNam = LayNam.Replace(TxtSrc, NewTxt)
                                                    '
                                                End If
                                            End If
                                            '
                                            '-------------------------------------------------------------------------------------------------
                                            '
                                            LayNam = LayNam.Replace("[" & ImgVal.Key & "]", ImgVal.Value)
                                            '
                                        End If
                                        '
                                    Next
                                    '
                                    CamBlr.LayerId = LayerAdd(ActDbs, LayNam, -1)
                                    '
                                End If

                                '
                                '-------------------------------------------------------------------------------------------------------------
                                '
                                CurBtr.AppendEntity(CamBlr)
                                '
                                '-------------------------------------------------------------------------------------------------------------
                                '
                                If (AddHyp.Checked = True) Then
                                    '
                                    '---------------------------------------------------------------------------------------------------------
                                    '
                                    If (UseRel.Checked = True) Then ImgTag = DotNetSupp.GenSystem.GetRelativePath(DwgPth, ImgTag)
                                    '
                                    '---------------------------------------------------------------------------------------------------------
                                    '
                                    Using ImgHps As HyperLinkCollection = CamBlr.Hyperlinks
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        Using ImgHyp As New HyperLink()
                                            '
                                            '-------------------------------------------------------------------------------------------------
                                            '
                                            ImgHyp.Name = ImgTag
                                            ' The hyperlink Name is the image path, made relative
                                            ' to the drawing's full path when UseRel is ticked.
                                            ' The Description is the file name without extension,
                                            ' so "D:\Site\IMG_0042.jpg" is described as
                                            ' "IMG_0042".
                                            ImgHyp.Description = Path.GetFileNameWithoutExtension(ImgTag)
                                            '
                                            '-------------------------------------------------------------------------------------------------
                                            '
                                            ImgHps.Add(ImgHyp)
                                            '
                                        End Using
                                        '
                                    End Using
                                    '
                                End If
                                '
                                '-------------------------------------------------------------------------------------------------------------
                                '
                                DbsTrn.AddNewlyCreatedDBObject(CamBlr, True)
                                '
                                '-------------------------------------------------------------------------------------------------------------
                                '
                                If (AddAtt.Checked = True) Then
                                    '
                                    '---------------------------------------------------------------------------------------------------------
                                    '
                                    If (PntBtr.HasAttributeDefinitions() = True) Then
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        Dim TmeVls As String() = Split(FileDateTime(ImgFil), " ")
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        ItmDic.Add("ID", ImgIdn)
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        ItmDic.Add("FILENAME", ImgFil)
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        ItmDic.Add("FILESIZE", Format(FileLen(ImgFil) / 1024, "###,###,###") + "KB" + vbNewLine)
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        ItmDic.Add("FILEDATE", TmeVls(0))
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        ItmDic.Add("FILETIME", TmeVls(1))
                                        '
                                        '-----------------------------------------------------------------------------------------------------
                                        '
                                        For Each EntRef As ObjectId In PntBtr
                                            '
                                            '-------------------------------------------------------------------------------------------------
                                            '
                                            Dim AttTmp As Entity = DbsTrn.GetObject(EntRef, OpenMode.ForWrite)
                                            '
                                            '-------------------------------------------------------------------------------------------------
                                            '
                                            If (TypeOf AttTmp Is AttributeDefinition) Then
                                                '
                                                '---------------------------------------------------------------------------------------------
                                                '
                                                Using AttDef As AttributeDefinition = AttTmp
                                                    '
                                                    '-----------------------------------------------------------------------------------------
                                                    '
                                                    Using AttRef As New AttributeReference()
                                                        '
                                                        '-------------------------------------------------------------------------------------
                                                        '
                                                        AttRef.SetDatabaseDefaults(ActDbs)
                                                        ' BlockTransform carries the insertion point and
                                                        ' scale set above, so attribute text is placed at
                                                        ' the scaled position; the scale must be set before
                                                        ' this call. Tags are upper-cased before lookup in
                                                        ' ItmDic, so a tag written as "filename" still
                                                        ' matches. ItmDic's keys are EXIF property ids plus
                                                        ' ID, FILENAME, FILESIZE, FILEDATE and FILETIME. A
                                                        ' tag with no key, or whose value is Nothing, keeps
                                                        ' the definition's default text. FILESIZE is whole
                                                        ' kilobytes with group separators and a trailing new
                                                        ' line: 2,560,000 bytes / 1024 = 2500 gives
                                                        ' "2,500KB". FILEDATE and FILETIME are the first two
                                                        ' space-separated pieces of FileDateTime's text, so
                                                        ' their form follows the current culture.
                                                        AttRef.SetAttributeFromBlock(AttDef, CamBlr.BlockTransform)
                                                        '
                                                        '-------------------------------------------------------------------------------------
                                                        '
                                                        If ((ItmDic IsNot Nothing) AndAlso (ItmDic.ContainsKey(AttRef.Tag.ToUpper) = True)) Then
                                                            '
                                                            '---------------------------------------------------------------------------------
                                                            '
                                                            Dim DicVal As String = ItmDic(AttRef.Tag.ToUpper)
                                                            '
                                                            '---------------------------------------------------------------------------------
                                                            '
                                                            If (DicVal IsNot Nothing) Then
                                                                '
                                                                '-----------------------------------------------------------------------------
                                                                '
                                                                AttRef.TextString = ItmDic(AttRef.Tag.ToUpper)
                                                                '
                                                                '-----------------------------------------------------------------------------
                                                                '
                                                            End If
                                                            '
                                                        End If
                                                        '
                                                        '-------------------------------------------------------------------------------------
                                                        '
                                                        CamBlr.AttributeCollection.AppendAttribute(AttRef)
                                                        '
                                                        '-------------------------------------------------------------------------------------
                                                        '
                                                        DbsTrn.AddNewlyCreatedDBObject(AttRef, True)
                                                        '
                                                    End Using
                                                    '
                                                End Using
                                                '
                                            End If
                                            '
                                        Next
                                        '
                                    End If
                                    '
                                End If
                                '
                                '-------------------------------------------------------------------------------------------------------------
                                '
                                CamBlr.Rotation = VueDir
                                '
                            End Using
                            '
                        End If
                        '
                    End If
                    '
                    '---------------------------------------------------------------------------------------------------------------------
                    '
                    ProgressBump(ActEdt)
                    '
                Next
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                ProgressStop(ActEdt)
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                DbsTrn.Commit()
                '
            End Using
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Me.Close()
            '
        Else
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            MsgBox("Nothing to Process", vbExclamation, Me.Text)
            '
        End If
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub AppLim_Click(sender As Object, e As EventArgs) Handles AppLim.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (PrcGrd.RowCount > 0) Then
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            FormHide(ActEdt, Me, False)
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Dim LimPts As New List(Of Point3d)
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Dim EntOpn As New PromptEntityOptions(vbLf + "DS> Select Limiting Object")
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            EntOpn.SetRejectMessage(vbLf + "DS> Selection Error !")
            ' Typing the keyword returns PromptStatus.Keyword instead of an entity and switches to
            ' a two-corner window. The form stays hidden for all prompts and is shown again on
            ' every path, including a cancel.
            EntOpn.Keywords.Add("Rectangle")
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Dim EntRes As PromptEntityResult = ActEdt.GetEntity(EntOpn)
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            If (EntRes.Status = PromptStatus.OK) Then
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                Using DbsTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    Dim LimEnt As Entity = EntRes.ObjectId.GetObject(OpenMode.ForRead)
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    LimPts = SupExtEntity.Points(LimEnt, New PointParms(-1.0))
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    DbsTrn.Commit()
                    '
                End Using
                '
            ElseIf (EntRes.Status = PromptStatus.Keyword) Then
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                Dim StrOpn As New PromptPointOptions(vbCrLf + "DS> First Corner")
                ' Cancelling at either corner prompt, like cancelling the entity pick, leaves
                ' LimPts empty, which leads to the "Insufficient points" message below.
                Dim StrRes As PromptPointResult = ActEdt.GetPoint(StrOpn)
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                If (StrRes.Status = PromptStatus.OK) Then
                    '
                    '---------------------------------------------------------------------------------------------------------------------
                    '
                    Dim EndOpn As New PromptCornerOptions(vbCrLf + "DS> Other Corner", StrRes.Value)
                    ' GetCorner rubber-bands a rectangle from the first corner.
                    Dim EndRes As PromptPointResult = ActEdt.GetCorner(EndOpn)
                    '
                    '---------------------------------------------------------------------------------------------------------------------
                    '
                    If (EndRes.Status = PromptStatus.OK) Then
                        '
                        '-----------------------------------------------------------------------------------------------------------------
                        '
                        Dim PntExt As New Extents3d
                        ' Extents3d keeps the minimum and maximum of the two picks, so the corners
                        ' may be given in any order.
                        PntExt.AddPoint(StrRes.Value)
                        ' The two picks can come in either order. First corner (100, 200) and
                        ' other corner (50, 300) give a minimum of (50, 200) and a maximum of
                        ' (100, 300). The window that results is axis-aligned in the coordinates
                        ' the prompts return, and no conversion is applied here. The picked Z
                        ' values go into the extents as well. The Encloses test later builds its
                        ' row points at Z 0 from easting and northing only.
                        PntExt.AddPoint(EndRes.Value)
                        ' The Encloses test below needs more than two points in LimPts.
                        LimPts = Points2D(PntExt, False)
                        '
                    End If
                    '
                End If
                '
            End If
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            If (LimPts.Count > 2) Then
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                For LstIdx As Integer = 0 To PrcGrd.RowCount - 1
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    Dim PntEas As Double = PrcGrd.Item("PntEas", LstIdx).Value
                    ' Only easting and northing are tested, at Z 0, so elevation has no effect.
                    ' Every row's tick is overwritten by the inside/outside result, including
                    ' ticks set or cleared by hand.
                    Dim PntNor As Double = PrcGrd.Item("PntNor", LstIdx).Value
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    Dim PntTmp As New Point3d(PntEas, PntNor, 0)
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PrcGrd.Item("PrcTog", LstIdx).Value = SupExtPoint3d.Encloses(LimPts, PntTmp)
                    '
                Next
                '
            Else
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                MsgBox("Insufficient points for inside/outside determination.", vbExclamation, Me.Text)
                '
            End If
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            FormShow(ActEdt, Me, False)
            '
        Else
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            MsgBox("No images loaded for limit apply, select images first.", vbExclamation, Me.Text)
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
        End If
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Me.Close()
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "BlkLay", BlkLay.Text)
        ' This runs on every close, whether by OK, Cancel or the window's close box. BlkScl is
        ' saved as its Text, and Load writes it back into Text.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "BlkScl", BlkScl.Text)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "AddHyp", AddHyp.Checked)
        ' The check boxes are written as Booleans and read back in Load through CBool with their
        ' own defaults. Whatever form RegPutValue stores them in has to be one that CBool accepts,
        ' or Load throws while opening the form. AddAtt has an effect in Accept only when the
        ' chosen block has attribute definitions; otherwise the tick changes nothing.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "AddAtt", AddAtt.Checked)
        ' UseRel is read in Accept only inside the AddHyp branch. When hyperlinks are off, its
        ' saved value is kept but has no effect on placement.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "UseRel", UseRel.Checked)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "NonIgn", NonIgn.Checked)
        ' Both radio states are saved; Load applies NonIgn first, then NonCrd.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "NonCrd", NonCrd.Checked)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TbrDir", TbrDir.Text)
        ' TbrDir and TbrFil are stored exactly as typed, spaces included, because TbrPts uses them
        ' as dictionary keys into the point's data. If TbrFil is saved empty, the next session's
        ' Points button does nothing, with no message, because TbrPts checks IsValid on it first.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TbrFil", TbrFil.Text)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Dim DefBlk As String = "GpsCamera"
    '
    '=====================================================================================================================================
    '
    Dim ObjKey As String = "ImgSymPlc"
    '
    '=====================================================================================================================================
    '
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (DarkTheme(ActEdt) = True) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (Diagnostics.Debugger.IsAttached = False) Then Me.Text = "TaltaZa " + Me.Text
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        PrcGrd.Tag = My.Application.Info.Title + " " + Me.Text
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        BlkLay.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "BlkLay", ""))
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        BlkScl.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "BlkScl", "20.0"))
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        AddHyp.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "AddHyp", True))
        ' Defaults when nothing is stored yet: hyperlinks on, attributes off, relative paths on,
        ' and images without GPS ignored. The scale default of "20.0" replaces the designer's
        ' 1.00.
        AddAtt.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "AddAtt", False))
        ' When UseRel is on, Accept makes each hyperlink relative to DwgPth. DwgPth is taken once
        ' from DwgFull at the start of OK, so every hyperlink written in one run shares the same
        ' base path.
        UseRel.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "UseRel", True))
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        NonIgn.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "NonIgn", True))
        ' NonIgn and NonCrd sit in the same layout panel, so checking one clears the other. Each
        ' change raises NonOptionChanged, which enables or disables the Place fields to match.
        NonCrd.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "NonCrd", False))
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        TbrDir.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TbrDir", ""))
        ' TbrFil must hold a field name before drawing points can be collected; TbrDir may stay
        ' empty.
        TbrFil.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TbrFil", ""))
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Dim VueCtr As Point3d = Bricscad.ApplicationServices.Application.GetSystemVariable("VIEWCTR")
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        NonNor.Text = VueCtr.Y.ToString("0")
        ' The Place fields start at the current view centre, rounded to whole drawing units; a
        ' centre X of 12345.678 shows as "12346".
        NonEas.Text = VueCtr.X.ToString("0")
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Dim CurDbs As Database = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Using CurTrn As Transaction = CurDbs.TransactionManager.StartTransaction()
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            DwgCod = Project.DwgCodeGet
            ' DwgCod is read once here. It decides in LoadFileList whether GPS positions are
            ' projected, and "LL84" keeps them as latitude and longitude.
            TarInf.Text = DwgCod + " " + Project.SystemDetails(DwgCod).DesStr
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            BlkNam.Items.AddRange(BlockList(CurDbs, False, False).ToArray)
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            CurTrn.Commit
            '
        End Using
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (BlkNam.Items.Contains(DefBlk) = False) Then
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            CheckMakeCamera
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            BlkNam.Items.Add(DefBlk)
            '
        End If
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        BlkNam.Text = DefBlk
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        ShowHelp(ActEdt, ObjKey)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrFol_Click(sender As Object, e As EventArgs) Handles TbrFol.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Using FolBrw As New FolderBrowserDialog()
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            FolBrw.Description = "Select Folder"
            ' Only existing folders are offered, starting from the folder DwgPath gives for the
            ' active drawing.
            FolBrw.ShowNewFolderButton = False
            ' The chosen path goes straight to Directory.GetFiles with AllDirectories. The whole
            ' tree is therefore listed before any row is added, and a subfolder that cannot be
            ' read makes GetFiles throw before LoadFileList runs. Every file that passes the
            ' extension test is handed on, even one without GPS data. LoadFileList then ignores
            ' such a file or places it, according to the Place option.
            FolBrw.SelectedPath = DwgPath(ActEdt)
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Dim DlgRes As DialogResult = FolBrw.ShowDialog()
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            If (DlgRes = DialogResult.OK) Then
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                Dim AllFil As String()
                ' Files are gathered from the chosen folder and all its subfolders. Extensions are
                ' lower-cased before the test, so ".JPG" counts, but only ".tif", ".jpg" and
                ' ".jpeg" pass; ".tiff" does not.
                Dim ImgLst As New List(Of String)
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                AllFil = System.IO.Directory.GetFiles(FolBrw.SelectedPath, "*.*", IO.SearchOption.AllDirectories)
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                For Each ImgTmp As String In AllFil
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    Dim ImgExt As String = IO.Path.GetExtension(ImgTmp).ToLower
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    If (ImgExt.Equals(".tif") Or ImgExt.Equals(".jpg") Or ImgExt.Equals(".jpeg")) Then
                        '
                        '---------------------------------------------------------------------------------------------------------------------
                        '
                        ImgLst.Add(ImgTmp)
                        '
                        '---------------------------------------------------------------------------------------------------------------------
                        '
                    End If
                    '
                Next
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                LoadFileList(ImgLst.ToArray)
                '
            End If
            '
        End Using
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrLod_Click(sender As Object, e As EventArgs) Handles TbrLod.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Dim ImgDlg As New OpenFileDialog
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        ImgDlg.Filter = "All Supported Formats|*.jpg;*.jpeg;*.tif|Joint Photographic " +
                        "Experts Group (*.jpg)|*.jpg|Joint Photographic Experts Group (*.jpeg)" +
                        "|*.jpeg|Tagged Image File (*.tif)|*.tif"
        ' Each filter entry is a display text and a pattern, separated by "|". The first entry
        ' joins the three patterns with ";" and is the one selected when the dialog opens. The
        ' Windows dialog matches these patterns without regard to case. The chosen names go to
        ' LoadFileList unchanged, because LoadFileList does no extension test of its own.
        ImgDlg.Title = "Select Images"
        ' Several files can be picked at once, and the filter offers the same three extensions
        ' that the folder scan accepts.
        ImgDlg.Multiselect = True
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        ImgDlg.InitialDirectory = DwgPath(ActEdt)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (ImgDlg.ShowDialog = DialogResult.OK) Then
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            LoadFileList(ImgDlg.FileNames)
            '
        End If
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub NonOptionChanged(sender As Object, e As EventArgs) Handles NonIgn.CheckedChanged, NonCrd.CheckedChanged
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        NonLbn.Enabled = NonCrd.Checked
        ' The North and East fields and the pick button are live only when Place is chosen;
        ' LoadFileList reads NonEas and NonNor only in that case.
        NonLbe.Enabled = NonCrd.Checked
        ' Disabling the fields keeps their text. NonNor and NonEas are not saved on closing; Load
        ' sets them to the view centre every time the form opens.
        NonNor.Enabled = NonCrd.Checked
        ' Only NonCrd.Checked is tested here and in LoadFileList. If neither option ends up
        ' checked, these fields stay disabled and images without GPS are ignored, the same as with
        ' NonIgn.
        NonEas.Enabled = NonCrd.Checked
        ' Because Load sets NonIgn and then NonCrd, any change there passes through this handler.
        ' Checking NonCrd last decides the final enabled state.
        NonPik.Enabled = NonCrd.Checked
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub NonPik_Click(sender As Object, e As EventArgs) Handles NonPik.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Dim PntOpn As New Bricscad.EditorInput.PromptPointOptions(vbCrLf + "DS> Place Point: ")
        ' The picked point overwrites both Place fields, rounded to whole drawing units;
        ' cancelling leaves them unchanged.
        Dim PntRes As Bricscad.EditorInput.PromptPointResult = ActEdt.GetPoint(PntOpn)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (PntRes.Status = Bricscad.EditorInput.PromptStatus.OK) Then
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            NonNor.Text = PntRes.Value.Y.ToString("0")
            ' The pick is taken as GetPoint returns it, without conversion, and its Z is dropped.
            ' LoadFileList later places images without GPS at elevation 0. Rounding to whole units
            ' moves the stored point by up to half a unit. A pick at (2000.6, 5000.4) stores East
            ' "2001" and North "5000", so those images land slightly off the picked spot.
            NonEas.Text = PntRes.Value.X.ToString("0")
            '
        End If
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub SelAll_Click(sender As Object, e As EventArgs) Handles SelAll.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        For LstIdx As Integer = 0 To PrcGrd.RowCount - 1
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            PrcGrd.Item("PrcTog", LstIdx).Value = True
            '
        Next
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub SelNon_Click(sender As Object, e As EventArgs) Handles SelNon.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        For LstIdx As Integer = 0 To PrcGrd.RowCount - 1
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            PrcGrd.Item("PrcTog", LstIdx).Value = False
            '
        Next
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrNew_Click(sender As Object, e As EventArgs) Handles TbrNew.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        PrcGrd.Rows.Clear()
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrNum_Click(sender As Object, e As EventArgs) Handles TbrNum.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (PrcGrd.RowCount > 0) Then
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Dim NumStr As String = PrcGrd.Item("ImgIdn", 0).Value
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            If (IsNumeric(NumStr) = True) Then
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                Dim NumInc As Integer = Val(NumStr) + 1
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                For LstIdx As Integer = 1 To PrcGrd.RowCount - 1
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PrcGrd.Item("ImgIdn", LstIdx).Value = NumInc.ToString
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    NumInc = NumInc + 1
                    '
                Next
                '
            End If
            '
        Else
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            MsgBox("Nothing To Process")
            '
        End If
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        GenDataGrid.SendToClipboard(PrcGrd)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        GenDataGrid.SendToExcel(PrcGrd, True)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrPrt_Click(sender As Object, e As EventArgs) Handles TbrPrt.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        SupExtDataGrid.SendToBrowser(PrcGrd)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrPts_Click(sender As Object, e As EventArgs) Handles TbrPts.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        If (GenStrings.IsValid(TbrFil.Text) = True) Then
            '
            '-----------------------------------------------------------------------------------------------------------------------------
            '
            Dim FilTyp As New List(Of TypedValue)
            '
            '-----------------------------------------------------------------------------------------------------------------------------
            '
            FilTyp.Add(New TypedValue(DxfCode.Start, "POINT,INSERT"))
            '
            '-----------------------------------------------------------------------------------------------------------------------------
            '
            Dim PntFil As New SelectionFilter(FilTyp.ToArray)
            '
            '-----------------------------------------------------------------------------------------------------------------------------
            '
            FormHide(ActEdt, Me, False)
            '
            '-----------------------------------------------------------------------------------------------------------------------------
            '
            Dim PntSel As PromptSelectionResult = ActEdt.GetSelection(PntFil)
            '
            '-----------------------------------------------------------------------------------------------------------------------------
            '
            If (PntSel.Status = PromptStatus.OK) Then
                '
                '-------------------------------------------------------------------------------------------------------------------------
                '
                Dim CurTme As DateTime = Now
                ' PntPos and PntBrg are shared across the loop; each accepted point sets both
                ' before its row is added. Rows from points take the entity handle in hex as ID
                ' and hold zero for latitude, longitude, altitude and distance.
                Dim PntPos As New Point3d
                ' The selection filter admits only POINT and INSERT entities, so each entity that
                ' passes the path test is either a BlockReference or a DBPoint, and one of the two
                ' branches below sets PntPos and PntBrg. The ID is the entity handle in upper-case
                ' hex without leading zeros: a handle value of 753 gives "2F1".
                Dim PntBrg As Double = 0.0
                '
                '-------------------------------------------------------------------------------------------------------------------------
                '
                EchoString(ActEdt, "DS> Collecting ... ", False)
                ' DoEvents lets the command line and progress display repaint before the loop
                ' holds the thread.
                GenSystem.DoEvents()
                '
                '-------------------------------------------------------------------------------------------------------------------------
                '
                Dim SelLst As New List(Of ObjectId)(PntSel.Value.GetObjectIds)
                '
                '-------------------------------------------------------------------------------------------------------------------------
                '
                ProgressInit(ActEdt, "Processing: ", SelLst.Count)
                ' The progress count covers every selected entity, including points later skipped,
                ' since ProgressBump runs for each.
                GenSystem.DoEvents()
                '
                '-------------------------------------------------------------------------------------------------------------------------
                '
                Using CkpTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                    '
                    '---------------------------------------------------------------------------------------------------------------------
                    '
                    For Each PntRef As ObjectId In SelLst
                        '
                        '-----------------------------------------------------------------------------------------------------------------
                        '
                        Dim PntHdl As String = PntRef.Handle.Value.ToString("X")
                        '
                        '-----------------------------------------------------------------------------------------------------------------
                        '
                        Dim PntEnt As Entity = PntRef.GetObject(OpenMode.ForRead)
                        '
                        '-----------------------------------------------------------------------------------------------------------------
                        '
                        Dim PntTypLst As List(Of String) = EntityData.TableList(PntRef)
                        '
                        '-----------------------------------------------------------------------------------------------------------------
                        '
                        Dim PntDatDic As Dictionary(Of String, String) = New Dictionary(Of String, String)
                        ' Only the first table that TableList returns is read. A file-path field
                        ' kept in a second table is not found, and the point is passed over.
                        ' PntDatDic starts as an empty dictionary, so the ContainsKey tests below
                        ' are valid even for a point with no data.
                        If (PntTypLst.Count > 0) Then PntDatDic = EntityData.GetDataDict(PntRef, PntTypLst(0))
                        ' The file path comes from the field named in TbrFil, in the first data
                        ' table EntityData lists for the point. A point with no data or missing
                        ' that field is passed over. Only paths ending in lower-case ".jpg" that
                        ' exist on disk become rows; ".JPG", ".jpeg" and ".tif" paths are passed
                        ' over.
                        Dim PntTxt As String = ""
                        ' TbrFil.Text is used exactly as typed, as the key. The value is taken as
                        ' a path as it stands. A relative path is resolved by File.Exists against
                        ' the process's current folder, not the drawing's folder.
                        If (PntDatDic.ContainsKey(TbrFil.Text) = True) Then PntTxt = PntDatDic(TbrFil.Text)
                        '
                        '-----------------------------------------------------------------------------------------------------------------
                        '
                        If (PntTxt.EndsWith(".jpg") AndAlso (System.IO.File.Exists(PntTxt) = True)) Then
                            '
                            '-------------------------------------------------------------------------------------------------------------
                            '
                            If (TypeOf PntEnt Is BlockReference) Then
                                '
                                '---------------------------------------------------------------------------------------------------------
                                '
                                Dim PntBlk As BlockReference = PntEnt
                                '
                                '---------------------------------------------------------------------------------------------------------
                                '
                                PntPos = PntBlk.Position
                                ' Math2Azimuth turns the block rotation into the azimuth the
                                ' Direction column holds; Accept turns it back with Azimuth2Math.
                                PntBrg = Math2Azimuth(PntBlk.Rotation)
                                '
                                '---------------------------------------------------------------------------------------------------------
                                '
                            ElseIf (TypeOf PntEnt Is DBPoint) Then
                                '
                                '---------------------------------------------------------------------------------------------------------
                                '
                                Dim PntPnt As DBPoint = PntEnt
                                '
                                '---------------------------------------------------------------------------------------------------------
                                '
                                PntPos = PntPnt.Position
                                ' A point has no rotation of its own, so the bearing is 0 unless
                                ' TbrDir names a field present in the point's data. That field's
                                ' text is converted by Brg2Az.
                                PntBrg = 0.0
                                '
                                '---------------------------------------------------------------------------------------------------------
                                '
                                If ((GenStrings.IsValid(TbrDir.Text) = True) AndAlso (PntDatDic.ContainsKey(TbrDir.Text) = True)) Then
                                    '
                                    '-----------------------------------------------------------------------------------------------------
                                    '
                                    PntBrg = GenConvert.Brg2Az(PntDatDic(TbrDir.Text))
                                    '
                                    '-----------------------------------------------------------------------------------------------------
                                    '
                                End If

                                '
                                '---------------------------------------------------------------------------------------------------------
                                '
                            End If
                            '
                            '-------------------------------------------------------------------------------------------------------------
                            '
                            PrcGrd.Rows.Add(True, PntHdl, 0.0, 0.0, 0.0, PntPos.Y, PntPos.X, PntPos.Z, PntBrg, 0.0, PntTxt)
                            '
                            '-------------------------------------------------------------------------------------------------------------
                            '
                        End If
                        '
                        '-----------------------------------------------------------------------------------------------------------------
                        '
                        ProgressBump(ActEdt)
                        '
                    Next
                    '
                    '---------------------------------------------------------------------------------------------------------------------
                    '
                    CkpTrn.Commit()
                    '
                End Using
                '
                '-------------------------------------------------------------------------------------------------------------------------
                '
                ProgressStop(ActEdt)
                '
                '-------------------------------------------------------------------------------------------------------------------------
                '
                GenSystem.DoEvents()
                ' Elapsed time is written with four decimals, so 1.5 seconds shows as "1.5000
                ' Seconds".
                EchoString(ActEdt, "DS> Collecting ... " + Now.Subtract(CurTme).TotalSeconds.ToString("0.0000 Seconds"), True)
                ' CurTme is taken after the selection prompt returns, so the time reported covers
                ' only the collection loop and its transaction, not the time spent picking. The
                ' DoEvents calls around the echo let the command line show the final message
                ' before the form is shown again.
                GenSystem.DoEvents()
                '
            End If
            '
            '-----------------------------------------------------------------------------------------------------------------------------
            '
            FormShow(ActEdt, Me, False)
            '
        End If
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        GenDataGrid.SendToFile(PrcGrd)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        SupExtDataGrid.SendToTable(PrcGrd)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        GenDataGrid.SendToWord(PrcGrd, True)
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub CheckMakeCamera()
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Dim CurDbs As Database = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Using CurTrn As Transaction = CurDbs.TransactionManager.StartTransaction()
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            Dim CurBlt As BlockTable = CurDbs.BlockTableId.GetObject(OpenMode.ForWrite)
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            If (CurBlt.Has(DefBlk) = False) Then
                '
                '-----------------------------------------------------------------------------------------------------------------------------
                '
                Using CurBtr As New BlockTableRecord
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    CurBtr.Name = DefBlk
                    ' The Has check guards the whole block, so an existing DefBlk definition is
                    ' kept as it is. The new record is added to the block table, which is opened
                    ' for write for this Add, and registered with the transaction before
                    ' AddStrings fills it.
                    CurBlt.Add(CurBtr)
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    CurTrn.AddNewlyCreatedDBObject(CurBtr, True)
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    Dim PntRaw As New List(Of String)
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PntRaw.Add("LA,0,-0.1,-0.1793,0.05,135.0,90.0")
                    ' Each entry is plain comma-separated text: a two-letter code followed by
                    ' numeric fields with "." as the decimal point. AddStrings receives the whole
                    ' list once, after the last Add, and fills CurBtr in list order. Editing an
                    ' entry changes DefBlk only in drawings that do not yet hold it, because an
                    ' existing definition is kept.
                    PntRaw.Add("LA,0,-0.25,-0.45,0.05,180.0,90.0")
                    PntRaw.Add("LA,0,0.1328,0.0,0.9474,129.2949,50.7051")
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PntRaw.Add("LA,0,-0.35,-0.35,0.05,180.0,0.0")
                    PntRaw.Add("LA,0,-0.35,-0.35,0.05,0.0,180.0")
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PntRaw.Add("LA,0,-0.45,0.45,0.05,0.0,270.0")
                    PntRaw.Add("LA,0,-0.25,0.45,0.05,90.0,0.0")
                    PntRaw.Add("LA,0,-0.45,-0.45,0.05,270.0,180.0")
                    PntRaw.Add("LA,0,-0.1,0.1793,0.05,90.0,45.0")
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PntRaw.Add("LL,0,-0.25,0.5,-0.45,0.5")
                    ' Entries with the LL code carry five numeric fields after the code, against
                    ' six for those with LA. AddStrings tells them apart by that leading code.
                    PntRaw.Add("LL,0,-0.2,-0.45,-0.2,0.45")
                    PntRaw.Add("LL,0,-0.45,-0.5,-0.25,-0.5")
                    PntRaw.Add("LL,0,-0.5,0.45,-0.5,-0.45")
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PntRaw.Add("LL,0,-0.0646,0.2146,-0.2,0.35")
                    PntRaw.Add("LL,0,-0.05,-0.1793,-0.05,0.1793")
                    PntRaw.Add("LL,0,-0.2,-0.35,-0.0646,-0.2146")
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PntRaw.Add("LL,0,0.0,-0.15,-0.05,-0.15")
                    PntRaw.Add("LL,0,0.0,0.15,0.0,-0.15")
                    PntRaw.Add("LL,0,-0.05,0.15,0.0,0.15")
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    PntRaw.Add("LL,0,0.0,0.1,0.866,0.6")
                    ' This is the last entry; the list is complete before it goes to AddStrings.
                    ' CurBtr is already in the block table and registered with the transaction at
                    ' this point, so whatever AddStrings puts into it is committed with the new
                    ' definition.
                    PntRaw.Add("LL,0,0.866,-0.6,0.0,-0.1")
                    '
                    '-------------------------------------------------------------------------------------------------------------------------
                    '
                    AddStrings(CurBtr, PntRaw)
                    '
                End Using
                '
            End If
            '
            '---------------------------------------------------------------------------------------------------------------------------------
            '
            CurTrn.Commit()
            '
        End Using
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
    Private Sub LoadFileList(FilArr As String())
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        Using DbsTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            '
            '-------------------------------------------------------------------------------------------------------------------------------------
            '
            ProgressInit(ActEdt, "Evaluating: ", FilArr.Length)
            '
            '-------------------------------------------------------------------------------------------------------------------------------------
            '
            PrcGrd.SuspendLayout()
            '
            '-------------------------------------------------------------------------------------------------------------------------------------
            '
            For Each ImgFil As String In FilArr
                '
                '---------------------------------------------------------------------------------------------------------------------------------
                '
                Dim GpsVld As Boolean = False
                '
                '---------------------------------------------------------------------------------------------------------------------------------
                '
                Dim ImgInf As ImageInfo = GenImage.GetGeoInfo(ImgFil)
                '
                '---------------------------------------------------------------------------------------------------------------------------------
                '
                Dim ImgPos As New Point3d(ImgInf.LngVal, ImgInf.LatVal, ImgInf.AltVal)
                '
                '----------------------------------------------------------------------------------------------------------------------------
                '
                If (Not ImgPos.Equals(Point3d.Origin)) Then
                    '
                    '------------------------------------------------------------------------------------------------------------------------
                    '
                    If (DwgCod <> "LL84") Then ImgPos = Project.FromLatLon(ImgPos, -1)
                    ' Reached only when the GPS position is not exactly 0,0,0. An image that truly
                    ' sits at zero latitude, longitude and altitude is treated as having no GPS.
                    ' ImgPos holds longitude as X and latitude as Y. It is projected into drawing
                    ' units unless DwgCod is "LL84"; in that case the Northing and Easting cells
                    ' keep the raw latitude and longitude.
                    GpsVld = True
                    '
                ElseIf (NonCrd.Checked = True) Then
                    '
                    '------------------------------------------------------------------------------------------------------------------------
                    '
                    ImgPos = New Point3d(CDbl(NonEas.Text), CDbl(NonNor.Text), 0.0)
                    ' Every image without GPS gets the same Place point from NonEas and NonNor, at
                    ' elevation 0. Its Latitude, Longitude and Altitude cells keep the zeros from
                    ' GetGeoInfo. CDbl throws on text that is not a number; that ends the load,
                    ' and rows already added stay in the grid.
                    GpsVld = True
                    '
                Else
                    '
                    '------------------------------------------------------------------------------------------------------------------------
                    '
                    EchoString(ActEdt, "DS> [" + IO.Path.GetFileNameWithoutExtension(ImgFil) + "] Ignored, Zero Lat/Long !!!", True)
                    '
                End If
                '
                '---------------------------------------------------------------------------------------------------------------------------------
                '
                If (GpsVld = True) Then
                    '
                    '------------------------------------------------------------------------------------------------------------------------
                    '
                    Dim ImgIdn As String = Format(PrcGrd.RowCount + 1, "")
                    ' The default ID counts every row already in the grid, including rows from
                    ' earlier loads and from drawing points. Adding to a grid of three rows gives
                    ' "4". Ignored images do not use up a number, because RowCount grows only when
                    ' a row is added. A digit string longer than a Double holds exactly loses
                    ' precision in Val, and once the value is about fifteen digits or more,
                    ' ToString can give the ID in exponent form.
                    Dim ImgSrc As String = IO.Path.GetFileNameWithoutExtension(ImgFil)
                    '
                    '------------------------------------------------------------------------------------------------------------------------
                    '
                    ImgSrc = Regex.Replace(ImgSrc, "[^0-9]", String.Empty)
                    ' The default ID is the next row number, counting from 1. When the file name
                    ' holds digits, all of them joined become the ID instead, with leading zeros
                    ' dropped: "IMG_0042" gives "42", and "DSC01234_2" gives "12342". A name with
                    ' no digits leaves ImgSrc empty, IsNumeric fails and the row number stays. Two
                    ' files can end up with the same ID; nothing here prevents it.
                    If (IsNumeric(ImgSrc) = True) Then ImgIdn = CDbl(Val(ImgSrc)).ToString
                    '
                    '------------------------------------------------------------------------------------------------------------------------
                    '
                    PrcGrd.Rows.Add(True, ImgIdn, ImgInf.LatVal, ImgInf.LngVal, ImgInf.AltVal, ImgPos.Y, ImgPos.X, ImgPos.Z, ImgInf.VueDir, ImgInf.VueDis, ImgFil)
                    '
                    '------------------------------------------------------------------------------------------------------------------------
                    '
                    PrcGrd(0, PrcGrd.RowCount - 1).Tag = PrcGrd.RowCount - 1
                    '
                End If
                '
                '---------------------------------------------------------------------------------------------------------------------------------
                '
                ProgressBump(ActEdt)
                '
            Next
            '
            '-------------------------------------------------------------------------------------------------------------------------------------
            '
            PrcGrd.ResumeLayout()
            ' The progress count is FilArr.Length, and ProgressBump runs for every file, ignored
            ' ones included, so the display reaches its end here. The first cell of each row added
            ' in this run carries the row's zero-based index as its Tag at the time it was added;
            ' the third row gets 2. After the commit, CurrentCell is cleared so that no cell is
            ' shown as current.
            ProgressStop(ActEdt)
            '
            '-------------------------------------------------------------------------------------------------------------------------------------
            '
            DbsTrn.Commit()
            '
        End Using
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
        PrcGrd.CurrentCell = Nothing
        '
        '-------------------------------------------------------------------------------------------------------------------------------------
        '
    End Sub
    '
    '=====================================================================================================================================
    '
End Class
