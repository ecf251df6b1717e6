' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: coordinate systems, their catalogue,
' transformations and the drawing's geolocation object), written for the TaltaZa project from its
' callers. It is not BricsCAD's code. The catalogue is a small table of systems defined here in WKT;
' the projection work is done by the ProjNET package. Setting a geolocation object's coordinate system
' sets the drawing's CGEOCS.

Imports System.Globalization
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    ''' <summary>Drawing units (INSUNITS values).</summary>
    Public Enum UnitsValue
        Undefined = 0
        Inches = 1
        Feet = 2
        Miles = 3
        Millimeters = 4
        Centimeters = 5
        Meters = 6
        Kilometers = 7
        Microinches = 8
        Mils = 9
        Yards = 10
        Angstroms = 11
        Nanometers = 12
        Microns = 13
        Decimeters = 14
        Dekameters = 15
        Hectometers = 16
        Gigameters = 17
        Astronomical = 18
        LightYears = 19
        Parsecs = 20
        USSurveyFeet = 21
    End Enum

    Public Enum GeoCSType
        Unknown = 0
        Arbitrary = 1
        Geographic = 2
        Projected = 3
    End Enum

    ''' <summary>A 2D box (min and max corner).</summary>
    Public Structure Extents2d

        Public Sub New(min As Point2d, max As Point2d)
            MinPoint = min
            MaxPoint = max
        End Sub

        Public Sub New(minX As Double, minY As Double, maxX As Double, maxY As Double)
            Me.New(New Point2d(minX, minY), New Point2d(maxX, maxY))
        End Sub

        Public ReadOnly Property MinPoint As Point2d
        Public ReadOnly Property MaxPoint As Point2d
    End Structure

    ''' <summary>The datum of a coordinate system.</summary>
    Public Class GeoDatum

        Friend Sub New(id As String)
            Me.Id = id
        End Sub

        Public ReadOnly Property Id As String
    End Class

    ''' <summary>A coordinate system of the catalogue.</summary>
    Public Class GeoCoordinateSystem
        Implements IDisposable

        Friend ReadOnly Def As GeoCatalogue.SysDef

        Friend Sub New(SysDef As GeoCatalogue.SysDef)
            Def = SysDef
        End Sub

        ''' <summary>The catalogue system with this ID (case ignored); an unknown ID throws.</summary>
        Public Shared Function Create(coordinateSystemId As String) As GeoCoordinateSystem
            Dim SysDef As GeoCatalogue.SysDef = GeoCatalogue.Find(coordinateSystemId)
            If SysDef Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "Unknown coordinate system " & coordinateSystemId)
            Return New GeoCoordinateSystem(SysDef)
        End Function

        Public ReadOnly Property ID As String
            Get
                Return Def.Id
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return Def.Description
            End Get
        End Property

        Public ReadOnly Property EPSGcode As Integer
            Get
                Return Def.Epsg
            End Get
        End Property

        Public ReadOnly Property Type As GeoCSType
            Get
                ' This stub only ever gives Geographic or Projected, chosen by the catalogue's
                ' Projected flag; BricsCAD can also report Arbitrary for a system of that kind,
                ' and no system here yields it.
                Return If(Def.Projected, GeoCSType.Projected, GeoCSType.Geographic)
            End Get
        End Property

        Public ReadOnly Property Unit As UnitsValue
            Get
                Return Def.Unit
            End Get
        End Property

        Public ReadOnly Property Datum As GeoDatum
            Get
                Return New GeoDatum(Def.Datum)
            End Get
        End Property

        ''' <summary>The area of use in longitude (X) and latitude (Y).</summary>
        Public ReadOnly Property GeodeticExtents As Extents2d
            Get
                Return Def.GeoExt
            End Get
        End Property

        ''' <summary>The area of use in the system's own coordinates (corners of the geodetic box projected).</summary>
        Public ReadOnly Property CartesianExtents As Extents2d
            Get
                If Not Def.Projected Then Return Def.GeoExt
                Dim CrnPts As New Point3dCollection
                For Each LonVal As Double In {Def.GeoExt.MinPoint.X, (Def.GeoExt.MinPoint.X + Def.GeoExt.MaxPoint.X) / 2, Def.GeoExt.MaxPoint.X}
                    For Each LatVal As Double In {Def.GeoExt.MinPoint.Y, Def.GeoExt.MaxPoint.Y}
                        CrnPts.Add(New Point3d(LonVal, LatVal, 0))
                    Next
                Next
                Dim PrjPts As Point3dCollection = GeoCoordinateTransformer.TransformPoints(GeoCatalogue.GeoId, Def.Id, CrnPts)
                Dim MinX As Double = Double.MaxValue, MinY As Double = Double.MaxValue
                Dim MaxX As Double = Double.MinValue, MaxY As Double = Double.MinValue
                For Each PrjPnt As Point3d In PrjPts
                    MinX = Math.Min(MinX, PrjPnt.X) : MinY = Math.Min(MinY, PrjPnt.Y)
                    MaxX = Math.Max(MaxX, PrjPnt.X) : MaxY = Math.Max(MaxY, PrjPnt.Y)
                Next
                Return New Extents2d(MinX, MinY, MaxX, MaxY)
            End Get
        End Property

        Public ReadOnly Property WktRepresentation As String
            Get
                Return Def.Wkt
            End Get
        End Property

        Public ReadOnly Property XmlRepresentation As String
            Get
                Return "<?xml version=""1.0"" encoding=""UTF-16"" standalone=""no""?>" & vbCrLf &
                       "<Dictionary><ProjectedCoordinateSystem id=""" & Def.Id & """><Name>" & Def.Description &
                       "</Name><Authority>EPSG</Authority><Code>" & Def.Epsg & "</Code><Wkt>" &
                       Security.SecurityElement.Escape(Def.Wkt) & "</Wkt></ProjectedCoordinateSystem></Dictionary>"
            End Get
        End Property

        ''' <summary>
        ''' This Dispose is empty in this stub because nothing native is held. In BricsCAD these
        ''' classes wrap native objects, and Dispose releases them, so callers should still dispose
        ''' them.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>A named group of catalogue systems.</summary>
    Public Class GeoCoordinateCategory
        Implements IDisposable

        Private ReadOnly SysLst As List(Of GeoCatalogue.SysDef)

        Private Sub New(id As String, SysLst As List(Of GeoCatalogue.SysDef))
            Me.ID = id
            Me.SysLst = SysLst
        End Sub

        ''' <summary>Every category of the catalogue, in catalogue order.</summary>
        Public Shared Function CreateAll() As GeoCoordinateCategory()
            Dim CatLst As New List(Of GeoCoordinateCategory)
            For Each CatNam As String In GeoCatalogue.Systems.Select(Function(SysDef) SysDef.Category).Distinct
                Dim CatNam1 As String = CatNam
                CatLst.Add(New GeoCoordinateCategory(CatNam, GeoCatalogue.Systems.Where(Function(SysDef) SysDef.Category = CatNam1).ToList))
            Next
            Return CatLst.ToArray
        End Function

        Public ReadOnly Property ID As String

        Public ReadOnly Property NumOfCoordinate As Integer
            Get
                Return SysLst.Count
            End Get
        End Property

        Public Function GetCoordinateAt(index As Integer) As GeoCoordinateSystem
            Return New GeoCoordinateSystem(SysLst(index))
        End Function

        ''' <summary>
        ''' This Dispose is empty in this stub, unlike BricsCAD's, which releases the wrapped native
        ''' category.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Transforms points between two catalogue systems (X = longitude, Y = latitude for geographic ones).</summary>
    Public Class GeoCoordinateTransformer
        Implements IDisposable

        Private ReadOnly MthTrn As MathTransform

        Private Sub New(SrcDef As GeoCatalogue.SysDef, TarDef As GeoCatalogue.SysDef)
            Dim TrnFac As New CoordinateTransformationFactory
            MthTrn = TrnFac.CreateFromCoordinateSystems(GeoCatalogue.Parsed(SrcDef), GeoCatalogue.Parsed(TarDef)).MathTransform
        End Sub

        ''' <summary>A transformer from one system to another; an unknown ID throws.</summary>
        Public Shared Function Create(sourceCoordSysId As String, destCoordSysId As String) As GeoCoordinateTransformer
            Dim SrcDef As GeoCatalogue.SysDef = GeoCatalogue.Find(sourceCoordSysId)
            Dim TarDef As GeoCatalogue.SysDef = GeoCatalogue.Find(destCoordSysId)
            If SrcDef Is Nothing OrElse TarDef Is Nothing Then
                Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "Unknown coordinate system " & If(SrcDef Is Nothing, sourceCoordSysId, destCoordSysId))
            End If
            Return New GeoCoordinateTransformer(SrcDef, TarDef)
        End Function

        Public Function TransformPoint(point As Point3d) As Point3d
            Dim NewCrd As Double() = MthTrn.Transform(New Double() {point.X, point.Y})
            Return New Point3d(NewCrd(0), NewCrd(1), point.Z)
        End Function

        Public Function TransformPoints(points As Point3dCollection) As Point3dCollection
            Dim NewPts As New Point3dCollection
            For Each OldPnt As Point3d In points
                NewPts.Add(TransformPoint(OldPnt))
            Next
            Return NewPts
        End Function

        Public Shared Function TransformPoint(sourceCoordSysId As String, destCoordSysId As String, point As Point3d) As Point3d
            Using PrjTrn As GeoCoordinateTransformer = Create(sourceCoordSysId, destCoordSysId)
                Return PrjTrn.TransformPoint(point)
            End Using
        End Function

        Public Shared Function TransformPoints(sourceCoordSysId As String, destCoordSysId As String, points As Point3dCollection) As Point3dCollection
            Using PrjTrn As GeoCoordinateTransformer = Create(sourceCoordSysId, destCoordSysId)
                Return PrjTrn.TransformPoints(points)
            End Using
        End Function

        ''' <summary>
        ''' This Dispose is empty in this stub, unlike BricsCAD's, which releases the wrapped native
        ''' transformer.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' The drawing's geolocation object (one per drawing, reached by Database.GeoDataObject). Its
    ''' coordinate system is the drawing's CGEOCS.
    ''' </summary>
    Public Class GeoLocationData
        Inherits DBObject

        Public Property BlockTableRecordId As ObjectId

        ''' <summary>Adds the object to the database of its block (BlockTableRecordId must be set).</summary>
        Public Function PostToDb() As ObjectId
            If BlockTableRecordId.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullObjectId)
            Return BlockTableRecordId.Dbs.AddObject(Me, BlockTableRecordId)
        End Function

        Public Property CoordinateSystem As String
            Get
                If Dbs Is Nothing Then Return SysNam
                Return CStr(Dbs.HdrVar("CGEOCS"))
            End Get
            Set(value As String)
                SysNam = value
                If Dbs IsNot Nothing Then Dbs.HdrVar("CGEOCS") = value
            End Set
        End Property
        Private SysNam As String = ""

        ''' <summary>Erases the object; the drawing has no coordinate system afterwards.</summary>
        Public Sub EraseFromDb()
            [Erase]()
            Dbs.HdrVar("CGEOCS") = ""
        End Sub
    End Class

    ''' <summary>The stand-in's catalogue of coordinate systems.</summary>
    Friend Module GeoCatalogue

        Friend Const GeoId As String = "LL84"

        Friend Class SysDef
            Public Id As String
            Public Category As String
            Public Epsg As Integer
            Public Description As String
            Public Datum As String
            Public Unit As UnitsValue
            Public Projected As Boolean
            Public GeoExt As Extents2d
            Public Wkt As String
        End Class

        Private Const WgsGeo As String = "GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563,AUTHORITY[""EPSG"",""7030""]],AUTHORITY[""EPSG"",""6326""]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433],AUTHORITY[""EPSG"",""4326""]]"
        Private Const NadGeo As String = "GEOGCS[""NAD83"",DATUM[""North_American_Datum_1983"",SPHEROID[""GRS 1980"",6378137,298.257222101,AUTHORITY[""EPSG"",""7019""]],TOWGS84[0,0,0,0,0,0,0],AUTHORITY[""EPSG"",""6269""]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433],AUTHORITY[""EPSG"",""4269""]]"
        Private Const UsfUni As String = "UNIT[""US survey foot"",0.304800609601219]"
        Private Const MtrUni As String = "UNIT[""metre"",1]"

        Friend ReadOnly Systems As New List(Of SysDef)
        Private ReadOnly PrsTbl As New Dictionary(Of SysDef, ProjNet.CoordinateSystems.CoordinateSystem)

        Sub New()
            AddGeo("LL84", "World", 4326, "WGS84 datum, Latitude-Longitude; Degrees", "WGS84", WgsGeo)
            AddGeo("LL83", "North America", 4269, "NAD83 datum, Latitude-Longitude; Degrees", "NAD83", NadGeo)
            AddPrj("WGS84.PseudoMercator", "World", 3857, "WGS84 Web Mercator (Pseudo Mercator)", "WGS84", UnitsValue.Meters, -180, -85, 180, 85,
                   WgsGeo, "Popular_Visualisation_Pseudo_Mercator", {0, 1, 0, 0}, MtrUni)
            For Each ZonNum As Integer In {31, 32, 33}
                Dim CenLon As Integer = ZonNum * 6 - 183
                AddPrj("UTM84-" & ZonNum & "N", "UTM, WGS84", 32600 + ZonNum, "UTM with WGS84, Northern Hemisphere, Zone " & ZonNum, "WGS84", UnitsValue.Meters,
                       CenLon - 3, 0, CenLon + 3, 84, WgsGeo, "Transverse_Mercator",
                       {0, CenLon, 0.9996, 500000, 0}, MtrUni)
            Next
            For Each ZonNum As Integer In {10, 15, 18}
                Dim CenLon As Integer = ZonNum * 6 - 183
                AddPrj("UTM83-" & ZonNum, "UTM, NAD83", 26900 + ZonNum, "UTM with NAD83, Zone " & ZonNum & ", Meter", "NAD83", UnitsValue.Meters,
                       CenLon - 3, 23, CenLon + 3, 84, NadGeo, "Transverse_Mercator",
                       {0, CenLon, 0.9996, 500000, 0}, MtrUni)
            Next
            AddPrj("CA83IIIF", "USA, California", 2227, "NAD83 California State Planes, Zone III, US Foot", "NAD83", UnitsValue.Feet, -123.02, 36.73, -117.83, 38.71,
                   NadGeo, "Lambert_Conformal_Conic_2SP",
                   {38.43333333333333, 37.06666666666667, 36.5,
                    -120.5, 6561666.667, 1640416.667}, UsfUni)
            AddPrj("TX83-CF", "USA, Texas", 2277, "NAD83 Texas State Planes, Central Zone, US Foot", "NAD83", UnitsValue.Feet, -106.66, 29.78, -93.5, 32.27,
                   NadGeo, "Lambert_Conformal_Conic_2SP",
                   {31.88333333333333, 30.11666666666667, 29.66666666666667,
                    -100.3333333333333, 2296583.333, 9842500}, UsfUni)
            AddPrj("TX83-C", "USA, Texas", 32139, "NAD83 Texas State Planes, Central Zone, Meter", "NAD83", UnitsValue.Meters, -106.66, 29.78, -93.5, 32.27,
                   NadGeo, "Lambert_Conformal_Conic_2SP",
                   {31.88333333333333, 30.11666666666667, 29.66666666666667,
                    -100.3333333333333, 700000, 3000000}, MtrUni)
        End Sub

        Private Sub AddGeo(SysId As String, CatNam As String, EpsCod As Integer, DesStr As String, DatNam As String, WktStr As String)
            Systems.Add(New SysDef With {.Id = SysId, .Category = CatNam, .Epsg = EpsCod, .Description = DesStr, .Datum = DatNam,
                                         .Unit = UnitsValue.Undefined, .Projected = False, .GeoExt = New Extents2d(-180, -90, 180, 90), .Wkt = WktStr})
        End Sub

        Private Sub AddPrj(SysId As String, CatNam As String, EpsCod As Integer, DesStr As String, DatNam As String, UniVal As UnitsValue,
                           MinLon As Double, MinLat As Double, MaxLon As Double, MaxLat As Double,
                           GeoWkt As String, PrjNam As String, PrmLst As Double(), UniWkt As String)
            Dim WktStr As New Text.StringBuilder
            WktStr.Append("PROJCS[""" & DesStr & """," & GeoWkt & ",PROJECTION[""" & PrjNam & """]")
            For PrmIdx As Integer = 0 To PrmLst.Length - 1
                WktStr.Append(",PARAMETER[""" & PrmNam(PrjNam, PrmIdx) & """," & PrmLst(PrmIdx).ToString("R", CultureInfo.InvariantCulture) & "]")
            Next
            WktStr.Append("," & UniWkt & ",AXIS[""Easting"",EAST],AXIS[""Northing"",NORTH],AUTHORITY[""EPSG"",""" & EpsCod & """]]")
            Systems.Add(New SysDef With {.Id = SysId, .Category = CatNam, .Epsg = EpsCod, .Description = DesStr, .Datum = DatNam,
                                         .Unit = UniVal, .Projected = True, .GeoExt = New Extents2d(MinLon, MinLat, MaxLon, MaxLat), .Wkt = WktStr.ToString})
        End Sub

        ''' <summary>Parameter names in the order the catalogue lists their values.</summary>
        Private Function PrmNam(PrjNam As String, PrmIdx As Integer) As String
            Dim NamLst As String()
            Select Case PrjNam
                Case "Popular_Visualisation_Pseudo_Mercator" : NamLst = {"central_meridian", "scale_factor", "false_easting", "false_northing"}
                Case "Transverse_Mercator" : NamLst = {"latitude_of_origin", "central_meridian", "scale_factor", "false_easting", "false_northing"}
                Case Else : NamLst = {"standard_parallel_1", "standard_parallel_2", "latitude_of_origin", "central_meridian", "false_easting", "false_northing"}
            End Select
            Return NamLst(PrmIdx)
        End Function

        Friend Function Find(SysId As String) As SysDef
            If SysId Is Nothing Then Return Nothing
            Return Systems.FirstOrDefault(Function(SysDef) String.Equals(SysDef.Id, SysId.Trim, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function Parsed(SysDef As SysDef) As ProjNet.CoordinateSystems.CoordinateSystem
            SyncLock PrsTbl
                If Not PrsTbl.ContainsKey(SysDef) Then PrsTbl(SysDef) = CType(New CoordinateSystemFactory().CreateFromWkt(SysDef.Wkt), ProjNet.CoordinateSystems.CoordinateSystem)
                Return PrsTbl(SysDef)
            End SyncLock
        End Function

    End Module

End Namespace
