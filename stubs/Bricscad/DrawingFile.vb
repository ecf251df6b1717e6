' Stand-in for the BricsCAD .NET API: the stand-in's own drawing file format, written for the TaltaZa
' project. It is not BricsCAD's code and not DWG. Database.ReadDwgFile / SaveAs, OPEN, SAVEAS and DUMP
' use it.
'
' FORMAT - plain text, one object per line, readable and writable by hand:
'
'   TYPE key=value key=value ...
'
' - Blank lines and lines starting with # are ignored. Values containing spaces, quotes, '=' or
'   nothing are written in double quotes with \" \\ \n escapes. Points are x,y,z (a missing z is 0);
'   numbers use '.'; angles are radians; handles are hexadecimal.
' - Keys every object may have:
'     handle=H   the object's handle (optional by hand: one is assigned)
'     owner=H    the block, table, dictionary or block reference holding it; an entity without an
'                owner goes to model space
'     key=NAME   its entry name in the owner dictionary      root=1  the named-object dictionary
'     xdict=H    its extension dictionary
'     xNNNN=V    XData in order, x1001=APP starts an application (x1000=text x1040=1.5 x1010=1,2,3
'                x1070=3 x1071=5 x1005=2A ...)
' - Entity keys: layer=NAME color=BYLAYER|BYBLOCK|1-255|r,g,b linetype=NAME ltscale=F visible=0
'   (a layer or linetype that does not exist is created). hyperlink=NAME|DESCRIPTION|SUBLOCATION (one
'   per hyperlink). field=CODE: the text field set on the entity (text with %<...>% codes, see Field).
' - Types and their own keys:
'     HEADER      NAME=value ... drawing system variables (TEXTSIZE=2.5 INSBASE=0,0,0 LUPREC=4 ...)
'     LINE        start=P end=P
'     ARC         center=P radius=F startangle=A endangle=A [normal=V]
'     CIRCLE      center=P radius=F [normal=V]
'     LWPOLYLINE  v=x,y[,bulge] (one per vertex, in order) [closed=1] [elevation=F] [width=F]
'     POLYLINE2D  v=x,y,z[,bulge] ... [closed=1]          POLYLINE3D  v=x,y,z ... [closed=1]
'                 [type=FitCurvePoly|QuadSplinePoly|CubicSplinePoly] (a smoothed polyline; SimplePoly when left out)
'     POINT       position=P
'     TEXT        position=P height=F text=S [rotation=A] [style=NAME] [alignment=P hmode=N vmode=N]
'     MTEXT       location=P height=F contents=S [width=F] [rotation=A] [attachment=TopLeft|...]
'     INSERT      block=NAME position=P [rotation=A] [scale=x,y,z] [dynblock=NAME dynprop=NAME|VALUE ...]
'                 (a dynamic block's reference: its own anonymous block, the dynamic block, its values)
'     ATTRIB      owner=INSERT-HANDLE tag=S text=S position=P height=F ...   ATTDEF  tag=S prompt=S text=S ...
'     BLOCK       name=S [origin=P] [comments=S] [dynprop=NAME|DEFAULT ...]   (entities of the block name it
'                 as owner; dynprop declares a dynamic property; a block file declares them on its
'                 BLOCK name=*Model_Space line)
'     LAYER       name=S color=C [linetype=NAME] [frozen=1] [off=1] [locked=1] [description=S]
'     LTYPE name=S [comments=S]   STYLE name=S   APPID name=S   DIMSTYLE name=S   VIEW name=S
'     BLOCKTABLE LAYERTABLE LTYPETABLE STYLETABLE APPIDTABLE DIMSTYLETABLE VIEWTABLE   (the tables)
'     DICTIONARY  (entries name it as owner, with key=)   XRECORD dNNN=value ...
'     GROUP       [description=S] [selectable=0] entity=H ...      LAYOUT name=S block=H
'     ACAD_TABLE  position=P rows=h,h,... columns=w,w,... [name.C=S] cell.R.C=value ...
'     3DFACE v=P v=P v=P v=P     POSITIONMARKER position=P text=S
'     SORTENTS    entity=H ... (the draw order of its block, first drawn first; owner= the block's xdict)
'     AECC_VIEWFRAME name=S v=P v=P v=P v=P   (a Civil view frame: its outline corners and name)
'     MULTILEADER v=P ... mtext.KEY=V ... (its MText's MTEXT keys)    LEADER v=P ... [annotation=H]
'     DIMENSION   xline1=P xline2=P dimline=P [text=S]    3DSOLID v=P ... (bottom outline, then top)
'     MLINE       scale=F vertex=P ... [closed=1]    MLINESTYLE name=S    SPLINE fit=P ...    WIPEOUT v=P ...
'
' Example:   LINE handle=2A layer=0 start=0,0,0 end=10,0,0 x1001=DSMW_UPDATE x1000=CLM

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace Bricscad.StandIn

    ''' <summary>Collects key=value pairs of one object line; reads values back.</summary>
    Friend Class PropWriter

        Friend ReadOnly PrpLst As New List(Of KeyValuePair(Of String, String))

        Friend Sub Add(Key As String, Val As String)
            PrpLst.Add(New KeyValuePair(Of String, String)(Key, If(Val, "")))
        End Sub

        Friend Sub Add(Key As String, Val As Double)
            Add(Key, Num(Val))
        End Sub

        Friend Sub Add(Key As String, Val As Point3d)
            Add(Key, Num(Val.X) & "," & Num(Val.Y) & "," & Num(Val.Z))
        End Sub

        Friend Sub AddTyped(Pfx As String, TypVal As TypedValue)
            Add(Pfx & TypVal.TypeCode.ToString(CultureInfo.InvariantCulture), ValueText(TypVal.Value))
        End Sub

        Friend Shared Function ValueText(ObjVal As Object) As String
            If ObjVal Is Nothing Then Return ""
            If TypeOf ObjVal Is Point3d Then
                Dim PntVal As Point3d = CType(ObjVal, Point3d)
                Return Num(PntVal.X) & "," & Num(PntVal.Y) & "," & Num(PntVal.Z)
            End If
            If TypeOf ObjVal Is Point2d Then Return Num(CType(ObjVal, Point2d).X) & "," & Num(CType(ObjVal, Point2d).Y)
            If TypeOf ObjVal Is Double Then Return Num(CDbl(ObjVal))
            If TypeOf ObjVal Is ObjectId Then Return CType(ObjVal, ObjectId).Handle.ToString
            If TypeOf ObjVal Is Handle Then Return CType(ObjVal, Handle).ToString
            If TypeOf ObjVal Is Boolean Then Return If(CBool(ObjVal), "1", "0")
            Return Convert.ToString(ObjVal, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Num(Val As Double) As String
            Return Val.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ToDouble(Txt As String) As Double
            Return Double.Parse(Txt.Trim, NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ToPoint(Txt As String) As Point3d
            Dim PrtLst As String() = Txt.Split(","c)
            Return New Point3d(ToDouble(PrtLst(0)), ToDouble(PrtLst(1)), If(PrtLst.Length > 2, ToDouble(PrtLst(2)), 0))
        End Function

        ''' <summary>A typed value from its group code and text (the value type follows the code).</summary>
        Friend Shared Function ToTyped(Cod As Integer, Txt As String) As TypedValue
            Select Case Cod
                Case 10 To 18, 1010 To 1013 : Return New TypedValue(Cod, ToPoint(Txt))
                Case 38 To 59, 140 To 149, 1040 To 1042 : Return New TypedValue(Cod, ToDouble(Txt))
                Case 60 To 79, 170 To 179, 270 To 289, 1070 : Return New TypedValue(Cod, Short.Parse(Txt, CultureInfo.InvariantCulture))
                Case 90 To 99, 1071 : Return New TypedValue(Cod, Integer.Parse(Txt, CultureInfo.InvariantCulture))
                Case 290 To 299 : Return New TypedValue(Cod, Txt = "1")
                Case 330 To 369
                    Return New TypedValue(Cod, New ObjectId(DrawingFile.Loading, Convert.ToInt64(Txt, 16)))
                Case Else : Return New TypedValue(Cod, Txt)
            End Select
        End Function

        ''' <summary>A dynamic block property NAME|VALUE: a number value as a Double, else as text.</summary>
        Friend Shared Function ToDynProp(Txt As String) As KeyValuePair(Of String, Object)
            Dim BarPos As Integer = Txt.IndexOf("|"c)
            Dim ValTxt As String = Txt.Substring(BarPos + 1), NumVal As Double
            Dim PrpVal As Object = If(Double.TryParse(ValTxt, NumberStyles.Float, CultureInfo.InvariantCulture, NumVal), CObj(NumVal), ValTxt)
            Return New KeyValuePair(Of String, Object)(Txt.Substring(0, BarPos), PrpVal)
        End Function

        ''' <summary>The pairs as text, values quoted where needed.</summary>
        Friend Function Text() As String
            Return String.Join(" ", PrpLst.Select(Function(P) P.Key & "=" & Quote(P.Value)))
        End Function

        Friend Shared Function Quote(Val As String) As String
            If Val <> "" AndAlso Val.IndexOfAny({" "c, """"c, "="c, vbTab(0), vbLf(0), vbCr(0), "\"c}) < 0 Then Return Val
            Return """" & Val.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t") & """"
        End Function

        ''' <summary>Splits a line into its type and key=value pairs.</summary>
        Friend Shared Function Parse(LinTxt As String, ByRef TypNam As String) As List(Of KeyValuePair(Of String, String))
            Dim PrpLst As New List(Of KeyValuePair(Of String, String))
            Dim Pos As Integer = 0
            TypNam = NextWord(LinTxt, Pos)
            Do
                Do While Pos < LinTxt.Length AndAlso Char.IsWhiteSpace(LinTxt(Pos))
                    Pos += 1
                Loop
                If Pos >= LinTxt.Length Then Exit Do
                Dim EqlPos As Integer = LinTxt.IndexOf("="c, Pos)
                If EqlPos < 0 Then Throw New FormatException("Expected key=value at: " & LinTxt.Substring(Pos))
                Dim KeyTxt As String = LinTxt.Substring(Pos, EqlPos - Pos).Trim
                Pos = EqlPos + 1
                Dim ValTxt As String
                If Pos < LinTxt.Length AndAlso LinTxt(Pos) = """"c Then
                    Dim SbdVal As New StringBuilder
                    Pos += 1
                    Do While Pos < LinTxt.Length AndAlso LinTxt(Pos) <> """"c
                        If LinTxt(Pos) = "\"c AndAlso Pos + 1 < LinTxt.Length Then
                            Pos += 1
                            Select Case LinTxt(Pos)
                                Case "n"c : SbdVal.Append(vbLf)
                                Case "r"c : SbdVal.Append(vbCr)
                                Case "t"c : SbdVal.Append(vbTab)
                                Case Else : SbdVal.Append(LinTxt(Pos))
                            End Select
                        Else
                            SbdVal.Append(LinTxt(Pos))
                        End If
                        Pos += 1
                    Loop
                    Pos += 1
                    ValTxt = SbdVal.ToString
                Else
                    ValTxt = NextWord(LinTxt, Pos)
                End If
                PrpLst.Add(New KeyValuePair(Of String, String)(KeyTxt, ValTxt))
            Loop
            Return PrpLst
        End Function

        Private Shared Function NextWord(LinTxt As String, ByRef Pos As Integer) As String
            Do While Pos < LinTxt.Length AndAlso Char.IsWhiteSpace(LinTxt(Pos))
                Pos += 1
            Loop
            Dim BegPos As Integer = Pos
            Do While Pos < LinTxt.Length AndAlso Not Char.IsWhiteSpace(LinTxt(Pos))
                Pos += 1
            Loop
            Return LinTxt.Substring(BegPos, Pos - BegPos)
        End Function
    End Class

    ''' <summary>Reads and writes the stand-in drawing format (see the top of this file).</summary>
    Friend Module DrawingFile

        Private ReadOnly TypTbl As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase) From {
            {"LINE", GetType(Line)}, {"ARC", GetType(Arc)}, {"CIRCLE", GetType(Circle)}, {"LWPOLYLINE", GetType(Polyline)},
            {"POLYLINE2D", GetType(Polyline2d)}, {"POLYLINE3D", GetType(Polyline3d)}, {"POINT", GetType(DBPoint)},
            {"TEXT", GetType(DBText)}, {"MTEXT", GetType(MText)}, {"INSERT", GetType(BlockReference)},
            {"ATTRIB", GetType(AttributeReference)}, {"ATTDEF", GetType(AttributeDefinition)},
            {"BLOCK", GetType(BlockTableRecord)}, {"LAYER", GetType(LayerTableRecord)}, {"LTYPE", GetType(LinetypeTableRecord)},
            {"STYLE", GetType(TextStyleTableRecord)}, {"APPID", GetType(RegAppTableRecord)}, {"DIMSTYLE", GetType(DimStyleTableRecord)},
            {"VIEW", GetType(ViewTableRecord)}, {"BLOCKTABLE", GetType(BlockTable)}, {"LAYERTABLE", GetType(LayerTable)},
            {"LTYPETABLE", GetType(LinetypeTable)}, {"STYLETABLE", GetType(TextStyleTable)}, {"APPIDTABLE", GetType(RegAppTable)},
            {"DIMSTYLETABLE", GetType(DimStyleTable)}, {"VIEWTABLE", GetType(ViewTable)}, {"DICTIONARY", GetType(DBDictionary)},
            {"XRECORD", GetType(Xrecord)}, {"GROUP", GetType(Group)}, {"LAYOUT", GetType(Layout)}, {"IMAGE", GetType(RasterImage)}, {"IMAGEDEF", GetType(RasterImageDef)},
            {"ACAD_TABLE", GetType(Table)}, {"MULTILEADER", GetType(MLeader)}, {"LEADER", GetType(Leader)},
            {"DIMENSION", GetType(AlignedDimension)}, {"POSITIONMARKER", GetType(GeoPositionMarker)}, {"3DFACE", GetType(Face)}, {"SORTENTS", GetType(DrawOrderTable)},
            {"AECC_VIEWFRAME", GetType(ViewFrame)}, {"3DSOLID", GetType(Solid3d)}, {"MLINE", GetType(Mline)}, {"MLINESTYLE", GetType(MlineStyle)},
            {"SPLINE", GetType(Spline)}, {"WIPEOUT", GetType(Wipeout)}}

        ''' <summary>The database being read (ReadProp uses it to make ids).</summary>
        Friend Loading As Database
        Private LatLst As List(Of Action)

        ''' <summary>Runs an action after all objects of the file exist (for references by name).</summary>
        Friend Sub Later(ActVal As Action)
            LatLst.Add(ActVal)
        End Sub

        Friend Function TypeName(ObjVal As DBObject) As String
            For Each Kvp As KeyValuePair(Of String, Type) In TypTbl
                If Kvp.Value Is ObjVal.GetType Then Return Kvp.Key
            Next
            Return Teigha.Runtime.RXClass.OfType(ObjVal.GetType).DxfName
        End Function

        ''' <summary>The line of one object: type, common keys, own keys, XData.</summary>
        Friend Function ObjectLine(ObjVal As DBObject) As String
            Dim Wtr As New PropWriter
            Wtr.Add("handle", ObjVal.Handle.ToString)
            If Not ObjVal.OwnIdn.IsNull Then
                Wtr.Add("owner", ObjVal.OwnIdn.Handle.ToString)
                Dim OwnObj As DBObject = Nothing
                If ObjVal.Dbs IsNot Nothing AndAlso ObjVal.Dbs.ObjTbl.TryGetValue(ObjVal.OwnIdn.Hnd, OwnObj) AndAlso TypeOf OwnObj Is DBDictionary Then
                    Dim KeyVal As String = CType(OwnObj, DBDictionary).KeyOf(ObjVal.ObjectId)
                    If KeyVal IsNot Nothing Then Wtr.Add("key", KeyVal)
                End If
            End If
            If ObjVal.Dbs IsNot Nothing AndAlso ObjVal.Dbs.NamDic.Hnd = ObjVal.HndVal Then Wtr.Add("root", "1")
            ObjVal.WriteProps(Wtr)
            If Not ObjVal.ExtDic.IsNull Then Wtr.Add("xdict", ObjVal.ExtDic.Handle.ToString)
            For Each TypVal As TypedValue In ObjVal.XdaLst
                Wtr.AddTyped("x", TypVal)
            Next
            Return TypeName(ObjVal) & " " & Wtr.Text()
        End Function

        Friend Sub Save(Dbs As Database, FilNam As String)
            Dim SbdTxt As New StringBuilder
            SbdTxt.AppendLine("# TaltaZa BricsCAD stand-in drawing (plain text, see stubs/Bricscad/DrawingFile.vb)")
            Dim HdrWtr As New PropWriter
            For Each VarNam As String In SysVars.DrawingNames()
                HdrWtr.Add(VarNam, PropWriter.ValueText(Dbs.HdrVar(VarNam)))
            Next
            SbdTxt.AppendLine("HEADER " & HdrWtr.Text())
            For Each ObjVal As DBObject In Dbs.AllObjects()
                If ObjVal.ErsFlg OrElse TypeOf ObjVal Is Vertex OrElse TypeOf ObjVal Is GeoLocationData OrElse TypeOf ObjVal Is Field Then Continue For
                SbdTxt.AppendLine(ObjectLine(ObjVal))
            Next
            File.WriteAllText(FilNam, SbdTxt.ToString, New UTF8Encoding(False))
        End Sub

        Friend Sub Load(Dbs As Database, FilNam As String)
            If Not File.Exists(FilNam) Then Throw New Teigha.Runtime.Exception(Teigha.Runtime.ErrorStatus.FileNotFound, "File not found: " & FilNam)
            Dim LinLst As New List(Of KeyValuePair(Of String, List(Of KeyValuePair(Of String, String))))
            Dim LinNum As Integer = 0
            For Each LinTxt As String In File.ReadAllLines(FilNam)
                LinNum += 1
                If LinTxt.Trim = "" OrElse LinTxt.TrimStart.StartsWith("#") Then Continue For
                Try
                    Dim TypNam As String = Nothing
                    Dim PrpLst As List(Of KeyValuePair(Of String, String)) = PropWriter.Parse(LinTxt, TypNam)
                    LinLst.Add(New KeyValuePair(Of String, List(Of KeyValuePair(Of String, String)))(TypNam, PrpLst))
                Catch ExcVal As FormatException
                    Throw New FormatException(FilNam & "(" & LinNum & "): " & ExcVal.Message)
                End Try
            Next
            Dbs.Clear()
            For Each LinVal In LinLst
                For Each Kvp As KeyValuePair(Of String, String) In LinVal.Value
                    If Kvp.Key = "handle" Then Dbs.NxtHnd = Math.Max(Dbs.NxtHnd, Convert.ToInt64(Kvp.Value, 16) + 1)
                Next
            Next
            Loading = Dbs
            LatLst = New List(Of Action)
            Try
                Dim ChdLst As New List(Of Tuple(Of ObjectId, Long, String))
                For Each LinVal In LinLst
                    If LinVal.Key.ToUpperInvariant = "HEADER" Then
                        For Each Kvp As KeyValuePair(Of String, String) In LinVal.Value
                            Dbs.HdrVar(Kvp.Key) = HeaderValue(Dbs, Kvp.Key, Kvp.Value)
                        Next
                        Continue For
                    End If
                    Dim ObjTyp As Type = Nothing
                    If Not TypTbl.TryGetValue(LinVal.Key, ObjTyp) Then Throw New FormatException(FilNam & ": unknown object type " & LinVal.Key)
                    Dim ObjVal As DBObject = CType(Activator.CreateInstance(ObjTyp, True), DBObject)
                    Dim HndVal As Long = 0, OwnHnd As Long = 0, KeyVal As String = Nothing, IsRoot As Boolean = False
                    Dim ExtHnd As Long = 0
                    For Each Kvp As KeyValuePair(Of String, String) In LinVal.Value
                        Select Case Kvp.Key
                            Case "handle" : HndVal = Convert.ToInt64(Kvp.Value, 16)
                            Case "owner" : OwnHnd = Convert.ToInt64(Kvp.Value, 16)
                            Case "key" : KeyVal = Kvp.Value
                            Case "root" : IsRoot = (Kvp.Value = "1")
                            Case "xdict" : ExtHnd = Convert.ToInt64(Kvp.Value, 16)
                            Case Else
                                If Kvp.Key.Length > 1 AndAlso Kvp.Key(0) = "x"c AndAlso Char.IsDigit(Kvp.Key(1)) Then
                                    ObjVal.XdaLst.Add(PropWriter.ToTyped(CInt(Kvp.Key.Substring(1)), Kvp.Value))
                                ElseIf Not ObjVal.ReadProp(Kvp.Key, Kvp.Value) Then
                                    Throw New FormatException(FilNam & ": unknown key " & Kvp.Key & " for " & LinVal.Key)
                                End If
                        End Select
                    Next
                    Dim NewIdn As ObjectId = Dbs.AddObject(ObjVal, If(OwnHnd > 0, New ObjectId(Dbs, OwnHnd), ObjectId.Null), HndVal)
                    If ExtHnd > 0 Then ObjVal.ExtDic = New ObjectId(Dbs, ExtHnd)
                    ChdLst.Add(Tuple.Create(NewIdn, OwnHnd, KeyVal))
                    If IsRoot Then Dbs.NamDic = NewIdn
                    Select Case True
                        Case TypeOf ObjVal Is BlockTable : If Dbs.BlkTbl.IsNull Then Dbs.BlkTbl = NewIdn
                        Case TypeOf ObjVal Is LayerTable : If Dbs.LayTbl.IsNull Then Dbs.LayTbl = NewIdn
                        Case TypeOf ObjVal Is LinetypeTable : If Dbs.LtpTbl.IsNull Then Dbs.LtpTbl = NewIdn
                        Case TypeOf ObjVal Is TextStyleTable : If Dbs.StyTbl.IsNull Then Dbs.StyTbl = NewIdn
                        Case TypeOf ObjVal Is RegAppTable : If Dbs.RegTbl.IsNull Then Dbs.RegTbl = NewIdn
                        Case TypeOf ObjVal Is DimStyleTable : If Dbs.DimTbl.IsNull Then Dbs.DimTbl = NewIdn
                        Case TypeOf ObjVal Is ViewTable : If Dbs.VueTbl.IsNull Then Dbs.VueTbl = NewIdn
                    End Select
                Next
                ' Records written without an owner belong to their table.
                For Each ChdVal In ChdLst
                    Dim ChdObj As DBObject = Dbs.ObjTbl(ChdVal.Item1.Hnd)
                    If ChdVal.Item2 > 0 Then
                        Dim OwnObj As DBObject = Nothing
                        If Not Dbs.ObjTbl.TryGetValue(ChdVal.Item2, OwnObj) Then Throw New FormatException(FilNam & ": unknown owner " & ChdVal.Item2.ToString("X"))
                        OwnObj.AdoptChild(ChdVal.Item1, ChdVal.Item3)
                    End If
                Next
                Dim NoOwner As List(Of DBObject) = ChdLst.Where(Function(C) C.Item2 = 0).Select(Function(C) Dbs.ObjTbl(C.Item1.Hnd)).ToList()
                For Each ObjVal As DBObject In NoOwner
                    Dim TblIdn As ObjectId = ObjectId.Null
                    Select Case True
                        Case TypeOf ObjVal Is BlockTableRecord : TblIdn = EnsureTable(Dbs, Dbs.BlkTbl, Sub(I) Dbs.BlkTbl = I, New BlockTable)
                        Case TypeOf ObjVal Is LayerTableRecord : TblIdn = EnsureTable(Dbs, Dbs.LayTbl, Sub(I) Dbs.LayTbl = I, New LayerTable)
                        Case TypeOf ObjVal Is LinetypeTableRecord : TblIdn = EnsureTable(Dbs, Dbs.LtpTbl, Sub(I) Dbs.LtpTbl = I, New LinetypeTable)
                        Case TypeOf ObjVal Is TextStyleTableRecord : TblIdn = EnsureTable(Dbs, Dbs.StyTbl, Sub(I) Dbs.StyTbl = I, New TextStyleTable)
                        Case TypeOf ObjVal Is RegAppTableRecord : TblIdn = EnsureTable(Dbs, Dbs.RegTbl, Sub(I) Dbs.RegTbl = I, New RegAppTable)
                        Case TypeOf ObjVal Is DimStyleTableRecord : TblIdn = EnsureTable(Dbs, Dbs.DimTbl, Sub(I) Dbs.DimTbl = I, New DimStyleTable)
                        Case TypeOf ObjVal Is ViewTableRecord : TblIdn = EnsureTable(Dbs, Dbs.VueTbl, Sub(I) Dbs.VueTbl = I, New ViewTable)
                    End Select
                    If Not TblIdn.IsNull Then
                        ObjVal.OwnIdn = TblIdn
                        Dbs.ObjTbl(TblIdn.Hnd).AdoptChild(ObjVal.ObjectId, Nothing)
                    End If
                Next
                If Dbs.NamDic.IsNull Then
                    Dim RootDic As DBObject = NoOwner.FirstOrDefault(Function(O) TypeOf O Is DBDictionary)
                    If RootDic IsNot Nothing Then Dbs.NamDic = RootDic.ObjectId
                End If
                Dbs.EnsureDefaults()
                ' Entities without an owner go to model space; layers and linetypes they name are created.
                Dim MdlRec As BlockTableRecord = CType(Dbs.ObjTbl(Dbs.CurrentSpaceId.Hnd), BlockTableRecord)
                For Each ObjVal As DBObject In NoOwner
                    Dim EntVal As Entity = TryCast(ObjVal, Entity)
                    If EntVal Is Nothing Then Continue For
                    EntVal.OwnIdn = MdlRec.ObjectId
                    MdlRec.EntLst.Add(EntVal.ObjectId)
                Next
                For Each ActVal As Action In LatLst
                    ActVal()
                Next
                Dim LayTbl As LayerTable = CType(Dbs.ObjTbl(Dbs.LayTbl.Hnd), LayerTable)
                Dim LtpTbl As LinetypeTable = CType(Dbs.ObjTbl(Dbs.LtpTbl.Hnd), LinetypeTable)
                For Each EntVal As Entity In Dbs.ObjTbl.Values.OfType(Of Entity).ToList()
                    If EntVal.LayNam IsNot Nothing AndAlso Not LayTbl.Has(EntVal.LayNam) Then LayTbl.AddRecord(New LayerTableRecord With {.Name = EntVal.LayNam})
                    If EntVal.LtpNam IsNot Nothing AndAlso Not LtpTbl.Has(EntVal.LtpNam) Then LtpTbl.AddRecord(New LinetypeTableRecord With {.Name = EntVal.LtpNam})
                Next
                Dbs.FilNam = FilNam
            Finally
                Loading = Nothing
                LatLst = Nothing
            End Try
        End Sub

        Private Function EnsureTable(Dbs As Database, TblIdn As ObjectId, SetIdn As Action(Of ObjectId), NewTbl As SymbolTable) As ObjectId
            If Not TblIdn.IsNull Then Return TblIdn
            Dim NewIdn As ObjectId = Dbs.AddObject(NewTbl, ObjectId.Null)
            SetIdn(NewIdn)
            Return NewIdn
        End Function

        ''' <summary>A header value typed like the variable's default.</summary>
        Private Function HeaderValue(Dbs As Database, VarNam As String, ValTxt As String) As Object
            Dim DefVal As Object = Nothing
            If Not Dbs.HdrVar.TryGetValue(VarNam, DefVal) Then Return ValTxt
            If TypeOf DefVal Is Point3d Then Return PropWriter.ToPoint(ValTxt)
            If TypeOf DefVal Is Point2d Then
                Dim PntVal As Point3d = PropWriter.ToPoint(ValTxt)
                Return New Point2d(PntVal.X, PntVal.Y)
            End If
            Return Convert.ChangeType(ValTxt, DefVal.GetType, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>DUMP: one line per model space entity (attributes after their insert).</summary>
        Friend Sub Dump(Dbs As Database)
            For Each EntVal As Entity In Dbs.ModelEntities()
                Host.PrintLine(ObjectLine(EntVal))
                Dim BlkRef As BlockReference = TryCast(EntVal, BlockReference)
                If BlkRef IsNot Nothing Then
                    For Each AttIdn As ObjectId In BlkRef.AttributeCollection
                        Host.PrintLine("  " & ObjectLine(Dbs.ObjTbl(AttIdn.Hnd)))
                    Next
                End If
            Next
        End Sub
    End Module

End Namespace
