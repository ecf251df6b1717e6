Imports DotNetSupp

''' <summary>
''' Coordinate system picker: PasVal holds the chosen system ID; the list offers every system
''' whose ID or description contains the text typed, and a click copies its ID into PasVal. A
''' cancelled dialog gives back the ID it was opened with.
''' </summary>
Public Class ComSysSelect

    Private OldVal As String = ""
    Private IsFill As Boolean = False

    Private Sub ComSysSelect_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        OldVal = PasVal.Text
        FillList()
    End Sub

    ''' <summary>List the systems matching the text in PasVal</summary>
    Private Sub FillList()
        IsFill = True
        SysLst.Items.Clear()
        Dim FltTxt As String = PasVal.Text.Trim.ToUpper
        For Each CatNam As String In Project.Categories
            For Each SysDet As Project.PrjDatRec In Project.Systems(CatNam)
                Dim SysTxt As String = SysDet.AutCod & " - " & SysDet.DesStr
                If FltTxt = "" OrElse SysTxt.ToUpper.Contains(FltTxt) Then
                    If Not SysLst.Items.Contains(SysTxt) Then SysLst.Items.Add(SysTxt)
                End If
            Next
        Next
        IsFill = False
    End Sub

    Private Sub PasVal_TextChanged(sender As Object, e As EventArgs) Handles PasVal.TextChanged
        If Not IsFill AndAlso Visible Then FillList()
    End Sub

    Private Sub SysLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SysLst.SelectedIndexChanged
        If IsFill OrElse SysLst.SelectedItem Is Nothing Then Exit Sub
        IsFill = True
        PasVal.Text = GenStrings.SplitFirst(SysLst.SelectedItem.ToString, " - ")
        IsFill = False
    End Sub

    Private Sub BtnCan_Click(sender As Object, e As EventArgs) Handles BtnCan.Click
        PasVal.Text = OldVal
    End Sub

End Class
