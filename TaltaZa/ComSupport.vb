' Provides geometry helpers for a CAD add-in: outlines point sets, triangles and paths as merged
' boundary polygons, draws map tiles and imported data sets into model space, prompts for
' directions and slopes, and reads or writes raster world files. The outline functions share one
' pattern: coordinates are shifted to the lower-left of the combined extents, scaled by 10000 to
' integer Clipper points, unioned, and then scaled and shifted back with Z set to 0. WrapPoints
' feeds WrapTriangles. DrawMapTile needs a transaction that the caller has already started, while
' DrawDataSet and GetDirection open and commit their own.
Imports Bricscad.ApplicationServices
Imports Bricscad.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports CadApp = Bricscad.ApplicationServices.Application
Imports DwgExt = Bricscad.DatabaseServices

Imports DotNetSupp

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Imports TgaExt = Teigha.DatabaseServices

Imports ClipEngine = Clipper2Lib
Imports Clipper2Lib

Module ComSupport

    ''' <summary>
    ''' Merges every input path into their union outline. Each inner list is treated as one closed
    ''' polygon. Overlapping or touching polygons come back as a single ring, and holes come back as
    ''' separate lists. Output points always have Z = 0.
    ''' </summary>
    Public Function WrapPaths(ByVal PntCol As List(Of List(Of Point3d))) As List(Of List(Of Point3d))
        Dim RetLst As New List(Of List(Of Point3d))
        ' The combined minimum point is the shift origin, so scaled coordinates stay small and
        ' non-negative before they become 64-bit integers.
        Dim TotExt As New Extents3d
        For Each ObjLst As List(Of Point3d) In PntCol
            TotExt.AddExtents(ObjLst.Extents)
        Next ObjLst
        ' A factor of 10000 keeps four decimal places. For example, with minimum (100, 20), the
        ' point (100.25, 20.5) becomes (2500, 5000) and maps back to (100.25, 20.5). Finer detail
        ' is lost when the values are converted to integers.
        Dim Grw As Double = 10000.0
        Dim Clp As New Clipper64(0)
        Dim PthBas As New List(Of ClipEngine.Point64), PntCur As Point64
        For Each ObjLst As List(Of Point3d) In PntCol
            PthBas = New List(Of Point64)
            For Each PntBas As Point3d In ObjLst
                PthBas.Add(New Point64((PntBas.X - TotExt.MinPoint.X) * Grw, (PntBas.Y - TotExt.MinPoint.Y) * Grw))
            Next PntBas
            Clp.AddPath(PthBas, PathType.Subject, True)
        Next ObjLst
        Dim SoluCol As New List(Of List(Of Point64)), PntBas64 As Point64
        ' NonZero fill means any area covered by at least one input path is kept in the union,
        ' whatever the winding direction of the path.
        Clp.Execute(ClipType.Union, SoluCol, FillRule.NonZero)
        If SoluCol.Count > 0 Then
            Dim PntSet As List(Of Point3d)
            For Each SoluLst As List(Of Point64) In SoluCol
                PntSet = New List(Of Point3d)
                Dim PntY As Double, PntX As Double
                For Itr As Integer = 0 To SoluLst.Count - 1
                    ' Reverses the forward mapping: divide by the same factor, then add back the
                    ' minimum point used for the shift.
                    PntBas64 = SoluLst(Itr) : PntY = (PntBas64.Y / Grw) + TotExt.MinPoint.Y
                    PntBas64 = SoluLst(Itr) : PntX = (PntBas64.X / Grw) + TotExt.MinPoint.X
                    PntSet.Add(New Point3d(PntX, PntY, 0.0))
                Next Itr
                RetLst.Add(PntSet)
            Next SoluLst
        End If
        Clp = Nothing
        Return RetLst
    End Function

    ''' <summary>
    ''' Outlines a point cloud. A TIN is built from the points, and its triangles go to
    ''' WrapTriangles with the same edge limit. If triangulation yields no triangles, an empty list
    ''' is returned.
    ''' </summary>
    Public Function WrapPoints(ByVal PntLst As List(Of Point3d), ByVal EdgMax As Double) As List(Of List(Of Point3d))
        Dim RetLst As New List(Of List(Of Point3d))
        Dim TinEng As New TinSurface
        TinEng.Name = GenDateTime.DateTimeKey(Nothing)
        TinEng.Points = PntLst
        TinEng.Build(False)
        Dim TriLst As List(Of Triangle) = TinEng.Triangles(0.0)
        If TriLst.Count > 0 Then
            RetLst = WrapTriangles(TriLst, EdgMax)
        End If
        TinEng = Nothing
        Return RetLst
    End Function

    ''' <summary>
    ''' Builds boundary polygons from triangles by unioning only those whose longest side is at most
    ''' EdgMax. Dropping long-edged triangles lets the outline follow concave edges instead of the
    ''' full convex hull. If every triangle is rejected, nothing reaches Clipper and the result is
    ''' empty. Timing is echoed only when AppSupport.AppCmdEch is set.
    ''' </summary>
    Public Function WrapTriangles(ByVal TriLst As List(Of Triangle), ByVal EdgMax As Double) As List(Of List(Of Point3d))
        Dim RetLst As New List(Of List(Of Point3d))
        If TriLst.Count > 0 Then
            Dim StrDat As Date = Now
            Dim Grw As Double = 10000.0
            Dim Clp As New Clipper64(0)
            ' The shift origin comes from the triangles' own extents. This includes triangles that
            ' are later rejected, so the minimum point still lies at or below every accepted
            ' vertex.
            Dim TotExt As Extents3d = TriangleList.Extents(TriLst)
            If AppSupport.AppCmdEch Then
                EchoString(ActEdt, "DS> Evaluating Triangles ... ", False) : DoEvents()
            End If
            Dim PthBas As List(Of ClipEngine.Point64)
            For Each CurTri As Triangle In TriLst
                ' The comparison is inclusive. A triangle whose longest side equals EdgMax is
                ' kept.
                If CurTri.MaxSide <= EdgMax Then
                    PthBas = New List(Of Point64)
                    PthBas.Add(New Point64((CurTri.PointA.X - TotExt.MinPoint.X) * Grw, (CurTri.PointA.Y - TotExt.MinPoint.Y) * Grw))
                    PthBas.Add(New Point64((CurTri.PointB.X - TotExt.MinPoint.X) * Grw, (CurTri.PointB.Y - TotExt.MinPoint.Y) * Grw))
                    PthBas.Add(New Point64((CurTri.PointC.X - TotExt.MinPoint.X) * Grw, (CurTri.PointC.Y - TotExt.MinPoint.Y) * Grw))
                    Clp.AddPath(PthBas, PathType.Subject, True)
                End If
            Next CurTri
            Dim SoluCol As New List(Of List(Of Point64))
            Clp.Execute(ClipType.Union, SoluCol, FillRule.NonZero)
            If SoluCol.Count > 0 Then
                Dim PntBas As Point64, PntSet As List(Of Point3d)
                For Each SoluLst As List(Of Point64) In SoluCol
                    PntSet = New List(Of Point3d)
                    Dim PntY As Double, PntX As Double
                    For Itr As Integer = 0 To SoluLst.Count - 1
                        PntBas = SoluLst(Itr) : PntY = (PntBas.Y / Grw) + TotExt.MinPoint.Y
                        PntBas = SoluLst(Itr) : PntX = (PntBas.X / Grw) + TotExt.MinPoint.X
                        PntSet.Add(New Point3d(PntX, PntY, 0.0))
                    Next Itr
                    RetLst.Add(PntSet)
                Next SoluLst
            End If
            If AppSupport.AppCmdEch Then
                EchoString(ActEdt, "DS> Evaluating Triangles ... " &
                           Now.Subtract(StrDat).TotalSeconds.ToString("0.0000 Seconds"), True)
                DoEvents()
            End If
            Clp = Nothing
        End If
        Return RetLst
    End Function

    ''' <summary>
    ''' Draws a closed rectangle for BoxExt, a centred MText label inside it, and an anonymous group
    ''' holding both. It returns the polyline id, then the text id. It relies on ActDbs having an
    ''' open top transaction, because everything is added through TopTransaction and nothing is
    ''' committed here.
    ''' </summary>
    Public Function DrawMapTile(ByVal BoxExt As Extents3d, ByVal BoxSys As String,
                                ByVal ConStr As String, Optional ByVal PlnWid As Double = 0) As List(Of ObjectId)
        Dim RetLst As New List(Of ObjectId)
        Dim DwgCod As String = Project.DwgCodeGet()
        Dim ExtPts As List(Of Point3d)
        Dim IdsPoly As ObjectId, IdsText As ObjectId, EntFac As Double
        Dim Tction As Transaction = ActDbs.TransactionManager.TopTransaction
        Dim BltRec As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
        ExtPts = BoxExt.Points2D(False)
        ' Coordinates are reprojected only when both system codes are valid and differ
        ' case-insensitively. The extents and corner points are transformed separately so that the
        ' rectangle and label use the drawing's system.
        If GenStrings.IsValid(DwgCod) And GenStrings.IsValid(BoxSys) Then
            If Not DwgCod.ToUpper.Equals(BoxSys.ToUpper) Then
                BoxExt = Project.TransformExtents(BoxSys, DwgCod, BoxExt)
                ExtPts = Project.TransformPoints(BoxSys, DwgCod, ExtPts)
            End If
        End If
        Dim NewPly As New Polyline(4)
        NewPly.SetDatabaseDefaults()
        For Step1 As Integer = 0 To 3
            ' Every vertex is inserted at index 0, so the polyline holds the corners in the
            ' reverse of their order in ExtPts. Indices 0 to 3 are read, so the corner list must
            ' contain at least four points.
            NewPly.AddVertexAt(0, ExtPts(Step1).To2D, 0.0, 0.0, 0.0)
        Next Step1
        ' Elevation is the top Z, and a negative thickness of the Z range extrudes the outline
        ' down to the bottom Z. A box spanning Z 5 to 12 gets elevation 12 and thickness -7.
        NewPly.Elevation = BoxExt.MaxPoint.Z
        NewPly.Thickness = -(BoxExt.MaxPoint.Z - BoxExt.MinPoint.Z)
        NewPly.ConstantWidth = PlnWid
        NewPly.Closed = True
        BltRec.AppendEntity(NewPly)
        Tction.AddNewlyCreatedDBObject(NewPly, True)
        RetLst.Add(NewPly.ObjectId)
        Dim NewMtx As New MText()
        NewMtx.SetDatabaseDefaults()
        NewMtx.Attachment = AttachmentPoint.MiddleCenter
        NewMtx.Location = BoxExt.Center
        NewMtx.Contents = ConStr.Replace(vbCrLf, "\P")
        BltRec.AppendEntity(NewMtx)
        ' The text must be in the database before ActualWidth is read, because the scale factor
        ' below depends on the laid-out width.
        Tction.AddNewlyCreatedDBObject(NewMtx, True)
        ' The label is scaled about its centre until its width is 75% of the box width. For a box
        ' 1000 units wide and text 50 wide, the factor is 15, giving a width of 750.
        EntFac = ((BoxExt.MaxPoint.X - BoxExt.MinPoint.X) / NewMtx.ActualWidth) * 0.75
        NewMtx.TransformBy(Matrix3d.Scaling(EntFac, NewMtx.Location))
        RetLst.Add(NewMtx.ObjectId)
        Dim DbsDic As DBDictionary = ActDbs.GroupDictionaryId.GetObject(OpenMode.ForWrite)
        Using NewGrp As New Group
            ' The group is keyed with a DateTimeKey value and then made anonymous. Disposing the
            ' wrapper at End Using happens after it has been handed to the transaction.
            DbsDic.SetAt(DateTimeKey(Nothing), NewGrp)
            Tction.AddNewlyCreatedDBObject(NewGrp, True)
            NewGrp.Append(RetLst.ToCollection)
            NewGrp.SetAnonymous()
        End Using
        Return RetLst
    End Function

    ''' <summary>
    ''' Draws every layer described in the _ALLPRJ_ table of DatSet, using shared coordinates from
    ''' _ALLPTS_. Each layer becomes either points or lightweight polylines on a layer named after
    ''' the table. When ImpExt is true, the non-underscore columns are attached as entity data. Each
    ''' layer is reprojected into the drawing's system when its EPSG alias differs, and the view can
    ''' be zoomed to the combined extents. All drawing happens in one transaction, committed at the
    ''' end.
    ''' </summary>
    Public Sub DrawDataSet(ByVal DatSet As DataSet, ByVal LayLst As List(Of String), ByVal ImpExt As Boolean,
                           Optional ByVal ZomExt As Boolean = True)
        Dim DbsWrk As Database = CadApp.DocumentManager.MdiActiveDocument.Database, DrwExt As New Extents3d
        Dim StrDat As Date = Now
        EchoString(ActEdt, "DS> Drawing Geometry ... ", False) : DoEvents()
        ' The list starts with a placeholder at index 0, so the first row of _ALLPTS_ sits at
        ' index 1. The _CRDBEG_ and _CRDEND_ values are used directly as indices into this offset
        ' list.
        Dim AllPts As DataTable = DatSet.Tables("_ALLPTS_"), PntLst As New List(Of Point3d) From {New Point3d}
        For Each PtsRow As DataRow In AllPts.Rows
            PntLst.Add(New Point3d(PtsRow("X"), PtsRow("Y"), PtsRow("Z")))
        Next PtsRow
        Dim AllPrj As DataTable = DatSet.Tables("_ALLPRJ_"), PrjBeg As Integer, PrjEnd As Integer
        Using Tctn As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim StnRec As BlockTableRecord = ModelSpace(DbsWrk, OpenMode.ForWrite)
            Dim DwgCod As String = Project.DwgCodeGet
            Dim CurExt As Extents3d
            For Each PrjRow As DataRow In AllPrj.Rows
                CurExt = New Extents3d
                Dim LyrNam As String = PrjRow("TblNam")
                Dim WriLay As Boolean = True
                ' An empty LayLst draws every layer. Otherwise a table is drawn only if its name
                ' is in the list, and the match is case-sensitive.
                If LayLst.Count > 0 Then WriLay = LayLst.Contains(LyrNam)
                If WriLay Then
                    Dim EpsCod As String = PrjRow("EpsCod")
                    Dim EpsNam As String = Project.FindAliasFromEpsg(EpsCod)
                    Dim TrnLst As New List(Of ObjectId)
                    Dim LayCod As ObjectId = DbsWrk.LayerAdd(LyrNam, -1)
                    Dim DatTab As DataTable = DatSet.Tables(LyrNam)
                    Dim ShpTyp As String = PrjRow("ShpTyp")
                    Select Case ShpTyp
                        Case "Point"
                            Dim RefLst As New List(Of String) From {"AcDbPoint"}
                            Dim ExcKey As String = EntityData.SetDataInit(LyrNam, RefLst)
                            For Each DatCol As DataColumn In DatTab.Columns
                                ' Columns for which EncasedIn(name, "_") holds, such as _CRDBEG_,
                                ' are internal. They are left out of the field definitions and the
                                ' attached data.
                                If Not EncasedIn(DatCol.ColumnName, "_") Then
                                    EntityData.FieldAdd(ExcKey, DatCol.ColumnName, DatCol.DataType.Name, DatCol.Caption, Nothing)
                                End If
                            Next DatCol
                            Dim DexNum As Integer, ExcPnt As Point3d, NewPt As DBPoint, DwgOid As ObjectId
                            Dim DatVal As Dictionary(Of String, String)
                            For Each DatRow As DataRow In DatTab.Rows
                                ' A point feature uses only its start coordinate index. _CRDEND_
                                ' is not read for points.
                                DexNum = DatRow("_CRDBEG_")
                                ExcPnt = PntLst(DexNum)
                                DwgOid = StnRec.AddPoint(ExcPnt)
                                NewPt = DwgOid.GetObject(OpenMode.ForWrite)
                                NewPt.LayerId = LayCod
                                If ImpExt Then
                                    DatVal = New Dictionary(Of String, String)
                                    For Each DatCol As DataColumn In DatTab.Columns
                                        If Not EncasedIn(DatCol.ColumnName, "_") Then
                                            ' For points, null columns are left out of the data
                                            ' dictionary entirely. The polyline branch instead
                                            ' stores an empty string for them.
                                            If Not IsDBNull(DatRow(DatCol.ColumnName)) Then
                                                DatVal.Add(DatCol.ColumnName, DatRow(DatCol.ColumnName).ToString)
                                            End If
                                        End If
                                    Next DatCol
                                    EntityData.Initialize(NewPt.ObjectId, ExcKey)
                                    EntityData.SetDataDict(NewPt.ObjectId, ExcKey, DatVal)
                                End If
                                CurExt.AddPoint(ExcPnt)
                                TrnLst.Add(NewPt.ObjectId)
                            Next DatRow
                        Case "Polyline", "Polygon"
                            Dim RefLst As New List(Of String) From {"AcDbPolyline"}
                            Dim ExcKey As String = EntityData.SetDataInit(LyrNam, RefLst)
                            For Each DatCol As DataColumn In DatTab.Columns
                                If Not EncasedIn(DatCol.ColumnName, "_") Then
                                    EntityData.FieldAdd(ExcKey, DatCol.ColumnName, DatCol.DataType.Name, DatCol.Caption, Nothing)
                                End If
                            Next DatCol
                            Dim CrdBeg As String, CrdEnd As String, DatVal As Dictionary(Of String, String)
                            For Each DatRow As DataRow In DatTab.Rows
                                CrdBeg = DatRow("_CRDBEG_").ToString : CrdEnd = DatRow("_CRDEND_").ToString
                                ' Rows whose start or end index is not numeric are skipped without
                                ' drawing anything. The range from start to end is inclusive, so
                                ' indices 4 to 7 give four vertices.
                                If IsNumeric(CrdBeg) AndAlso IsNumeric(CrdEnd) Then
                                    Dim NewPly As Polyline, CurPts As New List(Of Point3d), IsClosed As Boolean = False
                                    For Step1 As Integer = CrdBeg To CrdEnd
                                        CurPts.Add(PntLst(Step1))
                                    Next Step1
                                    ' If the coordinate list is recognised as closed,
                                    ' Closed(False, 1e-8) is applied and the polyline is flagged
                                    ' as closed, so the ring is drawn with the Closed property
                                    ' rather than kept only as coordinates.
                                    If CurPts.IsClosed Then
                                        CurPts = CurPts.Closed(False, 0.00000001) : IsClosed = True
                                    End If
                                    NewPly = StnRec.AddLwPolyline(CurPts, Nothing)
                                    NewPly.LayerId = LayCod
                                    NewPly.Closed = IsClosed
                                    If ImpExt Then
                                        DatVal = New Dictionary(Of String, String)
                                        For Each DatCol As DataColumn In DatTab.Columns
                                            If Not EncasedIn(DatCol.ColumnName, "_") Then
                                                Dim ColNam As String = DatCol.ColumnName, ColVal As String = ""
                                                If Not IsDBNull(DatRow(DatCol.ColumnName)) Then
                                                    ColVal = DatRow(DatCol.ColumnName)
                                                End If
                                                DatVal.Add(ColNam, ColVal)
                                            End If
                                        Next DatCol
                                        EntityData.Initialize(NewPly.ObjectId, ExcKey)
                                        EntityData.SetDataDict(NewPly.ObjectId, ExcKey, DatVal)
                                    End If
                                    CurExt.AddExtents(NewPly.GeometricExtents)
                                    TrnLst.Add(NewPly.ObjectId)
                                End If
                            Next DatRow
                    End Select
                    ' Reprojection is done once per layer, after all its entities exist. CurExt is
                    ' transformed as well, so DrwExt and the zoom use drawing coordinates.
                    If GenStrings.IsValid(DwgCod) AndAlso GenStrings.IsValid(EpsNam) Then
                        If EpsNam.ToUpper <> DwgCod.ToUpper Then
                            Using NewPrj As New ProjectX(EpsNam, DwgCod)
                                NewPrj.TransformObjects(TrnLst)
                                NewPrj.TransformExtents(CurExt)
                            End Using
                        End If
                    End If
                    DrwExt.AddExtents(CurExt)
                End If
            Next PrjRow
            If ZomExt Then
                ' The zoom runs before Commit, while the new entities are still uncommitted. When
                ' ZomExt is false, the view is left unchanged.
                ZoomWindow(ActEdt, DrwExt.MinPoint, DrwExt.MaxPoint, 0.05F)
            End If
            SetStatus(ActEdt, "Committing Transaction") : DoEvents()
            Tctn.Commit() : SetStatus(ActEdt, "") : DoEvents()
        End Using
        EchoString(ActEdt, "DS> Drawing Geometry ... " & Now.Subtract(StrDat).TotalSeconds.ToString("0.0000 Seconds"), True)
        DoEvents()
    End Sub

    ''' <summary>
    ''' Asks for a direction by keyword and returns it in radians as a math angle, where North gives
    ''' PI/2. The result is NaN if the keyword prompt is cancelled or the chosen sub-prompt does not
    ''' return OK. The chosen keyword is stored in the registry under KeyStr and becomes the default
    ''' next time, with "Insert" used when nothing is stored.
    ''' </summary>
    Public Function GetDirection(ByVal CurEdt As Editor, ByVal PmtStr As String,
                                 Optional ByVal KeyStr As String = "AngOpt") As Double
        GetDirection = Double.NaN
        Dim DirKwo As New PromptKeywordOptions(vbCrLf & "DS> " & PmtStr & ":")
        DirKwo.Keywords.Add("Azimuth") : DirKwo.Keywords.Add("Bearing") : DirKwo.Keywords.Add("Insert")
        DirKwo.Keywords.Add("Line") : DirKwo.Keywords.Add("North") : DirKwo.Keywords.Add("Points")
        DirKwo.Keywords.Default = RegGetValue("TaltaZa", "AppGenSet", KeyStr, "Insert")
        Dim DirRes As PromptResult = ActEdt.GetKeywords(DirKwo)
        If DirRes.Status = PromptStatus.OK Or DirRes.Status = PromptStatus.Keyword Then
            Select Case DirRes.StringResult
                Case "Azimuth"
                    Dim AzmPso As New PromptStringOptions(vbCrLf & "DS> Azimuth (DDD.MMSS):")
                    Dim AzmPsr As PromptResult = ActEdt.GetString(AzmPso)
                    If AzmPsr.Status = PromptStatus.OK Then
                        ' Azimuth text is read as DDD.MMSS, converted to decimal degrees, and then
                        ' converted to a math angle.
                        Dim AzmVal As Double = GenConvert.Dms2DD(AzmPsr.StringResult)
                        GetDirection = Azimuth2Math(AzmVal)
                    End If
                Case "Bearing"
                    Dim BrgPso As New PromptStringOptions(vbCrLf & "DS> Bearing (QDD.MMSS):")
                    Dim BrgPsr As PromptResult = ActEdt.GetString(BrgPso)
                    If BrgPsr.Status = PromptStatus.OK Then
                        Dim AzmVal As Double = GenConvert.BrgQua2Az(BrgPsr.StringResult)
                        GetDirection = Azimuth2Math(AzmVal)
                    End If
                Case "Insert"
                    Dim NorPeo As New PromptEntityOptions(vbCrLf & "DS> Pick North Arrow:")
                    NorPeo.SetRejectMessage("Selection Error !!!")
                    NorPeo.AddAllowedClass(GetType(TgaExt.BlockReference), True) : NorPeo.AllowNone = False
                    Dim NorPer As PromptEntityResult = ActEdt.GetEntity(NorPeo)
                    If NorPer.Status = PromptStatus.OK Then
                        Using Trans As Transaction = ActDbs.TransactionManager.StartTransaction
                            Dim NorBrf As TgaExt.BlockReference = NorPer.ObjectId.GetObject(OpenMode.ForRead)
                            ' The north arrow's block rotation is returned unchanged as the
                            ' direction.
                            GetDirection = NorBrf.Rotation : Trans.Commit()
                        End Using
                    End If
                Case "Line"
                    Dim LinPeo As New PromptEntityOptions(vbLf & "DS> Select Linear Segment:")
                    LinPeo.SetRejectMessage(vbLf & "DS> Selection Error !")
                    Dim LinPer As PromptEntityResult = ActEdt.GetEntity(LinPeo)
                    If LinPer.Status = PromptStatus.OK Then
                        ' The pick is snapped to the nearest point on the entity. The midpoint and
                        ' endpoint snaps are then taken from that spot, so the angle runs from the
                        ' segment midpoint toward the endpoint found from the pick, and picking
                        ' the other half reverses it.
                        Dim EndPnt As Point3d = ActEdt.GetOsnap(LinPer.PickedPoint, "_nea", True)
                        Dim MidPnt As Point3d = ActEdt.GetOsnap(EndPnt, "_mid", True)
                        Dim BegPnt As Point3d = ActEdt.GetOsnap(EndPnt, "_end", True)
                        GetDirection = AngleMath(MidPnt, BegPnt)
                    End If
                Case "North"
                    GetDirection = DivideBy(Math.PI, 2)
                Case "Points"
                    Using CurTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
                        ' The second pick receives the first point, and the angle runs from the
                        ' first point to the second.
                        Dim BasPtr As Points.PickPoint = Points.SelectPoint("DS> First Point:", New Point3d)
                        If BasPtr.ValPik Then
                            Dim EndPtr As Points.PickPoint = Points.SelectPoint("DS> Second Point:", BasPtr.PntLoc)
                            If EndPtr.ValPik Then
                                GetDirection = AngleMath(BasPtr.PntLoc, EndPtr.PntLoc)
                            End If
                        End If
                        CurTrn.Commit()
                    End Using
            End Select
            ' The keyword is saved and the result echoed even when the sub-prompt failed, in which
            ' case the echo shows NaN.
            RegPutValue("TaltaZa", "AppGenSet", KeyStr, DirRes.StringResult)
            EchoString(ActEdt, String.Format("DS> Direction [{0}r], AZI:[{1}], BRG:[{2}]",
                                             GetDirection.ToString("N6"), FmtDmsAng(Math2Azimuth(GetDirection), 0),
                                             FmtBearing(Math2Azimuth(GetDirection), 0, 0)), True)
        End If
    End Function

    ''' <summary>
    ''' Prompts for a slope held in percent through SlpVal. The prompt shows the current value as
    ''' degrees, percent and a ratio. For 50%, that is atan(0.5) ≈ 26.565°, then 50%, then 100/50 =
    ''' 2, shown as "2:1". It returns True and updates SlpVal only when the prompt returns OK, and
    ''' otherwise leaves SlpVal unchanged.
    ''' </summary>
    Public Function GetSlope(ByVal CurEdt As Editor, ByVal PmtStr As String,
                             ByRef SlpVal As Double) As Boolean
        GetSlope = False : Dim PmtMsg As String = ""
        Dim ValDeg As Double = ToDegrees(Math.Atan(SlpVal.DivideBy(100)))
        PmtMsg &= ValDeg.ToString & "°, " : PmtMsg &= SlpVal.ToString & "%, "
        Dim RisDes As Double = DivideBy(1, SlpVal).MultiplyBy(100) : PmtMsg &= RisDes.ToString & ":1"
        Dim SlpPmt As New PromptStringOptions(vbCrLf & "DS> " & PmtStr & " (" & PmtMsg & "):")
        SlpPmt.DefaultValue = SlpVal.ToString : SlpPmt.UseDefaultValue = True
        Dim SlpRes As PromptResult = ActEdt.GetString(SlpPmt)
        If SlpRes.Status = PromptStatus.OK Then
            ' Input with ° is taken as degrees, so "45°" becomes tan(45°)*100 = 100%.
            If SlpRes.StringResult.Contains("°") Then
                SlpVal = Math.Tan(Deg2Rad(SlpRes.StringResult.Replace("°", "").ToDouble)) * 100.0
            ElseIf SlpRes.StringResult.Contains(":") Then
                Dim RzxLst As New List(Of String)(SlpRes.StringResult.Split(":"c))
                ' Ratio input is run:rise, so the second part divided by the first gives the
                ' percentage. "2:1" gives 1/2*100 = 50%, matching how the prompt displays it.
                SlpVal = RzxLst(1).ToDouble / RzxLst(0).ToDouble * 100.0
            ElseIf SlpRes.StringResult.Contains("%") Then
                SlpVal = SlpRes.StringResult.Replace("%", "").ToDouble
            Else
                SlpVal = SlpRes.StringResult.ToDouble
            End If
            GetSlope = True
        End If
    End Function

    ''' <summary>
    ''' Builds the world-file path next to an image by keeping the first and last extension letters
    ''' and appending "w". For example, "map.tif" gives ".t" + "f" + "w" = "map.tfw". The extension
    ''' must have at least four characters including the dot.
    ''' </summary>
    Public Function WorldFileName(ByVal ImgFil As String) As String
        Dim FilExt As String = IO.Path.GetExtension(ImgFil), JPGFil As String = ImgFil.Replace(FilExt, "")
        Dim WldExt As String = FilExt.Substring(0, 2) & FilExt.Substring(3, 1) : Dim WldNam As String =
                                ImgFil.Replace(FilExt, "") & WldExt.ToLower & "w" : Return WldNam
    End Function

    ''' <summary>
    ''' Returns the image's source file name and six world-file values taken from its pixel-to-model
    ''' transform. The order is X-axis X, X-axis Y, Y-axis X, Y-axis Y, origin X, origin Y, the same
    ''' order WorldFileWrite puts on its six lines.
    ''' </summary>
    Public Function WorldFileParms(ByVal RefOid As ObjectId) As Tuple(Of String, List(Of Double))
        Dim WldLst As New List(Of Double), RifDbj As RasterImage = RefOid.GetObject(OpenMode.ForRead)
        Dim RifDef As RasterImageDef = RifDbj.ImageDefId.GetObject(OpenMode.ForRead, True), FilNam As String =
                RifDef.SourceFileName, Coo3DO As CoordinateSystem3d = RifDbj.PixelToModelTransform.CoordinateSystem3d
        WldLst.Add(Coo3DO.Xaxis.X) : WldLst.Add(Coo3DO.Xaxis.Y) : WldLst.Add(Coo3DO.Yaxis.X)
        WldLst.Add(Coo3DO.Yaxis.Y) : WldLst.Add(Coo3DO.Origin.X) : WldLst.Add(Coo3DO.Origin.Y)
        Return Tuple.Create(FilNam, WldLst)
    End Function

    ''' <summary>
    ''' Reads six world-file values for an image. It first looks for a sidecar file named as in
    ''' WorldFileName. If that file does not exist, it falls back to properties embedded in the
    ''' image. It returns an empty list when the sidecar has fewer than six lines or when the image
    ''' lacks property 33922.
    ''' </summary>
    Public Function WorldFileRead(ByVal ImgFil As String) As List(Of Double)
        Dim WldLst As New List(Of Double), JPGFil As String, FilExt As String = IO.Path.GetExtension(ImgFil)
        JPGFil = ImgFil.Replace(FilExt, "") : Dim WldExt As String = FilExt.Substring(0, 2) & FilExt.Substring(3, 1)
        Dim WldNam As String = ImgFil.Replace(FilExt, "") & WldExt.ToLower & "w"
        If IO.File.Exists(WldNam) Then
            Dim WldTxt As New List(Of String), TotTxt As String = IO.File.ReadAllText(WldNam)
            ' CRLF text is split on CR and LF-only text on LF. Text with neither separator adds
            ' nothing, so the result stays empty.
            If TotTxt.Contains(vbCrLf) Then
                WldTxt.AddRange(TotTxt.Split(vbCr))
            ElseIf TotTxt.Contains(vbLf) Then
                WldTxt.AddRange(TotTxt.Split(vbLf))
            End If
            If WldTxt.Count >= 6 Then
                For Itr As Integer = 0 To 5
                    WldLst.Add(WldTxt(Itr).ToDouble)
                Next Itr
            End If
        Else
            Using MemStr As New IO.FileStream(ImgFil, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                Using RtrBit As Bitmap = Image.FromStream(MemStr)
                    For Each ItmCol As Imaging.PropertyItem In RtrBit.PropertyItems
                        If ItmCol.Id = 33922 Then
                            Dim Rx3Lst As List(Of Double) = RtrBit.GetPropertyItem(33922).ToDoubleList
                            Dim ScaX As Double = 0.0 + RtrBit.GetPropertyItem(33550).ToDouble(0)
                            ' The Y scale is negated, so values increase upward while image rows
                            ' run downward.
                            Dim ScaY As Double = 0.0 - RtrBit.GetPropertyItem(33550).ToDouble(8)
                            Dim MinX As Double = Rx3Lst(3) : Dim MinY As Double = Rx3Lst(4)
                            WldLst.Add(ScaX) : WldLst.Add(0.0) : WldLst.Add(0.0) : WldLst.Add(ScaY)
                            ' The origin is moved half a pixel in from MinX and MinY. With a scale
                            ' of 0.5 and MinX 1000, the X origin becomes 1000.25.
                            WldLst.Add(MinX + ScaX.MultiplyBy(0.5)) : WldLst.Add(MinY + ScaY.MultiplyBy(0.5))
                            Exit For
                        End If
                    Next ItmCol
                    MemStr.Close()
                End Using
            End Using
        End If
        Return WldLst
    End Function

    ''' <summary>
    ''' Writes the first six values of WldLst, one per line with sixteen decimals, replacing any
    ''' existing file. The list must have at least six entries.
    ''' </summary>
    Public Sub WorldFileWrite(ByVal FilNam As String, ByVal WldLst As List(Of Double))
        Using FilStr As New IO.StreamWriter(FilNam, False, System.Text.Encoding.Default)
            For Power As Integer = 0 To 5
                FilStr.WriteLine(WldLst(Power).ToString("f16")) : Next Power
            FilStr.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the InsUnits value exposed through ActEdt.
    ''' </summary>
    Public Function DrawingUnits() As Integer
        Dim DwgUni As Integer = 0 : DwgUni = ActEdt.InsUnits
        Return DwgUni
    End Function

    ''' <summary>
    ''' Classifies a file by its extension against the import filter lists, in priority order CLD,
    ''' GRD, then TIN. It returns an empty string when no list matches.
    ''' </summary>
    Public Function ImportType(ByVal FilNam As String) As String
        Dim ImpTyp As String = "", PthExt As String = IO.Path.GetExtension(FilNam).ToUpper
        If ExtContains(CldImportFilters, IO.Path.GetExtension(FilNam)) Then
            ImpTyp = "CLD"
        ElseIf ExtContains(GrdImportFilters, IO.Path.GetExtension(FilNam)) Then
            ImpTyp = "GRD"
        ElseIf ExtContains(TinImportFilters, IO.Path.GetExtension(FilNam)) Then
            ImpTyp = "TIN"
        End If
        Return ImpTyp
    End Function

    ''' <summary>
    ''' Applies the same priority order against the export filter lists, and returns an empty string
    ''' for an unrecognised extension.
    ''' </summary>
    Public Function ExportType(ByVal FilNam As String) As String
        Dim ExpTyp As String = "", PthExt As String = IO.Path.GetExtension(FilNam).ToUpper
        If ExtContains(CldExportFilters, IO.Path.GetExtension(FilNam)) Then
            ExpTyp = "CLD"
        ElseIf ExtContains(GrdExportFilters, IO.Path.GetExtension(FilNam)) Then
            ExpTyp = "GRD"
        ElseIf ExtContains(TinExportFilters, IO.Path.GetExtension(FilNam)) Then
            ExpTyp = "TIN"
        End If
        Return ExpTyp
    End Function

End Module
