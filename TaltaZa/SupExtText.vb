Imports Teigha.DatabaseServices

''' <summary>
''' Text helpers.
''' </summary>
Public Module SupExtText

    ''' <summary>Evaluate the fields of a text, multiline text or attribute again so it shows current values</summary>
    Public Sub FieldUpdate(CurEnt As Entity)
        If Not CurEnt.HasFields Then Exit Sub
        If Not CurEnt.IsWriteEnabled Then CurEnt.UpgradeOpen()
        Dim FldOid As ObjectId = CurEnt.GetField()
        Dim CurFld As Field = FldOid.GetObject(OpenMode.ForWrite)
        CurFld.Evaluate()
        CurEnt.RecordGraphicsModified(True)
    End Sub

    ''' <summary>Return a new multiline text holding a single-line text's string, place, height and rotation</summary>
    Public Function ToMtext(CurTxt As DBText) As MText
        Dim NewMtx As New MText
        NewMtx.Contents = CurTxt.TextString
        NewMtx.Location = CurTxt.Position
        NewMtx.TextHeight = CurTxt.Height
        NewMtx.Rotation = CurTxt.Rotation
        NewMtx.Attachment = AttachmentPoint.BottomLeft
        NewMtx.Color = CurTxt.Color
        NewMtx.Layer = CurTxt.Layer
        Return NewMtx
    End Function

    ''' <summary>Return the outline of a multiline text as closed polylines: its bounding box</summary>
    Public Function ToPolylines(CurMtx As MText) As List(Of Polyline)
        ToPolylines = New List(Of Polyline)
        Dim TxtExt As Extents3d = CurMtx.GeometricExtents
        Dim BoxPln As New Polyline
        BoxPln.AddVertexAt(0, New Teigha.Geometry.Point2d(TxtExt.MinPoint.X, TxtExt.MinPoint.Y), 0, 0, 0)
        BoxPln.AddVertexAt(1, New Teigha.Geometry.Point2d(TxtExt.MaxPoint.X, TxtExt.MinPoint.Y), 0, 0, 0)
        BoxPln.AddVertexAt(2, New Teigha.Geometry.Point2d(TxtExt.MaxPoint.X, TxtExt.MaxPoint.Y), 0, 0, 0)
        BoxPln.AddVertexAt(3, New Teigha.Geometry.Point2d(TxtExt.MinPoint.X, TxtExt.MaxPoint.Y), 0, 0, 0)
        BoxPln.Closed = True
        BoxPln.Elevation = TxtExt.MinPoint.Z
        ToPolylines.Add(BoxPln)
    End Function

    ''' <summary>Return the codes of the fields of a multiline text, one per %&lt;...&gt;% field in its text (none without fields)</summary>
    Public Function FieldStrings(CurMtx As MText) As List(Of String)
        FieldStrings = New List(Of String)
        If Not CurMtx.HasFields Then Exit Function
        Dim CurFld As Field = CurMtx.GetField().GetObject(OpenMode.ForRead)
        For Each ChdFld As Field In CurFld.GetChildren
            FieldStrings.Add(ChdFld.GetFieldCode)
        Next
        If FieldStrings.Count = 0 Then FieldStrings.Add(CurFld.GetFieldCode)
    End Function

End Module
