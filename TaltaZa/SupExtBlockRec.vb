Imports System.Runtime.CompilerServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Block table record helpers: adding entities (each added to the top transaction) and emptying
''' or counting contents.
''' </summary>
Public Module SupExtBlockRec

    ''' <summary>Append an entity to a block record and to the database's top transaction</summary>
    Private Function Append(CurBtr As BlockTableRecord, NewEnt As Entity) As ObjectId
        NewEnt.SetDatabaseDefaults(CurBtr.Database)
        Append = CurBtr.AppendEntity(NewEnt)
        CurBtr.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(NewEnt, True)
    End Function

    ''' <summary>Erase the entities of a block record whose type name is listed (Nothing = all)</summary>
    Public Sub EmptyContents(CurBtr As BlockTableRecord, TypLst As List(Of String))
        Dim EntLst As New List(Of ObjectId)
        For Each EntOid As ObjectId In CurBtr
            EntLst.Add(EntOid)
        Next
        For Each EntOid As ObjectId In EntLst
            Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
            If TypLst Is Nothing OrElse TypLst.Contains(CurEnt.GetType.Name) Then
                CurEnt.UpgradeOpen()
                CurEnt.Erase()
            End If
        Next
    End Sub

    ''' <summary>Add a line between two points</summary>
    Public Function AddLine(CurBtr As BlockTableRecord, BegPnt As Point3d, EndPnt As Point3d) As ObjectId
        Return Append(CurBtr, New Line(BegPnt, EndPnt))
    End Function

    ''' <summary>Add a flat line from X1,Y1 to X2,Y2</summary>
    Public Function AddLine(CurBtr As BlockTableRecord, BegX As Double, BegY As Double, EndX As Double, EndY As Double) As ObjectId
        Return AddLine(CurBtr, New Point3d(BegX, BegY, 0), New Point3d(EndX, EndY, 0))
    End Function

    ''' <summary>Add a circle</summary>
    Public Function AddCircle(CurBtr As BlockTableRecord, CenPnt As Point3d, CirRad As Double) As ObjectId
        Return Append(CurBtr, New Circle(CenPnt, Vector3d.ZAxis, CirRad))
    End Function

    ''' <summary>Add an arc, angles in radians</summary>
    Public Function AddArc(CurBtr As BlockTableRecord, CenPnt As Point3d, ArcRad As Double, BegAng As Double, EndAng As Double) As Arc
        Dim NewArc As New Arc(CenPnt, ArcRad, BegAng, EndAng)
        Append(CurBtr, NewArc)
        Return NewArc
    End Function

    ''' <summary>Add MText at a point with a rotation (radians) and attachment</summary>
    Public Function AddMtext(CurBtr As BlockTableRecord, InsPnt As Point3d, TxtRot As Double, AttPnt As AttachmentPoint, TxtStr As String) As ObjectId
        Dim NewMtx As New MText
        NewMtx.Location = InsPnt
        NewMtx.Rotation = TxtRot
        NewMtx.Attachment = AttPnt
        NewMtx.Contents = TxtStr
        Return Append(CurBtr, NewMtx)
    End Function

    ''' <summary>Add a lightweight polyline through points (flat at the first point's Z)</summary>
    <Extension>
    Public Function AddLwPolyline(CurBtr As BlockTableRecord, PntLst As List(Of Point3d), BulLst As List(Of Double)) As Polyline
        Dim NewPln As New Polyline
        For PntIdx As Integer = 0 To PntLst.Count - 1
            Dim CurBul As Double = If(BulLst IsNot Nothing AndAlso PntIdx < BulLst.Count, BulLst(PntIdx), 0)
            NewPln.AddVertexAt(PntIdx, SupExtPoint3d.To2D(PntLst(PntIdx)), CurBul, 0, 0)
        Next
        If PntLst.Count > 0 Then NewPln.Elevation = PntLst(0).Z
        Append(CurBtr, NewPln)
        Return NewPln
    End Function

    ''' <summary>Add a 3D polyline through points</summary>
    Public Function Add3dPolyline(CurBtr As BlockTableRecord, PntLst As List(Of Point3d)) As Polyline3d
        Dim NewPl3 As New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(PntLst), False)
        Append(CurBtr, NewPl3)
        Return NewPl3
    End Function

    ''' <summary>Add a 3D face through four corners</summary>
    Public Function AddFace(CurBtr As BlockTableRecord, OnePnt As Point3d, TwoPnt As Point3d, ThrPnt As Point3d, FouPnt As Point3d) As Face
        Dim NewFac As New Face(OnePnt, TwoPnt, ThrPnt, FouPnt, True, True, True, True)
        Append(CurBtr, NewFac)
        Return NewFac
    End Function

    ''' <summary>Return how many references of each named block a block record holds</summary>
    Public Function InsertCounts(CurBtr As BlockTableRecord) As Dictionary(Of String, Integer)
        Dim CntDic As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For Each EntOid As ObjectId In CurBtr
            Dim BlkRef As BlockReference = TryCast(EntOid.GetObject(OpenMode.ForRead), BlockReference)
            If BlkRef Is Nothing Then Continue For
            If CntDic.ContainsKey(BlkRef.Name) Then
                CntDic(BlkRef.Name) += 1
            Else
                CntDic.Add(BlkRef.Name, 1)
            End If
        Next
        Return CntDic
    End Function

    ''' <summary>Draw the entities after all others of the block record (on top)</summary>
    Public Sub MoveToTop(CurBtr As BlockTableRecord, OidLst As List(Of ObjectId))
        Dim DrwOrd As DrawOrderTable = CurBtr.DrawOrderTableId.GetObject(OpenMode.ForWrite)
        DrwOrd.MoveToTop(New ObjectIdCollection(OidLst.ToArray))
    End Sub

    ''' <summary>
    ''' Add entities to a block record from definition strings, comma separated, second field the
    ''' colour index (0 ByBlock): "LL,c,x1,y1,x2,y2" line, "LA,c,x,y,r,a1,a2" arc (degrees),
    ''' "LC,c,x,y,r" circle, "TA,c,x,y,TAG,h,BL" attribute definition (justification BL, BC, BR,
    ''' ML, MC, MR, TL, TC, TR), "WO,CI,r,a" circular wipeout with a vertex every a degrees.
    ''' </summary>
    Public Sub AddStrings(CurBtr As BlockTableRecord, DefLst As List(Of String))
        For Each DefStr As String In DefLst
            Dim DefPrt As String() = DefStr.Split(","c)
            Dim NewEnt As Entity = Nothing
            Select Case DefPrt(0).ToUpper
                Case "LL"
                    NewEnt = New Line(New Point3d(Num(DefPrt(2)), Num(DefPrt(3)), 0), New Point3d(Num(DefPrt(4)), Num(DefPrt(5)), 0))
                Case "LA"
                    NewEnt = New Arc(New Point3d(Num(DefPrt(2)), Num(DefPrt(3)), 0), Num(DefPrt(4)), Num(DefPrt(5)) * Math.PI / 180, Num(DefPrt(6)) * Math.PI / 180)
                Case "LC"
                    NewEnt = New Circle(New Point3d(Num(DefPrt(2)), Num(DefPrt(3)), 0), Vector3d.ZAxis, Num(DefPrt(4)))
                Case "TA"
                    Dim NewAtt As New AttributeDefinition
                    NewAtt.Position = New Point3d(Num(DefPrt(2)), Num(DefPrt(3)), 0)
                    NewAtt.Tag = DefPrt(4)
                    NewAtt.Prompt = DefPrt(4)
                    NewAtt.TextString = ""
                    NewAtt.Height = Num(DefPrt(5))
                    ' * Justification other than bottom-left aligns on the same point
                    Dim JusIdx As Integer = Array.IndexOf({"TL", "TC", "TR", "ML", "MC", "MR", "BL", "BC", "BR"}, DefPrt(6).ToUpper)
                    If JusIdx >= 0 AndAlso JusIdx <> 6 Then
                        NewAtt.Justify = CType(JusIdx + 1, AttachmentPoint)
                        NewAtt.AlignmentPoint = NewAtt.Position
                    End If
                    NewEnt = NewAtt
                Case "WO"
                    Dim WipPts As New Point2dCollection
                    Dim WipRad As Double = Num(DefPrt(2)), WipStp As Double = Num(DefPrt(3))
                    For WipAng As Double = 0 To 360 Step WipStp
                        WipPts.Add(New Point2d(WipRad * Math.Cos(WipAng * Math.PI / 180), WipRad * Math.Sin(WipAng * Math.PI / 180)))
                    Next
                    Dim NewWip As New Wipeout
                    NewWip.SetFrom(WipPts, Vector3d.ZAxis)
                    NewEnt = NewWip
            End Select
            If NewEnt Is Nothing Then Continue For
            Append(CurBtr, NewEnt)
            If DefPrt(0).ToUpper <> "WO" Then NewEnt.ColorIndex = CInt(Num(DefPrt(1)))
        Next
    End Sub

    ''' <summary>Number of a definition string field (invariant)</summary>
    Private Function Num(NumStr As String) As Double
        Return Double.Parse(NumStr.Trim, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Insert a block at a point with a uniform scale and a rotation in degrees; attributes get the values of their tags (or their defaults)</summary>
    Public Function AddInsert(CurBtr As BlockTableRecord, BlkRec As BlockTableRecord, InsPnt As Point3d, InsScl As Double, InsRot As Double, AtrDic As Dictionary(Of String, String)) As BlockReference
        Dim NewBrf As New BlockReference(InsPnt, BlkRec.ObjectId)
        NewBrf.ScaleFactors = New Scale3d(InsScl)
        NewBrf.Rotation = InsRot * Math.PI / 180
        Append(CurBtr, NewBrf)
        Dim CurTrn As Transaction = CurBtr.Database.TransactionManager.TopTransaction
        For Each DefOid As ObjectId In BlkRec
            Dim AttDef As AttributeDefinition = TryCast(DefOid.GetObject(OpenMode.ForRead), AttributeDefinition)
            If AttDef Is Nothing OrElse AttDef.Constant Then Continue For
            Dim NewAtr As New AttributeReference
            NewAtr.SetAttributeFromBlock(AttDef, NewBrf.BlockTransform)
            If AtrDic IsNot Nothing AndAlso AtrDic.ContainsKey(AttDef.Tag) Then NewAtr.TextString = AtrDic(AttDef.Tag)
            NewBrf.AttributeCollection.AppendAttribute(NewAtr)
            CurTrn.AddNewlyCreatedDBObject(NewAtr, True)
        Next
        Return NewBrf
    End Function

    ''' <summary>Add a multileader from an arrow point to a label point with MText content</summary>
    Public Function AddMleader(CurBtr As BlockTableRecord, ArrPnt As Point3d, LabPnt As Point3d, TxtStr As String) As ObjectId
        Dim NewMld As New MLeader
        Dim LinIdx As Integer = NewMld.AddLeaderLine(ArrPnt)
        NewMld.AddLastVertex(LinIdx, LabPnt)
        Dim NewMtx As New MText
        NewMtx.Location = LabPnt
        NewMtx.Contents = TxtStr
        NewMld.MText = NewMtx
        Return Append(CurBtr, NewMld)
    End Function

    ''' <summary>Place an image of a definition at a point, Scale units wide and as high as its pixels ask</summary>
    Public Function AddImage(CurBtr As BlockTableRecord, ImgDef As RasterImageDef, InsPnt As Point3d, ImgScl As Double) As RasterImage
        Dim ImgHgt As Double = ImgScl
        If ImgDef.Size.X > 0 Then ImgHgt = ImgScl * ImgDef.Size.Y / ImgDef.Size.X
        Return AddImage(CurBtr, ImgDef, InsPnt, ImgHgt, ImgScl)
    End Function

    ''' <summary>Place an image of a definition with its lower-left corner at a point, at a height and width</summary>
    <Extension()>
    Public Function AddImage(CurBtr As BlockTableRecord, ImgDef As RasterImageDef, InsPnt As Point3d, ImgHgt As Double, ImgWid As Double) As RasterImage
        Dim NewImg As New RasterImage
        NewImg.ImageDefId = ImgDef.ObjectId
        NewImg.Orientation = New CoordinateSystem3d(InsPnt, New Vector3d(ImgWid, 0, 0), New Vector3d(0, ImgHgt, 0))
        Append(CurBtr, NewImg)
        Return NewImg
    End Function

    ''' <summary>
    ''' Add an arc entity along a circular arc, running the same way: a clockwise arc gets the
    ''' downward normal (entity arcs run counter-clockwise about their normal), so its start and
    ''' end stay the arc's
    ''' </summary>
    Public Function AddArc(CurBtr As BlockTableRecord, CurArc As CircularArc3d) As Arc
        Dim BegAng As Double = ExtMath.AngleMath(CurArc.Center, CurArc.StartPoint)
        Dim EndAng As Double = ExtMath.AngleMath(CurArc.Center, CurArc.EndPoint)
        If ExtCircularArc.Clockwise(CurArc) Then
            ' * Seen from below, the plane's X axis points to -X, so an angle a becomes pi - a
            Dim NewArc As New Arc(CurArc.Center, -Vector3d.ZAxis, CurArc.Radius, (3 * Math.PI - BegAng) Mod (2 * Math.PI), (3 * Math.PI - EndAng) Mod (2 * Math.PI))
            Append(CurBtr, NewArc)
            Return NewArc
        End If
        Return AddArc(CurBtr, CurArc.Center, CurArc.Radius, BegAng, EndAng)
    End Function

    ''' <summary>Add a point entity</summary>
    <Extension>
    Public Function AddPoint(CurBtr As BlockTableRecord, PosPnt As Point3d) As ObjectId
        Return Append(CurBtr, New DBPoint(PosPnt))
    End Function

    ''' <summary>Add an aligned dimension between two points, its line through the second point, with a text override ("" shows the measurement)</summary>
    Public Function AddDimAli(CurBtr As BlockTableRecord, OnePnt As Point3d, TwoPnt As Point3d, DimTxt As String) As AlignedDimension
        Dim NewDim As New AlignedDimension(OnePnt, TwoPnt, TwoPnt, DimTxt, ObjectId.Null)
        Append(CurBtr, NewDim)
        Return NewDim
    End Function

    ''' <summary>Draw an entity before all others of the block record (at the bottom)</summary>
    <Extension>
    Public Sub MoveToBottom(CurBtr As BlockTableRecord, EntOid As ObjectId)
        Dim DrwOrd As DrawOrderTable = CurBtr.DrawOrderTableId.GetObject(OpenMode.ForWrite)
        DrwOrd.MoveToBottom(New ObjectIdCollection({EntOid}))
    End Sub

    ''' <summary>
    ''' Make sure the active drawing holds a block definition: when it lacks one, take it from the
    ''' drawing file of the block's name in a folder. False when the file is missing.
    ''' </summary>
    Public Function LoadFromPath(path As String, blkNam As String) As Boolean
        Dim CurDbs As Database = SupExtDatabase.ActDbs
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim BlkTbl As BlockTable = CurDbs.BlockTableId.GetObject(OpenMode.ForRead)
            If BlkTbl.Has(blkNam) Then Return True
        End Using
        Dim BlkFil As String = System.IO.Path.Combine(path, blkNam & ".dwg")
        If Not System.IO.File.Exists(BlkFil) Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Block File (" & BlkFil & ") Not Found !!!", True)
            Return False
        End If
        Using SrcDbs As New Database(False, True)
            SrcDbs.ReadDwgFile(BlkFil, System.IO.FileShare.Read, True, "")
            Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
                CurDbs.Insert(blkNam, SrcDbs, True)
                ActTrn.Commit()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>Add a light-weight polyline through points, with bulges when given (Nothing: straight)</summary>
    Public Function AddPolyline(CurBtr As BlockTableRecord, PntLst As List(Of Point3d), BulLst As List(Of Double)) As Polyline
        Return AddLwPolyline(CurBtr, PntLst, BulLst)
    End Function

End Module
