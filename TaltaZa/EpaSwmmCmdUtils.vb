Imports System.Globalization
Imports System.IO

Imports DotNetSupp

Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' EPA SWMM commands: an input file written from the drawing, as EpaSwmmImport (EpaSwmImp) and
''' NetCmdUtils.Import (PipNetImp) draw one.
''' </summary>
Public Module EpaSwmmCmdUtils

    ''' <summary>
    ''' Make an EPA SWMM input file from the drawing: pipe network structures and the markers on
    ''' EPA-SWMM-COORDINATES become nodes, network pipes and the grouped polylines on
    ''' EPA-SWMM-CONDUITS (named by their label) conduits, closed polylines carrying subcatchment
    ''' data (Name and Area) subcatchments, and the markers on EPA-SWMM-SYMBOLS rain gage symbols.
    ''' Sections are written with the ";;" column headers the import slices its fields by.
    ''' </summary>
    Public Sub MakeInput()
        SetCommandHelp(ActEdt, "")
        Dim StrDic As New Dictionary(Of String, NetStructure)
        Dim PipDic As New Dictionary(Of String, NetPipe)
        Dim VtxDic As New Dictionary(Of String, List(Of Point3d))
        Dim CatDic As New Dictionary(Of String, Dictionary(Of String, String))
        Dim GonDic As New Dictionary(Of String, List(Of Point3d))
        Dim SymDic As New Dictionary(Of String, Point3d)
        Dim ConLst As New List(Of Polyline)

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * Conduit names: the label grouped with each conduit polyline
            Dim ConNam As New Dictionary(Of ObjectId, String)
            Dim GrpDic As DBDictionary = ActDbs.GroupDictionaryId.GetObject(OpenMode.ForRead)
            For Each GrpEnt As DictionaryEntry In GrpDic
                Dim CurGrp As Group = CType(GrpEnt.Value, ObjectId).GetObject(OpenMode.ForRead)
                Dim GrpEnl As List(Of Entity) = CurGrp.GetAllEntityIds.Select(Function(EntOid) CType(EntOid.GetObject(OpenMode.ForRead), Entity)).ToList
                Dim GrpTxt As MText = GrpEnl.OfType(Of MText).FirstOrDefault
                If GrpTxt Is Nothing Then Continue For
                For Each GrpPln As Polyline In GrpEnl.OfType(Of Polyline)
                    ConNam(GrpPln.ObjectId) = GrpTxt.Contents
                Next
            Next

            ' * Everything in model space
            Dim BlkRec As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForRead)
            For Each EntOid As ObjectId In BlkRec
                Dim CurEnt As Entity = EntOid.GetObject(OpenMode.ForRead)
                If TypeOf CurEnt Is BlockReference AndAlso CurEnt.GetXDataForApplication("DSMW_UPDATE") IsNot Nothing Then
                    ' Structures carry the tag PS2 second in their DSMW_UPDATE xdata
                    If CStr(CType(CurEnt.GetXDataForApplication("DSMW_UPDATE").AsArray(1), TypedValue).Value) <> "PS2" Then Continue For
                    Dim CurStr As NetStructure = ComPipes.StructureGetInfo(CurEnt)
                    If GenStrings.IsValid(CurStr.StrNam) AndAlso Not StrDic.ContainsKey(CurStr.StrNam) Then StrDic.Add(CurStr.StrNam, CurStr)
                ElseIf TypeOf CurEnt Is Mline AndAlso CurEnt.GetXDataForApplication("DSMW_UPDATE") IsNot Nothing Then
                    Dim CurPip As NetPipe = ComPipes.PipeGetInfo(CurEnt)
                    If GenStrings.IsValid(CurPip.PipNam) AndAlso Not PipDic.ContainsKey(CurPip.PipNam) Then PipDic.Add(CurPip.PipNam, CurPip)
                ElseIf TypeOf CurEnt Is GeoPositionMarker Then
                    Dim CurMrk As GeoPositionMarker = CurEnt
                    If CurMrk.Layer.ToUpper = "EPA-SWMM-COORDINATES" AndAlso Not StrDic.ContainsKey(CurMrk.Text) Then
                        ' A marker node has its invert and rim at the marker's elevation
                        Dim NewStr As New NetStructure(CurMrk.Text)
                        NewStr.RimLoc = New Point2d(CurMrk.Position.X, CurMrk.Position.Y)
                        NewStr.SmpElv = CurMrk.Position.Z
                        NewStr.RimElv = CurMrk.Position.Z
                        StrDic.Add(NewStr.StrNam, NewStr)
                    ElseIf CurMrk.Layer.ToUpper = "EPA-SWMM-SYMBOLS" AndAlso Not SymDic.ContainsKey(CurMrk.Text) Then
                        SymDic.Add(CurMrk.Text, CurMrk.Position)
                    End If
                ElseIf TypeOf CurEnt Is Polyline Then
                    Dim CurPln As Polyline = CurEnt
                    If CurPln.Layer.ToUpper = "EPA-SWMM-CONDUITS" AndAlso ConNam.ContainsKey(EntOid) Then
                        ConLst.Add(CurPln)
                    ElseIf CurPln.Closed AndAlso CurPln.NumberOfVertices > 2 Then
                        Dim CatDat As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurPln, "DSMW_XDATA")
                        If CatDat.ContainsKey("Name") AndAlso CatDat.ContainsKey("Area") AndAlso Not CatDic.ContainsKey(CatDat("Name")) Then
                            CatDic.Add(CatDat("Name"), CatDat)
                            GonDic.Add(CatDat("Name"), PolylinePoints(CurPln))
                        End If
                    End If
                End If
            Next

            ' * Conduit polylines: end nodes where their ends lie, the vertices between kept
            For Each ConPln As Polyline In ConLst
                Dim PlnPnt As List(Of Point3d) = PolylinePoints(ConPln)
                Dim NewPip As New NetPipe(ConNam(ConPln.ObjectId))
                NewPip.BegStr = NodeAt(StrDic, PlnPnt.First)
                NewPip.EndStr = NodeAt(StrDic, PlnPnt.Last)
                If PipDic.ContainsKey(NewPip.PipNam) OrElse GenStrings.IsInvalid(NewPip.BegStr) OrElse GenStrings.IsInvalid(NewPip.EndStr) Then Continue For
                NewPip.BegPnt = StrDic(NewPip.BegStr).RimLoc
                NewPip.EndPnt = StrDic(NewPip.EndStr).RimLoc
                NewPip.BegElv = StrDic(NewPip.BegStr).SmpElv
                NewPip.EndElv = StrDic(NewPip.EndStr).SmpElv
                NewPip.TypNam = "Cylinder"
                PipDic.Add(NewPip.PipNam, NewPip)
                If PlnPnt.Count > 2 Then VtxDic.Add(NewPip.PipNam, PlnPnt.GetRange(1, PlnPnt.Count - 2))
            Next
            ActTrn.Commit()
        End Using

        If StrDic.Count = 0 AndAlso CatDic.Count = 0 Then
            EchoString(ActEdt, "DS> No Nodes, Conduits or Subcatchments Found !!!", True)
            Exit Sub
        End If

        Dim FilNam As String
        Using FilDlg As New SaveFileDialog
            FilDlg.Filter = "EPA SWMM Input File (*.inp)|*.inp"
            FilDlg.Title = "Specify Input File"
            FilDlg.FileName = Path.ChangeExtension(DwgName(ActEdt), ".inp")
            If Not FilDlg.ShowDialog = DialogResult.OK Then Exit Sub
            FilNam = FilDlg.FileName
        End Using

        ' * Nodes: an outfall by its section, or, without one, when conduits end but none start there
        Dim OutLst As New List(Of String) From {"[TITLE]", Path.GetFileNameWithoutExtension(DwgName(ActEdt)), ""}
        Dim JunRow As New List(Of String())
        Dim OufRow As New List(Of String())
        For Each CurStr As NetStructure In StrDic.Values
            Dim IsOuf As Boolean = If(GenStrings.IsValid(CurStr.StrDes), CurStr.StrDes.ToUpper = "OUTFALLS",
                                      PipDic.Values.Any(Function(CurPip) CurPip.EndStr = CurStr.StrNam) AndAlso Not PipDic.Values.Any(Function(CurPip) CurPip.BegStr = CurStr.StrNam))
            If IsOuf Then
                OufRow.Add({CurStr.StrNam, Num(CurStr.SmpElv), "FREE", "", "NO"})
            Else
                JunRow.Add({CurStr.StrNam, Num(CurStr.SmpElv), Num(CurStr.RimElv - CurStr.SmpElv), "0", "0", "0"})
            End If
        Next
        AddSection(OutLst, "[JUNCTIONS]", {"Name", "Elevation", "MaxDepth", "InitDepth", "SurDepth", "Aponded"}, JunRow)
        AddSection(OutLst, "[OUTFALLS]", {"Name", "Elevation", "Type", "Stage Data", "Gated"}, OufRow)

        ' * Conduits: length along the path, offsets above the end nodes' inverts
        Dim ConRow As New List(Of String())
        Dim XscRow As New List(Of String())
        For Each CurPip As NetPipe In PipDic.Values
            If Not StrDic.ContainsKey(CurPip.BegStr) OrElse Not StrDic.ContainsKey(CurPip.EndStr) Then Continue For
            Dim PthPnt As New List(Of Point3d) From {SupExtPoint2d.To3D(CurPip.BegPnt)}
            If VtxDic.ContainsKey(CurPip.PipNam) Then PthPnt.AddRange(VtxDic(CurPip.PipNam))
            PthPnt.Add(SupExtPoint2d.To3D(CurPip.EndPnt))
            Dim PthLen As Double = 0
            For PntIdx As Integer = 1 To PthPnt.Count - 1
                PthLen += PthPnt(PntIdx - 1).DistanceTo(PthPnt(PntIdx))
            Next
            ConRow.Add({CurPip.PipNam, CurPip.BegStr, CurPip.EndStr, Num(PthLen), "0.01",
                        Num(CurPip.BegElv - StrDic(CurPip.BegStr).SmpElv), Num(CurPip.EndElv - StrDic(CurPip.EndStr).SmpElv), "0", "0"})
            ' A pipe size is a half width; a conduit without one gets SWMM's default 1 deep circle
            Dim XscShp As String = If(GenStrings.IsInvalid(CurPip.TypNam) OrElse CurPip.TypNam = "Cylinder", "CIRCULAR", CurPip.TypNam.ToUpper)
            XscRow.Add({CurPip.PipNam, XscShp, Num(If(CurPip.PipSiz > 0, CurPip.PipSiz * 2, 1.0)), "0", "0", "0", "1"})
        Next
        AddSection(OutLst, "[CONDUITS]", {"Name", "From Node", "To Node", "Length", "Roughness", "InOffset", "OutOffset", "InitFlow", "MaxFlow"}, ConRow)
        AddSection(OutLst, "[XSECTIONS]", {"Link", "Shape", "Geom1", "Geom2", "Geom3", "Geom4", "Barrels"}, XscRow)

        ' * Subcatchments: their data, the nearest node to the centroid when no outlet is kept (* without nodes)
        Dim CatRow As New List(Of String())
        For Each CatKvp As KeyValuePair(Of String, Dictionary(Of String, String)) In CatDic
            Dim CatDat As Dictionary(Of String, String) = CatKvp.Value
            Dim CatOut As String = DataValue(CatDat, "Outlet", "*")
            If CatOut = "*" AndAlso StrDic.Count > 0 Then
                Dim CatCen As Point3d = Centroid(GonDic(CatKvp.Key), CentroidMethod.AlwaysInside)
                CatOut = StrDic.Values.OrderBy(Function(CurStr) SupExtPoint2d.To3D(CurStr.RimLoc).DistanceTo(CatCen)).First.StrNam
            End If
            CatRow.Add({CatKvp.Key, DataValue(CatDat, "RainGage", "*"), CatOut, DataValue(CatDat, "Area", "0"), DataValue(CatDat, "%Imperv", "0"),
                        DataValue(CatDat, "Width", "0"), DataValue(CatDat, "%Slope", "0"), DataValue(CatDat, "CurbLen", "0")})
        Next
        AddSection(OutLst, "[SUBCATCHMENTS]", {"Name", "Rain Gage", "Outlet", "Area", "%Imperv", "Width", "%Slope", "CurbLen"}, CatRow)

        ' * Map: node coordinates, conduit vertices, subcatchment outlines, rain gage symbols
        AddSection(OutLst, "[COORDINATES]", {"Node", "X-Coord", "Y-Coord"}, StrDic.Values.Select(Function(CurStr) {CurStr.StrNam, Num(CurStr.RimLoc.X), Num(CurStr.RimLoc.Y)}).ToList)
        AddSection(OutLst, "[VERTICES]", {"Link", "X-Coord", "Y-Coord"}, VtxDic.SelectMany(Function(VtxKvp) VtxKvp.Value.Select(Function(VtxPnt) {VtxKvp.Key, Num(VtxPnt.X), Num(VtxPnt.Y)})).ToList)
        AddSection(OutLst, "[POLYGONS]", {"Subcatchment", "X-Coord", "Y-Coord"}, GonDic.SelectMany(Function(GonKvp) GonKvp.Value.Select(Function(GonPnt) {GonKvp.Key, Num(GonPnt.X), Num(GonPnt.Y)})).ToList)
        AddSection(OutLst, "[SYMBOLS]", {"Gage", "X-Coord", "Y-Coord"}, SymDic.Select(Function(SymKvp) {SymKvp.Key, Num(SymKvp.Value.X), Num(SymKvp.Value.Y)}).ToList)

        File.WriteAllLines(FilNam, OutLst)
        EchoString(ActEdt, "DS> SWMM Input File: (" & StrDic.Count & ") Nodes, (" & ConRow.Count & ") Conduits, (" & CatRow.Count & ") Subcatchments Written.", True)
    End Sub

    ''' <summary>
    ''' Add a section: its header, the column names and dash runs behind ";;" (each run as wide as
    ''' its column, at least 10; 14 for the first), then the rows aligned under them and a blank line.
    ''' Nothing is added without rows.
    ''' </summary>
    Private Sub AddSection(OutLst As List(Of String), SecNam As String, ColNam() As String, RowLst As List(Of String()))
        If RowLst.Count = 0 Then Exit Sub
        Dim ColWid(ColNam.Length - 1) As Integer
        For ColIdx As Integer = 0 To ColNam.Length - 1
            ColWid(ColIdx) = Math.Max(If(ColIdx = 0, 14, 10), ColNam(ColIdx).Length)
            For Each CurRow As String() In RowLst
                ColWid(ColIdx) = Math.Max(ColWid(ColIdx), CurRow(ColIdx).Length - If(ColIdx = 0, 2, 0))
            Next
        Next
        OutLst.Add(SecNam)
        OutLst.Add(";;" & String.Join(" ", ColNam.Select(Function(CurNam, ColIdx) CurNam.PadRight(ColWid(ColIdx)))))
        OutLst.Add(";;" & String.Join(" ", ColWid.Select(Function(CurWid) New String("-"c, CurWid))))
        For Each CurRow As String() In RowLst
            OutLst.Add(String.Join(" ", CurRow.Select(Function(CurVal, ColIdx) CurVal.PadRight(ColWid(ColIdx) + If(ColIdx = 0, 2, 0)))).TrimEnd)
        Next
        OutLst.Add("")
    End Sub

    ''' <summary>Return a stored field, or a default when it is missing or empty</summary>
    Private Function DataValue(DatDic As Dictionary(Of String, String), DatNam As String, DefVal As String) As String
        If DatDic.ContainsKey(DatNam) AndAlso GenStrings.IsValid(DatDic(DatNam)) Then Return DatDic(DatNam)
        Return DefVal
    End Function

    ''' <summary>Return the name of the node at a point in plan, "" when none is there</summary>
    Private Function NodeAt(StrDic As Dictionary(Of String, NetStructure), ChkPnt As Point3d) As String
        For Each CurStr As NetStructure In StrDic.Values
            If CurStr.RimLoc.GetDistanceTo(New Point2d(ChkPnt.X, ChkPnt.Y)) < 0.0001 Then Return CurStr.StrNam
        Next
        Return ""
    End Function

    ''' <summary>Return a number as the input file holds it: invariant, up to six decimals</summary>
    Private Function Num(CurVal As Double) As String
        Return CurVal.ToString("0.######", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Return the vertices of a polyline</summary>
    Friend Function PolylinePoints(CurPln As Polyline) As List(Of Point3d)
        PolylinePoints = New List(Of Point3d)
        For VtxIdx As Integer = 0 To CurPln.NumberOfVertices - 1
            PolylinePoints.Add(CurPln.GetPoint3dAt(VtxIdx))
        Next
    End Function

End Module
