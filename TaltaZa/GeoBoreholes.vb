Imports System.Globalization
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' A borehole's log: its tag, its collar (X, Y and ground elevation) and its strata, each a depth
''' interval below the collar with a strata code. The one shape the borehole dialogs share.
''' </summary>
Public Class BoreLog

    ''' <summary>One stratum: top and bottom depth below the collar and its strata code</summary>
    Public Structure Stratum
        Public TopDep As Double
        Public BotDep As Double
        Public StrCod As String
    End Structure

    Public Property Tag As String = ""
    Public Property Location As Point3d
    Public Property Strata As New List(Of Stratum)
    Public Property ObjectId As ObjectId = ObjectId.Null

    ''' <summary>The elevation of a depth below the collar</summary>
    Public Function Elevation(DepVal As Double) As Double
        Return Location.Z - DepVal
    End Function

End Class

''' <summary>
''' Boreholes in the drawing: inserts of the borehole block (GeoBorBlk) on the borehole layer
''' (GeoBorLay) at the borehole scale (GeoBorScl), their tag in the attribute GeoBorTag and their
''' log as DSMW_BORELOG XData (top depth, bottom depth, code per stratum). Log files are comma
''' separated lines Tag,X,Y,Z,Top,Bottom,Code; the strata file (GeoCstFil) has lines
''' Code,Description,Color (colour index).
''' </summary>
Public Module GeoBoreholes

    ''' <summary>The XData application of a borehole's log</summary>
    Public Const LogApp As String = "DSMW_BORELOG"

    ''' <summary>A strata definition: code, description and colour index</summary>
    Public Structure StrataDef
        Public StrCod As String
        Public StrDes As String
        Public StrCol As Short
    End Structure

    ''' <summary>The borehole block name (BORE when the setting is empty)</summary>
    Public Function BlockName() As String
        Return If(GenStrings.IsValid(MapDefault.GeoBorBlk), MapDefault.GeoBorBlk, "BORE")
    End Function

    ''' <summary>The attribute tag of the borehole identifier (BORE when the setting is empty)</summary>
    Public Function TagName() As String
        Return If(GenStrings.IsValid(MapDefault.GeoBorTag), MapDefault.GeoBorTag, "BORE")
    End Function

    ''' <summary>Read the log of a borehole insert</summary>
    Public Function GetLog(BlkRef As BlockReference) As BoreLog
        Dim BorLog As New BoreLog With {.Location = BlkRef.Position, .ObjectId = BlkRef.ObjectId}
        Dim AtrDic As Dictionary(Of String, String) = SupExtBlockRef.GetAttributes(BlkRef)
        For Each AtrKvp As KeyValuePair(Of String, String) In AtrDic
            If AtrKvp.Key.Equals(TagName, StringComparison.OrdinalIgnoreCase) Then BorLog.Tag = AtrKvp.Value
        Next
        Using XdaBuf As ResultBuffer = BlkRef.GetXDataForApplication(LogApp)
            If XdaBuf Is Nothing Then Return BorLog
            Dim XdaArr As TypedValue() = XdaBuf.AsArray
            ' * After the application name: top, bottom and code of each stratum
            For XdaIdx As Integer = 1 To XdaArr.Length - 3 Step 3
                BorLog.Strata.Add(New BoreLog.Stratum With {.TopDep = CDbl(XdaArr(XdaIdx).Value), .BotDep = CDbl(XdaArr(XdaIdx + 1).Value), .StrCod = CStr(XdaArr(XdaIdx + 2).Value)})
            Next
        End Using
        Return BorLog
    End Function

    ''' <summary>Write a log onto its borehole insert: tag attribute, collar position and strata</summary>
    Public Sub SetLog(BlkRef As BlockReference, BorLog As BoreLog)
        If Not BlkRef.IsWriteEnabled Then BlkRef.UpgradeOpen()
        SupExtBlockRef.SetAttributes(BlkRef, New Dictionary(Of String, String) From {{TagName, BorLog.Tag}})
        ' * Moved, not placed, so its attributes go along
        If BlkRef.Position <> BorLog.Location Then BlkRef.TransformBy(Matrix3d.Displacement(BlkRef.Position.GetVectorTo(BorLog.Location)))
        SupExtDatabase.RegAppAdd(BlkRef.Database, LogApp)
        Using XdaBuf As New ResultBuffer(New TypedValue(1001, LogApp))
            For Each CurStr As BoreLog.Stratum In BorLog.Strata
                XdaBuf.Add(New TypedValue(1040, CurStr.TopDep))
                XdaBuf.Add(New TypedValue(1040, CurStr.BotDep))
                XdaBuf.Add(New TypedValue(1000, CurStr.StrCod))
            Next
            BlkRef.XData = XdaBuf
        End Using
    End Sub

    ''' <summary>The boreholes of model space, by tag (runs inside the caller's transaction)</summary>
    Public Function GetAll() As List(Of BoreLog)
        GetAll = New List(Of BoreLog)
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
        For Each EntOid As ObjectId In MdlSpc
            Dim BlkRef As BlockReference = TryCast(EntOid.GetObject(OpenMode.ForRead), BlockReference)
            If BlkRef Is Nothing OrElse Not BlkRef.Name.Equals(BlockName, StringComparison.OrdinalIgnoreCase) Then Continue For
            GetAll.Add(GetLog(BlkRef))
        Next
        GetAll.Sort(Function(OneLog, TwoLog) String.Compare(OneLog.Tag, TwoLog.Tag, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Insert a borehole for a log (block on its layer at its scale), or update the log of the
    ''' borehole with that tag when the drawing has one. Runs inside the caller's transaction;
    ''' False when the block can not be had.
    ''' </summary>
    Public Function Insert(BorLog As BoreLog) As Boolean
        If Not SupExtBlockRec.LoadFromPath(MapDefault.GenDatFol, BlockName) Then Return False
        For Each OldLog As BoreLog In GetAll()
            If OldLog.Tag.Equals(BorLog.Tag, StringComparison.OrdinalIgnoreCase) Then
                SetLog(OldLog.ObjectId.GetObject(OpenMode.ForWrite), BorLog)
                BorLog.ObjectId = OldLog.ObjectId
                Return True
            End If
        Next
        Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
        Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, BlockName, OpenMode.ForRead)
        Dim InsScl As Double = If(MapDefault.GeoBorScl > 0, MapDefault.GeoBorScl, 1.0)
        Dim NewRef As BlockReference = SupExtBlockRec.AddInsert(MdlSpc, BlkRec, BorLog.Location, InsScl, 0.0, New Dictionary(Of String, String) From {{TagName, BorLog.Tag}})
        If GenStrings.IsValid(MapDefault.GeoBorLay) Then NewRef.LayerId = SupExtDatabase.LayerAdd(SupExtDatabase.ActDbs, MapDefault.GeoBorLay, -1)
        SetLog(NewRef, BorLog)
        BorLog.ObjectId = NewRef.ObjectId
        Return True
    End Function

    ''' <summary>Read a number of a file field or grid cell (invariant); False when it does not read</summary>
    Public Function ReadNum(NumStr As String, ByRef NumVal As Double) As Boolean
        Return Double.TryParse(If(NumStr, "").Trim, NumberStyles.Float, CultureInfo.InvariantCulture, NumVal)
    End Function

    ''' <summary>
    ''' Read a log file: one stratum per line Tag,X,Y,Z,Top,Bottom,Code, the lines of a tag making
    ''' its log, after an optional header line (Tag,...). Lines that do not read (a missing field
    ''' or tag, a bad number, a bottom not below the top) are counted in BadCnt.
    ''' </summary>
    Public Function FileRead(FilNam As String, ByRef BadCnt As Integer) As List(Of BoreLog)
        FileRead = New List(Of BoreLog)
        BadCnt = 0
        Dim LogDic As New Dictionary(Of String, BoreLog)(StringComparer.OrdinalIgnoreCase)
        For Each FilLin As String In IO.File.ReadAllLines(FilNam)
            If FilLin.Trim = "" OrElse FilLin.StartsWith("Tag,", StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim FldArr As String() = FilLin.Split(","c)
            Dim XvaVal, YvaVal, ZvaVal, TopVal, BotVal As Double
            If FldArr.Length < 7 OrElse FldArr(0).Trim = "" OrElse Not (ReadNum(FldArr(1), XvaVal) AndAlso ReadNum(FldArr(2), YvaVal) AndAlso ReadNum(FldArr(3), ZvaVal) AndAlso
                                                                    ReadNum(FldArr(4), TopVal) AndAlso ReadNum(FldArr(5), BotVal)) OrElse BotVal <= TopVal Then
                BadCnt += 1
                Continue For
            End If
            Dim BorTag As String = FldArr(0).Trim
            If Not LogDic.ContainsKey(BorTag) Then
                LogDic(BorTag) = New BoreLog With {.Tag = BorTag, .Location = New Point3d(XvaVal, YvaVal, ZvaVal)}
                FileRead.Add(LogDic(BorTag))
            End If
            LogDic(BorTag).Strata.Add(New BoreLog.Stratum With {.TopDep = TopVal, .BotDep = BotVal, .StrCod = FldArr(6).Trim})
        Next
    End Function

    ''' <summary>Write logs as a log file (a header line, then one line per stratum)</summary>
    Public Sub FileWrite(FilNam As String, LogLst As List(Of BoreLog))
        Dim FilLin As New List(Of String) From {"Tag,X,Y,Z,Top,Bottom,Code"}
        For Each BorLog As BoreLog In LogLst
            For Each CurStr As BoreLog.Stratum In BorLog.Strata
                FilLin.Add(String.Join(",", {BorLog.Tag, Fmt(BorLog.Location.X), Fmt(BorLog.Location.Y), Fmt(BorLog.Location.Z), Fmt(CurStr.TopDep), Fmt(CurStr.BotDep), CurStr.StrCod}))
            Next
        Next
        IO.File.WriteAllLines(FilNam, FilLin)
    End Sub

    ''' <summary>A number as the files write it</summary>
    Public Function Fmt(NumVal As Double) As String
        Return NumVal.ToString("0.###", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Read a strata file (GeoCstFil when no name is given); none when it is missing</summary>
    Public Function StrataRead(Optional FilNam As String = Nothing) As List(Of StrataDef)
        StrataRead = New List(Of StrataDef)
        If FilNam Is Nothing Then FilNam = MapDefault.GeoCstFil
        If Not GenStrings.IsValid(FilNam) OrElse Not IO.File.Exists(FilNam) Then Exit Function
        For Each FilLin As String In IO.File.ReadAllLines(FilNam)
            Dim FldArr As String() = FilLin.Split(","c)
            Dim ColIdx As Short
            If FldArr.Length < 3 OrElse FldArr(0).Trim = "" OrElse Not Short.TryParse(FldArr(2).Trim, ColIdx) Then Continue For
            StrataRead.Add(New StrataDef With {.StrCod = FldArr(0).Trim, .StrDes = FldArr(1).Trim, .StrCol = ColIdx})
        Next
    End Function

    ''' <summary>Write a strata file</summary>
    Public Sub StrataWrite(FilNam As String, StrLst As List(Of StrataDef))
        IO.File.WriteAllLines(FilNam, StrLst.Select(Function(CurDef) String.Join(",", {CurDef.StrCod, CurDef.StrDes, CurDef.StrCol.ToString})))
    End Sub

    ''' <summary>The colour index of each strata code of the strata file</summary>
    Public Function StrataColors() As Dictionary(Of String, Short)
        Dim ColDic As New Dictionary(Of String, Short)(StringComparer.OrdinalIgnoreCase)
        For Each CurDef As StrataDef In StrataRead()
            ColDic(CurDef.StrCod) = CurDef.StrCol
        Next
        Return ColDic
    End Function

End Module
