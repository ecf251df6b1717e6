' Turns the selected TEXT and MTEXT into survey points. TxtSel_Click fills OidLst; only after that
' is Accept enabled. Accept_Click then reads every entity in one transaction and builds the
' points, checking numbers against a shared number set. It passes all the points to Points.Add in
' a single call. The mode and description are kept in the registry, read on load and written on
' closing.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' Text converted to survey points at the text's insertion point: text of elevations gives
''' points at those elevations, numbered from the first point number; text of point numbers
''' gives points of those numbers at the text's Z (numbers taken already get the next free
''' number). The text stays in the drawing.
''' </summary>
Partial Public Class PntConvText

#Region " Class Members "

    ''' <summary>The text selected</summary>
    Dim OidLst As New List(Of ObjectId)
    ''' <summary>
    ''' Registry key that groups the stored TxtElv and PntDes values for this form.
    ''' </summary>
    Dim ObjKey As String = "PntCnvTxt"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Holds every existing point number, ignoring case. Each new number is added as it is
            ' assigned, so repeated numbers within the selection are also renumbered.
            Dim NumLst As New HashSet(Of String)(Points.GetAll.Select(Function(CurPnt) CurPnt.Point), StringComparer.OrdinalIgnoreCase)
            ' The counter only moves past taken numbers and never restarts. With BegNum 100 and
            ' points 100 and 101 present, the first free number is 102 and the next one is 103.
            Dim PtsNum As Integer = GenStrings.ToInteger(BegNum.Text)
            Dim SrvLst As New List(Of SurveyPoint)
            For Each TxtOid As ObjectId In OidLst
                Dim TxtEnt As Entity = TxtOid.GetObject(OpenMode.ForRead)
                Dim TxtStr As String, TxtLoc As Point3d
                If TypeOf TxtEnt Is MText Then
                    TxtStr = CType(TxtEnt, MText).Text.Trim : TxtLoc = CType(TxtEnt, MText).Location
                Else
                    ' Any entity that is not MText is treated as DBText, because the selection
                    ' filter admits only TEXT and MTEXT.
                    TxtStr = CType(TxtEnt, DBText).TextString.Trim : TxtLoc = CType(TxtEnt, DBText).Position
                End If
                Dim SrvPnt As New SurveyPoint
                SrvPnt.Location = TxtLoc
                ' In elevation mode no number is read from the text, so the number is left to the
                ' free-number check below.
                If TxtElv.Checked Then
                    ' * Text that is no number gives no point
                    If Not IsNumeric(TxtStr) Then Continue For
                    SrvPnt.Elevation = CDbl(TxtStr)
                Else
                    ' In number mode the trimmed text becomes the number, and the elevation comes
                    ' from the Z of TxtLoc.
                    SrvPnt.Point = TxtStr
                End If
                If GenStrings.IsInvalid(SrvPnt.Point) OrElse NumLst.Contains(SrvPnt.Point) Then
                    Do While NumLst.Contains(PtsNum.ToString) : PtsNum += 1 : Loop
                    SrvPnt.Point = PtsNum.ToString
                End If
                NumLst.Add(SrvPnt.Point)
                SrvPnt.RawDescription = PntDes.Text
                SrvPnt.FullDescription = PntDes.Text
                SrvLst.Add(SrvPnt)
            Next
            ' PntCnt comes from Add's result, so it can be smaller than the selection when texts
            ' that are not numbers were skipped.
            PntCnt = Points.Add(SrvLst, False, PntGrp.Text).Count
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & PntCnt & ") Texts Converted to Points.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub TxtSel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TxtSel.Click
        FormHide(ActEdt, Me, False)
        ActEdt.WriteMessage(vbLf & "DS> Select Text ...")
        Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "TEXT,MTEXT")}))
        If SelRes.Status = PromptStatus.OK Then
            ' Replaces any earlier selection instead of adding to it.
            OidLst = New List(Of ObjectId)(SelRes.Value.GetObjectIds)
            TxtRes.Text = "(" & OidLst.Count & ") Texts Selected"
            Accept.Enabled = True
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TxtElv", TxtElv.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "PntDes", PntDes.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        ' On first use the form starts in elevation mode with an empty description.
        TxtElv.Checked = CBool(GenRegistry.RegGetValue("TaltaZa", ObjKey, "TxtElv", True))
        TxtNum.Checked = Not TxtElv.Checked
        PntDes.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "PntDes", ""))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The first number is worked out afresh on every load and is not stored.
            BegNum.Text = Points.GetNext.ToString
            PntGrp.Items.AddRange(Points.GroupNames.ToArray)
            ActTrn.Commit()
        End Using
        ' * Nothing to convert until text is selected
        Accept.Enabled = False
    End Sub

#End Region ' AutoCAD Procedures

End Class
