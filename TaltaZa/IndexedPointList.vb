' Keeps a list of 3D points, each tagged with a type, a thinning distance and a row/column cell on
' a grid laid over the points' XY extents, so that neighbourhood searches scan only nearby cells.
' Points come in through the constructors, Add, AddList or Import, and have no valid cell until
' Audit computes the extents and each point's cell; FileLoad restores a saved indexed state
' instead. SetAllDistances or SetDistances assign thinning distances, which ApplyDistance then
' uses to drop crowded points. PointAt and PointNear look only at points of the type set by
' PointType and depend on the cell sizes, so they need Audit or FileLoad first.
Imports System.IO
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports DotNetSupp

Public Class IndexedPointList : Implements IDisposable
    ''' <summary>
    ''' Point type that PointAt and PointNear restrict their search to; set through PointType.
    ''' </summary>
    Private _CurTyp As Integer = 0
    ''' <summary>
    ''' Plain coordinate record; ApplyDistance stores the points it keeps in this form, grouped by
    ''' grid cell.
    ''' </summary>
    Public Structure PointD3
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Sub New(HorVal As Double, VerVal As Double, ElvVal As Double)
            X = HorVal
            Y = VerVal
            Z = ElvVal
        End Sub
    End Structure
    ''' <summary>
    ''' Per-point record: R and C are the grid row and column set by Audit or FileLoad, T is the
    ''' point type, and D is the thinning distance ApplyDistance reads.
    ''' </summary>
    Private Structure Point3Dx
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public R As Integer
        Public C As Integer
        Public T As Integer 'Type
        Public D As Single 'Distance
    End Structure
    ''' <summary>
    ''' Extents of all points, rebuilt only by Audit or read by FileLoad; grid indices are offsets
    ''' from its MinPoint.
    ''' </summary>
    Private _DatExt As New Extents3d()
    Private _DatLst As New List(Of Point3Dx)
    ''' <summary>
    ''' True after points are added or imported, so R and C may be stale; Audit and FileLoad clear
    ''' it, and Indexed reports its inverse.
    ''' </summary>
    Private _DatMod As Boolean = False
    ''' <summary>
    ''' Number of grid cells across each of the X and Y extents.
    ''' </summary>
    Private _NumDiv As Integer = 500
    ''' <summary>
    ''' Cell sizes in Y and in X; both stay 0 until Audit or FileLoad sets them.
    ''' </summary>
    Private _RowHgt As Double = 0.0
    Private _ColWid As Double = 0.0
    Private _Disposed As Boolean = False
    Public Sub New()
        _DatLst = New List(Of Point3Dx)
        _DatMod = True
    End Sub
    Public Sub New(PntLst As List(Of Point3d))
        _DatLst = New List(Of Point3Dx)
        AddList(PntLst)
        _DatMod = True
    End Sub
    ''' <summary>
    ''' Adds a point with type 0 and distance 0; its cell stays unset until the next Audit.
    ''' </summary>
    Public Sub Add(AddPnt As Point3d)
        Dim TemVal As New Point3Dx
        TemVal.X = AddPnt.X
        TemVal.Y = AddPnt.Y
        TemVal.Z = AddPnt.Z
        _DatLst.Add(TemVal)
        _DatMod = True
    End Sub
    Public Sub Add(T As Integer, X As Double, Y As Double, Z As Double)
        Dim TemVal As New Point3Dx
        TemVal.X = X
        TemVal.Y = Y
        TemVal.Z = Z
        TemVal.T = T
        _DatLst.Add(TemVal)
        _DatMod = True
    End Sub
    ''' <summary>
    ''' TemVal can be reused because List.Add stores a copy of the structure; T and D stay 0 for
    ''' every point added here.
    ''' </summary>
    Public Sub AddList(AddLst As List(Of Point3d))
        Dim TemVal As New Point3Dx
        For Each CurPnt As Point3d In AddLst
            TemVal.X = CurPnt.X
            TemVal.Y = CurPnt.Y
            TemVal.Z = CurPnt.Z
            _DatLst.Add(TemVal)
        Next
        _DatMod = True
    End Sub
    ''' <summary>
    ''' Rebuilds the extents from every point, sizes cells so each axis spans _NumDiv cells, and
    ''' assigns each point's row from Y and its column from X.
    ''' </summary>
    Public Sub Audit()
        _DatExt = New Extents3d()
        Dim TemVal As New Point3Dx
        For Each AddPnt As Point3Dx In _DatLst
            _DatExt.AddPoint(New Point3d(AddPnt.X, AddPnt.Y, AddPnt.Z))
        Next
        _RowHgt = SupExtExtents3d.Height(_DatExt) / _NumDiv
        _ColWid = SupExtExtents3d.Width(_DatExt) / _NumDiv
        ' With no spread in one direction every point lies at offset 0, so any positive size gives index 0.
        If _RowHgt = 0.0 Then _RowHgt = 1.0
        If _ColWid = 0.0 Then _ColWid = 1.0
        ' Item returns a copy of the structure, so each record is read, changed and written back.
        For I = 0 To Count - 1
            TemVal = _DatLst.Item(I)
            ' CInt rounds to the nearest integer, so indices run from 0 to _NumDiv; e.g. a Y span
            ' of 1000 with 500 divisions gives height 2, and a Y offset of 7 gives 3.5, rounded to
            ' row 4.
            TemVal.R = CInt((TemVal.Y - _DatExt.MinPoint.Y) / _RowHgt)
            TemVal.C = CInt((TemVal.X - _DatExt.MinPoint.X) / _ColWid)
            _DatLst.Item(I) = TemVal
        Next
        _DatMod = False
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Return _DatLst.Count
        End Get
    End Property
    ''' <summary>
    ''' Thins the list in its current order: a point with negative D is removed, one with zero D is
    ''' kept unchecked, and one with positive D is removed if an already kept point lies closer than
    ''' D. DisFlt measures distance in XY only; otherwise Z is included. Relies on R and C from
    ''' Audit.
    ''' </summary>
    Public Sub ApplyDistance(DisFlt As Boolean)
        Dim IsVis As Boolean
        Dim IsIncSrc As Boolean
        Dim DisXY As Double
        Dim DisZed As Double
        Dim NgbKey As String
        Dim TemPt3d As PointD3
        Dim TemPt3x As Point3Dx
        Dim RemInd As New List(Of UInt32)
        Dim DisCub As Double
        ' Caches each distinct D with its square, so comparisons need no square roots.
        Dim DisLst As New Dictionary(Of Double, Double)
        ' Kept points grouped by cell key, so a candidate is compared only with points in its own
        ' cell and the eight around it.
        Dim GrdLst As New Dictionary(Of String, List(Of PointD3))
        For RecIdx = 0 To Count - 1
            TemPt3x = _DatLst.Item(RecIdx)
            If TemPt3x.D < 0.0 Then
                IsVis = False : IsIncSrc = False
            ElseIf TemPt3x.D = 0.0 Then
                IsVis = True : IsIncSrc = False
            ElseIf TemPt3x.D > 0.0 Then
                IsVis = True : IsIncSrc = True
            End If
            If Not DisLst.ContainsKey(TemPt3x.D) Then
                If DisFlt Then
                    DisLst.Add(TemPt3x.D, TemPt3x.D * TemPt3x.D)
                Else
                    DisLst.Add(TemPt3x.D, TemPt3x.D * TemPt3x.D)
                End If
            End If
            Dim RowLoc As Integer = TemPt3x.R - 1
            Dim ClmLoc As Integer = TemPt3x.C - 1
            Dim RowHgh As Integer = TemPt3x.R + 1
            Dim ClmHgh As Integer = TemPt3x.C + 1
            ' While nothing has been kept yet, a positive-D point has nothing to compare against
            ' and is kept.
            If IsIncSrc AndAlso GrdLst.Count > 0 Then
                For GrdRow = RowLoc To RowHgh
                    For GrdClm = ClmLoc To ClmHgh
                        ' Key is the row and column zero-padded to three digits, e.g. row 12,
                        ' column 5 gives "012005"; a neighbour index of -1 becomes "-001".
                        NgbKey = GrdRow.ToString("000") & GrdClm.ToString("000")
                        If GrdLst.ContainsKey(NgbKey) Then
                            For Each TemPt3d In GrdLst.Item(NgbKey)
                                DisZed = Math.Abs(TemPt3d.Y - TemPt3x.Y)
                                DisXY = Math.Abs(TemPt3d.X - TemPt3x.X)
                                If DisFlt Then
                                    ' Squared distances are compared; e.g. D of 2 removes a point
                                    ' 1 unit off in X and 1 in Y from a kept one, since 1 + 1 < 4.
                                    If DisXY * DisXY + DisZed * DisZed < DisLst.Item(TemPt3x.D) Then
                                        ' The jump skips the rest of this cell's points, and the
                                        ' checks after the label then leave both cell loops.
                                        IsVis = False : GoTo NxtRec
                                    End If
                                Else
                                    DisCub = Math.Abs(TemPt3d.Z - TemPt3x.Z)
                                    If DisXY * DisXY + DisZed * DisZed + DisCub * DisCub < DisLst.Item(TemPt3x.D) Then
                                        IsVis = False : GoTo NxtRec
                                    End If
                                End If
                            Next
                        End If
NxtRec:                 If Not IsVis Then Exit For
                    Next
                    If Not IsVis Then Exit For
                Next
            End If
            If IsVis Then
                TemPt3d.X = TemPt3x.X
                TemPt3d.Y = TemPt3x.Y
                TemPt3d.Z = TemPt3x.Z
                NgbKey = TemPt3x.R.ToString("000") & TemPt3x.C.ToString("000")
                If Not GrdLst.ContainsKey(NgbKey) Then
                    Dim NewLst As New List(Of PointD3)
                    NewLst.Add(TemPt3d)
                    GrdLst.Add(NgbKey, NewLst)
                Else
                    GrdLst.Item(NgbKey).Add(TemPt3d)
                End If
            Else
                RemInd.Add(RecIdx)
            End If
        Next
        GrdLst.Clear()
        ' Indices are removed from highest to lowest, so each removal leaves the positions of the
        ' remaining ones unchanged.
        RemInd.Sort()
        RemInd.Reverse()
        For Each RecInd In RemInd
            _DatLst.RemoveAt(RecInd)
        Next
    End Sub
    ''' <summary>
    ''' A new value changes cell sizes only at the next Audit.
    ''' </summary>
    Public Property Divisions() As Integer
        Get
            Return _NumDiv
        End Get
        Set(value As Integer)
            _NumDiv = value
        End Set
    End Property
    Public ReadOnly Property Extents() As Extents3d
        Get
            Return _DatExt
        End Get
    End Property
    ''' <summary>
    ''' Writes one 25-byte record per point, the type as a byte followed by X, Y and Z as doubles;
    ''' any other format string does nothing. CByte throws OverflowException for a type outside 0 to
    ''' 255.
    ''' </summary>
    Public Sub Export(FilNam As String, FilFmt As String)
        If FilFmt = "TB,XD,YD,ZD" Then
            Using WBnWtr As New BinaryWriter(File.Open(FilNam, FileMode.Create))
                For Each RecDat As Point3Dx In _DatLst
                    GenBinary.WriteByte(WBnWtr, CByte(RecDat.T), 1)
                    GenBinary.WriteDouble(WBnWtr, RecDat.X, 1)
                    GenBinary.WriteDouble(WBnWtr, RecDat.Y, 1)
                    GenBinary.WriteDouble(WBnWtr, RecDat.Z, 1)
                Next
                WBnWtr.Close()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Replaces the list with records in the Export layout; R, C and D are left at 0, so Audit is
    ''' needed before lookups.
    ''' </summary>
    Public Sub Import(FilNam As String, FilFmt As String)
        If FilFmt = "TB,XD,YD,ZD" Then
            ' Record count comes from the file length at 25 bytes a record, e.g. 2500 bytes gives
            ' 100 records.
            Dim PntCnt As UInt32 = CUInt(FileLen(FilNam) / 25) '1 + 8 + 8 + 8  
            _DatLst = New List(Of Point3Dx)(CInt(PntCnt))
            Dim RecDat As New Point3Dx
            Using WBnRdr As New BinaryReader(File.Open(FilNam, FileMode.Open, FileAccess.Read))
                For RecIdx As Integer = 0 To PntCnt - 1
                    RecDat.T = WBnRdr.ReadByte()
                    RecDat.X = WBnRdr.ReadDouble()
                    RecDat.Y = WBnRdr.ReadDouble()
                    RecDat.Z = WBnRdr.ReadDouble()
                    _DatLst.Add(RecDat)
                Next
                WBnRdr.Close()
            End Using
            _DatMod = True
        End If
    End Sub
    ''' <summary>
    ''' Restores a list written by FileSave, including cell sizes, extents and each point's row,
    ''' column and type, so no Audit is needed; D is not stored and comes back as 0.
    ''' </summary>
    Public Sub FileLoad(FilNam As String)
        _DatLst.Clear()
        Dim TemVal As New Point3Dx
        Dim MinX As Double
        Dim MinY As Double
        Dim MinZ As Double
        Dim MaxX As Double
        Dim MaxY As Double
        Dim MaxZ As Double
        Dim TemPt3 As Point3d
        Dim RecCnt As Integer
        Using WBnRdr As New BinaryReader(File.Open(FilNam, FileMode.Open, FileAccess.Read))
            RecCnt = WBnRdr.ReadInt32
            _RowHgt = WBnRdr.ReadDouble
            _ColWid = WBnRdr.ReadDouble
            MinX = WBnRdr.ReadDouble
            MinY = WBnRdr.ReadDouble
            MinZ = WBnRdr.ReadDouble
            MaxX = WBnRdr.ReadDouble
            MaxY = WBnRdr.ReadDouble
            MaxZ = WBnRdr.ReadDouble
            TemPt3 = New Point3d(MinX, MinY, MinZ)
            Dim MaxPt3 As New Point3d(MaxX, MaxY, MaxZ)
            _DatExt = New Extents3d(TemPt3, MaxPt3)
            For RecIdx = 1 To RecCnt
                TemVal.X = WBnRdr.ReadDouble
                TemVal.Y = WBnRdr.ReadDouble
                TemVal.Z = WBnRdr.ReadDouble
                TemVal.R = WBnRdr.ReadInt16
                TemVal.C = WBnRdr.ReadInt16
                TemVal.T = WBnRdr.ReadInt16
                _DatLst.Add(TemVal)
            Next
        End Using
        _DatMod = False
    End Sub
    ''' <summary>
    ''' Writes the point count, row height, column width and the min and max extents points, then X,
    ''' Y, Z and Int16 row, column and type for each point, in the field order FileLoad reads.
    ''' CShort throws OverflowException for values outside the Int16 range.
    ''' </summary>
    Public Sub FileSave(FilNam As String)
        Dim TemPt3 As Point3d
        Using WBnWtr As New BinaryWriter(File.Open(FilNam, FileMode.Create))
            GenBinary.WriteInt32(WBnWtr, _DatLst.Count, 1)
            GenBinary.WriteDouble(WBnWtr, _RowHgt, 1)
            GenBinary.WriteDouble(WBnWtr, _ColWid, 1)
            TemPt3 = _DatExt.MinPoint
            GenBinary.WriteDouble(WBnWtr, TemPt3.X, 1)
            TemPt3 = _DatExt.MinPoint
            GenBinary.WriteDouble(WBnWtr, TemPt3.Y, 1)
            TemPt3 = _DatExt.MinPoint
            GenBinary.WriteDouble(WBnWtr, TemPt3.Z, 1)
            TemPt3 = _DatExt.MaxPoint
            GenBinary.WriteDouble(WBnWtr, TemPt3.X, 1)
            TemPt3 = _DatExt.MaxPoint
            GenBinary.WriteDouble(WBnWtr, TemPt3.Y, 1)
            TemPt3 = _DatExt.MaxPoint
            GenBinary.WriteDouble(WBnWtr, TemPt3.Z, 1)
            For Each RecDat As Point3Dx In _DatLst
                GenBinary.WriteDouble(WBnWtr, RecDat.X, 1)
                GenBinary.WriteDouble(WBnWtr, RecDat.Y, 1)
                GenBinary.WriteDouble(WBnWtr, RecDat.Z, 1)
                GenBinary.WriteInt16(WBnWtr, CShort(RecDat.R), 1)
                GenBinary.WriteInt16(WBnWtr, CShort(RecDat.C), 1)
                GenBinary.WriteInt16(WBnWtr, CShort(RecDat.T), 1)
            Next
            WBnWtr.Close()
        End Using
    End Sub
    Public ReadOnly Property Indexed() As Boolean
        Get
            Return Not _DatMod
        End Get
    End Property
    ''' <summary>
    ''' Returns the point's type as the key and its coordinates as the value; the index must be
    ''' below Count.
    ''' </summary>
    Public Function Item(RecInd As UInt32) As KeyValuePair(Of Integer, Point3d)
        Dim ItmDat As Point3Dx = _DatLst.Item(RecInd)
        Dim ItmVal As New Point3d(ItmDat.X, ItmDat.Y, ItmDat.Z)
        Return New KeyValuePair(Of Integer, Point3d)(ItmDat.T, ItmVal)
    End Function
    ''' <summary>
    ''' Estimates the elevation at PntLoc's XY: points of the current type within SrcRad in XY are
    ''' collected and triangulated, and the triangle enclosing PntLoc gives Z. Returns the default
    ''' Point3d when fewer than 3 points are found or no triangle encloses the location.
    ''' </summary>
    Public Function PointAt(PntLoc As Point3d, Optional SrcRad As Double = 100.0) As Point3d
        PointAt = New Point3d()
        Dim IdxDif As Double
        Dim RowWid As Integer
        Dim ClmWid As Integer
        Dim DisFnd As Double
        Dim PntLst As New List(Of Point3d)
        ' Half-widths of the cell window, at least 2; e.g. radius 100 with a cell height of 2
        ' gives 50, so rows up to 49 away are scanned. With the initial zero cell sizes, CInt of
        ' the infinite quotient throws OverflowException.
        RowWid = CInt(SrcRad / _RowHgt)
        If RowWid < 2 Then RowWid = 2
        ClmWid = CInt(SrcRad / _ColWid)
        If ClmWid < 2 Then ClmWid = 2
        Dim RowIdx As Integer = CInt((PntLoc.Y - _DatExt.MinPoint.Y) / _RowHgt)
        Dim ClmIdx As Integer = CInt((PntLoc.X - _DatExt.MinPoint.X) / _ColWid)
        For RecIdx = 0 To _DatLst.Count - 1
            If _DatLst.Item(RecIdx).T = _CurTyp AndAlso Math.Abs(_DatLst.Item(RecIdx).R - RowIdx) < RowWid _
               AndAlso Math.Abs(_DatLst.Item(RecIdx).C - ClmIdx) < ClmWid Then
                IdxDif = _DatLst.Item(RecIdx).X - PntLoc.X
                DisFnd = _DatLst.Item(RecIdx).Y - PntLoc.Y
                DisFnd = Math.Sqrt(DisFnd * DisFnd + IdxDif * IdxDif)
                If DisFnd <= SrcRad Then
                    PntLst.Add(New Point3d(_DatLst.Item(RecIdx).X, _DatLst.Item(RecIdx).Y, _DatLst.Item(RecIdx).Z))
                End If
            End If
        Next
        If PntLst.Count < 3 Then Exit Function
        Dim TriLst As List(Of Triangle) = Triangulation.Triangulate(PntLst, False)
        ' If several triangles enclose the location, e.g. on a shared edge, the last one in the
        ' list sets the result.
        For Each CurTri As Triangle In TriLst
            If CurTri.Encloses(PntLoc, True) Then
                Dim ElvVal As Double = CurTri.ElevationAt(PntLoc)
                PointAt = New Point3d(PntLoc.X, PntLoc.Y, ElvVal)
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns the point of the current type nearest in XY to SrcLoc among those in SrcLoc's cell
    ''' and the eight around it, or the default Point3d when none is there; on equal distances the
    ''' earlier point wins.
    ''' </summary>
    Public Function PointNear(SrcLoc As Point3d) As Point3d
        Dim IdxDif As Double
        Dim RowIdx As Integer
        Dim ClmIdx As Integer
        Dim DisFnd As Double = 0.0
        Dim DisLoc As Integer = -1
        Dim DisMin As Double = Double.MaxValue
        RowIdx = CInt((SrcLoc.Y - _DatExt.MinPoint.Y) / _RowHgt)
        ClmIdx = CInt((SrcLoc.X - _DatExt.MinPoint.X) / _ColWid)
        For RecIdx = 0 To _DatLst.Count - 1
            If _DatLst.Item(RecIdx).T = _CurTyp AndAlso Math.Abs(_DatLst.Item(RecIdx).R - RowIdx) < 2 _
           AndAlso Math.Abs(_DatLst.Item(RecIdx).C - ClmIdx) < 2 Then
                IdxDif = _DatLst.Item(RecIdx).X - SrcLoc.X
                DisFnd = _DatLst.Item(RecIdx).Y - SrcLoc.Y
                DisFnd = Math.Sqrt(DisFnd * DisFnd + IdxDif * IdxDif)
                If DisFnd < DisMin Then
                    DisMin = DisFnd : DisLoc = RecIdx
                End If
            End If
        Next
        If DisLoc = -1 Then
            Return New Point3d()
        End If
        Return New Point3d(_DatLst.Item(DisLoc).X, _DatLst.Item(DisLoc).Y, _DatLst.Item(DisLoc).Z)
    End Function
    Public Property PointType() As Integer
        Get
            Return _CurTyp
        End Get
        Set(value As Integer)
            _CurTyp = value
        End Set
    End Property
    ''' <summary>
    ''' Gives every point the same thinning distance for ApplyDistance.
    ''' </summary>
    Public Sub SetAllDistances(DisTol As Single)
        Dim RecDat As New Point3Dx
        For RecInd = 0 To Count - 1
            RecDat = _DatLst.Item(RecInd)
            RecDat.D = DisTol
            _DatLst.Item(RecInd) = RecDat
        Next
    End Sub
    ''' <summary>
    ''' Sets the thinning distance only for points whose XY lies inside BndLst, as
    ''' SupExtPoint3d.Encloses judges it; Z is dropped by testing at elevation 0.
    ''' </summary>
    Public Sub SetDistances(BndLst As List(Of Point3d), DisTol As Single)
        Dim SrcPnt As New Point3d
        Dim RecDat As New Point3Dx
        For RecInd = 0 To Count - 1
            RecDat = _DatLst.Item(RecInd)
            SrcPnt = New Point3d(RecDat.X, RecDat.Y, 0.0)
            If SupExtPoint3d.Encloses(BndLst, SrcPnt, True) Then
                RecDat.D = DisTol
                _DatLst.Item(RecInd) = RecDat
            End If
        Next
    End Sub
    ''' <summary>
    ''' Assigns types by position, entry i to point i; a TypLst longer than Count makes List.Item
    ''' throw ArgumentOutOfRangeException, and points past a shorter TypLst keep their type.
    ''' </summary>
    Public Sub SetTypeData(TypLst As List(Of Integer))
        Dim RecDat As New Point3Dx
        For RecInd = 0 To TypLst.Count - 1
            RecDat = _DatLst.Item(RecInd)
            RecDat.T = TypLst.Item(RecInd)
            _DatLst.Item(RecInd) = RecDat
        Next
    End Sub
#Region "Dispose Support"
    ''' <summary>
    ''' Releases the list; afterwards members that use it throw NullReferenceException.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(Disposing As Boolean)
        If Not _Disposed Then
            If Disposing Then
                _DatLst.Clear()
                _DatLst = Nothing
            End If
        End If
        _Disposed = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
