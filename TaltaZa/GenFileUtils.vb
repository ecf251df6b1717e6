' Provides drawing commands that move geometry between the active drawing and files. The commands
' export selected entities to an HTML canvas page, draw labelled extent tiles for survey data
' files, import IFC polylines and faces, and import Trimble FXL layers and symbol blocks. Each
' public sub runs on its own: it gets input from a dialog and the editor, works inside one
' transaction on ActDbs, and commits that transaction. The only shared type is IfcObject, which
' holds parsed IFC shapes between the parsing and drawing steps of the IFC import.
Imports Bricscad.ApplicationServices
Imports Bricscad.Geometry
Imports Bricscad.EditorInput
Imports Bricscad.DatabaseServices
Imports Teigha.Colors
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports DotNetSupp
Imports System.Xml
Imports System.IO
Imports System.Globalization

''' <summary>
''' Each command reads ActEdt and ActDbs for the current editor and database, and no state is kept
''' between calls.
''' </summary>
Public Module GenFileUtils

#Region "Methods"

    ''' <summary>
    ''' Writes the selected entities as a single HTML page whose script draws each vector run on a
    ''' 2D canvas, then opens the page. Nothing is written if the selection or the save dialog is
    ''' cancelled, or if no entity yields vector runs. UpdatePop at the end runs on each of these
    ''' paths, which balances the UpdatePush here.
    ''' </summary>
    Public Sub ExportHtml()
        SetCommandHelp(ActEdt, "")
        UpdatePush()

        Dim keyRoot As String = "ExpHtmCan"

        ' Only entity types whose DXF start names are in ObjectExtract.Supported can be picked.
        Dim filter As New SelectionFilter({New TypedValue(DxfCode.Start, ObjectExtract.Supported)})
        Dim res As PromptSelectionResult = ActEdt.GetSelection(filter)
        If res.Status = PromptStatus.OK Then

            Dim saveDlg As New Windows.Forms.SaveFileDialog
            saveDlg.Filter = "Hypertext Markup Files (*.htm)|*.htm"
            saveDlg.Title = "Specify Output File"
            If saveDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim fileName As String = saveDlg.FileName

                Dim ptmList As New List(Of KeyValuePair(Of System.Drawing.Color, List(Of Point3d)))
                Using trx As Transaction = ActDbs.TransactionManager.StartTransaction
                    ' ToVectors turns each entity into colour-keyed point runs, and the runs from
                    ' all entities are pooled into ptmList in selection order.
                    For Each entId As ObjectId In New List(Of ObjectId)(res.Value.GetObjectIds)
                        Dim ent As Entity = entId.GetObject(OpenMode.ForRead)
                        Dim tmpList As List(Of KeyValuePair(Of System.Drawing.Color, List(Of Point3d))) = ToVectors(ent)
                        ptmList.AddRange(tmpList.ToArray)
                    Next
                End Using
                If ptmList.Count > 0 Then

                    ' Together with minOffSet this pulls the drawing in from the canvas edges. For
                    ' a square extent, X spans from 0.025 * 0.95 = 0.02375 to 1.025 * 0.95 =
                    ' 0.97375 of the width.
                    Const extPct As Double = 0.95

                    Dim ext3d As Extents3d = Nothing
                    ' One box is grown over every run, so all parts share the same mapping onto
                    ' the canvas.
                    For Each ptmPart As KeyValuePair(Of System.Drawing.Color, List(Of Point3d)) In ptmList
                        ext3d.AddExtents(ptmPart.Value.Extents)
                    Next

                    Dim runHgt As Double = ext3d.Height
                    Dim runWth As Double = ext3d.Width
                    ' The page sets canvas height to width times this ratio, which keeps the
                    ' drawing's proportions. For example, a 100 by 50 extent gives 0.5.
                    Dim htWtRat As Double = runHgt / runWth
                    Dim minHgtWth As Double = Math.Min(runHgt, runWth)
                    ' This shift is 2.5% of the smaller side. It is added to X and subtracted from
                    ' Y before scaling, so points on the minimum X or maximum Y edge do not fall
                    ' on the canvas border.
                    Dim minOffSet As Double = minHgtWth * 0.025

                    ' The editor background becomes the canvas fill, and any stroke colour equal
                    ' to it is reversed below so that it stays visible.
                    Dim bckClr As System.Drawing.Color = ActEdt.BackColor
                    ' Overwrites any existing file (append is False) and uses the system default
                    ' encoding.
                    Using strmFile As New StreamWriter(fileName, False, System.Text.Encoding.Default)
                        With strmFile
                            .WriteLine("<html>")
                            .WriteLine("<body>")

                            .WriteLine("<canvas id='AlreMex'>")
                            .WriteLine("<script>")

                            ' The page script sizes the canvas from the browser window width when
                            ' the page loads. For that reason coordinates are written as fractions
                            ' multiplied by wid and hgt, not as pixels.
                            .WriteLine("var c = document.getElementById('AlreMex');")
                            .WriteLine("var ctx = c.getContext('2d');")
                            .WriteLine("wid = window.innerWidth * 0.97;")
                            ' InvariantCulture keeps a dot as the decimal separator in the script,
                            ' whatever the user's locale is.
                            .WriteLine("hgt = wid * " & htWtRat.ToString(CultureInfo.InvariantCulture) & " * 0.97;")
                            .WriteLine("ctx.canvas.width = wid;")
                            .WriteLine("ctx.canvas.height = hgt;")
                            .WriteLine("ctx.fillStyle = 'rgb(" & bckClr.R & " " & bckClr.G & " " & bckClr.B & ")';")
                            .WriteLine("ctx.fillRect(0, 0, c.width, c.height);")

                            For Each ptmPart As KeyValuePair(Of System.Drawing.Color, List(Of Point3d)) In ptmList
                                Dim drwClr As System.Drawing.Color = ptmPart.Key
                                If drwClr.Equals(bckClr) Then drwClr = GenColor.Reversed(drwClr)
                                ' Runs with fewer than two points are skipped, because a path
                                ' needs a move and at least one line. Each run gets its own
                                ' beginPath and stroke so that it keeps its own colour.
                                If ptmPart.Value.Count > 1 Then
                                    .WriteLine("ctx.beginPath();")
                                    .WriteLine("ctx.strokeStyle = 'rgb(" & drwClr.R & " " & drwClr.G & " " & drwClr.B & ")';")
                                    For II As Integer = 0 To ptmPart.Value.Count - 1
                                        ' The first point starts the path with moveTo, and each
                                        ' later point emits lineTo.
                                        Dim lindef As String = CStr(IIf(II = 0, "move", "line"))
                                        Dim atRatX As Double = (ptmPart.Value(II).X + minOffSet - ext3d.MinPoint.X) / runWth
                                        ' Canvas Y grows downward, so Y is measured from the top
                                        ' of the extents. Example with extents 0,0 to 100,50
                                        ' (offset 1.25): point 40,30 gives an X ratio of 41.25/100
                                        ' = 0.4125 and a Y ratio of (50 - 28.75)/50 = 0.425. After
                                        ' the 0.95 scale these become about 0.392 and 0.404.
                                        Dim atRatY As Double = (ext3d.MaxPoint.Y - (ptmPart.Value(II).Y - minOffSet)) / runHgt
                                        ' The fractions are written with four decimals and a dot
                                        ' separator.
                                        Dim attImgY As String = Math.Abs(atRatY).MultiplyBy(extPct).ToString("0.0000", CultureInfo.InvariantCulture)
                                        Dim attImgX As String = Math.Abs(atRatX).MultiplyBy(extPct).ToString("0.0000", CultureInfo.InvariantCulture)
                                        .WriteLine("ctx." & lindef & "To(wid * " & attImgX & ",hgt * " & attImgY & ");")
                                    Next
                                    .WriteLine("ctx.stroke();")
                                End If
                            Next

                            .WriteLine("</script>")
                            .WriteLine("</body>")
                            .WriteLine("</html>")

                            .Close()
                        End With
                    End Using

                    ' The page is only opened when at least one run was found and written.
                    FileLaunch(fileName)
                End If

            End If
            saveDlg.Dispose()
        End If

        UpdatePop()
    End Sub

    ''' <summary>
    ''' Lets the user pick several survey data files. For each file whose extents can be read, it
    ''' draws a labelled tile box over that file's area, then zooms to all the tiles. The dialog
    ''' filter is the sorted union of the map, cloud, grid and TIN import extensions.
    ''' </summary>
    Public Sub FileExtents()
        SetCommandHelp(ActEdt, "")

        Dim dlgBrowse As New Windows.Forms.OpenFileDialog
        Dim extLst As New List(Of String)
        extLst.AddRange(MapSupport.MapImportFilters.ToArray)
        extLst.AddRange(CloudSupport.CldImportFilters.ToArray)
        extLst.AddRange(GridSupport.GrdImportFilters.ToArray)
        extLst.AddRange(TinSupport.TinImportFilters.ToArray)
        extLst.Sort()
        dlgBrowse.Filter = ExtFilters(extLst)
        dlgBrowse.Title = "Select Files"
        dlgBrowse.Multiselect = True

        Dim extTot As New Extents3d

        Dim prjCod As String = Project.DwgCodeGet()
        If dlgBrowse.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The progress range is the upper bound of the file array, which is one less than the
            ' number of files chosen.
            ProgressInit(ActEdt, "Processing:", dlgBrowse.FileNames.GetUpperBound(0))
            Using trx As Transaction = ActDbs.TransactionManager.StartTransaction
                ' All tiles are drawn within this one transaction, which is committed once after
                ' the last file.
                Dim mdlSpc As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
                For Each infNam As String In dlgBrowse.FileNames
                    'get the file info, if supported 
                    Dim infCnt As UInteger = 0
                    Dim infPrj As String = ""
                    Dim infExts As New Extents3d
                    ' The extension is checked against the cloud, grid, map and TIN lists in that
                    ' order, and the first match picks the reader. A file that matches none
                    ' reaches the extents check with infExts unchanged.
                    If ExtContains(CldImportFilters, IO.Path.GetExtension(infNam)) Then
                        Using cldObj As New CloudFile
                            ' Import is called with True for each reader. The cloud reader is
                            ' disposed by the Using block once its extents, header count and
                            ' project code have been copied out.
                            cldObj.Import(infNam, True)
                            infExts = cldObj.Extents
                            infCnt = cldObj.HeaderCount
                            infPrj = cldObj.ProjectCode
                        End Using
                    ElseIf ExtContains(GridSupport.GrdImportFilters, IO.Path.GetExtension(infNam)) Then
                        Dim grdFle As New GridFile
                        grdFle.Import(infNam, True)
                        If grdFle.IsValid Then
                            infExts = grdFle.Extents
                            ' Grid items are cells, so a 200 by 300 grid reports 60000. An invalid
                            ' grid leaves the extents untouched.
                            infCnt = CUInt(grdFle.RowCount * grdFle.ColumnCount)
                            infPrj = grdFle.ProjectCode
                        End If
                        grdFle = Nothing
                    ElseIf ExtContains(MapSupport.MapImportFilters, IO.Path.GetExtension(infNam)) Then
                        Dim mapFle As New MapFile
                        mapFle.Import(infNam, True)
                        ' The map branch sets no project code, so infPrj keeps its initial value
                        ' for the projection lookup below.
                        infExts = mapFle.Extents
                        infCnt = CUInt(mapFle.Count)
                        mapFle = Nothing
                    ElseIf ExtContains(TinSupport.TinImportFilters, IO.Path.GetExtension(infNam)) Then
                        Dim tinFle As New TinFile
                        tinFle.Import(infNam, True)
                        infExts = tinFle.Extents
                        infCnt = CUInt(tinFle.PointCount)
                        infPrj = tinFle.ProjectCode
                        tinFle = Nothing
                    End If
                    'process the file extents
                    If infExts.IsValid Then
                        ' When the reader gave no usable projection code, FindProjection is
                        ' consulted with the file path.
                        If infPrj.IsInvalid Then infPrj = FindProjection(infNam)

                        ' Builds the multi-line tile label. For a file survey.xyz spanning 120.5
                        ' by 80 with Z from 10 to 12, the first lines read 'survey', '(120.50w
                        ' 80.00h 2.00d)' and '10.00 to 12.00'. A flat file gets neither a depth
                        ' nor a Z range line.
                        Dim defUnt As String = Path.GetFileNameWithoutExtension(infNam)
                        Dim untWid As String = Format(infExts.MaxPoint.X - infExts.MinPoint.X, "0.00")
                        Dim untHgt As String = Format(infExts.MaxPoint.Y - infExts.MinPoint.Y, "0.00")
                        Dim untDep As String = Format(infExts.MaxPoint.Z - infExts.MinPoint.Z, "0.00")
                        defUnt &= vbCrLf & "(" & untWid & "w " & untHgt & "h"
                        If Math.Abs(untDep.ToDouble) > 0 Then defUnt &= " " & untDep & "d"
                        defUnt &= ")"
                        If (infExts.MaxPoint.Z - infExts.MinPoint.Z) > 0 Then
                            defUnt &= vbCrLf & Format(infExts.MinPoint.Z, "0.00") & " to " & Format(infExts.MaxPoint.Z, "0.00")
                        End If
                        ' The item count and projection lines appear only when present, but the
                        ' file date line is always added.
                        If infCnt > 0 Then defUnt &= vbCrLf & "(" & Format(infCnt, "0") & ") Items"
                        If infPrj.IsValid Then defUnt &= vbCrLf & "PROJ: " & infPrj
                        defUnt &= vbCrLf & "DATE: " & FileDateTime(infNam)
                        'draw the file tile info
                        Dim defGrpId As ObjectId = DrawTileBox(infNam, infPrj, infExts, defUnt)
                        If defGrpId.IsValid Then
                            Dim defGrpObj As Group = defGrpId.GetObject(OpenMode.ForRead)
                            extTot.AddExtents(defGrpObj.Extents)
                        End If
                    Else
                        ' One message is shown per file whose extents could not be read, and the
                        ' loop goes on with the remaining files.
                        MsgBox("Error: Unable to obtain file extents")
                    End If
                Next
                trx.Commit()
            End Using

            'zoom to the imported extents
            If extTot.IsValid Then
                Dim minX As Double = extTot.MinPoint.X - (extTot.MaxPoint.X - extTot.MinPoint.X) * 0.05
                Dim minY As Double = extTot.MinPoint.Y - (extTot.MaxPoint.Y - extTot.MinPoint.Y) * 0.05
                Dim maxX As Double = extTot.MaxPoint.X + (extTot.MaxPoint.X - extTot.MinPoint.X) * 0.05
                Dim maxY As Double = extTot.MaxPoint.Y + (extTot.MaxPoint.Y - extTot.MinPoint.Y) * 0.05
                ' Zooms to the combined tile extents, with a 0.05 margin factor passed to
                ' ZoomWindow.
                ZoomWindow(ActEdt(), extTot.MinPoint, extTot.MaxPoint, 0.05F)
            End If
            ' Progress is stopped only on the dialog-OK path, which is the same path that called
            ' ProgressInit.
            Call ProgressStop(ActEdt)
        End If
        dlgBrowse.Dispose()
    End Sub

    ''' <summary>
    ''' Reads an IFC text file in two passes and draws its polylines and faces in model space. The
    ''' first pass sorts each '#id=' record into a point table, a point-list table or a table of
    ''' other records. The second pass builds IfcObject entries from the other records, and these
    ''' are then drawn by type in one transaction.
    ''' </summary>
    Public Sub ImportIFC()
        SetCommandHelp(ActEdt, "")
        Dim keyRoot As String = "PlcGrpCmd"

        'find the file to be imported
        Using ifcDlg As New Windows.Forms.OpenFileDialog
            ifcDlg.Filter = "Industry Foundation Classes (*.ifc)|*.ifc"
            ifcDlg.Title = "Select IFC Files"
            If Not ifcDlg.ShowDialog = Windows.Forms.DialogResult.OK Then Exit Sub

            'get the minimum vertex count
            Dim verOpts As New PromptIntegerOptions("DS> Vertex Minimum:")
            verOpts.DefaultValue = 2
            Dim verRes As PromptIntegerResult = ActEdt.GetInteger(verOpts)
            If Not verRes.Status = PromptStatus.OK Then Exit Sub

            Dim verId As Integer, verDat As String = ""
            Dim verPt1 As Point3d
            Dim ifcStr As New List(Of String)
            Dim ifcPts As New Dictionary(Of Integer, String)
            Dim ifcPnt As New Dictionary(Of Integer, Point3d)
            Dim ifcLst As New Dictionary(Of Integer, List(Of Point3d))

            'read all file lines
            Dim allLns As String() = File.ReadAllLines(ifcDlg.FileName, System.Text.Encoding.Default)
            For II As Integer = 0 To allLns.Length - 1
                verDat = allLns(II)
                ' Only lines containing '=' are records, so header and section lines are skipped.
                If verDat.Contains("=") Then
                    ' The id is the text between the first character and the '=', so '#12=IFC...'
                    ' gives 12. A duplicate id makes the dictionary Add throw.
                    verId = verDat.Substring(1, verDat.IndexOf("=") - 1).ToInteger
                    verDat = verDat.Substring(verDat.IndexOf("=") + 1).Trim
                    If verDat.StartsWith("IFCCARTESIANPOINT(") Then
                        ' Substring(17) drops the entity name, leaving '((1.5,2.0,0.0));', whose
                        ' outer brackets are then stripped. A point with two coordinates gets a Z
                        ' of 0.
                        verDat = verDat.Substring(17).Replace("((", "").Replace("));", "")
                        ifcStr = New List(Of String)(verDat.Split(","))
                        If ifcStr.Count = 2 Then
                            verPt1 = New Point3d(CDbl(ifcStr(0)), CDbl(ifcStr(1)), 0)
                        ElseIf ifcStr.Count = 3 Then
                            verPt1 = New Point3d(CDbl(ifcStr(0)), CDbl(ifcStr(1)), CDbl(ifcStr(2)))
                        End If
                        ifcPnt.Add(verId, verPt1)
                    ElseIf verDat.ToUpper.StartsWith("IFCCARTESIANPOINTLIST3D") Then
                        ' For '(((0,0,0),(1,0,0)));' the cuts leave '(0,0,0),(1,0,0)', which
                        ' becomes '0,0,0|1,0,0'. Each '|' part becomes one point, stored in order
                        ' under the record id.
                        verDat = verDat.Substring(23).Replace("((", "").Replace("));", "")
                        verDat = verDat.Replace("),(", "|").Replace("(", "").Replace(")", "")
                        ifcStr = New List(Of String)(verDat.Split("|"))
                        Dim ptmLst As New List(Of Point3d)
                        Dim verXYZ As New List(Of String)
                        For Each verPts As String In ifcStr
                            verXYZ = New List(Of String)(verPts.Split(","))
                            ptmLst.Add(New Point3d(CDbl(verXYZ(0)), CDbl(verXYZ(1)), CDbl(verXYZ(2))))
                        Next
                        ifcLst.Add(verId, ptmLst)
                    Else
                        ' Every other record is kept as text for the second pass, because that
                        ' pass needs all points loaded first.
                        ifcPts.Add(verId, verDat)
                    End If
                End If
            Next
            allLns = Nothing

            ' Keyed by the record id of a polyloop or polyline, or by a negative counter for
            ' triangulated faces.
            Dim ifcFace As New Dictionary(Of Integer, IfcObject)
            ' This is the current drawing colour. Entries created after an IFCCOLOURRGB record
            ' take its colour, and earlier entries still marked ByBlock are switched to it.
            Dim pltClr As Color = Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 0)

            Using trx As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim mspRec As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
                For Each kvp As KeyValuePair(Of Integer, String) In ifcPts
                    verId = kvp.Key
                    verDat = kvp.Value

                    'set the object color
                    If verDat.ToUpper.StartsWith("IFCCOLOURRGB") Then
                        ' For 'IFCCOLOURRGB($,0.5,0.25,1.);' the cuts leave '0.5,0.25,1.'. A named
                        ' colour keeps its name as a fourth, leading field, which is skipped. Each
                        ' fraction is multiplied by 255 to reach the 0-255 channel range.
                        verDat = verDat.Substring(12).Replace("(", "").Replace(");", "")
                        verDat = verDat.Replace("$,", "")
                        ifcStr = New List(Of String)(verDat.Split(","))
                        If ifcStr.Count = 3 Then
                            pltClr = Color.FromRgb(CDbl(ifcStr(0)) * 255, ToSingle(ifcStr(1)) * 255, ToSingle(ifcStr(2)) * 255)
                        ElseIf ifcStr.Count = 4 Then
                            pltClr = Color.FromRgb(CDbl(ifcStr(1)) * 255, ToSingle(ifcStr(2)) * 255, ToSingle(ifcStr(3)) * 255)
                        End If
                        If ifcFace.Count > 0 Then
                            Dim chgIds As New List(Of Integer)
                            ' Keys are collected first and the entries are rewritten in a second
                            ' loop, so the dictionary is not modified during its own enumeration.
                            For Each kvpF As KeyValuePair(Of Integer, IfcObject) In ifcFace
                                If kvpF.Value.ColVal.ColorMethod = Teigha.Colors.ColorMethod.ByBlock Then chgIds.Add(kvpF.Key)
                            Next
                            For Each chgInt As Integer In chgIds
                                ' IfcObject is a structure, so the entry is copied out, changed
                                ' and stored back. Changing the copy alone would leave the
                                ' dictionary as it was.
                                Dim tmpIfc As IfcObject = ifcFace(chgInt)
                                tmpIfc.ColVal = pltClr
                                ifcFace(chgInt) = tmpIfc
                            Next
                        End If
                    ElseIf verDat.ToUpper.StartsWith("IFCFACEOUTERBOUND") Then
                        ' 'IFCFACEOUTERBOUND(#45,.T.);' reduces to '45,T', so the bound's loop id
                        ' is 45. If that loop was kept, it is retyped as a 3D face.
                        verDat = verDat.Substring(17).Replace("(", "").Replace(");", "")
                        verDat = verDat.Replace("#", "").Replace(".", "")
                        ifcStr = New List(Of String)(verDat.Split(","))
                        Dim parId As Integer = GenStrings.ToInteger(ifcStr(0))
                        If ifcFace.ContainsKey(parId) Then
                            Dim tmpIfc As IfcObject = ifcFace(parId)
                            tmpIfc.ObjTyp = "3F"
                            ifcFace(parId) = tmpIfc
                        End If
                    ElseIf verDat.ToUpper.StartsWith("IFCPOLYLOOP") OrElse verDat.ToUpper.StartsWith("IFCPOLYLINE") Then
                        ' POLYLOOP records become closed and POLYLINE records stay open. Both
                        ' names are 11 characters long, so one Substring serves both.
                        Dim clsObj As Boolean = verDat.Contains("POLYLOOP")
                        verDat = verDat.Substring(11).Replace("((", "").Replace("));", "")
                        verDat = verDat.Replace("#", "")
                        ifcStr = New List(Of String)(verDat.Split(","))
                        Dim ptmLst As New List(Of Point3d)
                        For Each verIdS As String In ifcStr
                            ' Each '#n' reference must be a point read in the first pass, or the
                            ' dictionary lookup throws.
                            ptmLst.Add(ifcPnt.Item(GenStrings.ToInteger(verIdS)))
                        Next
                        If ptmLst.Count >= verRes.Value Then
                            Dim newIfc As New IfcObject
                            ' A run that IsFlat accepts becomes a lightweight polyline ('P2'), and
                            ' any other run becomes a 3D polyline ('P3').
                            newIfc.ObjTyp = CStr(IIf(ptmLst.IsFlat(-1), "P2", "P3"))
                            newIfc.ColVal = pltClr
                            newIfc.PntLst = ptmLst
                            newIfc.PntCls = clsObj
                            ifcFace.Add(verId, newIfc)
                        End If
                    ElseIf verDat.ToUpper.StartsWith("IFCTRIANGULATEDFACESET") Then
                        ' 'IFCTRIANGULATEDFACESET(#10,$,$,((1,2,3),(2,3,4)),$);' becomes
                        ' '#10|1,2,3|2,3,4'. The first part names the point list, and each later
                        ' part is one triangle.
                        verDat = verDat.Substring(22).Replace(",$,$,(", "),").Replace("),$);", "")
                        verDat = verDat.Replace("),(", "|").Replace("(", "").Replace(")", "")
                        ifcStr = New List(Of String)(verDat.Split("|"))
                        Dim gmtKey As Integer = GenStrings.ToInteger(ifcStr(0).Replace("#", ""))
                        If ifcLst.ContainsKey(gmtKey) Then
                            Dim ptmLst As List(Of Point3d) = ifcLst(gmtKey)
                            For II As Integer = 1 To ifcStr.Count - 1
                                Dim faces As String = ifcStr(II)
                                Dim faceNxt As String() = faces.Split(",")
                                Dim newIfc As New IfcObject
                                newIfc.ObjTyp = "3F"
                                ' Triangulated faces are drawn ByLayer, so the IFCCOLOURRGB colour
                                ' and the ByBlock update above do not reach them.
                                newIfc.ColVal = Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 0)
                                newIfc.PntCls = False
                                newIfc.PntLst = New List(Of Point3d)
                                For Each vertId As String In faceNxt
                                    ' Triangle indices are 1-based into the point list, hence the
                                    ' minus one; index 1 is the list's first point.
                                    newIfc.PntLst.Add(ptmLst(GenStrings.ToInteger(vertId) - 1))
                                Next
                                ' The keys -1, -2 and so on cannot clash with the positive record
                                ' ids used for loops, and they stay unique because Count grows
                                ' with each Add.
                                ifcFace.Add(-(ifcFace.Count + 1), newIfc)
                            Next
                        End If
                    End If
                Next

                ' Each entry is drawn as one entity chosen by its type, and its colour and closure
                ' are copied onto that entity.
                For Each kvpF As KeyValuePair(Of Integer, IfcObject) In ifcFace
                    Select Case kvpF.Value.ObjTyp
                        Case "P2"
                            Dim drwndPl As Polyline = AddLwPolyline(mspRec, kvpF.Value.PntLst, Nothing)
                            drwndPl.Color = kvpF.Value.ColVal
                            drwndPl.Closed = kvpF.Value.PntCls
                        Case "P3"
                            Dim drwndPl As Polyline3d = Add3dPolyline(mspRec, kvpF.Value.PntLst)
                            drwndPl.Color = kvpF.Value.ColVal
                            drwndPl.Closed = kvpF.Value.PntCls
                        ' A face needs four corners, so a triangle repeats its first point as the
                        ' fourth. Faces with any other point count are not drawn.
                        Case "3F"
                            If kvpF.Value.PntLst.Count = 3 Then
                                Dim drwn3F As Face = AddFace(mspRec, kvpF.Value.PntLst(0), kvpF.Value.PntLst(1), kvpF.Value.PntLst(2), kvpF.Value.PntLst(0))
                                drwn3F.Color = kvpF.Value.ColVal
                            ElseIf kvpF.Value.PntLst.Count = 4 Then
                                Dim drwn3F As Face = AddFace(mspRec, kvpF.Value.PntLst(0), kvpF.Value.PntLst(1), kvpF.Value.PntLst(2), kvpF.Value.PntLst(3))
                                drwn3F.Color = kvpF.Value.ColVal
                            End If
                    End Select
                Next
                trx.Commit()
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Imports layer and symbol definitions from a Trimble FXL XML file. Each LayerDefinition with
    ''' a new name becomes a drawing layer, and each SymbolDefinition becomes a block built from its
    ''' Arc and Line components. A summary is echoed at the end.
    ''' </summary>
    Public Sub TrimbleFXL()
        'display the command help
        SetCommandHelp(ActEdt, "")
        Dim keyRoot As String = "TrmFxlImp"

        'find the file to be imported
        Using fxlDlg As New Windows.Forms.OpenFileDialog
            fxlDlg.Filter = "Trimble Feature Definition File (*.fxl)|*.fxl"
            fxlDlg.Title = "Select Definition File"

            If fxlDlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

            Dim xmlDoc As New XmlDocument()
            ' With no resolver, the document loads without fetching any external DTDs or entities
            ' it references.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(fxlDlg.FileName)
            xmlDoc.Normalize()

            Dim lstElm As XmlElement = xmlDoc.DocumentElement
            Dim totBlk As Integer = 0
            Dim totLyr As Integer = 0
            Dim totKey As Integer = 0

            Using trx As Transaction = ActDbs.TransactionManager.StartTransaction

                'find all the layer definitions and set as map layers
                Dim lyrTbl As LayerTable = CType(ActDbs.LayerTableId.GetObject(OpenMode.ForWrite), LayerTable)
                Dim lyrDef As XmlNodeList = lstElm.GetElementsByTagName("LayerDefinition")
                For Each lyrNod As XmlNode In lyrDef
                    ' A LineStyleName of Solid leaves the default of Continuous in place.
                    Dim lyrNam As String = "", lyrClr As String = "", lyrTyp As String = "Continuous"
                    For Each lyrDat As XmlNode In lyrNod.ChildNodes
                        Select Case lyrDat.Name
                            Case "Name" : lyrNam = lyrDat.FirstChild.Value
                            Case "Color" : lyrClr = lyrDat.FirstChild.Value
                            Case "LineStyleName"
                                If Not lyrDat.FirstChild.Value = "Solid" Then
                                    lyrTyp = lyrDat.FirstChild.Value
                                End If
                        End Select
                    Next
                    ' Layers already in the table keep their settings, but they still count toward
                    ' the total.
                    If Not lyrTbl.Has(lyrNam) Then
                        Dim lyrRID As ObjectId = LayerAdd(ActDbs, lyrNam, -1)
                        Dim lyrObj As LayerTableRecord = CType(lyrRID.GetObject(OpenMode.ForWrite), LayerTableRecord)
                        If lyrClr.IsValid Then
                            ' The FXL colour is hex without a leading '#', so 'FF0000' becomes
                            ' '#FF0000', which is red.
                            Dim lyrClrObj As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml("#" & lyrClr)
                            lyrObj.Color = SupExtColor.System2Color(lyrClrObj)
                        End If
                    End If
                    totLyr += 1
                Next

                For Each bldXml As XmlNode In lstElm.GetElementsByTagName("SymbolDefinition")
                    Dim bldNam As String = bldXml.Attributes("Name").Value
                    ' Components are appended to the block record that BlockAdd returns for the
                    ' symbol name.
                    Dim bldRec As BlockTableRecord = CType(BlockAdd(ActDbs, bldNam).GetObject(OpenMode.ForWrite), BlockTableRecord)
                    For Each cmpDat As XmlNode In bldXml.ChildNodes
                        If cmpDat.Name = "Component" Then
                            For Each cmpPan As XmlNode In cmpDat.ChildNodes
                                Select Case cmpPan.Name
                                    Case "Arc"
                                        Dim arcLoc As Point3d, arcStr As Double = 0.0, arcEnd As Double = 0.0, arcRad As Double = 0.0, arcSwp As Double = 0.0
                                        For Each arcPan As XmlNode In cmpPan.ChildNodes
                                            ' Symbol geometry is planar: X and Y come from the
                                            ' Location attributes and Z is 0.
                                            If arcPan.Name = "Location" Then arcLoc = New Point3d(CDbl(arcPan.Attributes("X").Value), CDbl(arcPan.Attributes("Y").Value), 0)
                                            If arcPan.Name = "Radius" Then arcRad = CDbl(arcPan.FirstChild.Value)
                                            If arcPan.Name = "StartAngle" Then arcStr = ToDouble(arcPan.FirstChild.Value)
                                            If arcPan.Name = "DeltaAngle" Then arcSwp = ToDouble(arcPan.FirstChild.Value)
                                            If arcPan.Name = "EndAngle" Then arcEnd = ToDouble(arcPan.FirstChild.Value)
                                        Next
                                        ' A delta of 360 degrees, within 0.0001, is drawn as a
                                        ' full circle with the same centre and radius.
                                        If arcSwp.FuzzEqual(360.0, 0.0001) Then
                                            Dim cirId As ObjectId = AddCircle(bldRec, arcLoc, arcRad)
                                            Dim cirObj As Circle = CType(cirId.GetObject(OpenMode.ForWrite), Circle)
                                        Else
                                            ' An explicit end angle of 0 counts as missing. From
                                            ' start 30 and delta 90 the end is 30 + 90 = 120; a
                                            ' clockwise (negative) delta runs from its end.
                                            If arcEnd.Equals(0.0) And Not arcSwp.Equals(0.0) Then
                                                arcEnd = arcStr + arcSwp
                                                If arcSwp < 0 Then Call SwapWith(arcEnd, arcStr)
                                            End If
                                            ' FXL angles are in degrees and are converted to
                                            ' radians for the arc.
                                            Dim arcObj As Arc = AddArc(bldRec, arcLoc, arcRad, arcStr.ToRadians, arcEnd.ToRadians)
                                        End If
                                    Case "Line"
                                        ' The first and last child nodes carry the end points as X
                                        ' and Y attributes.
                                        Dim linStr As XmlNode = cmpPan.FirstChild
                                        Dim linEnd As XmlNode = cmpPan.LastChild
                                        Dim linBeg As New Point3d(CDbl(linStr.Attributes("X").Value), CDbl(linStr.Attributes("Y").Value), 0)
                                        Dim linXnd As New Point3d(CDbl(linEnd.Attributes("X").Value), CDbl(linEnd.Attributes("Y").Value), 0)
                                        Dim linId As ObjectId = AddLine(bldRec, linBeg, linXnd)
                                        Dim linObj As Line = CType(linId.GetObject(OpenMode.ForWrite), Line)
                                End Select
                            Next
                        End If
                    Next
                    ' Each symbol counts once, whatever components it has.
                    totBlk += 1
                Next

                trx.Commit()
            End Using

            ' Reports the layer and block totals counted above.
            EchoString(ActEdt, String.Format("DS> Imported {0} Layers, {1} Blocks, {2} Keys", totLyr, totBlk, totKey), True)
        End Using

    End Sub

#End Region


#Region "IFC Structure"
    ''' <summary>
    ''' Holds one IFC shape between parsing and drawing. As a value type, any copy read from a
    ''' dictionary must be stored back before a field change takes effect.
    ''' </summary>
    Private Structure IfcObject

#Region "Fields"
        ''' <summary>
        ''' 'P2', 'P3' or '3F'; this selects a lightweight polyline, a 3D polyline or a face when
        ''' drawing.
        ''' </summary>
        Public ObjTyp As String
        ''' <summary>
        ''' A reference type, so adding points through a copied structure still changes the shared
        ''' list.
        ''' </summary>
        Public PntLst As List(Of Point3d)
        ''' <summary>
        ''' True for polyloops. It is applied only to the two polyline kinds, not to faces.
        ''' </summary>
        Public PntCls As Boolean
        ''' <summary>
        ''' Starts as the colour that was current when the entry was created. ByBlock entries may be
        ''' replaced by a later IFCCOLOURRGB record.
        ''' </summary>
        Public ColVal As Color
#End Region


    End Structure
#End Region

End Module
