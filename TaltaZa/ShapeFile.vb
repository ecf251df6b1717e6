Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Readers
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

''' <summary>
''' An ESRI shapefile (.shp, .shx, .dbf) read by record index or written record by record.
''' Open reads every record; Create, AddFields, then per record WritePoint or WritePoints followed
''' by WriteData (a record without WriteData is written with empty fields).
''' </summary>
Public Class ShapeFile
    Implements IDisposable

    ''' <summary>Echo read problems to the command line as well as listing them</summary>
    Public Property EchoCmds As Boolean = True
    ''' <summary>Problems met while reading</summary>
    Public Property ErrorList As New List(Of String)
    ''' <summary>Shape type code of the file (1 point, 3 polyline, 5 polygon, +10 Z, +20 M)</summary>
    Public Property FileCode As Integer
    Public Property Extents As Extents3d
    Public Property FieldList As New List(Of GenDataTable.DataField)

    Private ShpLst As New List(Of Geometry)
    Private DatLst As New List(Of Dictionary(Of String, String))

    Private OutPth As String = ""
    Private ShpWtr As ShapefileWriter
    Private PndGeo As Geometry

    ''' <summary>The shape type of the file</summary>
    Public ReadOnly Property FileType As ShapeSupport.ShapeType
        Get
            Return ShapeSupport.ShapeIntType(FileCode)
        End Get
    End Property

    ''' <summary>Number of records</summary>
    Public ReadOnly Property Count As Integer
        Get
            Return ShpLst.Count
        End Get
    End Property

    ''' <summary>Read a shapefile: its type, bounds, fields and all records</summary>
    Public Sub Open(FilNam As String)
        ShpLst.Clear() : DatLst.Clear() : FieldList.Clear() : ErrorList.Clear()
        Using ShpRdr As ShapefileReader = NetTopologySuite.IO.Esri.Shapefile.OpenRead(FilNam, Nothing)
            FileCode = CInt(ShpRdr.ShapeType)
            Dim BoxEnv As Envelope = ShpRdr.BoundingBox
            If BoxEnv IsNot Nothing AndAlso Not BoxEnv.IsNull Then
                Extents = New Extents3d(New Point3d(BoxEnv.MinX, BoxEnv.MinY, 0), New Point3d(BoxEnv.MaxX, BoxEnv.MaxY, 0))
            End If
            For Each DbfFld As DbfField In ShpRdr.Fields
                FieldList.Add(New GenDataTable.DataField(DbfFld.Name, ChrW(DbfFld.FieldType), DbfFld.Length, DbfFld.NumericScale))
            Next
            Dim RecIdx As Integer = 0
            Dim IsDel As Boolean
            Do
                Try
                    If Not ShpRdr.Read(IsDel) Then Exit Do
                Catch ex As Exception
                    ErrorList.Add("Record " & RecIdx & ": " & ex.Message)
                    If EchoCmds Then EchoString(ActEdt, "DS> Record " & RecIdx & ": " & ex.Message, True)
                    Exit Do
                End Try
                ShpLst.Add(ShpRdr.Geometry)
                Dim RecDic As New Dictionary(Of String, String)
                For Each DbfFld As DbfField In ShpRdr.Fields
                    RecDic(DbfFld.Name) = If(DbfFld.Value Is Nothing, "", System.Convert.ToString(DbfFld.Value, Globalization.CultureInfo.InvariantCulture))
                Next
                DatLst.Add(RecDic)
                RecIdx += 1
            Loop
        End Using
    End Sub

    ''' <summary>The field values of a record by field name</summary>
    Public Function ReadData(RecIdx As Integer) As Dictionary(Of String, String)
        Return DatLst(RecIdx)
    End Function

    ''' <summary>The (first) point of a record</summary>
    Public Function ReadPoint(RecIdx As Integer) As Point3d
        Dim ShpGeo As Geometry = ShpLst(RecIdx)
        If ShpGeo Is Nothing OrElse ShpGeo.IsEmpty Then Return Point3d.Origin
        Return ToPoint(ShpGeo.Coordinates(0))
    End Function

    ''' <summary>The parts of a record: lines, or polygon rings (outer ring first), each as its points</summary>
    Public Function ReadPoints(RecIdx As Integer) As List(Of List(Of Point3d))
        Dim PrtLst As New List(Of List(Of Point3d))
        Dim ShpGeo As Geometry = ShpLst(RecIdx)
        If ShpGeo Is Nothing Then Return PrtLst
        For GeoIdx As Integer = 0 To ShpGeo.NumGeometries - 1
            Dim SubGeo As Geometry = ShpGeo.GetGeometryN(GeoIdx)
            If TypeOf SubGeo Is Polygon Then
                Dim CurPol As Polygon = SubGeo
                PrtLst.Add(ToPoints(CurPol.ExteriorRing.Coordinates))
                For Each HolRng As LineString In CurPol.InteriorRings
                    PrtLst.Add(ToPoints(HolRng.Coordinates))
                Next
            Else
                PrtLst.Add(ToPoints(SubGeo.Coordinates))
            End If
        Next
        Return PrtLst
    End Function

    ''' <summary>Start a new shapefile of a shape type code; the file is written from the first record on</summary>
    Public Sub Create(FilNam As String, ShpCod As Integer)
        OutPth = FilNam
        FileCode = ShpCod
        FieldList.Clear()
    End Sub

    ''' <summary>The fields of the new file</summary>
    Public Sub AddFields(FldLst As List(Of GenDataTable.DataField))
        FieldList.AddRange(FldLst)
    End Sub

    ''' <summary>The shape of the next record: one point</summary>
    Public Sub WritePoint(NewPnt As Point3d)
        FlushPending()
        Dim GeoFac As New GeometryFactory
        PndGeo = GeoFac.CreatePoint(ToCoordinate(NewPnt))
    End Sub

    ''' <summary>The shape of the next record: its parts (lines, or closed rings for polygons)</summary>
    Public Sub WritePoints(PrtLst As List(Of List(Of Point3d)))
        FlushPending()
        Dim GeoFac As New GeometryFactory
        Select Case FileType
            Case ShapeSupport.ShapeType.Polygon, ShapeSupport.ShapeType.PolygonZ, ShapeSupport.ShapeType.PolygonM
                Dim PolLst As New List(Of Polygon)
                For Each PrtPts As List(Of Point3d) In PrtLst
                    Dim CrdLst As List(Of Coordinate) = PrtPts.Select(Function(PrtPnt) ToCoordinate(PrtPnt)).ToList
                    If CrdLst.Count > 0 AndAlso Not CrdLst(0).Equals2D(CrdLst(CrdLst.Count - 1)) Then CrdLst.Add(CrdLst(0).Copy)
                    If CrdLst.Count >= 4 Then PolLst.Add(GeoFac.CreatePolygon(CrdLst.ToArray))
                Next
                PndGeo = GeoFac.CreateMultiPolygon(PolLst.ToArray)
            Case Else
                Dim LinLst As New List(Of LineString)
                For Each PrtPts As List(Of Point3d) In PrtLst
                    If PrtPts.Count >= 2 Then LinLst.Add(GeoFac.CreateLineString(PrtPts.Select(Function(PrtPnt) ToCoordinate(PrtPnt)).ToArray))
                Next
                PndGeo = GeoFac.CreateMultiLineString(LinLst.ToArray)
        End Select
    End Sub

    ''' <summary>The field values of the record whose shape was written last, and write that record</summary>
    Public Sub WriteData(RecDic As Dictionary(Of String, String))
        OpenWriter()
        For FldIdx As Integer = 0 To ShpWtr.Fields.Count - 1
            ' * Looked up by the field list's full name: the file keeps only its first 10 characters
            Dim DbfFld As DbfField = ShpWtr.Fields(FldIdx)
            Dim ValTxt As String = Nothing
            If RecDic IsNot Nothing AndAlso RecDic.TryGetValue(FieldList(FldIdx).FldNam, ValTxt) AndAlso ValTxt <> "" Then
                DbfFld.Value = FieldValue(DbfFld, ValTxt)
            Else
                DbfFld.Value = Nothing
            End If
        Next
        ShpWtr.Geometry = PndGeo
        ShpWtr.Write()
        PndGeo = Nothing
    End Sub

    ''' <summary>Write a shape still waiting for its field values, with empty fields</summary>
    Private Sub FlushPending()
        If PndGeo IsNot Nothing Then WriteData(Nothing)
    End Sub

    Private Sub OpenWriter()
        If ShpWtr IsNot Nothing Then Exit Sub
        Dim WtrOpt As New ShapefileWriterOptions(CType(FileCode, NetTopologySuite.IO.Esri.ShapeType))
        For Each FldDef As GenDataTable.DataField In FieldList
            Dim FldNam As String = If(FldDef.FldNam.Length > 10, FldDef.FldNam.Substring(0, 10), FldDef.FldNam)
            Select Case ShapeSupport.ShapeDataType(FldDef)
                Case "Double" : WtrOpt.AddNumericDoubleField(FldNam)
                Case "Integer" : WtrOpt.AddNumericInt32Field(FldNam)
                Case "Long" : WtrOpt.AddNumericInt64Field(FldNam)
                Case Else : WtrOpt.AddCharacterField(FldNam, Math.Max(1, Math.Min(254, FldDef.FldLen)))
            End Select
        Next
        ShpWtr = NetTopologySuite.IO.Esri.Shapefile.OpenWrite(OutPth, WtrOpt)
    End Sub

    Private Shared Function FieldValue(DbfFld As DbfField, ValTxt As String) As Object
        Dim InvCul As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Select Case True
            Case TypeOf DbfFld Is DbfNumericInt32Field : Return CInt(Double.Parse(ValTxt, InvCul))
            Case TypeOf DbfFld Is DbfNumericInt64Field : Return CLng(Double.Parse(ValTxt, InvCul))
            Case TypeOf DbfFld Is DbfNumericDoubleField : Return Double.Parse(ValTxt, InvCul)
            Case Else : Return ValTxt
        End Select
    End Function

    Private Shared Function ToPoint(CurCrd As Coordinate) As Point3d
        Return New Point3d(CurCrd.X, CurCrd.Y, If(Double.IsNaN(CurCrd.Z), 0, CurCrd.Z))
    End Function

    Private Shared Function ToPoints(CrdAry As Coordinate()) As List(Of Point3d)
        Return CrdAry.Select(Function(CurCrd) ToPoint(CurCrd)).ToList
    End Function

    Private Function ToCoordinate(CurPnt As Point3d) As Coordinate
        If FileCode >= 10 AndAlso FileCode < 20 Then Return New CoordinateZ(CurPnt.X, CurPnt.Y, CurPnt.Z)
        Return New Coordinate(CurPnt.X, CurPnt.Y)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If OutPth <> "" Then
            FlushPending()
            ' * A file with no record still gets its header files
            OpenWriter()
            ShpWtr.Dispose()
            ShpWtr = Nothing
            OutPth = ""
        End If
    End Sub

End Class
