' Intersects the chosen surface's triangles with each sample line of the chosen alignment and
' stores the resulting section on that sample line under the surface name. On load the two lists
' are filled, and the surface saved at the last closing is selected again. Accept does all the
' sampling in one transaction, commits once, then reports the counts.
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Samples a surface along the sample lines of an alignment: each gets the section of the
''' surface under it (where it crosses the surface's triangle edges), named after the surface.
''' </summary>
Partial Public Class SecSampleSurface

#Region " Class Members "

    ''' <summary>
    ''' This is the registry value group under "TaltaZa" that both closing and loading use, so they
    ''' read and write the same saved surface name.
    ''' </summary>
    Dim ObjKey As String = "SecSmpSur"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If AliLst.SelectedIndex = -1 OrElse SurLst.SelectedIndex = -1 Then
            EchoString(ActEdt, "DS> Choose an alignment with sample lines and a surface", True)
            Exit Sub
        End If
        Dim SecCnt As Integer = 0, PntCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' The triangles are read once and reused for every sample line.
            Dim TriLst As List(Of Triangle) = Surfaces.Triangles(SurLst.Text)
            For Each SmpDat As SecCmdUtils.SampleData In SecCmdUtils.SampleLines(AliLst.Text)
                Dim SecLst As List(Of SecCmdUtils.SecPoint) = SecCmdUtils.SurfaceSection(TriLst, SmpDat)
                ' A sample line that meets the surface at fewer than two points gets no section
                ' and adds nothing to either count.
                If SecLst.Count < 2 Then Continue For
                SecCmdUtils.SectionSet(SmpDat.SmpOid, SurLst.Text, SecLst)
                SecCnt += 1
                PntCnt += SecLst.Count
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Sections Sampled: " & SecCnt & "  Points: " & PntCnt, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both Accept and Cancel close the form, so the surface name is saved either way.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurLst.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(SecCmdUtils.SampleAlignments.ToArray)
            SurLst.Items.AddRange(Surfaces.GetNameDict.Keys.OrderBy(Function(SurNam) SurNam).ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
        ' IndexOf gives -1 when the saved name is no longer listed, and Math.Max turns that into
        ' the first surface.
        If SurLst.Items.Count > 0 Then SurLst.SelectedIndex = Math.Max(0, SurLst.Items.IndexOf(RegGetValue("TaltaZa", ObjKey, "SurNam", "")))
    End Sub

#End Region ' AutoCAD Procedures

End Class
