''' <summary>
''' Helpers for attribute references inside block inserts. DefinitionId and Definition walk from the
''' attribute to its owning block reference and then to that insert's block definition, returning
''' the first attribute definition whose tag matches without regard to case. FieldUpdate rewrites a
''' placeholder in the attribute's field codes, ParentInsert returns the owning insert, and ToMtext
''' turns the attribute into an MText. Objects are opened through ObjectId.GetObject, so these calls
''' rely on a transaction the caller has started. The casts expect the attribute to be owned by a
''' BlockReference.
''' </summary>
Public Module SupExtAttributeRef

    ' reference to the parent block definition
    Public Function DefinitionId(ByRef AttRef As Teigha.DatabaseServices.AttributeReference) _
        As Teigha.DatabaseServices.ObjectId

        ' Stays ObjectId.Null when the definition has no attribute definitions or none matches the
        ' tag, so callers must check IsNull.
        Dim OutObjID As Teigha.DatabaseServices.ObjectId = Teigha.DatabaseServices.ObjectId.Null

        ' get parent insert ObjectId
        Dim InsOid = AttRef.OwnerId
        ' get parent insert block data
        InsOid = DirectCast(InsOid.GetObject(Teigha.DatabaseServices.OpenMode.ForRead),
            Teigha.DatabaseServices.BlockReference).BlockTableRecord
        ' get BlockTableRecord from associated block reference blockObjectId
        Dim BlkTmr As Teigha.DatabaseServices.BlockTableRecord = DirectCast(
            InsOid.GetObject(Teigha.DatabaseServices.OpenMode.ForRead),
            Teigha.DatabaseServices.BlockTableRecord)

        ' if block has attribute definitions
        If (BlkTmr.HasAttributeDefinitions) Then
            ' loop thru definition
            For Each ObjOid As Teigha.DatabaseServices.ObjectId In BlkTmr
                ' check current definition
                Dim Ent As Teigha.DatabaseServices.Entity =
                    DirectCast(ObjOid.GetObject(Teigha.DatabaseServices.OpenMode.ForRead),
                        Teigha.DatabaseServices.Entity)
                ' if current entity is attrib definition
                If TypeOf Ent Is Teigha.DatabaseServices.AttributeDefinition Then

                    ' assign attribute definition to current entity
                    Dim AttDef As Teigha.DatabaseServices.AttributeDefinition =
                        DirectCast(Ent, Teigha.DatabaseServices.AttributeDefinition)
                    ' if attribute tag equal definition tag
                    If String.Compare(AttDef.Tag, AttRef.Tag, True) = 0 Then
                        ' new definition found assigned outObject
                        OutObjID = AttDef.ObjectId
                        ' The first match in the definition's entity order wins; the comparison
                        ' ignores case, so a reference tagged "name" matches a definition tagged
                        ' "NAME".
                        Exit For
                    End If
                End If
            Next
        End If

        ' return result
        Return OutObjID
    End Function

    ' reference to the parent block definition
    Public Function Definition(ByRef AttRef As Teigha.DatabaseServices.AttributeReference) _
        As Teigha.DatabaseServices.AttributeDefinition

        ' Same walk as DefinitionId, but this returns the opened definition itself, or Nothing
        ' when no tag matches.
        Dim OutObjID As Teigha.DatabaseServices.AttributeDefinition = Nothing

        ' get parent insert ObjectId
        Dim InsOid = AttRef.OwnerId
        ' get parent insert block data
        InsOid = DirectCast(InsOid.GetObject(Teigha.DatabaseServices.OpenMode.ForRead),
            Teigha.DatabaseServices.BlockReference).BlockTableRecord
        ' get BlockTableRecord from associated block reference blockObjectId
        Dim BlkTmr As Teigha.DatabaseServices.BlockTableRecord = DirectCast(
            InsOid.GetObject(Teigha.DatabaseServices.OpenMode.ForRead),
            Teigha.DatabaseServices.BlockTableRecord)

        ' if block has attribute definitions
        If (BlkTmr.HasAttributeDefinitions) Then
            ' loop thru definition
            For Each ObjOid As Teigha.DatabaseServices.ObjectId In BlkTmr
                ' check current definition
                Dim Ent As Teigha.DatabaseServices.Entity =
                    DirectCast(ObjOid.GetObject(Teigha.DatabaseServices.OpenMode.ForRead),
                        Teigha.DatabaseServices.Entity)
                ' if current entity is attrib definition
                If TypeOf Ent Is Teigha.DatabaseServices.AttributeDefinition Then

                    ' assign attribute definition to current entity
                    Dim AttDef As Teigha.DatabaseServices.AttributeDefinition =
                        DirectCast(Ent, Teigha.DatabaseServices.AttributeDefinition)
                    ' if attribute tag equal definition tag
                    If String.Compare(AttDef.Tag, AttRef.Tag, True) = 0 Then
                        ' new definition found assigned outObject
                        OutObjID = AttDef
                        ' Stops at the first tag match, ignoring case as DefinitionId does, so
                        ' both functions agree on which definition belongs to a reference.
                        Exit For
                    End If
                End If
            Next
        End If

        ' return result
        Return OutObjID
    End Function

    ' update attribute field based on provided object Id
    Public Sub FieldUpdate(ByRef AttRef As Teigha.DatabaseServices.AttributeReference,
                               ByVal InsOid As Teigha.DatabaseServices.ObjectId)
        ' if  attribute has field
        If (AttRef.HasFields) Then
            ' assign InsOid ObjectID to string
            Dim newVal = InsOid.AsString
            ' The field is opened for write because its children are edited and re-evaluated
            ' below; only the child fields change, not the top field's own code.
            Dim FldOid As Teigha.DatabaseServices.ObjectId = AttRef.GetField
            Dim FldCld As Teigha.DatabaseServices.Field() =
                DirectCast(FldOid.GetObject(Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.Field).GetChildren

            ' An attribute field with no children leaves the loop empty and changes nothing.
            For Ik As Integer = 0 To FldCld.Length - 1
                ' Only the literal text ?BlockRefId is replaced with the given id's string. Once a
                ' code has been rewritten the placeholder is gone, so a later call with another id
                ' leaves it unchanged. Evaluate then recomputes the shown value from the new code.
                With FldCld(Ik)
                    ' extract field code
                    Dim nfCode = .GetFieldCode
                    ' update field code
                    nfCode = nfCode.Replace("?BlockRefId", newVal)
                    ' send update code to field child
                    .SetFieldCode(nfCode)
                    ' update field child
                    .Evaluate()
                End With
            Next
        End If
    End Sub

    ' return insert object that own the current attribute
    Public Function ParentInsert(ByRef AttRef As Teigha.DatabaseServices.AttributeReference,
            Optional ByVal OpnMod As Teigha.DatabaseServices.OpenMode = Teigha.DatabaseServices.OpenMode.ForRead) _
            As Teigha.DatabaseServices.BlockReference
        ' Opens the owner for reading by default; pass ForWrite to change the insert. The cast
        ' fails if the owner is not a block reference.
        Return DirectCast(AttRef.OwnerId.GetObject(OpnMod), Teigha.DatabaseServices.BlockReference)
    End Function

    Public Function ToMtext(ByVal AttRef As Teigha.DatabaseServices.AttributeReference) _
        As Teigha.DatabaseServices.MText

        ' A multiline attribute already carries an MText, so that MText is returned with only the
        ' attribute's color index copied onto it.
        If AttRef.IsMTextAttribute Then
            Dim attMTxt As Teigha.DatabaseServices.MText = AttRef.MTextAttribute
            attMTxt.ColorIndex = AttRef.ColorIndex
            Return attMTxt
        Else
            ' A single-line attribute is rebuilt as a new MText. It copies the color, layer and
            ' insertion position, and turns the %%d code into a degree sign.
            Dim multTxt = New Teigha.DatabaseServices.MText With {
                            .Color = AttRef.Color,
                            .Contents = AttRef.TextString.Replace("%%d", "°"),
                            .Layer = AttRef.Layer,
                            .Location = AttRef.Position}

            Dim rotVal = AttRef.Rotation
            ' The rotation in radians becomes a unit direction vector in the XY plane, so a
            ' rotation of pi/2 gives about (0, 1, 0).
            multTxt.Direction = New Teigha.Geometry.Vector3d(System.Math.Cos(rotVal),
                System.Math.Sin(rotVal), 0)
            multTxt.TextHeight = AttRef.Height
            multTxt.TextStyleId = AttRef.TextStyleId
            ' Zero width keeps the text unwrapped, matching the one-line attribute.
            multTxt.Width = 0.0R

            ' adjust MText based on alignment option
            Dim modeShift As Double = 0.0#
            ' The attribute's vertical and horizontal modes pick an MText attachment point. Except
            ' for left-aligned baseline or bottom text, the location moves to the alignment point
            ' so that the same spot anchors the text.
            Select Case AttRef.VerticalMode
                Case Teigha.DatabaseServices.TextVerticalMode.TextTop
                    Select Case AttRef.HorizontalMode
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextLeft
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.TopLeft
                            multTxt.Location = AttRef.AlignmentPoint
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextCenter
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.TopCenter
                            multTxt.Location = AttRef.AlignmentPoint
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextRight
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.TopRight
                            multTxt.Location = AttRef.AlignmentPoint
                    End Select
                    ' Top rows always end at the alignment point, including horizontal modes not
                    ' listed above, which keep the default attachment.
                    multTxt.Location = AttRef.AlignmentPoint
                Case Teigha.DatabaseServices.TextVerticalMode.TextVerticalMid
                    Select Case AttRef.HorizontalMode
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextLeft
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.MiddleLeft
                            multTxt.Location = AttRef.AlignmentPoint
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextCenter
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.MiddleCenter
                            multTxt.Location = AttRef.AlignmentPoint
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextRight
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.MiddleRight
                            multTxt.Location = AttRef.AlignmentPoint
                    End Select
                    ' Middle rows are moved by an eighth of the measured height, so text 2.0 high
                    ' gives a shift of -0.25, which is applied below.
                    modeShift = -(multTxt.ActualHeight * 0.125)
                ' Baseline, bottom and any other vertical mode use bottom attachments; left
                ' alignment keeps Position, and the others use AlignmentPoint.
                Case Else
                    Select Case AttRef.HorizontalMode
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextLeft
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.BottomLeft
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextCenter
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.BottomCenter
                            multTxt.Location = AttRef.AlignmentPoint
                        Case Teigha.DatabaseServices.TextHorizontalMode.TextRight
                            multTxt.Attachment = Teigha.DatabaseServices.AttachmentPoint.BottomRight
                            multTxt.Location = AttRef.AlignmentPoint
                    End Select
            End Select

            ' adjuts location based on modeShift
            If modeShift <> 0.0# Then
                ' Only the middle row reaches this shift, and only when ActualHeight is non-zero.
                ' The direction's angle on the default plane is converted by Math2Azimuth, and
                ' PntPolar moves the location by modeShift toward that azimuth plus 270.
                Dim locVal = multTxt.Location
                Dim angVal = DotNetSupp.GenMath.Math2Azimuth(
                    multTxt.Direction.AngleOnPlane(New Teigha.Geometry.Plane))
                multTxt.Location = ExtMath.PntPolar(locVal, angVal + 270.0#, modeShift, Double.MinValue)
            End If

            ' The new MText is not added to any database; the caller must append it if it is to be
            ' kept.
            Return multTxt

        End If

    End Function


End Module
