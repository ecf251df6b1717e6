' Stand-in for the BricsCAD .NET API (Bricscad.EditorInput: Editor, prompts, selection), written for
' the TaltaZa project from its callers. It is not BricsCAD's code: every prompt reads the next line of
' the host's script (see Bricscad.StandIn.Host for the input syntax).

Imports System.Globalization
Imports Bricscad.ApplicationServices
Imports Bricscad.StandIn
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    ''' <summary>A path to a (sub)entity; the stand-in only has top-level entities.</summary>
    Public Structure FullSubentityPath

        Private ReadOnly IdnLst As ObjectId()

        Friend Sub New(IdnLst As ObjectId())
            Me.IdnLst = IdnLst
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return If(IdnLst, New ObjectId() {})
        End Function
    End Structure

End Namespace

Namespace Bricscad.EditorInput

    Public Enum PromptStatus
        None = 5000
        Modeless = 5027
        Other = 5028
        OK = 5100
        Keyword = -5005
        Cancel = -5002
        [Error] = -5001
    End Enum

    ''' <summary>Keywords of a prompt; input matches a keyword by name or by a unique beginning.</summary>
    Public Class KeywordCollection
        Implements IEnumerable(Of String)

        Private ReadOnly KeyLst As New List(Of String)

        Public Sub Add(globalName As String)
            KeyLst.Add(globalName)
        End Sub

        Public Sub Add(globalName As String, localName As String)
            ' The local name is dropped here, so prompts show and match only the global name,
            ' whereas the real collection shows the local name and accepts it as typed input.
            KeyLst.Add(globalName)
        End Sub

        Public Sub Add(globalName As String, localName As String, displayName As String)
            ' The display name is dropped as well, whereas the real collection shows it in the
            ' prompt's keyword list in place of the local name.
            KeyLst.Add(globalName)
        End Sub

        Public Sub Clear()
            KeyLst.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return KeyLst.Count
            End Get
        End Property

        ''' <summary>The keyword Enter gives.</summary>
        Public Property [Default] As String = ""

        ''' <summary>The keyword an input names, or Nothing.</summary>
        Friend Function Match(InpTxt As String) As String
            Dim TrmTxt As String = InpTxt.Trim.TrimStart("_"c)
            If TrmTxt = "" Then Return Nothing
            Dim ExaKey As String = KeyLst.FirstOrDefault(Function(K) String.Equals(K, TrmTxt, StringComparison.OrdinalIgnoreCase))
            If ExaKey IsNot Nothing Then Return ExaKey
            Dim PfxLst As List(Of String) = KeyLst.Where(Function(K) K.StartsWith(TrmTxt, StringComparison.OrdinalIgnoreCase)).ToList()
            If PfxLst.Count = 1 Then Return PfxLst(0)
            Return Nothing
        End Function

        Friend Function Display() As String
            If KeyLst.Count = 0 Then Return ""
            Return " [" & String.Join("/", KeyLst) & "]"
        End Function

        Public Function GetEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator
            Return KeyLst.GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return KeyLst.GetEnumerator()
        End Function
    End Class

    Public MustInherit Class PromptOptions

        Protected Sub New(message As String)
            Me.Message = message
        End Sub

        Public Property Message As String
        Public ReadOnly Property Keywords As New KeywordCollection
        Public Property AllowNone As Boolean
        Public Property AppendKeywordsToMessage As Boolean = True

        Friend Function PromptText() As String
            Dim MsgTxt As String = If(Message, "")
            If AppendKeywordsToMessage AndAlso Keywords.Count > 0 AndAlso Not MsgTxt.Contains("[") Then
                Dim TrlTxt As String = ""
                MsgTxt = MsgTxt.TrimEnd()
                If MsgTxt.EndsWith(":") Then MsgTxt = MsgTxt.Substring(0, MsgTxt.Length - 1) : TrlTxt = ":"
                MsgTxt &= Keywords.Display() & TrlTxt & " "
            End If
            Return MsgTxt
        End Function
    End Class

    Public MustInherit Class PromptEditorOptions
        Inherits PromptOptions

        Protected Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptCornerOptions
        Inherits PromptEditorOptions

        Public Sub New(message As String, basePoint As Point3d)
            MyBase.New(message)
            Me.BasePoint = basePoint
            UseBasePoint = True
        End Sub

        Protected Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
        Public Property UseDashedLine As Boolean
    End Class

    Public Class PromptPointOptions
        Inherits PromptCornerOptions

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property AllowArbitraryInput As Boolean
    End Class

    Public Class PromptEntityOptions
        Inherits PromptEditorOptions

        Friend ReadOnly ClsLst As New List(Of KeyValuePair(Of Type, Boolean))
        Friend RejMsg As String = "Invalid entity type."

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' Never read in this stub, so GetEntity accepts an entity on a locked layer either way,
        ''' whereas the real prompt rejects such an entity unless this is True.
        ''' </summary>
        Public Property AllowObjectOnLockedLayer As Boolean

        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            ClsLst.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub

        Public Sub RemoveAllowedClass(type As Type)
            ClsLst.RemoveAll(Function(K) K.Key Is type)
        End Sub

        Public Sub SetRejectMessage(message As String)
            RejMsg = message
        End Sub

        Friend Function Allows(EntTyp As Type) As Boolean
            If ClsLst.Count = 0 Then Return True
            Return ClsLst.Any(Function(K) If(K.Value, EntTyp Is K.Key, K.Key.IsAssignableFrom(EntTyp)))
        End Function
    End Class

    Public MustInherit Class PromptNumericalOptions
        Inherits PromptEditorOptions

        Protected Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property AllowZero As Boolean = True
        Public Property AllowNegative As Boolean = True
        Public Property AllowArbitraryInput As Boolean
        Public Property UseDefaultValue As Boolean
    End Class

    Public Class PromptDoubleOptions
        Inherits PromptNumericalOptions

        Private DefVal As Double

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>Setting a default also makes Enter return it.</summary>
        Public Property DefaultValue As Double
            Get
                Return DefVal
            End Get
            Set(value As Double)
                DefVal = value
                UseDefaultValue = True
            End Set
        End Property
    End Class

    ''' <summary>Options of an angle prompt: a number in degrees, or a point seen from the base point.</summary>
    Public Class PromptAngleOptions
        Inherits PromptDoubleOptions

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
    End Class

    Public Class PromptDistanceOptions
        Inherits PromptDoubleOptions

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
        Public Property Only2d As Boolean
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptNumericalOptions

        Private DefVal As Integer

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property DefaultValue As Integer
            Get
                Return DefVal
            End Get
            Set(value As Integer)
                DefVal = value
                UseDefaultValue = True
            End Set
        End Property

        Public Property LowerLimit As Integer = Integer.MinValue
        Public Property UpperLimit As Integer = Integer.MaxValue
    End Class

    Public Class PromptStringOptions
        Inherits PromptEditorOptions

        Private DefVal As String = ""

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property AllowSpaces As Boolean

        Public Property DefaultValue As String
            Get
                Return DefVal
            End Get
            Set(value As String)
                DefVal = value
                UseDefaultValue = True
            End Set
        End Property

        Public Property UseDefaultValue As Boolean
    End Class

    Public Class PromptKeywordOptions
        Inherits PromptEditorOptions

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property AllowArbitraryInput As Boolean
    End Class

    ''' <summary>Status and text of an answer.</summary>
    Public Class PromptResult

        Friend Sub New(status As PromptStatus, stringResult As String)
            Me.Status = status
            Me.StringResult = stringResult
        End Sub

        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String

        Public Overrides Function ToString() As String
            Return "(" & Status.ToString & "," & StringResult & ")"
        End Function
    End Class

    Public Class PromptPointResult
        Inherits PromptResult

        Friend Sub New(status As PromptStatus, stringResult As String, value As Point3d)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Point3d
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult

        Friend Sub New(status As PromptStatus, stringResult As String, value As Double)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Double
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult

        Friend Sub New(status As PromptStatus, stringResult As String, value As Integer)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Integer
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult

        Friend Sub New(status As PromptStatus, stringResult As String, objectId As ObjectId, pickedPoint As Point3d)
            MyBase.New(status, stringResult)
            Me.ObjectId = objectId
            Me.PickedPoint = pickedPoint
        End Sub

        Public ReadOnly Property ObjectId As ObjectId
        Public ReadOnly Property PickedPoint As Point3d
    End Class

    Public Class PromptSelectionResult

        Friend Sub New(status As PromptStatus, value As SelectionSet)
            Me.Status = status
            Me.Value = value
        End Sub

        Public ReadOnly Property Status As PromptStatus
        ''' <summary>The selection, or Nothing when nothing was selected.</summary>
        Public ReadOnly Property Value As SelectionSet
    End Class

    Public Class SelectedObject

        Friend Sub New(objectId As ObjectId)
            Me.ObjectId = objectId
        End Sub

        Public ReadOnly Property ObjectId As ObjectId
    End Class

    ''' <summary>A set of selected entities (For Each gives SelectedObject).</summary>
    Public Class SelectionSet
        Implements IEnumerable(Of SelectedObject)

        Private ReadOnly IdnLst As List(Of ObjectId)

        Friend Sub New(IdnLst As List(Of ObjectId))
            Me.IdnLst = IdnLst
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return IdnLst.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As SelectedObject
            Get
                Return New SelectedObject(IdnLst(index))
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return IdnLst.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of SelectedObject) Implements IEnumerable(Of SelectedObject).GetEnumerator
            Return IdnLst.Select(Function(I) New SelectedObject(I)).GetEnumerator()
        End Function

        Private Function GetEnumeratorOld() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A filter of group codes: 0 type names, 2 block name, 8 layer, 6 linetype, 62 colour,
    ''' 410 layout, 1001 application with XData; -4 "&lt;OR" ... "OR&gt;", "&lt;AND", "&lt;NOT" group them.
    ''' Names take wildcards (* ? # @ . [..] ~ and comma lists).</summary>
    Public NotInheritable Class SelectionFilter

        Private ReadOnly FltVal As TypedValue()

        Public Sub New(value As TypedValue())
            FltVal = If(value, New TypedValue() {})
        End Sub

        Public Function GetFilter() As TypedValue()
            Return FltVal
        End Function

        Friend Function Matches(EntVal As Entity) As Boolean
            Dim PosIdx As Integer = 0
            Return EvalList(EntVal, PosIdx, "AND", Nothing)
        End Function

        ''' <summary>Evaluates items up to the closing operator EndOpr (or the end).</summary>
        Private Function EvalList(EntVal As Entity, ByRef PosIdx As Integer, Mode As String, EndOpr As String) As Boolean
            Dim ResLst As New List(Of Boolean)
            Do While PosIdx < FltVal.Length
                Dim CurVal As TypedValue = FltVal(PosIdx)
                PosIdx += 1
                If CurVal.TypeCode = -4 Then
                    Dim OprTxt As String = CStr(CurVal.Value).Trim.ToUpperInvariant
                    If OprTxt.StartsWith("<") Then
                        Dim SubMod As String = OprTxt.Substring(1)
                        ResLst.Add(EvalList(EntVal, PosIdx, SubMod, SubMod & ">"))
                    ElseIf EndOpr IsNot Nothing AndAlso OprTxt = EndOpr Then
                        Exit Do
                    End If
                Else
                    ResLst.Add(EvalItem(EntVal, CurVal))
                End If
            Loop
            Select Case Mode
                Case "OR" : Return ResLst.Any(Function(R) R)
                Case "NOT" : Return Not ResLst.All(Function(R) R)
                Case "XOR" : Return ResLst.Where(Function(R) R).Count() = 1
                Case Else : Return ResLst.All(Function(R) R)
            End Select
        End Function

        Private Shared Function EvalItem(EntVal As Entity, CurVal As TypedValue) As Boolean
            Dim PatTxt As String = Convert.ToString(CurVal.Value, CultureInfo.InvariantCulture)
            Select Case CurVal.TypeCode
                Case 0 : Return WildMatch(RXClass.OfType(EntVal.GetType).DxfName, PatTxt)
                Case 2
                    Dim BlkRef As BlockReference = TryCast(EntVal, BlockReference)
                    Return BlkRef IsNot Nothing AndAlso WildMatch(BlkRef.Name, PatTxt)
                Case 8 : Return WildMatch(EntVal.Layer, PatTxt)
                Case 6 : Return WildMatch(EntVal.Linetype, PatTxt)
                Case 62 : Return EntVal.ColorIndex = CInt(CurVal.Value)
                Case 410
                    ' Every entity outside the current space gets the fixed name "Layout1" in this
                    ' stub, whereas the real filter matches the name of the layout that actually
                    ' holds the entity.
                    Dim LayNam As String = If(EntVal.OwnerId = EntVal.Dbs.CurrentSpaceId, "Model", "Layout1")
                    Return WildMatch(LayNam, PatTxt)
                Case 1001
                    Return EntVal.XdaSeen.Any(Function(X) X.TypeCode = 1001 AndAlso WildMatch(CStr(X.Value), PatTxt))
                Case 1000
                    Return EntVal.XdaSeen.Any(Function(X) X.TypeCode = 1000 AndAlso WildMatch(CStr(X.Value), PatTxt))
                Case Else
                    ' Any other group code matches every entity in this stub, whereas the real
                    ' filter tests it against the entity's own value.
                    Return True
            End Select
        End Function

        ''' <summary>Wildcard match as CAD names use it (case-insensitive).</summary>
        Friend Shared Function WildMatch(NamTxt As String, PatTxt As String) As Boolean
            For Each PatOne As String In PatTxt.Split(","c)
                Dim NegFlg As Boolean = PatOne.StartsWith("~")
                If NegFlg Then PatOne = PatOne.Substring(1)
                Dim RgxTxt As New Text.StringBuilder("^")
                Dim Idx As Integer = 0
                Do While Idx < PatOne.Length
                    Dim ChrVal As Char = PatOne(Idx)
                    Select Case ChrVal
                        Case "*"c : RgxTxt.Append(".*")
                        Case "?"c : RgxTxt.Append(".")
                        Case "#"c : RgxTxt.Append("[0-9]")
                        Case "@"c : RgxTxt.Append("[A-Za-z]")
                        Case "."c : RgxTxt.Append("[^A-Za-z0-9]")
                        Case "["c
                            Dim EndIdx As Integer = PatOne.IndexOf("]"c, Idx + 1)
                            If EndIdx < 0 Then RgxTxt.Append("\[") Else RgxTxt.Append("[" & PatOne.Substring(Idx + 1, EndIdx - Idx - 1).Replace("~", "^") & "]") : Idx = EndIdx
                        Case "`"c
                            If Idx + 1 < PatOne.Length Then Idx += 1 : RgxTxt.Append(Text.RegularExpressions.Regex.Escape(PatOne(Idx).ToString))
                        Case Else : RgxTxt.Append(Text.RegularExpressions.Regex.Escape(ChrVal.ToString))
                    End Select
                    Idx += 1
                Loop
                RgxTxt.Append("$")
                Dim IsHit As Boolean = Text.RegularExpressions.Regex.IsMatch(If(NamTxt, ""), RgxTxt.ToString, Text.RegularExpressions.RegexOptions.IgnoreCase)
                If IsHit Xor NegFlg Then Return True
            Next
            Return False
        End Function
    End Class

    ''' <summary>What the cursor is over when the point monitor runs.</summary>
    Public Class InputPointContext

        Private ReadOnly PthLst As FullSubentityPath()

        Friend Sub New(RawPnt As Point3d, PthLst As FullSubentityPath())
            RawPoint = RawPnt
            ' ComputedPoint is the raw point unchanged in this stub, whereas the real context
            ' gives the point after object snap and the other point filters have acted on it.
            ComputedPoint = RawPnt
            Me.PthLst = PthLst
        End Sub

        Public ReadOnly Property RawPoint As Point3d
        Public ReadOnly Property ComputedPoint As Point3d

        Public Function GetPickedEntities() As FullSubentityPath()
            Return PthLst
        End Function
    End Class

    Public Class PointMonitorEventArgs
        Inherits EventArgs

        Friend ReadOnly TipLst As New List(Of String)

        Friend Sub New(Context As InputPointContext)
            Me.Context = Context
        End Sub

        Public ReadOnly Property Context As InputPointContext

        ''' <summary>The tooltip is printed after the point.</summary>
        Public Sub AppendToolTipText(value As String)
            TipLst.Add(value)
        End Sub
    End Class

    Public Delegate Sub PointMonitorEventHandler(sender As Object, e As PointMonitorEventArgs)

    ''' <summary>The command line of a document: messages and prompts answered by the script.</summary>
    Public NotInheritable Class Editor

        Private ReadOnly EdtDoc As Document

        Friend Sub New(EdtDoc As Document)
            Me.EdtDoc = EdtDoc
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return EdtDoc
            End Get
        End Property

        Public Event PointMonitor As PointMonitorEventHandler

        ''' <summary>While on, a point typed at the command prompt moves the cursor there: the point monitor runs.</summary>
        Friend Property ForcedPick As Boolean

        Public Sub TurnForcedPickOn()
            ForcedPick = True
        End Sub

        Public Sub TurnForcedPickOff()
            ForcedPick = False
        End Sub

        ''' <summary>The cursor moved to a point typed at the command prompt (forced picking on).</summary>
        Friend Sub MoveCursor(PntVal As Point3d)
            RaisePointMonitor(PntVal)
        End Sub

        Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity

        ''' <summary>The stand-in has no viewports.</summary>
        Public ReadOnly Property ActiveViewportId As ObjectId
            Get
                Return ObjectId.Null
            End Get
        End Property

        ''' <summary>
        ''' The boundary around a point, as BOUNDARY traces it in plan from the curves of the current
        ''' space: the curves are cut where they cross (arcs as short chords), loose ends are dropped,
        ''' and the smallest loop holding the point is returned as a closed polyline at the point's
        ''' elevation. An empty collection when no loop holds it. Islands are not traced.
        ''' </summary>
        Public Function TraceBoundary(seedPoint As Point3d, detectIslands As Boolean) As DBObjectCollection
            Dim BndCol As New DBObjectCollection
            ' * The pieces of every curve, in plan
            Dim PceLst As New List(Of Point2d())
            For Each EntVal As Entity In EdtDoc.Database.ModelEntities()
                Dim CrvVal As Curve = TryCast(EntVal, Curve)
                If CrvVal Is Nothing Then Continue For
                For Each SegVal As CrvSeg In CrvVal.Segments()
                    Dim StpCnt As Integer = 1
                    If TypeOf SegVal Is ArcSeg Then StpCnt = Math.Max(2, CInt(Math.Ceiling(Math.Abs(CType(SegVal, ArcSeg).AngSwp) / (Math.PI / 36))))
                    For StpIdx As Integer = 0 To StpCnt - 1
                        Dim PntA As Point3d = SegVal.PointAt(StpIdx / StpCnt), PntB As Point3d = SegVal.PointAt((StpIdx + 1) / StpCnt)
                        If Math.Abs(PntA.X - PntB.X) + Math.Abs(PntA.Y - PntB.Y) > 0.000000001 Then PceLst.Add({New Point2d(PntA.X, PntA.Y), New Point2d(PntB.X, PntB.Y)})
                    Next
                Next
            Next
            ' * Cut the pieces where they cross: the parameters along each piece
            Dim CutLst As New List(Of List(Of Double))
            For Each PceVal As Point2d() In PceLst
                CutLst.Add(New List(Of Double) From {0.0, 1.0})
            Next
            For OneIdx As Integer = 0 To PceLst.Count - 1
                For TwoIdx As Integer = OneIdx + 1 To PceLst.Count - 1
                    Dim OneA As Point2d = PceLst(OneIdx)(0), OneB As Point2d = PceLst(OneIdx)(1)
                    Dim TwoA As Point2d = PceLst(TwoIdx)(0), TwoB As Point2d = PceLst(TwoIdx)(1)
                    Dim OneX As Double = OneB.X - OneA.X, OneY As Double = OneB.Y - OneA.Y, TwoX As Double = TwoB.X - TwoA.X, TwoY As Double = TwoB.Y - TwoA.Y
                    Dim DenVal As Double = OneX * TwoY - OneY * TwoX
                    If Math.Abs(DenVal) < 0.000000000001 Then Continue For
                    Dim OneT As Double = ((TwoA.X - OneA.X) * TwoY - (TwoA.Y - OneA.Y) * TwoX) / DenVal
                    Dim TwoT As Double = ((TwoA.X - OneA.X) * OneY - (TwoA.Y - OneA.Y) * OneX) / DenVal
                    If OneT < -0.000000001 OrElse OneT > 1.000000001 OrElse TwoT < -0.000000001 OrElse TwoT > 1.000000001 Then Continue For
                    CutLst(OneIdx).Add(Math.Max(0, Math.Min(1, OneT))) : CutLst(TwoIdx).Add(Math.Max(0, Math.Min(1, TwoT)))
                Next
            Next
            ' * Nodes (points merged within 1e-6) and their neighbours
            Dim NodLst As New List(Of Point2d), NodKey As New Dictionary(Of String, Integer), NbrLst As New List(Of HashSet(Of Integer))
            Dim NodOf As Func(Of Point2d, Integer) =
                Function(PntVal As Point2d) As Integer
                    Dim KeyTxt As String = Math.Round(PntVal.X, 6).ToString("R", CultureInfo.InvariantCulture) & "," & Math.Round(PntVal.Y, 6).ToString("R", CultureInfo.InvariantCulture)
                    Dim NodIdx As Integer
                    If NodKey.TryGetValue(KeyTxt, NodIdx) Then Return NodIdx
                    NodLst.Add(PntVal) : NbrLst.Add(New HashSet(Of Integer)) : NodKey(KeyTxt) = NodLst.Count - 1
                    Return NodLst.Count - 1
                End Function
            For PceIdx As Integer = 0 To PceLst.Count - 1
                Dim PntA As Point2d = PceLst(PceIdx)(0), PntB As Point2d = PceLst(PceIdx)(1)
                Dim ParLst As List(Of Double) = CutLst(PceIdx).Distinct().OrderBy(Function(T) T).ToList()
                For ParIdx As Integer = 0 To ParLst.Count - 2
                    Dim BegT As Double = ParLst(ParIdx), EndT As Double = ParLst(ParIdx + 1)
                    Dim BegIdx As Integer = NodOf(New Point2d(PntA.X + (PntB.X - PntA.X) * BegT, PntA.Y + (PntB.Y - PntA.Y) * BegT))
                    Dim EndIdx As Integer = NodOf(New Point2d(PntA.X + (PntB.X - PntA.X) * EndT, PntA.Y + (PntB.Y - PntA.Y) * EndT))
                    If BegIdx = EndIdx Then Continue For
                    NbrLst(BegIdx).Add(EndIdx) : NbrLst(EndIdx).Add(BegIdx)
                Next
            Next
            ' * Drop loose ends
            Dim DrpFnd As Boolean = True
            Do While DrpFnd
                DrpFnd = False
                For NodIdx As Integer = 0 To NodLst.Count - 1
                    If NbrLst(NodIdx).Count = 1 Then
                        NbrLst(NbrLst(NodIdx).First).Remove(NodIdx) : NbrLst(NodIdx).Clear() : DrpFnd = True
                    End If
                Next
            Loop
            ' * The first edge a ray from the point to +X meets, run so the point lies left of it
            Dim FstBeg As Integer = -1, FstEnd As Integer = -1, FstDst As Double = Double.MaxValue
            For NodIdx As Integer = 0 To NodLst.Count - 1
                For Each NbrIdx As Integer In NbrLst(NodIdx)
                    Dim PntA As Point2d = NodLst(NodIdx), PntB As Point2d = NodLst(NbrIdx)
                    ' Upward edges only (each edge is seen from both ends), half-open in Y
                    If Not (PntA.Y <= seedPoint.Y AndAlso PntB.Y > seedPoint.Y) Then Continue For
                    Dim CrsX As Double = PntA.X + (seedPoint.Y - PntA.Y) / (PntB.Y - PntA.Y) * (PntB.X - PntA.X)
                    If CrsX > seedPoint.X AndAlso CrsX - seedPoint.X < FstDst Then FstDst = CrsX - seedPoint.X : FstBeg = NodIdx : FstEnd = NbrIdx
                Next
            Next
            If FstBeg < 0 Then Return BndCol
            ' * Walk the loop keeping it on the left: at each node the edge next clockwise from the way back
            Dim LopLst As New List(Of Integer) From {FstBeg}
            Dim CurBeg As Integer = FstBeg, CurEnd As Integer = FstEnd
            For StpIdx As Integer = 0 To NodLst.Count * 2
                If CurEnd = FstBeg Then Exit For
                LopLst.Add(CurEnd)
                Dim BckAng As Double = Math.Atan2(NodLst(CurBeg).Y - NodLst(CurEnd).Y, NodLst(CurBeg).X - NodLst(CurEnd).X)
                Dim NxtIdx As Integer = -1, NxtTrn As Double = Double.MaxValue
                For Each NbrIdx As Integer In NbrLst(CurEnd)
                    If NbrIdx = CurBeg AndAlso NbrLst(CurEnd).Count > 1 Then Continue For
                    Dim NbrAng As Double = Math.Atan2(NodLst(NbrIdx).Y - NodLst(CurEnd).Y, NodLst(NbrIdx).X - NodLst(CurEnd).X)
                    ' Clockwise turn from the way back, in (0, 2 pi]
                    Dim TrnAng As Double = BckAng - NbrAng
                    TrnAng -= 2 * Math.PI * Math.Floor(TrnAng / (2 * Math.PI))
                    If TrnAng <= 0 Then TrnAng += 2 * Math.PI
                    If TrnAng < NxtTrn Then NxtTrn = TrnAng : NxtIdx = NbrIdx
                Next
                CurBeg = CurEnd : CurEnd = NxtIdx
            Next
            If CurEnd <> FstBeg OrElse LopLst.Count < 3 Then Return BndCol
            ' * A counter-clockwise loop holds the point; a clockwise one is the outside of the drawing
            Dim AreSum As Double = 0
            For LopIdx As Integer = 0 To LopLst.Count - 1
                Dim PntA As Point2d = NodLst(LopLst(LopIdx)), PntB As Point2d = NodLst(LopLst((LopIdx + 1) Mod LopLst.Count))
                AreSum += PntA.X * PntB.Y - PntB.X * PntA.Y
            Next
            If AreSum <= 0 Then Return BndCol
            Dim BndPln As New Polyline
            For Each NodIdx As Integer In LopLst
                BndPln.AddVertexAt(BndPln.NumberOfVertices, NodLst(NodIdx), 0, 0, 0)
            Next
            BndPln.Closed = True
            BndPln.Elevation = seedPoint.Z
            BndCol.Add(BndPln)
            Return BndCol
        End Function

        ''' <summary>A view around the drawing's extents.</summary>
        Public Function GetCurrentView() As ViewTableRecord
            ' A view set on this drawing stays current; else the view shows the model's extents.
            If VueSet IsNot Nothing AndAlso VueDbs Is EdtDoc.Database Then
                Return New ViewTableRecord With {.CenterPoint = VueSet.CenterPoint, .Width = VueSet.Width, .Height = VueSet.Height}
            End If
            Dim ExtVal As New Extents3d
            For Each EntVal As Entity In EdtDoc.Database.ModelEntities()
                ExtVal.AddExtents(EntVal.ComputeExtents())
            Next
            Dim VueRec As New ViewTableRecord
            If Not ExtVal.IsEmpty Then
                VueRec.CenterPoint = New Point2d((ExtVal.MinPoint.X + ExtVal.MaxPoint.X) / 2, (ExtVal.MinPoint.Y + ExtVal.MaxPoint.Y) / 2)
                VueRec.Width = Math.Max(1, ExtVal.MaxPoint.X - ExtVal.MinPoint.X)
                VueRec.Height = Math.Max(1, ExtVal.MaxPoint.Y - ExtVal.MinPoint.Y)
            End If
            Return VueRec
        End Function

        Public Sub WriteMessage(message As String)
            Host.Print(message)
        End Sub

        Public Sub WriteMessage(message As String, ParamArray parameter As Object())
            Host.Print(String.Format(CultureInfo.InvariantCulture, message, parameter))
        End Sub

        ''' <summary>
        ''' An empty body in this stub, whereas the real Regen regenerates the drawing's display.
        ''' </summary>
        Public Sub Regen()
        End Sub

        ''' <summary>No command line to redraw: the host prompts when it reads the next line.</summary>
        Public Sub PostCommandPrompt()
        End Sub

        Private VueSet As ViewTableRecord, VueDbs As Database

        ''' <summary>Sets the current view: VIEWCTR takes its centre, VIEWSIZE its height, VIEWTWIST its twist.</summary>
        Public Sub SetCurrentView(value As ViewTableRecord)
            VueSet = New ViewTableRecord With {.CenterPoint = value.CenterPoint, .Width = value.Width, .Height = value.Height, .ViewTwist = value.ViewTwist}
            VueDbs = EdtDoc.Database
            Application.SetSystemVariable("VIEWCTR", New Point3d(value.CenterPoint.X, value.CenterPoint.Y, 0))
            Application.SetSystemVariable("VIEWSIZE", value.Height)
            Application.SetSystemVariable("VIEWTWIST", value.ViewTwist)
        End Sub

        ''' <summary>ZOOM Extents: the view shows the model's extents again.</summary>
        Friend Sub ZoomExtents()
            VueSet = Nothing
        End Sub

        ''' <summary>No display: a temporary vector is not drawn.</summary>
        Public Sub DrawVector(from As Point3d, [to] As Point3d, color As Integer, drawHighlighted As Boolean)
        End Sub

        ''' <summary>Runs a jig for one input: its sampler reads the next answer, then the entity is updated.</summary>
        Public Function Drag(jig As Jig) As PromptResult
            Dim JigPmt As New ScriptJigPrompts(Me)
            Dim SmpSts As SamplerStatus = jig.RunSampler(JigPmt)
            If JigPmt.LastStatus <> PromptStatus.OK Then Return New PromptResult(JigPmt.LastStatus, "")
            If SmpSts = SamplerStatus.Cancel Then Return New PromptResult(PromptStatus.Cancel, "")
            jig.RunUpdate()
            Return New PromptResult(PromptStatus.OK, "")
        End Function

        ''' <summary>
        ''' An empty body in this stub, whereas the real UpdateScreen refreshes the display.
        ''' </summary>
        Public Sub UpdateScreen()
        End Sub

        ''' <summary>Runs a native command at once with the given inputs (strings, numbers, points, ids, selections).</summary>
        Public Sub Command(ParamArray parameter As Object())
            Host.RunNow(parameter)
        End Sub

        ' ------------------------------------------------------------------ points

        Public Function GetPoint(message As String) As PromptPointResult
            Return GetPoint(New PromptPointOptions(message))
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Dim InpTxt As String = Host.ReadAnswer(options.PromptText())
                If InpTxt Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, "", Point3d.Origin)
                If InpTxt.Trim = "" Then Return New PromptPointResult(PromptStatus.None, "", Point3d.Origin)
                Dim PntVal As Point3d
                If Host.TryPoint(InpTxt, PntVal) Then
                    PntVal = RunningSnap(PntVal)
                    Host.LastPoint = PntVal
                    RaisePointMonitor(PntVal)
                    Return New PromptPointResult(PromptStatus.OK, "", PntVal)
                End If
                Dim KeyTxt As String = options.Keywords.Match(InpTxt)
                If KeyTxt IsNot Nothing Then Return New PromptPointResult(PromptStatus.Keyword, KeyTxt, Point3d.Origin)
                If options.AllowArbitraryInput Then Return New PromptPointResult(PromptStatus.Keyword, InpTxt.Trim, Point3d.Origin)
                Host.PrintLine("Point or option keyword required.")
            Loop
        End Function

        ''' <summary>The running object snap Nearest (OSMODE 512, unless 16384 turns snaps off): a point picked in
        ''' plan moves onto the nearest curve within the pick tolerance, at the curve's height.</summary>
        Private Function RunningSnap(PntVal As Point3d) As Point3d
            Dim OsnMod As Integer = CInt(Application.GetSystemVariable("OSMODE"))
            If (OsnMod And 512) = 0 OrElse (OsnMod And 16384) <> 0 Then Return PntVal
            Dim NerCrv As Curve = Host.EntitiesNear(EdtDoc.Database, PntVal).Select(Function(I) TryCast(EdtDoc.Database.ObjTbl(I.Hnd), Curve)).FirstOrDefault(Function(C) C IsNot Nothing)
            If NerCrv Is Nothing Then Return PntVal
            Return NerCrv.GetClosestPointTo(PntVal, Vector3d.ZAxis, False)
        End Function

        ''' <summary>The other corner of a window: read like a point.</summary>
        Public Function GetCorner(options As PromptCornerOptions) As PromptPointResult
            Do
                Dim InpTxt As String = Host.ReadAnswer(options.PromptText())
                If InpTxt Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, "", Point3d.Origin)
                If InpTxt.Trim = "" Then Return New PromptPointResult(PromptStatus.None, "", Point3d.Origin)
                Dim PntVal As Point3d
                If Host.TryPoint(InpTxt, PntVal) Then
                    Host.LastPoint = PntVal
                    Return New PromptPointResult(PromptStatus.OK, "", PntVal)
                End If
                Host.PrintLine("Point required.")
            Loop
        End Function

        Private Sub RaisePointMonitor(PntVal As Point3d)
            Dim PthLst As FullSubentityPath() = Host.EntitiesNear(EdtDoc.Database, PntVal).Select(Function(I) New FullSubentityPath(New ObjectId() {I})).ToArray()
            Dim EvtArg As New PointMonitorEventArgs(New InputPointContext(PntVal, PthLst))
            Try
                RaiseEvent PointMonitor(Me, EvtArg)
            Catch ExcVal As System.Exception
                Host.PrintLine("PointMonitor: " & ExcVal.Message)
            End Try
            For Each TipTxt As String In EvtArg.TipLst
                Host.PrintLine("[" & TipTxt & "]")
            Next
        End Sub

        ' ------------------------------------------------------------------ numbers, strings, keywords

        Public Function GetDouble(message As String) As PromptDoubleResult
            Return GetDouble(New PromptDoubleOptions(message))
        End Function

        Public Function GetDouble(options As PromptDoubleOptions) As PromptDoubleResult
            Return ReadNumber(options, options.DefaultValue, "Requires numeric value.")
        End Function

        ''' <summary>An angle in radians, counter-clockwise from east: a number in degrees, or a point
        ''' whose direction from the base point is taken.</summary>
        Public Function GetAngle(options As PromptAngleOptions) As PromptDoubleResult
            Do
                Dim InpTxt As String = Host.ReadAnswer(options.PromptText())
                If InpTxt Is Nothing Then Return New PromptDoubleResult(PromptStatus.Cancel, "", 0)
                If InpTxt.Trim = "" Then
                    If options.UseDefaultValue Then Return New PromptDoubleResult(PromptStatus.OK, "", options.DefaultValue)
                    Return New PromptDoubleResult(PromptStatus.None, "", 0)
                End If
                Dim NumVal As Double
                Dim PntVal As Point3d
                If Double.TryParse(InpTxt.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, NumVal) Then
                    NumVal = NumVal * Math.PI / 180
                ElseIf options.UseBasePoint AndAlso Host.TryPoint(InpTxt, PntVal) Then
                    NumVal = Math.Atan2(PntVal.Y - options.BasePoint.Y, PntVal.X - options.BasePoint.X)
                Else
                    Dim KeyTxt As String = options.Keywords.Match(InpTxt)
                    If KeyTxt IsNot Nothing Then Return New PromptDoubleResult(PromptStatus.Keyword, KeyTxt, 0)
                    Host.PrintLine("Requires valid numeric angle or second point.")
                    Continue Do
                End If
                NumVal = NumVal Mod (2 * Math.PI)
                If NumVal < 0 Then NumVal += 2 * Math.PI
                Return New PromptDoubleResult(PromptStatus.OK, "", NumVal)
            Loop
        End Function

        Public Function GetDistance(message As String) As PromptDoubleResult
            Return GetDistance(New PromptDistanceOptions(message))
        End Function

        ''' <summary>A number, or a point whose distance from the base point is taken.</summary>
        Public Function GetDistance(options As PromptDistanceOptions) As PromptDoubleResult
            Return ReadNumber(options, options.DefaultValue, "Requires numeric distance or second point.", If(options.UseBasePoint, CType(options.BasePoint, Point3d?), Nothing))
        End Function

        Private Function ReadNumber(Opt As PromptNumericalOptions, DefVal As Double, ErrTxt As String, Optional BasPnt As Point3d? = Nothing) As PromptDoubleResult
            Do
                Dim InpTxt As String = Host.ReadAnswer(Opt.PromptText())
                If InpTxt Is Nothing Then Return New PromptDoubleResult(PromptStatus.Cancel, "", 0)
                If InpTxt.Trim = "" Then
                    If Opt.UseDefaultValue Then Return New PromptDoubleResult(PromptStatus.OK, "", DefVal)
                    Return New PromptDoubleResult(PromptStatus.None, "", 0)
                End If
                Dim NumVal As Double
                Dim PntVal As Point3d
                Dim GotNum As Boolean = Double.TryParse(InpTxt.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, NumVal)
                If Not GotNum AndAlso BasPnt.HasValue AndAlso Host.TryPoint(InpTxt, PntVal) Then NumVal = BasPnt.Value.DistanceTo(PntVal) : GotNum = True
                If GotNum Then
                    If Not Opt.AllowZero AndAlso NumVal = 0 Then
                        Host.PrintLine("Value must be nonzero.")
                    ElseIf Not Opt.AllowNegative AndAlso NumVal < 0 Then
                        Host.PrintLine("Value must be positive.")
                    Else
                        Return New PromptDoubleResult(PromptStatus.OK, "", NumVal)
                    End If
                Else
                    Dim KeyTxt As String = Opt.Keywords.Match(InpTxt)
                    If KeyTxt IsNot Nothing Then Return New PromptDoubleResult(PromptStatus.Keyword, KeyTxt, 0)
                    If Opt.AllowArbitraryInput Then Return New PromptDoubleResult(PromptStatus.Keyword, InpTxt.Trim, 0)
                    Host.PrintLine(ErrTxt)
                End If
            Loop
        End Function

        Public Function GetInteger(message As String) As PromptIntegerResult
            Return GetInteger(New PromptIntegerOptions(message))
        End Function

        Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
            Do
                Dim InpTxt As String = Host.ReadAnswer(options.PromptText())
                If InpTxt Is Nothing Then Return New PromptIntegerResult(PromptStatus.Cancel, "", 0)
                If InpTxt.Trim = "" Then
                    If options.UseDefaultValue Then Return New PromptIntegerResult(PromptStatus.OK, "", options.DefaultValue)
                    Return New PromptIntegerResult(PromptStatus.None, "", 0)
                End If
                Dim NumVal As Integer
                If Integer.TryParse(InpTxt.Trim, NumberStyles.Integer, CultureInfo.InvariantCulture, NumVal) Then
                    If Not options.AllowZero AndAlso NumVal = 0 Then
                        Host.PrintLine("Value must be nonzero.")
                    ElseIf Not options.AllowNegative AndAlso NumVal < 0 Then
                        Host.PrintLine("Value must be positive.")
                    ElseIf NumVal < options.LowerLimit OrElse NumVal > options.UpperLimit Then
                        Host.PrintLine("Value out of range.")
                    Else
                        Return New PromptIntegerResult(PromptStatus.OK, "", NumVal)
                    End If
                Else
                    Dim KeyTxt As String = options.Keywords.Match(InpTxt)
                    If KeyTxt IsNot Nothing Then Return New PromptIntegerResult(PromptStatus.Keyword, KeyTxt, 0)
                    Host.PrintLine("Requires an integer value.")
                End If
            Loop
        End Function

        Public Function GetString(message As String) As PromptResult
            Return GetString(New PromptStringOptions(message))
        End Function

        Public Function GetString(options As PromptStringOptions) As PromptResult
            Dim InpTxt As String = Host.ReadAnswer(options.PromptText())
            If InpTxt Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
            If InpTxt = "" AndAlso options.UseDefaultValue Then Return New PromptResult(PromptStatus.OK, options.DefaultValue)
            If Not options.AllowSpaces AndAlso InpTxt.Contains(" ") Then InpTxt = InpTxt.Split(" "c)(0)
            Return New PromptResult(PromptStatus.OK, InpTxt)
        End Function

        Public Function GetKeywords(message As String, ParamArray globalKeywords As String()) As PromptResult
            Dim KeyOpt As New PromptKeywordOptions(message)
            For Each KeyTxt As String In globalKeywords
                KeyOpt.Keywords.Add(KeyTxt)
            Next
            Return GetKeywords(KeyOpt)
        End Function

        Public Function GetKeywords(options As PromptKeywordOptions) As PromptResult
            Do
                Dim MsgTxt As String = options.PromptText()
                If options.Keywords.Default <> "" Then MsgTxt = MsgTxt.TrimEnd().TrimEnd(":"c) & " <" & options.Keywords.Default & ">: "
                Dim InpTxt As String = Host.ReadAnswer(MsgTxt)
                If InpTxt Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
                If InpTxt.Trim = "" Then
                    If options.Keywords.Default <> "" Then Return New PromptResult(PromptStatus.OK, options.Keywords.Default)
                    If options.AllowNone Then Return New PromptResult(PromptStatus.None, "")
                    Host.PrintLine("Invalid option keyword.")
                    Continue Do
                End If
                Dim KeyTxt As String = options.Keywords.Match(InpTxt)
                If KeyTxt IsNot Nothing Then Return New PromptResult(PromptStatus.OK, KeyTxt)
                If options.AllowArbitraryInput Then Return New PromptResult(PromptStatus.OK, InpTxt.Trim)
                Host.PrintLine("Invalid option keyword.")
            Loop
        End Function

        ' ------------------------------------------------------------------ entities and selection

        Public Function GetEntity(message As String) As PromptEntityResult
            Return GetEntity(New PromptEntityOptions(message))
        End Function

        ''' <summary>"#HANDLE" or a point (the nearest entity there).</summary>
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim InpTxt As String = Host.ReadAnswer(options.PromptText())
                If InpTxt Is Nothing Then Return New PromptEntityResult(PromptStatus.Cancel, "", ObjectId.Null, Point3d.Origin)
                If InpTxt.Trim = "" Then Return New PromptEntityResult(PromptStatus.None, "", ObjectId.Null, Point3d.Origin)
                Dim KeyTxt As String = options.Keywords.Match(InpTxt)
                If KeyTxt IsNot Nothing AndAlso Not InpTxt.Trim.StartsWith("#") Then Return New PromptEntityResult(PromptStatus.Keyword, KeyTxt, ObjectId.Null, Point3d.Origin)
                Dim PikPnt As Point3d
                Dim EntIdn As ObjectId = Host.PickEntity(EdtDoc.Database, InpTxt, PikPnt)
                If EntIdn.IsNull Then
                    Host.PrintLine("Nothing selected.")
                    Continue Do
                End If
                If Not options.Allows(EdtDoc.Database.ObjTbl(EntIdn.Hnd).GetType) Then
                    Host.PrintLine(options.RejMsg)
                    Continue Do
                End If
                Return New PromptEntityResult(PromptStatus.OK, "", EntIdn, PikPnt)
            Loop
        End Function

        Public Function GetSelection() As PromptSelectionResult
            Return GetSelection(New SelectionFilter(Nothing))
        End Function

        ''' <summary>The last selection made at a prompt, for P.</summary>
        Private PrvIdn As New List(Of ObjectId)

        ''' <summary>Reads selection lines (ALL, L, P, #H ..., W p1 p2, C p1 p2, a point) until an empty line.</summary>
        Public Function GetSelection(filter As SelectionFilter) As PromptSelectionResult
            Dim SelLst As New List(Of ObjectId)
            Do
                Dim InpTxt As String = Host.ReadAnswer("Select entities: ")
                If InpTxt Is Nothing OrElse InpTxt.Trim.ToUpperInvariant = "*CANCEL*" Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
                If InpTxt.Trim = "" Then Exit Do
                Dim AddLst As List(Of ObjectId) = Host.SelectByInput(EdtDoc.Database, InpTxt, PrvIdn.Where(Function(I) I.IsValid AndAlso Not I.IsErased).ToList())
                If AddLst Is Nothing Then
                    Host.PrintLine("Invalid selection.")
                    Continue Do
                End If
                Dim NewCnt As Integer = 0
                For Each EntIdn As ObjectId In AddLst
                    If Not SelLst.Contains(EntIdn) AndAlso (filter Is Nothing OrElse filter.Matches(CType(EdtDoc.Database.ObjTbl(EntIdn.Hnd), Entity))) Then
                        SelLst.Add(EntIdn)
                        NewCnt += 1
                    End If
                Next
                Host.PrintLine(NewCnt & " found, " & SelLst.Count & " total")
            Loop
            If SelLst.Count > 0 Then PrvIdn = SelLst
            Return MakeResult(SelLst)
        End Function

        Public Function SelectAll() As PromptSelectionResult
            Return SelectAll(Nothing)
        End Function

        Public Function SelectAll(filter As SelectionFilter) As PromptSelectionResult
            Return MakeResult(Host.FilterIds(EdtDoc.Database, Host.AllSpaceEntities(EdtDoc.Database), filter))
        End Function

        Public Function SelectCrossingWindow(pt1 As Point3d, pt2 As Point3d) As PromptSelectionResult
            Return SelectCrossingWindow(pt1, pt2, Nothing)
        End Function

        Public Function SelectCrossingWindow(pt1 As Point3d, pt2 As Point3d, filter As SelectionFilter) As PromptSelectionResult
            Return MakeResult(Host.FilterIds(EdtDoc.Database, Host.WindowSelect(EdtDoc.Database, pt1, pt2, True), filter))
        End Function

        ''' <summary>Selects the entities crossed by a fence through the points.</summary>
        Public Function SelectFence(fence As Point3dCollection, filter As SelectionFilter) As PromptSelectionResult
            Return MakeResult(Host.FilterIds(EdtDoc.Database, Host.FenceSelect(EdtDoc.Database, fence), filter))
        End Function

        Private ImpIdn As New List(Of ObjectId)

        ''' <summary>The pick-first selection: what SetImpliedSelection set last (erased objects left out).</summary>
        Public Function SelectImplied() As PromptSelectionResult
            Return MakeResult(ImpIdn.Where(Function(I) I.IsValid AndAlso Not I.IsErased).ToList())
        End Function

        Public Sub SetImpliedSelection(selectedObjects As ObjectId())
            ImpIdn = New List(Of ObjectId)(If(selectedObjects, New ObjectId() {}))
        End Sub

        Private Shared Function MakeResult(IdnLst As List(Of ObjectId)) As PromptSelectionResult
            If IdnLst.Count = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(IdnLst))
        End Function
    End Class

    Public Enum SamplerStatus
        OK = 0
        NoChange = 1
        Cancel = 2
    End Enum

    <Flags>
    Public Enum UserInputControls
        GovernedByUCSDetect = 1
        GovernedByOrthoMode = 2
        NullResponseAccepted = 8
        Accept3dCoordinates = 128
        InitialBlankTerminatesInput = 1024
    End Enum

    Public Class JigPromptPointOptions
        Inherits PromptPointOptions

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Property UserInputControls As UserInputControls
    End Class

    ''' <summary>What a jig's sampler asks for.</summary>
    Public MustInherit Class JigPrompts
        Public MustOverride Function AcquirePoint(options As JigPromptPointOptions) As PromptPointResult
    End Class

    ''' <summary>The stand-in's jig input: the next answer of the script.</summary>
    Friend Class ScriptJigPrompts
        Inherits JigPrompts

        Private ReadOnly EdtVal As Editor
        Friend LastStatus As PromptStatus = PromptStatus.OK

        Friend Sub New(EdtVal As Editor)
            Me.EdtVal = EdtVal
        End Sub

        Public Overrides Function AcquirePoint(options As JigPromptPointOptions) As PromptPointResult
            Dim PntRes As PromptPointResult = EdtVal.GetPoint(options)
            LastStatus = PntRes.Status
            Return PntRes
        End Function
    End Class

    ''' <summary>A drag sequence; the stand-in samples once per Editor.Drag.</summary>
    Public MustInherit Class Jig
        Protected MustOverride Function Sampler(prompts As JigPrompts) As SamplerStatus

        Friend Function RunSampler(prompts As JigPrompts) As SamplerStatus
            Return Sampler(prompts)
        End Function

        Friend Overridable Function RunUpdate() As Boolean
            Return True
        End Function
    End Class

    ''' <summary>A jig that drags one entity.</summary>
    Public MustInherit Class EntityJig
        Inherits Jig

        Protected Sub New(entity As Entity)
            Me.Entity = entity
        End Sub

        Protected ReadOnly Property Entity As Entity

        Protected MustOverride Function Update() As Boolean

        Friend Overrides Function RunUpdate() As Boolean
            Return Update()
        End Function
    End Class

End Namespace
