Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Parcels: each is a named group "DSPG_" + parcel name (its description is the group's) holding
''' the parcel's closed boundary polyline, which carries the parcel's data fields, and the objects
''' added to it, such as its label. All members need an open transaction.
''' </summary>
Public Module Parcels

    Private Const GrpPfx As String = "DSPG_"

    ''' <summary>A parcel's boundary as a polyline</summary>
    Public Structure ParcelInfo
        Dim PlnObj As Polyline
    End Structure

    ''' <summary>Return the names of the drawing's parcels</summary>
    Public Function List() As List(Of String)
        Return SupExtGroup.GroupList(GrpPfx & "*").Select(Function(GrpNam) GrpNam.Substring(GrpPfx.Length)).ToList
    End Function

    ''' <summary>
    ''' Make a closed polyline of three or more vertices the boundary of a new parcel (closing it
    ''' when open) and return its id; Null when the name is in use or the polyline encloses no area.
    ''' </summary>
    Public Function AddPolyline(ParNam As String, PlnOid As ObjectId, ParDes As String) As ObjectId
        Dim CurPln As Polyline = TryCast(PlnOid.GetObject(OpenMode.ForRead), Polyline)
        If CurPln Is Nothing OrElse CurPln.NumberOfVertices < 3 OrElse List.Contains(ParNam) Then Return ObjectId.Null
        CurPln.UpgradeOpen()
        CurPln.Closed = True
        If CurPln.Area <= 0 Then Return ObjectId.Null
        Dim ParGrp As Group = SupExtGroup.GroupAdd(GrpPfx & ParNam, If(ParDes, ""))
        SupExtGroup.AddObjectIds(ParGrp, New List(Of ObjectId) From {PlnOid})
        Return PlnOid
    End Function

    ''' <summary>Write data fields to a parcel's boundary, under an application name (DSMW_XDATA when Nothing)</summary>
    Public Sub SetExtended(ParNam As String, XdaDic As Dictionary(Of String, String), AppNam As String)
        Dim BndOid As ObjectId = Boundary(ParNam)
        If BndOid.IsNull Then Exit Sub
        SupExtEntity.SetExtended(BndOid.GetObject(OpenMode.ForWrite), XdaDic, If(AppNam, "DSMW_XDATA"))
    End Sub

    ''' <summary>Add an object to a parcel, e.g. its label; a Null id adds nothing</summary>
    Public Sub ObjectAdd(ParNam As String, ObjOid As ObjectId)
        If ObjOid.IsNull Then Exit Sub
        Dim ParGrp As Group = SupExtGroup.GroupByName(GrpPfx & ParNam)
        If ParGrp Is Nothing Then Exit Sub
        ParGrp.UpgradeOpen()
        SupExtGroup.AddObjectIds(ParGrp, New List(Of ObjectId) From {ObjOid})
    End Sub

    ''' <summary>
    ''' Return a parcel's boundary: the drawing's polyline opened for write when OpnWrt, else a copy
    ''' that is in no drawing (the caller disposes it). PlnObj is Nothing for an unknown parcel.
    ''' </summary>
    Public Function GetData(ParNam As String, OpnWrt As Boolean) As ParcelInfo
        Dim ParInf As New ParcelInfo
        Dim BndOid As ObjectId = Boundary(ParNam)
        If BndOid.IsNull Then Return ParInf
        Dim BndPln As Polyline = BndOid.GetObject(If(OpnWrt, OpenMode.ForWrite, OpenMode.ForRead))
        ParInf.PlnObj = If(OpnWrt, BndPln, CType(BndPln.Clone, Polyline))
        Return ParInf
    End Function

    ''' <summary>The id of a parcel's boundary polyline, Null for an unknown parcel</summary>
    Private Function Boundary(ParNam As String) As ObjectId
        Dim ParGrp As Group = SupExtGroup.GroupByName(GrpPfx & ParNam)
        If ParGrp Is Nothing Then Return ObjectId.Null
        Return SupExtGroup.ObjectIds(ParGrp, "LWPOLYLINE").FirstOrDefault
    End Function

End Module
