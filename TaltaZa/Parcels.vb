Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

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

    ''' <summary>
    ''' One course of a parcel's boundary: a line (Radius 0) or a curve with its radius, delta
    ''' (degrees, negative turning right) and arc length. Azimuth and Distance are the chord's.
    ''' </summary>
    Public Structure ParcelCourse
        Dim BegPnt As Point3d
        Dim EndPnt As Point3d
        Dim Azimuth As Double
        Dim Distance As Double
        Dim Radius As Double
        Dim Delta As Double
        Dim ArcLen As Double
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

    ''' <summary>Return a parcel's description (its group's), "" for an unknown parcel</summary>
    Public Function Description(ParNam As String) As String
        Dim ParGrp As Group = SupExtGroup.GroupByName(GrpPfx & ParNam)
        Return If(ParGrp Is Nothing, "", ParGrp.Description)
    End Function

    ''' <summary>Give a parcel a new name; False when the parcel is unknown or the new name in use</summary>
    Public Function Rename(ParNam As String, NewNam As String) As Boolean
        If Not List.Contains(ParNam) OrElse List.Contains(NewNam) OrElse Not GenStrings.IsValid(NewNam) Then Return False
        Dim GrpDic As DBDictionary = SupExtDatabase.ActDbs.GroupDictionaryId.GetObject(OpenMode.ForWrite)
        GrpDic.SetName(GrpPfx & ParNam, GrpPfx & NewNam)
        Return True
    End Function

    ''' <summary>Delete a parcel: its group goes, its boundary and other objects stay in the drawing</summary>
    Public Sub Delete(ParNam As String)
        Dim ParGrp As Group = SupExtGroup.GroupByName(GrpPfx & ParNam)
        If ParGrp Is Nothing Then Exit Sub
        ParGrp.UpgradeOpen()
        ParGrp.Erase()
    End Sub

    ''' <summary>Return the courses of a parcel's boundary in its vertex order, closing course last</summary>
    Public Function Courses(ParNam As String) As List(Of ParcelCourse)
        Dim CrsLst As New List(Of ParcelCourse)
        Dim ParInf As ParcelInfo = GetData(ParNam, False)
        If ParInf.PlnObj Is Nothing Then Return CrsLst
        Using ParInf.PlnObj
            Dim VtxLst As List(Of Vertex3d) = GenFigures.GetData(ParInf.PlnObj)
            For VtxIdx As Integer = 0 To VtxLst.Count - 1
                ' * Every course runs to the next vertex, the last one back to the first
                Dim CurCrs As New ParcelCourse
                CurCrs.BegPnt = VtxLst(VtxIdx).Point
                CurCrs.EndPnt = VtxLst((VtxIdx + 1) Mod VtxLst.Count).Point
                CurCrs.Azimuth = ExtMath.Azimuth(CurCrs.BegPnt, CurCrs.EndPnt)
                CurCrs.Distance = SupExtPoint3d.To2D(CurCrs.BegPnt).GetDistanceTo(SupExtPoint3d.To2D(CurCrs.EndPnt))
                Dim CurBul As Double = VtxLst(VtxIdx).Bulge
                If CurBul <> 0 AndAlso CurCrs.Distance > 0 Then
                    ' * The bulge is the tangent of a quarter of the included angle
                    Dim IncAng As Double = 4 * Math.Atan(CurBul)
                    CurCrs.Radius = CurCrs.Distance / (2 * Math.Sin(Math.Abs(IncAng) / 2))
                    CurCrs.Delta = IncAng * 180.0 / Math.PI
                    CurCrs.ArcLen = CurCrs.Radius * Math.Abs(IncAng)
                End If
                CrsLst.Add(CurCrs)
            Next
        End Using
        Return CrsLst
    End Function

    ''' <summary>The id of a parcel's boundary polyline, Null for an unknown parcel</summary>
    Private Function Boundary(ParNam As String) As ObjectId
        Dim ParGrp As Group = SupExtGroup.GroupByName(GrpPfx & ParNam)
        If ParGrp Is Nothing Then Return ObjectId.Null
        Return SupExtGroup.ObjectIds(ParGrp, "LWPOLYLINE").FirstOrDefault
    End Function

End Module
