Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Quick review of the sections of an alignment's sample lines: the station chosen lists the
''' points of every section it holds (source, offset, elevation, description).
''' </summary>
Partial Public Class SecReview

#Region " Class Members "

    Dim SmpLst As New List(Of SecCmdUtils.SampleData)

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub AliLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AliLst.SelectedIndexChanged
        ' * The stations of the alignment's sample lines
        StaLst.Items.Clear()
        SecGrd.Rows.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SmpLst = SecCmdUtils.SampleLines(AliLst.Text)
        End Using
        For Each SmpDat As SecCmdUtils.SampleData In SmpLst
            StaLst.Items.Add(AliCmdUtils.StaText(SmpDat.StaVal))
        Next
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub StaLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StaLst.SelectedIndexChanged
        ' * The points of every section of the station
        SecGrd.Rows.Clear()
        If StaLst.SelectedIndex = -1 Then Exit Sub
        Dim SmpOid As ObjectId = SmpLst(StaLst.SelectedIndex).SmpOid
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each SrcNam As String In SecCmdUtils.SectionNames(SmpOid)
                For Each SecPnt As SecCmdUtils.SecPoint In SecCmdUtils.SectionGet(SmpOid, SrcNam)
                    SecGrd.Rows.Add(SrcNam, AliCmdUtils.OfsText(SecPnt.OfsVal), AliCmdUtils.OfsText(SecPnt.ElvVal), SecPnt.DesStr)
                Next
            Next
        End Using
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(SecCmdUtils.SampleAlignments.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
