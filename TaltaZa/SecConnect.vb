Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Joins the points of one section source across an alignment's sample lines: the points of a
''' description (its first, second ... in each section) are put back in plan on their sample
''' lines and joined by station into a 3D polyline on a layer of that description.
''' </summary>
Partial Public Class SecConnect

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SecConPts"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        If AliLst.SelectedIndex = -1 OrElse SecLst.SelectedIndex = -1 Then
            EchoString(ActEdt, "DS> Choose an alignment with sample lines and a section", True)
            Exit Sub
        End If
        Dim LinCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * The plan points of each description, by station
            Dim DesDic As New Dictionary(Of String, List(Of Point3d))(StringComparer.OrdinalIgnoreCase)
            ' * A description met more than once in a section gives one line per occurrence, left to right
            Dim DesLay As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each SmpDat As SecCmdUtils.SampleData In SecCmdUtils.SampleLines(AliLst.Text)
                Dim OccDic As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                For Each SecPnt As SecCmdUtils.SecPoint In SecCmdUtils.SectionGet(SmpDat.SmpOid, SecLst.Text)
                    If GenStrings.IsInvalid(SecPnt.DesStr) Then Continue For
                    OccDic(SecPnt.DesStr) = If(OccDic.ContainsKey(SecPnt.DesStr), OccDic(SecPnt.DesStr) + 1, 1)
                    Dim DesKey As String = SecPnt.DesStr & "|" & OccDic(SecPnt.DesStr)
                    If Not DesDic.ContainsKey(DesKey) Then DesDic(DesKey) = New List(Of Point3d) : DesLay(DesKey) = SecPnt.DesStr
                    DesDic(DesKey).Add(SecCmdUtils.PlanPoint(SmpDat, SecPnt.OfsVal, SecPnt.ElvVal))
                Next
            Next
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForWrite)
            For Each DesKvp As KeyValuePair(Of String, List(Of Point3d)) In DesDic
                If DesKvp.Value.Count < 2 Then Continue For
                Dim NewPln As New Polyline3d
                NewPln.LayerId = SupExtDatabase.LayerAdd(ActDbs, DesLay(DesKvp.Key), -1)
                MdlSpc.AppendEntity(NewPln)
                ActTrn.AddNewlyCreatedDBObject(NewPln, True)
                For Each VtxPnt As Point3d In DesKvp.Value
                    Dim NewVtx As New PolylineVertex3d(VtxPnt)
                    NewPln.AppendVertex(NewVtx)
                    ActTrn.AddNewlyCreatedDBObject(NewVtx, True)
                Next
                LinCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Section Lines: " & LinCnt, True)
        Me.Close()
    End Sub

    Private Sub AliLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AliLst.SelectedIndexChanged
        ' * The sections the alignment's sample lines hold
        SecLst.Items.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SecLst.Items.AddRange(SecCmdUtils.SampleLines(AliLst.Text).SelectMany(Function(SmpDat) SecCmdUtils.SectionNames(SmpDat.SmpOid)).Distinct(StringComparer.OrdinalIgnoreCase).ToArray)
        End Using
        If SecLst.Items.Count > 0 Then SecLst.SelectedIndex = Math.Max(0, SecLst.Items.IndexOf(RegGetValue("TaltaZa", ObjKey, "SecNam", "")))
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SecNam", SecLst.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            AliLst.Items.AddRange(SecCmdUtils.SampleAlignments.ToArray)
        End Using
        If AliLst.Items.Count > 0 Then AliLst.SelectedIndex = 0
    End Sub

#End Region ' AutoCAD Procedures

End Class
