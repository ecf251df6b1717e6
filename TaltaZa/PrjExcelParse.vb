Imports System.IO
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Reads coordinates from a worksheet (.xlsx, first row the column names) into survey points:
''' the columns named for X, Y, and optionally Z, point and description (comma separated, in that
''' order), in a system that is transformed into the drawing's.
''' </summary>
Public Class PrjExcelParse

    ''' <summary>
    ''' Registry section for the file, sheet, source system and column map.
    ''' </summary>
    Private Const CmdNam As String = "PrjExlPrc"

    Private Sub PrjExcelParse_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        XlsFil.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "XlsFil", "")
        ShtNam.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "ShtNam", "")
        SrcSys.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "SrcSys", "LL84")
        ' The default map fits the default geographic source: longitude is read as X and latitude
        ' as Y.
        ColMap.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "ColMap", "Longitude,Latitude,Elevation,Point,Description")
    End Sub

    Private Sub SysSel_Click(sender As Object, e As EventArgs) Handles SysSel.Click
        SrcSys.Text = Project.SelectSystem(SrcSys.Text)
    End Sub

    Private Sub BtnPrc_Click(sender As Object, e As EventArgs) Handles BtnPrc.Click
        If Not File.Exists(XlsFil.Text) Then
            EchoString(ActEdt, "DS> File Not Found: " & XlsFil.Text, True)
            Exit Sub
        End If
        Dim SysDet As New Project.PrjDatRec
        ' The lookup runs only for non-blank text. A blank field leaves the freshly made record to
        ' the ValRes test below, which reports it like an unknown code.
        If GenStrings.IsValid(SrcSys.Text.Trim) Then SysDet = Project.SystemDetails(SrcSys.Text.Trim)
        If Not SysDet.ValRes Then
            EchoString(ActEdt, "DS> Unknown System: " & SrcSys.Text, True)
            Exit Sub
        End If
        Dim XlsSet As New DataSet
        GenDataTable.LoadXLSx(XlsSet, XlsFil.Text)
        If XlsSet.Tables.Count = 0 Then
            EchoString(ActEdt, "DS> No Sheets In " & XlsFil.Text, True)
            Exit Sub
        End If
        ' A named sheet is looked up by name, otherwise the first sheet is taken. Looking up a
        ' name the set lacks gives Nothing, which the next check reports.
        Dim XlsTab As DataTable = If(GenStrings.IsValid(ShtNam.Text), XlsSet.Tables(ShtNam.Text), XlsSet.Tables(0))
        If XlsTab Is Nothing Then
            EchoString(ActEdt, "DS> Sheet Not Found: " & ShtNam.Text, True)
            Exit Sub
        End If
        ' * Column names: X, Y, then optional Z, point and description
        Dim ColLst As List(Of String) = ColMap.Text.Split(","c).Select(Function(ColNam) ColNam.Trim).ToList
        ' Padding to five entries lets indexes 2 to 4 always exist. "Lon,Lat" becomes Lon, Lat and
        ' three blanks, which the checks below treat as "not mapped".
        Do While ColLst.Count < 5 : ColLst.Add("") : Loop
        For ColIdx As Integer = 0 To 4
            ' X and Y must exist. Z, point and description are checked only when named, so
            ' "E,N,,Pt" needs columns E, N and Pt.
            If (ColIdx < 2 OrElse GenStrings.IsValid(ColLst(ColIdx))) AndAlso Not XlsTab.Columns.Contains(ColLst(ColIdx)) Then
                EchoString(ActEdt, "DS> Column Not Found: " & ColLst(ColIdx), True)
                Exit Sub
            End If
        Next
        Dim PntLst As New List(Of SurveyPoint), SkpCnt As Integer = 0
        ' A geographic source lets X and Y also be read as degrees-minutes-seconds; Z never is.
        Dim IsGeo As Boolean = SysDet.SysTyp = "G"
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' The next number is read once and counted up locally. No point is added until the
            ' end, so unnamed rows in one run still get consecutive numbers.
            Dim NxtNum As Integer = Points.GetNext()
            For Each XlsRow As DataRow In XlsTab.Rows
                Dim CrdX As Double, CrdY As Double, CrdZ As Double = 0
                ' A row whose X or Y cannot be read is counted as skipped and adds no point.
                If Not PrjCoordEntry.ReadValue(XlsRow(ColLst(0)).ToString, IsGeo, CrdX) OrElse Not PrjCoordEntry.ReadValue(XlsRow(ColLst(1)).ToString, IsGeo, CrdY) Then
                    SkpCnt += 1
                    Continue For
                End If
                ' An unreadable Z stays 0, because the failed parse writes 0 through the ByRef
                ' value.
                If GenStrings.IsValid(ColLst(2)) Then PrjCoordEntry.ReadValue(XlsRow(ColLst(2)).ToString, False, CrdZ)
                Dim PntNam As String = If(GenStrings.IsValid(ColLst(3)), XlsRow(ColLst(3)).ToString, "")
                ' Both statements belong to the If: only a blank name takes the number and
                ' advances it.
                If GenStrings.IsInvalid(PntNam) Then PntNam = NxtNum.ToString : NxtNum += 1
                ' Each row is transformed on its own, from the source system's catalogue code into
                ' the drawing's.
                Dim DwgPnt As Point3d = Project.TransformPoint(SysDet.AutCod, DwgCodeGet(), New Point3d(CrdX, CrdY, CrdZ))
                PntLst.Add(New SurveyPoint With {.Point = PntNam, .Location = DwgPnt, .RawDescription = If(GenStrings.IsValid(ColLst(4)), XlsRow(ColLst(4)).ToString, "")})
            Next
            ' The whole batch goes in with one Add inside the transaction. Nothing is added if an
            ' exception leaves the transaction uncommitted.
            Points.Add(PntLst, False, "")
            ActTrn.Commit()
        End Using
        ' Settings are saved only after a successful run. The system is saved as the catalogue
        ' code, not as the typed text.
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "XlsFil", XlsFil.Text)
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "ShtNam", ShtNam.Text)
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "SrcSys", SysDet.AutCod)
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "ColMap", ColMap.Text)
        EchoString(ActEdt, "DS> (" & PntLst.Count & ") Points Added, (" & SkpCnt & ") Rows Skipped", True)
        DialogResult = DialogResult.OK
    End Sub

End Class
