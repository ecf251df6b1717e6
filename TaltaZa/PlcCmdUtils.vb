' Two interactive commands and two helpers for contour polylines. ContourGroup asks for an action
' keyword, then adds, highlights, lists, reports, zooms to or erases named groups whose dictionary
' keys carry a "DSCG_" prefix; each database step runs in its own transaction. SetElevations loops
' on a point prompt where keywords change the direction, interval and layer names until two points
' are picked. The polylines crossed by that fence then get stepped elevations, and any elevation
' that is a multiple of five intervals goes to the major layer. ContourSelect and OnInterval are
' standalone helpers.
Imports System.Windows.Forms
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Public Module PlcCmdUtils
  Public Sub ContourGroup()
    SetCommandHelp(ActEdt, "")
    Dim skey As String = "PlcGrpCmd"
    Dim opt1 As New PromptPointOptions(vbCrLf & "DS> Option")
    opt1.Keywords.Add("Add")
    opt1.Keywords.Add("Highlight")
    opt1.Keywords.Add("List")
    opt1.Keywords.Add("Report")
    opt1.Keywords.Add("Ungroup")
    opt1.Keywords.Add("Zoom")
    ' The default keyword is the last action chosen, read back from the PriOpt setting; "Add" is
    ' the default on first use.
    opt1.Keywords.Default = RegGetValue("TaltaZa", skey, "PriOpt", "Add")
    opt1.AllowNone = True
    Dim res1 As PromptPointResult = ActEdt.GetPoint(opt1)
    ' Only a keyword result is handled, so pressing Enter or picking a point falls through and the
    ' command ends without doing anything.
    Select Case res1.Status
      Case PromptStatus.Keyword
        ' The choice is saved before the sub-prompt runs, so it becomes the next default even if
        ' that sub-prompt is cancelled.
        RegPutValue("TaltaZa", skey, "PriOpt", res1.StringResult)
        Select Case res1.StringResult
          Case "Add"
            Dim opt2 As New PromptStringOptions(vbCrLf & "DS> Group Name:")
            Dim res2 As PromptResult = ActEdt.GetString(opt2)
            If res2.Status = PromptStatus.OK Then
              ' Only lightweight polylines can be selected, so members added here are Polyline
              ' objects, which Report and Zoom depend on when they cast each member.
              Dim sfil() As TypedValue = {New TypedValue(DxfCode.Start, "LWPOLYLINE")}
              Dim opt3 As New SelectionFilter(sfil)
              Dim res3 As PromptSelectionResult = ActEdt.GetSelection(opt3)
              If res3.Status = PromptStatus.OK Then
                ' The user's name is prefixed so these groups can be told apart from other groups
                ' in the drawing; List removes the prefix again for display.
                Dim scheck As String = "DSCG_" & res2.StringResult
                Using tran As Transaction = ActDbs.TransactionManager.StartTransaction
                  Dim odic As DBDictionary = ActDbs.GroupDictionaryId.GetObject(OpenMode.ForWrite)
                  ' If a group with that key already exists, nothing is added and the selection is
                  ' dropped, but the transaction still commits.
                  If Not Includes(odic, scheck) Then
                    Using ogrp As New Group("Added: " & Now.ToString, True)
                      ' The group is stored in the group dictionary and registered with the
                      ' transaction before entities are appended, because a group must be
                      ' database-resident before it can take members.
                      odic.SetAt(scheck, ogrp)
                      tran.AddNewlyCreatedDBObject(ogrp, True)
                      AddObjectIds(ogrp, res3.Value.GetObjectIds)
                    End Using
                  End If
                  tran.Commit()
                End Using
              End If
            End If
          Case "Highlight"
            Dim opt2 As New PromptStringOptions(vbCrLf & "DS> Group Name:")
            Dim res2 As PromptResult = ActEdt.GetString(opt2)
            If res2.Status = PromptStatus.OK Then
              Dim scheck As String = "DSCG_" & res2.StringResult
              Using tran As Transaction = ActDbs.TransactionManager.StartTransaction
                ' Highlight, Report, Zoom and Ungroup first check the prefixed name against
                ' GroupList, so an unknown name does nothing.
                If GroupList("").Contains(scheck, True) Then
                  Dim ogrp As Group = GroupByName(scheck)
                  ogrp.SetHighlight(True)
                End If
                tran.Commit()
              End Using
            End If
          Case "List"
            Using tran As Transaction = ActDbs.TransactionManager.StartTransaction
              Dim lst As List(Of String) = GroupList("")
              Using dgv As New DataGridView
                dgv.Tag = "Contour Groups"
                dgv.AllowUserToAddRows = False
                dgv.RowHeadersVisible = False
                dgv.Columns.Add("COL000", "Name")
                dgv.Columns.Add("COL001", "Count")
                For Each scheck As String In lst
                  ' Only prefixed groups are listed, and Substring(5) drops the five-character
                  ' prefix, so "DSCG_Site" is shown as "Site".
                  If scheck.StartsWith("DSCG_") Then
                    Dim ogrp As Group = GroupByName(scheck)
                    Dim icnt As Integer = ogrp.NumEntities
                    dgv.Rows.Add(scheck.Substring(5), icnt)
                  End If
                Next
                dgv.Sort(0, "A")
                PromptOutput(dgv)
              End Using
              tran.Commit()
            End Using
          Case "Report"
            Dim opt2 As New PromptStringOptions(vbCrLf & "DS> Group Name:")
            Dim res2 As PromptResult = ActEdt.GetString(opt2)
            If res2.Status = PromptStatus.OK Then
              Dim scheck As String = "DSCG_" & res2.StringResult
              Using tran As Transaction = ActDbs.TransactionManager.StartTransaction
                If GroupList("").Contains(scheck, True) Then
                  Using dgv As New DataGridView
                    dgv.Tag = res2.StringResult
                    dgv.AllowUserToAddRows = False
                    dgv.RowHeadersVisible = False
                    dgv.Columns.Add("COL000", "Handle")
                    dgv.Columns.Add("COL001", "Elevation")
                    dgv.Columns(1).DefaultCellStyle.Format = "0.00"
                    dgv.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    dgv.Columns.Add("COL002", "Area")
                    dgv.Columns(2).DefaultCellStyle.Format = "0.0000"
                    dgv.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    Dim oGrp As Group = GroupByName(scheck)
                    Dim oids As New List(Of ObjectId)(oGrp.GetAllEntityIds)
                    For Each id As ObjectId In oids
                      ' The cast assumes every member is a lightweight polyline, as the Add option
                      ' ensures.
                      Dim pllin As Polyline = id.GetObject(OpenMode.ForRead)
                      ' The handle is written in hexadecimal, so a handle value of 255 is shown as
                      ' "FF".
                      dgv.Rows.Add(id.Handle.Value.ToString("X"), pllin.Elevation, pllin.Area)
                    Next
                    ' Rows are ordered on the Elevation column.
                    dgv.Sort(1, "D")
                    PromptOutput(dgv)
                  End Using
                End If
                tran.Commit()
              End Using
            End If
          Case "Zoom"
            Dim opt2 As New PromptStringOptions(vbCrLf & "DS> Group Name:")
            Dim res2 As PromptResult = ActEdt.GetString(opt2)
            If res2.Status = PromptStatus.OK Then
              Dim scheck As String = "DSCG_" & res2.StringResult
              Using tran As Transaction = ActDbs.TransactionManager.StartTransaction
                If GroupList("").Contains(scheck, True) Then
                  ' The extents start empty and grow with each member; IsValid is false when
                  ' nothing was added, so an empty group causes no zoom.
                  Dim ext As New Extents3d
                  Dim oGrp As Group = GroupByName(scheck)
                  Dim oids As New List(Of ObjectId)(oGrp.GetAllEntityIds)
                  For Each id As ObjectId In oids
                    Dim pllin As Polyline = id.GetObject(OpenMode.ForRead)
                    ext.AddExtents(pllin.GeometricExtents)
                  Next
                  If ext.IsValid Then
                    ActEdt.ZoomWindow(ext.MinPoint, ext.MaxPoint, 0.05F)
                  End If
                End If
                tran.Commit()
              End Using
            End If
          Case "Ungroup"
            Dim opt2 As New PromptStringOptions(vbCrLf & "DS> Group Name:")
            Dim res2 As PromptResult = ActEdt.GetString(opt2)
            If res2.Status = PromptStatus.OK Then
              Dim scheck As String = "DSCG_" & res2.StringResult
              Using tran As Transaction = ActDbs.TransactionManager.StartTransaction
                If GroupList("").Contains(scheck, True) Then
                  Dim oGrp As Group = GroupByName(scheck)
                  ' Only the group object is erased; its polylines stay in the drawing.
                  oGrp.Erase()
                End If
                tran.Commit()
              End Using
            End If
        End Select
    End Select
  End Sub

  Public Sub SetElevations()
    SetCommandHelp(ActEdt, "")
    ' Direction, interval and both layer names start from saved settings. They are saved again
    ' only after a completed two-point run, so changes made with keywords and then cancelled are
    ' lost, and the Text option never saves them.
    Dim skey As String = "PlcSetElv" : Dim sdir As String = RegGetValue("TaltaZa", skey, "PrcDir", "Up")
    Dim dint As Double = RegGetValue("TaltaZa", skey, "PrcInt", 2.0)
    Dim slmaj As String = RegGetValue("TaltaZa", skey, "LayMaj", "CONTMAJ")
    Dim slmin As String = RegGetValue("TaltaZa", skey, "LayMin", "CONTMIN")
    Dim lstop As Boolean = False
    Do While Not lstop
      With ActEdt
        ' The current settings are echoed on every pass, so the effect of each keyword is visible
        ' before the next prompt.
        .EchoString(String.Format("DS> Direction:{0}, Interval:{1}, Major:{2}, Minor:{3}", sdir, dint.ToString("0.00"), slmaj, slmin), True)
      End With
      Dim opt1 As New PromptPointOptions(vbCrLf & "DS> Pick 1st Point or")
      opt1.Keywords.Add("Direction")
      opt1.Keywords.Add("Interval")
      opt1.Keywords.Add("Layers")
      opt1.Keywords.Add("Text")
      Dim res1 As PromptPointResult = ActEdt.GetPoint(opt1)
      Select Case res1.Status
        Case PromptStatus.Keyword
          Select Case res1.StringResult
            Case "Direction"
              sdir = IIf(sdir = "Up", "Down", "Up")
            Case "Interval"
              Dim opt2 As New PromptDoubleOptions(vbCrLf & "DS> Contour Interval:")
              opt2.AllowNone = True
              opt2.DefaultValue = dint
              Dim res2 As PromptDoubleResult = ActEdt.GetDouble(opt2)
              ' Only an OK result replaces the interval; any other status ends the command.
              If res2.Status = PromptStatus.OK Then
                dint = res2.Value
              Else
                lstop = True
              End If
            Case "Layers"
              ' The stop flag is set first and cleared only when both layer prompts succeed, so
              ' cancelling either prompt ends the command and keeps the old names.
              lstop = True
              Dim opt2 As New PromptStringOptions(vbCrLf & "DS> Major Contour Layer:")
              opt2.DefaultValue = slmaj
              Dim res2 As PromptResult = ActEdt.GetString(opt2)
              If res2.Status = PromptStatus.OK Then
                Dim opt3 As New PromptStringOptions(vbCrLf & "DS> Minor Contour Layer:")
                opt3.DefaultValue = slmin
                Dim res3 As PromptResult = ActEdt.GetString(opt3)
                If res3.Status = PromptStatus.OK Then
                  slmaj = res2.StringResult
                  slmin = res3.StringResult
                  lstop = False
                End If
              End If
            Case "Text"
              Dim sfil() As TypedValue = {New TypedValue(DxfCode.Start, "ATTDEF,DIMENSION,INSERT,LEADER,MULTILEADER,MTEXT,TEXT,TOLERANCE")}
              Dim opt2 As New SelectionFilter(sfil)
              Dim res2 As PromptSelectionResult = ActEdt.GetSelection(opt2)
              If res2.Status = PromptStatus.OK Then
                Using tran As Transaction = ActDbs.TransactionManager.StartTransaction
                  For Each id As ObjectId In res2.Value.GetObjectIds
                    Dim oEnt As Entity = id.GetObject(OpenMode.ForRead)
                    If HasText(oEnt) Then
                      ' The entity's text is converted to a number and used as the elevation for
                      ' every polyline the fence crosses.
                      Dim scomp As String = GetText(oEnt, False)
                      Dim ext As Extents3d = oEnt.GeometricExtents
                      Dim pels As List(Of Point3d) = ext.Points3D
                      Dim delv As Double = scomp.ToDouble
                      Dim minv As Double = dint * 5.0
                      Dim sfil3() As TypedValue = {New TypedValue(DxfCode.Start, "LWPOLYLINE")}
                      Dim opt3 As New SelectionFilter(sfil3)
                      ' The fence runs between the first and third points of the text's extents,
                      ' so only polylines crossing that line are changed.
                      Dim fence As New List(Of Point3d)(New Point3d() {pels(0), pels(2)})
                      Dim res3 As PromptSelectionResult = ActEdt.SelectFence(fence.ToCollection, opt3)
                      If res3.Status = PromptStatus.OK Then
                        For Each osel As SelectedObject In res3.Value
                          Dim oEntx As Entity = osel.ObjectId.GetObject(OpenMode.ForWrite)
                          ' Decimal arithmetic keeps the remainder exact, and the zero check
                          ' guards against Decimal division by zero. With interval 0.5, minv is
                          ' 2.5; text "12.5" gives remainder 0 and the major layer, while "13"
                          ' gives 0.5 and the minor layer.
                          oEntx.LayerId = LayerAdd(ActDbs, IIf(minv <> 0.0 AndAlso CDec(delv) Mod CDec(minv) = 0D, slmaj, slmin), -1)
                          SupExtEntity.SetElevation(oEntx, delv)
                        Next
                      End If
                    End If
                  Next
                  tran.Commit()
                End Using
              End If
          End Select
        Case PromptStatus.OK
          ' A point pick makes this the last pass: the command ends whether or not the later
          ' prompts succeed.
          lstop = True
          Dim opt2 As New PromptPointOptions(vbCrLf & "DS> Pick 2nd Point: ")
          opt2.UseBasePoint = True
          opt2.BasePoint = res1.Value
          Dim res2 As PromptPointResult = ActEdt.GetPoint(opt2)
          If res2.Status = PromptStatus.OK Then
            Dim opt3 As New PromptDoubleOptions(vbCrLf & "DS> First Elevation:")
            Dim res3 As PromptDoubleResult = ActEdt.GetDouble(opt3)
            If res3.Status = PromptStatus.OK Then
              RegPutValue("TaltaZa", skey, "PrcDir", sdir)
              RegPutValue("TaltaZa", skey, "PrcInt", dint)
              RegPutValue("TaltaZa", skey, "LayMaj", slmaj)
              RegPutValue("TaltaZa", skey, "LayMin", slmin)
              ' Major contours come every five intervals; with interval 2 that is every 10 units.
              Dim delm As Double = dint * 5
              Dim delv As Double = res3.Value
              Dim dpnt As New Dictionary(Of Point3d, ObjectId)
              Using tran As Transaction = ActDbs.TransactionManager.StartTransaction
                ' Polylines crossed by the line between the two picked points are collected with
                ' their crossing points; elevations are assigned in the order the dictionary
                ' returns them.
                dpnt = ActEdt.FencePoints(res1.Value, res2.Value, "LWPOLYLINE")
                If dpnt.Count > 0 Then
                  For Each kvp As KeyValuePair(Of Point3d, ObjectId) In dpnt
                    Dim opllin As Polyline = kvp.Value.GetObject(OpenMode.ForWrite)
                    ' With first elevation 100, interval 2 and direction Up, the polylines get
                    ' 100, 102, 104 and so on; 100 and 110 go to the major layer and the others to
                    ' the minor layer.
                    opllin.LayerId = LayerAdd(ActDbs, IIf(delm <> 0.0 AndAlso CDec(delv) Mod CDec(delm) = 0D, slmaj, slmin), -1)
                    ' Colour index 256 is ByLayer, so each polyline takes the colour of the layer
                    ' just assigned.
                    opllin.ColorIndex = 256
                    opllin.Elevation = delv
                    ' Only the first letter is tested, so any direction value not starting with
                    ' "U" steps downward.
                    If sdir.StartsWith("U") Then
                      delv += dint
                    Else
                      delv -= dint
                    End If
                  Next
                End If
                tran.Commit()
              End Using
            End If
          End If
        ' Cancel, Enter or any other status ends the loop.
        Case Else
          lstop = True
      End Select
    Loop
  End Sub

  ''' <summary>
  ''' Selection of contour polylines for the contour dialogs: the dialog steps aside while the
  ''' user selects and comes back after; an empty list when the selection is cancelled.
  ''' </summary>
  Public Function ContourSelect(CurFrm As Form) As List(Of ObjectId)
    ' The form is hidden before the selection prompt so the user can pick in the drawing.
    SupExtEditor.FormHide(ActEdt, CurFrm, False)
    ActEdt.WriteMessage(vbLf & "DS> Select Contours ...")
    Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "LWPOLYLINE")}))
    ' The form is shown again before the status check, so it comes back on cancel as well.
    SupExtEditor.FormShow(ActEdt, CurFrm, False)
    If SelRes.Status <> PromptStatus.OK Then Return New List(Of ObjectId)
    Return New List(Of ObjectId)(SelRes.Value.GetObjectIds)
  End Function

  ''' <summary>True when an elevation is a whole multiple of an interval (an index contour)</summary>
  Public Function OnInterval(ElvVal As Double, IntVal As Double) As Boolean
    ' A zero or negative interval returns False and avoids dividing by zero.
    If IntVal <= 0 Then Return False
    ' The ratio must be within 0.000001 of a whole number: 10/2.5 = 4 gives True, and 10.1/2.5 =
    ' 4.04 gives False. Negative elevations work the same way, because -10/2.5 = -4.
    Return Math.Abs(ElvVal / IntVal - Math.Round(ElvVal / IntVal)) < 0.000001
  End Function

End Module
