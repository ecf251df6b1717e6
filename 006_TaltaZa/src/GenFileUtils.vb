' Provides four AutoCAD commands. One writes selected entities to an HTML page that draws them on
' a canvas. One draws a labelled extents box for each chosen map, cloud, grid or TIN data file.
' One turns IFC polylines, loops and triangulated face sets into drawing entities. One builds
' layers and blocks from the layer and symbol definitions of an .fxl XML file. Each command reads
' its input, does its drawing work inside one transaction on the active database, and ends with
' the helpers from the SupExt and DotNetSupp libraries doing the low-level work.
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Imports DotNetSupp

''' <summary>
''' The module holds no fields, so the commands share no state and can run in any order.
''' </summary>
Public Module GenFileUtils

    ''' <summary>
    ''' Reads the chosen entities as coloured vertex lists and scales each list into the browser
    ''' window as a stroked canvas path. Nothing is written or launched when the selection, the save
    ''' dialog or the extraction gives nothing.
    ''' </summary>
    Public Sub ExportHtml()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        ' Paired with UpdatePop at the end, which sits outside every If, so a cancelled selection
        ' or dialog still pops what was pushed here.
        AppCommand.UpdatePush()
        Const sCmdName As String = "ExpHtmCan"

        Dim slpOptions As New List(Of TypedValue)
        ' The selection is filtered on entity type name (DXF group 0) using
        ' ObjectExtract.Supported, so only types that value matches can be picked.
        slpOptions.Add(New TypedValue(DxfCode.Start, ObjectExtract.Supported))
        Dim sfFilter As New SelectionFilter(slpOptions.ToArray)

        Dim prSelect As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(sfFilter)
        If prSelect.Status = PromptStatus.OK Then

            Using sfdBmp As New SaveFileDialog
            sfdBmp.Filter = "Hypertext Markup Files (*.htm)|*.htm"
            sfdBmp.Title = "Specify Output File"
            If sfdBmp.ShowDialog() = DialogResult.OK Then
                Dim sOutFile As String = sfdBmp.FileName

                ' Each entry pairs one stroke colour with one vertex sequence. An entity may add
                ' several entries, because ToVectors returns a list per entity.
                Dim vkList As New List(Of KeyValuePair(Of System.Drawing.Color, List(Of Point3d)))
                ' The transaction is never committed. That is harmless here because the entities
                ' are only opened for read.
                Using tb As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim idList As New List(Of ObjectId)(prSelect.Value.GetObjectIds())
                    For Each idObj As ObjectId In idList
                        Dim enObj As Entity = idObj.GetObject(OpenMode.ForRead)
                        Dim kvList As List(Of KeyValuePair(Of System.Drawing.Color, List(Of Point3d))) = ObjectExtract.ToVectors(enObj)
                        vkList.AddRange(kvList.ToArray)
                    Next
                End Using

                ' An empty vertex list means no extents can be computed, so no file is written or
                ' opened.
                If vkList.Count > 0 Then
                    'Calc output region
                    Dim exOut As New Extents3d()
                    For Each vkPnt As KeyValuePair(Of System.Drawing.Color, List(Of Point3d)) In vkList
                        exOut.AddExtents(SupExtPoint3d.Extents(vkPnt.Value))
                    Next

                    Dim dHgtMap As Double = SupExtExtents3d.Height(exOut)
                    Dim dWidMap As Double = SupExtExtents3d.Width(exOut)

                    ' Height over width sets the canvas proportions. For example, a 400-wide by
                    ' 200-high drawing gives 0.5, so the canvas height is half its width (times
                    ' 0.97).
                    Dim dRatio As Double = dHgtMap / dWidMap

                    'Calc buffer size
                    Dim dMinDim As Double = Math.Min(dHgtMap, dWidMap)
                    ' The margin is 2.5% of the smaller side. It is added to X and subtracted from
                    ' Y before normalising, so every vertex shifts right and down. For a 400 by
                    ' 200 drawing it is 200 × 0.025 = 5 units.
                    Dim dSpcHtm As Double = dMinDim * 0.025

                    'Generate dots
                    Dim cMap As System.Drawing.Color = SupExtEditor.BackColor(SupExtEditor.ActEdt)
                    ' The False argument overwrites any existing file instead of appending to it.
                    Using swHtm As New StreamWriter(sOutFile, False, Encoding.Default)
                        swHtm.WriteLine("<html>")
                        swHtm.WriteLine("<body>")
                        swHtm.WriteLine("<canvas id='AlreMex'>")
                        swHtm.WriteLine("<script>")

                        swHtm.WriteLine("var c = document.getElementById('AlreMex');")
                        swHtm.WriteLine("var ctx = c.getContext('2d');")
                        ' The script sizes the canvas once, when the page loads: width is 97% of
                        ' the window and height follows from the drawing ratio.
                        swHtm.WriteLine("wid = window.innerWidth * 0.97;")
                        swHtm.WriteLine("hgt = wid * " & dRatio.ToString & " * 0.97;")
                        swHtm.WriteLine("ctx.canvas.width = wid;")
                        swHtm.WriteLine("ctx.canvas.height = hgt;")

                        ' The CSS colour uses the space-separated rgb() form, for example 'rgb(33
                        ' 40 48)'.
                        swHtm.WriteLine("ctx.fillStyle = 'rgb(" & cMap.R & " " & cMap.G & " " & cMap.B & ")';")
                        swHtm.WriteLine("ctx.fillRect(0, 0, c.width, c.height);")

                        For Each vkPnt As KeyValuePair(Of System.Drawing.Color, List(Of Point3d)) In vkList
                            Dim cPnt As System.Drawing.Color = vkPnt.Key
                            If cPnt.Equals(cMap) Then cPnt = DotNetSupp.GenColor.Reversed(cPnt)

                            ' A list with a single vertex would draw nothing, so it is skipped.
                            If vkPnt.Value.Count > 1 Then
                                swHtm.WriteLine("ctx.beginPath();")
                                swHtm.WriteLine("ctx.strokeStyle = 'rgb(" & cPnt.R & " " & cPnt.G & " " & cPnt.B & ")';")

                                For nI As Integer = 0 To vkPnt.Value.Count - 1
                                    ' The first vertex starts the path with moveTo and the rest
                                    ' add lineTo segments. The path is never closed, so a shape
                                    ' only closes if its list repeats the first point.
                                    Dim sMove As String = IIf(nI = 0, "move", "line")

                                    ' X is measured from the left edge of the extents and Y from
                                    ' the top edge, which flips the drawing for the canvas, where
                                    ' Y grows downward. Example: extents (0,0)–(400,200), margin
                                    ' 5, vertex (100,50) gives width factor (100+5−0)/400 = 0.2625
                                    ' and height factor (200−(50−5))/200 = 0.775.
                                    Dim dFctWid As Double = (vkPnt.Value(nI).X + dSpcHtm - exOut.MinPoint.X) / dWidMap
                                    Dim dFctHgt As Double = (exOut.MaxPoint.Y - (vkPnt.Value(nI).Y - dSpcHtm)) / dHgtMap

                                    ' Both factors are scaled by 0.95 to leave room on the far
                                    ' sides. The example above becomes about 0.249 and 0.736,
                                    ' written with four decimals as multipliers of wid and hgt.
                                    Dim sHgtFct As String = DotNetSupp.GenDouble.MultiplyBy(Math.Abs(dFctHgt), 0.95).ToString("0.0000")
                                    Dim sWidFct As String = DotNetSupp.GenDouble.MultiplyBy(Math.Abs(dFctWid), 0.95).ToString("0.0000")
                                    swHtm.WriteLine("ctx." & sMove & "To(wid * " & sWidFct & ",hgt * " & sHgtFct & ");")
                                Next
                                swHtm.WriteLine("ctx.stroke();")
                            End If
                        Next

                        swHtm.WriteLine("</script>")
                        swHtm.WriteLine("</body>")
                        swHtm.WriteLine("</html>")
                        swHtm.Close()
                    End Using
                    ' Hands the finished file to GenSystem.FileLaunch to open it.
                    DotNetSupp.GenSystem.FileLaunch(sOutFile)
                End If

                sfdBmp.Dispose()
            End If
            End Using

        End If

        AppCommand.UpdatePop()
    End Sub

    ''' <summary>
    ''' Lets the user pick several data files and reads each file's extents and item count with its
    ''' format's reader. It draws a labelled tile box per file via Project.DrawTileBox, then zooms
    ''' to the area covered by all boxes.
    ''' </summary>
    Public Sub FileExtents()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Using ofDialog As New OpenFileDialog

        ' The filter lists from the four data modules are merged and sorted. GenSystem.ExtFilters
        ' then turns them into the dialog filter string.
        Dim saFilter As New List(Of String)
        saFilter.AddRange(MapSupport.MapImportFilters.ToArray)
        saFilter.AddRange(CloudSupport.CldImportFilters.ToArray)
        saFilter.AddRange(GridSupport.GrdImportFilters.ToArray)
        saFilter.AddRange(TinSupport.TinImportFilters.ToArray)
        saFilter.Sort()

        ofDialog.Filter = GenSystem.ExtFilters(saFilter)
        ofDialog.Title = "Select Files"
        ofDialog.Multiselect = True

        Dim exAll As New Extents3d

        Dim sDwgCode As String = Project.DwgCodeGet

        If ofDialog.ShowDialog() = DialogResult.OK Then
            ' ProgressInit receives the upper bound of FileNames, which is the count minus one.
            ' ProgressStop closes the progress display after the transaction.
            SupExtEditor.ProgressInit(SupExtEditor.ActEdt, "Processing:", ofDialog.FileNames.GetUpperBound(0))
            'Create polylines
            Using tbTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
                Dim btrPs As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

                For Each sFile As String In ofDialog.FileNames
                    ' The count and project are reset per file, so values never carry over from
                    ' the previous file.
                    Dim uPoints As UInteger = 0
                    Dim sProject As String = ""

                    Dim exFile As New Extents3d()

                    ' The file extension picks the reader in this order: cloud, grid, map, TIN.
                    ' The first list containing it wins. An extension in none of the lists leaves
                    ' exFile empty, which leads to the error message below.
                    If GenSystem.ExtContains(CloudSupport.CldImportFilters, Path.GetExtension(sFile)) Then
                        ' Only the cloud reader is disposed with Using. The other readers are
                        ' simply released by setting them to Nothing.
                        Using cldFile As New CloudFile
                            cldFile.Import(sFile, True)
                            exFile = cldFile.Extents
                            uPoints = cldFile.HeaderCount
                            sProject = cldFile.ProjectCode
                        End Using
                    ElseIf GenSystem.ExtContains(GridSupport.GrdImportFilters, Path.GetExtension(sFile)) Then
                        Dim grdFile As New GridFile()
                        grdFile.Import(sFile, True)
                        ' Grid extents are taken only when the grid reports itself valid.
                        ' Otherwise exFile stays empty and the file is reported as an error.
                        If grdFile.IsValid() Then
                            exFile = grdFile.Extents
                            ' The item count is the number of grid cells, for example 1000 rows ×
                            ' 2000 columns = 2,000,000.
                            uPoints = grdFile.RowCount * grdFile.ColumnCount
                            sProject = grdFile.ProjectCode
                        End If
                        grdFile = Nothing
                    ElseIf GenSystem.ExtContains(MapSupport.MapImportFilters, Path.GetExtension(sFile)) Then
                        Dim mapFile As New MapFile()
                        mapFile.Import(sFile, True)
                        exFile = mapFile.Extents
                        uPoints = mapFile.Count
                        mapFile = Nothing
                    ElseIf GenSystem.ExtContains(TinSupport.TinImportFilters, Path.GetExtension(sFile)) Then
                        Dim tinFile As New TinFile()
                        tinFile.Import(sFile, True)
                        exFile = tinFile.Extents
                        uPoints = tinFile.PointCount
                        sProject = tinFile.ProjectCode
                        tinFile = Nothing
                    End If

                    ' A file without valid extents gets a message box and no box. The loop then
                    ' continues with the remaining files.
                    If SupExtExtents3d.IsValid(exFile) Then
                        'Insert tile box into modelspace
                        If GenStrings.IsInvalid(sProject) Then sProject = Project.FindProjection(sFile)
                        ' The label is built line by line. Extents (100,200,5)–(350,300,12) with
                        ' 5000 points give "name", "(250.00w 100.00h 7.00d)", "5.00 to 12.00",
                        ' "(5000) Items", then the PROJ and DATE lines.
                        Dim sMessage As String = IO.Path.GetFileNameWithoutExtension(sFile)

                        Dim sWidth As String = Format(exFile.MaxPoint.X - exFile.MinPoint.X, "0.00")
                        Dim sHeight As String = Format(exFile.MaxPoint.Y - exFile.MinPoint.Y, "0.00")
                        Dim sDepth As String = Format(exFile.MaxPoint.Z - exFile.MinPoint.Z, "0.00")
                        sMessage = sMessage & vbCrLf & "(" & sWidth & "w " & sHeight & "h"
                        ' The depth is tested after formatting to two decimals, so a depth below
                        ' 0.005 prints as 0.00 and is left out. The Z range line below tests the
                        ' raw difference instead.
                        If Math.Abs(GenStrings.ToDouble(sDepth)) > 0 Then
                            sMessage = sMessage & " " & sDepth & "d"
                        End If
                        sMessage = sMessage & ")"
                        If exFile.MaxPoint.Z - exFile.MinPoint.Z > 0 Then
                            sMessage = sMessage & vbCrLf _
                                & Math.Round(exFile.MinPoint.Z, 2).ToString("0.00") & " to " _
                                & Math.Round(exFile.MaxPoint.Z, 2).ToString("0.00")
                        End If

                        ' Files that report no items get no count line.
                        If GenInt64.ToInt64(uPoints) > 0 Then sMessage = sMessage & vbCrLf & "(" & Format(uPoints, "0") & ") Items"
                        If GenStrings.IsValid(sProject) Then sMessage = sMessage & vbCrLf & "PROJ: " & sProject
                        ' FileDateTime gives the file's last-modified date and time, printed in
                        ' the current culture's default form.
                        sMessage = sMessage & vbCrLf & "DATE: " & FileDateTime(sFile)

                        ' DrawTileBox returns a group id. Only a valid id adds that group's
                        ' extents to the overall zoom area.
                        Dim idGroup As ObjectId = Project.DrawTileBox(sFile, sProject, exFile, sMessage)
                        If idGroup.IsValid Then
                            Dim grFile As Group = idGroup.GetObject(OpenMode.ForRead)
                            ' The zoom area is taken from the drawn group rather than from the
                            ' file extents.
                            exAll.AddExtents(SupExtGroup.Extents(grFile))
                        End If

                    Else
                        MsgBox("Error: Unable to obtain file extents")
                    End If

                Next

                ' A single commit covers the boxes for every file in the selection.
                tbTrans.Commit()
            End Using

            If SupExtExtents3d.IsValid(exAll) Then
                Dim dMinX As Double = exAll.MinPoint.X - (exAll.MaxPoint.X - exAll.MinPoint.X) * 0.05
                Dim dMinY As Double = exAll.MinPoint.Y - (exAll.MaxPoint.Y - exAll.MinPoint.Y) * 0.05
                Dim dMaxX As Double = exAll.MaxPoint.X + (exAll.MaxPoint.X - exAll.MinPoint.X) * 0.05
                Dim dMaxY As Double = exAll.MaxPoint.Y + (exAll.MaxPoint.Y - exAll.MinPoint.Y) * 0.05
                ' Zooms to the combined extents of all drawn groups, passing 0.05 to ZoomWindow
                ' with the corners.
                SupExtEditor.ZoomWindow(SupExtEditor.ActEdt, exAll.MinPoint, exAll.MaxPoint, 0.05)
            End If
            SupExtEditor.ProgressStop(SupExtEditor.ActEdt)
        End If
        End Using


    End Sub

#Region "IFC Import"

    ''' <summary>
    ''' Holds one drawable item. ObjTyp is "P2" for a flat polyline, "P3" for a 3D polyline or "3F"
    ''' for a 3D face. PntCls marks a closed loop. Because this is a structure, any change must be
    ''' copied back into the dictionary, which the code does when recolouring and when marking
    ''' faces.
    ''' </summary>
    Private Structure IfcObject
        Public ObjTyp As String
        Public PntLst As List(Of Point3d)
        Public PntCls As Boolean
        Public ColVal As Autodesk.AutoCAD.Colors.Color
    End Structure

    ''' <summary>
    ''' Reads an IFC file in two passes. The first pass sorts each "#n=..." line by entity number
    ''' into points, point lists or raw text. The second pass turns poly lines, loops, outer bounds,
    ''' colours and triangulated face sets into IfcObject items, which are then added to model
    ''' space.
    ''' </summary>
    Public Sub ImportIFC()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Const sCmdName As String = "PlcGrpCmd"

        Using fdBrowse As New OpenFileDialog
            fdBrowse.Filter = "Industry Foundation Classes (*.ifc)|*.ifc"
            fdBrowse.Title = "Select IFC Files"

            If fdBrowse.ShowDialog = DialogResult.OK Then
                'Get user parameters
                Dim piVertices As New PromptIntegerOptions("DS> Vertex Minimum:")
                piVertices.DefaultValue = 2
                Dim prVertices As PromptIntegerResult = SupExtEditor.ActEdt.GetInteger(piVertices)
                If prVertices.Status = PromptStatus.OK Then

                    Dim iKeyI As Integer = 0
                    Dim sLine As String = ""

                    Dim ltCoords As New List(Of String)
                    Dim haLine As New Dictionary(Of Integer, String)
                    Dim haPoint As New Dictionary(Of Integer, Point3d)
                    Dim haLists As New Dictionary(Of Integer, List(Of Point3d))

                    'Read IFC file and sort content
                    Dim sIFC() As String = IO.File.ReadAllLines(fdBrowse.FileName, Encoding.Default)
                    For nRow As Integer = 0 To sIFC.Length - 1
                        sLine = sIFC(nRow)
                        If sLine.Contains("=") Then
                            ' Skips the leading "#" to read the entity number.
                            ' "#12=IFCCARTESIANPOINT((1.,2.,3.));" gives key 12 and the text after
                            ' "=".
                            iKeyI = GenStrings.ToInteger(sLine.Substring(1, sLine.IndexOf("=") - 1))
                            sLine = sLine.Substring(sLine.IndexOf("=") + 1).Trim()

                            ' The trailing "(" keeps IFCCARTESIANPOINTLIST3D lines out of this
                            ' branch, so they reach the next one.
                            If sLine.StartsWith("IFCCARTESIANPOINT(") Then
                                ' Substring(17) keeps "((1.,2.,3.));", and removing "((" and "));"
                                ' leaves "1.,2.,3.". A coordinate count other than 2 or 3 leaves
                                ' the point at the structure's default origin.
                                sLine = sLine.Substring(17).Replace("((", "").Replace("));", "")
                                ltCoords = New List(Of String)(sLine.Split(","c))
                                Dim ptLine As Point3d
                                If ltCoords.Count = 2 Then ptLine = New Point3d(ltCoords(0), ltCoords(1), 0)
                                If ltCoords.Count = 3 Then ptLine = New Point3d(ltCoords(0), ltCoords(1), ltCoords(2))
                                ' Dictionary.Add throws if an entity number appears twice, which
                                ' ends the command.
                                haPoint.Add(iKeyI, ptLine)
                            ElseIf sLine.ToUpper.StartsWith("IFCCARTESIANPOINTLIST3D") Then
                                ' For "IFCCARTESIANPOINTLIST3D(((0.,0.,0.),(1.,0.,0.)));" these
                                ' replacements leave "0.,0.,0.|1.,0.,0.", which gives one "|"
                                ' group per point.
                                sLine = sLine.Substring(23).Replace("((", "").Replace("));", "")
                                sLine = sLine.Replace("),(", "|").Replace("(", "").Replace(")", "")
                                ltCoords = New List(Of String)(sLine.Split("|"c))

                                Dim ltPoints As New List(Of Point3d)
                                Dim ltCovals As New List(Of String)
                                For Each sCoord As String In ltCoords
                                    ltCovals = New List(Of String)(sCoord.Split(","c))
                                    ' Every group must hold three values. A shorter group makes
                                    ' the index lookup throw.
                                    ltPoints.Add(New Point3d(ltCovals(0), ltCovals(1), ltCovals(2)))
                                Next

                                haLists.Add(iKeyI, ltPoints)
                            Else
                                ' All other entity lines are kept as text for the second pass,
                                ' keyed the same way.
                                haLine.Add(iKeyI, sLine)
                            End If
                        End If
                    Next

                    sIFC = Nothing

                    'Parse using dictionaries
                    Dim hdObject As New Dictionary(Of Integer, IfcObject)
                    ' Serves as the running current colour. It starts ByLayer and is replaced by
                    ' each IFCCOLOURRGB line, and new polylines take whatever value it holds at
                    ' that point in the enumeration of haLine.
                    Dim clPenCol As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByLayer, 0)

                    Using tbTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                        Dim btrPs As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)

                        For Each dLine As KeyValuePair(Of Integer, String) In haLine
                            iKeyI = dLine.Key
                            sLine = dLine.Value

                            If sLine.ToUpper.StartsWith("IFCCOLOURRGB") Then
                                ' "IFCCOLOURRGB($,0.5,0.25,1.);" reduces to "0.5,0.25,1.", giving
                                ' three values. A named colour such as "'Red',1.,0.,0." gives four
                                ' values, and the first is skipped. Each fraction is multiplied by
                                ' 255 before the byte conversion.
                                sLine = sLine.Substring(12).Replace("(", "").Replace(");", "")
                                sLine = sLine.Replace("$,", "")
                                ltCoords = New List(Of String)(sLine.Split(","c))
                                If ltCoords.Count = 3 Then clPenCol = Autodesk.AutoCAD.Colors.Color.FromRgb(ltCoords(0) * 255, GenStrings.ToSingle(ltCoords(1)) * 255, GenStrings.ToSingle(ltCoords(2)) * 255)
                                If ltCoords.Count = 4 Then clPenCol = Autodesk.AutoCAD.Colors.Color.FromRgb(ltCoords(1) * 255, GenStrings.ToSingle(ltCoords(2)) * 255, GenStrings.ToSingle(ltCoords(3)) * 255)

                                ' Items whose colour method is ByBlock are collected first and
                                ' rewritten afterwards, because a dictionary cannot be changed
                                ' while it is being enumerated.
                                If hdObject.Count > 0 Then
                                    Dim lvKeys As New List(Of Integer)

                                    For Each vKey As KeyValuePair(Of Integer, IfcObject) In hdObject
                                        Dim ioItem As IfcObject = vKey.Value
                                        Dim clClrValue As Autodesk.AutoCAD.Colors.Color = ioItem.ColVal
                                        ioItem = vKey.Value
                                        If ioItem.ColVal.ColorMethod = ColorMethod.ByBlock Then lvKeys.Add(vKey.Key)
                                    Next

                                    For Each vKey As Integer In lvKeys
                                        Dim ioItem As IfcObject = hdObject(vKey)
                                        ioItem.ColVal = clPenCol
                                        hdObject(vKey) = ioItem
                                    Next
                                End If
                            ElseIf sLine.ToUpper.StartsWith("IFCFACEOUTERBOUND") Then
                                ' "IFCFACEOUTERBOUND(#45,.T.);" reduces to "45,T", giving loop key
                                ' 45. The loop becomes a face only if it was already added to
                                ' hdObject earlier in the enumeration.
                                sLine = sLine.Substring(17).Replace("(", "").Replace(");", "")
                                sLine = sLine.Replace("#", "").Replace(".", "")
                                ltCoords = New List(Of String)(sLine.Split(","c))
                                Dim iKeyF As Integer = GenStrings.ToInteger(ltCoords(0))
                                If hdObject.ContainsKey(iKeyF) Then
                                    Dim ioItem As IfcObject = hdObject(iKeyF)
                                    ioItem.ObjTyp = "3F"
                                    hdObject(iKeyF) = ioItem
                                End If
                            ElseIf sLine.ToUpper.StartsWith("IFCPOLYLOOP") Or sLine.ToUpper.StartsWith("IFCPOLYLINE") Then
                                ' A POLYLOOP is treated as closed and a POLYLINE as open. Both
                                ' keywords are 11 characters long, so Substring(11) works for
                                ' either.
                                Dim bIsClose As Boolean = sLine.Contains("POLYLOOP")
                                sLine = sLine.Substring(11).Replace("((", "").Replace("));", "")

                                sLine = sLine.Replace("#", "")
                                ' "IFCPOLYLINE((#10,#11,#12));" leaves "10,11,12". Each number
                                ' must be a key in haPoint, or the lookup throws.
                                ltCoords = New List(Of String)(sLine.Split(","c))

                                Dim ltPoints As New List(Of Point3d)
                                For Each sCoord As String In ltCoords
                                    ltPoints.Add(haPoint(GenStrings.ToInteger(sCoord)))
                                Next

                                If ltPoints.Count >= prVertices.Value Then
                                    Dim ioItem As New IfcObject
                                    ' The item is drawn as a lightweight "P2" polyline when
                                    ' SupExtPoint3d.IsFlat accepts the points, and as a 3D "P3"
                                    ' polyline otherwise.
                                    ioItem.ObjTyp = IIf(SupExtPoint3d.IsFlat(ltPoints, -1), "P2", "P3")
                                    ioItem.ColVal = clPenCol
                                    ioItem.PntLst = ltPoints
                                    ioItem.PntCls = bIsClose
                                    hdObject.Add(iKeyI, ioItem)
                                End If
                            ElseIf sLine.ToUpper.StartsWith("IFCTRIANGULATEDFACESET") Then
                                'Dos negative values
                                sLine = sLine.Substring(22).Replace(",$,$,(", "),").Replace("),$);", "")
                                sLine = sLine.Replace("),(", "|").Replace("(", "").Replace(")", "")
                                ltCoords = New List(Of String)(sLine.Split("|"c))

                                ' The first group names the point list. The groups after it are
                                ' 1-based indices into that list, so index 1 reads ltPoints(0).
                                Dim iPoints As Integer = GenStrings.ToInteger(ltCoords(0).Replace("#", ""))
                                If haLists.ContainsKey(iPoints) Then
                                    Dim ltPoints As List(Of Point3d) = haLists(iPoints)
                                    For nC As Integer = 1 To ltCoords.Count - 1
                                        Dim sInc As String = ltCoords(nC)
                                        Dim ltInc As New List(Of String)(sInc.Split(","c))
                                        Dim ioItem As New IfcObject
                                        ioItem.ObjTyp = "3F"
                                        ioItem.ColVal = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByLayer, 0)
                                        ioItem.PntCls = False
                                        ioItem.PntLst = New List(Of Point3d)
                                        For Each sIncI As String In ltInc
                                            ioItem.PntLst.Add(ltPoints(GenStrings.ToInteger(sIncI) - 1))
                                        Next
                                        ' Negative keys keep these faces apart from the positive
                                        ' entity numbers. Because the count grows with each Add,
                                        ' each new key is distinct from the earlier ones.
                                        hdObject.Add(-(hdObject.Count + 1), ioItem)
                                    Next
                                End If
                            End If
                        Next

                        ' Creates one entity per item. Face items with a point count other than 3
                        ' or 4 are skipped.
                        For Each vKey As KeyValuePair(Of Integer, IfcObject) In hdObject

                            Dim sObjTyp As String = vKey.Value.ObjTyp
                            Dim ltPoints As List(Of Point3d) = vKey.Value.PntLst
                            Dim bIsClosed As Boolean = vKey.Value.PntCls
                            Dim clObjCol As Autodesk.AutoCAD.Colors.Color = vKey.Value.ColVal

                            Select Case sObjTyp
                                Case "P2"
                                    Dim plPoly2 As Polyline = SupExtBlockRec.AddLwPolyline(btrPs, ltPoints, Nothing)
                                    plPoly2.Color = vKey.Value.ColVal
                                    plPoly2.Closed = bIsClosed
                                Case "P3"
                                    Dim plPoly3 As Polyline3d = SupExtBlockRec.Add3dPolyline(btrPs, ltPoints)
                                    plPoly3.Color = vKey.Value.ColVal
                                    plPoly3.Closed = bIsClosed
                                Case "3F"
                                    If ltPoints.Count = 3 Then
                                        ' A triangle repeats its first point as the fourth corner,
                                        ' because a Face always takes four corners.
                                        Dim p3DFace3 As Face = SupExtBlockRec.AddFace(btrPs, ltPoints(0), ltPoints(1), ltPoints(2), ltPoints(0))
                                        p3DFace3.Color = vKey.Value.ColVal
                                    ElseIf ltPoints.Count = 4 Then
                                        Dim p3DFace4 As Face = SupExtBlockRec.AddFace(btrPs, ltPoints(0), ltPoints(1), ltPoints(2), ltPoints(3))
                                        p3DFace4.Color = vKey.Value.ColVal
                                    End If
                            End Select
                        Next

                        ' Commit the changes and dispose of the transaction
                        tbTrans.Commit()
                    End Using
                End If
            End If
        End Using

    End Sub

#End Region

#Region "Trimble FXL Import"

    ''' <summary>
    ''' Loads an .fxl XML file. It adds a layer for each LayerDefinition not already in the drawing
    ''' and a block for each SymbolDefinition, built from its arc, circle and line components. It
    ''' then echoes the counts.
    ''' </summary>
    Public Sub TrimbleFXL()
        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Const sCmdName As String = "TrmFxlImp"

        Using fdBrowse As New OpenFileDialog
            fdBrowse.Filter = "Trimble Feature Definition File (*.fxl)|*.fxl"
            fdBrowse.Title = "Select Definition File"

            If fdBrowse.ShowDialog = DialogResult.OK Then
                Dim xmDoc As New XmlDocument
                ' With no resolver set, the loader does not fetch external resources referenced by
                ' the file.
                xmDoc.XmlResolver = Nothing
                xmDoc.Load(fdBrowse.FileName)
                ' Normalize merges adjacent text nodes, so FirstChild.Value reads a complete
                ' value.
                xmDoc.Normalize()

                Dim xeRoot As XmlElement = xmDoc.DocumentElement
                Dim iBlocks As Integer = 0
                Dim iLayers As Integer = 0
                Dim iKeys As Integer = 0

                Using tbTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    'Setup layers
                    Dim idLyrTable As ObjectId = SupExtDatabase.ActDbs.LayerTableId()
                    Dim ltLayers As LayerTable = idLyrTable.GetObject(OpenMode.ForWrite)
                    Dim xnList As XmlNodeList = xeRoot.GetElementsByTagName("LayerDefinition")
                    For Each xnLayer As XmlNode In xnList
                        Dim sLayName As String = ""
                        Dim sLayClr As String = ""
                        ' "Solid" leaves the default "Continuous". Any other name replaces it.
                        Dim sLstStyl As String = "Continuous"
                        For Each xnItems As XmlNode In xnLayer.ChildNodes
                            If xnItems.Name = "Name" Then
                                sLayName = xnItems.FirstChild.Value
                            ElseIf xnItems.Name = "Color" Then
                                sLayClr = xnItems.FirstChild.Value
                            ElseIf xnItems.Name = "LineStyleName" Then
                                If xnItems.FirstChild.Value <> "Solid" Then sLstStyl = xnItems.FirstChild.Value
                            End If
                        Next

                        ' Layers that already exist are left unchanged. iLayers still counts every
                        ' definition, including these.
                        If Not ltLayers.Has(sLayName) Then
                            Dim idLayer As ObjectId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, sLayName, -1)
                            Dim lrNew As LayerTableRecord = idLayer.GetObject(OpenMode.ForWrite)
                            If GenStrings.IsValid(sLayClr) Then
                                ' The colour text is read as HTML hex, so "FF8000" becomes
                                ' (255,128,0).
                                Dim colNew As Drawing.Color = ColorTranslator.FromHtml("#" & sLayClr)
                                lrNew.Color = SupExtColor.System2Color(colNew)
                            End If
                        End If

                        iLayers += 1
                    Next

                    'Create blocks
                    xnList = xeRoot.GetElementsByTagName("SymbolDefinition")
                    For Each xnSymble As XmlNode In xnList
                        ' Every SymbolDefinition must carry a Name attribute to be read here.
                        Dim sSymName As String = xnSymble.Attributes("Name").Value

                        Dim idSymble As ObjectId = SupExtDatabase.BlockAdd(SupExtDatabase.ActDbs, sSymName)
                        Dim brSymble As BlockTableRecord = idSymble.GetObject(OpenMode.ForWrite)

                        ' Only "Component" children are read, and within them only "Arc" and
                        ' "Line". Any other geometry is ignored.
                        For Each xnComp As XmlNode In xnSymble.ChildNodes
                            If xnComp.Name = "Component" Then
                                'Process geometry
                                For Each xnGeom As XmlNode In xnComp.ChildNodes
                                    Select Case xnGeom.Name
                                        Case "Arc"
                                            Dim ptCenter As Point3d
                                            Dim dRadius As Double = 0
                                            Dim dStartAng As Double = 0
                                            Dim dDeltaAng As Double = 0
                                            Dim dEndAngle As Double = 0

                                            For Each xnItem As XmlNode In xnGeom.ChildNodes
                                                If xnItem.Name = "Location" Then
                                                    ' The X and Y attribute strings become coordinates,
                                                    ' and Z is fixed at 0.
                                                    ptCenter = New Point3d(xnItem.Attributes("X").Value, xnItem.Attributes("Y").Value, 0)
                                                ElseIf xnItem.Name = "Radius" Then
                                                    dRadius = xnItem.FirstChild.Value
                                                ElseIf xnItem.Name = "StartAngle" Then
                                                    dStartAng = GenStrings.ToDouble(xnItem.FirstChild.Value)
                                                ElseIf xnItem.Name = "DeltaAngle" Then
                                                    dDeltaAng = GenStrings.ToDouble(xnItem.FirstChild.Value)
                                                ElseIf xnItem.Name = "EndAngle" Then
                                                    dEndAngle = GenStrings.ToDouble(xnItem.FirstChild.Value)
                                                End If
                                            Next

                                            ' A delta within 0.0001 of 360 degrees is drawn as a
                                            ' full circle instead of an arc.
                                            If GenDouble.FuzzEqual(dDeltaAng, 360.0, 0.0001) Then
                                                Dim idCircle As ObjectId = SupExtBlockRec.AddCircle(brSymble, ptCenter, dRadius)
                                                Dim cirArc As Circle = idCircle.GetObject(OpenMode.ForWrite)
                                            Else
                                                ' When no end angle is given, it is derived from the
                                                ' delta and then swapped with the start. Start 30
                                                ' with delta 90 gives end 120, so the arc is built
                                                ' from 120 to 30. An arc that already has an end
                                                ' angle is not swapped.
                                                If dEndAngle = 0 And dDeltaAng <> 0 Then
                                                    dEndAngle = dStartAng + dDeltaAng
                                                    GenSystem.SwapWith(dEndAngle, dStartAng)
                                                End If

                                                ' Both angles pass through GenDouble.ToRadians
                                                ' before AddArc. An arc runs counterclockwise from
                                                ' its start angle to its end angle.
                                                Dim arArc As Arc = SupExtBlockRec.AddArc(brSymble, ptCenter, dRadius, GenDouble.ToRadians(dStartAng), GenDouble.ToRadians(dEndAngle))
                                            End If

                                        Case "Line"
                                            ' The first and last child nodes are taken as the end
                                            ' points, and both must have X and Y attributes.
                                            Dim xnStart As XmlNode = xnGeom.FirstChild
                                            Dim xnFinish As XmlNode = xnGeom.LastChild

                                            Dim ptStart As New Point3d(xnStart.Attributes("X").Value, xnStart.Attributes("Y").Value, 0)
                                            Dim ptFinish As New Point3d(xnFinish.Attributes("X").Value, xnFinish.Attributes("Y").Value, 0)

                                            Dim idLine As ObjectId = SupExtBlockRec.AddLine(brSymble, ptStart, ptFinish)
                                            Dim liLine As Line = idLine.GetObject(OpenMode.ForWrite)

                                    End Select
                                Next
                            End If
                        Next


                        ' Counts each symbol definition that has been turned into a block.
                        iBlocks += 1
                    Next

                    ' One commit covers all layers and blocks, so a failure before this point adds
                    ' none of them.
                    tbTrans.Commit()
                End Using

                ' Reports the counters gathered above on the command line.
                SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> Imported {iLayers} Layers, {iBlocks} Blocks, {iKeys} Keys", True)
            End If
        End Using

    End Sub

#End Region

End Module
