Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Samples a LAS file along the sample lines of an alignment: the points within half the band
''' width of a sample line, between its ends, make its section, named after the file.
''' </summary>
Partial Public Class SecSampleLidar

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SecSmpLid"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    ''' <summary>
    ''' Reads every LAS point into memory first, then tests each point against each sample line of
    ''' the chosen alignment, so the work grows with lines times points; each sample line gets one
    ''' section named after the file.
    ''' </summary>
    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim BndDst As Double = ToDouble(BndVal.Text)
        ' Nothing is read or changed unless an alignment is chosen, the file exists and the band
        ' width is above zero.
        If AliLst.SelectedIndex = -1 OrElse Not IO.File.Exists(FilNam.Text) OrElse BndDst <= 0 Then
            EchoString(ActEdt, "DS> Choose an alignment with sample lines and a LAS file and give a band width", True)
            Exit Sub
        End If
        Dim PntLst As List(Of Point3d)
        Using LasRdr As New LidarReader
            ' An unreadable file ends the command here, before any transaction starts, so the
            ' drawing is left unchanged.
            If Not LasRdr.Open(FilNam.Text) Then
                EchoString(ActEdt, "DS> LAS File Can't Be Read !", True)
                Exit Sub
            End If
            PntLst = LasRdr.AllPointCoords
        End Using
        ' The section name is the file name without its folder and extension, so
        ' "C:\Data\Survey.las" gives "Survey".
        Dim SrcNam As String = IO.Path.GetFileNameWithoutExtension(FilNam.Text)
        Dim SecCnt As Integer = 0, SecTot As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            For Each SmpDat As SecCmdUtils.SampleData In SecCmdUtils.SampleLines(AliLst.Text)
                ' * The points beside the line and between its ends
                Dim SecLst As New List(Of SecCmdUtils.SecPoint)
                For Each LidPnt As Point3d In PntLst
                    Dim DstVal As Double
                    ' The band test below reads DstVal as the point's distance from the sample
                    ' line, so it must be filled by this call along with the returned offset.
                    Dim OfsVal As Double = SecCmdUtils.OffsetOf(SmpDat, LidPnt, DstVal)
                    ' A point is kept only within half the band and between the line's ends; with
                    ' band 1.0, LftWid 10 and RgtWid 15, a point at distance 0.4 and offset -8 is
                    ' kept, while offset -12 or distance 0.6 drops it.
                    If DstVal > BndDst / 2 OrElse OfsVal < -SmpDat.LftWid OrElse OfsVal > SmpDat.RgtWid Then Continue For
                    SecLst.Add(New SecCmdUtils.SecPoint With {.OfsVal = OfsVal, .ElvVal = LidPnt.Z, .DesStr = ""})
                Next
                ' A sample line with fewer than two points gets no section from this run and is
                ' not counted.
                If SecLst.Count < 2 Then Continue For
                SecCmdUtils.SectionSet(SmpDat.SmpOid, SrcNam, SecLst)
                SecCnt += 1
                SecTot += SecLst.Count
            Next
            ' All sections are committed together, so an exception before this line writes none of
            ' them.
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Sections Sampled: " & SecCnt & "  Points: " & SecTot, True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        ' The chosen path only fills the text box; the file is opened and checked when Accept is
        ' clicked.
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Title = "LAS File"
            OpnDlg.Filter = "LAS Files (*.las)|*.las|All Files (*.*)|*.*"
            If OpnDlg.ShowDialog = DialogResult.OK Then FilNam.Text = OpnDlg.FileName
        End Using
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilNam", FilNam.Text)
        ' The path and band width saved here are restored the next time the form loads.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "BndVal", BndVal.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        FilNam.Text = RegGetValue("TaltaZa", ObjKey, "FilNam", "")
        BndVal.Text = RegGetValue("TaltaZa", ObjKey, "BndVal", "1.0")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Only alignments that already have sample lines are listed, since only those can be
            ' sampled.
            AliLst.Items.AddRange(SecCmdUtils.SampleAlignments.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
