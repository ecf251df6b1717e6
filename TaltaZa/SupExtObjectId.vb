' Moves between ObjectIds, handles and their text and number forms, and handles lists of ids.
' Handle lookups go through the active document's database. ToPolyline opens each id with
' GetObject, so it needs a transaction in progress. ToPolyline also chains lines and arcs end to
' end into a single lightweight polyline. The list helpers pair with ObjectIdCollection
' conversions, and IdByHandle orders ids by handle value.
Imports System.Runtime.CompilerServices
Imports Bricscad.ApplicationServices
Imports Core = Bricscad.ApplicationServices
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports DotNetSupp

#Disable Warning IDE1006 ' Naming Styles

Public Module SupExtObjectId

  Public Structure ObjectIdPair
    Dim Item1 As ObjectId
    Dim Item2 As ObjectId
    Public Sub New(ValOne As ObjectId, ValTwo As ObjectId)
      Me.Item1 = ValOne
      Me.Item2 = ValTwo
    End Sub
  End Structure

  <Extension>
  Public Function AsString(PrcOid As ObjectId) As String
    ' The text form of an ObjectId is wrapped in parentheses; removing them leaves the bare
    ' number.
    Return PrcOid.ToString.Replace("(", "").Replace(")", "")
  End Function

  Public Function ObjHnd2Dec(HndStr As String) As Long
    ' Reads a hexadecimal handle string, so "1A" gives 26.
    Return Integer.Parse(HndStr, System.Globalization.NumberStyles.HexNumber)
  End Function

  Public Function ObjHnd2Str(HndDec As Long) As String
    ' Does the reverse of ObjHnd2Dec: 26 gives "1A", in upper case and without padding.
    Return CStr(HndDec.ToString("X"))
  End Function

  Public Function HandleString(PrcOid As ObjectId) As String
    Return PrcOid.Handle.Value.ToString("X")
  End Function

  Public Function ToArray(PrcOid As ObjectId) As ObjectId()
    Dim RetVal(0) As ObjectId
    RetVal(0) = PrcOid
    Return RetVal
  End Function

  Public Function ToCollection(PrcOid As ObjectId) As ObjectIdCollection
    Return New ObjectIdCollection({PrcOid})
  End Function

  Public Function ToList(PrcOid As ObjectId) As List(Of ObjectId)
    Return New List(Of ObjectId)({PrcOid})
  End Function

  Public Function ToInteger(PrcOid As ObjectId) As Integer
    Return System.Convert.ToInt32(PrcOid)
  End Function

  Public Function ObjHnd2ID(HndVal As Long) As Long
    Dim TmpHnd As New Handle(HndVal)
    ' Looks up the id for the handle in the active document without creating one, then returns the
    ' number inside the id's text.
    Return CLng(Core.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, TmpHnd, 0).ToString.Replace("(", "").Replace(")", ""))
  End Function

  ''' <summary>
  ''' Accepts a Handle, an Integer or handle text, and returns the matching id, or ObjectId.Null
  ''' when nothing matches.
  ''' </summary>
  Public Function ObjMix2Oid(ChkObj As Object) As ObjectId
    Dim RetVal As ObjectId = ObjectId.Null
    If TypeOf ChkObj Is Handle Then
      Dim HndObj As Handle = ChkObj
      ActDbs.TryGetObjectId(HndObj, RetVal)
    ElseIf TypeOf ChkObj Is Integer Then
      ' An Integer is taken as the raw id value itself, not as a handle.
      RetVal = New ObjectId(New IntPtr(CInt(ChkObj)))
    ElseIf TypeOf ChkObj Is String AndAlso ChkObj.ToString.IsValid Then
      ' Handles are 64-bit at either bit depth; text that is not hex, or any other depth, leaves
      ' the result Null.
      Dim TmpInt As Long
      If SupExtEditor.BitDepth(ActEdt) = 32 Then
        ' Apostrophes are stripped before parsing, so "'1A'" is read as handle 1A.
        If Long.TryParse(ChkObj.ToString.Replace("'", ""), System.Globalization.NumberStyles.HexNumber, Nothing, TmpInt) Then ActDbs.TryGetObjectId(New Handle(TmpInt), RetVal)
      ElseIf SupExtEditor.BitDepth(ActEdt) = 64 Then
        If Long.TryParse(ChkObj.ToString.Replace("'", ""), System.Globalization.NumberStyles.HexNumber, Nothing, TmpInt) Then ActDbs.TryGetObjectId(New Handle(TmpInt), RetVal)
      End If
    End If
    Return RetVal
  End Function

  ''' <summary>
  ''' Performs a Contains check within the collection before adding to avoid duplicate ObjectIds and eliminates the need to put conditionals within loops
  ''' </summary>
  <Extension>
  Public Sub CheckAdd(ChkLst As List(Of ObjectId), AddOid As ObjectId)
    If Not ChkLst.Contains(AddOid) Then
      ChkLst.Add(AddOid)
    End If
  End Sub

  <Extension>
  Public Function First(ChkLst As List(Of ObjectId)) As ObjectId
    ' Throws on an empty list, as Last does.
    Return ChkLst(0)
  End Function

  <Extension>
  Public Sub PurgeDups(ByRef ChkLst As List(Of ObjectId))
    ' A sorted copy is walked, and only the first id of each run of equal ids is kept. The
    ' caller's list is replaced only when something was dropped, so a list without duplicates
    ' keeps its order, while one with duplicates comes back sorted. For example, {B, A, B} sorts
    ' to {A, B, B} and becomes {A, B}.
    If ChkLst.Count > 1 Then
      Dim WrkLst As New List(Of ObjectId)(ChkLst)
      WrkLst.Sort()
      Dim NewLst As New List(Of ObjectId)({WrkLst(0)})
      Dim OldItm As ObjectId = NewLst(0)
      ' The walk starts again at the first item, which equals OldItm and is skipped.
      For Each ThsItm In WrkLst
        If Not ThsItm.Equals(OldItm) Then
          NewLst.Add(ThsItm)
          OldItm = ThsItm
        End If
      Next
      If NewLst.Count < WrkLst.Count Then
        ChkLst = NewLst
      End If
    End If
  End Sub

  <Extension>
  Public Sub RemoveList(ByRef ChkLst As List(Of ObjectId), RemLst As List(Of ObjectId))
    For Each ThsEnt In RemLst
      ' Each entry in RemLst removes one matching occurrence, so an id listed twice in ChkLst
      ' stays once unless RemLst also lists it twice.
      If ChkLst.Contains(ThsEnt) Then
        ChkLst.Remove(ThsEnt)
      End If
    Next
  End Sub

  <Extension>
  Public Function ToPolyline(ChkLst As List(Of ObjectId)) As Polyline
    Dim SegLst As New List(Of Segment)
    For Each ThsOid In ChkLst
      ' Only arcs and lines become segments, and any other entity is skipped.
      Dim ThsEnt = CType(ThsOid.GetObject(OpenMode.ForRead), Entity)
      If TypeOf ThsEnt Is Arc Then
        Dim AsArc = CType(ThsEnt, Arc)
        SegLst.Add(New Segment(AsArc.StartPoint, AsArc.EndPoint, AsArc.Bulge))
      ElseIf TypeOf ThsEnt Is Line Then
        Dim AsLine = CType(ThsEnt, Line)
        SegLst.Add(New Segment(AsLine.StartPoint, AsLine.EndPoint, 0.0))
      End If
    Next
    ' The first segment seeds the chain, so an input with no line or arc fails here.
    Dim LnkLst As New List(Of Segment) From {SegLst(0)}
    SegLst.RemoveAt(0)
    Dim AllLnkd = False
    While Not AllLnkd
      Dim NxtRem = -1
      Dim BegSeg = LnkLst(0)
      Dim EndSeg = LnkLst(LnkLst.Count - 1)
      ' Each pass attaches at most one segment. A segment whose end meets the chain's start goes
      ' in front, and one whose start meets the chain's end goes behind. A segment touching the
      ' chain with the wrong end is reversed first, so its points run with the chain.
      For i = 0 To SegLst.Count - 1
        Dim ThsSeg = SegLst(i)
        If ThsSeg.EndPnt.FuzzEquals(BegSeg.BegPnt, True) Then
          LnkLst.Insert(0, ThsSeg)
          NxtRem = i
          Exit For
        ElseIf ThsSeg.BegPnt.FuzzEquals(EndSeg.EndPnt, True) Then
          LnkLst.Add(ThsSeg)
          NxtRem = i
          Exit For
        ElseIf ThsSeg.BegPnt.FuzzEquals(BegSeg.BegPnt, True) Then
          LnkLst.Insert(0, ThsSeg.Reversed)
          NxtRem = i
          Exit For
        ElseIf ThsSeg.EndPnt.FuzzEquals(EndSeg.EndPnt, True) Then
          LnkLst.Add(ThsSeg.Reversed)
          NxtRem = i
          Exit For
        End If
      Next
      ' The loop ends when every segment is used or when a pass attaches nothing; segments that
      ' never reach an end of the chain are left out.
      If NxtRem > -1 Then
        SegLst.RemoveAt(NxtRem)
        If SegLst.Count = 0 Then
          AllLnkd = True
        End If
      Else
        AllLnkd = True
      End If
    End While
    ' A single segment returns Nothing rather than a one-segment polyline.
    If LnkLst.Count > 1 Then
      Dim ThsPly As New Polyline(LnkLst.Count)
      ThsPly.SetDatabaseDefaults()
      ' Each segment adds its start point and bulge as a vertex, and the last segment also adds
      ' its end point, so n segments give n+1 vertices.
      For i = 0 To LnkLst.Count - 1
        Dim ThsSeg = LnkLst(i)
        ThsPly.AddVertexAt(i, ThsSeg.BegPnt.To2D, ThsSeg.BulFac, 0.0, 0.0)
        If i = LnkLst.Count - 1 Then
          ThsPly.AddVertexAt(i + 1, ThsSeg.EndPnt.To2D, 0.0, 0.0, 0.0)
        End If
      Next
      ' When the chain ends where it began, the repeated last vertex is dropped and the polyline
      ' is closed. For example, a triangle of three lines gives four vertices, which are trimmed
      ' to three.
      If LnkLst(LnkLst.Count - 1).EndPnt.FuzzEquals(LnkLst(0).BegPnt, True) Then
        ThsPly.RemoveVertexAt(ThsPly.NumberOfVertices - 1)
        ThsPly.Closed = True
      End If

      Return ThsPly
    Else
      Return Nothing
    End If
  End Function

  <Extension>
  Public Function Last(ChkLst As List(Of ObjectId)) As ObjectId
    Return ChkLst(ChkLst.Count - 1)
  End Function

  <Extension>
  Public Function ToCollection(ChkLst As List(Of ObjectId)) As ObjectIdCollection
    ' An empty list yields a new empty collection instead of one built from an empty array.
    If ChkLst.Count > 0 Then
      Return New ObjectIdCollection(ChkLst.ToArray)
    Else
      Return New ObjectIdCollection
    End If
  End Function

  <Extension>
  Public Function ToArray(ChkCol As ObjectIdCollection) As ObjectId()
    Return ChkCol.ToList.ToArray
  End Function

  <Extension>
  Public Function ToList(ChkCol As ObjectIdCollection) As List(Of ObjectId)
    Dim RetVal As New List(Of ObjectId)
    For Each ThsOid As ObjectId In ChkCol
      RetVal.Add(ThsOid)
    Next
    Return RetVal
  End Function

  <Extension>
  Public Function IdByHandle(PntOne As ObjectId, PntTwo As ObjectId) As Integer
    If PntOne.Handle.Value < PntTwo.Handle.Value Then
      Return -1
    ElseIf PntOne.Handle.Value > PntTwo.Handle.Value Then
      Return 1
    Else
      Return 0
    End If
  End Function

End Module

#Enable Warning IDE1006 ' Naming Styles
