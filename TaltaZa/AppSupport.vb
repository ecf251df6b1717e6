Imports System.Drawing
Imports DotNetSupp
Imports DotNetSupp.SupExtEditor
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp.SupGenDictionary
Imports System.Runtime.InteropServices

Public Module AppSupport

    ' ' Application identifiers

    Public Const AppKey As String = "TaltaZa" ' Application keyword
    Public Const AppUseNam As String = "TaltaZa" ' Application keyword
    Public Const AppPntSel As String = "INSERT" ' Point selection default

    Public Const AidFigOfs As String = "DSMW_FEALNKOFS"
    Public Const AidUpdSig As String = "DSMW_UPDATE"
    Public Const AidBrkTag As String = "DSMW_BREAKTAG"
    Public Const AidBndTag As String = "DSMW_BOUNDTAG"
    Public Const AidSecTag As String = "DSMW_SECSRC"
    Public Const AidSmpTag As String = "DSMW_SECSMP"

    Public Const AppSurBlk As String = "TaltaZa Surface Geometry Block" ' TaltaZa Surface Geometry Block name

    Public Const AidLnkGeo As String = "DSCS_LNKGEOUPD"

    Public Const AppSet As String = "AppGenSet" ' Application settings dictionary name

    Public Const SitSep As String = "" ' Site context separator string

    ' ' Application parameters

    Public AppLstOid As ObjectId
    Public AppOvrObj As RegenOverrule

    Public AppDemCnt As Long = 0 ' Number of demand drawn features
    Public AppDemMax As Long = 500 ' Maximum number of demand features

    Public AppCmdEch As Boolean = True ' Command echo
    Public AppUseBlu As Boolean = False ' Support element color by layer
    Public AppHovPnt As Boolean = False ' Hover highlight point flag
    Public AppHovTri As Boolean = False ' Hover highlight triangle flag
    Public AppHovCen As Point3d ' Hover highlight triangle center
    Public AppHovSur As String = "" ' Hover highlight surface handle
    Public AppLstGps As Point3d ' Last GPS position
    Public AppMidOrd As Double = MapDefault.GenMidOrd ' Attach mid ordinate offset
    Public AppPntDec As Integer = MapDefault.PntDecTol ' Point decimal digits
    Public AppDynUpd As Boolean = MapDefault.GenDynUpd ' Dynamic update flag
    Public AppUdpCls As String = "Unclassified" ' Update classification level
    Public AppDelLst As New List(Of String)
    Public AppUpdAct As Boolean = False
    Public AppUpdLst As New List(Of ObjectId)
    Public AppTopFol As String = My.Application.Info.DirectoryPath
    ''' <summary>
    ''' These registry values are read once when the module initializes, so later registry changes
    ''' are not seen until reload.
    ''' </summary>
    Public AppAltDec As Integer = GenRegistry.RegGetValue(AppKey, "PrjAltCrd", "AltDec", 2)
    Public AppAltSys As String = GenRegistry.RegGetValue(AppKey, "PrjAltCrd", "AltSys", "LL84")
    Public AppAltSph As String = GenRegistry.RegGetValue(AppKey, "PrjAltCrd", "SphTpl", "<Y>\P<X>")
    Public AppAltPln As String = GenRegistry.RegGetValue(AppKey, "PrjAltCrd", "PlnTpl", "N:<Y>\PE:<X>")
    Public AppChkNow As Boolean = False
    ''' <summary>
    ''' The Update.exe check also runs only once, at module load.
    ''' </summary>
    Public AppDllUpd As Boolean = IO.File.Exists(My.Application.Info.DirectoryPath & "\Update.exe")

    ''' <summary>Return all extended properties and database table properties of an object</summary>
    Public Function AllPropsDict(OidVal As ObjectId) As Dictionary(Of String, String)

        ' * Get all extended properties and database table properties

        Dim AllLst As Dictionary(Of String, String)
        Dim PrpLst As Dictionary(Of String, String)

        ' ' Initialize
        AllPropsDict = New Dictionary(Of String, String)

        ' * Extract extended properties
        AllLst = ExtProperties.GetProperties(OidVal)

        ' * Process extended properties
        For Each PrpDat In AllLst
            AllPropsDict.Add(PrpDat.Key, PrpDat.Value)
        Next

        ' * Sort extended property dictionary
        Call DotNetSupp.SupGenDictionary.Sort(AllPropsDict)

        ' * Extract database table properties
        Dim tL As List(Of String) = EntityData.TableList(OidVal)
        For Each tStr As String In tL

            ' * Extract the properties for the table
            PrpLst = EntityData.GetDataDict(OidVal, tStr)

            ' * Process table properties
            For Each PrpDat In PrpLst
                ' Handle is left out because it identifies the object rather than describing it.
                If Not PrpDat.Key.Equals("Handle") Then
                    ' Table properties are keyed as table.name so they stay apart from extended
                    ' properties, but Add still throws if a key repeats.
                    AllPropsDict.Add(tStr & "." & PrpDat.Key, PrpDat.Value)
                End If
            Next
        Next

        ' ' Return dictionary
        Return AllPropsDict

    End Function

    ''' <summary>Return the all property information for a list of objects in a single dataset</summary>
    Public Function AllPropsDataSet(OidLst As List(Of ObjectId)) As DataSet

        Dim rDs As DataSet ' Return dataset

        Dim nDs As DataSet ' New dataset

        ' * Data access objects
        nDs = ExtProperties.GetDataSet(OidLst)
        rDs = EntityData.GetDataSet(OidLst)

        ' * Get the data tables
        Dim rDt As DataTable = nDs.Tables(0)

        ' ' Process tables other than main table
        If (rDs.Tables.Count > 0) Then

            ' * Define the new columns
            Dim nLst As New List(Of String)
            For Each nT As DataTable In rDs.Tables
                ' Tables without a Handle column cannot be matched to main rows and contribute no
                ' columns.
                If nT.Columns.Contains("Handle") Then
                    For Each nC As DataColumn In nT.Columns
                        If Not nC.ColumnName.Equals("Handle") Then
                            Dim oName As String = nT.TableName & "." & nC.ColumnName
                            ' A column is added and listed only when its qualified name is new, so
                            ' existing columns of the main table are never overwritten by the copy
                            ' below.
                            If Not rDt.Columns.Contains(oName) Then
                                Dim xC As DataColumn = rDt.Columns.Add(oName, nC.DataType)
                                xC.Caption = nC.Caption
                                nLst.Add(oName)
                            End If
                        End If
                    Next
                End If
            Next

            ' * Process rows for each object
            For Each rRow As DataRow In rDt.Rows
                For Each DatEntry As String In nLst
                    ' * Set dataset item

                    Dim pLst As New List(Of String)(DatEntry.Split("."c))

                    Dim dTable As String = SplitFirst(DatEntry, ".")
                    Dim dCol As String = SplitLast(DatEntry, ".")

                    ' Every main-table row needs a Handle value, because it is the join key into
                    ' the other tables.
                    Dim rHndl As String = rRow.Item("Handle")
                    ' Single quotes in the handle are doubled so the value stays one literal
                    ' inside the Select filter. Only an exact single match is copied; zero or
                    ' duplicate rows leave the column empty for that object.
                    Dim getRows() As DataRow = rDs.Tables(dTable).Select("Handle = '" & Replace(rHndl, "'", "''") & "'")
                    If getRows.Length = 1 Then
                        rRow.Item(DatEntry) = getRows(0).Item(dCol)
                    End If
                Next

            Next

        End If

        ' ' Return dataset
        Return nDs

    End Function

    ''' <summary>Calculate the maximum version allowed</summary>
    Public Function VersionMax(CurEdt As Editor) As Single

        ' * Initialize
        VersionMax = 0.0

        ' The result is always 24.99 whatever editor is passed; the initial 0.0 never reaches a
        ' caller.
        Return 24.99

    End Function

    ''' <summary>Validate the version of TaltaZa against the maximum version allowed</summary>
    Public Function VersionValid() As Boolean
        ' A version equal to the maximum still counts as valid.
        Return VersionNum(ActEdt()) <= VersionMax(ActEdt())

    End Function

    ' ' Point3 structure
    Public Structure PointP3
        Dim R As Byte
        Dim C As Byte
        Dim X As Single
        Dim Y As Single
        Dim Z As Single
        Dim Q As Single
    End Structure

End Module
