Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Dialog of the EntDatCon command: the content of one field of a data table over the objects
''' connected to that table (all of them, or a selection), as each value with its object count,
''' and the object count and the sum of the numeric values.
''' </summary>
Public Class EntDataCont
    Private ObjKey As String = "EntDatCon"

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FldNam", FldNam.Text)
        RegPutValue("TaltaZa", ObjKey, "AllObj", AllObj.Checked)
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)
        If Not System.Diagnostics.Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        AllObj.Checked = CBool(RegGetValue("TaltaZa", ObjKey, "AllObj", True))
        KeyPreview = True
    End Sub

    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            TblNam.Items.AddRange(EntityData.TableList(ObjectId.Null).ToArray())
            ActTrn.Commit()
        End Using
        ' * Selecting the first table fills the field list, where the last field is chosen again
        If TblNam.Items.Count > 0 Then TblNam.Text = TblNam.Items(0)
        Dim LstFld As String = RegGetValue("TaltaZa", ObjKey, "FldNam", "")
        If FldNam.Items.Contains(LstFld) Then FldNam.Text = LstFld
    End Sub

    Private Sub TblNam_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TblNam.SelectedIndexChanged
        FldNam.Items.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each DtaCol As System.Data.DataColumn In EntityData.FieldList(TblNam.Text)
                FldNam.Items.Add(DtaCol.ColumnName)
            Next
            ActTrn.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Tallies the field over the table's objects, or over the selected ones when AllObj is off;
    ''' selected objects not connected to the table are not counted. Values that are not numbers
    ''' are left out of the sum.
    ''' </summary>
    Private Sub ValLod_Click(sender As Object, e As EventArgs) Handles ValLod.Click
        If Not GenStrings.IsValid(TblNam.Text) OrElse Not GenStrings.IsValid(FldNam.Text) Then Exit Sub
        Dim OidLst As New List(Of ObjectId)
        If AllObj.Checked Then
            OidLst = EntityData.GetObjectIds(TblNam.Text)
        Else
            FormHide(ActEdt, Me, False)
            ActEdt.WriteMessage(vbLf & "DS> Select Objects ...")
            Dim SelRes As PromptSelectionResult = ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "*")}))
            FormShow(ActEdt, Me, False)
            If SelRes.Status <> PromptStatus.OK Then Exit Sub
            OidLst.AddRange(SelRes.Value.GetObjectIds)
        End If
        Dim ValDic As New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim ObjCnt As Integer = 0, SumVal As Double = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each ObjOid As ObjectId In OidLst
                If Not EntityData.TableList(ObjOid).Contains(TblNam.Text) Then Continue For
                Dim DatDic As Dictionary(Of String, String) = EntityData.GetDataDict(ObjOid, TblNam.Text)
                If Not DatDic.ContainsKey(FldNam.Text) Then Continue For
                Dim DatVal As String = DatDic(FldNam.Text)
                If ValDic.ContainsKey(DatVal) Then ValDic(DatVal) += 1 Else ValDic.Add(DatVal, 1)
                If IsNumeric(DatVal) Then SumVal += GenStrings.ToDouble(DatVal)
                ObjCnt += 1
            Next
            ActTrn.Commit()
        End Using
        ValGrd.Rows.Clear()
        For Each ValCnt As KeyValuePair(Of String, Integer) In ValDic
            ValGrd.Rows.Add(ValCnt.Key, ValCnt.Value)
        Next
        ObjNum.Text = ObjCnt.ToString
        ValSum.Text = SumVal.ToString
        EchoString(ActEdt, "DS> Total of (" & ObjCnt & ") Objects, (" & ValDic.Count & ") Values, Sum = " & SumVal.ToString, True)
    End Sub

End Class
