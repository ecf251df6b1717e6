' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices: Table, MLeader, Leader, dimensions,
' GeoPositionMarker, Face, a Civil view frame), written for the TaltaZa project from its callers. It is not BricsCAD's
' code: plain holders of their data with simple extents.

Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.StandIn

Namespace Teigha.DatabaseServices

    Public Enum CellAlignment
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6
        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
    End Enum

    Public Enum DataType
        Unknown = 0
        [Long] = 1
        [Double] = 2
        [String] = 4
        [Date] = 8
        Point = 16
        Point3d = 32
        ObjectId = 64
        Buffer = 128
        ResultBuffer = 256
        General = 512
    End Enum

    Public Enum UnitType
        Unitless = 0
        Distance = 1
        Angle = 2
        Area = 4
        Volume = 8
    End Enum

    ''' <summary>A cell value's data type and unit type.</summary>
    Public Structure DataTypeParameter
        Public Sub New(dataType As DataType, unitType As UnitType)
            Me.DataType = dataType
            Me.UnitType = unitType
        End Sub

        Public ReadOnly Property DataType As DataType
        Public ReadOnly Property UnitType As UnitType
    End Structure

    ''' <summary>The stored state of one table cell.</summary>
    Friend Structure TblCel
        Friend Val As Object, TxtHgt As Double, Aln As CellAlignment, Sty As String, MrgLft As Double, MrgRgt As Double, DatFmt As String
        Friend BlkIdn As ObjectId, BlkScl As Double, BlkFit As Boolean
    End Structure

    ''' <summary>One border of a cell (only its margin).</summary>
    Public Class CellBorder
        Private ReadOnly TblVal As Table, RowIdx As Integer, ColIdx As Integer, IsLft As Boolean

        Friend Sub New(TblVal As Table, RowIdx As Integer, ColIdx As Integer, IsLft As Boolean)
            Me.TblVal = TblVal : Me.RowIdx = RowIdx : Me.ColIdx = ColIdx : Me.IsLft = IsLft
        End Sub

        Public Property Margin As Double
            Get
                Dim CelVal As TblCel = TblVal.CelAt(RowIdx, ColIdx)
                Return If(IsLft, CelVal.MrgLft, CelVal.MrgRgt)
            End Get
            Set(value As Double)
                TblVal.EditCel(RowIdx, ColIdx, Sub(ByRef C As TblCel)
                                                   If IsLft Then C.MrgLft = value Else C.MrgRgt = value
                                               End Sub)
            End Set
        End Property
    End Class

    Public Class CellBorders
        Private ReadOnly TblVal As Table, RowIdx As Integer, ColIdx As Integer

        Friend Sub New(TblVal As Table, RowIdx As Integer, ColIdx As Integer)
            Me.TblVal = TblVal : Me.RowIdx = RowIdx : Me.ColIdx = ColIdx
        End Sub

        Public ReadOnly Property Left As CellBorder
            Get
                Return New CellBorder(TblVal, RowIdx, ColIdx, True)
            End Get
        End Property

        Public ReadOnly Property Right As CellBorder
            Get
                Return New CellBorder(TblVal, RowIdx, ColIdx, False)
            End Get
        End Property
    End Class

    ''' <summary>A range of cells; Cells(row, column) gives one cell.</summary>
    Public Class CellRange
        Protected Friend ReadOnly TblVal As Table

        Friend Sub New(TblVal As Table)
            Me.TblVal = TblVal
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                Return New Cell(TblVal, row, column)
            End Get
        End Property
    End Class

    ''' <summary>A cell of a table (a live view of the table's data).</summary>
    Public Class Cell
        Inherits CellRange

        Private ReadOnly RowIdx As Integer, ColIdx As Integer

        Friend Sub New(TblVal As Table, RowIdx As Integer, ColIdx As Integer)
            MyBase.New(TblVal)
            TblVal.CelAt(RowIdx, ColIdx)
            Me.RowIdx = RowIdx : Me.ColIdx = ColIdx
        End Sub

        ''' <summary>The type of the cell's value: Long for whole numbers, Double, String, Date, or General when empty.</summary>
        Public ReadOnly Property DataType As DataTypeParameter
            Get
                Dim CelVal As Object = Value
                Dim TypVal As Teigha.DatabaseServices.DataType = Teigha.DatabaseServices.DataType.General
                If TypeOf CelVal Is Double OrElse TypeOf CelVal Is Single OrElse TypeOf CelVal Is Decimal Then
                    TypVal = Teigha.DatabaseServices.DataType.Double
                ElseIf TypeOf CelVal Is Integer OrElse TypeOf CelVal Is Long OrElse TypeOf CelVal Is Short Then
                    TypVal = Teigha.DatabaseServices.DataType.Long
                ElseIf TypeOf CelVal Is String Then
                    TypVal = Teigha.DatabaseServices.DataType.String
                ElseIf TypeOf CelVal Is Date Then
                    TypVal = Teigha.DatabaseServices.DataType.Date
                End If
                Return New DataTypeParameter(TypVal, UnitType.Unitless)
            End Get
        End Property

        ''' <summary>Format string of the value, e.g. "%lu2%pr3" (decimal units, 3 places).</summary>
        Public Property DataFormat As String
            Get
                Return If(TblVal.CelAt(RowIdx, ColIdx).DatFmt, "")
            End Get
            Set(value As String)
                TblVal.EditCel(RowIdx, ColIdx, Sub(ByRef C As TblCel) C.DatFmt = value)
            End Set
        End Property

        Public Property Value As Object
            Get
                Return TblVal.CelAt(RowIdx, ColIdx).Val
            End Get
            Set(value As Object)
                TblVal.EditCel(RowIdx, ColIdx, Sub(ByRef C As TblCel) C.Val = value)
            End Set
        End Property

        Public Property TextString As String
            Get
                Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
            End Get
            Set(value As String)
                Me.Value = value
            End Set
        End Property

        Public Property TextHeight As Double
            Get
                Return TblVal.CelAt(RowIdx, ColIdx).TxtHgt
            End Get
            Set(value As Double)
                TblVal.EditCel(RowIdx, ColIdx, Sub(ByRef C As TblCel) C.TxtHgt = value)
            End Set
        End Property

        Public Property Alignment As CellAlignment
            Get
                Return TblVal.CelAt(RowIdx, ColIdx).Aln
            End Get
            Set(value As CellAlignment)
                TblVal.EditCel(RowIdx, ColIdx, Sub(ByRef C As TblCel) C.Aln = value)
            End Set
        End Property

        Public Property Style As String
            Get
                Return TblVal.CelAt(RowIdx, ColIdx).Sty
            End Get
            Set(value As String)
                TblVal.EditCel(RowIdx, ColIdx, Sub(ByRef C As TblCel) C.Sty = value)
            End Set
        End Property

        Public ReadOnly Property Borders As CellBorders
            Get
                Return New CellBorders(TblVal, RowIdx, ColIdx)
            End Get
        End Property
    End Class

    Public Class Row
        Private ReadOnly TblVal As Table, RowIdx As Integer

        Friend Sub New(TblVal As Table, RowIdx As Integer)
            Me.TblVal = TblVal : Me.RowIdx = RowIdx
        End Sub

        Public Property Height As Double
            Get
                Return TblVal.RowHgt(RowIdx)
            End Get
            Set(value As Double)
                TblVal.TouchMe()
                TblVal.RowHgt(RowIdx) = value
            End Set
        End Property
    End Class

    Public Class Column
        Private ReadOnly TblVal As Table, ColIdx As Integer

        Friend Sub New(TblVal As Table, ColIdx As Integer)
            Me.TblVal = TblVal : Me.ColIdx = ColIdx
        End Sub

        Public Property Name As String
            Get
                Return TblVal.ColNam(ColIdx)
            End Get
            Set(value As String)
                TblVal.TouchMe()
                TblVal.ColNam(ColIdx) = value
            End Set
        End Property

        Public Property Width As Double
            Get
                Return TblVal.ColWid(ColIdx)
            End Get
            Set(value As Double)
                TblVal.TouchMe()
                TblVal.ColWid(ColIdx) = value
            End Set
        End Property
    End Class

    Public Class RowsCollection
        Private ReadOnly TblVal As Table

        Friend Sub New(TblVal As Table)
            Me.TblVal = TblVal
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return TblVal.RowHgt.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                If index < 0 OrElse index >= Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
                Return New Row(TblVal, index)
            End Get
        End Property
    End Class

    Public Class ColumnsCollection
        Private ReadOnly TblVal As Table

        Friend Sub New(TblVal As Table)
            Me.TblVal = TblVal
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return TblVal.ColWid.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                If index < 0 OrElse index >= Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
                Return New Column(TblVal, index)
            End Get
        End Property
    End Class

    ''' <summary>A table: rows, columns and cell values; the position is its top left corner.</summary>
    Public Class Table
        Inherits BlockReference

        Friend RowHgt As New List(Of Double)
        Friend ColWid As New List(Of Double)
        Friend ColNam As New List(Of String)
        Friend CelLst As New List(Of TblCel)

        Public Sub New()
            MyBase.New()
        End Sub

        Public ReadOnly Property Cells As CellRange
            Get
                Return New CellRange(Me)
            End Get
        End Property

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return New RowsCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Columns As ColumnsCollection
            Get
                Return New ColumnsCollection(Me)
            End Get
        End Property

        ''' <summary>Sets the number of rows and columns (new ones copy the last row height / column width).</summary>
        Public Sub SetSize(numRows As Integer, numColumns As Integer)
            TouchMe()
            Dim OldRow As Integer = RowHgt.Count, OldCol As Integer = ColWid.Count
            Dim OldCel As List(Of TblCel) = CelLst
            Do While RowHgt.Count < numRows : RowHgt.Add(If(RowHgt.Count > 0, RowHgt.Last, 1.0)) : Loop
            If RowHgt.Count > numRows Then RowHgt.RemoveRange(numRows, RowHgt.Count - numRows)
            Do While ColWid.Count < numColumns : ColWid.Add(If(ColWid.Count > 0, ColWid.Last, 10.0)) : ColNam.Add("") : Loop
            If ColWid.Count > numColumns Then ColWid.RemoveRange(numColumns, ColWid.Count - numColumns) : ColNam.RemoveRange(numColumns, ColNam.Count - numColumns)
            CelLst = New List(Of TblCel)
            For RowIdx As Integer = 0 To numRows - 1
                For ColIdx As Integer = 0 To numColumns - 1
                    CelLst.Add(If(RowIdx < OldRow AndAlso ColIdx < OldCol, OldCel(RowIdx * OldCol + ColIdx), New TblCel With {.TxtHgt = 1.0, .Aln = CellAlignment.MiddleCenter}))
                Next
            Next
        End Sub

        Public Sub InsertRows(row As Integer, height As Double, rows As Integer)
            TouchMe()
            Dim ColCnt As Integer = ColWid.Count
            For Idx As Integer = 0 To rows - 1
                RowHgt.Insert(row, height)
                CelLst.InsertRange(row * ColCnt, Enumerable.Repeat(New TblCel With {.TxtHgt = 1.0, .Aln = CellAlignment.MiddleCenter}, ColCnt))
            Next
        End Sub

        Public Sub DeleteRows(row As Integer, rows As Integer)
            TouchMe()
            RowHgt.RemoveRange(row, rows)
            CelLst.RemoveRange(row * ColWid.Count, rows * ColWid.Count)
        End Sub

        ''' <summary>No graphics to rebuild.</summary>
        Public Sub GenerateLayout()
        End Sub

        ''' <summary>
        ''' This stub does nothing and ignores forceUpdate. In BricsCAD the call rebuilds the
        ''' table's block from its cells, so changes to cells, rows or columns show only after it
        ''' runs.
        ''' </summary>
        Public Sub RecomputeTableBlock(forceUpdate As Boolean)
        End Sub

        ''' <summary>Shows a block in a cell, fitted to the cell when autoFit.</summary>
        Public Sub SetBlockTableRecordId(row As Integer, col As Integer, blkId As ObjectId, autoFit As Boolean)
            EditCel(row, col, Sub(ByRef C As TblCel)
                                  C.BlkIdn = blkId : C.BlkFit = autoFit
                              End Sub)
        End Sub

        ''' <summary>Scale of the block in a cell.</summary>
        Public Sub SetBlockScale(row As Integer, col As Integer, scale As Double)
            EditCel(row, col, Sub(ByRef C As TblCel)
                                  C.BlkScl = scale : C.BlkFit = False
                              End Sub)
        End Sub

        Friend Function CelAt(RowIdx As Integer, ColIdx As Integer) As TblCel
            If RowIdx < 0 OrElse RowIdx >= RowHgt.Count OrElse ColIdx < 0 OrElse ColIdx >= ColWid.Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
            Return CelLst(RowIdx * ColWid.Count + ColIdx)
        End Function

        Friend Delegate Sub CelEdit(ByRef CelVal As TblCel)

        Friend Sub EditCel(RowIdx As Integer, ColIdx As Integer, EdtAct As CelEdit)
            Dim CelVal As TblCel = CelAt(RowIdx, ColIdx)
            TouchMe()
            EdtAct(CelVal)
            CelLst(RowIdx * ColWid.Count + ColIdx) = CelVal
        End Sub

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            ExtVal.AddPoint(PosPnt)
            ExtVal.AddPoint(PosPnt + New Vector3d(ColWid.Sum(), -RowHgt.Sum(), 0))
            Return ExtVal
        End Function

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("rows", String.Join(",", RowHgt.Select(Function(H) PropWriter.Num(H))))
            Wtr.Add("columns", String.Join(",", ColWid.Select(Function(W) PropWriter.Num(W))))
            For Idx As Integer = 0 To ColNam.Count - 1
                If ColNam(Idx) <> "" Then Wtr.Add("name." & Idx, ColNam(Idx))
            Next
            For Idx As Integer = 0 To CelLst.Count - 1
                If CelLst(Idx).Val IsNot Nothing Then Wtr.Add("cell." & (Idx \ ColWid.Count) & "." & (Idx Mod ColWid.Count), PropWriter.ValueText(CelLst(Idx).Val))
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "block" Then Return True
            If Key = "rows" OrElse Key = "columns" Then
                Dim NumLst As List(Of Double) = Val.Split(","c).Where(Function(T) T <> "").Select(Function(T) PropWriter.ToDouble(T)).ToList()
                If Key = "rows" Then SetSize(NumLst.Count, ColWid.Count) : RowHgt = NumLst Else SetSize(RowHgt.Count, NumLst.Count) : ColWid = NumLst
                Return True
            End If
            Dim PrtLst As String() = Key.Split("."c)
            If PrtLst(0) = "name" AndAlso PrtLst.Length = 2 Then ColNam(CInt(PrtLst(1))) = Val : Return True
            If PrtLst(0) = "cell" AndAlso PrtLst.Length = 3 Then EditCel(CInt(PrtLst(1)), CInt(PrtLst(2)), Sub(ByRef C As TblCel) C.Val = Val) : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

    Public Enum ContentType
        NoneContent = 0
        BlockContent = 1
        MTextContent = 2
        ToleranceContent = 3
    End Enum

    Public Enum TextAttachmentType
        AttachmentTopOfTop = 0
        AttachmentMiddleOfTop = 1
        AttachmentBottomOfTop = 2
        AttachmentBottomOfTopLine = 3
        AttachmentMiddle = 4
        AttachmentMiddleOfBottom = 5
        AttachmentBottomOfBottom = 6
        AttachmentBottomLine = 7
        AttachmentAllLine = 8
    End Enum

    Public Enum LeaderDirectionType
        UnknownLeader = 0
        LeftLeader = 1
        RightLeader = 2
        TopLeader = 3
        BottomLeader = 4
    End Enum

    ''' <summary>A multileader: leader vertices and its MText or block content.</summary>
    Public Class MLeader
        Inherits Entity

        Friend VtxLst As New List(Of Point3d)
        Friend MtxVal As MText

        Public Property MText As MText
            Get
                Return If(MtxVal Is Nothing, Nothing, CType(MtxVal.Clone(), MText))
            End Get
            Set(value As MText)
                TouchMe()
                MtxVal = If(value Is Nothing, Nothing, CType(value.Clone(), MText))
            End Set
        End Property

        ''' <summary>Starts the (single) leader line at its arrow head point; returns its index, 0.</summary>
        Public Function AddLeaderLine(point As Point3d) As Integer
            TouchMe()
            ' Each call throws away the vertices of any earlier leader line, and the index is
            ' always 0. In BricsCAD each call adds a further leader line, keeps the ones already
            ' there, and returns the new line's own index.
            VtxLst = New List(Of Point3d) From {point}
            Return 0
        End Function

        Public Sub AddLastVertex(leaderLineIndex As Integer, point As Point3d)
            ' leaderLineIndex is ignored in this stub, and the vertex always goes onto the one
            ' vertex list. BricsCAD appends the vertex to the leader line with that index.
            TouchMe()
            VtxLst.Add(point)
        End Sub

        ''' <summary>The arrow head end of the leader line.</summary>
        Public Function GetFirstVertex(leaderLineIndex As Integer) As Point3d
            Return VtxLst(0)
        End Function

        Friend CntTyp As ContentType = ContentType.MTextContent
        Friend BlkIdn As ObjectId
        Friend BlkScl As New Scale3d(1)
        Friend LndGap As Double
        Friend DglVec As Vector3d = Vector3d.XAxis
        Friend TxtAtt As TextAttachmentType = TextAttachmentType.AttachmentMiddle

        ''' <summary>Starts the (single) leader cluster; returns its index, 0.</summary>
        Public Function AddLeader() As Integer
            ' No leader cluster is created in this stub, and the index is always 0. In BricsCAD
            ' each call adds a new leader cluster to the multileader and returns its index.
            TouchMe()
            Return 0
        End Function

        ''' <summary>Starts the (single) leader line of a leader, without vertices; returns its index, 0.</summary>
        Public Function AddLeaderLine(leaderIndex As Integer) As Integer
            TouchMe()
            ' Like AddLeaderLine(point), this drops any earlier vertices, ignores leaderIndex and
            ' returns 0. In BricsCAD a new, separate leader line is added to the given leader
            ' cluster.
            VtxLst = New List(Of Point3d)
            Return 0
        End Function

        ''' <summary>Puts a vertex before the others: the arrow head end.</summary>
        Public Sub AddFirstVertex(leaderLineIndex As Integer, point As Point3d)
            TouchMe()
            VtxLst.Insert(0, point)
        End Sub

        Public Sub SetDogleg(leaderIndex As Integer, dogleg As Vector3d)
            TouchMe()
            ' leaderIndex is ignored in this stub, so one dogleg vector serves the whole
            ' multileader. In BricsCAD the dogleg direction is set for the leader cluster with
            ' that index.
            DglVec = dogleg
        End Sub

        Public Sub SetTextAttachmentType(type As TextAttachmentType, leaderDirection As LeaderDirectionType)
            TouchMe()
            ' leaderDirection is ignored in this stub, so one attachment type is kept for every
            ' direction. In BricsCAD the attachment type is set separately for the leader
            ' direction given, for example left or right leaders.
            TxtAtt = type
        End Sub

        Public Property ContentType As ContentType
            Get
                Return CntTyp
            End Get
            Set(value As ContentType)
                TouchMe()
                CntTyp = value
            End Set
        End Property

        ''' <summary>The block shown at the landing when the content is a block.</summary>
        Public Property BlockContentId As ObjectId
            Get
                Return BlkIdn
            End Get
            Set(value As ObjectId)
                TouchMe()
                BlkIdn = value
            End Set
        End Property

        Public Property BlockScale As Scale3d
            Get
                Return BlkScl
            End Get
            Set(value As Scale3d)
                TouchMe()
                BlkScl = value
            End Set
        End Property

        Public Property LandingGap As Double
            Get
                Return LndGap
            End Get
            Set(value As Double)
                TouchMe()
                LndGap = value
            End Set
        End Property

        Public Function GetVertex(leaderLineIndex As Integer, index As Integer) As Point3d
            If index < 0 OrElse index >= VtxLst.Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
            Return VtxLst(index)
        End Function

        ''' <summary>The indexes of the leaders: the single leader 0 once it has a vertex, else none.</summary>
        Public Function GetLeaderIndexes() As ArrayList
            Return If(VtxLst.Count > 0, New ArrayList From {0}, New ArrayList)
        End Function

        ''' <summary>Moves the first vertex (the arrow head end) of the leader line.</summary>
        Public Sub SetFirstVertex(leaderLineIndex As Integer, point As Point3d)
            If VtxLst.Count = 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.OutOfRange)
            TouchMe()
            VtxLst(0) = point
        End Sub

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each PntVal As Point3d In VtxLst
                ExtVal.AddPoint(PntVal)
            Next
            If MtxVal IsNot Nothing Then ExtVal.AddExtents(MtxVal.ComputeExtents())
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            VtxLst = VtxLst.Select(Function(P) Mat.Apply(P)).ToList()
            If MtxVal IsNot Nothing Then MtxVal.ApplyTransform(Mat)
        End Sub

        ''' <summary>The vertices as v=, the MText's own keys as mtext.KEY=.</summary>
        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            For Each PntVal As Point3d In VtxLst
                Wtr.Add("v", PntVal)
            Next
            If MtxVal Is Nothing Then Return
            Dim MtxWtr As New PropWriter
            MtxVal.WriteProps(MtxWtr)
            For Each Kvp As KeyValuePair(Of String, String) In MtxWtr.PrpLst
                Wtr.Add("mtext." & Kvp.Key, Kvp.Value)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "v" Then VtxLst.Add(PropWriter.ToPoint(Val)) : Return True
            If Not Key.StartsWith("mtext.") Then Return MyBase.ReadProp(Key, Val)
            If MtxVal Is Nothing Then MtxVal = New MText
            Return MtxVal.ReadProp(Key.Substring(6), Val)
        End Function
    End Class

    ''' <summary>A leader: a polyline of vertices with an annotation object.</summary>
    Public Class Leader
        Inherits Curve

        Friend VtxLst As New List(Of Point3d)
        Friend AnnIdn As ObjectId

        ''' <summary>Arrow and dimension scale: plain holders.</summary>
        Public Property HasArrowHead As Boolean
        Public Property Dimscale As Double = 1.0

        ''' <summary>Brings the leader up to date with its annotation; the stand-in draws nothing, so there is nothing to redo.</summary>
        Public Sub EvaluateLeader()
        End Sub

        Public Property Annotation As ObjectId
            Get
                Return AnnIdn
            End Get
            Set(value As ObjectId)
                TouchMe()
                AnnIdn = value
            End Set
        End Property

        Public ReadOnly Property NumVertices As Integer
            Get
                Return VtxLst.Count
            End Get
        End Property

        Public Function AppendVertex(vertex As Point3d) As Boolean
            TouchMe()
            VtxLst.Add(vertex)
            Return True
        End Function

        Public Function VertexAt(index As Integer) As Point3d
            Return VtxLst(index)
        End Function

        Friend Overrides Function Segments() As List(Of CrvSeg)
            Dim SegLst As New List(Of CrvSeg)
            For Idx As Integer = 0 To VtxLst.Count - 2
                SegLst.Add(New LinSeg(VtxLst(Idx), VtxLst(Idx + 1)))
            Next
            Return SegLst
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            VtxLst = VtxLst.Select(Function(P) Mat.Apply(P)).ToList()
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            For Each PntVal As Point3d In VtxLst
                Wtr.Add("v", PntVal)
            Next
            If Not AnnIdn.IsNull Then Wtr.Add("annotation", AnnIdn.Handle.ToString)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "v" : VtxLst.Add(PropWriter.ToPoint(Val))
                Case "annotation" : AnnIdn = New ObjectId(DrawingFile.Loading, Convert.ToInt64(Val, 16))
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>Base of dimensions: text override and style.</summary>
    Public MustInherit Class Dimension
        Inherits Entity

        Friend DimTxt As String = ""
        Friend DimSty As ObjectId

        Public Property DimensionText As String
            Get
                Return DimTxt
            End Get
            Set(value As String)
                TouchMe()
                DimTxt = value
            End Set
        End Property

        Public Property DimensionStyle As ObjectId
            Get
                Return DimSty
            End Get
            Set(value As ObjectId)
                TouchMe()
                DimSty = value
            End Set
        End Property

        ''' <summary>Dimension variable overrides of this dimension (plain holders).</summary>
        Public Property Dimse1 As Boolean
        Public Property Dimse2 As Boolean
        Public Property Dimtih As Boolean = True
        Public Property Dimtoh As Boolean = True

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            If DimTxt <> "" Then Wtr.Add("text", DimTxt)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "text" Then DimTxt = Val : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

    ''' <summary>An aligned dimension between two extension line points.</summary>
    Public Class AlignedDimension
        Inherits Dimension

        Friend PntA As Point3d, PntB As Point3d, DimPnt As Point3d

        Public Sub New()
        End Sub

        Public Sub New(xLine1Point As Point3d, xLine2Point As Point3d, dimLine As Point3d, dimText As String, dimStyle As ObjectId)
            PntA = xLine1Point : PntB = xLine2Point : DimPnt = dimLine : DimTxt = dimText : DimSty = dimStyle
        End Sub

        Public Property XLine1Point As Point3d
            Get
                Return PntA
            End Get
            Set(value As Point3d)
                TouchMe()
                PntA = value
            End Set
        End Property

        Public Property XLine2Point As Point3d
            Get
                Return PntB
            End Get
            Set(value As Point3d)
                TouchMe()
                PntB = value
            End Set
        End Property

        Public Property DimLinePoint As Point3d
            Get
                Return DimPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                DimPnt = value
            End Set
        End Property

        ''' <summary>Where the text sits, and the elevation of the dimension: plain holders.</summary>
        Public Property TextPosition As Point3d
        Public Property Elevation As Double

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            ExtVal.AddPoint(PntA) : ExtVal.AddPoint(PntB) : ExtVal.AddPoint(DimPnt)
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            PntA = Mat.Apply(PntA) : PntB = Mat.Apply(PntB) : DimPnt = Mat.Apply(DimPnt)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("xline1", PntA)
            Wtr.Add("xline2", PntB)
            Wtr.Add("dimline", DimPnt)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "xline1" : PntA = PropWriter.ToPoint(Val)
                Case "xline2" : PntB = PropWriter.ToPoint(Val)
                Case "dimline" : DimPnt = PropWriter.ToPoint(Val)
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A geographic position marker: a point with a label.</summary>
    Public Class GeoPositionMarker
        Inherits Entity

        Friend PosPnt As Point3d
        Friend LblTxt As String = ""

        ''' <summary>Notes shown with the marker (a plain holder).</summary>
        Public Property Notes As String = ""

        Public Property Position As Point3d
            Get
                Return PosPnt
            End Get
            Set(value As Point3d)
                TouchMe()
                PosPnt = value
            End Set
        End Property

        ''' <summary>The position the marker stands for; the stand-in keeps no geographic frame for
        ''' markers, so it is the drawing position.</summary>
        Public ReadOnly Property GeoPosition As Point3d
            Get
                Return PosPnt
            End Get
        End Property

        Public Property Text As String
            Get
                Return LblTxt
            End Get
            Set(value As String)
                TouchMe()
                LblTxt = value
            End Set
        End Property

        Friend Overrides Function ComputeExtents() As Extents3d
            Return New Extents3d(PosPnt, PosPnt)
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            PosPnt = Mat.Apply(PosPnt)
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("position", PosPnt)
            Wtr.Add("text", LblTxt)
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            Select Case Key
                Case "position" : PosPnt = PropWriter.ToPoint(Val)
                Case "text" : LblTxt = Val
                Case Else : Return MyBase.ReadProp(Key, Val)
            End Select
            Return True
        End Function
    End Class

    ''' <summary>A 3d face of three or four corners.</summary>
    Public Class Face
        Inherits Entity

        Friend VtxLst As New List(Of Point3d) From {Point3d.Origin, Point3d.Origin, Point3d.Origin, Point3d.Origin}
        Private RdVtx As Boolean

        Public Sub New()
        End Sub

        Public Sub New(pointA As Point3d, pointB As Point3d, pointC As Point3d, pointD As Point3d,
                       edge1Visibility As Boolean, edge2Visibility As Boolean, edge3Visibility As Boolean, edge4Visibility As Boolean)
            ' The four edge visibility flags are ignored in this stub, and the face keeps only its
            ' corners. In BricsCAD the constructor stores each edge's visibility, which can later
            ' be read back per edge.
            VtxLst = New List(Of Point3d) From {pointA, pointB, pointC, pointD}
        End Sub

        Public Function GetVertexAt(index As Short) As Point3d
            Return VtxLst(index)
        End Function

        Public Sub SetVertexAt(index As Short, point As Point3d)
            TouchMe()
            VtxLst(index) = point
        End Sub

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each PntVal As Point3d In VtxLst
                ExtVal.AddPoint(PntVal)
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            VtxLst = VtxLst.Select(Function(P) Mat.Apply(P)).ToList()
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            For Each PntVal As Point3d In VtxLst
                Wtr.Add("v", PntVal)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "v" Then
                If Not RdVtx Then VtxLst.Clear() : RdVtx = True
                VtxLst.Add(PropWriter.ToPoint(Val))
                Return True
            End If
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

    ''' <summary>A Civil view frame (AECC_VIEWFRAME) as a drawing holds it: a plain holder of its outline
    ''' corners and its name. Seen through its graphics it explodes into its outline (a closed polyline)
    ''' and its name (a text at the outline's first corner).</summary>
    Friend Class ViewFrame
        Inherits Entity

        Friend FrmNam As String = ""
        Friend VtxLst As New List(Of Point3d)

        Friend Overrides Function ComputeExtents() As Extents3d
            Dim ExtVal As New Extents3d
            For Each PntVal As Point3d In VtxLst
                ExtVal.AddPoint(PntVal)
            Next
            Return ExtVal
        End Function

        Friend Overrides Sub ApplyTransform(Mat As Matrix3d)
            VtxLst = VtxLst.Select(Function(P) Mat.Apply(P)).ToList()
        End Sub

        Friend Sub ExplodeTo(entitySet As DBObjectCollection)
            Dim OutPln As New Polyline
            For Each PntVal As Point3d In VtxLst
                OutPln.AddVertexAt(OutPln.NumberOfVertices, New Point2d(PntVal.X, PntVal.Y), 0, 0, 0)
            Next
            OutPln.Closed = True
            Dim NamTxt As New DBText With {.TextString = FrmNam}
            If VtxLst.Count > 0 Then NamTxt.Position = VtxLst(0)
            For Each NewEnt As Entity In {CType(OutPln, Entity), NamTxt}
                NewEnt.SetPropertiesFrom(Me)
                entitySet.Add(NewEnt)
            Next
        End Sub

        Friend Overrides Sub WriteProps(Wtr As PropWriter)
            MyBase.WriteProps(Wtr)
            Wtr.Add("name", FrmNam)
            For Each PntVal As Point3d In VtxLst
                Wtr.Add("v", PntVal)
            Next
        End Sub

        Friend Overrides Function ReadProp(Key As String, Val As String) As Boolean
            If Key = "name" Then FrmNam = Val : Return True
            If Key = "v" Then VtxLst.Add(PropWriter.ToPoint(Val)) : Return True
            Return MyBase.ReadProp(Key, Val)
        End Function
    End Class

End Namespace
