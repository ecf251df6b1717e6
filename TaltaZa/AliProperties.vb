Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Sets the name and start station of an alignment: its curve's ALINAM and BEGSTA fields.
''' </summary>
Partial Public Class AliProperties

#Region " Class Members "

    ''' <summary>
    ''' Used as the help topic.
    ''' </summary>
    Dim ObjKey As String = "AliSetPrp"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    ''' <summary>
    ''' Checks the new name against the other alignments, then writes it and the start station into
    ''' the curve's DSMW_XDATA in one transaction, which is committed only when every step passes.
    ''' </summary>
    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If AliLst.SelectedIndex = -1 OrElse AliNam.Text.IsInvalid Then
            EchoString(ActEdt, "DS> Choose an alignment and give it a name", True)
            Exit Sub
        End If
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * A new name must not be another alignment's
            If Not String.Equals(AliNam.Text.Trim, AliLst.Text, StringComparison.OrdinalIgnoreCase) AndAlso
               Alignments.GetList.Contains(AliNam.Text.Trim, StringComparer.OrdinalIgnoreCase) Then
                ' Leaving here ends the Using without Commit, so the curve is not changed.
                ' Changing only the case of the current name passes the check above.
                EchoString(ActEdt, "DS> Alignment " & AliNam.Text.Trim & " Exists !", True)
                Exit Sub
            End If
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim AliCrv As Curve = AliInf.HorOid.GetObject(OpenMode.ForWrite)
            ' Only the ALINAM and BEGSTA keys are changed; the other entries go back to
            ' SetExtended as they were read.
            Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(AliCrv, "DSMW_XDATA")
            XdaDic("ALINAM") = AliNam.Text.Trim
            ' Stored in invariant culture, so 1234.5 is kept as "1234.5" even where the decimal
            ' mark is a comma.
            XdaDic("BEGSTA") = ToDouble(BegSta.Text).ToString(Globalization.CultureInfo.InvariantCulture)
            SupExtEntity.SetExtended(AliCrv, XdaDic, "DSMW_XDATA")
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Alignment: " & AliNam.Text.Trim & " Start: " & AliCmdUtils.StaText(ToDouble(BegSta.Text)), True)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Refills the name and start station from the chosen alignment. GetInfo finds it by name,
    ''' ignoring case.
    ''' </summary>
    Private Sub AliLst_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AliLst.SelectedIndexChanged
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            AliNam.Text = AliInf.AliNam
            BegSta.Text = AliInf.BegSta.ToString
        End Using
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' GetList reads model-space entities through GetObject, so it runs inside a transaction.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
        End Using
        ' Setting the index raises SelectedIndexChanged, which fills the fields. With no
        ' alignments they stay blank and Accept refuses.
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
