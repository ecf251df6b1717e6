' Searches for coordinate systems around a drawing point, lists them in a grid, and lets the user
' assign one to the drawing or export the point as KML. PrcDat_Click fills ResGrd from
' FindEnclosed and can narrow the list by a Like pattern and by the distance to a
' latitude/longitude transformed into each projected system. Accept_Click, the row preview in
' ResGrd_RowEnter and the toolbar exports all read the grid rows it writes, with the system name
' in column 0. IsInit stays True during Load and while the grid is refilled, so RowEnter does
' nothing then. Settings go to the registry in FormClosing and come back in Load, and Activated
' fills latitude and longitude from tagged clipboard text.
Imports System.IO

Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports DotNetSupp.GenConvert
Imports DotNetSupp.GenDataGrid
Imports DotNetSupp.GenForms
Imports DotNetSupp.GenRegistry
Imports DotNetSupp.GenStrings
Imports DotNetSupp.GenSystem


Public Class PrjFindSystem
    ''' <summary>
    ''' Starts True because RowEnter can fire while the form loads, and the preview must not run
    ''' until Load has finished.
    ''' </summary>
    Private IsInit As Boolean = True
    Private ObjKey As String = "PrjFndSys"
    ''' <summary>
    ''' Unit value read once in Load and cast to UnitsValue when it is passed to FindEnclosed.
    ''' </summary>
    Private DwgUni As Integer = 0
    ''' <summary>
    ''' Temporary KML file used by the row preview; it is overwritten for each row entered and
    ''' deleted when the form closes.
    ''' </summary>
    Private FilNam As String = Path.GetTempPath & "\TEMPFILE.KML"
    '
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Acts only when exactly one row is selected, and reads the system name from column 0 of
        ' the current row. DwgCodeSet runs inside a committed transaction.
        If ResGrd.SelectedRows.Count = 1 Then
            Dim ObjSid As String = ResGrd(0, ResGrd.CurrentCell.RowIndex).Value
            Using ObjTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Call DwgCodeSet(ObjSid)
                ObjTrn.Commit()
            End Using
            Call EchoString(ActEdt, "DS> [" & ObjSid & "] Current System " & "Assigned", True)
        End If
    End Sub

    Private Sub MainForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Activated fires each time the form regains focus, so copying text that has latitude and
        ' longitude tags elsewhere and then returning here fills the fields.
        If Clipboard.ContainsText Then
            Dim ClpBrdTxt As String = Clipboard.GetText
            Dim LatTmp As Boolean = False
            Dim LonTmp As Boolean = False
            '
            Dim LatBeg As String = "<latitude>"
            Dim LatEnd As String = LatBeg.Replace("<", "</")
            Dim LonBeg As String = "<longitude>"
            Dim LonEnd As String = LonBeg.Replace("<", "</")
            '
            If ClpBrdTxt.Contains(LatBeg) AndAlso ClpBrdTxt.Contains(LonBeg) Then
                ' The text is split on carriage returns only, and the Trim below removes any line
                ' feed or indentation left on each piece.
                Dim LinAry As List(Of String) = New List(Of String)(ClpBrdTxt.Split(Chr(13)))
                For Each Lines As String In LinAry
                    Lines = Lines.Trim
                    ' A line must be exactly one tag pair: "<latitude>45.5</latitude>" gives
                    ' "45.5", while a line holding both tags or other text is ignored.
                    If Lines.StartsWith(LatBeg) AndAlso Lines.EndsWith(LatEnd) Then
                        FndLat.Text = Lines.Replace(LatBeg, "").Replace(LatEnd, "")
                        LatTmp = True
                    ElseIf Lines.StartsWith(LonBeg) AndAlso Lines.EndsWith(LonEnd) Then
                        FndLon.Text = Lines.Replace(LonBeg, "").Replace(LonEnd, "")
                        LonTmp = True
                    End If
                    ' The loop stops as soon as both values are found, so any later pairs in the
                    ' text are ignored.
                    If LatTmp Then
                        If LonTmp Then
                            ' Unchecking and then checking fires CheckedChanged even when the box
                            ' was already on, so the latitude, longitude and distance fields are
                            ' shown.
                            TogLlc.Checked = False
                            TogLlc.Checked = True
                            '
                            Exit Sub
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) _
        Handles Me.FormClosing
        ' Saved under the same key and names that Load reads back.
        Call RegPutValue("TaltaZa", ObjKey, "FndDis", FndDis.Text)
        Call RegPutValue("TaltaZa", ObjKey, "RowSho", RowSho.Checked)
        Call RegPutValue("TaltaZa", ObjKey, "TogFlt", TogFlt.Checked)
        Call RegPutValue("TaltaZa", ObjKey, "TogLlc", TogLlc.Checked)
        '
        Call System.IO.File.Delete(FilNam)
        Call DrawClear(ActEdt)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Call Close()
        End If
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call SetDark(Me, (DarkTheme(ActEdt)))
        If Not Debugger.IsAttached Then
            Text = "TaltaZa " & Text
        End If
        ' When no stored value exists, the search distance defaults to 25 and all three toggles
        ' default to off.
        FndDis.Text = RegGetValue("TaltaZa", ObjKey, "FndDis", CStr(25.0))
        RowSho.Checked = RegGetValue("TaltaZa", ObjKey, "RowSho", CBool(False))
        TogFlt.Checked = RegGetValue("TaltaZa", ObjKey, "TogFlt", CBool(False))
        TogLlc.Checked = RegGetValue("TaltaZa", ObjKey, "TogLlc", CBool(False))
        '
        Using ObjTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            DwgUni = Project.SystemDetails.UniVal
            ObjTrn.Commit()
        End Using
        ' The handlers are called directly because restoring Checked to its current value, such as
        ' False over the default False, raises no CheckedChanged, and the input fields would then
        ' not match the toggles.
        Call TogFlt_CheckedChanged(Nothing, Nothing)
        Call TogLlc_CheckedChanged(Nothing, Nothing)
        Me.KeyPreview = True
        ' Cleared last, so RowEnter previews only begin once every control is set.
        IsInit = False
    End Sub

    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' At a width of 500 or less the four extent columns are hidden. Their values stay in the
        ' grid for RowEnter and the KML export.
        Dim Adjust As Boolean = (Width > 500)
        ResGrd.Columns("MinEas").Visible = Adjust
        ResGrd.Columns("MinNor").Visible = Adjust
        ResGrd.Columns("MaxEas").Visible = Adjust
        ResGrd.Columns("MaxNor").Visible = Adjust
    End Sub

    Private Sub PrcDat_Click(sender As Object, e As EventArgs) Handles PrcDat.Click
        ' HorTxt gives X and VerTxt gives Y; both must be valid before anything is searched.
        If IsValid(HorTxt.Text) AndAlso IsValid(VerTxt.Text) Then
            Dim DesPnt As Point3d = New Point3d(ToDouble(HorTxt.Text), ToDouble(VerTxt.Text), 0.0)
            Using ObjTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim TmpDst As Dictionary(Of String, Double) = New Dictionary(Of String, Double)
                Dim Systyp As List(Of String) = FindEnclosed(DesPnt, CType(DwgUni, UnitsValue))
                '
                If TogFlt.Checked AndAlso IsValid(FltTxt.Text) Then
                    Dim Remove As List(Of String) = New List(Of String)
                    For Each Style As String In Systyp
                        If Not (Style Like FltTxt.Text) Then
                            Remove.Add(Style)
                        End If
                    Next
                    '
                    For Each Rm As String In Remove
                        Call Systyp.Remove(Rm)
                    Next
                End If
                '
                If TogLlc.Checked Then
                    ResGrd.Columns("PntDia").Visible = True
                    If IsValid(FndLat.Text) AndAlso IsValid(FndLon.Text) Then
                        ' The limit is compared directly with the distance from the designated
                        ' point to the converted latitude/longitude, in that system's coordinates.
                        Dim CmpDia As Double = ToDouble(FndDis.Text)
                        Dim FCrdPnt As Point3d
                        '
                        If FndLat.Text.Contains("'") AndAlso FndLon.Text.Contains("'") Then
                            FCrdPnt = New Point3d(Dms2DD(FndLon.Text), Dms2DD(FndLat.Text), 0)
                        Else
                            FCrdPnt = New Point3d(ToDouble(FndLon.Text), ToDouble(FndLat.Text), 0)
                        End If
                        Dim Remove As List(Of String) = New List(Of String)
                        For Each StlNam As String In Systyp
                            ' With the latitude/longitude filter on, systems that are not
                            ' projected are always dropped. A projected system stays only if the
                            ' point from "LL84" lands within the limit: a distance of 12.3 against
                            ' a limit of 25 is kept and recorded for the PntDia column.
                            If IsProjected(StlNam) Then
                                Dim NrmPnt As Point3d = Project.TransformPoint("LL84", StlNam, FCrdPnt)
                                Dim DifDia As Double = ExtMath.Distance(DesPnt, NrmPnt, False)
                                If DifDia > CmpDia Then
                                    Remove.Add(StlNam)
                                Else
                                    TmpDst.Add(StlNam, DifDia)
                                End If
                            Else
                                Remove.Add(StlNam)
                            End If
                        Next
                        '
                        For Each Rm As String In Remove
                            Call Systyp.Remove(Rm)
                        Next
                    End If
                Else
                    ResGrd.Columns("PntDia").Visible = False
                End If
                '
                If Systyp.Count > 0 Then
                    ' Raised while rows are added so the RowEnter events they cause launch no
                    ' preview.
                    IsInit = True
                    ResGrd.Rows.Clear()
                    Dim ObjRec As PrjDatRec = Nothing
                    For Each TypNam As String In Systyp
                        ObjRec = Project.SystemDetails(TypNam)
                        Dim NrmDec As String = ""
                        If TmpDst.ContainsKey(TypNam) Then
                            NrmDec = CStr(TmpDst(TypNam))
                        End If
                        Call ResGrd.Rows.Add(TypNam, ObjRec.EpsCod,
                        ToDouble(NrmDec), ObjRec.CrdMin.X, ObjRec.CrdMin.Y,
                            ObjRec.CrdMax.X, ObjRec.CrdMax.Y, ObjRec.DesStr)
                    Next
                    ResGrd.CurrentCell = Nothing '<-- This fixes the blueish row that stays highlighted.
                    StaLab.Text = "Total of (" & CStr(Systyp.Count) & ") Systems Found"
                    IsInit = False
                Else
                    Call MsgBox("No Qualifying Systems Found", MsgBoxStyle.Exclamation, Me.Text)
                End If
                ObjTrn.Commit()
            End Using
        Else
            Call MsgBox("No Drawing Coordinate Designated")
        End If
    End Sub

    Private Sub PikPnt_Click(sender As Object, e As EventArgs) Handles PikPnt.Click
        ' The form is hidden while the editor prompts for a point and shown again afterwards,
        ' whether or not a point was picked.
        FormHide(ActEdt, Me, False)
        Dim ObjOpt As PromptPointOptions = New PromptPointOptions(vbLf & "DS> Pick Search Point:")
        Dim ObjRes As PromptPointResult = ActEdt.GetPoint(ObjOpt)
        If ObjRes.Status = PromptStatus.OK Then
            ' Stored with two decimals, so later searches and exports use the rounded values from
            ' these text boxes.
            VerTxt.Text = ObjRes.Value.Y.ToString("F2")
            HorTxt.Text = ObjRes.Value.X.ToString("F2")
            Call DrawDot(ActEdt, ObjRes.Value, 8)
            Call ActEdt.UpdateScreen()
        End If
        Call FormShow(ActEdt, Me, False)
    End Sub

    Private Sub ResGrd_RowEnter(sender As Object, e As DataGridViewCellEventArgs) _
        Handles ResGrd.RowEnter
        If Not IsInit Then
            ' Previews run only when RowSho is checked, and never while IsInit is set.
            If RowSho.Checked Then
                Dim SetLst As List(Of SurveyPoint) = New List(Of SurveyPoint)
                Dim CrdPnt As Point3d = New Point3d(ToDouble(HorTxt.Text), ToDouble(VerTxt.Text), 0)
                '
                Dim CrdNam As String = ResGrd("NamCol", e.RowIndex).Value
                Dim SerNam As String = ResGrd(0, e.RowIndex).Value
                Dim WstVal As Double = ResGrd("MinEas", e.RowIndex).Value
                Dim SthVal As Double = ResGrd("MinNor", e.RowIndex).Value
                Dim EstVal As Double = ResGrd("MaxEas", e.RowIndex).Value
                Dim NrtVal As Double = ResGrd("MaxNor", e.RowIndex).Value
                '
                If WstVal <> 0.0 AndAlso SthVal <> 0.0 AndAlso EstVal <> 0.0 AndAlso NrtVal <> 0.0 Then
                    Dim NrmPnt As Point3d = Project.TransformPoint(SerNam, "LL84", CrdPnt)
                    If SupExtPoint3d.IsValid(NrmPnt) Then
                        Dim RecPnt As SurveyPoint = New SurveyPoint
                        RecPnt.Point = SerNam
                        RecPnt.Northing = NrmPnt.Y
                        RecPnt.Easting = NrmPnt.X
                        SetLst.Add(RecPnt)
                        ' Deleting before the export means the Exists check below reflects only
                        ' the file that was just written.
                        Call System.IO.File.Delete(FilNam)
                        '
                        Dim PtsFil As PointFile = New PointFile
                        PtsFil.SurveyPoints = SetLst
                        PtsFil.Export(FilNam)
                        PtsFil = Nothing
                        If System.IO.File.Exists(FilNam) Then
                            Call FileLaunch(FilNam)
                        End If
                        ' Focus comes back to the form after the KML is handed to FileLaunch.
                        Call Focus()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        Call ShowHelp(ActEdt, ObjKey)
    End Sub

    ''' <summary>
    ''' The toolbar handlers pass the whole grid, including hidden columns, to the shared export
    ''' helpers.
    ''' </summary>
    Private Sub TbrCpy_Click(sender As Object, e As EventArgs) Handles TbrCpy.Click
        Call SendToClipboard(ResGrd)
    End Sub

    Private Sub TbrExl_Click(sender As Object, e As EventArgs) Handles TbrExl.Click
        Call SendToExcel(ResGrd, False)
    End Sub

    Private Sub TbrKml_Click(sender As Object, e As EventArgs) Handles TbrKml.Click
        Using SavDlg As SaveFileDialog = New SaveFileDialog
            SavDlg.Filter = "Keyhole Markup Language (*.kml)|*.kml"
            SavDlg.Title = "Designate Output File"
            If SavDlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Dim SetLst As List(Of SurveyPoint) = New List(Of SurveyPoint)
                Dim CrdPnt As Point3d = New Point3d(ToDouble(HorTxt.Text), ToDouble(VerTxt.Text), 0)
                ' Uses the same per-row rules as the RowEnter preview but gathers every row that
                ' qualifies into one file, skipping any row whose transform gives an invalid
                ' point.
                For Indx As Integer = 0 To ResGrd.RowCount - 1
                    '
                    Dim SerNam As String = ResGrd(0, Indx).Value
                    Dim WstVal As Double = ResGrd("MinEas", Indx).Value
                    Dim SthVal As Double = ResGrd("MinNor", Indx).Value
                    Dim EstVal As Double = ResGrd("MaxEas", Indx).Value
                    Dim NrtVal As Double = ResGrd("MaxNor", Indx).Value
                    '
                    If WstVal <> 0.0 AndAlso SthVal <> 0.0 AndAlso EstVal <> 0.0 AndAlso NrtVal <> 0.0 Then
                        Dim NrmPnt As Point3d = Project.TransformPoint(SerNam, "LL84", CrdPnt)
                        If SupExtPoint3d.IsValid(NrmPnt) Then
                            Dim RecPnt As SurveyPoint = New SurveyPoint
                            RecPnt.Point = SerNam
                            RecPnt.Northing = NrmPnt.Y
                            RecPnt.Easting = NrmPnt.X
                            SetLst.Add(RecPnt)
                        End If
                    End If
                Next
                '
                If SetLst.Count > 0 Then
                    Call System.IO.File.Delete(SavDlg.FileName)
                    Dim PtsFil As PointFile = New PointFile
                    PtsFil.SurveyPoints = SetLst
                    PtsFil.Export(SavDlg.FileName)
                    PtsFil = Nothing
                    If System.IO.File.Exists(SavDlg.FileName) Then
                        Call FileLaunch(SavDlg.FileName)
                    End If
                End If
            End If
        End Using
    End Sub

    Private Sub TbrPrt_Click(sender As Object, e As EventArgs) Handles TbrPrt.Click
        Call SendToBrowser(ResGrd)
    End Sub

    Private Sub TbrSav_Click(sender As Object, e As EventArgs) Handles TbrSav.Click
        Call SendToFile(ResGrd)
    End Sub

    Private Sub TbrTbl_Click(sender As Object, e As EventArgs) Handles TbrTbl.Click
        Call SendToTable(ResGrd)
    End Sub

    Private Sub TbrWrd_Click(sender As Object, e As EventArgs) Handles TbrWrd.Click
        Call SendToWord(ResGrd, False)
    End Sub

    ''' <summary>
    ''' Shows or hides the latitude, longitude and distance inputs; PrcDat_Click reads the same
    ''' toggle to decide whether to filter by distance.
    ''' </summary>
    Private Sub TogLlc_CheckedChanged(sender As Object, e As EventArgs) Handles TogLlc.CheckedChanged
        LatLbl.Visible = TogLlc.Checked
        FndLat.Visible = TogLlc.Checked
        '
        LonLbl.Visible = TogLlc.Checked
        FndLon.Visible = TogLlc.Checked
        '
        DisLbl.Visible = TogLlc.Checked
        FndDis.Visible = TogLlc.Checked
        '
    End Sub
    ''' <summary>
    ''' Shows or hides the pattern input that PrcDat_Click applies when TogFlt is checked.
    ''' </summary>
    Private Sub TogFlt_CheckedChanged(sender As Object, e As EventArgs) Handles TogFlt.CheckedChanged
        FltLbl.Visible = TogFlt.Checked
        FltTxt.Visible = TogFlt.Checked
    End Sub
End Class
