Imports System.Globalization
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' A point cloud file: LAS (header: point count and bounds) or XYZ text (one "x y z" or "x,y,z"
''' point per line). HeaderCount is the number of points, Extents their bounds; unless only the
''' header is asked for, Import also keeps the points, which Export writes out again.
''' </summary>
Public Class CloudFile
    Implements IDisposable

    Public Property Extents As Extents3d
    Public Property HeaderCount As UInteger
    Public Property ProjectCode As String = ""

    ''' <summary>The points read by Import or added by AddList</summary>
    Private CldLst As New List(Of CloudSupport.CloudPoint)

    ''' <summary>Read a cloud file's count and bounds; HdrOnl reads no more than the header where the format has one</summary>
    Public Sub Import(FilNam As String, HdrOnl As Boolean)
        Select Case IO.Path.GetExtension(FilNam).ToUpper
            Case ".LAS"
                Using LasBin As New IO.BinaryReader(IO.File.OpenRead(FilNam))
                    ' * Public header: signature, legacy point count at 107, bounds at 179
                    If New String(LasBin.ReadChars(4)) <> "LASF" Then Exit Sub
                    LasBin.BaseStream.Seek(107, IO.SeekOrigin.Begin)
                    HeaderCount = LasBin.ReadUInt32
                    LasBin.BaseStream.Seek(179, IO.SeekOrigin.Begin)
                    Dim MaxX As Double = LasBin.ReadDouble, MinX As Double = LasBin.ReadDouble
                    Dim MaxY As Double = LasBin.ReadDouble, MinY As Double = LasBin.ReadDouble
                    Dim MaxZ As Double = LasBin.ReadDouble, MinZ As Double = LasBin.ReadDouble
                    Extents = New Extents3d(New Point3d(MinX, MinY, MinZ), New Point3d(MaxX, MaxY, MaxZ))
                End Using
                If Not HdrOnl Then
                    Using LasRdr As New LidarReader
                        If LasRdr.Open(FilNam) Then
                            For PntIdx As UInteger = 1 To LasRdr.PointCount
                                CldLst.Add(LasRdr.GetRecord)
                            Next
                        End If
                    End Using
                End If
            Case ".XYZ"
                Dim HasPnt As Boolean = False
                Dim CurExt As New Extents3d
                For Each LinTxt As String In IO.File.ReadLines(FilNam)
                    Dim LinVal() As String = LinTxt.Trim.Split(New Char() {" "c, ","c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    If LinVal.Length < 3 Then Continue For
                    Dim CrdX As Double, CrdY As Double, CrdZ As Double
                    If Not (Double.TryParse(LinVal(0), NumberStyles.Float, CultureInfo.InvariantCulture, CrdX) AndAlso
                            Double.TryParse(LinVal(1), NumberStyles.Float, CultureInfo.InvariantCulture, CrdY) AndAlso
                            Double.TryParse(LinVal(2), NumberStyles.Float, CultureInfo.InvariantCulture, CrdZ)) Then Continue For
                    Dim CurPnt As New Point3d(CrdX, CrdY, CrdZ)
                    If HasPnt Then CurExt.AddPoint(CurPnt) Else CurExt = New Extents3d(CurPnt, CurPnt) : HasPnt = True
                    HeaderCount += 1UI
                    If Not HdrOnl Then CldLst.Add(New CloudSupport.CloudPoint With {.X = CrdX, .Y = CrdY, .Z = CrdZ})
                Next
                If HasPnt Then Extents = CurExt
        End Select
    End Sub

    ''' <summary>The locations of the points</summary>
    Public Function Points() As List(Of Point3d)
        Return CldLst.Select(Function(CldPnt) New Point3d(CldPnt.X, CldPnt.Y, CldPnt.Z)).ToList
    End Function

    ''' <summary>Add points (class 0, no intensity or colour)</summary>
    Public Sub AddList(PntLst As List(Of Point3d))
        For Each CurPnt As Point3d In PntLst
            CldLst.Add(New CloudSupport.CloudPoint With {.X = CurPnt.X, .Y = CurPnt.Y, .Z = CurPnt.Z})
        Next
    End Sub

    ''' <summary>Give every point the same class</summary>
    Public Sub SetClassValue(ClsVal As Byte)
        For PntIdx As Integer = 0 To CldLst.Count - 1
            Dim CldPnt As CloudSupport.CloudPoint = CldLst(PntIdx)
            CldPnt.C = ClsVal
            CldLst(PntIdx) = CldPnt
        Next
    End Sub

    ''' <summary>Write the points: LAS for .las and .laz names, "x y z" lines for .xyz</summary>
    Public Sub Export(FilNam As String)
        Select Case IO.Path.GetExtension(FilNam).ToUpper
            Case ".XYZ"
                Using XyzWtr As New IO.StreamWriter(FilNam, False)
                    For Each CldPnt As CloudSupport.CloudPoint In CldLst
                        XyzWtr.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0:0.000} {1:0.000} {2:0.000}", CldPnt.X, CldPnt.Y, CldPnt.Z))
                    Next
                End Using
            Case Else
                Using LasWtr As New LidarWriter
                    LasWtr.CommandEcho = False
                    LasWtr.HasIntensity = True
                    LasWtr.HasColor = True
                    For Each CldPnt As CloudSupport.CloudPoint In CldLst
                        LasWtr.SetPoint(CldPnt.X, CldPnt.Y, CldPnt.Z)
                        LasWtr.SetClass(CldPnt.C)
                        LasWtr.SetIntensity(CldPnt.I)
                        LasWtr.SetColor(CldPnt.R, CldPnt.G, CldPnt.B)
                        LasWtr.AddPoint()
                    Next
                    LasWtr.SaveAs(FilNam)
                End Using
        End Select
    End Sub

    ''' <summary>Read one cloud file and write its points to another</summary>
    Public Sub Convert(InpFil As String, OutFil As String)
        CldLst.Clear()
        Import(InpFil, False)
        Export(OutFil)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CldLst.Clear()
    End Sub

End Class
