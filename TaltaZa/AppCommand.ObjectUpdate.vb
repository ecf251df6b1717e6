' ObjectUpdate refreshes one drawing object from the update record kept in its xdata under the
' "DSMW_UPDATE" application name. The object is opened for write in the current top transaction,
' and the caller owns that transaction and its commit. Element 1 of the xdata array is a type code
' that picks one branch; the later elements carry that branch's parameters. Depending on the code,
' a branch rewrites label text, attribute values, table rows, block definition contents or curve
' geometry. Most branches also read module-level settings such as templates, precisions and
' formats. The "FLO" branch adds entries to the shared SwpDic and DelLst collections, and "FL1"
' calls ObjectUpdate again for a linked object in the same transaction.
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports IcadApp = Bricscad.ApplicationServices.Application
Imports System.Globalization
Imports System.Reflection
Imports DotNetSupp

Partial Public Class AppCommand
  '
  ' ObjectUpdate
  '
  Public Shared Sub ObjectUpdate(ObjOid As ObjectId)
    '
    If ObjOid.IsValid = True Then
      '
      ' Open Entity Database Object
      '
      Dim Trans As Transaction, Entity As Entity
      ' Uses the transaction the caller already started rather than opening a new one, so every
      ' object opened or created below is committed or aborted together with the caller's other
      ' work.
      Trans = SupExtDatabase.ActDbs.TransactionManager.TopTransaction
      ' Opened for write because most branches change the entity in place; it is disposed at the
      ' end of the method once the chosen branch has finished.
      Entity = Trans.GetObject(ObjOid, OpenMode.ForWrite)
      '
      Dim TV() As TypedValue, UpdTyp As String
      '
      ' A label without update data (a static curve label block) has nothing to update.
      If Entity.GetXDataForApplication("DSMW_UPDATE") Is Nothing Then Exit Sub
      ' The xdata array always begins with the registered application name at element 0, so the
      ' type code is element 1 and branch parameters start at element 2.
      TV = Entity.GetXDataForApplication("DSMW_UPDATE").AsArray
      UpdTyp = TV(1).Value
      ' A code that matches no Case leaves the object untouched, and "CLM" has an empty branch, so
      ' objects with that code are also left as they are.
      Select Case UpdTyp
        Case "AC1"
          ' AC1 needs exactly four values: application name, type code, target projection code and
          ' label template. A record of any other length is skipped without a message.
          If TV.Length = 4 Then
            Dim AliNam As String, PrjCod As String, LabTxt As String
            ' The drawing's code system is the source of both coordinate transformations below; if
            ' it is not a valid string, no conversion is possible and the label keeps its current
            ' text.
            AliNam = Project.DwgCodeGet
            If GenStrings.IsValid(AliNam) Then
              '
              ' GeoPos Update
              '
              Dim PosMrk As GeoPositionMarker, DwgPnt As Point3d, LL84Pnt As Point3d
              PrjCod = TV(2).Value
              LabTxt = TV(3).Value
              ' An AC1 record is expected on a geo position marker; the implicit narrowing cast
              ' throws for any other entity type.
              PosMrk = Entity
              ' The marker position is converted twice: once into the label's own projection code
              ' for the plain tokens, and once into "LL84" for the parameterised latitude and
              ' longitude tokens further down.
              DwgPnt = Project.TransformPoint(AliNam, PrjCod, PosMrk.Position)
              LL84Pnt = Project.TransformPoint(AliNam, "LL84", PosMrk.Position)
              ' Projected systems fill <X> and <Y> with fixed decimals; with AppAltDec = 3 the
              ' format is "F3", so 1234.5 becomes "1234.500". Geographic systems use the other
              ' branch.
              If Project.IsProjected(PrjCod) = True Then
                LabTxt = LabTxt.Replace("<X>", CDbl(DwgPnt.X).ToString("F" & AppAltDec.ToString))
                LabTxt = LabTxt.Replace("<Y>", CDbl(DwgPnt.Y).ToString("F" & AppAltDec.ToString))
              Else
                ' <XD> and <YD> cannot collide with <X> and <Y>, because each token ends in its
                ' closing ">", so replacing them in this order is safe for templates that mix both
                ' kinds.
                LabTxt = LabTxt.Replace("<XD>", CDbl(DwgPnt.X).ToString("F" & AppAltDec.ToString))
                LabTxt = LabTxt.Replace("<YD>", CDbl(DwgPnt.Y).ToString("F" & AppAltDec.ToString))
                ' Y is latitude and X is longitude here; both use AppAltDec as the seconds
                ' precision passed to the formatters.
                LabTxt = LabTxt.Replace("<Y>", FmtLatitude(DwgPnt.Y, AppAltDec))
                LabTxt = LabTxt.Replace("<X>", FmtLongitude(DwgPnt.X, AppAltDec))
              End If
              ' Only the parameterised tokens, such as "<YDD,4>", contain a comma, so templates
              ' without one skip the nine-pass loop.
              If LabTxt.Contains(",") = True Then
                For Pntr As Integer = 0 To 8
                  ' Pntr covers precisions 0 to 8. For example, "<YDD,4>" with an LL84 Y of
                  ' 45.123456 uses "N4" and gives "45.1235". The "N" format follows the current
                  ' culture's separators, and these tokens always use the LL84 point, whatever
                  ' PrjCod is.
                  LabTxt = LabTxt.Replace("<XDD," & Pntr.ToString & ">", CDbl(LL84Pnt.X).ToString("N" & Pntr.ToString))
                  LabTxt = LabTxt.Replace("<YDD," & Pntr.ToString & ">", CDbl(LL84Pnt.Y).ToString("N" & Pntr.ToString))
                  LabTxt = LabTxt.Replace("<XDMS," & Pntr.ToString & ">", FmtLongitude(LL84Pnt.X, Pntr))
                  LabTxt = LabTxt.Replace("<YDMS," & Pntr.ToString & ">", FmtLatitude(LL84Pnt.Y, Pntr))
                Next
              End If
              ' Tokens that matched nothing stay in the text literally, which makes a misspelled
              ' placeholder visible on the label.
              PosMrk.Text = LabTxt
            End If
          End If
        Case "AC2"
          ' AC2 works only on block references, because the survey point is rebuilt from the
          ' block's own data.
          If TypeOf (Entity) Is BlockReference Then
            Dim AliNam As String
            AliNam = Project.DwgCodeGet
            If GenStrings.IsValid(AliNam) Then
              Dim BlkRef As BlockReference, SurPnt As SurveyPoint
              Dim ExtDict As Dictionary(Of String, String)
              BlkRef = Entity
              '
              SurPnt = Points.Block2Survey(BlkRef)
              ' Extended holds the point's extra fields as string pairs; only keys shaped
              ' "code_field" are recalculated below, and every other key is kept unchanged.
              ExtDict = SurPnt.Extended
              Dim PntDic As New Dictionary(Of String, Point3d), NewDic As New Dictionary(Of String, String)
              ' For example, the key "ZN_Northing" splits into code "ZN" and field "Northing", so
              ' the point's location is transformed from the drawing system into "ZN" and its Y
              ' value is stored.
              For Each KVP As KeyValuePair(Of String, String) In ExtDict
                If KVP.Key.Contains("_") = True Then
                  ' Only the first two parts of the split are used, so a key with more underscores
                  ' takes its field name from the second part.
                  Dim DwgFie As New List(Of String)(KVP.Key.Split("_"c))
                  If PntDic.ContainsKey(DwgFie(0)) = False Then
                    ' PntDic caches one transformed point per code, so the Northing, Easting and
                    ' Elevation fields of the same system share a single transformation.
                    PntDic.Add(DwgFie(0), Project.TransformPoint(AliNam, DwgFie(0), SurPnt.Location))
                  End If
                  ' Field names other than Northing, Easting and Elevation produce no new value,
                  ' so those keys keep their old contents.
                  Select Case DwgFie(1)
                    Case "Northing"
                      NewDic.Add(KVP.Key, PntDic(DwgFie(0)).Y.ToString)
                    Case "Easting"
                      NewDic.Add(KVP.Key, PntDic(DwgFie(0)).X.ToString)
                    Case "Elevation"
                      NewDic.Add(KVP.Key, PntDic(DwgFie(0)).Z.ToString)
                  End Select
                End If
              Next
              ' New values are applied in a second pass, because assigning into ExtDict while
              ' enumerating it would invalidate the enumerator and throw.
              For Each KVP As KeyValuePair(Of String, String) In NewDic
                ExtDict(KVP.Key) = NewDic(KVP.Key)
              Next
              SurPnt.Extended = ExtDict
              ' Stores the changed survey point; without this call, the recalculated fields would
              ' exist only in the local copy.
              Points.Update(SurPnt)
            End If
          End If
        Case "CL1"
          ' CL1 reads the dynamic properties "Angle", "Distance", "LabPnt X" and "LabPnt Y"; if
          ' any of them is missing, the dictionary lookup throws.
          Dim BlkRef As BlockReference, ExtDict As Dictionary(Of String, String)
          Dim Angle As Double, Azimuth As Double, OfsDst As Double
          Dim OrgPnt As Point3d, TxtCtr As Point3d, TxtOfs As Point3d, PrpZ As Double
          Dim OfsY As Double, OfsX As Double
          BlkRef = Entity
          ExtDict = SupExtBlockRef.GetProperties(BlkRef)
          ' The label direction is the block rotation plus its Angle property, converted from a
          ' math angle to an azimuth for PntPolar.
          Angle = BlkRef.Rotation + ToDouble(ExtDict.Item("Angle"))
          Azimuth = Math2Azimuth(Angle)
          OfsDst = ToDouble(ExtDict.Item("Distance"))
          OfsX = ToDouble(ExtDict.Item("LabPnt X"))
          OfsY = ToDouble(ExtDict.Item("LabPnt Y"))
          OrgPnt = BlkRef.Position
          ' TxtCtr lies OfsDst units from the insertion point along that azimuth; PrpZ averages
          ' the two Z values, so origin Z 10 and TxtCtr Z 12 give an offset point at Z 11.
          TxtCtr = PntPolar(OrgPnt, Azimuth, OfsDst, Double.MinValue)
          PrpZ = (OrgPnt.Z + TxtCtr.Z) * 0.5
          ' TxtOfs is the label point in world coordinates, while OfsX and OfsY are offsets
          ' relative to the insertion point.
          TxtOfs = New Point3d(OrgPnt.X + OfsX, OrgPnt.Y + OfsY, PrpZ)
          ' The three points define the ExtCurveX whose centre and evaluated templates drive the
          ' curve text; Using disposes it when the branch ends.
          Using CrvTxtAlo As ExtCurveX = New ExtCurveX(OrgPnt, TxtOfs, TxtCtr)
            Dim SclOfsX As Double, SclOfsY As Double, SclCenX As Double, SclCenY As Double
            ' The text is written into the block definition, which the reference then scales, so
            ' offsets are divided by the scale factors; for example, OfsX 5 at X scale 2.5 becomes
            ' 2 definition units.
            SclOfsX = OfsX / BlkRef.ScaleFactors.X
            SclOfsY = ToDouble(ExtDict.Item("LabPnt Y")) / BlkRef.ScaleFactors.Y
            Dim OfsPnt As Point3d
            OfsPnt = New Point3d(SclOfsX, SclOfsY, BlkRef.Position.Z)
            ' CtlPnt is the curve centre relative to the insertion point, in definition units,
            ' matching OfsPnt.
            SclCenX = (CrvTxtAlo.CenPnt.X - OrgPnt.X) / BlkRef.ScaleFactors.X
            SclCenY = (CrvTxtAlo.CenPnt.Y - OrgPnt.Y) / BlkRef.ScaleFactors.Y
            Dim CtlPnt As Point3d
            CtlPnt = New Point3d(SclCenX, SclCenY, BlkRef.Position.Z)

            Dim CurBtr As BlockTableRecord
            ' The block definition itself is rewritten, so every insertion of the same definition
            ' shows the regenerated text.
            CurBtr = BlkRef.BlockTableRecord.GetObject(OpenMode.ForWrite)
            ' The existing contents are cleared before new text is appended, so repeated updates
            ' do not stack copies of the label.
            SupExtBlockRec.EmptyContents(CurBtr, New List(Of String) From {"DBText"})

            Dim TxtLst As New List(Of DBText), TxtCrv As String

            ' The top and bottom templates are evaluated against the same curve; the only argument
            ' that differs between the two TextRadial calls is 1 for the top line and 2 for the
            ' bottom line.
            TxtCrv = CrvTplEval(CrvTxtAlo, LblCrvTop)
            TxtLst.AddRange(TextRadial(TxtCrv, CtlPnt, OfsPnt, "", 1, 1, False).ToArray)

            TxtCrv = CrvTplEval(CrvTxtAlo, LblCrvBot)
            TxtLst.AddRange(TextRadial(TxtCrv, CtlPnt, OfsPnt, "", 1, 2, False).ToArray)

            ' New text must be appended to the definition and registered with the transaction;
            ' without AddNewlyCreatedDBObject it would not be committed with the caller's
            ' transaction.
            For Each CurTxt As DBText In TxtLst
              CurBtr.AppendEntity(CurTxt)
              Trans.AddNewlyCreatedDBObject(CurTxt, True)
            Next
            ' The reference is refreshed after its definition changes, so the new text is shown on
            ' screen.
            SupExtEntity.Update(BlkRef)
          End Using
        Case "CLM"
        ' CT1 and LT1 tables list the LabTagBlk inserts that carry the same type code as the
        ' table, one row per tag number.
        Case "CT1", "LT1"
          If TypeOf (Entity) Is Table Then
            Dim LuPrec As String
            Dim DimPos As String
            ' LuPrec is a number format built from the drawing's LUPREC, and DIMPOST is appended
            ' as it stands to every distance, length and radius cell.
            LuPrec = FormatStr(SupExtDatabase.ActDbs.Luprec, False)
            DimPos = IcadApp.GetSystemVariable("DIMPOST")
            '
            Dim TblRef As Table, BlkRef As BlockReference, BlkXd() As TypedValue
            Dim PntLst As New SortedDictionary(Of Integer, String)
            Dim SftLst As New List(Of TypedValue)
            '
            SftLst.Add(New TypedValue(DxfCode.Start, "INSERT"))
            ' The filter matches every insert of the block named "LabTagBlk" in the drawing.
            SftLst.Add(New TypedValue(DxfCode.BlockName, "LabTagBlk"))
            Dim Sftr As New SelectionFilter(SftLst.ToArray)
            Dim PntUpd As PromptSelectionResult
            Dim VarStr As String, TagNum As Integer
            '
            PntUpd = ActEdt.SelectAll(Sftr)
            If PntUpd.Status = PromptStatus.OK Then
              For Each BlkOid As ObjectId In PntUpd.Value.GetObjectIds
                BlkRef = BlkOid.GetObject(OpenMode.ForRead)
                ' Every LabTagBlk insert is expected to carry the update xdata: element 1 is its
                ' type code and element 2 is the link to its geometry.
                BlkXd = BlkRef.GetXDataForApplication("DSMW_UPDATE").AsArray
                VarStr = BlkXd(1).Value
                ' Only tags whose own type code equals this table's code are collected, so a CT1
                ' table and an LT1 table each list their own tags.
                If VarStr = UpdTyp Then
                  Dim AttDic As Dictionary(Of String, String)
                  Dim TagAtt As String, LocStr As String, LnkStr As String
                  AttDic = SupExtBlockRef.GetAttributes(BlkRef)
                  ' TAGATT holds the visible tag text. Its first character is dropped to get the
                  ' number, so "C12" gives 12, and the sorted dictionary then orders the rows by
                  ' that number.
                  TagAtt = AttDic("TAGATT")
                  LocStr = SupExtPoint3d.ToStringXYZ(BlkRef.Position, "")
                  TagNum = GenStrings.ToInteger(TagAtt.Substring(1))
                  LnkStr = BlkXd(2).Value.ToString
                  If PntLst.ContainsKey(TagNum) = False Then
                    ' The three values are packed into one string with the "¦" separator and split
                    ' again in the fill loop below: tag text, position and link.
                    PntLst.Add(TagNum, TagAtt & "¦" & LocStr & "¦" & LnkStr)
                  Else
                    ' When two tags share a number, the first one found keeps the row and every
                    ' later one is only reported.
                    SupExtEditor.EchoString(ActEdt, "DS> Warning: Duplicage Tag (" & TagNum & ") Found !!!", True)
                  End If
                End If
              Next
            End If
            '
            TblRef = Entity
            ' Rows 0 and 1 are the title and header rows, so the table needs PntLst.Count + 2
            ' rows; for example, 5 rows and 7 tags means 4 rows are inserted at index 2.
            If TblRef.Rows.Count < PntLst.Count + 2 Then
              Dim IdxCnt As Integer
              IdxCnt = PntLst.Count - TblRef.Rows.Count + 2
              TblRef.InsertRows(2, 1, IdxCnt)
            ElseIf TblRef.Rows.Count > PntLst.Count + 2 Then
              Dim IdxCnt As Integer
              ' For example, 12 rows and 7 tags means 3 rows are deleted, starting at index 2, the
              ' first data row.
              IdxCnt = TblRef.Rows.Count - PntLst.Count - 2
              TblRef.DeleteRows(2, IdxCnt)
            End If
            '
            Dim IdxM As Integer, IdxF As Integer
            ' The last row serves as the formatting template: every data row copies its height,
            ' alignment, style, text height, side margins and value before the fill loop
            ' overwrites the values.
            IdxM = TblRef.Rows.Count - 1
            For IdxR = 2 To TblRef.Rows.Count - 1
              TblRef.Rows(IdxR).Height = TblRef.Rows(IdxM).Height
              For IdxC = 0 To TblRef.Columns.Count - 1
                TblRef.Cells(IdxR, IdxC).Alignment = TblRef.Cells(IdxM, IdxC).Alignment
                TblRef.Cells(IdxR, IdxC).Style = TblRef.Cells(IdxM, IdxC).Style
                TblRef.Cells(IdxR, IdxC).TextHeight = TblRef.Cells(IdxM, IdxC).TextHeight
                TblRef.Cells(IdxR, IdxC).Borders.Left.Margin = TblRef.Cells(IdxM, IdxC).Borders.Left.Margin
                TblRef.Cells(IdxR, IdxC).Borders.Right.Margin = TblRef.Cells(IdxM, IdxC).Borders.Right.Margin
                ' The copied value stays in a row only when the row's link cannot be resolved,
                ' because the fill loop then skips that row.
                TblRef.Cells(IdxR, IdxC).Value() = TblRef.Cells(IdxM, IdxC).Value()
              Next
            Next
            '
            Dim PntStr() As String, PntDwg As Point3d, PntOid As ObjectId
            Dim CrvArc As CircularArc3d
            Dim BgnPnt As Point3d, EndPnt As Point3d
            Dim PrimVal As Double, ArcLen As Double
            Dim TypLst As List(Of String), DltLst As List(Of String), DifLst As List(Of String)
            Dim LenLst As List(Of String), NamLst As List(Of String), RadLst As List(Of String)
            Dim CurEnt As Entity
            Dim CurArc As Arc, CurLin As Line, CurPln As Polyline
            Dim PtsLst As List(Of Point3d), ArcSeg As Double, ArcInd As Integer
            Dim Bulge As Double
            ' IdxF starts at the first data row and advances once per tag, even when the link
            ' fails, so rows stay in tag-number order.
            IdxF = 2
            For Each KVP As KeyValuePair(Of Integer, String) In PntLst
              PntStr = KVP.Value.Split("¦"c)
              PntDwg = SupExtPoint3d.Str2P3D(PntStr(1), "XYZ")
              ' PntStr(0) is the tag text, PntStr(1) the stored position and PntStr(2) the link
              ' string, which is resolved to an object id here.
              PntOid = SupExtObjectId.ObjMix2Oid(PntStr(2))
              If PntOid.IsValid = True Then
                ' A fresh default arc is created for each tag; lines and straight polyline
                ' segments keep it, so delta, length and radius columns come from this default arc
                ' for straight geometry.
                CrvArc = New CircularArc3d
                CurEnt = PntOid.GetObject(OpenMode.ForRead)
                ' The short type name is taken after the last dot of the full .NET name, so
                ' "Teigha.DatabaseServices.Arc" is matched as "Arc".
                Select Case GenStrings.SplitLast(CurEnt.GetType.ToString, ".")
                  Case "Arc"
                    CurArc = CurEnt
                    BgnPnt = CurArc.StartPoint
                    EndPnt = CurArc.EndPoint
                    ' The arc is rebuilt through its start, midpoint and end, so the delta, length
                    ' and radius columns come from the arc's actual geometry.
                    CrvArc = New CircularArc3d(BgnPnt, SupExtArc.MidPoint(CurArc), EndPnt)
                  Case "Line"
                    CurLin = CurEnt
                    BgnPnt = CurLin.StartPoint
                    EndPnt = CurLin.EndPoint
                  Case "Polyline"
                    CurPln = CurEnt
                    PtsLst = New List(Of Point3d)
                    For PtsInd = 0 To CurPln.NumberOfVertices - 1
                      PtsLst.Add(CurPln.GetPoint3dAt(PtsInd))
                    Next
                    ' Segment returns a fractional parameter for the tag position; Floor gives the
                    ' segment index, so 3.4 means the segment from vertex 3 to vertex 4.
                    ArcSeg = SupExtCurve.Segment(CurPln, PntDwg)
                    ArcInd = Math.Floor(ArcSeg)
                    BgnPnt = PtsLst(ArcInd)
                    ' On the last vertex, the end point wraps around to vertex 0, which covers the
                    ' closing segment of a closed polyline.
                    If ArcInd < PtsLst.Count - 1 Then
                      EndPnt = PtsLst(ArcInd + 1)
                    Else
                      EndPnt = PtsLst(0)
                    End If
                    ' A non-zero bulge marks an arc segment, and its sign sets the arc direction
                    ' passed to ChordBulge.
                    Bulge = CurPln.GetBulgeAt(ArcInd)
                    If Bulge <> 0 Then
                      CrvArc = CircularArcBy.ChordBulge(BgnPnt, EndPnt, Bulge, ExtCircularArc.ArcDirFromBulge(Bulge))
                    End If
                End Select
                ' Bearing and chord distance are always taken from the segment's begin and end
                ' points, whether the geometry is straight or curved.
                PrimVal = Azimuth(BgnPnt, EndPnt)
                ArcLen = Distance(BgnPnt, EndPnt, False)
                ' Header words are checked in English and Spanish. Row 1 of each column is split
                ' on spaces and tested against the groups in this fixed order.
                TypLst = New List(Of String) From {"BEARING", "RUMBO", "COJINETE"}
                DltLst = New List(Of String) From {"DELTA"}
                DifLst = New List(Of String) From {"DISTANCE", "CHORD", "DISTANCIA"}
                LenLst = New List(Of String) From {"LENGTH", "LONGITUD"}
                NamLst = New List(Of String) From {"LINE", "CURVE", "LÍNEA", "CURVA"}
                RadLst = New List(Of String) From {"RADIUS", "RADIO"}
                For IdxC = 0 To TblRef.Columns.Count - 1
                  Dim CelTxt As String, WrdLst As List(Of String)
                  CelTxt = TblRef.Cells(1, IdxC).TextString
                  WrdLst = New List(Of String)(CelTxt.Split(" "c))
                  ' The first group that matches wins, so a header "CHORD LENGTH" is caught by the
                  ' distance group before the length group and shows the chord.
                  If Contains(WrdLst, TypLst, EqualType.Part) = True Then
                    TblRef.Cells(IdxF, IdxC).Value = FmtBearing(PrimVal, 0, 0)
                  ElseIf Contains(WrdLst, DltLst, EqualType.Part) = True Then
                    ' The arc's interior angle is converted to degrees and written in
                    ' degrees-minutes-seconds with no decimal places.
                    TblRef.Cells(IdxF, IdxC).Value = FmtDmsAng(ToDegrees(ExtCircularArc.InteriorAngle(CrvArc)), 0)
                  ElseIf Contains(WrdLst, DifLst, EqualType.Part) = True Then
                    ' The chord uses the drawing's unit precision, followed by the DIMPOST text.
                    TblRef.Cells(IdxF, IdxC).Value = Format(ArcLen, LuPrec) & DimPos
                  ElseIf Contains(WrdLst, LenLst, EqualType.Part) = True Then
                    TblRef.Cells(IdxF, IdxC).Value = Format(ExtCircularArc.ArcLength2D(CrvArc), LuPrec) & DimPos
                  ElseIf Contains(WrdLst, NamLst, EqualType.Part) = True Then
                    TblRef.Cells(IdxF, IdxC).Value = PntStr(0)
                  ElseIf Contains(WrdLst, RadLst, EqualType.Part) = True Then
                    TblRef.Cells(IdxF, IdxC).Value = Format(CrvArc.Radius, LuPrec) & DimPos
                  Else
                    ' A column whose header matches no group is blanked, so no value copied from
                    ' the template row survives there.
                    TblRef.Cells(IdxF, IdxC).Value = ""
                  End If
                Next
                ' CircularArc3d is disposable and a new one is created for every tag, so each one
                ' is released at the end of its pass.
                CrvArc.Dispose()
              Else
                ' When the linked geometry cannot be resolved, the row keeps the template values
                ' copied above and the missing link is echoed.
                SupExtEditor.EchoString(ActEdt, "DS> Unable to find linked geometry [" & PntStr(2) & "] !!!", True)
              End If
              IdxF += 1
            Next
          End If
        Case "DD1"
          Dim BlkRef As BlockReference, AttDic As Dictionary(Of String, String), PrpDic As Dictionary(Of String, String)
          Dim Angle As Double, Azimuth As Double, TxtOfs As Double, InnStr As String, IdxN As Integer, RotStr As String, NewStr As String
          Dim TopStr As String, BotStr As String
          BlkRef = Entity
          AttDic = SupExtBlockRef.GetAttributes(BlkRef)
          PrpDic = SupExtBlockRef.GetProperties(BlkRef)
          ' A block with no dynamic properties is left as it is; the Angle and Distance properties
          ' must both exist when any property exists.
          If PrpDic.Count > 0 Then
            Angle = BlkRef.Rotation + ToDouble(PrpDic.Item("Angle"))
            Azimuth = Math2Azimuth(Angle)
            ' TxtOfs holds the Distance property, which fills every [HD,n] token.
            TxtOfs = ToDouble(PrpDic.Item("Distance"))
            TopStr = LblLinTop
            BotStr = LblLinBot
            ' Tokens carry a precision n from 0 to 8: [BR,n] bearing, [HD,n] distance with n
            ' decimals (n = 2 uses "0.00", so 12.3 gives "12.30"), [NA,n] azimuth and [SA,n] south
            ' azimuth in degrees-minutes-seconds.
            For IdxN = 0 To 8
              ' The digit test only skips passes that cannot match; the Replace calls below still
              ' need the exact token text to make any change.
              If TopStr.Contains(IdxN.ToString) = True Then
                If TopStr.Contains("[BR,") = True Then
                  InnStr = "[BR," & IdxN.ToString & "]"
                  RotStr = FmtBearing(Azimuth, IdxN, 0)
                  ' Only the top line swaps the bearing's spaces for GenBrgSpc; the bottom line
                  ' keeps the bearing exactly as FmtBearing returned it.
                  NewStr = RotStr.Replace(" ", GenBrgSpc)
                  TopStr = TopStr.Replace(InnStr, NewStr)
                End If
                If TopStr.Contains("[HD,") = True Then
                  InnStr = "[HD," & IdxN.ToString & "]"
                  RotStr = TxtOfs.ToString("0." & StrDup(IdxN, "0"))
                  NewStr = RotStr
                  TopStr = TopStr.Replace(InnStr, NewStr)
                End If
                If TopStr.Contains("[NA,") = True Then
                  InnStr = "[NA," & IdxN.ToString & "]"
                  RotStr = FmtDmsAng(Azimuth, IdxN)
                  NewStr = RotStr
                  TopStr = TopStr.Replace(InnStr, NewStr)
                End If
                If TopStr.Contains("[SA,") = True Then
                  InnStr = "[SA," & IdxN.ToString & "]"
                  RotStr = FmtDmsAng(AzimuthSouth(Azimuth), IdxN)
                  NewStr = RotStr
                  TopStr = TopStr.Replace(InnStr, NewStr)
                End If
              End If
              If BotStr.Contains(IdxN.ToString) = True Then
                If BotStr.Contains("[BR,") = True Then
                  InnStr = "[BR," & IdxN.ToString & "]"
                  RotStr = FmtBearing(Azimuth, IdxN, 0)
                  NewStr = RotStr
                  BotStr = BotStr.Replace(InnStr, NewStr)
                End If
                If BotStr.Contains("[HD,") = True Then
                  InnStr = "[HD," & IdxN.ToString & "]"
                  RotStr = TxtOfs.ToString("0." & StrDup(IdxN, "0"))
                  NewStr = RotStr
                  BotStr = BotStr.Replace(InnStr, NewStr)
                End If
                If BotStr.Contains("[NA,") = True Then
                  InnStr = "[NA," & IdxN.ToString & "]"
                  RotStr = FmtDmsAng(Azimuth, IdxN)
                  NewStr = RotStr
                  BotStr = BotStr.Replace(InnStr, NewStr)
                End If
                If BotStr.Contains("[SA,") = True Then
                  InnStr = "[SA," & IdxN.ToString & "]"
                  RotStr = FmtDmsAng(AzimuthSouth(Azimuth), IdxN)
                  NewStr = RotStr
                  BotStr = BotStr.Replace(InnStr, NewStr)
                End If
              End If
            Next
            ' Both template results are written back through the attribute dictionary, so tags
            ' named TOPLINE and BOTLINE receive the new text.
            AttDic.Item("TOPLINE") = TopStr
            AttDic.Item("BOTLINE") = BotStr
            SupExtBlockRef.SetAttributes(BlkRef, AttDic)
            ' When LblTxtOri is on, the attributes are re-oriented after their text has changed.
            If LblTxtOri = True Then
              SupExtBlockRef.AttrOrient(BlkRef)
            End If
          End If
        Case "FLO"
          Dim APPXD As ResultBuffer, XLst() As TypedValue
          Dim CurCrv As Curve
          ' The offset list lives under its own xdata application, "DSMW_FEALNKOFS"; a curve
          ' without it is left alone.
          APPXD = Entity.GetXDataForApplication("DSMW_FEALNKOFS")
          If APPXD Is Nothing = False Then
            XLst = APPXD.AsArray
            CurCrv = Entity
            ' Only record version "1.0" is read. In that layout, element 2 is the offset type,
            ' element 3 the count, and triples of offset, difference and hex handle start at
            ' element 4.
            If XLst(1).Value = "1.0" Then
              Dim SftTyp As String, CurOft As Double, Quantit As Integer
              Dim CurDif As Double, DifPos As Integer, HndStr As String, CurHnd As Long
              SftTyp = XLst(2).Value
              Quantit = XLst(3).Value
              DifPos = 4
              ' With a count of 2, the triples occupy elements 4 to 6 and 7 to 9; DifPos advances
              ' by 3 per triple.
              For IdxO = 1 To Quantit
                CurOft = XLst(DifPos + 0).Value
                CurDif = XLst(DifPos + 1).Value
                HndStr = XLst(DifPos + 2).Value.ToString
                ' The handle is read as a 64-bit hex number, as handles are.
                CurHnd = Long.Parse(HndStr, NumberStyles.HexNumber)
                ' A zero handle is skipped; it still uses up a triple, because DifPos advances
                ' after the If.
                If CurHnd > 0 Then
                  Dim OrgOid As ObjectId, OrgEnt As Entity, OftLst As List(Of ObjectId), OftCrv As Curve
                  ' The original entity is looked up only to copy its colour, layer and linetype
                  ' onto the regenerated offset.
                  OrgOid = SupExtDatabase.ActDbs.GetObjectId(False, New Handle(CurHnd), 0)
                  OrgEnt = OrgOid.GetObject(OpenMode.ForRead)
                  OftLst = SupExtCurve.Offsets(CurCrv, SftTyp, CurOft, CurDif)
                  ' Exactly one offset result replaces the original, and the pair is recorded in
                  ' the shared SwpDic keyed by the original's id. Dictionary.Add throws if that
                  ' original is already recorded.
                  If OftLst.Count = 1 Then
                    OftCrv = OftLst(0).GetObject(OpenMode.ForWrite)
                    OftCrv.Color = OrgEnt.Color
                    OftCrv.LayerId = OrgEnt.LayerId
                    OftCrv.LinetypeId = OrgEnt.LinetypeId
                    SwpDic.Add(OrgOid, OftLst(0))
                  Else
                    ' Zero or several offset results are not used as a replacement; their ids are
                    ' added to the shared DelLst instead.
                    DelLst.AddRange(OftLst.ToArray)
                  End If
                End If
                DifPos += 3
              Next
            End If
          End If
        Case "FL1"
          Dim CurEnt As ObjectId
          Dim FeaHnd As String, FeaNum As Long
          ' Element 2 holds a hex handle of another object; that object is updated through its own
          ' record, in the same transaction.
          FeaHnd = TV(2).Value.ToString
          FeaNum = Long.Parse(FeaHnd, NumberStyles.HexNumber)
          CurEnt = SupExtDatabase.ActDbs.GetObjectId(False, New Handle(FeaNum), 0)
          ObjectUpdate(CurEnt)
        Case "FU1"
          ' For a block, only attributes that contain fields are refreshed; any other entity is
          ' refreshed only if it holds fields itself.
          If TypeOf (Entity) Is BlockReference Then
            Using BlkRef As BlockReference = Entity
              For Each AttId As ObjectId In BlkRef.AttributeCollection
                Using AttVal As AttributeReference = AttId.GetObject(OpenMode.ForWrite)
                  If AttVal.HasFields = True Then
                    SupExtText.FieldUpdate(AttVal)
                  End If
                End Using
              Next
            End Using
          Else
            If Entity.HasFields = True Then
              SupExtText.FieldUpdate(Entity)
            End If
          End If
        Case "LC1", "LS1"
          Dim LdrCrd As String, CurPnt As Point3d
          ' "???" stays as the leader text whenever LS1 cannot resolve the geometry under the
          ' leader's start point.
          LdrCrd = "???"
          Dim CurLea As Leader, CurAnn As ObjectId, CurMtx As MText
          Dim CrvCen As Point3d, MidPnt As Point3d, EndPnt As Point3d, ForPnt As Point3d, ArcCen As Point3d, CrvFac As Double
          Dim AglMid As Double
          Dim PntLst As List(Of Point3d)
          Dim CurArc As ExtCurveX
          CurLea = Entity
          CurPnt = CurLea.StartPoint
          Select Case UpdTyp
            Case "LC1"
              LdrCrd = LblLeaCrd
              For IdxL = 0 To 8
                ' Tokens [NC,n], [EC,n] and [ZC,n] take the start point's Y, X and Z with n
                ' decimals; for example, "[NC,2]" with Y 5000.456 gives "5000.46".
                LdrCrd = LdrCrd.Replace("[NC," & IdxL.ToString & "]", CDbl(CurPnt.Y).ToString("f" & IdxL.ToString))
                LdrCrd = LdrCrd.Replace("[EC," & IdxL.ToString & "]", CDbl(CurPnt.X).ToString("f" & IdxL.ToString))
                LdrCrd = LdrCrd.Replace("[ZC," & IdxL.ToString & "]", CDbl(CurPnt.Z).ToString("f" & IdxL.ToString))
              Next
            Case "LS1"
              CurLea.Erase(True)
              CrvCen = GetOsnap(ActEdt, CurPnt, "_CEN", True)
              MidPnt = GetOsnap(ActEdt, CurPnt, "_MID", True)
              EndPnt = GetOsnap(ActEdt, CurPnt, "_END", True)
              CurLea.Erase(False)
              ' The origin point serves as the "no snap found" result, so both a midpoint and an
              ' endpoint are required before any text is built.
              If MidPnt.Equals(New Point3d) = False Then
                If EndPnt.Equals(New Point3d) = False Then
                  ' Without a centre snap, the geometry is treated as straight.
                  If CrvCen.Equals(New Point3d) = True Then
                    ' ForPnt reflects the end point through the midpoint, which gives the
                    ' segment's other end; for example, end (0,0) and mid (5,0) give (10,0).
                    ForPnt = PntPolar(EndPnt, Azimuth(EndPnt, MidPnt), Distance(EndPnt, MidPnt, False) * 2, Double.MinValue)
                    PntLst = New List(Of Point3d) From {MidPnt, EndPnt, CrvCen}
                    ' The line template is evaluated only when the start point is not the average
                    ' of the midpoint, the end point and the origin point that stands in for the
                    ' missing centre.
                    If PntEqual(CurPnt, SupExtPoint3d.Average(PntLst), False, 0.00000001) = False Then
                      LdrCrd = LinTplEval(ForPnt, EndPnt, LblLeaLin)
                    End If
                  Else
                    ArcCen = Point3d.Origin
                    ' For a curve, the point is rotated about the centre from the midpoint by the
                    ' angle AngleInt returns, at the same radius; the direction follows the
                    ' winding of midpoint, end and centre. This produces ArcCen, the third point
                    ' for ExtCurveX.
                    CrvFac = AngleInt(CrvCen, MidPnt, EndPnt)
                    ' Adding 360 keeps the angle positive before CrvFac is subtracted in the
                    ' clockwise case.
                    AglMid = Azimuth(CrvCen, MidPnt) + 360.0
                    PntLst = New List(Of Point3d) From {MidPnt, EndPnt, CrvCen}
                    If SupExtPoint3d.Clockwise(PntLst) = True Then
                      ArcCen = PntPolar(CrvCen, AglMid - CrvFac, Distance(CrvCen, MidPnt, False), Double.MinValue)
                    Else
                      ArcCen = PntPolar(CrvCen, AglMid + CrvFac, Distance(CrvCen, MidPnt, False), Double.MinValue)
                    End If
                    CurArc = New ExtCurveX(ArcCen, MidPnt, EndPnt)
                    LdrCrd = CrvTplEval(CurArc, LblLeaCrv)
                  End If
                End If
              End If
          End Select
          ' The result goes into the leader's annotation MText, so the leader must have an
          ' annotation attached.
          CurAnn = CurLea.Annotation
          CurMtx = CurAnn.GetObject(OpenMode.ForWrite)
          CurMtx.Contents = LdrCrd
        Case "LL1"
          If TypeOf (Entity) Is Table Then
            Dim TblRef As Table
            TblRef = Entity
            '
            Dim GrpNam As String, TxtHgt As Single, LinSca As Single
            ' Element 2 is the group name, which prefixes the sample block names; element 3 is the
            ' text height for the Example cells; element 4 is the linetype scale of the sample
            ' lines.
            GrpNam = TV(2).Value
            TxtHgt = TV(3).Value
            LinSca = TV(4).Value
            '
            Dim BlkCom As Dictionary(Of String, String)
            Dim LnkCom As Dictionary(Of String, String), CurBtr As BlockTableRecord
            Dim LnkTyp As SortedDictionary(Of String, String)
            BlkCom = SupExtDatabase.BlockCommentDict(SupExtDatabase.ActDbs, False, False)
            ' LnkCom maps linetype names to their comments, and those comments fill the
            ' Description column.
            LnkCom = SupExtDatabase.LtypeCommentDict(SupExtDatabase.ActDbs, False)
            CurBtr = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            LnkTyp = New SortedDictionary(Of String, String)
            ' Every model-space entity is scanned, and each distinct linetype in use is collected;
            ' a ByLayer entity is resolved to its layer's linetype name.
            For Each CurOid As ObjectId In CurBtr
              Dim CurEnt As Entity, LnkNam As String, LinOid As ObjectId, LinEnt As LinetypeTableRecord
              CurEnt = CurOid.GetObject(OpenMode.ForRead)
              LnkNam = CurEnt.Linetype
              If LnkNam.ToUpper = "BYLAYER" Then
                LinOid = CType(CurEnt.LayerId.GetObject(OpenMode.ForRead), LayerTableRecord).LinetypeObjectId
                LinEnt = LinOid.GetObject(OpenMode.ForRead)
                LnkNam = LinEnt.Name
              End If
              If LnkTyp.ContainsKey(LnkNam) = False Then
                LnkTyp.Add(LnkNam, LnkCom(LnkNam))
              End If
            Next
            ' Removing the key when it is absent is harmless, because Remove simply returns False.
            LnkTyp.Remove("ByLayer")
            Dim BtrTbl As BlockTable, LinNam As String
            BtrTbl = SupExtDatabase.ActDbs.BlockTableId.GetObject(OpenMode.ForWrite)
            For Each KVP As KeyValuePair(Of String, String) In LnkTyp
              ' Each linetype gets a sample block named from the upper-cased group name and
              ' linetype name; for example, group "Leg" and linetype "Dashed" give "LEGDASHED".
              LinNam = GrpNam.ToUpper & KVP.Key.ToUpper
              If BtrTbl.Has(LinNam) = False Then
                Dim NewOid As ObjectId, NewBtr As BlockTableRecord, LinOid As ObjectId, NewLin As Line
                NewOid = SupExtDatabase.BlockAdd(SupExtDatabase.ActDbs, LinNam)
                NewBtr = NewOid.GetObject(OpenMode.ForWrite)
                ' The sample is a 10-unit horizontal line from (0,0) to (10,0) that uses the
                ' linetype and the scale from the record.
                LinOid = SupExtBlockRec.AddLine(NewBtr, 0, 0, 10, 0)
                NewLin = LinOid.GetObject(OpenMode.ForWrite)
                NewLin.Linetype = KVP.Key
                NewLin.LinetypeScale = LinSca
              Else
                Dim ExiBtr As BlockTableRecord, LinOid As ObjectId, NewLin As Line
                ExiBtr = SupExtDatabase.BlockRecByName(SupExtDatabase.ActDbs, LinNam, OpenMode.ForWrite)
                ' An existing sample block is emptied and redrawn, so a changed scale or linetype
                ' definition is picked up on every update.
                SupExtBlockRec.EmptyContents(ExiBtr, Nothing)
                LinOid = SupExtBlockRec.AddLine(ExiBtr, 0, 0, 10, 0)
                NewLin = LinOid.GetObject(OpenMode.ForWrite)
                NewLin.Linetype = KVP.Key
                NewLin.LinetypeScale = LinSca
              End If
            Next
            ' The data rows are resized to one per linetype, and filling starts at the table's
            ' first data row.
            SupExtTable.SetDataRowCount(TblRef, LnkTyp.Count, 1)
            Dim IdxR As Integer
            IdxR = SupExtTable.FirstRow(TblRef)
            For Each KVP As KeyValuePair(Of String, String) In LnkTyp
              For IdxC = 0 To TblRef.Columns.Count - 1
                ' Columns are matched by their Name property, not by header text, so any other
                ' column is left untouched.
                Select Case TblRef.Columns(IdxC).Name
                  Case "Example"
                    SupExtTable.SetBlock(TblRef, IdxR, IdxC, GrpNam & KVP.Key, TxtHgt)
                  Case "Name"
                    TblRef.Cells(IdxR, IdxC).Value = KVP.Key
                  Case "Description"
                    TblRef.Cells(IdxR, IdxC).Value = KVP.Value
                End Select
              Next
              IdxR += 1
            Next
            ' The layout is regenerated after the cells and block contents change, so row sizes
            ' match the new data.
            TblRef.GenerateLayout()
          End If
        Case "LPT"
          If TypeOf (Entity) Is Table Then
            Dim TblRef As Table
            ' The table is filled only when there is no implied (pickfirst) selection; otherwise
            ' nothing in this branch runs.
            If ActEdt.SelectImplied.Value Is Nothing Then
              TblRef = Entity
              Dim FltStr As String, SelTyp As Integer, SelStr As String
              ' Element 3 is the DXF type filter and element 4 the column-filter count, followed
              ' by that many "header|definition" strings, then the selection mode and the
              ' selection string. For example, with two filters, the mode is element 7 and the
              ' string element 8.
              FltStr = TV(3).Value
              Dim LstFlt As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase), FltNum As Integer
              FltNum = TV(4).Value
              For IdxF = 1 To FltNum
                Dim CurStr As String, EquPos As Integer, FilKey As String, FilVlu As String
                CurStr = TV(4 + IdxF).Value
                ' Each filter is split at its first "|": "Area|Double|2|XYZTbl.Area" gives key
                ' "Area" and definition "Double|2|XYZTbl.Area".
                EquPos = CurStr.IndexOf("|")
                FilKey = CurStr.Substring(0, EquPos)
                FilVlu = CurStr.Substring(EquPos + 1)
                LstFlt.Add(FilKey, FilVlu)
              Next
              Dim CurDic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
              ' CurDic gives every header a definition; a header with no filter maps to its own
              ' text, which has no three-part form, so that column stays empty.
              For IdxC As Integer = 0 To TblRef.Columns.Count - 1
                Dim ColNam As String, ColFlt As String
                ColNam = TblRef.Cells(1, IdxC).TextString
                If LstFlt.ContainsKey(ColNam) = True Then
                  ColFlt = LstFlt(ColNam)
                Else
                  ColFlt = ColNam
                End If
                CurDic.Add(ColNam, ColFlt)
              Next
              '
              If CurDic.Count > 0 Then
                Dim CurLst As New List(Of ObjectId)
                SelTyp = TV(5 + FltNum).Value
                SelStr = TV(6 + FltNum).Value
                '
                Select Case SelTyp
                  ' Mode 0 selects every entity of the DXF type, mode 1 the members of the group
                  ' named by the link string, and mode 2 everything on the linked layer. Any other
                  ' mode selects nothing, and the table is only recomputed.
                  Case 0
                    Dim TypVal As TypedValue, TypLst As New List(Of TypedValue), TypStr As SelectionFilter, SelRes As PromptSelectionResult
                    TypVal = New TypedValue(DxfCode.Start, FltStr)
                    TypLst.Add(TypVal)
                    TypStr = New SelectionFilter(TypLst.ToArray)
                    SelRes = SupExtEditor.ActEdt.SelectAll(TypStr)
                    If SelRes.Status() = PromptStatus.OK Then
                      CurLst.AddRange(SelRes.Value.GetObjectIds)
                    End If
                    '
                    ' --- Specific Group ---
                    '
                  Case 1
                    Dim GrpOid As ObjectId, CurGrp As Group
                    GrpOid = SupExtObjectId.ObjMix2Oid(SelStr)
                    CurGrp = GrpOid.GetObject(OpenMode.ForRead)
                    CurLst.AddRange(CurGrp.GetAllEntityIds)
                    '
                    ' --- Layer  ---
                    '
                  Case 2
                    Dim LayOid As ObjectId, LayTrs As LayerTableRecord
                    LayOid = SupExtObjectId.ObjMix2Oid(SelStr)
                    LayTrs = LayOid.GetObject(OpenMode.ForRead)
                    Dim TypVal As TypedValue, TypLst As New List(Of TypedValue), TypStr As SelectionFilter, SelRes As PromptSelectionResult
                    TypVal = New TypedValue(DxfCode.LayerName, LayTrs.Name)
                    TypLst.Add(TypVal)
                    TypStr = New SelectionFilter(TypLst.ToArray)
                    SelRes = SupExtEditor.ActEdt.SelectAll(TypStr)
                    If SelRes.Status() = PromptStatus.OK Then
                      CurLst.AddRange(SelRes.Value.GetObjectIds)
                    End If
                End Select
                If CurLst.Count > 0 Then
                  Dim ObjDst As DataSet, ObjTbl As DataTable, ObjFld As String
                  ' Object properties come back as one DataSet; the table is filled only when it
                  ' holds exactly one DataTable.
                  ObjDst = ExtProperties.GetDataSet(CurLst)
                  If ObjDst.Tables.Count = 1 Then
                    ObjTbl = ObjDst.Tables(0)
                    Dim TblLst As New List(Of String), TblNms As List(Of String), AttTbl As DataTable
                    ' The names of attached data tables are gathered without repeats across all
                    ' selected objects and sorted, so they are merged in a stable order.
                    For Each LstOid As ObjectId In CurLst
                      TblNms = EntityData.TableList(LstOid)
                      For Each TblLnk As String In TblNms
                        GenStrings.CheckAdd(TblLst, TblLnk)
                      Next
                    Next
                    TblLst.Sort()
                    For Each TblNam As String In TblLst
                      ' Each data table is merged into ObjTbl by Handle: missing columns are added
                      ' first, and values are copied only when exactly one object row matches. A
                      ' later table overwrites same-named columns from an earlier one.
                      AttTbl = EntityData.GetDataTable(TblNam, CurLst, True)
                      If AttTbl.Rows.Count > 0 Then
                        For Each AttCol As DataColumn In AttTbl.Columns
                          If ObjTbl.Columns.Contains(AttCol.ColumnName) = False Then
                            ObjTbl.Columns.Add(AttCol.ColumnName, AttCol.DataType)
                          End If
                        Next
                        For Each AttRow As DataRow In AttTbl.Rows
                          Dim RowHnd As String, SelRows() As DataRow
                          RowHnd = AttRow("Handle")
                          SelRows = ObjTbl.Select("Handle = '" & RowHnd & "'")
                          If SelRows.Length = 1 Then
                            For Each AttCol As DataColumn In AttTbl.Columns
                              If AttCol.ColumnName.Equals("Handle") = False Then
                                If ObjTbl.Columns.Contains(AttCol.ColumnName) = True Then
                                  SelRows(0)(AttCol.ColumnName) = AttRow(AttCol.ColumnName)
                                End If
                              End If
                            Next
                          End If
                        Next
                      End If
                    Next
                    ' When there is a Name column, objects are reordered by SortNumericAlpha on
                    ' their names. This relies on row i of ObjTbl belonging to CurLst(i), and it
                    ' needs the names to be distinct for the ObjDic keys.
                    ObjFld = "Name"
                    If ObjTbl.Columns.Contains(ObjFld) = True Then
                      Dim ObjLst As New List(Of String), ObjDic As New Dictionary(Of String, Integer)
                      Dim ObjTxt As String, ObjRow As DataRow
                      For IdxR = 0 To ObjTbl.Rows.Count - 1
                        ObjRow = ObjTbl.Rows(IdxR)
                        ObjTxt = ObjRow(ObjFld)
                        ObjLst.Add(ObjTxt)
                        ObjDic.Add(ObjTxt, IdxR)
                      Next
                      SortNumericAlpha(ObjLst)
                      Dim ObjOrd As New List(Of ObjectId)
                      For Each ObjTxt In ObjLst
                        ObjOrd.Add(CurLst(ObjDic(ObjTxt)))
                      Next
                      CurLst.Clear()
                      CurLst.AddRange(ObjOrd.ToArray)
                    End If
                    ' The table holds two header rows plus one row per object, and it is resized
                    ' only when that count differs.
                    If CurLst.Count <> TblRef.Rows.Count - 2 Then
                      TblRef.SetSize(CurLst.Count + 2, TblRef.Columns.Count)
                    End If
                    Dim TxtHgt As Double
                    ' The first data row's text height is copied to every later row, so rows added
                    ' by SetSize match it.
                    TxtHgt = TblRef.Cells(SupExtTable.FirstRow(TblRef), 0).TextHeight
                    For IdxR = SupExtTable.FirstRow(TblRef) + 1 To TblRef.Rows.Count - 1
                      For IdxC = 0 To TblRef.Columns.Count - 1
                        TblRef.Cells(IdxR, IdxC).TextHeight = TxtHgt
                      Next
                    Next
                    Dim RowIdx As Integer
                    ' RowIdx advances once per object even when no data row matches, so each
                    ' object keeps its own table row.
                    RowIdx = 2
                    For Each LstOid As ObjectId In CurLst
                      Dim RowHnd As String, SelRows() As DataRow
                      ' The handle is written as upper-case hex without leading zeros to match the
                      ' Handle values in ObjTbl.
                      RowHnd = LstOid.Handle.Value.ToString("X")
                      SelRows = ObjTbl.Select("Handle = '" & RowHnd & "'")
                      If SelRows.Length = 1 Then
                        For IdxC = 0 To TblRef.Columns.Count - 1
                          Dim HdrStr As String, FltDef As String
                          HdrStr = TblRef.Cells(1, IdxC).TextString
                          If CurDic.ContainsKey(HdrStr) = True Then
                            FltDef = CurDic.Item(HdrStr)
                            If GenStrings.IsValid(FltDef) = True Then
                              Dim FltVal As Object, FltTxt As String, FltWrd As List(Of String)
                              Dim FltFld As String
                              FltTxt = ""
                              ' A definition reads "type|precision|source". The first three
                              ' characters of the source are dropped, and if a dot remains, only
                              ' the text after it is used; for example, "XYZTbl.Area" becomes
                              ' "Area".
                              FltWrd = New List(Of String)(FltDef.Split("|"c))
                              ' A column without a source (or a header no filter names) stays empty.
                              If FltWrd.Count < 3 OrElse FltWrd(2).Length < 3 Then Continue For
                              FltFld = FltWrd(2).Substring(3)
                              If FltFld.Contains(".") = True Then
                                FltFld = FltFld.Substring(FltFld.IndexOf(".") + 1)
                              End If
                              If ObjTbl.Columns.Contains(FltFld) = True Then
                                FltVal = SelRows(0)(FltFld)
                                ' Double values use FormatStr with the given precision, Integer
                                ' and String values are copied unchanged, Station values go
                                ' through FmtStation, and any other type writes an empty cell.
                                Select Case FltWrd(0)
                                  Case "Double"
                                    FltTxt = Format(GenStrings.ToDouble(FltVal), FormatStr(CInt(FltWrd(1)), False))
                                  Case "Integer"
                                    FltTxt = FltVal
                                  Case "Station"
                                    FltTxt = FmtStation(FltVal, GenStrings.ToInteger(FltWrd(1)))
                                  Case "String"
                                    FltTxt = FltVal
                                End Select
                                TblRef.Cells(RowIdx, IdxC).Value() = FltTxt
                              End If
                            End If
                          End If
                        Next
                      End If
                      RowIdx += 1
                    Next
                  End If
                End If
              End If
              ' The table block is recomputed in every case once the selection has been processed,
              ' even when no rows were filled.
              TblRef.RecomputeTableBlock(True)
            End If
          End If
        Case "PLG"
          Dim Arc1 As Point3d, Arc2 As Point3d, Arc3 As Point3d
          ' Arc case: elements 3, 4 and 5 link the three block references whose positions the arc
          ' is refitted through.
          If ObjOid.ObjectClass.Name = "AcDbArc" Then
            Dim CurArc As Arc, MidLin As ObjectId, CntPos As ObjectId, EndPos As ObjectId
            Dim MidPnt As BlockReference, CntPnt As BlockReference, EndPnt As BlockReference
            Dim AngOff As Double, Normal As Vector3d, ArcXd() As TypedValue
            ' The arc is opened by its id for write and disposed in the Finally block, whether or
            ' not the refit succeeds.
            CurArc = ObjOid.GetObject(OpenMode.ForWrite)
            Try
              ArcXd = Entity.GetXDataForApplication("DSMW_UPDATE").AsArray
              EndPos = SupExtObjectId.ObjMix2Oid(ArcXd(3).Value)
              MidLin = SupExtObjectId.ObjMix2Oid(ArcXd(4).Value)
              CntPos = SupExtObjectId.ObjMix2Oid(ArcXd(5).Value)
              If EndPos.IsValid = True AndAlso MidLin.IsValid = True AndAlso CntPos.IsValid = True Then
                EndPnt = EndPos.GetObject(OpenMode.ForRead)
                Arc1 = EndPnt.Position
                MidPnt = MidLin.GetObject(OpenMode.ForRead)
                Arc2 = MidPnt.Position
                CntPnt = CntPos.GetObject(OpenMode.ForRead)
                Arc3 = CntPnt.Position
              End If
              If SupExtPoint3d.IsValid(Arc1) = True AndAlso SupExtPoint3d.IsValid(Arc2) = True AndAlso SupExtPoint3d.IsValid(Arc3) = True Then
                Dim MidArc As CircularArc3d
                ' All three positions are flattened to Z 0, so the refitted arc lies in the XY
                ' plane.
                MidArc = New CircularArc3d(SupExtPoint3d.Flattened(Arc1, 0), SupExtPoint3d.Flattened(Arc2, 0), SupExtPoint3d.Flattened(Arc3, 0))
                Try
                  ' CircularArc3d measures its angles from its own reference vector, whereas Arc
                  ' measures them from its plane's X axis, so AngOff is the angle of that vector
                  ' in the arc's plane and is added to both ends.
                  Normal = MidArc.ReferenceVector
                  AngOff = Normal.AngleOnPlane(New Plane(MidArc.Center, MidArc.Normal))
                  CurArc.Center = MidArc.Center
                  CurArc.Normal = MidArc.Normal
                  CurArc.StartAngle = MidArc.StartAngle + AngOff
                  CurArc.EndAngle = MidArc.EndAngle + AngOff
                  CurArc.Radius = MidArc.Radius
                Finally
                  MidArc.Dispose()
                End Try
              End If
            Finally
              CurArc.Dispose()
            End Try
          ElseIf ObjOid.ObjectClass.Name = "AcDbLine" Then
            ' Line case: elements 2 and 3 link the two block references whose positions become the
            ' line's start and end points, without flattening.
            Dim CurLin As Line, EndLin As ObjectId, OthLin As ObjectId
            Dim EndPnt As BlockReference, OthPnt As BlockReference, LinXd() As TypedValue
            CurLin = ObjOid.GetObject(OpenMode.ForWrite)
            Try
              LinXd = Entity.GetXDataForApplication("DSMW_UPDATE").AsArray
              EndLin = SupExtObjectId.ObjMix2Oid(LinXd(2).Value)
              OthLin = SupExtObjectId.ObjMix2Oid(LinXd(3).Value)
              If EndLin.IsValid = True AndAlso OthLin.IsValid = True Then
                EndPnt = EndLin.GetObject(OpenMode.ForRead)
                Arc1 = EndPnt.Position
                OthPnt = OthLin.GetObject(OpenMode.ForRead)
                Arc3 = OthPnt.Position
              End If
              If SupExtPoint3d.IsValid(Arc1) = True AndAlso SupExtPoint3d.IsValid(Arc3) = True Then
                CurLin.StartPoint = Arc1
                CurLin.EndPoint = Arc3
              End If
            Finally
              CurLin.Dispose()
            End Try
          End If
        Case "PT1"
          If TypeOf (Entity) Is Table Then
            Dim TblRef As Table
            TblRef = Entity
            '
            Dim AliNam As String, SecGrp As String, SecFmt As String
            ' Element 2 is the alignment name, which may be empty; element 3 the point group;
            ' element 4 the title format, in which [AliNam] is replaced.
            AliNam = TV(2).Value
            SecGrp = TV(3).Value
            SecFmt = TV(4).Value
            '
            Dim LuPrec As String
            LuPrec = FormatStr(SupExtDatabase.ActDbs.Luprec, False)
            Dim SecDis As Double, SecOff As Double, SecSta As String
            Dim AliOid As ObjectId
            SecDis = 0
            SecOff = 0
            SecSta = AliStaFmt
            ' With no alignment, AliOid stays null, so the Station and Offset columns are written
            ' empty.
            AliOid = ObjectId.Null
            If GenStrings.IsValid(AliNam) = True Then
              Dim GrpInf As Alignments.AlignInfo
              GrpInf = Alignments.GetInfo(AliNam)
              AliOid = GrpInf.HorOid
            End If
            Dim GrpLst As List(Of SurveyPoint), CurRow As Integer
            GrpLst = Points.GetGroup(SecGrp)
            ' The table holds two header rows plus one row per group point; rows from index 3 on
            ' copy their height, alignment and text height from row 2.
            TblRef.SetSize(GrpLst.Count + 2, TblRef.Columns.Count)
            For IdxR = 3 To TblRef.Rows.Count - 1
              TblRef.Rows(IdxR).Height = TblRef.Rows(2).Height
              For IdxC = 0 To TblRef.Columns.Count - 1
                TblRef.Cells(IdxR, IdxC).Alignment = TblRef.Cells(2, IdxC).Alignment
                TblRef.Cells(IdxR, IdxC).TextHeight = TblRef.Cells(2, IdxC).TextHeight
              Next
            Next
            TblRef.Cells(0, 0).Value = SecFmt.Replace("[AliNam]", AliNam)
            CurRow = 2
            For Each GrpPnt In GrpLst
              ' StationOffset returns station and offset through its ByRef arguments for each
              ' point, using northing then easting.
              If AliOid.IsValid = True Then
                Alignments.StationOffset(AliOid, GrpPnt.Northing, GrpPnt.Easting, SecDis, SecOff)
              End If
              For IdxC = 0 To TblRef.Columns.Count - 1
                Dim TblHdr As String
                TblHdr = TblRef.Cells(1, IdxC).TextString
                ' Headers are compared in upper case and recognised in English and Spanish.
                Select Case TblHdr.ToUpper
                  Case "POINT", "PUNTO"
                    TblRef.Cells(CurRow, IdxC).Value() = GrpPnt.Point
                  Case "NORTH", "NORTHING", "NORTE"
                    TblRef.Cells(CurRow, IdxC).Value() = CStr(GrpPnt.Northing.ToString(LuPrec))
                  Case "EAST", "EASTING", "ESTE"
                    TblRef.Cells(CurRow, IdxC).Value() = CStr(GrpPnt.Easting.ToString(LuPrec))
                  Case "ELEV", "ELEVATION", "ELEVACIÓN"
                    TblRef.Cells(CurRow, IdxC).Value() = CStr(GrpPnt.Elevation.ToString(LuPrec))
                  Case "DESCRIPTION", "DESCRIPCIÓN"
                    TblRef.Cells(CurRow, IdxC).Value() = CStr(GrpPnt.RawDescription)
                  Case "STATION", "ESTACIÓN"
                    TblRef.Cells(CurRow, IdxC).Value() = IIf(AliOid.IsValid = True, SecDis.ToString(SecSta), "")
                  Case "OFFSET", "COMPENSAR"
                    TblRef.Cells(CurRow, IdxC).Value() = IIf(AliOid.IsValid = True, SecOff.ToString(LuPrec), "")
                  ' Latitude and longitude columns have empty branches, so their cells keep
                  ' whatever they held before.
                  Case "LATITUDE", "LATITUD"
                  Case "LONGITUDE", "LONGITUD"
                  Case Else
                    TblRef.Cells(CurRow, IdxC).Value() = ""
                End Select
              Next
              CurRow += 1
            Next
            TblRef.GenerateLayout()
          End If
        Case "SA1"
          Dim BlkRef As BlockReference, AttDic As Dictionary(Of String, String), XDtDic As Dictionary(Of String, String)
          Dim SurLvl As String, ElevAtP As Double, BrgAng As Double, RotAng As Double
          Dim PntCur As Point3d, PntPix As Point3d, BrgCur As Double, BrgMin As Double
          Dim PntElv As Double, GrdCur As Double
          BlkRef = Entity
          ' BrgAng starts as the current rotation, so a failed surface lookup keeps the block
          ' pointing the same way after the rotation below.
          BrgAng = BlkRef.Rotation
          AttDic = SupExtBlockRef.GetAttributes(BlkRef)
          ' SURNAM in the block's "DSMW_XDATA" record names the surface that is sampled.
          XDtDic = SupExtEntity.GetExtended(BlkRef, "DSMW_XDATA")
          SurLvl = XDtDic("SURNAM")
          ElevAtP = Surfaces.ElevAtPoint(BlkRef.Position, SurLvl)
          ' An elevation of -9999 or less is treated as no surface at this point.
          If ElevAtP > -9999 Then
            BlkRef.Position = New Point3d(BlkRef.Position.X, BlkRef.Position.Y, ElevAtP)
            BrgMin = Double.MaxValue
            BrgCur = 0
            ' Points 2 units away are sampled every 3 degrees, from 0 up to and including 360 (121
            ' samples), and the smallest GradePerc value is kept together with its point.
            Do
              PntCur = PntPolar(BlkRef.Position, BrgCur, 2, Double.MinValue)
              PntElv = Surfaces.ElevAtPoint(PntCur, SurLvl)
              PntCur = New Point3d(PntCur.X, PntCur.Y, PntElv)
              GrdCur = GradePerc(BlkRef.Position, PntCur)
              If GrdCur < BrgMin Then
                PntPix = PntCur
                BrgMin = GrdCur
              End If
              BrgCur += 3
            Loop Until BrgCur > 360
            ' The new bearing is the math angle from the chosen sample back to the block, and the
            ' label shows that grade with one decimal, so -4.26 becomes "-4.3%".
            BrgAng = AngleMath(PntPix, BlkRef.Position)
            AttDic("LABEL") = Format(BrgMin, "0.0") & "%"
          Else
            BlkRef.Position = SupExtPoint2d.To3D(SupExtPoint3d.To2D(BlkRef.Position))
            BlkRef.Rotation = 0
            AttDic("LABEL") = "????"
          End If
          RotAng = BrgAng - BlkRef.Rotation
          ' The rotation is applied through TransformBy, about the insertion point and the Z axis,
          ' so the block's attributes turn with it.
          BlkRef.TransformBy(Matrix3d.Rotation(RotAng, New Vector3d(0, 0, 1), BlkRef.Position))
          SupExtBlockRef.SetAttributes(BlkRef, AttDic)
          If LblTxtOri = True Then
            SupExtBlockRef.AttrOrient(BlkRef)
          End If
        Case "SE1"
          Dim BlkRef As BlockReference, AttDic As Dictionary(Of String, String), XDtDic As Dictionary(Of String, String)
          Dim SurLvl As String, DftLvl As String, ElevAtP As Double, ColFrm As String
          BlkRef = Entity
          AttDic = SupExtBlockRef.GetAttributes(BlkRef)
          XDtDic = SupExtEntity.GetExtended(BlkRef, "DSMW_XDATA")
          SurLvl = XDtDic("SURNAM")
          ' COLOPT holds three colour indices: negative, zero and positive. With "1,3,5", an
          ' elevation below 0 gets colour 1, exactly 0 gets 3, and above 0 gets 5.
          ColFrm = XDtDic("COLOPT")
          ElevAtP = Surfaces.ElevAtPoint(BlkRef.Position, SurLvl)
          If ElevAtP > -9999 Then
            BlkRef.Position = New Point3d(BlkRef.Position.X, BlkRef.Position.Y, ElevAtP)
            AttDic("ZVALUE") = ElevAtP.ToString(SurSptFmt)
            Dim ColArr() As String = ColFrm.Split(","c)
            If ElevAtP < 0 Then
              BlkRef.ColorIndex = GenStrings.ToInteger(ColArr(0))
            ElseIf ElevAtP > 0 Then
              BlkRef.ColorIndex = GenStrings.ToInteger(ColArr(2))
            Else
              BlkRef.ColorIndex = GenStrings.ToInteger(ColArr(1))
            End If
          Else
            AttDic("ZVALUE") = "????"
          End If
          SupExtBlockRef.SetAttributes(BlkRef, AttDic)
          ' The visibility state follows the elevation's sign; when there is no surface, ElevAtP
          ' is -9999 or less, so the state becomes "Negative".
          DftLvl = "Zero"
          If ElevAtP < 0 Then
            DftLvl = "Negative"
          ElseIf ElevAtP > 0 Then
            DftLvl = "Positive"
          End If
          Dim PrpVal As New Dictionary(Of String, String)
          PrpVal.Add("Visibility", DftLvl)
          SupExtBlockRef.SetProperties(BlkRef, PrpVal)
        Case "SL1"
          Dim DimCur As AlignedDimension, Xln1 As Point3d, Xln2 As Point3d
          DimCur = Entity
          Xln1 = DimCur.XLine1Point
          Xln2 = DimCur.XLine2Point
          ' The dimension text is rebuilt from the slope template between the two extension-line
          ' points.
          DimCur.DimensionText = SlpTplEval(Xln1, Xln2, LblSlpTpl)
        Case "SO1"
          Dim Station As Double, Offset As Double, Alignment As Object, OidAli As ObjectId, PntCur As Point3d
          Station = 0
          Offset = 0
          ' Element 2 links the alignment; the label point is the block's insertion point or the
          ' first vertex of the multileader's first leader line.
          Alignment = TV(2).Value
          OidAli = SupExtObjectId.ObjMix2Oid(Alignment)
          PntCur = Nothing
          If TypeOf (Entity) Is BlockReference Then
            Dim CurSym As BlockReference
            CurSym = Entity
            PntCur = CurSym.Position
          ElseIf TypeOf (Entity) Is MLeader Then
            Dim CurLea As MLeader
            CurLea = Entity
            PntCur = CurLea.GetVertex(0, 0)
          End If
          ' StationOffset takes northing (Y) before easting (X) and returns True on success; on
          ' failure, the label keeps its old text.
          If Alignments.StationOffset(OidAli, PntCur.Y, PntCur.X, Station, Offset) = True Then
            Dim StaTxt As String, OffTxt As String
            StaTxt = Station.ToString(AliStaFmt)
            OffTxt = Offset.ToString(FormatStr(SupExtDatabase.ActDbs.Luprec, False))
            If TypeOf (Entity) Is BlockReference Then
              Dim BlkRef As BlockReference, AttDic As Dictionary(Of String, String)
              BlkRef = Entity
              AttDic = SupExtBlockRef.GetAttributes(BlkRef)
              AttDic("STATION") = StaTxt
              AttDic("OFFSET") = OffTxt
              SupExtBlockRef.SetAttributes(BlkRef, AttDic)
            ElseIf TypeOf (Entity) Is MLeader Then
              Dim CurMld As MLeader, MltTxt As String, MtxCur As MText
              CurMld = Entity
              MltTxt = AliLeaFmt
              For IdxS = 0 To 8
                ' [ST,n] uses the custom format "0+00.", where "+" is literal; for example, 1234.5
                ' with n = 2 gives "12+34.50". [OF,n] gives the offset with n decimals.
                MltTxt = MltTxt.Replace("[ST," & IdxS.ToString & "]", Station.ToString("0+00." & StrDup(IdxS, "0")))
                MltTxt = MltTxt.Replace("[OF," & IdxS.ToString & "]", Offset.ToString("0." & StrDup(IdxS, "0")))
              Next
              MtxCur = CurMld.MText
              MtxCur.Contents = MltTxt
              CurMld.MText = MtxCur
            End If
          End If
        Case "ST1"
          If TypeOf (Entity) Is Table Then
            Dim TblRef As Table
            TblRef = Entity
            '
            Dim SymTyp As String, SymDir As String, SymScl As Double
            ' Element 2 set to "Y" adds the model-space insert counts, and element 3 set to "Y"
            ' adds the point symbols; element 4, when present, is the symbol scale.
            SymTyp = TV(2).Value
            SymDir = TV(3).Value
            '
            Dim BlkCom As Dictionary(Of String, String), CurBtr As BlockTableRecord
            SymScl = 0
            If TV.Length > 4 Then
              SymScl = TV(4).Value
            End If
            BlkCom = SupExtDatabase.BlockCommentDict(SupExtDatabase.ActDbs, False, False)
            CurBtr = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            '
            Dim LnkTyp As SortedDictionary(Of String, Integer)
            LnkTyp = New SortedDictionary(Of String, Integer)
            '
            If SymTyp = "Y" Then
              ' A name found in both sources has its counts summed; for example, 4 inserts and 3
              ' points using the same symbol give 7.
              Dim BlkCnt As Dictionary(Of String, Integer)
              BlkCnt = SupExtBlockRec.InsertCounts(CurBtr)
              For Each KVP As KeyValuePair(Of String, Integer) In BlkCnt
                If LnkTyp.ContainsKey(KVP.Key) = False Then
                  LnkTyp.Add(KVP.Key, KVP.Value)
                Else
                  LnkTyp(KVP.Key) = LnkTyp(KVP.Key) + KVP.Value
                End If
              Next
            End If
            If SymDir = "Y" Then
              Dim PntSym As Dictionary(Of String, Integer)
              PntSym = Points.GetSymbols
              For Each KVP As KeyValuePair(Of String, Integer) In PntSym
                If LnkTyp.ContainsKey(KVP.Key) = False Then
                  LnkTyp.Add(KVP.Key, KVP.Value)
                Else
                  LnkTyp(KVP.Key) = LnkTyp(KVP.Key) + KVP.Value
                End If
              Next
            End If
            '
            SupExtTable.SetDataRowCount(TblRef, LnkTyp.Count, 1)
            Dim IdxR As Integer
            IdxR = SupExtTable.FirstRow(TblRef)
            For Each KVP As KeyValuePair(Of String, Integer) In LnkTyp
              For IdxC = 0 To TblRef.Columns.Count - 1
                Select Case TblRef.Columns(IdxC).Name
                  Case "Symbol"
                    SupExtTable.SetBlock(TblRef, IdxR, IdxC, KVP.Key, SymScl)
                  Case "Name"
                    TblRef.Cells(IdxR, IdxC).Value = KVP.Key
                  Case "Count"
                    TblRef.Cells(IdxR, IdxC).Value = KVP.Value
                  Case "Description"
                    ' A symbol without a block comment leaves its Description cell unchanged.
                    If BlkCom.ContainsKey(KVP.Key) = True Then
                      TblRef.Cells(IdxR, IdxC).Value = BlkCom(KVP.Key)
                    End If
                End Select
              Next
              IdxR += 1
            Next
          End If
        Case "TAO"
          Dim DrwSuc As Boolean, TxtOld As DrwTxtAlong.TextParameters
          DrwSuc = False
          TxtOld = New DrwTxtAlong.TextParameters
          ' Elements 2 to 8 restore the text-along-curve parameters: string, position, spacing,
          ' height, style, reverse flag and vertical offset.
          TxtOld.DrwStr = TV(2).Value
          TxtOld.LinPos = TV(3).Value
          TxtOld.SpcFac = TV(4).Value
          TxtOld.TxtHgt = TV(5).Value
          TxtOld.TxtSty = SupExtObjectId.ObjMix2Oid(TV(6).Value.ToString)
          TxtOld.TxtRev = TV(7).Value
          TxtOld.VerOfs = TV(8).Value
          '
          Dim AttInf As BlockReference, BlkBtr As BlockTableRecord
          Dim CtrOfs As Point3d, CtrPnt As Point3d, OfsPnt As Point3d, VecTrs As Vector3d
          AttInf = Entity
          BlkBtr = AttInf.BlockTableRecord.GetObject(OpenMode.ForWrite)
          ' The nearest snap at the insertion point finds the curve point. A 0.2-unit crossing
          ' square around it must then select exactly one curve for the text to follow.
          CtrOfs = GetOsnap(ActEdt, AttInf.Position, "_nea", True)
          OfsPnt = New Point3d(CtrOfs.X - 0.1, CtrOfs.Y - 0.1, CtrOfs.Z)
          CtrPnt = New Point3d(CtrOfs.X + 0.1, CtrOfs.Y + 0.1, CtrOfs.Z)
          Dim ExtTxt As Extents3d
          ExtTxt = New Extents3d(OfsPnt, CtrPnt)
          Dim TypLst As New List(Of TypedValue), TypFlt As SelectionFilter, SelRes As PromptSelectionResult
          TypLst.Add(New TypedValue(DxfCode.Start, SupExtCurve.CurveSelect))
          TypFlt = New SelectionFilter(TypLst.ToArray)
          SelRes = ActEdt.SelectCrossingWindow(ExtTxt.MinPoint, ExtTxt.MaxPoint, TypFlt)
          If SelRes.Value Is Nothing = False Then
            If SelRes.Value.GetObjectIds.Length = 1 Then
              Dim CrvOid As ObjectId, CurCrv As Curve, CurTbr As List(Of DBText)
              '
              SupExtBlockRec.EmptyContents(BlkBtr, Nothing)
              ' The definition is emptied before drawing, so the new text fully replaces the old
              ' contents.
              CrvOid = SelRes.Value.GetObjectIds(0)
              CurCrv = CrvOid.GetObject(OpenMode.ForRead)
              CurTbr = DrwTxtAlong.Text(CurCrv, CtrOfs, TxtOld)
              ' DrwTxtAlong.Text places the text in world coordinates; moving it by the vector
              ' from the insertion point to the origin puts it in definition coordinates
              ' (translation only).
              VecTrs = AttInf.Position.GetVectorTo(New Point3d)
              For Each CurTxt As DBText In CurTbr
                CurTxt.TransformBy(Matrix3d.Displacement(VecTrs))
                BlkBtr.AppendEntity(CurTxt)
                Trans.AddNewlyCreatedDBObject(CurTxt, True)
              Next
              SupExtEntity.Update(AttInf)
              DrwSuc = True
            End If
          End If
          ' If no single curve was found, the definition is emptied and the raw string is written
          ' as top-left MText at the definition origin, using the stored height and style.
          If DrwSuc = False Then
            SupExtBlockRec.EmptyContents(BlkBtr, Nothing)
            Dim MtxOid As ObjectId, MtxCur As MText
            MtxOid = SupExtBlockRec.AddMtext(BlkBtr, New Point3d, 0, AttachmentPoint.TopLeft, TxtOld.DrwStr)
            MtxCur = MtxOid.GetObject(OpenMode.ForWrite)
            MtxCur.TextHeight = TxtOld.TxtHgt
            MtxCur.TextStyleId = TxtOld.TxtSty
            SupExtEntity.Update(AttInf)
          End If
        Case "XDL"
          Dim LnkOid As ObjectId, ObjTyp As String, IdxCod As String, FldDic As Dictionary(Of String, String)
          ' Element 2 links the data source, element 3 is the object type passed to GetDataDict,
          ' and element 4 is the text template.
          LnkOid = SupExtObjectId.ObjMix2Oid(TV(2).Value)
          ObjTyp = TV(3).Value
          IdxCod = TV(4).Value
          FldDic = EntityData.GetDataDict(LnkOid, ObjTyp)
          ' For a block reference, only attributes whose tags match field names are overwritten;
          ' every other attribute keeps its value.
          If ObjOid.ObjectClass.Name = "AcDbBlockReference" Then
            Dim BlkRef As BlockReference, AttDic As Dictionary(Of String, String)
            BlkRef = ObjOid.GetObject(OpenMode.ForWrite)
            AttDic = SupExtBlockRef.GetAttributes(BlkRef)
            For Each KVP As KeyValuePair(Of String, String) In FldDic
              If AttDic.ContainsKey(KVP.Key) = True Then
                AttDic(KVP.Key) = KVP.Value
              End If
            Next
            SupExtBlockRef.SetAttributes(BlkRef, AttDic)
          Else
            Dim FldInd As String, FldDat As String
            For Each KVP As KeyValuePair(Of String, String) In FldDic
              FldInd = KVP.Key
              FldDat = KVP.Value
              Dim FldChk As String, INmInd As Integer, INsInd As Integer
              Dim FmtLen As Integer
              ' "[Field,n]" takes its precision from the single character before "]" and formats
              ' the value as a number; a bare "[Field]" is replaced with the raw value.
              FldChk = "[" & FldInd & ","
              If IdxCod.Contains(FldChk) = True Then
                INmInd = IdxCod.IndexOf(FldChk)
                INsInd = IdxCod.IndexOf("]", INmInd)
                ' Only that one character is read, so the precision is a single digit, and it
                ' comes from the first occurrence of the token.
                FmtLen = IdxCod.Substring(INsInd - 1, 1)
                FldInd = IdxCod.Substring(INmInd, INsInd - INmInd + 1)
                FldDat = ToDouble(FldDat).ToString(FormatStr(FmtLen, False))
              Else
                FldInd = "[" & FldInd & "]"
              End If
              ' Replace swaps every occurrence of the exact token text, so repeated tokens with
              ' the same precision all get the value.
              IdxCod = IdxCod.Replace(FldInd, FldDat)
            Next
            ' The filled template goes to MText contents or to a multileader's MText; other object
            ' classes receive nothing.
            Select Case ObjOid.ObjectClass.Name
              Case "AcDbMText"
                Dim LabMtx As MText
                LabMtx = ObjOid.GetObject(OpenMode.ForWrite)
                LabMtx.Contents = IdxCod
              Case "AcDbMLeader"
                Dim CurMld As MLeader, MtxCur As MText
                CurMld = ObjOid.GetObject(OpenMode.ForWrite)
                MtxCur = CurMld.MText
                MtxCur.Contents = IdxCod
                CurMld.MText = MtxCur
            End Select
          End If
      End Select
      '
      Entity.Dispose()
      '
    End If
    '
  End Sub
  '
End Class
