Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Imports a station/offset text file into survey points on an alignment: one point a line,
''' "point, station, offset, elevation, description" separated by commas, tabs or spaces
''' (offset positive to the right). Lines that cannot be read, fall beyond the alignment or
''' give a number the drawing has are skipped and counted; points go into a group when one is
''' named.
''' </summary>
Partial Public Class AliPntImport

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "AliPntImp"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If AliLst.SelectedIndex = -1 OrElse Not File.Exists(FilNam.Text) Then
            EchoString(ActEdt, "DS> Choose an alignment and a file", True)
            Exit Sub
        End If
        Dim NewCnt As Integer = 0, SkpCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim AliInf As Alignments.AlignInfo = Alignments.GetInfo(AliLst.Text)
            Dim PntLst As New List(Of SurveyPoint)
            For Each FilLin As String In File.ReadAllLines(FilNam.Text)
                If FilLin.IsInvalid Then Continue For
                Dim LinFld As String() = FilLin.Split(New Char() {","c, ControlChars.Tab, " "c}, 5, StringSplitOptions.RemoveEmptyEntries)
                Dim StaVal As Double, OfsVal As Double, ElvVal As Double, PntLoc As Point3d
                If LinFld.Length < 4 OrElse Not ReadNum(LinFld(1), StaVal) OrElse Not ReadNum(LinFld(2), OfsVal) OrElse
                   Not ReadNum(LinFld(3), ElvVal) OrElse Not Alignments.PointAt(AliInf, StaVal, OfsVal, PntLoc) Then
                    SkpCnt += 1
                    Continue For
                End If
                Dim SurPnt As New SurveyPoint With {.Point = LinFld(0).Trim, .Location = New Point3d(PntLoc.X, PntLoc.Y, ElvVal)}
                If LinFld.Length > 4 Then SurPnt.RawDescription = LinFld(4).Trim
                SurPnt.FullDescription = SurPnt.RawDescription
                PntLst.Add(SurPnt)
            Next
            NewCnt = Points.Add(PntLst, True, GrpNam.Text.Trim).Count
            ' * A number the drawing has already is skipped too
            SkpCnt += PntLst.Count - NewCnt
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Points Imported: " & NewCnt & "  Lines Skipped: " & SkpCnt, True)
        Me.Close()
    End Sub

    ''' <summary>Read a number of the file (invariant culture)</summary>
    Private Function ReadNum(NumStr As String, ByRef NumVal As Double) As Boolean
        Return Double.TryParse(NumStr, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, NumVal)
    End Function

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "Station/Offset Files (*.txt;*.csv)|*.txt;*.csv|All Files (*.*)|*.*"
            OpnDlg.FileName = FilNam.Text
            OpnDlg.Title = "Import Station/Offset File"
            If OpnDlg.ShowDialog = DialogResult.OK Then FilNam.Text = OpnDlg.FileName
        End Using
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilNam", FilNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrpNam", GrpNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        FilNam.Text = RegGetValue("TaltaZa", ObjKey, "FilNam", "")
        GrpNam.Text = RegGetValue("TaltaZa", ObjKey, "GrpNam", "")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(Alignments.GetList.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
