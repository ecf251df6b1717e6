' Stand-in for the BricsCAD .NET API: the table of system variables behind
' Application.GetSystemVariable / SetSystemVariable, written for the TaltaZa project from the names and
' types its code reads. It is not BricsCAD's code. Drawing variables live in each Database's header,
' the others in the session.

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Bricscad.StandIn

    ''' <summary>Typed system variables with their defaults.</summary>
    Friend Module SysVars

        ''' <summary>Variables kept in the drawing (name, default value of the right type).</summary>
        Private ReadOnly DwgDef As Object(,) = {
            {"TEXTSIZE", 2.5}, {"TEXTSTYLE", "Standard"}, {"INSBASE", New Point3d(0, 0, 0)}, {"INSUNITS", CShort(6)},
            {"LUNITS", CShort(2)}, {"LUPREC", CShort(4)}, {"AUNITS", CShort(0)}, {"AUPREC", CShort(0)},
            {"ANGBASE", 0.0}, {"ANGDIR", CShort(0)}, {"DIMSCALE", 1.0}, {"DIMPOST", ""}, {"DIMSTYLE", "Standard"},
            {"CLAYER", "0"}, {"CECOLOR", "BYLAYER"}, {"CELTYPE", "ByLayer"}, {"CELTSCALE", 1.0}, {"LTSCALE", 1.0},
            {"CMLSCALE", 1.0}, {"CMLSTYLE", "Standard"}, {"FILLETRAD", 0.0}, {"TILEMODE", CShort(1)}, {"CTAB", "Model"},
            {"SNAPANG", 0.0}, {"GRIDUNIT", New Point2d(10, 10)}, {"PDMODE", CShort(0)}, {"PDSIZE", 0.0},
            {"ELEVATION", 0.0}, {"THICKNESS", 0.0}, {"CGEOCS", ""}, {"MEASUREMENT", CShort(1)}}

        ''' <summary>Session variables (name, default value of the right type).</summary>
        Private ReadOnly AppDef As Object(,) = {
            {"OSMODE", CShort(4133)}, {"CMDECHO", CShort(1)}, {"AUTOSNAP", CShort(63)}, {"OSNAPZ", CShort(0)},
            {"CVPORT", CShort(2)}, {"MODEMACRO", ""}, {"NOMUTT", CShort(0)}, {"DELOBJ", CShort(1)},
            {"PICKFIRST", CShort(1)}, {"FILEDIA", CShort(1)}, {"CMDDIA", CShort(1)}, {"ORTHOMODE", CShort(0)},
            {"VIEWCTR", New Point3d(0, 0, 0)}, {"VIEWSIZE", 100.0}, {"APERTURE", CShort(10)}, {"SCREENSIZE", New Point2d(1000, 700)}, {"USERNAME", Environment.UserName},
            {"ONLINEUSERID", ""}, {"ROAMABLEROOTPREFIX", IO.Path.GetTempPath()}, {"_PKSER", "STANDIN-0000"},
            {"_VERNUM", "24.2.06"}, {"ACADVER", "24.2 BricsCAD"}, {"PRODUCT", "BricsCAD"}, {"LASTPOINT", New Point3d(0, 0, 0)},
            {"USERI1", CShort(0)}, {"USERR1", 0.0}, {"USERS1", ""},
            {"COLORTHEME", CShort(1)}, {"WIPEOUTFRAME", CShort(1)},
            {"VIEWTWIST", 0.0}}

        ''' <summary>Computed, read-only variables.</summary>
        Private ReadOnly RdoNam As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"CMDNAMES", "CMDACTIVE", "DWGNAME", "DWGPREFIX", "_VERNUM", "ACADVER", "PRODUCT", "_PKSER", "USERNAME"}

        Private ReadOnly AppVar As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Session variables start from the fixed defaults of this table on every run and are never
        ''' saved, whereas BricsCAD keeps many of them (such as OSMODE) between sessions and reports
        ''' its own version, product and serial number in _VERNUM, ACADVER, PRODUCT and _PKSER.
        ''' </summary>
        Sub New()
            For Idx As Integer = 0 To AppDef.GetLength(0) - 1
                AppVar(CStr(AppDef(Idx, 0))) = AppDef(Idx, 1)
            Next
        End Sub

        ''' <summary>Puts the drawing variables with their defaults into a header table.</summary>
        Friend Sub InitHeader(HdrVar As Dictionary(Of String, Object))
            For Idx As Integer = 0 To DwgDef.GetLength(0) - 1
                HdrVar(CStr(DwgDef(Idx, 0))) = DwgDef(Idx, 1)
            Next
        End Sub

        Friend Function GetVar(VarNam As String) As Object
            Dim ActDoc As ApplicationServices.Document = ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Select Case VarNam.ToUpperInvariant
                Case "CMDNAMES" : Return Host.CurrentCommand
                ' Only bits 1 and 2 are ever set here, while in BricsCAD CMDACTIVE also has bits
                ' for an active script, dialog box or LISP.
                Case "CMDACTIVE" : Return CShort(If(Host.CurrentCommand = "", 0, 1) + If(Host.TransparentDepth > 0, 2, 0))
                Case "DWGNAME" : Return If(ActDoc Is Nothing, "", IO.Path.GetFileName(ActDoc.Name))
                Case "DWGPREFIX"
                    If ActDoc Is Nothing Then Return ""
                    Dim DirNam As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(ActDoc.Name))
                    Return DirNam & IO.Path.DirectorySeparatorChar
            End Select
            If ActDoc IsNot Nothing AndAlso ActDoc.Database.HdrVar.ContainsKey(VarNam) Then Return ActDoc.Database.HdrVar(VarNam)
            If AppVar.ContainsKey(VarNam) Then Return AppVar(VarNam)
            Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "Unknown system variable " & VarNam)
        End Function

        ''' <summary>Stores a value converted to the variable's type; False when nothing changed.</summary>
        Friend Function SetVar(VarNam As String, NewVal As Object) As Boolean
            If RdoNam.Contains(VarNam) Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "System variable " & VarNam & " is read-only")
            Dim ActDoc As ApplicationServices.Document = ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim VarTbl As Dictionary(Of String, Object)
            If ActDoc IsNot Nothing AndAlso ActDoc.Database.HdrVar.ContainsKey(VarNam) Then
                VarTbl = ActDoc.Database.HdrVar
            ElseIf AppVar.ContainsKey(VarNam) Then
                VarTbl = AppVar
            Else
                Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "Unknown system variable " & VarNam)
            End If
            Dim OldVal As Object = VarTbl(VarNam)
            Dim TypVal As Object
            If TypeOf OldVal Is Point3d OrElse TypeOf OldVal Is Point2d Then
                If NewVal.GetType IsNot OldVal.GetType Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "Wrong value type for " & VarNam)
                TypVal = NewVal
            Else
                TypVal = Convert.ChangeType(NewVal, OldVal.GetType, Globalization.CultureInfo.InvariantCulture)
            End If
            VarTbl(VarNam) = TypVal
            Return Not Object.Equals(OldVal, TypVal)
        End Function

        ''' <summary>Names and values of all variables (for the drawing file header: only drawing ones).</summary>
        Friend Function DrawingNames() As IEnumerable(Of String)
            Return Enumerable.Range(0, DwgDef.GetLength(0)).Select(Function(I) CStr(DwgDef(I, 0)))
        End Function
    End Module

End Namespace
