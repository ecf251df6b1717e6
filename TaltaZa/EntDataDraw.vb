Imports Bricscad.ApplicationServices
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Dialog of the EntDatDrw command: the objects carrying a data table are drawn by the values of
''' one field, each value given a colour index and/or a layer in the value table.
''' </summary>
Public Class EntDataDraw
    Private ObjKey As String = "EntDatDrw"

    ''' <summary>
    ''' Every object of the table whose field value has a row gets that row's colour and layer; a
    ''' blank cell leaves that property as it is. A row's symbol (block name) is inserted at each
    ''' such object that has one point (points, texts, inserts), on the object's layer.
    ''' </summary>
    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        If Not GenStrings.IsValid(TblNam.Text) OrElse Not GenStrings.IsValid(FldNam.Text) Then Exit Sub
        ' * Value table: value -> (colour, layer, symbol)
        Dim ValDic As New Dictionary(Of String, String())
        For Each ValRow As DataGridViewRow In ValGrd.Rows
            If ValRow.IsNewRow Then Continue For
            Dim ValStr As String = CStr(If(ValRow.Cells("ValTxt").Value, ""))
            If Not ValDic.ContainsKey(ValStr) Then ValDic.Add(ValStr, {CStr(If(ValRow.Cells("ColIdx").Value, "")).Trim, CStr(If(ValRow.Cells("LayNam").Value, "")).Trim, CStr(If(ValRow.Cells("SymNam").Value, "")).Trim})
        Next
        Dim DrwCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim MspRec As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            For Each ObjOid As ObjectId In EntityData.GetObjectIds(TblNam.Text)
                Dim DatDic As Dictionary(Of String, String) = EntityData.GetDataDict(ObjOid, TblNam.Text)
                If Not DatDic.ContainsKey(FldNam.Text) Then Continue For
                If Not ValDic.ContainsKey(DatDic(FldNam.Text)) Then Continue For
                Dim ValSet As String() = ValDic(DatDic(FldNam.Text))
                Dim ObjEnt As Entity = ObjOid.GetObject(OpenMode.ForWrite)
                ' * A new layer takes the row's colour
                If GenStrings.IsValid(ValSet(1)) Then
                    LayerAdd(ActDbs, ValSet(1), If(IsNumeric(ValSet(0)), CInt(ValSet(0)), -1))
                    ObjEnt.Layer = ValSet(1)
                End If
                If IsNumeric(ValSet(0)) Then ObjEnt.ColorIndex = CInt(ValSet(0))
                If GenStrings.IsValid(ValSet(2)) Then
                    Dim BldRec As BlockTableRecord = BlockRecByName(ActDbs, ValSet(2), OpenMode.ForRead)
                    Dim ObjPts As List(Of Point3d) = SupExtEntity.Points(ObjEnt, New PointParms())
                    If BldRec IsNot Nothing AndAlso ObjPts.Count = 1 Then
                        Dim SymRef As BlockReference = AddInsert(MspRec, BldRec, ObjPts(0), TextSize(ActEdt), 0, Nothing)
                        SymRef.Layer = ObjEnt.Layer
                    End If
                End If
                DrwCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Total of (" & DrwCnt & ") Objects Drawn.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        RegPutValue("TaltaZa", ObjKey, "FldNam", FldNam.Text)
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)
        If Not System.Diagnostics.Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        KeyPreview = True
    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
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
    ''' Fills the value table with the distinct values of the field, sorted, each given the next
    ''' colour index (1 to 255 in turn).
    ''' </summary>
    Private Sub ValLod_Click(sender As Object, e As EventArgs) Handles ValLod.Click
        If Not GenStrings.IsValid(TblNam.Text) OrElse Not GenStrings.IsValid(FldNam.Text) Then Exit Sub
        Dim ValLst As New List(Of String)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each ObjOid As ObjectId In EntityData.GetObjectIds(TblNam.Text)
                Dim DatDic As Dictionary(Of String, String) = EntityData.GetDataDict(ObjOid, TblNam.Text)
                If DatDic.ContainsKey(FldNam.Text) AndAlso Not ValLst.Contains(DatDic(FldNam.Text)) Then ValLst.Add(DatDic(FldNam.Text))
            Next
            ActTrn.Commit()
        End Using
        ValLst.Sort(StringComparer.OrdinalIgnoreCase)
        ValGrd.Rows.Clear()
        For ValIdx As Integer = 0 To ValLst.Count - 1
            ValGrd.Rows.Add(ValLst(ValIdx), ((ValIdx Mod 255) + 1).ToString, "", "")
        Next
    End Sub

End Class
