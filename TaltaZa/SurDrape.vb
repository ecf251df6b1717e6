' Drapes selected drawing objects onto a chosen surface. SelObj_Click fills OidLst, and
' Accept_Click later reads it inside one transaction. For each object, Accept_Click takes either
' the object's own points or points resampled along its flattened shape, gives each point the
' surface elevation, and optionally adjusts those heights. Option controls are restored from the
' registry under ObjKey on load and saved back on closing. The two CheckedChanged handlers keep
' the point-source and height options from conflicting.
Imports System.IO
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports BrxApp = Bricscad.ApplicationServices.Application
Imports BrxEdt = Bricscad.EditorInput.Editor

Partial Public Class SurDrape

#Region " Class Members "

    ''' <summary>
    ''' Object ids from the last successful selection; each new selection replaces the whole list.
    ''' </summary>
    Dim OidLst As New List(Of ObjectId)
    ''' <summary>
    ''' Registry subkey for the saved options, also passed as the help topic key.
    ''' </summary>
    Dim ObjKey As String = "SurDrpObj"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim StaTim As Date = Now
        Dim StaPnt As New Point3d

        Dim TotOnt As Integer
        Dim OldPrg As Integer
        Dim NewOidLst As New List(Of ObjectId)
        Dim TotCnt As Integer = OidLst.Count
        Dim IntVal As Double = Math.Abs(Val(Me.IntVal.Text))

        ProgressInit(ActEdt, "Processing: ", 100)
        EchoString(ActEdt, "DS> Draping Objects ... ", False)
        GenSystem.DoEvents()
        Using Acttrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each CurOid As ObjectId In OidLst
                Dim CurPntCnt As Integer = 0
                Dim CurPntLst As New List(Of Point3d)
                Dim CurEnt As Entity = CurOid.GetObject(OpenMode.ForWrite)
                ' Vertex mode: CurPntCnt equals the list size, so the test further down always
                ' updates the object in place.
                If IntVtx.Checked Then
                    CurPntLst = GetPoints(CurEnt.ObjectId)
                    CurPntCnt = CurPntLst.Count
                ElseIf IntSpc.Checked Then
                    ' Interval mode: CurPntCnt is the flattened curve's default point count, while
                    ' the list holds the points resampled at the typed interval; when the two
                    ' counts differ, the object is replaced further down.
                    Dim CurCrv As Curve = CurEnt
                    CurCrv = SupExtCurve.Flattened(CurCrv)
                    CurPntCnt = SupExtCurve.Points(CurCrv, New PointParms).Count
                    CurPntLst = SupExtCurve.Points(CurCrv, New PointParms(ToDouble(Me.IntVal.Text)))
                End If
                Dim OutPntLst As New List(Of Point3d)(CurPntLst.Count)
                For Each CurPnt As Point3d In CurPntLst
                    Dim CurZed As Double = Surfaces.ElevAtPoint(CurPnt, SurNam.Text)
                    ' Elevations not above -9999 count as off the surface, so the point keeps its
                    ' original height; a point at Z=5 outside the surface stays at Z=5.
                    If CurZed > -9999 Then
                        OutPntLst.Add(New Point3d(CurPnt.X, CurPnt.Y, CurZed))
                    Else
                        OutPntLst.Add(CurPnt)
                    End If
                Next

                Dim NewPnt As New Point3d

                ' Points are paired by index with CurPntLst, which the loop above keeps in the
                ' same order and length; with VerNon checked the surface heights are left as they
                ' are.
                If VerExi.Checked Then
                    For ItmPnt As Integer = 0 To OutPntLst.Count - 1
                        NewPnt = OutPntLst.Item(ItmPnt)
                        SetElevRelative(NewPnt, CurPntLst.Item(ItmPnt).Z)
                        OutPntLst.Item(ItmPnt) = NewPnt
                    Next
                ElseIf VerCon.Checked Then
                    For ItmPnt As Integer = 0 To OutPntLst.Count - 1
                        NewPnt = OutPntLst.Item(ItmPnt)
                        SetElevRelative(NewPnt, ToDouble(VerOfs.Text))
                        OutPntLst.Item(ItmPnt) = NewPnt
                    Next
                End If

                ' A matching count lets the points be written back into the existing entity;
                ' otherwise a new 3D polyline is built in model space with the source's properties
                ' and closed state, and the source is erased.
                If OutPntLst.Count = CurPntCnt Then
                    SetPoints(CurEnt.ObjectId, OutPntLst, 1)
                Else
                    Dim NewBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
                    Using RepPly As New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(OutPntLst), SupExtEntity.IsClosed(CurEnt))
                        RepPly.SetDatabaseDefaults()
                        RepPly.SetPropertiesFrom(CurEnt)
                        NewBtr.AppendEntity(RepPly)
                        Acttrn.AddNewlyCreatedDBObject(RepPly, True)
                        NewOidLst.Add(RepPly.ObjectId)
                    End Using
                    ObjectErase(ActDbs, CurOid)
                End If

                TotOnt = TotOnt + 1
                ' Whole percent of objects done; with 8 objects, after 3 it is 37.5, which rounds
                ' to 38. The screen and progress bar refresh only when this value changes.
                Dim CurPrg As Integer = (TotOnt / TotCnt) * 100
                If CurPrg <> OldPrg Then
                    ActEdt.UpdateScreen()
                    ProgressBump(ActEdt)
                    OldPrg = CurPrg
                    GenSystem.DoEvents()
                End If
            Next
            ProgressStop(ActEdt)
            ' Changes made through Acttrn are committed only after every selected object has been
            ' processed.
            Acttrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Draping Objects ... " & Now.Subtract(StaTim).TotalSeconds.ToString("0.0000 Seconds"), True)
        GenSystem.DoEvents()
        ' Closing raises FormClosing, which saves the current options.
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        ' Leaves the drawing unchanged, but FormClosing still saves the options.
        Me.Close()
    End Sub

    Private Sub IntPik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntPik.Click
        ' Zero and negative distances are refused; if the prompt is cancelled, the interval text
        ' is left unchanged.
        Dim IntOpt As New Bricscad.EditorInput.PromptDistanceOptions(vbCrLf & "DS> Interval:")
        IntOpt.AllowZero = False
        IntOpt.AllowNegative = False
        Dim Intres As Bricscad.EditorInput.PromptDoubleResult = ActEdt.GetDistance(IntOpt)
        If Intres.Status = Bricscad.EditorInput.PromptStatus.OK Then
            IntVal.Text = Intres.Value.ToString("n2")
        End If
    End Sub

    ''' <summary>
    ''' These values are read back with defaults in MainForm_Load; the offset text and surface name
    ''' are not stored.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVtx", IntVtx.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntSpc", IntSpc.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "VerNon", VerNon.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "VerCon", VerCon.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "VerExi", VerExi.Checked)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        IntVtx.Checked = RegGetValue("TaltaZa", ObjKey, "IntVtx", True)
        ' Defaults for first use: vertex mode, a 25.0 interval and no height adjustment.
        IntSpc.Checked = RegGetValue("TaltaZa", ObjKey, "IntSpc", False)
        IntVal.Text = RegGetValue("TaltaZa", ObjKey, "IntVal", "25.0")
        VerNon.Checked = RegGetValue("TaltaZa", ObjKey, "VerNon", True)
        VerCon.Checked = RegGetValue("TaltaZa", ObjKey, "VerCon", False)
        VerExi.Checked = RegGetValue("TaltaZa", ObjKey, "VerExi", False)

        Using Acttrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The first surface is selected, unless one is named like the drawing file; for a
            ' drawing "Site01.dwg", a surface "Site01" is chosen.
            SurNam.Items.AddRange(KeyArray(Surfaces.GetNameDict))
            If SurNam.Items.Count > 0 Then
                SurNam.Text = SurNam.Items.Item(0)
                Dim StrCur As String = System.IO.Path.GetFileNameWithoutExtension(ActDbs.Filename)
                If SurNam.Items.Contains(StrCur) Then SurNam.Text = StrCur
            Else
                ' With no surfaces Accept starts disabled; a successful selection in SelObj_Click
                ' enables it again.
                Me.Accept.Enabled = False
            End If
        End Using

    End Sub

    Private Sub SelObj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelObj.Click
        ' The form is hidden while objects are picked in the drawing and shown again whatever the
        ' prompt returns.
        FormHide(ActEdt, Me, False)

        Dim FltLst As New List(Of TypedValue)
        ' Limits the selection to the entity types listed in ValidTypes.
        FltLst.Add(New TypedValue(DxfCode.Start, ValidTypes))
        Dim SelFlt As New Bricscad.EditorInput.SelectionFilter(FltLst.ToArray)
        Dim SelRes = ActEdt.GetSelection(SelFlt)

        If SelRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            OidLst = New List(Of ObjectId)(SelRes.Value.GetObjectIds)
            ResStr.Text = "(" & OidLst.Count.ToString & ") Objects"
            Me.Accept.Enabled = True
        End If

        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub ShoHlp_Click(ByVal Sender As Object, ByVal Click As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt, ObjKey)
    End Sub

    Private Sub IntOpt_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles IntVtx.CheckedChanged, IntSpc.CheckedChanged
        ' The interval box and pick button are usable only in interval mode.
        IntVal.Enabled = IntSpc.Checked
        IntPik.Enabled = IntSpc.Checked
        ' Resampled points come from the flattened object and have no heights of their own, so
        ' keeping the existing heights is switched off.
        If IntSpc.Checked And VerExi.Checked Then VerNon.Checked = True
    End Sub

    Private Sub VerOpt_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles VerNon.CheckedChanged, VerCon.CheckedChanged, VerExi.CheckedChanged
        ' The offset box is usable only for a constant offset; choosing existing heights forces
        ' vertex mode, so together with IntOpt_Changed, IntSpc and VerExi are never left checked
        ' together.
        VerOfs.Enabled = VerCon.Checked
        If VerExi.Checked Then IntVtx.Checked = True
    End Sub

#End Region ' AutoCAD Procedures

End Class
