Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Extended properties: the general and geometric properties of a drawing object as text, keyed
''' by property name, as a dictionary for one object or as a table for many.
''' </summary>
Public Module ExtProperties

    ''' <summary>Return the extended properties of an object; an object that is not an entity gives its handle only</summary>
    Public Function GetProperties(OidVal As ObjectId) As Dictionary(Of String, String)

        Dim PrpDic As New Dictionary(Of String, String)

        ' * Identify the object
        PrpDic.Add("Handle", OidVal.Handle.Value.ToString("X"))
        PrpDic.Add("ObjectType", OidVal.ObjectClass.DxfName)

        Dim CurEnt As Entity = TryCast(OidVal.GetObject(OpenMode.ForRead), Entity)
        If CurEnt Is Nothing Then Return PrpDic

        ' * General properties
        PrpDic.Add("Layer", CurEnt.Layer)
        PrpDic.Add("Color", ColorText(CurEnt))
        PrpDic.Add("Linetype", CurEnt.Linetype)
        PrpDic.Add("LinetypeScale", NumText(CurEnt.LinetypeScale))

        ' * Geometry by kind of object
        If TypeOf CurEnt Is BlockReference Then
            Dim BlkRef As BlockReference = CurEnt
            PrpDic.Add("Name", BlkRef.Name)
            AddPoint(PrpDic, "Position", BlkRef.Position)
            PrpDic.Add("Rotation", NumText(GenMath.Math2Azimuth(BlkRef.Rotation)))
            PrpDic.Add("Scale", NumText(BlkRef.ScaleFactors.X))
            ' * Attribute values keyed by tag
            For Each AtrKvp As KeyValuePair(Of String, String) In SupExtBlockRef.GetAttributes(BlkRef)
                If Not PrpDic.ContainsKey(AtrKvp.Key) Then PrpDic.Add(AtrKvp.Key, AtrKvp.Value)
            Next
        ElseIf TypeOf CurEnt Is DBText Then
            Dim CurTxt As DBText = CurEnt
            PrpDic.Add("Contents", CurTxt.TextString)
            PrpDic.Add("Height", NumText(CurTxt.Height))
            AddPoint(PrpDic, "Position", CurTxt.Position)
        ElseIf TypeOf CurEnt Is MText Then
            Dim CurMtx As MText = CurEnt
            PrpDic.Add("Contents", CurMtx.Contents)
            PrpDic.Add("Height", NumText(CurMtx.TextHeight))
            AddPoint(PrpDic, "Position", CurMtx.Location)
        ElseIf TypeOf CurEnt Is DBPoint Then
            AddPoint(PrpDic, "Position", CType(CurEnt, DBPoint).Position)
        ElseIf TypeOf CurEnt Is Curve Then
            Dim CurCrv As Curve = CurEnt
            AddPoint(PrpDic, "Start", CurCrv.StartPoint)
            AddPoint(PrpDic, "End", CurCrv.EndPoint)
            PrpDic.Add("Length", NumText(CurCrv.GetDistanceAtParameter(CurCrv.EndParam)))
            If TypeOf CurEnt Is Circle Then
                AddPoint(PrpDic, "Center", CType(CurEnt, Circle).Center)
                PrpDic.Add("Radius", NumText(CType(CurEnt, Circle).Radius))
            ElseIf TypeOf CurEnt Is Arc Then
                AddPoint(PrpDic, "Center", CType(CurEnt, Arc).Center)
                PrpDic.Add("Radius", NumText(CType(CurEnt, Arc).Radius))
            End If
            If CurCrv.Closed Then PrpDic.Add("Area", NumText(CurCrv.Area))
        End If

        Return PrpDic

    End Function

    ''' <summary>Return one table "Properties" with a row of extended properties per object, joined on Handle</summary>
    Public Function GetDataSet(OidLst As List(Of ObjectId)) As DataSet

        Dim PrpSet As New DataSet
        Dim PrpTbl As DataTable = PrpSet.Tables.Add("Properties")
        PrpTbl.Columns.Add("Handle", GetType(String))

        ' * One row per object; columns are added as new property names appear
        For Each ObjOid As ObjectId In OidLst
            Dim PrpDic As Dictionary(Of String, String) = GetProperties(ObjOid)
            Dim PrpRow As DataRow = PrpTbl.NewRow
            For Each PrpKvp As KeyValuePair(Of String, String) In PrpDic
                If Not PrpTbl.Columns.Contains(PrpKvp.Key) Then PrpTbl.Columns.Add(PrpKvp.Key, GetType(String))
                PrpRow(PrpKvp.Key) = PrpKvp.Value
            Next
            PrpTbl.Rows.Add(PrpRow)
        Next

        Return PrpSet

    End Function

    ''' <summary>Colour as shown in a property list: ByLayer, ByBlock or the index</summary>
    Private Function ColorText(CurEnt As Entity) As String
        Select Case CurEnt.ColorIndex
            Case 256 : Return "ByLayer"
            Case 0 : Return "ByBlock"
            Case Else : Return CurEnt.ColorIndex.ToString
        End Select
    End Function

    ''' <summary>Number at the drawing's linear precision (LUPREC)</summary>
    Private Function NumText(NumVal As Double) As String
        Return NumVal.ToString("F" & SupExtDatabase.ActDbs.Luprec.ToString)
    End Function

    ''' <summary>Add a point as three entries: "Name X", "Name Y", "Name Z"</summary>
    Private Sub AddPoint(PrpDic As Dictionary(Of String, String), PrpNam As String, PrpPnt As Point3d)
        PrpDic.Add(PrpNam & " X", NumText(PrpPnt.X))
        PrpDic.Add(PrpNam & " Y", NumText(PrpPnt.Y))
        PrpDic.Add(PrpNam & " Z", NumText(PrpPnt.Z))
    End Sub

    ''' <summary>Native class names of the object types offered for linking and export, with their DXF names</summary>
    Public ReadOnly Property DxfNameDict As Dictionary(Of String, String)
        Get
            Return New Dictionary(Of String, String) From {
                {"AcDbArc", "ARC"}, {"AcDbBlockReference", "INSERT"}, {"AcDbCircle", "CIRCLE"},
                {"AcDbLine", "LINE"}, {"AcDbMText", "MTEXT"}, {"AcDbPoint", "POINT"},
                {"AcDbPolyline", "LWPOLYLINE"}, {"AcDb2dPolyline", "POLYLINE"}, {"AcDb3dPolyline", "POLYLINE"},
                {"AcDbRasterImage", "IMAGE"}, {"AcDbText", "TEXT"}}
        End Get
    End Property

    ''' <summary>Return the names of the extended properties of an object, in GetProperties order</summary>
    Public Function GetFieldNames(OidVal As ObjectId) As List(Of String)
        Return New List(Of String)(GetProperties(OidVal).Keys)
    End Function

End Module
