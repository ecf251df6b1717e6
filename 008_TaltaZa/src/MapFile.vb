Imports System.Globalization
Imports System.Xml
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A map file: ESRI shapefile (header bounds, record count from the .shx index), GPX (waypoints
''' and track and route points) or KML (coordinates). Count is the number of features.
''' </summary>
Public Class MapFile

    Public Property Extents As Extents3d
    Public Property Count As UInteger

    ''' <summary>Read a map file's feature count and bounds</summary>
    Public Sub Import(FilNam As String, HdrOnl As Boolean)
        Select Case IO.Path.GetExtension(FilNam).ToUpper
            Case ".SHP"
                Using ShpBin As New IO.BinaryReader(IO.File.OpenRead(FilNam))
                    ' * Bounding box of the main header at byte 36: Xmin, Ymin, Xmax, Ymax, Zmin, Zmax
                    ShpBin.BaseStream.Seek(36, IO.SeekOrigin.Begin)
                    Dim MinX As Double = ShpBin.ReadDouble, MinY As Double = ShpBin.ReadDouble
                    Dim MaxX As Double = ShpBin.ReadDouble, MaxY As Double = ShpBin.ReadDouble
                    Dim MinZ As Double = ShpBin.ReadDouble, MaxZ As Double = ShpBin.ReadDouble
                    Extents = New Extents3d(New Point3d(MinX, MinY, MinZ), New Point3d(MaxX, MaxY, MaxZ))
                End Using
                ' * The index holds a 100 byte header and 8 bytes per record
                Dim ShxFil As String = IO.Path.ChangeExtension(FilNam, ".shx")
                If IO.File.Exists(ShxFil) Then Count = CUInt((New IO.FileInfo(ShxFil).Length - 100) \ 8)
            Case ".GPX", ".KML"
                Dim MapDoc As New XmlDocument
                MapDoc.XmlResolver = Nothing
                MapDoc.Load(FilNam)
                Dim PntLst As New List(Of Point3d)
                For Each MapNod As XmlNode In MapDoc.GetElementsByTagName("*")
                    Select Case MapNod.LocalName
                        Case "wpt", "trkpt", "rtept"
                            If MapNod.LocalName = "wpt" Then Count += 1UI
                            PntLst.Add(New Point3d(Double.Parse(MapNod.Attributes("lon").Value, CultureInfo.InvariantCulture),
                                                   Double.Parse(MapNod.Attributes("lat").Value, CultureInfo.InvariantCulture), 0))
                        Case "trk", "rte", "Placemark"
                            Count += 1UI
                        Case "coordinates"
                            For Each CrdTxt As String In MapNod.InnerText.Split(New Char() {" "c, ControlChars.Lf, ControlChars.Cr, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                                Dim CrdVal() As String = CrdTxt.Split(","c)
                                PntLst.Add(New Point3d(Double.Parse(CrdVal(0), CultureInfo.InvariantCulture),
                                                       Double.Parse(CrdVal(1), CultureInfo.InvariantCulture),
                                                       If(CrdVal.Length > 2, Double.Parse(CrdVal(2), CultureInfo.InvariantCulture), 0)))
                            Next
                    End Select
                Next
                If PntLst.Count > 0 Then Extents = SupExtPoint3d.Extents(PntLst)
        End Select
    End Sub

End Class
