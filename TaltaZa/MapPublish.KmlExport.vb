' Exports the selected layers of the active drawing's model space as a KML document, written
' either as a plain file or zipped together with its raster images. GenerateEarth reads the layers
' and options from the form's controls and groups entity ids by layer name. Block references that
' explode into usable pieces are swapped for those pieces, which are appended to model space so
' they have ids of their own. Each layer is then written as a KML Folder, with output chosen by
' the entity's runtime class and every coordinate passed through one ProjectX instance. The method
' reads and fills class-level fields such as OidLst, OvrCol and SvyPts, and uses helpers such as
' EarthAddPoint, EarthAddPolyline, EarthAddPolygon, MultiLines and MultiFaces to write parts of
' the text.
Imports System.Configuration.ConfigurationManager               'Ref: System.Configuration
Imports System.Text                                             'Ref: System.Runtime
Imports System.Windows.Forms                                    'Ref: System.Windows.Forms
Imports Bricscad.ApplicationServices.Application
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Imports TaltaZa.ApplicationServices
Imports DotNetSupp
Imports TaltaZa.Symbology

Partial Public Class MapPublish
    Inherits Form

    ''' <summary>
    ''' Runs the whole export on the UI thread and calls GenSystem.DoEvents after each status
    ''' message so the form and editor can repaint. The start time s is used only by the debugger
    ''' timing line at the end.
    ''' </summary>
    Private Sub GenerateEarth()
        Dim s As DateTime = Now
        ' An empty FilNam skips all the work and goes straight to the message box; no other check
        ' is made on the path before the writers at the end use it.
        If FilNam.TextLength > 0 Then
            Dim fle As String = FilNam.Text
            ' TabCon is disabled so options cannot change during the export, and DoEvents lets the
            ' disabled state paint before the long loop starts.
            TabCon.Enabled = False : GenSystem.DoEvents
            Try
            ' A GeoOvr text of exactly 0 sets the class-level OvrCol to Color.Empty; any other
            ' text is read as an ACI color index and converted by ACI2System.
            If GeoOvr.Text = "0" Then
                OvrCol = Color.Empty
            Else
                OvrCol = SupExtColor.ACI2System(GeoOvr.Text)
            End If
            Dim ovrOpa As Single = CSng(CDbl(GeoFpv.Value) / 100)

            ' This one projector handles every coordinate written below, mapping from the DwgCod
            ' system to the one named LL84; the X and Y it returns are written in KML
            ' longitude,latitude order.
            Using projector As New ProjectX(DwgCod,"LL84")
                Dim db As Database = DocumentManager.MdiActiveDocument.Database
                ' The entities appended to model space in the next section exist only inside this
                ' transaction. No Commit is called before this Using ends, and under the host's
                ' transaction model uncommitted changes are rolled back on Dispose.
                Using tx As Transaction = db.TransactionManager.StartTransaction()
                    Dim btr As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs,OpenMode.ForWrite)
                    ' All of the KML text builds up here and is written to disk in one step at the
                    ' end; 100000 is only the starting capacity.
                    Dim sb As New StringBuilder(100000)

                    SupExtEditor.EchoString(SupExtEditor.ActEdt,"DS> Evaluating Geometry ... ",False) : GenSystem.DoEvents

                    'create a list of layer objectids for all layers referenced in the source
                    'if no layers are referenced in the source or none exist then dont update OidLst
                    Dim lIdLst As New List(Of ObjectId)
                    ' Maps each layer name to the ids written in that layer's Folder; because it
                    ' is a SortedDictionary, the folders come out sorted by layer name.
                    Dim loLay As New SortedDictionary(Of String,List(Of ObjectId))
                    Dim lId As ObjectId = db.LayerTableId
                    Dim lta As LayerTable = lId.GetObject(OpenMode.ForRead)
                    ' Each selected layer name is looked up in the layer table. With no selection,
                    ' lIdLst and loLay both stay empty, so the document gets its header and styles
                    ' but no folders.
                    For Each strLay As String In GeoLay.SelectedItems
                        lIdLst.Add(lta.Item(strLay))
                    Next
                    If lIdLst.Count > 0 Then
                        ' OidLst is a class-level list and is filled from model space only when it
                        ' is empty, so ids gathered earlier are reused as they are. The layer
                        ' filter below still drops any id whose layer is not selected.
                        If OidLst.Count = 0 Then
                            For Each id As ObjectId In btr
                                Dim ent As Entity = id.GetObject(OpenMode.ForRead)
                                If lIdLst.Contains(ent.LayerId) Then
                                    OidLst.Add(id)
                                End If
                            Next
                        End If
                        ' Groups the candidate ids by layer name: the first id on a layer creates
                        ' its list through SupExtObjectId.ToList, and later ids are appended. For
                        ' example, ids on layers A, B, A give A -> [1st, 3rd] and B -> [2nd].
                        ' Layer names that GenStrings.IsValid rejects are left out.
                        For Each oId As ObjectId In OidLst
                            Dim ent As Entity = tx.GetObject(oId,OpenMode.ForRead)
                            If lIdLst.Contains(ent.LayerId) Then
                                Dim strLay As String = ent.Layer
                                If GenStrings.IsValid(strLay) Then
                                    If Not loLay.ContainsKey(strLay) Then
                                        loLay.Add(strLay,SupExtObjectId.ToList(ent.ObjectId))
                                    Else
                                        Dim lolst As List(Of ObjectId) = loLay.Item(strLay)
                                        lolst.Add(ent.ObjectId)
                                        loLay.Item(strLay) = lolst
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'create block reference objects that will not otherwise be included as their obscured by polylines
                    Dim blkAdded As New Dictionary(Of String,List(Of ObjectId))
                    ' blkAdded collects the original ids that were exploded and blkUsed collects
                    ' the ids of the new pieces. Both are keyed by the block reference's layer,
                    ' not by the pieces' own layers, so pieces are exported in their block's
                    ' folder.
                    Dim blkUsed As New Dictionary(Of String,List(Of ObjectId))
                    ' This pass walks all of OidLst, not just the ids grouped into loLay, but its
                    ' results reach the output only for layers already present in loLay.
                    For Each oId As ObjectId In OidLst
                        Dim ent As Entity = oId.GetObject(OpenMode.ForRead)
                        Dim blkO As New DBObjectCollection
                        Dim blkB As New DBObjectCollection
                        ' Surface geometry blocks are recognised by the comment text on their
                        ' block definition. For these blocks, every object the explode yields is
                        ' kept in blkB, whatever its type.
                        If oId.ObjectClass.Name = "AcDbBlockReference" Then
                            Dim blk As BlockReference = ent
                            lId = blk.BlockTableRecord
                            If CType(lId.GetObject(OpenMode.ForRead),BlockTableRecord).Comments = "TaltaZa Surface Geometry Block" Then
                                blk.UpgradeOpen()
                                ' The objects from this first explode are disposed without being
                                ' added to the database; blkB is filled by the explode on the line
                                ' that follows.
                                blk.Explode(blkO)
                                For Each o As DBObject In blkO
                                    o.Dispose()
                                Next
                                blk.Explode(blkB)
                            End If
                        End If
                        ' Any other block reference, or a surface block whose explode gave
                        ' nothing, keeps only the polylines from its explode plus its visible
                        ' attributes turned into MText. If neither is found, blkB stays empty and
                        ' the block reference itself stays in loLay.
                        If oId.ObjectClass.Name = "AcDbBlockReference" AndAlso blkB.Count = 0 Then
                            Dim blk As BlockReference = ent
                            Dim blkP As New DBObjectCollection
                            blk.UpgradeOpen() : blk.Explode(blkP)
                            For Each poly As DBObject In blkP
                                If TypeOf(poly) Is Polyline Then
                                    ' Each kept polyline takes the color that ColorShown reports
                                    ' for the block reference, so the pieces share the block's
                                    ' color rather than using their own settings.
                                    CType(poly,Polyline).ColorIndex = SupExtEntity.ColorShown(blk)
                                    blkB.Add(poly)
                                End If
                            Next
                            Dim attC As AttributeCollection = blk.AttributeCollection
                            For Each objId As ObjectId In attC
                                Dim attR As AttributeReference = objId.GetObject(OpenMode.ForRead)
                                ' Invisible attributes are skipped, so only text the drawing
                                ' displays is exported.
                                If Not attR.Invisible Then
                                    Dim mTxt As MText = SupExtAttributeRef.ToMtext(attR)
                                    mTxt.ColorIndex = SupExtEntity.ColorShown(blk)
                                    blkB.Add(mTxt)
                                End If
                            Next
                        End If
                        ' Tables are exploded straight into blkB, with no filtering by type.
                        If oId.ObjectClass.Name = "AcDbTable" Then
                            CType(ent,BlockReference).Explode(blkB)
                        End If
                        ' The pieces must be in the database to have ObjectIds that tx.GetObject
                        ' can reopen in the writing loop. Each one is therefore appended to model
                        ' space and registered with the transaction before its id is taken.
                        If blkB.Count > 0 Then
                            Dim olst As New List(Of ObjectId)
                            For Each poly As DBObject In blkB
                                btr.AppendEntity(poly)
                                tx.AddNewlyCreatedDBObject(poly,True)
                                olst.Add(poly.ObjectId)
                            Next
                            ' Example: a block reference on layer Walls that explodes into two
                            ' polylines adds its own id to blkAdded(Walls) and the two new ids to
                            ' blkUsed(Walls).
                            If Not blkAdded.ContainsKey(ent.Layer) Then
                                Dim blst As New List(Of ObjectId)
                                blst.Add(oId)
                                blkAdded.Add(ent.Layer,blst)
                            Else
                                blkAdded.Item(ent.Layer).Add(oId)
                            End If
                            If Not blkUsed.ContainsKey(ent.Layer) Then
                                blkUsed.Add(ent.Layer,olst)
                            Else
                                blkUsed.Item(ent.Layer).AddRange(olst)
                            End If
                        End If
                    Next

                    'remove block references that (for some reason) have not yet been created
                    If blkAdded.Count > 0 Then
                        ' Layers missing from loLay are skipped, so pieces made for them are never
                        ' written. For the other layers, the exploded originals are removed from
                        ' the layer's list so the block reference is not exported on its own as
                        ' well.
                        For Each kvp As KeyValuePair(Of String,List(Of ObjectId)) In blkAdded
                            If Not loLay.ContainsKey(kvp.Key) Then Continue For
                            Dim lst As List(Of ObjectId) = loLay.Item(kvp.Key)
                            For Each objId As ObjectId In kvp.Value
                                If lst.Contains(objId) Then lst.Remove(objId)
                            Next
                            loLay.Item(kvp.Key) = lst
                        Next
                    End If
                    'include the newly created block reference objects in the output
                    If blkUsed.Count > 0 Then
                        ' The new piece ids are appended to the end of their layer's list,
                        ' skipping any that are already there. Continuing the Walls example, the
                        ' list [block, line] becomes [line, piece1, piece2].
                        For Each kvp As KeyValuePair(Of String,List(Of ObjectId)) In blkUsed
                            If Not loLay.ContainsKey(kvp.Key) Then Continue For
                            Dim lst As List(Of ObjectId) = loLay.Item(kvp.Key)
                            For Each objId As ObjectId In kvp.Value
                                If Not lst.Contains(objId) Then lst.Add(objId)
                            Next
                            loLay.Item(kvp.Key) = lst
                        Next
                    End If

                    SupExtEditor.EchoString(SupExtEditor.ActEdt,"DS> Evaluating Geometry ... Done.",True) : GenSystem.DoEvents

                    'obtain the survey points
                    SupExtEditor.EchoString(SupExtEditor.ActEdt,"DS> Obtaining Survey Points ... ",False) : GenSystem.DoEvents
                    ' SvyPts is a class-level list refreshed on every run; the block reference
                    ' case below matches insertion points against it.
                    SvyPts = Points.GetAll
                    SupExtEditor.EchoString(SupExtEditor.ActEdt,"DS> Obtaining Survey Points ... Done",True) : GenSystem.DoEvents

                    ' Fixed KML header. The Document name is the output file name without its
                    ' extension, and two icon styles joined by a StyleMap give the normal and
                    ' highlight looks that the AcDbPoint case uses through #m_ylw-pushpin.
                    sb.AppendLine("<?xml version='1.0' encoding='UTF-8'?>")
                    sb.AppendLine("<kml xmlns='http://earth.google.com/kml/2.2'>")
                    sb.AppendLine(StrDup(1,ControlChars.Tab) & "<Document>")
                    ' Ampersands are replaced with hyphens here and in the folder names because a
                    ' bare & is not allowed in XML text.
                    sb.AppendLine(StrDup(2,ControlChars.Tab) & "<name>" & System.IO.Path.GetFileNameWithoutExtension(fle).Replace("&","-") & "</name>")
                    sb.AppendLine(StrDup(2,ControlChars.Tab) & "<Style id='s_ylw-pushpin'>")
                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "<IconStyle>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<scale>1.2</scale>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Icon>")
                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<href>http://maps.google.com/mapfiles/kml/shapes/placemark_circle.png</href>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Icon>")
                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "</IconStyle>")
                    sb.AppendLine(StrDup(2,ControlChars.Tab) & "</Style>")
                    sb.AppendLine(StrDup(2,ControlChars.Tab) & "<StyleMap id='m_ylw-pushpin'>")
                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "<Pair>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<key>normal</key>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<styleUrl>#s_ylw-pushpin</styleUrl>")
                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "</Pair>")
                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "<Pair>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<key>highlight</key>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<styleUrl>#s_ylw-pushpin_hl</styleUrl>")
                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "</Pair>")
                    sb.AppendLine(StrDup(2,ControlChars.Tab) & "</StyleMap>")
                    sb.AppendLine(StrDup(2,ControlChars.Tab) & "<Style id='s_ylw-pushpin_hl'>")
                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "<IconStyle>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<scale>1.2</scale>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Icon>")
                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<href>http://maps.google.com/mapfiles/kml/shapes/placemark_circle_highlight.png</href>")
                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Icon>")
                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "</IconStyle>")
                    sb.AppendLine(StrDup(2,ControlChars.Tab) & "</Style>")

                    ' kmls gathers the raster image paths to copy into the archive; it is filled
                    ' only when KmlZip is checked.
                    Dim kmls As New List(Of String)
                    ' The progress bar counts layers, not entities: it is bumped once per Folder,
                    ' after all of that layer's ids are written.
                    SupExtEditor.ProgressInit(SupExtEditor.ActEdt,"Processing:",loLay.Count) : GenSystem.DoEvents
                    ' Each layer becomes one Folder named after the layer. Inside it, each id is
                    ' written according to its runtime class name, and classes with no case of
                    ' their own fall to the generic vector export at the end.
                    For Each laykvp As KeyValuePair(Of String,List(Of ObjectId)) In loLay
                        sb.AppendLine(StrDup(2,ControlChars.Tab) & "<Folder>")
                        sb.AppendLine(StrDup(3,ControlChars.Tab) & "<name>" &  laykvp.Key.Replace("&","-") & "</name>")
                        For Each id As ObjectId In laykvp.Value
                            Dim obj As Entity = tx.GetObject(id,OpenMode.ForRead)
                            Dim cls As String = id.ObjectClass.Name
                            Dim dxf As String = id.ObjectClass.DxfName
                            ' The status line shows the id and class being written, and the
                            ' DoEvents that follows lets the editor repaint before each entity.
                            SupExtEditor.SetStatus(SupExtEditor.ActEdt,SupExtObjectId.AsString(id) & " > " & cls)
                            GenSystem.DoEvents
                            Dim sData As New Dictionary(Of String,String)
                            ' sData holds the attributes passed to the EarthAdd helpers. It starts
                            ' with the handle under Name, then each DSMW_XDATA value is run
                            ' through GenStrings.MarkupScan and added or written over, so an xdata
                            ' Name entry replaces the handle.
                            sData.Add("Name",obj.ObjectId.Handle.ToString)
                            Dim xd As Dictionary(Of String,String) = SupExtEntity.GetExtended(obj,"DSMW_XDATA")
                            If xd.Count > 0 Then
                                For Each kvp As KeyValuePair(Of String,String) In xd
                                    If Not sData.ContainsKey(kvp.Key) Then
                                        sData.Add(kvp.Key,GenStrings.MarkupScan(kvp.Value))
                                    Else
                                        sData.Item(kvp.Key) = GenStrings.MarkupScan(kvp.Value)
                                    End If
                                Next
                            End If

                            Select Case cls
                                ' 3D solids are written only when SupExtSolid3d.StlOutCapable is
                                ' true; otherwise the solid gives no output. Each triangle becomes
                                ' its own Polygon inside a single MultiGeometry Placemark.
                                Case "AcDb3dSolid"
                                    If SupExtSolid3d.StlOutCapable Then
                                        Dim solS As Solid3d = obj
                                        Dim tLst As List(Of Triangle) = SupExtSolid3d.ToTriangles(solS)
                                        ' Continue For leaves the Select and moves on to the next
                                        ' id in the same layer, so a solid that gives fewer than
                                        ' three triangles is left out entirely.
                                        If tLst.Count < 3 Then Continue For
                                        ' The fill is the entity's true color adjusted by the
                                        ' ColAdj value, and the edge color is that fill adjusted
                                        ' again by 0.95, giving the faces and their outlines two
                                        ' separate shades.
                                        Dim sysCol As Color = GenColor.Adjust(SupExtEntity.TrueColor(obj),CSng(ColAdj.Value))
                                        Dim sysOdd As Color = GenColor.Adjust(sysCol,0.95F)
                                        sb.AppendLine(StrDup(3,ControlChars.Tab) & "<Placemark>")
                                        sb.AppendLine(StrDup(4,ControlChars.Tab) & "<name>" & solS.ObjectId.Handle.ToString & "</name>")
                                        sb.AppendLine(StrDup(4,ControlChars.Tab) & "<MultiGeometry>")
                                        For Each trg As Triangle In tLst
                                            Dim p3dS As List(Of Point3d) = projector.ToLatLon(trg.Points)
                                            ' A KML LinearRing must end at its starting point, so
                                            ' the first vertex is repeated: a triangle's three
                                            ' projected points become four coordinates.
                                            p3dS.Add(p3dS(0))
                                            sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Polygon>")
                                            sb.AppendLine(StrDup(5,ControlChars.Tab) & "<name>" & obj.Handle.ToString & "</name>")
                                            ' The absolute altitude mode makes the viewer use each
                                            ' coordinate's Z as its height instead of draping the
                                            ' face on the ground.
                                            sb.AppendLine(StrDup(5,ControlChars.Tab) & "<altitudeMode>absolute</altitudeMode>")
                                            sb.AppendLine(StrDup(5,ControlChars.Tab) & "<outerBoundaryIs>")
                                            sb.AppendLine(StrDup(6,ControlChars.Tab) & "<LinearRing>")
                                            sb.AppendLine(StrDup(7,ControlChars.Tab) & "<coordinates>")
                                            For Idx As Integer = 0 To p3dS.Count - 1
                                                ' Z is written to 16 significant digits. X and Y use
                                                ' the invariant Double text form.
                                                sb.AppendLine(StrDup(8,ControlChars.Tab) & p3dS(Idx).X.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & p3dS(Idx).Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & GenFormat.FormatSig(p3dS(Idx).Z,16))
                                            Next
                                            sb.AppendLine(StrDup(7,ControlChars.Tab) & "</coordinates>")
                                            sb.AppendLine(StrDup(6,ControlChars.Tab) & "</LinearRing>")
                                            sb.AppendLine(StrDup(5,ControlChars.Tab) & "</outerBoundaryIs>")
                                            sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Polygon>")
                                        Next
                                        sb.AppendLine(StrDup(4,ControlChars.Tab) & "</MultiGeometry>")
                                        sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Style>")
                                        sb.AppendLine(StrDup(5,ControlChars.Tab) & "<LineStyle>")
                                        sb.AppendLine(StrDup(6,ControlChars.Tab) & "<color>" & GenColor.ToEarthABGR(sysOdd) & "</color>")
                                        sb.AppendLine(StrDup(5,ControlChars.Tab) & "</LineStyle>")
                                        sb.AppendLine(StrDup(5,ControlChars.Tab) & "<PolyStyle>")
                                        sb.AppendLine(StrDup(6,ControlChars.Tab) & "<color>" & GenColor.ToEarthABGR(sysCol) & "</color>")
                                        sb.AppendLine(StrDup(5,ControlChars.Tab) & "</PolyStyle>")
                                        sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Style>")
                                        sb.AppendLine(StrDup(3,ControlChars.Tab) & "</Placemark>")
                                    End If
                                Case "AcDbBlockReference"
                                    Dim blkEnt As Entity = id.GetObject(OpenMode.ForRead,False,True)
                                    ' Only objects whose runtime type name, as SplitLast returns
                                    ' it, equals BlockReference go on. Block references whose
                                    ' explode gave pieces were already removed from loLay, so
                                    ' those left here gave none, or came out of a surface block's
                                    ' explode.
                                    If GenStrings.SplitLast(obj.GetType().ToString(),"") <> "BlockReference" Then Continue For
                                    Dim blk As BlockReference = id.GetObject(OpenMode.ForRead,False,True)
                                    ' A block reference is exported only when PointList.IndexOf
                                    ' finds a survey point at its Position; otherwise it is
                                    ' skipped. The matched SurveyPoint, the projected position and
                                    ' sData are passed to EarthAddPoint.
                                    Dim pIdx As Integer = PointList.IndexOf(SvyPts,blk.Position)
                                    If pIdx <= -1 Then Continue For
                                    Dim sPt As SurveyPoint = SvyPts(pIdx)
                                    Dim latlon As Point3d = projector.ToLatLon(blk.Position)
                                    EarthAddPoint(sb,sPt,latlon,sData)
                                Case "AcDbFace"
                                    ' The face's corners from SupExtFace.Points are written as
                                    ' given, with no closing vertex added here. All three
                                    ' coordinates use invariant text, so a comma decimal separator
                                    ' in the current culture cannot split a value.
                                    Dim f As Face = obj
                                    Dim crn As List(Of Point3d) = SupExtFace.Points(f)
                                    Dim rCrn As List(Of Point3d) = projector.ToLatLon(crn)
                                    Dim sysCol As Color = GenColor.Adjust(SupExtEntity.TrueColor(obj),CSng(ColAdj.Value))
                                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "<Placemark>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Polygon>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<name>" & obj.Handle.ToString & "</name>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<altitudeMode>absolute</altitudeMode>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<outerBoundaryIs>")
                                    sb.AppendLine(StrDup(6,ControlChars.Tab) & "<LinearRing>")
                                    sb.AppendLine(StrDup(7,ControlChars.Tab) & "<coordinates>")
                                    For Idx As Integer = 0 To rCrn.Count - 1
                                        sb.AppendLine(StrDup(8,ControlChars.Tab) & rCrn(Idx).X.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & rCrn(Idx).Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & rCrn(Idx).Z.ToString(System.Globalization.CultureInfo.InvariantCulture))
                                    Next
                                    sb.AppendLine(StrDup(7,ControlChars.Tab) & "</coordinates>")
                                    sb.AppendLine(StrDup(6,ControlChars.Tab) & "</LinearRing>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "</outerBoundaryIs>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Polygon>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Style>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<PolyStyle>")
                                    sb.AppendLine(StrDup(6,ControlChars.Tab) & "<color>" & GenColor.ToEarthABGR(sysCol) & "</color>")
                                    ' The GeoEdg check box decides whether the face outline is
                                    ' drawn, written as the byte that GenBoolean.ToByte gives for
                                    ' its state.
                                    sb.AppendLine(StrDup(6,ControlChars.Tab) & "<outline>" & GenBoolean.ToByte(GeoEdg.Checked) & "</outline>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "</PolyStyle>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Style>")
                                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "</Placemark>")
                                Case "AcDbHatch"
                                    Dim hat As Hatch = obj
                                    ' Solid hatches become one clamped, tessellated Polygon whose
                                    ' loops come from SupExtHatch.ToPolylines. A loop keyed O is
                                    ' written as the outer boundary and every other key as an
                                    ' inner boundary. Patterned hatches are instead written as
                                    ' their line segments through MultiLines.
                                    If hat.PatternName.ToUpper = "SOLID" Then
                                        Dim pl2 As List(Of KeyValuePair(Of String,Polyline)) = SupExtHatch.ToPolylines(hat)
                                        Dim sysc As Color = GenColor.Adjust(SupExtEntity.TrueColor(obj),CSng(ColAdj.Value))
                                        sb.AppendLine(StrDup(3,ControlChars.Tab) & "<Placemark>")
                                        sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Polygon>")
                                        sb.AppendLine(StrDup(5,ControlChars.Tab) & "<name>" & obj.Handle.ToString & "</name>")
                                        sb.AppendLine(StrDup(6,ControlChars.Tab) & "<altitudeMode>clampToGround</altitudeMode>")
                                        sb.AppendLine(StrDup(6,ControlChars.Tab) & "<tessellate>1</tessellate>")
                                        For Each kp As KeyValuePair(Of String,Polyline) In pl2
                                            ' Each loop polyline is disposed once its points are
                                            ' taken, since it is never added to the database.
                                            Using poly As Polyline = kp.Value
                                                Dim p3d As List(Of Point3d) = SupExtCurve.Points(poly,New PointParms(-1))
                                                Dim ll3d As List(Of Point3d) = projector.ToLatLon(p3d)
                                                Dim bType As String = CStr(IIf(kp.Key = "O","outer","inner"))
                                                sb.AppendLine(StrDup(5,ControlChars.Tab) & "<" & bType & "BoundaryIs>")
                                                sb.AppendLine(StrDup(6,ControlChars.Tab) & "<LinearRing>")
                                                sb.AppendLine(StrDup(7,ControlChars.Tab) & "<coordinates>")
                                                For Idx As Integer = 0 To ll3d.Count - 1
                                                    sb.AppendLine(StrDup(8,ControlChars.Tab) & SupExtPoint3d.ToStringXY(ll3d(Idx),""))
                                                Next
                                                sb.AppendLine(StrDup(7,ControlChars.Tab) & "</coordinates>")
                                                sb.AppendLine(StrDup(6,ControlChars.Tab) & "</LinearRing>")
                                                sb.AppendLine(StrDup(5,ControlChars.Tab) & "</" & bType & "BoundaryIs>")
                                            End Using
                                        Next
                                        sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Polygon>")
                                        sb.AppendLine(StrDup(5,ControlChars.Tab) & "<Style>")
                                        sb.AppendLine(StrDup(6,ControlChars.Tab) & "<LineStyle>")
                                        sb.AppendLine(StrDup(7,ControlChars.Tab) & "<color>" & GenColor.ToEarthABGR(sysc) & "</color>")
                                        sb.AppendLine(StrDup(6,ControlChars.Tab) & "</LineStyle>")
                                        sb.AppendLine(StrDup(6,ControlChars.Tab) & "<PolyStyle>")
                                        sb.AppendLine(StrDup(7,ControlChars.Tab) & "<color>" & GenColor.ToEarthABGR(sysc) & "</color>")
                                        sb.AppendLine(StrDup(6,ControlChars.Tab) & "</PolyStyle>")
                                        sb.AppendLine(StrDup(5,ControlChars.Tab) & "</Style>")
                                        sb.AppendLine(StrDup(3,ControlChars.Tab) & "</Placemark>")
                                    Else
                                        Dim sgs As List(Of Segment) = SupExtHatch.ToSegments(hat)
                                        Dim sysc As Color = GenColor.Adjust(SupExtEntity.TrueColor(obj),CSng(ColAdj.Value))
                                        sb.Append(MultiLines(projector,obj.Handle.ToString,sysc,sgs))
                                    End If
                                Case "AcDbLine"
                                    ' A line is exported as a two-point polyline, using the
                                    ' entity's true color and sData.
                                    Dim lin As Line = obj
                                    Dim p3d As New List(Of Point3d)
                                    p3d.Add(lin.StartPoint)
                                    p3d.Add(lin.EndPoint)
                                    Dim ll3d As List(Of Point3d) = projector.ToLatLon(p3d)
                                    EarthAddPolyline(sb,ll3d,SupExtEntity.TrueColor(obj),sData)
                                Case "AcDbPoint"
                                    ' Database points become pushpin Placemarks that use the
                                    ' StyleMap from the header rather than a style of their own.
                                    Dim pnt As DBPoint = obj
                                    Dim ll3d As Point3d = projector.ToLatLon(pnt.Position)
                                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "<Placemark>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<styleUrl>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "#m_ylw-pushpin")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "</styleUrl>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Point>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<coordinates>")
                                    sb.AppendLine(StrDup(6,ControlChars.Tab) & SupExtPoint3d.ToStringXY(ll3d,""))
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "</coordinates>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Point>")
                                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "</Placemark>")
                                Case "AcDbPolyline"
                                    ' SupExtCurve.DeCurved supplies the vertices, and an empty
                                    ' result skips the entity. The closed test is made on the
                                    ' drawing points before projection.
                                    Dim p3d As List(Of Point3d) = SupExtCurve.DeCurved(obj)
                                    If p3d.Count <= 0 Then Continue For
                                    Dim ll3d As List(Of Point3d) = projector.ToLatLon(p3d)
                                    If SupExtPoint3d.IsClosed(p3d) Then
                                        ' A closed polyline becomes a polygon whose edge is the
                                        ' entity's true color and whose fill comes from
                                        ' DictionaryColor with the FILCOL entry of sData, so xdata
                                        ' can set the fill; 0.5F is passed as the third argument.
                                        ' An open polyline becomes a plain polyline.
                                        Dim sysFil As Color = DictionaryColor(sData,"FILCOL",0.5F)
                                        Dim sysp As New GenColor.ColorPair(SupExtEntity.TrueColor(obj),sysFil)
                                        EarthAddPolygon(sb,ll3d,sysp,sData)
                                    Else
                                        EarthAddPolyline(sb,ll3d,SupExtEntity.TrueColor(obj),sData)
                                    End If
                                Case "AcDbRasterImage"
                                    Dim rimg As RasterImage = obj
                                    Dim rimg2 As RasterImageDef = rimg.ImageDefId.GetObject(OpenMode.ForRead)
                                    ' Each image is written twice: once as its corner outline in a
                                    ' polyline, and once as a GroundOverlay. For the overlay, the
                                    ' corners are rotated about their center by the image
                                    ' rotation, converted from radians to degrees. The extents of
                                    ' the projected rotated corners give the four bounds, and the
                                    ' same angle is written as the rotation.
                                    Dim p3s As List(Of Point3d) = SupExtRasterRef.Corners(rimg)
                                    Dim ptc As Point3d = SupExtExtents3d.Center(SupExtPoint3d.Extents(p3s))
                                    Dim ang As Double = GenMath.Rad2Deg(rimg.Rotation)
                                    Dim prs As List(Of Point3d) = SupExtPoint3d.Rotated(p3s,ptc,ang)
                                    Dim ext As Extents3d = SupExtPoint3d.Extents(projector.ToLatLon(prs))
                                    Dim ll3d As List(Of Point3d) = projector.ToLatLon(p3s)
                                    EarthAddPolyline(sb,ll3d,SupExtEntity.TrueColor(obj),sData)
                                    Dim pth As String = rimg2.ActiveFileName
                                    ' When zipping, the image file is queued for copying and the
                                    ' href is cut to the bare file name, which then resolves next
                                    ' to doc.kml inside the archive. Without zipping, href holds
                                    ' the full ActiveFileName path.
                                    If KmlZip.Checked Then
                                        kmls.Add(rimg2.ActiveFileName)
                                        pth = System.IO.Path.GetFileName(pth)
                                    End If
                                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "<GroundOverlay>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<name>" & rimg.Name & "</name>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<Icon>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<href>" & pth & "</href>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "</Icon>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "<LatLonBox>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<north>" & ext.MaxPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</north>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<south>" & ext.MinPoint.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</south>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<east>" & ext.MaxPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</east>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<west>" & ext.MinPoint.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</west>")
                                    sb.AppendLine(StrDup(5,ControlChars.Tab) & "<rotation>" & ang.ToString(System.Globalization.CultureInfo.InvariantCulture) & "</rotation>")
                                    sb.AppendLine(StrDup(4,ControlChars.Tab) & "</LatLonBox>")
                                    sb.AppendLine(StrDup(3,ControlChars.Tab) & "</GroundOverlay>")
                                Case "AcDbSolid"
                                    ' 2D solids are written as a polygon using the entity's true
                                    ' color for both edge and fill; an empty point list skips
                                    ' them.
                                    Dim p3d As List(Of Point3d) = SupExtEntity.Points(obj,New PointParms)
                                    If p3d.Count <= 0 Then Continue For
                                    Dim rp3d As List(Of Point3d) = projector.ToLatLon(p3d)
                                    Dim sysp As New GenColor.ColorPair(SupExtEntity.TrueColor(obj),SupExtEntity.TrueColor(obj))
                                    EarthAddPolygon(sb,rp3d,sysp,sData)
                                Case "AcDbSubDMesh"
                                    Dim sdm As SubDMesh = obj
                                    ' The mesh is split into Face objects for MultiFaces, and
                                    ' these are disposed once the text is built.
                                    Dim fl2 As List(Of Face) = SupExtMesh.ToFaces(sdm)
                                    Dim sysc As Color = GenColor.Adjust(SupExtEntity.TrueColor(obj),CSng(ColAdj.Value))
                                    sb.Append(MultiFaces(projector,obj.Handle.ToString,sysc,fl2))
                                    For idx As Integer = 0 To fl2.Count - 1
                                        fl2(idx).Dispose()
                                    Next
                                Case Else
                                    ' Classes with no case of their own replace sData with
                                    ' ExtProperties.GetProperties, so the xdata gathered above is
                                    ' not used for them. TryAddValue puts the handle under Name as
                                    ' hexadecimal text. ObjectExtract.ToVectors breaks the entity
                                    ' into color and point-list pairs, and each pair becomes its
                                    ' own polyline Placemark.
                                    sData = ExtProperties.GetProperties(id)
                                    SupGenDictionary.TryAddValue(sData,"Name",id.Handle.Value.ToString("X"))
                                    Dim oRaw As List(Of KeyValuePair(Of Color,List(Of Point3d))) = ObjectExtract.ToVectors(obj)
                                    For Each cPair As KeyValuePair(Of Color,List(Of Point3d)) In oRaw
                                        Dim ll3d As List(Of Point3d) = projector.ToLatLon(cPair.Value)
                                        EarthAddPolyline(sb,ll3d,cPair.Key,sData)
                                    Next
                            End Select

                        Next
                        sb.AppendLine(StrDup(2,ControlChars.Tab) & "</Folder>")
                        SupExtEditor.ProgressBump(SupExtEditor.ActEdt) : GenSystem.DoEvents
                    Next
                    SupExtEditor.ProgressStop(SupExtEditor.ActEdt) : GenSystem.DoEvents
                    ' Closes the Document and kml elements opened in the header, completing the
                    ' text before either write path uses it.
                    sb.AppendLine(StrDup(1,ControlChars.Tab) & "</Document>")
                    sb.AppendLine("</kml>")
                    ' For a zipped file, doc.kml and the queued images are staged in a new folder
                    ' under the temp path, named with a fresh GUID, and then compressed into fle.
                    ' The Finally deletes the staging folder whether or not compression succeeds.
                    If KmlZip.Checked Then
                        Dim tmpPth As String = System.IO.Path.GetTempPath
                        Dim rndPth As String = System.IO.Path.Combine(tmpPth,Guid.NewGuid.ToString)
                        System.IO.Directory.CreateDirectory(rndPth)
                        Try
                        Dim rndFle As String = rndPth & "\doc.kml"
                        Using sw As New System.IO.StreamWriter(rndFle,False,System.Text.Encoding.Default)
                            sw.Write(sb.ToString)
                            sw.Close()
                        End Using
                        For Each file As String In kmls
                            Dim rndImg As String = System.IO.Path.GetFileName(file)
                            ' The Exists check, keyed by bare file name, stops an image from being
                            ' copied a second time when it is referenced more than once.
                            If Not System.IO.File.Exists(rndPth & "\" & rndImg) Then
                                System.IO.File.Copy(file,rndPth & "\" & rndImg)
                            End If
                        Next
                        GenCompression.CompressZip(rndPth,fle)
                        Finally
                        System.IO.Directory.Delete(rndPth,True)
                        End Try
                    Else
                        ' Without zipping, the KML text is written straight to fle, replacing any
                        ' existing file.
                        Using sw As New System.IO.StreamWriter(fle,False,System.Text.Encoding.Default)
                            sw.Write(sb.ToString)
                            sw.Close()
                        End Using
                    End If
                    ' The result is opened with GenSystem.FileLaunch only when ShoNow is checked
                    ' and the file now exists.
                    If ShoNow.Checked AndAlso System.IO.File.Exists(fle) Then
                        GenSystem.FileLaunch(fle)
                    End If
                End Using
            End Using
            Finally
                ' Re-enables the tabs on every exit from the Try, including after an exception,
                ' which still passes on to the caller because there is no Catch.
                TabCon.Enabled = True : GenSystem.DoEvents
            End Try
        Else
            MsgBox("Output file is blank!",MsgBoxStyle.Exclamation,Text)
        End If
        ' Elapsed seconds are echoed to six decimal places, and only when a debugger is attached.
        ' When the file name is blank, this reports the time taken to show the message box.
        If System.Diagnostics.Debugger.IsAttached Then SupExtEditor.EchoString(SupExtEditor.ActEdt,"GEN:" & Now.Subtract(s).TotalSeconds.ToString("0.000000"),True)
    End Sub
End Class
