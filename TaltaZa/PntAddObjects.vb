' A form that turns the objects a user picks in the drawing into new survey points. ObjSel_Click
' fills a shared list of object ids and enables Accept. Accept_Click then collects candidate
' locations from those objects: vertices, end points, extents centres, points spaced along the
' object, or intersections between linear pairs. It drops duplicates and locations that match or
' crowd existing survey points, then numbers, describes and posts the rest. The load and closing
' handlers read and write the option settings in the registry under ObjKey.
Option Strict Off
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports System.Windows.Forms
Imports System.Drawing

Imports DotNetSupp

Imports SupExt

Public Class PntAddObjects

  ' *************************************************************************************
  ' object level variable declarations
  ' *************************************************************************************
  Private OidLst As List(Of ObjectId) = New List(Of ObjectId)
  ''' <summary>
  ''' Used both as the registry subkey for the saved settings and as the help topic key passed to
  ''' ShowHelp.
  ''' </summary>
  Private ObjKey As String = "PntAddObj"

  ' *************************************************************************************
  ' procedure to process the entries
  ' *************************************************************************************
  Private Sub Accept_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Accept.Click
    ' Start time, used for the elapsed seconds echoed when processing ends.
    Dim StrT As DateTime = Now
    Dim StrErr As String = String.Empty

    ' Create a list of descriptions to exclude
    Dim ExcLst As List(Of String) = New List(Of String)
    ' Spaces are stripped before splitting on commas, so "6, 7" gives "6" and "7"; these are
    ' suffix values the description auto-increment must skip.
    If GenStrings.IsValid(DesExc.Text) = True Then
      DesExc.Text = GenStrings.StripSpaces(DesExc.Text)
      ExcLst = New List(Of String)(DesExc.Text.Split(","c))
    End If

    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Processing Specifications ... ", False)
    GenSystem.DoEvents()

    ' ObjectId.GetObject reads through the database's top transaction, so every entity read below
    ' depends on this one being open.
    Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
      ' Only the starting number is checked against existing point numbers; later numbers come
      ' from adding IntNum.
      Dim NumLst As List(Of Integer) = Points.GetNumbers()
      ' Check to see if the starting number exists.
      If NumLst.Contains(GenStrings.ToInteger(BegNum.Text)) = False Then


        '============================================================================================
        '============================================================================================
        ' create the list of unique points
        ' start with the locations of the existing points in the drawing
        Dim PntLst As List(Of Point3d) = New List(Of Point3d)

        ' if not duplicating points, put the locations 
        ' of the current points in the drawing to avoid duplication
        Dim ExtLst As List(Of Point3d) = New List(Of Point3d)
        ' Locations of all survey points already in the drawing; this list also grows as new
        ' points are accepted, so they are spaced against each other too.
        For Each SrvPt As SurveyPoint In Points.GetAll
          ExtLst.Add(SrvPt.Location)
        Next
        ' Minimum spacing; a value of zero or less turns the closeness test off.
        Dim DisDat As Double = GenStrings.ToDouble(DisDis.Text)

        ' If adding object points
        If PtsAlo.Checked = True Then
          ' The options are tested in order, so only one applies: vertices first, then end points,
          ' then extents centre, then spacing along the object when IntDis is above zero. If none
          ' applies, the object adds nothing.
          For Each Oid As ObjectId In OidLst
            Dim Ent As Entity = Oid.GetObject(OpenMode.ForRead)

            ' If selecting object vertices
            If PrcVtx.Checked = True Then
              ' Default PointParms, so the point set depends only on how SupExtEntity.Points
              ' treats each entity type.
              Dim ObjLst As List(Of Point3d) = SupExtEntity.Points(Ent, New PointParms)
              PntLst.AddRange(ObjLst.ToArray)

            ElseIf PrcEnd.Checked = True Then
              ' Only an entity that derives from Curve has StartPoint and EndPoint; the others
              ' (block inserts, points, 3D faces, multilines) give no end points.
              Dim Crv As Curve = TryCast(Ent, Curve)                                ' Cast entity as a curve type
              If Crv IsNot Nothing Then
                PntLst.Add(Crv.StartPoint)
                PntLst.Add(Crv.EndPoint)
              End If

            ElseIf PrcGeo.Checked = True Then
              ' One point per object at the centre of its bounding box, not on the object itself.
              PntLst.Add(SupExtExtents3d.Center(Ent.GeometricExtents))

              ' if using a defined length
            ElseIf GenStrings.ToDouble(IntDis.Text) > 0 Then
              ' TarSeg carries the target spacing and BalPts the balancing choice into
              ' SupExtEntity.Points.
              Dim TmpPrm As PointParms = New PointParms
              TmpPrm.TarSeg = GenStrings.ToDouble(IntDis.Text)
              TmpPrm.BalPts = BalPts.Checked
              Dim ObjLst As List(Of Point3d) = SupExtEntity.Points(Ent, TmpPrm)
              PntLst.AddRange(ObjLst.ToArray)
            End If
          Next
        End If

        ' add the intersection points
        If PtsInt.Checked = True Then
          ' Each unordered pair is visited twice (A with B and B with A), so each intersection is
          ' added twice; the purge below removes the copies.
          For Each Oid1 As ObjectId In OidLst
            For Each Oid2 As ObjectId In OidLst
              If Oid2.Equals(Oid1) = False Then
                Dim Ent1 As Entity = Oid1.GetObject(OpenMode.ForRead)
                Dim Ent2 As Entity = Oid2.GetObject(OpenMode.ForRead)
                If SupExtEntity.IsLinear(Ent1) = True AndAlso SupExtEntity.IsLinear(Ent2) = True Then
                  Dim IntLst As List(Of Point3d) = SupExtEntity.IntersectPoints(Ent1, Ent2)
                  PntLst.AddRange(IntLst.ToArray)
                End If
              End If
            Next
          Next
        End If

        ' Purge the duplicates
        SupExtEditor.SetStatus(SupExtEditor.ActEdt, "Purging Duplicates")
        GenSystem.DoEvents()
        ' Removes repeated candidates so that each location is tested and numbered once.
        SupExtPoint3d.PurgeDups(PntLst, True)
        SupExtEditor.SetStatus(SupExtEditor.ActEdt, "")


        '============================================================================================
        '============================================================================================
        '============================================================================================
        ' create the list of unique points
        ' start with the locations of the existing points in the drawing
        Dim FinLst As List(Of Point3d) = New List(Of Point3d)

        ' if not duplicating points
        If ExtLst.Count > 0 Then

          ' go thru the list of points
          For Each Loc As Point3d In PntLst

            ' if point not already a point in the drawing
            If ExtLst.Contains(Loc) = False Then

              ' A candidate is dropped if it lies closer than DisDat to any existing or already
              ' accepted point; with DisDat 1.0, a candidate 0.6 away is rejected.
              Dim TooClo As Boolean = False                                           ' check for too close

              ' if checking for points too close
              If DisDat > 0 Then
                For Each Pnt As Point3d In ExtLst
                  If ExtMath.Distance(Loc, Pnt, False) < DisDat Then TooClo = True : Exit For
                Next
              End If

              ' if not too close
              If TooClo = False Then
                FinLst.Add(Loc)
                ' Adding the accepted location here means later candidates are spaced against it
                ' as well.
                ExtLst.Add(Loc)
              End If
            End If
          Next

          ' if not checking for duplicates
        Else
          ' When the drawing holds no survey points, every purged candidate is used as is, with no
          ' spacing test.
          FinLst = PntLst
        End If

        '============================================================================================
        '============================================================================================

        Dim SrvLst As List(Of SurveyPoint) = New List(Of SurveyPoint)

        ' Numbers start at BegNum and step by IntNum; with 100 and 2 the points get 100, 102, 104.
        Dim PtsNum As Integer = GenStrings.ToInteger(BegNum.Text)
        Dim PntDat As String = PntDes.Text
        ' A trailing "+" turns on auto-increment and is removed from the description itself.
        Dim AutInc As Boolean = PntDes.Text.EndsWith("+")
        If AutInc = True Then PntDat = PntDat.Substring(0, PntDat.Length - 1)

        For Each Loc As Point3d In FinLst
          Dim SrvPt As SurveyPoint = New SurveyPoint
          SrvPt.Point = PtsNum.ToString
          SrvPt.Location = Loc

          ' A blank entry leaves the elevation unset. A numeric entry is used as a fixed
          ' elevation. Any other text is treated as a surface name, one of those listed on load,
          ' and sampled at the point.
          If GenStrings.IsValid(PntElv.Text) = True Then
            If IsNumeric(PntElv.Text) = True Then
              SrvPt.Elevation = CDbl(PntElv.Text)
            Else
              SrvPt.Elevation = Surfaces.ElevAtPoint(SrvPt.Location, PntElv.Text)
            End If
          End If
          SrvPt.RawDescription = PntDat
          SrvPt.FullDescription = PntDat
          SrvLst.Add(SrvPt)
          ' Advances after the point is added, so the first point gets BegNum exactly.
          PtsNum += GenStrings.ToInteger(IntNum.Text)

          If AutInc = True Then
            ' create a list of the description components
            Dim NamLst As List(Of String) = New List(Of String)(PntDat.Split(" "c))
            ' Only the last space-separated word changes; a one-word description stays the same
            ' for every point.
            If NamLst.Count > 1 Then
              Dim Tmp As String = NamLst.Item(NamLst.Count - 1)

              If IsNumeric(Tmp) = True Then
                ' Numeric suffix: "MH 5" becomes "MH 6"; with "6,7" excluded it becomes "MH 8".
                Do : Tmp = GenInteger.Add(GenStrings.ToInteger(Tmp), 1).ToString
                Loop Until ExcLst.Contains(Tmp) = False
                NamLst.Item(NamLst.Count - 1) = Tmp
              Else
                Dim TmpNum As GenInteger.IntegerPair
                ' A letter suffix is read as a spreadsheet column by appending a row number; the
                ' Item2 value is advanced and turned back into letters, repeating while the result
                ' is excluded.
                Do : TmpNum = GenExcelFunc.ExcelRowCol(Tmp & "99")
                  Tmp = GenExcelFunc.ColumnLetter(GenInteger.Add(TmpNum.Item2, 1).ToString)
                Loop Until ExcLst.Contains(Tmp) = False
                NamLst.Item(NamLst.Count - 1) = Tmp
              End If
            End If
            PntDat = GenStrings.Joined(NamLst, " ")
          End If
        Next

        ' Posting happens once with the whole list, into the group named in PntGrp.
        If SrvLst.Count > 0 Then
          SupExtEditor.SetStatus(SupExtEditor.ActEdt, "Posting Points")
          GenSystem.DoEvents()
          Points.Add(SrvLst, False, PntGrp.Text)
          SupExtEditor.SetStatus(SupExtEditor.ActEdt, "")
        Else
          SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> No Qualifying Points Found !!!", True)
          GenSystem.DoEvents()
        End If
      Else
        ' Nothing is created; the form stays open so the user can change the starting number.
        StrErr = "Specified Starting Point Exists"
      End If
      ' Committed on both paths; when the start number exists, no changes were made.
      Trans.Commit()
    End Using

    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Processing Specifications ... " & Now.Subtract(StrT).TotalSeconds.ToString("0.0000 Seconds"), True)
    GenSystem.DoEvents()

    ' The form closes only after a run without error.
    If GenStrings.IsValid(StrErr) = True Then
      MsgBox(StrErr, MsgBoxStyle.Exclamation, Text)
    Else
      Me.Close()
    End If

  End Sub
  ' *************************************************************************************
  ' procedure to handle response when form is cancelled
  ' *************************************************************************************
  Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
    Me.Close()
  End Sub
  ' *************************************************************************************
  ' procedure to run the form
  ' *************************************************************************************
  Private Sub ObjSel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ObjSel.Click
    ' Hidden so the user can pick in the drawing; it is shown again below whatever the prompt
    ' result.
    SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
    SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Objects ...")

    '///------------------------------------------------------------------------------
    '/// Create a Selection Filter
    '///------------------------------------------------------------------------------
    Dim Fil As List(Of TypedValue) = New List(Of TypedValue)
    ' Limits the pick to these DXF entity names, which match the types the point options handle.
    Fil.Add(New TypedValue(CInt(DxfCode.Start), "3DFACE,AECC_FEATURE_LINE,AECC_PARCEL_SEGMENT,ARC,INSERT,LINE,LWPOLYLINE,MLINE,POINT,POLYLINE,SPLINE"))
    ' select the objects
    Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter(Fil.ToArray))
    ' fill the list with the results
    If SelRes.Status = PromptStatus.OK Then
      ' Replaces, not appends to, any earlier selection. A cancelled prompt keeps the old list and
      ' the Accept state unchanged.
      OidLst = New List(Of ObjectId)(SelRes.Value.GetObjectIds())
      ObjRes.Text = "(" & Format(OidLst.Count, "") & ") Objects Selected"
      Accept.Enabled = True
    End If
    SupExtEditor.FormShow(SupExtEditor.ActEdt, Me, False)
    Accept.Focus()
  End Sub
  ' *************************************************************************************
  ' procedure to handle the closing of the form
  ' *************************************************************************************
  Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    ' Saves the option settings so the next load restores them; the start number, elevation source
    ' and group are not among them.
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "PtsAlo", PtsAlo.Checked)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "PrcEnd", PrcEnd.Checked)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "PrcVtx", PrcVtx.Checked)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "PrcGeo", PrcGeo.Checked)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "PntDes", PntDes.Text)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "DesExc", DesExc.Text)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntDis", IntDis.Text)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "DisDis", DisDis.Text)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntNum", IntNum.Text)
    GenRegistry.RegPutValue("TaltaZa", ObjKey, "BalPts", BalPts.Checked)
  End Sub

  Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    ' Switches the form to dark colours when the editor uses a dark theme.
    If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)

    '// ===========================================================================================
    '//-- Set the form Text to the Assembly...
    If Debugger.IsAttached = False Then Text = "TaltaZa " & Text

    '// ===========================================================================================
    '//-- Load defaults
    PtsAlo.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PtsAlo", True))
    PrcVtx.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PrcVtx", True))
    PrcEnd.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PrcEnd", False))
    PrcGeo.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PrcGeo", False))

    ' The defaults apply the first time, before any values have been saved: 10.0 spacing, 1.0
    ' minimum distance, step of 1.
    PntDes.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PntDes", ""))
    DesExc.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "DesExc", ""))
    IntDis.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IntDis", "10.0"))
    DisDis.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "DisDis", "1.0"))
    IntNum.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "IntNum", "1"))
    BalPts.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "BalPts", True))

    Using Trans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
      ' Reading points and surfaces needs an open transaction. The starting number is set to the
      ' next free number.
      BegNum.Text = Points.GetNext.ToString
      PntElv.Items.AddRange(SupGenDictionary.KeyArray(Surfaces.GetNameDict))
      Dim GrpLst As List(Of String) = Points.GroupNames
      ' Selects the first group so that posting has a target whenever groups exist.
      If GrpLst.Count > 0 Then PntGrp.Items.AddRange(GrpLst.ToArray) : PntGrp.Text = CStr(PntGrp.Items.Item(0))
      Trans.Commit()
    End Using

    ' Disable the accept button
    Accept.Enabled = False

  End Sub

  ''' <summary>
  ''' Handles both point-source options. The vertex, end, centre and spacing controls are enabled
  ''' only when object points are on.
  ''' </summary>
  Private Sub PtsOpt_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PtsInt.CheckedChanged, PtsAlo.CheckedChanged
    PrcVtx.Enabled = PtsAlo.Checked
    PrcEnd.Enabled = PtsAlo.Checked
    PrcGeo.Enabled = PtsAlo.Checked
    IntDis.Enabled = PtsAlo.Checked
    IntLbl.Enabled = PtsAlo.Checked
  End Sub

  Private Sub ShoHlp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ShoHlp.Click
    ' Opens help at the topic keyed by ObjKey.
    SupExtEditor.ShowHelp(SupExtEditor.ActEdt, ObjKey)
  End Sub

End Class
