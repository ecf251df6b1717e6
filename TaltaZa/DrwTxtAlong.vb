Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports DotNetSupp

''' <summary>
''' Text drawn along a curve, one text object per character. A class with shared members rather
''' than a module, so its Text does not hide the System.Text namespace from the project's files.
''' </summary>
Public NotInheritable Class DrwTxtAlong

    ''' <summary>
    ''' The text to draw: string, position across the curve (0 above, 1 centred on, 2 below),
    ''' character spacing factor, height, text style, reversed direction and extra offset.
    ''' </summary>
    Public Structure TextParameters
        Public DrwStr As String
        Public LinPos As Integer
        Public SpcFac As Double
        Public TxtHgt As Double
        Public TxtSty As ObjectId
        Public TxtRev As Boolean
        Public VerOfs As Double
    End Structure

    ''' <summary>Return the characters of the text laid along a curve, centred at the point of the curve nearest to a point</summary>
    Public Shared Function Text(CurCrv As Curve, CtrPnt As Point3d, TxtPrm As TextParameters) As List(Of DBText)
        Text = New List(Of DBText)
        If String.IsNullOrEmpty(TxtPrm.DrwStr) OrElse TxtPrm.TxtHgt <= 0 Then Exit Function
        Dim ChrStp As Double = TxtPrm.TxtHgt * If(TxtPrm.SpcFac > 0, TxtPrm.SpcFac, 1.0)
        Dim CrvLen As Double = CurCrv.GetDistanceAtParameter(CurCrv.EndParam)
        Dim CtrDis As Double = CurCrv.GetDistAtPoint(CurCrv.GetClosestPointTo(CtrPnt, False))
        ' * Offset across the curve: above by default, centred or below by LinPos
        Dim AcrOfs As Double = TxtPrm.VerOfs
        Select Case TxtPrm.LinPos
            Case 0 : AcrOfs += TxtPrm.TxtHgt * 0.75
            Case 2 : AcrOfs -= TxtPrm.TxtHgt * 0.75
        End Select
        Dim TxtDir As Double = If(TxtPrm.TxtRev, -1, 1)
        Dim BegDis As Double = CtrDis - TxtDir * ChrStp * (TxtPrm.DrwStr.Length - 1) / 2
        For ChrIdx As Integer = 0 To TxtPrm.DrwStr.Length - 1
            Dim ChrDis As Double = Math.Max(0, Math.Min(CrvLen, BegDis + TxtDir * ChrStp * ChrIdx))
            Dim CrvPnt As Point3d = CurCrv.GetPointAtDist(ChrDis)
            Dim CrvDir As Vector3d = CurCrv.GetFirstDerivative(CurCrv.GetParameterAtPoint(CrvPnt)).GetNormal * TxtDir
            Dim LftVec As New Vector3d(-CrvDir.Y, CrvDir.X, 0)
            Dim ChrPnt As Point3d = CrvPnt + LftVec * AcrOfs
            Dim NewTxt As New DBText
            NewTxt.TextString = TxtPrm.DrwStr.Substring(ChrIdx, 1)
            NewTxt.Height = TxtPrm.TxtHgt
            If TxtPrm.TxtSty.IsValid Then NewTxt.TextStyleId = TxtPrm.TxtSty
            NewTxt.Rotation = Math.Atan2(CrvDir.Y, CrvDir.X)
            NewTxt.HorizontalMode = TextHorizontalMode.TextCenter
            NewTxt.VerticalMode = TextVerticalMode.TextVerticalMid
            NewTxt.Position = ChrPnt
            NewTxt.AlignmentPoint = ChrPnt
            Text.Add(NewTxt)
        Next
    End Function

    ''' <summary>
    ''' Text along a picked curve, centred where the curve was picked: the characters go into an
    ''' anonymous block inserted on the curve, whose DSMW_UPDATE "TAO" data keeps the text
    ''' parameters, so the text is laid out again along the curve when the block is moved.
    ''' </summary>
    Public Shared Sub ObjectText()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim EntOpt As New PromptEntityOptions(vbCrLf & "DS> Select Curve at Text Center:")
        EntOpt.SetRejectMessage(vbCrLf & "DS> Must be a Curve !")
        EntOpt.AddAllowedClass(GetType(Curve), False)
        Dim EntRes As PromptEntityResult = SupExtEditor.ActEdt.GetEntity(EntOpt)
        If EntRes.Status <> PromptStatus.OK Then Exit Sub
        Dim StrOpt As New PromptStringOptions(vbCrLf & "DS> Text:")
        StrOpt.AllowSpaces = True
        Dim StrRes As PromptResult = SupExtEditor.ActEdt.GetString(StrOpt)
        If StrRes.Status <> PromptStatus.OK Then Exit Sub
        If GenStrings.IsValid(StrRes.StringResult) = False Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Text Given !", True)
            Exit Sub
        End If
        Dim HgtOpt As New PromptDistanceOptions(vbCrLf & "DS> Text Height:")
        HgtOpt.AllowNegative = False
        HgtOpt.AllowZero = False
        HgtOpt.DefaultValue = SupExtEditor.TextSize(SupExtEditor.ActEdt)
        HgtOpt.UseDefaultValue = True
        Dim HgtRes As PromptDoubleResult = SupExtEditor.ActEdt.GetDistance(HgtOpt)
        If HgtRes.Status <> PromptStatus.OK Then Exit Sub
        Dim KeyOpt As New PromptKeywordOptions(vbCrLf & "DS> Text Position:")
        KeyOpt.Keywords.Add("Above")
        KeyOpt.Keywords.Add("On")
        KeyOpt.Keywords.Add("Below")
        KeyOpt.Keywords.Default = "Above"
        Dim KeyRes As PromptResult = SupExtEditor.ActEdt.GetKeywords(KeyOpt)
        If KeyRes.Status <> PromptStatus.OK Then Exit Sub

        Dim TxtPrm As New TextParameters
        TxtPrm.DrwStr = StrRes.StringResult
        TxtPrm.LinPos = Array.IndexOf({"Above", "On", "Below"}, KeyRes.StringResult)
        TxtPrm.SpcFac = 1.0
        TxtPrm.TxtHgt = HgtRes.Value
        TxtPrm.TxtSty = SupExtDatabase.ActDbs.Textstyle
        TxtPrm.TxtRev = False
        TxtPrm.VerOfs = 0.0

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim CurCrv As Curve = EntRes.ObjectId.GetObject(OpenMode.ForRead)
            ' * The block goes on the curve point nearest the pick; its texts are kept relative to it
            Dim CtrPnt As Point3d = CurCrv.GetClosestPointTo(EntRes.PickedPoint, False)
            Dim BlkTbl As BlockTable = SupExtDatabase.ActDbs.BlockTableId.GetObject(OpenMode.ForWrite)
            Dim TxtBtr As New BlockTableRecord
            TxtBtr.Name = "*U"
            BlkTbl.Add(TxtBtr)
            ActTrn.AddNewlyCreatedDBObject(TxtBtr, True)
            Dim VecTrs As Vector3d = CtrPnt.GetVectorTo(New Point3d)
            For Each CurTxt As DBText In Text(CurCrv, CtrPnt, TxtPrm)
                CurTxt.TransformBy(Matrix3d.Displacement(VecTrs))
                TxtBtr.AppendEntity(CurTxt)
                ActTrn.AddNewlyCreatedDBObject(CurTxt, True)
            Next
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Dim TxtRef As New BlockReference(CtrPnt, TxtBtr.ObjectId)
            MdlSpc.AppendEntity(TxtRef)
            ActTrn.AddNewlyCreatedDBObject(TxtRef, True)
            ' * The parameters at indices 2 to 8, in the order ObjectUpdate reads them back
            SupExtDatabase.RegAppAdd(SupExtDatabase.ActDbs, "DSMW_UPDATE")
            TxtRef.XData = New ResultBuffer(New TypedValue(1001, "DSMW_UPDATE"), New TypedValue(1000, "TAO"),
                                            New TypedValue(1000, TxtPrm.DrwStr), New TypedValue(1070, CShort(TxtPrm.LinPos)),
                                            New TypedValue(1040, TxtPrm.SpcFac), New TypedValue(1040, TxtPrm.TxtHgt),
                                            New TypedValue(1000, TxtPrm.TxtSty.Handle.Value.ToString("X")),
                                            New TypedValue(1070, CShort(If(TxtPrm.TxtRev, 1, 0))), New TypedValue(1040, TxtPrm.VerOfs))
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Text Placed along Curve.", True)

    End Sub

End Class
