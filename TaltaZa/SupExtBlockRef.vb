Imports Teigha.DatabaseServices
Imports DotNetSupp

''' <summary>
''' Block reference helpers: attribute values and dynamic block properties by name, attribute
''' orientation, and the reference's curves as polylines.
''' </summary>
Public Module SupExtBlockRef

    ''' <summary>Return the attribute values of a block reference keyed by tag (case-insensitive)</summary>
    Public Function GetAttributes(BlkRef As BlockReference) As Dictionary(Of String, String)
        Dim AtrDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each AtrOid As ObjectId In BlkRef.AttributeCollection
            Dim CurAtr As AttributeReference = AtrOid.GetObject(OpenMode.ForRead)
            AtrDic(CurAtr.Tag) = CurAtr.TextString
        Next
        Return AtrDic
    End Function

    ''' <summary>Write attribute values by tag; tags the dictionary lacks are left as they are</summary>
    Public Sub SetAttributes(BlkRef As BlockReference, AtrDic As Dictionary(Of String, String))
        Dim KeyDic As New Dictionary(Of String, String)(AtrDic, StringComparer.OrdinalIgnoreCase)
        For Each AtrOid As ObjectId In BlkRef.AttributeCollection
            Dim CurAtr As AttributeReference = AtrOid.GetObject(OpenMode.ForRead)
            If KeyDic.ContainsKey(CurAtr.Tag) AndAlso CurAtr.TextString <> KeyDic(CurAtr.Tag) Then
                CurAtr.UpgradeOpen()
                CurAtr.TextString = KeyDic(CurAtr.Tag)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turn attributes that would read upside down (rotation between 90 and 270 degrees) by half a
    ''' turn about their alignment point, so every label reads toward the east.
    ''' </summary>
    Public Sub AttrOrient(BlkRef As BlockReference)
        For Each AtrOid As ObjectId In BlkRef.AttributeCollection
            Dim CurAtr As AttributeReference = AtrOid.GetObject(OpenMode.ForRead)
            Dim AtrRot As Double = CurAtr.Rotation Mod (2 * Math.PI)
            If AtrRot < 0 Then AtrRot += 2 * Math.PI
            If AtrRot > Math.PI / 2 + 0.000001 AndAlso AtrRot < Math.PI * 1.5 - 0.000001 Then
                CurAtr.UpgradeOpen()
                CurAtr.Rotation = AtrRot - Math.PI
            End If
        Next
    End Sub

    ''' <summary>Return the dynamic block properties of a reference keyed by name; empty for a plain block</summary>
    Public Function GetProperties(BlkRef As BlockReference) As Dictionary(Of String, String)
        Dim PrpDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If Not BlkRef.IsDynamicBlock Then Return PrpDic
        For Each DynPrp As DynamicBlockReferenceProperty In BlkRef.DynamicBlockReferencePropertyCollection
            PrpDic(DynPrp.PropertyName) = System.Convert.ToString(DynPrp.Value, Globalization.CultureInfo.InvariantCulture)
        Next
        Return PrpDic
    End Function

    ''' <summary>Set dynamic block properties by name; values are converted to each property's type</summary>
    Public Sub SetProperties(BlkRef As BlockReference, PrpDic As Dictionary(Of String, String))
        If Not BlkRef.IsDynamicBlock Then Exit Sub
        Dim KeyDic As New Dictionary(Of String, String)(PrpDic, StringComparer.OrdinalIgnoreCase)
        For Each DynPrp As DynamicBlockReferenceProperty In BlkRef.DynamicBlockReferencePropertyCollection
            If DynPrp.ReadOnly OrElse Not KeyDic.ContainsKey(DynPrp.PropertyName) Then Continue For
            If TypeOf DynPrp.Value Is Double Then
                DynPrp.Value = GenStrings.ToDouble(KeyDic(DynPrp.PropertyName))
            Else
                DynPrp.Value = KeyDic(DynPrp.PropertyName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Return the curves of a block reference as polylines in world coordinates, not in the
    ''' database (the caller disposes them): the reference is exploded, polylines are kept, other
    ''' curves become polylines through their points (arcs as chords) at the first point's elevation,
    ''' and nested references are taken apart the same way when DoNest is True. Other entities are left out.
    ''' </summary>
    Public Function ToPolylines(BlkRef As BlockReference, DoNest As Boolean) As List(Of Polyline)
        Dim PlnLst As New List(Of Polyline)
        Dim EntSet As New DBObjectCollection
        BlkRef.Explode(EntSet)
        For Each EntObj As DBObject In EntSet
            If TypeOf EntObj Is Polyline Then
                PlnLst.Add(EntObj)
                Continue For
            End If
            If TypeOf EntObj Is BlockReference AndAlso DoNest Then
                PlnLst.AddRange(ToPolylines(CType(EntObj, BlockReference), True))
            ElseIf TypeOf EntObj Is Curve Then
                ' * A closed curve's repeated first point is left to the Closed flag
                Dim CrvPts As List(Of Teigha.Geometry.Point3d) = SupExtEntity.Points(EntObj, New PointParms).Closed(False, 0.0)
                If CrvPts.Count > 1 Then
                    Dim NewPln As New Polyline
                    NewPln.SetPropertiesFrom(EntObj)
                    For Each CrvPnt As Teigha.Geometry.Point3d In CrvPts
                        NewPln.AddVertexAt(NewPln.NumberOfVertices, SupExtPoint3d.To2D(CrvPnt), 0, 0, 0)
                    Next
                    NewPln.Closed = CType(EntObj, Curve).Closed
                    NewPln.Elevation = CrvPts(0).Z
                    PlnLst.Add(NewPln)
                End If
            End If
            EntObj.Dispose()
        Next
        Return PlnLst
    End Function

End Module
