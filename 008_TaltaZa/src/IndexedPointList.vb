''' <summary>
''' Holds a list of 3D points, each with an integer type and a distance tolerance. Each point also
''' has a row and column in a grid that splits the points' extents into Divisions parts along each
''' axis. Points come in through Add, AddList, the list constructor or Import. Any add marks the
''' list as not indexed until Audit recomputes the extents, the cell sizes and every point's row and
''' column. PointNear, PointAt and the thinning in ApplyDistance compare only points in nearby
''' cells, so they rely on a prior Audit. SetAllDistances or SetDistances supply the tolerance
''' ApplyDistance reads, and PointType picks which points the two queries consider.
''' </summary>
Public Class IndexedPointList
Implements IDisposable
    ''' <summary>
    ''' Stored record: coordinates, grid row R and column C set by Audit, type T, and the
    ''' ApplyDistance tolerance D, which stays zero unless SetAllDistances or SetDistances assigns
    ''' it.
    ''' </summary>
    Private Structure Point3Dx
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public R As Integer
        Public C As Integer
        Public T As Integer
        Public D As Single
    End Structure
    Public Structure PointD3
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Sub New(ByVal HorVal As Double, ByVal VerVal As Double, ByVal ElvVal As Double)
            X = HorVal
            Y = VerVal
            Z = ElvVal
        End Sub
    End Structure
    ''' <summary>
    ''' Type that PointAt and PointNear filter on; both ignore points of any other type.
    ''' </summary>
    Private _CurTyp As Integer = 0
    ''' <summary>
    ''' Bounding box of all points, rebuilt only by Audit; PointAt and PointNear measure rows and
    ''' columns from its minimum corner.
    ''' </summary>
    Private _DatExt As New Teigha.DatabaseServices.Extents3d
    Private _DatLst As New System.Collections.Generic.List(Of Point3Dx)
    ''' <summary>
    ''' True after any add and false after Audit; Indexed reports its inverse.
    ''' </summary>
    Private _DatMod As Boolean = False
    ''' <summary>
    ''' Cells per axis; a new value takes effect at the next Audit.
    ''' </summary>
    Private _NumDiv As Integer = 500
    ''' <summary>
    ''' Cell sizes set by Audit as extents height and width divided by _NumDiv; zero when every
    ''' point shares the same Y (or X).
    ''' </summary>
    Private _RowHgt As Double = 0
    Private _ColWid As Double = 0
    Public Sub Add(ByVal AddPnt As Teigha.Geometry.Point3d)
        Dim AdjRcd As New Point3Dx
        With AdjRcd
            .X = AddPnt.X
            .Y = AddPnt.Y
            .Z = AddPnt.Z
        End With
        _DatLst.Add(AdjRcd)
        _DatMod = True
    End Sub
    Public Sub Add(ByVal T As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Dim AdjRcd As New Point3Dx
        With AdjRcd
            .X = X
            .Y = Y
            .Z = Z
            .T = T
        End With
        _DatLst.Add(AdjRcd)
        _DatMod = True
    End Sub
    Public Sub AddList(ByVal AddLst As System.Collections.Generic.List(Of Teigha.Geometry.Point3d))
        ' AdjRcd is a structure, so each Add stores a separate copy of its current values; R, C, T
        ' and D stay zero.
        Dim AdjRcd As New Point3Dx
        For Each AddPnt As Teigha.Geometry.Point3d In AddLst
            With AdjRcd
                .X = AddPnt.X
                .Y = AddPnt.Y
                .Z = AddPnt.Z
            End With
            _DatLst.Add(AdjRcd)
        Next
        _DatMod = True
    End Sub
    Public Sub Audit()
        _DatExt = New Teigha.DatabaseServices.Extents3d()
        Dim PntRcd As New Point3Dx
        For Each OldRcd As Point3Dx In _DatLst
            _DatExt.AddPoint(New Teigha.Geometry.Point3d(OldRcd.X, OldRcd.Y, OldRcd.Z))
        Next
        ' With extents 1000 wide and 500 divisions, ColWid is 2. A point 7 units right of the
        ' minimum X gives 7 / 2 = 3.5, which Math.Round's default to-even rounding makes column 4,
        ' while 5 units gives 2.5 and column 2.
        _RowHgt = SupExtExtents3d.Height(_DatExt) / _NumDiv
        _ColWid = SupExtExtents3d.Width(_DatExt) / _NumDiv
        For RecInd As Integer = 0 To Count - 1
            PntRcd = _DatLst.Item(RecInd)
            ' A zero cell size means the extents are flat along that axis, so every point goes to
            ' row or column 0 instead of dividing by zero.
            PntRcd.R = If(_RowHgt = 0, 0, CInt(Math.Round((PntRcd.Y - _DatExt.MinPoint.Y) / _RowHgt)))
            PntRcd.C = If(_ColWid = 0, 0, CInt(Math.Round((PntRcd.X - _DatExt.MinPoint.X) / _ColWid)))
            ' Point3Dx is a value type, so the edited copy must be written back for the list to
            ' change.
            _DatLst.Item(RecInd) = PntRcd
        Next
        _DatMod = False
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Count = _DatLst.Count
        End Get
    End Property
    ''' <summary>
    ''' Thins the list in list order. Each point is kept or dropped by its tolerance D, and kept
    ''' points are filed in GrdDct by cell, so each later point is tested only against earlier kept
    ''' points. DisFlt True compares XY distance, False full 3D distance. Rows and columns from
    ''' Audit must be current.
    ''' </summary>
    Public Sub ApplyDistance(ByVal DisFlt As Boolean)
        Dim PntDis As Double
        Dim DelX As Double
        Dim DelZ As Double
        Dim RmvSts As Boolean
        Dim AddSts As Boolean
        Dim BegCOl As Integer
        Dim BegRow As Integer
        Dim EndCol As Integer
        Dim EndRow As Integer
        Dim SrcGrd As String
        Dim ThiPnt As New PointD3
        Dim IniRcd As Point3Dx
        Dim RmvLst As New System.Collections.Generic.List(Of UInteger)
        Dim TolLst As New System.Collections.Generic.Dictionary(Of Double, Double)
        Dim GrdDct As New System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of PointD3))
        For ThiRcd As Integer = 0 To Count - 1
            IniRcd = _DatLst.Item(ThiRcd)
            ' Negative D drops the point outright, zero keeps it without testing, and positive D
            ' keeps it only if no earlier kept point lies closer than D.
            If IniRcd.D < 0 Then
                AddSts = False
                RmvSts = False
            ElseIf IniRcd.D = 0 Then
                AddSts = True
                RmvSts = False
            ElseIf IniRcd.D > 0 Then
                AddSts = True
                RmvSts = True
            End If
            ' Squares are cached per distinct tolerance so the loop compares squared distances and
            ' needs no square root.
            If TolLst.ContainsKey(IniRcd.D) = False Then
                If DisFlt = True Then
                    'Faster comparison with radius^2
                    TolLst.Add(IniRcd.D, IniRcd.D * IniRcd.D)
                Else
                    'Faster comparison with radius^2
                    TolLst.Add(IniRcd.D, IniRcd.D * IniRcd.D)
                End If
            End If
            ' Only the 3x3 block of cells centred on the point's own cell is searched.
            BegRow = IniRcd.R - 1
            BegCOl = IniRcd.C - 1
            EndRow = IniRcd.R + 1
            EndCol = IniRcd.C + 1
            If RmvSts = True AndAlso GrdDct.Count > 0 Then
                For ThiRow As Integer = BegRow To EndRow
                    For ThiCol As Integer = BegCOl To EndCol
                        ' Cell keys pad row and column to three digits, so row 12, column 7
                        ' becomes "012007".
                        SrcGrd = ThiRow.ToString("000") & ThiCol.ToString("000")
                        If GrdDct.ContainsKey(SrcGrd) = True Then
                            For Each TstPnt As PointD3 In GrdDct(SrcGrd)
                                PntDis = Math.Abs(TstPnt.Y - IniRcd.Y)
                                DelX = Math.Abs(TstPnt.X - IniRcd.X)
                                If DisFlt = True Then
                                    If DelX * DelX + PntDis * PntDis < TolLst(IniRcd.D) Then
                                        AddSts = False
                                        ' The first close neighbour settles the point, so the jump
                                        ' leaves the inner search and the Exit For lines leave the
                                        ' outer ones.
                                        GoTo DatAdd
                                    End If
                                Else
                                    DelZ = Math.Abs(TstPnt.Z - IniRcd.Z)
                                    If DelX * DelX + PntDis * PntDis + DelZ * DelZ < TolLst(IniRcd.D) Then
                                        AddSts = False
                                        GoTo DatAdd
                                    End If
                                End If
                            Next
                        End If
DatAdd:
                        If AddSts = False Then Exit For
                    Next
                    If AddSts = False Then Exit For
                Next
            End If
            ' Kept points join their cell's list so later points can be tested against them.
            If AddSts = True Then
                ThiPnt.X = IniRcd.X
                ThiPnt.Y = IniRcd.Y
                ThiPnt.Z = IniRcd.Z
                SrcGrd = IniRcd.R.ToString("000") & IniRcd.C.ToString("000")
                If GrdDct.ContainsKey(SrcGrd) = False Then
                    Dim AddLst As New System.Collections.Generic.List(Of PointD3)
                    AddLst.Add(ThiPnt)
                    GrdDct.Add(SrcGrd, AddLst)
                Else
                    GrdDct(SrcGrd).Add(ThiPnt)
                End If
            Else
                ' Removal is deferred so indices into _DatLst stay valid while the loop runs.
                RmvLst.Add(ThiRcd)
            End If
        Next
        GrdDct.Clear()
        ' Removing from the highest index down keeps the remaining indices pointing at the right
        ' records; with indices 2 and 5, removing 5 first leaves index 2 unchanged.
        RmvLst.Sort()
        RmvLst.Reverse()
        For Each RmvRcd As UInteger In RmvLst
            _DatLst.RemoveAt(RmvRcd)
        Next
    End Sub
    Public Property Divisions() As Integer
        Get
            Divisions = _NumDiv
        End Get
        Set(ByVal value As Integer)
            _NumDiv = value
        End Set
    End Property
    Public ReadOnly Property Extents() As Teigha.DatabaseServices.Extents3d
        Get
            Extents = _DatExt
        End Get
    End Property
    ''' <summary>
    ''' Writes only for the exact format string "TB,XD,YD,ZD"; any other string does nothing. Each
    ''' record is the type as one byte, then X, Y and Z as doubles; CByte throws OverflowException
    ''' for a type outside 0 to 255.
    ''' </summary>
    Public Sub Export(ByVal FilNam As String, ByVal FilFmt As String)
        If FilFmt = "TB,XD,YD,ZD" Then
            Using DatFil As New System.IO.BinaryWriter(System.IO.File.Open(FilNam, IO.FileMode.Create))
                For Each OneRcd As Point3Dx In _DatLst
                    DotNetSupp.GenBinary.WriteByte(DatFil, CByte(OneRcd.T), 1)
                    DotNetSupp.GenBinary.WriteDouble(DatFil, OneRcd.X, 1)
                    DotNetSupp.GenBinary.WriteDouble(DatFil, OneRcd.Y, 1)
                    DotNetSupp.GenBinary.WriteDouble(DatFil, OneRcd.Z, 1)
                Next
                DatFil.Close()
            End Using
        End If
    End Sub
    Public Sub Import(ByVal FilNam As String, ByVal FilFmt As String)
        If FilFmt = "TB,XD,YD,ZD" Then
            Dim AddRcd As New Point3Dx
            ' Each record is one byte plus three 8-byte doubles, 25 bytes, so a 2500-byte file
            ' holds 100 records.
            Dim NxtRcd As UInteger = CUInt(FileLen(FilNam) / 25)
            ' Import replaces the whole list. R, C and D of the new records are zero and the
            ' indexed flag is left as it was, so rows and columns stay unset until Audit runs.
            _DatLst = New System.Collections.Generic.List(Of Point3Dx)(CInt(NxtRcd))
            With AddRcd
                Using DatFil As New System.IO.BinaryReader(System.IO.File.Open(FilNam, IO.FileMode.Open, IO.FileAccess.Read))
                    For ThiIdx As Integer = 0 To NxtRcd - 1
                        .T = DatFil.ReadByte
                        .X = DatFil.ReadDouble
                        .Y = DatFil.ReadDouble
                        .Z = DatFil.ReadDouble
                        _DatLst.Add(AddRcd)
                    Next
                    DatFil.Close()
                End Using
            End With
        End If
    End Sub
    ''' <summary>
    ''' Header is the count, both cell sizes and the extents' minimum and maximum corners. Each
    ''' point then follows as X, Y, Z and R, C, T as 16-bit values, so CShort throws
    ''' OverflowException for any of these beyond the Int16 range.
    ''' </summary>
    Public Sub FileSave(ByVal FilNam As String)
        Using DatFil As New System.IO.BinaryWriter(System.IO.File.Open(FilNam, IO.FileMode.Create))
            DotNetSupp.GenBinary.WriteInt32(DatFil, _DatLst.Count, 1)
            DotNetSupp.GenBinary.WriteDouble(DatFil, _RowHgt, 1)
            DotNetSupp.GenBinary.WriteDouble(DatFil, _ColWid, 1)
            DotNetSupp.GenBinary.WriteDouble(DatFil, _DatExt.MinPoint.X, 1)
            DotNetSupp.GenBinary.WriteDouble(DatFil, _DatExt.MinPoint.Y, 1)
            DotNetSupp.GenBinary.WriteDouble(DatFil, _DatExt.MinPoint.Z, 1)
            DotNetSupp.GenBinary.WriteDouble(DatFil, _DatExt.MaxPoint.X, 1)
            DotNetSupp.GenBinary.WriteDouble(DatFil, _DatExt.MaxPoint.Y, 1)
            DotNetSupp.GenBinary.WriteDouble(DatFil, _DatExt.MaxPoint.Z, 1)
            For Each DatRcd As Point3Dx In _DatLst
                DotNetSupp.GenBinary.WriteDouble(DatFil, DatRcd.X, 1)
                DotNetSupp.GenBinary.WriteDouble(DatFil, DatRcd.Y, 1)
                DotNetSupp.GenBinary.WriteDouble(DatFil, DatRcd.Z, 1)
                DotNetSupp.GenBinary.WriteInt16(DatFil, CShort(DatRcd.R), 1)
                DotNetSupp.GenBinary.WriteInt16(DatFil, CShort(DatRcd.C), 1)
                DotNetSupp.GenBinary.WriteInt16(DatFil, CShort(DatRcd.T), 1)
            Next
            DatFil.Close()
        End Using
    End Sub
    Public ReadOnly Property Indexed() As Boolean
        Get
            Indexed = Not _DatMod
        End Get
    End Property
    ''' <summary>
    ''' Returns the point's type as the key and its coordinates as the value; the index is converted
    ''' to Integer, so the list's own range check applies.
    ''' </summary>
    Public Function Item(ByVal RecInd As UInteger) As KeyValuePair(Of Integer, Teigha.Geometry.Point3d)
        Dim DefRcd As Point3Dx = _DatLst.Item(CInt(RecInd))
        Dim NewPnt As New Teigha.Geometry.Point3d(DefRcd.X, DefRcd.Y, DefRcd.Z)
        Item = New System.Collections.Generic.KeyValuePair(Of Integer, Teigha.Geometry.Point3d)(DefRcd.T, NewPnt)
    End Function
    Public Sub New()
        _DatLst = New System.Collections.Generic.List(Of Point3Dx)
        _DatMod = True 'Ensure the Audit is called after create
    End Sub
    Public Sub New(ByVal PntLst As System.Collections.Generic.List(Of Teigha.Geometry.Point3d))
        _DatLst = New System.Collections.Generic.List(Of Point3Dx)
        AddList(PntLst)
        _DatMod = True 'Ensure the Audit is called after a list add
    End Sub
    ''' <summary>
    ''' Interpolates an elevation at PntLoc from points of the current type within SrcRad in XY, by
    ''' triangulating those neighbours and reading the first triangle that encloses PntLoc. Returns
    ''' the default Point3d when fewer than three neighbours are found or when no triangle encloses
    ''' the location.
    ''' </summary>
    Public Function PointAt(ByVal PntLoc As Teigha.Geometry.Point3d, _
                        Optional ByVal SrcRad As Double = 100) As Teigha.Geometry.Point3d
        Dim ThiRcd As Integer
        Dim LooRow As Integer
        Dim LooCol As Integer
        Dim NbrLst As New List(Of Teigha.Geometry.Point3d)
        Dim BotFnd As Integer
        Dim PntDis As Double
        Dim DelX As Double
        Dim DelY As Double
        Dim TriLst As System.Collections.Generic.List(Of Triangle)
        Dim NewPnt As New Teigha.Geometry.Point3d
        Dim SrcRow As Integer
        Dim SrcCol As Integer
        PntDis = 0 'Initialize
        BotFnd = -1 'Initialize
        SrcRow = CInt(Math.Round((PntLoc.Y - _DatExt.MinPoint.Y) / _RowHgt))
        SrcCol = CInt(Math.Round((PntLoc.X - _DatExt.MinPoint.X) / _ColWid))
        ' The cell window spans SrcRad in cells but never fewer than 2. With SrcRad 100 and RowHgt
        ' 2, rows within 49 of SrcRow pass, and with a tiny radius the adjacent rows still pass.
        LooRow = CInt(Math.Round(SrcRad / _RowHgt))
        If LooRow < 2 Then LooRow = 2
        LooCol = CInt(Math.Round(SrcRad / _ColWid))
        If LooCol < 2 Then LooCol = 2
        For ThiRcd = 0 To _DatLst.Count - 1
            If _DatLst.Item(ThiRcd).T <> _CurTyp Then Continue For
            If Math.Abs(_DatLst.Item(ThiRcd).R - SrcRow) < LooRow AndAlso _
               Math.Abs(_DatLst.Item(ThiRcd).C - SrcCol) < LooCol Then
                DelX = _DatLst.Item(ThiRcd).X - PntLoc.X
                DelY = _DatLst.Item(ThiRcd).Y - PntLoc.Y
                PntDis = Math.Sqrt(DelY * DelY + DelX * DelX)
                ' The cell test is coarse; this exact XY distance decides membership and ignores
                ' Z.
                If PntDis <= SrcRad Then
                    NbrLst.Add(New Teigha.Geometry.Point3d(_DatLst.Item(ThiRcd).X, _DatLst.Item(ThiRcd).Y, _DatLst.Item(ThiRcd).Z))
                End If
            End If
        Next
        If NbrLst.Count >= 3 Then
            TriLst = Triangulation.Triangulate(NbrLst, False)
            For Each ThiTri As Triangle In TriLst
                If ThiTri.Encloses(PntLoc, True) = True Then
                    Dim PntElv As Double = ThiTri.ElevationAt(PntLoc)
                    NewPnt = New Teigha.Geometry.Point3d(PntLoc.X, PntLoc.Y, PntElv)
                    Exit For
                End If
            Next
        End If
        PointAt = NewPnt
    End Function
    ''' <summary>
    ''' Finds the closest point of the current type by XY distance, looking only at the 3x3 block of
    ''' cells around SrcLoc's cell. If no point lies there, it returns the default Point3d even when
    ''' farther points exist.
    ''' </summary>
    Public Function PointNear(ByVal SrcLoc As Teigha.Geometry.Point3d) As Teigha.Geometry.Point3d
        Dim SrcRow As Integer
        Dim SrcCol As Integer
        Dim PntDis As Double = 0
        Dim TstDis As Double
        Dim PntRcd As Integer
        Dim DelX As Double
        Dim DelY As Double
        PntRcd = -1 'Initialize
        TstDis = Double.MaxValue
        SrcRow = CInt(Math.Round((SrcLoc.Y - _DatExt.MinPoint.Y) / _RowHgt))
        SrcCol = CInt(Math.Round((SrcLoc.X - _DatExt.MinPoint.X) / _ColWid))
        For ThtRcd As Integer = 0 To _DatLst.Count - 1
            If _DatLst.Item(ThtRcd).T = _CurTyp Then
                ' A difference below 2 means the same or an adjacent row; columns are checked the
                ' same way.
                If Math.Abs(_DatLst.Item(ThtRcd).R - SrcRow) < 2 Then
                    If Math.Abs(_DatLst.Item(ThtRcd).C - SrcCol) < 2 Then
                        DelX = _DatLst.Item(ThtRcd).X - SrcLoc.X
                        DelY = _DatLst.Item(ThtRcd).Y - SrcLoc.Y
                        PntDis = Math.Sqrt(DelY * DelY + DelX * DelX)
                        ' Strict less-than keeps the earliest record on a distance tie.
                        If PntDis < TstDis Then
                            TstDis = PntDis
                            PntRcd = ThtRcd
                        End If
                    End If
                End If
            End If
        Next
        If PntRcd = -1 Then Return New Teigha.Geometry.Point3d
        Return New Teigha.Geometry.Point3d(_DatLst.Item(PntRcd).X, _DatLst.Item(PntRcd).Y, _DatLst.Item(PntRcd).Z)
    End Function
    Public Property PointType() As Integer
        Get
            PointType = _CurTyp
        End Get
        Set(ByVal value As Integer)
            _CurTyp = value
        End Set
    End Property
    ''' <summary>
    ''' Gives every point the same tolerance for ApplyDistance.
    ''' </summary>
    Public Sub SetAllDistances(ByVal DisTol As Single)
        Dim PntRcd As New Point3Dx
        For ThiRcd As Integer = 0 To Count - 1
            PntRcd = _DatLst.Item(ThiRcd)
            PntRcd.D = DisTol
            _DatLst.Item(ThiRcd) = PntRcd
        Next
    End Sub
    ''' <summary>
    ''' Sets the tolerance only for points whose XY position SupExtPoint3d.Encloses reports inside
    ''' BndLst, tested at zero elevation; other points keep their earlier D.
    ''' </summary>
    Public Sub SetDistances(ByVal BndLst As System.Collections.Generic.List(Of Teigha.Geometry.Point3d), ByVal DisTol As Single)
        Dim TstPnt As New Teigha.Geometry.Point3d
        Dim PntRcd As New Point3Dx
        For ThiRcd As Integer = 0 To Count - 1
            PntRcd = _DatLst.Item(ThiRcd)
            TstPnt = New Teigha.Geometry.Point3d(PntRcd.X, PntRcd.Y, 0)
            If SupExtPoint3d.Encloses(BndLst, TstPnt, True) = True Then
                PntRcd.D = DisTol
                _DatLst.Item(ThiRcd) = PntRcd
            End If
        Next
    End Sub
    ''' <summary>
    ''' Assigns types by position to the first TypLst.Count points. A longer TypLst makes the list
    ''' indexer throw, and a shorter one leaves the remaining types unchanged.
    ''' </summary>
    Public Sub SetTypeData(ByVal TypLst As System.Collections.Generic.List(Of Integer))
        Dim PntRcd As New Point3Dx
        For ThiRcd As Integer = 0 To TypLst.Count - 1
            PntRcd = _DatLst.Item(ThiRcd)
            PntRcd.T = TypLst.Item(ThiRcd)
            _DatLst.Item(ThiRcd) = PntRcd
        Next
    End Sub
    Private _Disposed As Boolean = False
    ''' <summary>
    ''' Clears and releases the point list only on the first call with Disposing True; afterwards
    ''' _DatLst is Nothing.
    ''' </summary>
    Protected Overridable Shadows Sub Dispose(ByVal Disposing As Boolean)
        If Not _Disposed Then
            If Disposing Then ' dispose of my member
                _DatLst.Clear()
                _DatLst = Nothing
            End If
        End If
        _Disposed = True
    End Sub
    ''' <summary>
    ''' Runs the managed cleanup and skips finalization.
    ''' </summary>
    Public Shadows Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
