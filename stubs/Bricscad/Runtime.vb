' Stand-in for the BricsCAD .NET API (Teigha.Runtime), written for the TaltaZa project from its
' callers. It is not BricsCAD's code: a plain replacement so the plug-in can be built and run.

Namespace Teigha.Runtime

    ''' <summary>Flags of a command; only the values the project names.</summary>
    <Flags>
    Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        UsePickSet = 2
        Redraw = 4
        NoHistory = 8
        NoUndoMarker = 16
        Session = &H200000
    End Enum

    ''' <summary>Marks a method as a command the host registers at NETLOAD.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub

        Public Sub New(globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
            Me.Flags = flags
        End Sub

        ''' <summary>The command name typed at the command line.</summary>
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags
    End Class

    ''' <summary>Marks a method as a LISP function the host registers at NETLOAD.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class LispFunctionAttribute
        Inherits Attribute

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub

        Public ReadOnly Property GlobalName As String
    End Class

    ''' <summary>Type codes of LISP values in a ResultBuffer.</summary>
    Public Enum LispDataType
        None = 5000
        [Double] = 5001
        Point2d = 5002
        Int16 = 5003
        Angle = 5004
        Text = 5005
        ObjectId = 5006
        SelectionSet = 5007
        Orientation = 5008
        Point3d = 5009
        Int32 = 5010
        Void = 5014
        ListBegin = 5016
        ListEnd = 5017
        DottedPair = 5018
        Nil = 5019
        T_atom = 5021
    End Enum

    ''' <summary>Implemented by the class the host creates at load and tells of load and unload.</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    ''' <summary>Error codes of <see cref="Exception"/>; numbers as the host reports them.</summary>
    Public Enum ErrorStatus
        OK = 0
        NotImplementedYet = 1
        InvalidInput = 3
        AmbiguousInput = 4
        NullObjectId = 16
        InvalidExtents = 18
        OutOfRange = 24
        WasErased = 84
        WasOpenedForWrite = 78
        NotOpenForWrite = 80
        KeyNotFound = 86
        DuplicateKey = 87
        InvalidKey = 88
        NotInDatabase = 91
        RegappIdNotFound = 129
        WrongDatabase = 114
        NotApplicable = 152
        FileNotFound = 301
        InvalidDwgVersion = 316
        NoDatabase = 325
    End Enum

    ''' <summary>The host's exception: carries an <see cref="ErrorStatus"/>.</summary>
    Public Class Exception
        Inherits System.Exception

        Public Sub New(errorStatus As ErrorStatus)
            MyBase.New(ErrorName(errorStatus))
            Me.ErrorStatus = errorStatus
        End Sub

        Public Sub New(errorStatus As ErrorStatus, message As String)
            MyBase.New(message)
            Me.ErrorStatus = errorStatus
        End Sub

        Public ReadOnly Property ErrorStatus As ErrorStatus

        Private Shared Function ErrorName(Sts As ErrorStatus) As String
            Dim StsNam As String = [Enum].GetName(GetType(ErrorStatus), Sts)
            If StsNam Is Nothing Then StsNam = CInt(Sts).ToString
            Return "e" & StsNam
        End Function
    End Class

    ''' <summary>Base of the wrapped host objects: only the Dispose pattern.</summary>
    Public MustInherit Class DisposableWrapper
        Implements IDisposable

        Public ReadOnly Property IsDisposed As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            _IsDisposed = True
        End Sub
    End Class

    ''' <summary>Base of the host's run-time classes.</summary>
    Public MustInherit Class RXObject
        Inherits DisposableWrapper

        ''' <summary>The run-time class of a managed type.</summary>
        Public Shared Function GetClass(type As Type) As RXClass
            Return RXClass.OfType(type)
        End Function
    End Class

    ''' <summary>Run-time class: the native class name (AcDbLine) and the DXF name (LINE).</summary>
    Public NotInheritable Class RXClass
        Inherits RXObject

        Private Shared ReadOnly ClsTbl As New Dictionary(Of String, String())(StringComparer.Ordinal) From {
            {"Line", {"AcDbLine", "LINE"}}, {"Arc", {"AcDbArc", "ARC"}}, {"Circle", {"AcDbCircle", "CIRCLE"}},
            {"Polyline", {"AcDbPolyline", "LWPOLYLINE"}}, {"Polyline2d", {"AcDb2dPolyline", "POLYLINE"}},
            {"Polyline3d", {"AcDb3dPolyline", "POLYLINE"}}, {"Vertex2d", {"AcDb2dVertex", "VERTEX"}},
            {"PolylineVertex3d", {"AcDb3dPolylineVertex", "VERTEX"}}, {"DBPoint", {"AcDbPoint", "POINT"}},
            {"DBText", {"AcDbText", "TEXT"}}, {"MText", {"AcDbMText", "MTEXT"}},
            {"BlockReference", {"AcDbBlockReference", "INSERT"}}, {"AttributeReference", {"AcDbAttribute", "ATTRIB"}},
            {"AttributeDefinition", {"AcDbAttributeDefinition", "ATTDEF"}}, {"Table", {"AcDbTable", "ACAD_TABLE"}},
            {"MLeader", {"AcDbMLeader", "MULTILEADER"}}, {"Leader", {"AcDbLeader", "LEADER"}},
            {"AlignedDimension", {"AcDbAlignedDimension", "DIMENSION"}}, {"GeoPositionMarker", {"AcDbGeoPositionMarker", "POSITIONMARKER"}},
            {"BlockTableRecord", {"AcDbBlockTableRecord", "BLOCK_RECORD"}}, {"LayerTableRecord", {"AcDbLayerTableRecord", "LAYER"}},
            {"LinetypeTableRecord", {"AcDbLinetypeTableRecord", "LTYPE"}}, {"TextStyleTableRecord", {"AcDbTextStyleTableRecord", "STYLE"}},
            {"RegAppTableRecord", {"AcDbRegAppTableRecord", "APPID"}}, {"DimStyleTableRecord", {"AcDbDimStyleTableRecord", "DIMSTYLE"}},
            {"ViewTableRecord", {"AcDbViewTableRecord", "VIEW"}}, {"BlockTable", {"AcDbBlockTable", "TABLE"}},
            {"LayerTable", {"AcDbLayerTable", "TABLE"}}, {"LinetypeTable", {"AcDbLinetypeTable", "TABLE"}},
            {"TextStyleTable", {"AcDbTextStyleTable", "TABLE"}}, {"RegAppTable", {"AcDbRegAppTable", "TABLE"}},
            {"DimStyleTable", {"AcDbDimStyleTable", "TABLE"}}, {"ViewTable", {"AcDbViewTable", "TABLE"}},
            {"DBDictionary", {"AcDbDictionary", "DICTIONARY"}}, {"Xrecord", {"AcDbXrecord", "XRECORD"}},
            {"ViewFrame", {"AeccDbViewFrame", "AECC_VIEWFRAME"}},
            {"Group", {"AcDbGroup", "GROUP"}}, {"Face", {"AcDbFace", "3DFACE"}}, {"Layout", {"AcDbLayout", "LAYOUT"}}, {"Entity", {"AcDbEntity", ""}}, {"Curve", {"AcDbCurve", ""}},
            {"Solid3d", {"AcDb3dSolid", "3DSOLID"}}, {"Hatch", {"AcDbHatch", "HATCH"}}, {"MPolygon", {"AcDbMPolygon", "MPOLYGON"}}, {"DBObject", {"AcDbObject", ""}},
            {"RasterImage", {"AcDbRasterImage", "IMAGE"}}, {"RasterImageDef", {"AcDbRasterImageDef", "IMAGEDEF"}},
            {"SubDMesh", {"AcDbSubDMesh", "MESH"}},
            {"Mline", {"AcDbMline", "MLINE"}}, {"MlineStyle", {"AcDbMlineStyle", "MLINESTYLE"}}, {"Spline", {"AcDbSpline", "SPLINE"}},
            {"Wipeout", {"AcDbWipeout", "WIPEOUT"}}}

        Private Shared ReadOnly ClsCch As New Dictionary(Of Type, RXClass)

        Private Sub New(name As String, dxfName As String)
            Me.Name = name
            Me.DxfName = dxfName
        End Sub

        ''' <summary>Native class name, e.g. AcDbLine.</summary>
        Public ReadOnly Property Name As String
        ''' <summary>DXF entity name, e.g. LINE.</summary>
        Public ReadOnly Property DxfName As String

        Friend Shared Function OfType(ObjTyp As Type) As RXClass
            SyncLock ClsCch
                Dim RxcVal As RXClass = Nothing
                If ClsCch.TryGetValue(ObjTyp, RxcVal) Then Return RxcVal
                ' A plug-in class derived from a host class reports the nearest host class.
                Dim CurTyp As Type = ObjTyp
                Dim NamDxf As String() = Nothing
                Do While CurTyp IsNot Nothing
                    If CurTyp.Assembly Is GetType(RXClass).Assembly AndAlso ClsTbl.TryGetValue(CurTyp.Name, NamDxf) Then Exit Do
                    CurTyp = CurTyp.BaseType
                Loop
                If NamDxf Is Nothing Then NamDxf = {"AcDb" & ObjTyp.Name, ObjTyp.Name.ToUpperInvariant}
                RxcVal = New RXClass(NamDxf(0), NamDxf(1))
                ClsCch(ObjTyp) = RxcVal
                Return RxcVal
            End SyncLock
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>Base of the overrules; the stand-in only keeps the objects and which classes they are registered for.</summary>
    Public MustInherit Class Overrule
        Inherits RXObject

        Friend Shared ReadOnly OvrReg As New List(Of KeyValuePair(Of RXClass, Overrule))

        ''' <summary>Whether overrules act at all (off until switched on).</summary>
        Public Shared Property Overruling As Boolean

        ''' <summary>Registers an overrule for a class (addAtLast: after those registered before).</summary>
        Public Shared Sub AddOverrule(targetClass As RXClass, overrule As Overrule, addAtLast As Boolean)
            Dim NewKvp As New KeyValuePair(Of RXClass, Overrule)(targetClass, overrule)
            If addAtLast Then OvrReg.Add(NewKvp) Else OvrReg.Insert(0, NewKvp)
        End Sub

        ''' <summary>Removes an overrule from a class.</summary>
        Public Shared Sub RemoveOverrule(targetClass As RXClass, overrule As Overrule)
            OvrReg.RemoveAll(Function(K) K.Key Is targetClass AndAlso K.Value Is overrule)
        End Sub
    End Class

End Namespace
