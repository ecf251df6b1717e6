Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' A parcel's legal description written from its courses: the point of beginning, one call per
''' course (a line by bearing and distance, a curve by its turn, radius, delta, arc length and
''' chord) and the area, shown and saved to a text file. ParLegReader reads the same calls.
''' </summary>
Public Class ParLegWriter

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each ParNam As String In Parcels.List.OrderBy(Function(CurNam) CurNam) : ParCmb.Items.Add(ParNam) : Next
            ActTrn.Commit()
        End Using
        If ParCmb.Items.Count > 0 Then ParCmb.SelectedIndex = 0
        Me.KeyPreview = True

    End Sub

    Private Sub ParCmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ParCmb.SelectedIndexChanged

        If ParCmb.SelectedItem Is Nothing Then Exit Sub
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            DesTxt.Text = Describe(ParCmb.SelectedItem.ToString)
            ActTrn.Commit()
        End Using

    End Sub

    ''' <summary>Return the legal description of a parcel (needs an open transaction)</summary>
    Private Function Describe(ParNam As String) As String

        Dim CrsLst As List(Of Parcels.ParcelCourse) = Parcels.Courses(ParNam)
        If CrsLst.Count = 0 Then Return ""
        Dim DesBld As New Text.StringBuilder
        DesBld.AppendLine("Parcel " & ParNam & ": " & Parcels.Description(ParNam))
        DesBld.AppendLine("Beginning at a point having coordinates " & CrsLst(0).BegPnt.X.ToString("0.000") & "," & CrsLst(0).BegPnt.Y.ToString("0.000") & ";")
        For Each CurCrs As Parcels.ParcelCourse In CrsLst
            Dim BrgStr As String = GenFormat.FmtBearing(CurCrs.Azimuth, 2, 0)
            If CurCrs.Radius > 0 Then
                ' * A curve is called by its turn and parts, ending on its chord
                DesBld.AppendLine("thence along a curve to the " & If(CurCrs.Delta > 0, "left", "right") & " having a radius of " & CurCrs.Radius.ToString("0.000") &
                                  ", a delta of " & GenFormat.FmtDmsAng(CurCrs.Delta, 2) & ", an arc length of " & CurCrs.ArcLen.ToString("0.000") &
                                  " and a chord bearing " & BrgStr & " a distance of " & CurCrs.Distance.ToString("0.000") & ";")
            Else
                DesBld.AppendLine("thence " & BrgStr & " a distance of " & CurCrs.Distance.ToString("0.000") & ";")
            End If
        Next
        Dim ParInf As Parcels.ParcelInfo = Parcels.GetData(ParNam, False)
        Using ParInf.PlnObj
            DesBld.AppendLine("to the point of beginning, containing " & Math.Abs(ParInf.PlnObj.Area).ToString("0.000") & " square units.")
        End Using
        Return DesBld.ToString

    End Function

    Private Sub DesSav_Click(sender As Object, e As EventArgs) Handles DesSav.Click

        If DesTxt.Text.Length = 0 Then Exit Sub
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "Text File (*.txt)|*.txt"
            SavDlg.Title = "Save Legal Description"
            SavDlg.FileName = ParCmb.Text & ".txt"
            If SavDlg.ShowDialog = DialogResult.OK Then
                File.WriteAllText(SavDlg.FileName, DesTxt.Text)
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Legal Description Written [" & SavDlg.FileName & "]", True)
            End If
        End Using

    End Sub

    Private Sub DesCls_Click(sender As Object, e As EventArgs) Handles DesCls.Click

        Me.Close()

    End Sub

End Class
