Imports System.Runtime.InteropServices

''' <summary>
''' Surface (TIN) records: triangles and edges as indices into a point list, the records of the
''' older record-based .TIN format, and the file types a surface can be read from.
''' </summary>
Public Module TinSupport

    ''' <summary>A triangle as three 0-based point indices</summary>
    Public Structure TinTriangle
        Public Id1 As Integer
        Public Id2 As Integer
        Public Id3 As Integer
    End Structure

    ''' <summary>An edge as two 0-based point indices; Int marks an interior edge</summary>
    Public Structure TinEdge
        Public Id1 As Integer
        Public Id2 As Integer
        Public Int As Boolean
    End Structure

    ''' <summary>Header record of the older record-based .TIN format</summary>
    Public Structure OldHeader
        <VBFixedString(20)> Public HdrStr As String
        <VBFixedString(80)> Public DesStr As String
        <VBFixedString(20)> Public PrjCod As String
        Public DatTim As Date
        Public EasMin As Double
        Public NorMin As Double
        Public ElvMin As Double
        Public EasMax As Double
        Public NorMax As Double
        Public ElvMax As Double
        Public NumPts As Integer
        Public NumEdg As Integer
        Public NumTri As Integer
    End Structure

    ''' <summary>Edge record of the older .TIN format</summary>
    Public Structure OldEdge
        Public Id1 As Integer
        Public Id2 As Integer
    End Structure

    ''' <summary>Triangle record of the older .TIN format</summary>
    Public Structure OldTriangle
        Public Id1 As Integer
        Public Id2 As Integer
        Public Id3 As Integer
    End Structure

    ''' <summary>Open-dialog filters of the surface files TinFile.Import reads</summary>
    Public Function TinImportFilters() As List(Of String)
        Return New List(Of String) From {
            "ArcInfo TIN (*.adf)|*.adf",
            "IFC Surface (*.ifc)|*.ifc",
            "Interlis Surface (*.itf)|*.itf",
            "MicroStation TIN (*.mst)|*.mst",
            "SurvCE Surface (*.net)|*.net",
            "TaltaZa Surface (*.tin)|*.tin",
            "Carlson Surface (*.tn3)|*.tn3",
            "Trimble Surface (*.trm)|*.trm",
            "GOCAD Surface (*.ts)|*.ts",
            "Trimble Terrain Model (*.ttm)|*.ttm",
            "LandXML Surface (*.xml)|*.xml"}
    End Function

    ''' <summary>Save-dialog filters of the surface files TinFile.Export writes</summary>
    Public Function TinExportFilters() As List(Of String)
        Return New List(Of String) From {
            "Comma Separated Faces (*.csv)|*.csv",
            "AutoCAD DXF Faces (*.dxf)|*.dxf",
            "IFC Surface (*.ifc)|*.ifc",
            "Interlis Surface (*.itf)|*.itf",
            "MicroStation TIN (*.mst)|*.mst",
            "SurvCE Surface (*.net)|*.net",
            "Carlson Surface (*.tn3)|*.tn3",
            "GOCAD Surface (*.ts)|*.ts",
            "Trimble Terrain Model (*.ttm)|*.ttm",
            "LandXML Surface (*.xml)|*.xml"}
    End Function

End Module
