Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Linework from point codes: the survey points whose descriptions start with the same code
''' (the first word) are joined in point-number order by a 3D polyline, one per code that two or
''' more points share. Only the codes listed are drawn; a blank list draws every code.
''' </summary>
Partial Public Class PntAutoDraw

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "PntDrwAut"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim CodSel As New HashSet(Of String)(GenStrings.StripSpaces(CodLst.Text).Split(","c).Where(Function(CodStr) CodStr <> ""), StringComparer.OrdinalIgnoreCase)
        Dim LinCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * Points by code, the code being the description's first word
            Dim CodDic As New Dictionary(Of String, List(Of SurveyPoint))(StringComparer.OrdinalIgnoreCase)
            For Each SrvPnt As SurveyPoint In Points.GetAll
                Dim CodStr As String = SrvPnt.RawDescription.Trim.Split(" "c)(0)
                If CodStr = "" OrElse (CodSel.Count > 0 AndAlso Not CodSel.Contains(CodStr)) Then Continue For
                If Not CodDic.ContainsKey(CodStr) Then CodDic.Add(CodStr, New List(Of SurveyPoint))
                CodDic(CodStr).Add(SrvPnt)
            Next
            Dim MdlSpc As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            For Each CodPts As List(Of SurveyPoint) In CodDic.Values
                If CodPts.Count < 2 Then Continue For
                ' * Whole numbers in their order, other names after them
                Dim OrdPts As List(Of SurveyPoint) = CodPts.OrderBy(Function(CurPnt) If(IsNumeric(CurPnt.Point), CDbl(CurPnt.Point), Double.MaxValue)).ThenBy(Function(CurPnt) CurPnt.Point).ToList
                SupExtBlockRec.Add3dPolyline(MdlSpc, OrdPts.Select(Function(CurPnt) CurPnt.Location).ToList)
                LinCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & LinCnt & ") Lines Drawn.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CodLst", CodLst.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt) = True Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Debugger.IsAttached = False Then Text = "TaltaZa " & Text
        CodLst.Text = CStr(GenRegistry.RegGetValue("TaltaZa", ObjKey, "CodLst", ""))
    End Sub

#End Region ' AutoCAD Procedures

End Class
