Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' LandXML points (CgPoints), surfaces (TIN faces) and alignments (CoordGeom lines and curves) in
''' and out of the drawing, with the file's coordinate system (its CoordinateSystem epsgCode, else
''' the system typed) transformed to and from the drawing's. Imported surfaces become surface
''' blocks of their name, alignments polylines carrying ALINAM and BEGSTA.
''' </summary>
Public Class PrjLandXmlFile

    ''' <summary>
    ''' Registry section for the last file used.
    ''' </summary>
    Private Const CmdNam As String = "PrjXmlFil"
    ''' <summary>
    ''' Namespace for everything written on export; import instead binds to whatever namespace the
    ''' file's root element uses.
    ''' </summary>
    Private Const LxmNsp As String = "http://www.landxml.org/schema/LandXML-1.2"
    Private ReadOnly InvCul As CultureInfo = CultureInfo.InvariantCulture

    Private Sub PrjLandXmlFile_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        XmlFil.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "XmlFil", "")
        ' Prefilled with the drawing's system when it has one. A blank field means no transform
        ' unless the file carries a usable EPSG code.
        XmlSys.Text = If(SystemAssigned(), DwgCodeGet(), "")
        IncPnt.Checked = True : IncSur.Checked = True : IncAli.Checked = True
    End Sub

    Private Sub SysSel_Click(sender As Object, e As EventArgs) Handles SysSel.Click
        XmlSys.Text = Project.SelectSystem(XmlSys.Text)
    End Sub

    ''' <summary>Between the file's system and the drawing's; the same system (or none) leaves points as they are</summary>
    Private Function Convert(PntLst As List(Of Point3d), SrcSys As String, TarSys As String) As List(Of Point3d)
        ' With either side blank, the same list comes back untouched.
        If GenStrings.IsInvalid(SrcSys) OrElse GenStrings.IsInvalid(TarSys) Then Return PntLst
        ' Callers pair the result with their input by index, so order and count must match the
        ' input.
        Return Project.TransformPoints(SrcSys, TarSys, PntLst)
    End Function

    Private Function NezPoint(NezTxt As String) As Point3d
        ' LandXML gives northing, easting, then an optional elevation. "5000 2000 10" becomes X
        ' 2000, Y 5000, Z 10, and a missing elevation becomes 0. Bad number text throws.
        Dim CrdLst As Double() = NezTxt.Split(New Char() {" "c, vbTab, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Select(Function(CrdTxt) Double.Parse(CrdTxt, InvCul)).ToArray
        Return New Point3d(CrdLst(1), CrdLst(0), If(CrdLst.Length > 2, CrdLst(2), 0))
    End Function

    Private Function NezText(CurPnt As Point3d) As String
        ' The reverse of NezPoint: Y, X, Z, written in the invariant culture.
        Return String.Join(" ", {CurPnt.Y, CurPnt.X, CurPnt.Z}.Select(Function(CrdVal) CrdVal.ToString(InvCul)))
    End Function

    Private Sub BtnImp_Click(sender As Object, e As EventArgs) Handles BtnImp.Click
        If Not File.Exists(XmlFil.Text) Then
            EchoString(ActEdt, "DS> File Not Found: " & XmlFil.Text, True)
            Exit Sub
        End If
        Dim XmlDoc As New XmlDocument
        XmlDoc.Load(XmlFil.Text)
        Dim XmlNsm As New XmlNamespaceManager(XmlDoc.NameTable)
        ' The prefix "x" is bound to the root's own namespace, so the XPath queries below match
        ' the file's elements whatever namespace it declares.
        XmlNsm.AddNamespace("x", XmlDoc.DocumentElement.NamespaceURI)
        ' * The file's own system first
        Dim SysElm As XmlElement = XmlDoc.SelectSingleNode("//x:CoordinateSystem", XmlNsm)
        Dim SrcSys As String = XmlSys.Text.Trim
        ' An EPSG code the catalogue can match overrides the typed system. An unmatched code, or
        ' none, keeps the typed text.
        If SysElm IsNot Nothing AndAlso GenStrings.IsValid(SysElm.GetAttribute("epsgCode")) Then
            Dim EpsSys As String = Project.FindAliasFromEpsg(GenStrings.ToInteger(SysElm.GetAttribute("epsgCode")))
            If GenStrings.IsValid(EpsSys) Then SrcSys = EpsSys
        End If
        Dim DwgSys As String = DwgCodeGet(), PntCnt As Integer = 0, SurCnt As Integer = 0, AliCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            If IncPnt.Checked Then
                Dim PntLst As New List(Of SurveyPoint)
                For Each PntElm As XmlElement In XmlDoc.SelectNodes("//x:CgPoints/x:CgPoint", XmlNsm)
                    ' Each CgPoint gives name, description and its northing-easting-elevation
                    ' text.
                    PntLst.Add(New SurveyPoint With {.Point = PntElm.GetAttribute("name"), .RawDescription = PntElm.GetAttribute("desc"), .Location = NezPoint(PntElm.InnerText)})
                Next
                ' All locations are transformed in one call and written back by index.
                Dim NewLoc As List(Of Point3d) = Convert(PntLst.Select(Function(SurPnt) SurPnt.Location).ToList, SrcSys, DwgSys)
                For PntIdx As Integer = 0 To PntLst.Count - 1
                    PntLst(PntIdx).Location = NewLoc(PntIdx)
                Next
                ' The reported count is the size of the list Add returns, not necessarily the
                ' number of points read.
                PntCnt = Points.Add(PntLst, True, "").Count
            End If
            If IncSur.Checked Then
                For Each SurElm As XmlElement In XmlDoc.SelectNodes("//x:Surfaces/x:Surface", XmlNsm)
                    ' Ids map to transformed locations, so faces can refer to their corners by id.
                    ' A repeated id keeps the last location given.
                    Dim PntDic As New Dictionary(Of String, Point3d)
                    Dim IdsLst As New List(Of String), LocLst As New List(Of Point3d)
                    For Each PntElm As XmlElement In SurElm.SelectNodes(".//x:Pnts/x:P", XmlNsm)
                        IdsLst.Add(PntElm.GetAttribute("id")) : LocLst.Add(NezPoint(PntElm.InnerText))
                    Next
                    LocLst = Convert(LocLst, SrcSys, DwgSys)
                    For PntIdx As Integer = 0 To IdsLst.Count - 1
                        PntDic(IdsLst(PntIdx)) = LocLst(PntIdx)
                    Next
                    Dim SurNam As String = SurElm.GetAttribute("name")
                    ' The block is named after the surface and marked as a surface block through
                    ' its Comments.
                    Dim SurBtr As BlockTableRecord = SupExtDatabase.BlockAdd(ActDbs, SurNam).GetObject(OpenMode.ForWrite)
                    SurBtr.Comments = AppSurBlk
                    For Each FacElm As XmlElement In SurElm.SelectNodes(".//x:Faces/x:F", XmlNsm)
                        Dim FacIds As String() = FacElm.InnerText.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                        ' Faces with fewer than three ids, or naming an id not in Pnts, are
                        ' skipped. Only the first three ids are used.
                        If FacIds.Length < 3 OrElse Not FacIds.Take(3).All(Function(FacId) PntDic.ContainsKey(FacId)) Then Continue For
                        ' The fourth corner repeats the third, which makes a triangular face.
                        SupExtBlockRec.AddFace(SurBtr, PntDic(FacIds(0)), PntDic(FacIds(1)), PntDic(FacIds(2)), PntDic(FacIds(2)))
                    Next
                    ' Inserted at the origin at scale 1 and no rotation, because the vertices are
                    ' already in drawing coordinates.
                    SupExtBlockRec.AddInsert(ActSpc, SurBtr, Point3d.Origin, 1.0, 0.0, Nothing)
                    SurCnt += 1
                Next
            End If
            If IncAli.Checked Then
                For Each AliElm As XmlElement In XmlDoc.SelectNodes("//x:Alignments/x:Alignment", XmlNsm)
                    ' * Each element's start, then the last end; a curve's bulge from its centre and turn
                    Dim VtxLst As New List(Of Point3d), BulLst As New List(Of Double)
                    ' Every child is read for Start and End; only a Curve also reads Center.
                    For Each GeoElm As XmlElement In AliElm.SelectNodes("x:CoordGeom/*", XmlNsm)
                        ' * Into the drawing system first, where the arc's angles hold
                        Dim SegPts As New List(Of Point3d) From {NezPoint(GeoElm.SelectSingleNode("x:Start", XmlNsm).InnerText), NezPoint(GeoElm.SelectSingleNode("x:End", XmlNsm).InnerText)}
                        If GeoElm.LocalName = "Curve" Then SegPts.Add(NezPoint(GeoElm.SelectSingleNode("x:Center", XmlNsm).InnerText))
                        SegPts = Convert(SegPts, SrcSys, DwgSys)
                        Dim BegPnt As Point3d = SegPts(0), EndPnt As Point3d = SegPts(1)
                        Dim BulVal As Double = 0
                        If GeoElm.LocalName = "Curve" Then
                            Dim CenPnt As Point3d = SegPts(2)
                            ' The sweep is the end's angle minus the start's, both measured from
                            ' the centre. For centre (0,0), start (1,0) and end (0,1), it is π/2.
                            Dim SwpAng As Double = Math.Atan2(EndPnt.Y - CenPnt.Y, EndPnt.X - CenPnt.X) - Math.Atan2(BegPnt.Y - CenPnt.Y, BegPnt.X - CenPnt.X)
                            ' The turn direction fixes the sign: cw forces a negative sweep and
                            ' ccw a positive one. The π/2 example turned cw becomes -3π/2.
                            If GeoElm.GetAttribute("rot") = "cw" Then
                                If SwpAng > 0 Then SwpAng -= 2 * Math.PI
                            ElseIf SwpAng < 0 Then
                                SwpAng += 2 * Math.PI
                            End If
                            ' Bulge is tan(sweep/4): π/2 gives 0.4142 and -3π/2 gives -2.4142; a
                            ' Line keeps 0.
                            BulVal = Math.Tan(SwpAng / 4)
                        End If
                        ' Only the first element adds its start; each later element adds just its
                        ' end after the previous vertex.
                        If VtxLst.Count = 0 Then VtxLst.Add(BegPnt)
                        ' BulLst(i) belongs to the segment from vertex i to vertex i + 1.
                        VtxLst.Add(EndPnt) : BulLst.Add(BulVal)
                    Next
                    ' An alignment with no geometry makes no polyline.
                    If VtxLst.Count < 2 Then Continue For
                    ' The last vertex gets bulge 0, so there is one bulge per vertex.
                    BulLst.Add(0)
                    Dim AliPly As Polyline = SupExtBlockRec.AddLwPolyline(ActSpc, VtxLst, BulLst)
                    ' Extended data under DSMW_XDATA: ALINAM always, BEGSTA only when staStart is
                    ' given, kept as the file's text.
                    Dim XdaDic As New Dictionary(Of String, String) From {{"ALINAM", AliElm.GetAttribute("name")}}
                    If GenStrings.IsValid(AliElm.GetAttribute("staStart")) Then XdaDic("BEGSTA") = AliElm.GetAttribute("staStart")
                    SupExtEntity.SetExtended(AliPly, XdaDic, "DSMW_XDATA")
                    AliCnt += 1
                Next
            End If
            ActTrn.Commit()
        End Using
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "XmlFil", XmlFil.Text)
        ' The report names the source system only when one was used.
        EchoString(ActEdt, "DS> (" & PntCnt & ") Points, (" & SurCnt & ") Surfaces, (" & AliCnt & ") Alignments Imported" & If(GenStrings.IsValid(SrcSys), ", " & SrcSys, ""), True)
    End Sub

    Private Sub BtnExp_Click(sender As Object, e As EventArgs) Handles BtnExp.Click
        If GenStrings.IsInvalid(XmlFil.Text) Then
            EchoString(ActEdt, "DS> No File Named!", True)
            Exit Sub
        End If
        Dim TarSys As String = XmlSys.Text.Trim
        ' A blank target means the drawing coordinates are written as they are. A non-blank one
        ' must be in the catalogue.
        If GenStrings.IsValid(TarSys) AndAlso Not Project.SystemDetails(TarSys).ValRes Then
            EchoString(ActEdt, "DS> Unknown System: " & TarSys, True)
            Exit Sub
        End If
        Dim DwgSys As String = DwgCodeGet(), PntCnt As Integer = 0, SurCnt As Integer = 0, AliCnt As Integer = 0
        Dim XmlDoc As New XmlDocument
        XmlDoc.AppendChild(XmlDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
        Dim RooElm As XmlElement = XmlDoc.AppendChild(XmlDoc.CreateElement("LandXML", LxmNsp))
        RooElm.SetAttribute("version", "1.2")
        ' The date attribute is today's date in ISO form.
        RooElm.SetAttribute("date", Now.ToString("yyyy-MM-dd"))
        If GenStrings.IsValid(TarSys) Then
            Dim SysElm As XmlElement = RooElm.AppendChild(XmlDoc.CreateElement("CoordinateSystem", LxmNsp))
            SysElm.SetAttribute("name", TarSys)
            ' The EPSG number written is whatever FindEpsgFromAlias returns for the alias.
            SysElm.SetAttribute("epsgCode", Project.FindEpsgFromAlias(TarSys).ToString)
        End If
        ' The drawing is only read here, so the transaction is left uncommitted.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            If IncPnt.Checked Then
                Dim PntLst As List(Of SurveyPoint) = Points.GetAll()
                ' Points go out in the order GetAll returns them, transformed in one call and
                ' paired back by index.
                Dim NewLoc As List(Of Point3d) = Convert(PntLst.Select(Function(SurPnt) SurPnt.Location).ToList, DwgSys, TarSys)
                Dim PtsElm As XmlElement = RooElm.AppendChild(XmlDoc.CreateElement("CgPoints", LxmNsp))
                For PntIdx As Integer = 0 To PntLst.Count - 1
                    Dim PntElm As XmlElement = PtsElm.AppendChild(XmlDoc.CreateElement("CgPoint", LxmNsp))
                    PntElm.SetAttribute("name", PntLst(PntIdx).Point)
                    PntElm.SetAttribute("desc", PntLst(PntIdx).RawDescription)
                    PntElm.InnerText = NezText(NewLoc(PntIdx))
                    PntCnt += 1
                Next
            End If
            If IncSur.Checked Then
                Dim SursEl As XmlElement = RooElm.AppendChild(XmlDoc.CreateElement("Surfaces", LxmNsp))
                For Each SurNam As String In Surfaces.GetNameDict.Keys
                    Dim SurElm As XmlElement = SursEl.AppendChild(XmlDoc.CreateElement("Surface", LxmNsp))
                    SurElm.SetAttribute("name", SurNam)
                    Dim DefElm As XmlElement = SurElm.AppendChild(XmlDoc.CreateElement("Definition", LxmNsp))
                    DefElm.SetAttribute("surfType", "TIN")
                    Dim PtsElm As XmlElement = DefElm.AppendChild(XmlDoc.CreateElement("Pnts", LxmNsp))
                    Dim FacElm As XmlElement = DefElm.AppendChild(XmlDoc.CreateElement("Faces", LxmNsp))
                    Dim TriLst As List(Of Triangle) = Surfaces.Triangles(SurNam)
                    Dim VtxLst As New List(Of Point3d)
                    For Each CurTri As Triangle In TriLst
                        ' Each triangle's corners are listed separately, so a corner shared by
                        ' several triangles is written once per triangle.
                        VtxLst.AddRange({CurTri.PointA, CurTri.PointB, CurTri.PointC})
                    Next
                    VtxLst = Convert(VtxLst, DwgSys, TarSys)
                    For VtxIdx As Integer = 0 To VtxLst.Count - 1
                        Dim PntElm As XmlElement = PtsElm.AppendChild(XmlDoc.CreateElement("P", LxmNsp))
                        ' Ids run from 1 in list order, which is what the face numbers below rely
                        ' on.
                        PntElm.SetAttribute("id", (VtxIdx + 1).ToString)
                        PntElm.InnerText = NezText(VtxLst(VtxIdx))
                    Next
                    For TriIdx As Integer = 0 To TriLst.Count - 1
                        ' Triangle i uses ids 3i+1 to 3i+3; triangle 2 gives "7 8 9".
                        FacElm.AppendChild(XmlDoc.CreateElement("F", LxmNsp)).InnerText = (TriIdx * 3 + 1) & " " & (TriIdx * 3 + 2) & " " & (TriIdx * 3 + 3)
                    Next
                    SurCnt += 1
                Next
            End If
            If IncAli.Checked Then
                Dim AlisEl As XmlElement = RooElm.AppendChild(XmlDoc.CreateElement("Alignments", LxmNsp))
                For Each AliNam As String In Alignments.GetList()
                    Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliNam)
                    Dim AliPly As Polyline = TryCast(AliInf.HorOid.GetObject(OpenMode.ForRead), Polyline)
                    ' An alignment whose horizontal object is not a polyline is left out.
                    If AliPly Is Nothing Then Continue For
                    Dim AliElm As XmlElement = AlisEl.AppendChild(XmlDoc.CreateElement("Alignment", LxmNsp))
                    AliElm.SetAttribute("name", AliNam)
                    AliElm.SetAttribute("staStart", AliInf.BegSta.ToString(InvCul))
                    AliElm.SetAttribute("length", AliPly.Length.ToString(InvCul))
                    Dim GeoElm As XmlElement = AliElm.AppendChild(XmlDoc.CreateElement("CoordGeom", LxmNsp))
                    ' A closed polyline has one more segment, from its last vertex back to the
                    ' first.
                    Dim SegCnt As Integer = If(AliPly.Closed, AliPly.NumberOfVertices, AliPly.NumberOfVertices - 1)
                    For SegIdx As Integer = 0 To SegCnt - 1
                        Dim BulVal As Double = AliPly.GetBulgeAt(SegIdx)
                        ' The Mod wraps the closing segment's end back to vertex 0.
                        Dim SegPts As New List(Of Point3d) From {AliPly.GetPoint3dAt(SegIdx), AliPly.GetPoint3dAt((SegIdx + 1) Mod AliPly.NumberOfVertices)}
                        ' * An arc segment also gives its centre, off the chord's middle to the left for a positive bulge
                        If BulVal <> 0 Then
                            Dim CrdVec As Vector3d = SegPts(0).GetVectorTo(SegPts(1))
                            Dim LftVec As New Vector3d(-CrdVec.Y, CrdVec.X, 0)
                            ' The centre is the chord's midpoint plus the left normal (as long as
                            ' the chord) times (1 - b²) / (4b). Start (1,0), end (0,1) and b
                            ' 0.4142 give factor 0.5 and centre (0,0); b = 1 puts the centre on
                            ' the midpoint.
                            SegPts.Add(SegPts(0) + CrdVec / 2 + LftVec * (1 - BulVal * BulVal) / (4 * BulVal))
                        End If
                        ' The centre is transformed together with the ends in the same call.
                        SegPts = Convert(SegPts, DwgSys, TarSys)
                        Dim SegElm As XmlElement = GeoElm.AppendChild(XmlDoc.CreateElement(If(BulVal = 0, "Line", "Curve"), LxmNsp))
                        ' A positive bulge turns counter-clockwise, so it is written as "ccw"; a
                        ' negative one as "cw".
                        If BulVal <> 0 Then SegElm.SetAttribute("rot", If(BulVal > 0, "ccw", "cw"))
                        SegElm.AppendChild(XmlDoc.CreateElement("Start", LxmNsp)).InnerText = NezText(SegPts(0))
                        If BulVal <> 0 Then SegElm.AppendChild(XmlDoc.CreateElement("Center", LxmNsp)).InnerText = NezText(SegPts(2))
                        ' Children are written as Start, Center, End; the import reads them by
                        ' name, so order does not matter to it.
                        SegElm.AppendChild(XmlDoc.CreateElement("End", LxmNsp)).InnerText = NezText(SegPts(1))
                    Next
                    AliCnt += 1
                Next
            End If
        End Using
        ' An existing file of that name is replaced.
        XmlDoc.Save(XmlFil.Text)
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "XmlFil", XmlFil.Text)
        EchoString(ActEdt, "DS> (" & PntCnt & ") Points, (" & SurCnt & ") Surfaces, (" & AliCnt & ") Alignments Exported", True)
    End Sub

End Class
