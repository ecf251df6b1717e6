Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' The project tree palette (DwgPrjTre): what the drawing holds that TaltaZa made, read from the
''' drawing: survey points by group, figures, surfaces, alignments, parcels, boreholes and entity
''' data, each with its count. Refresh reads the drawing again.
''' </summary>
Partial Public Class AppProject

    ''' <summary>Add a branch of names under a heading that shows their count</summary>
    Private Sub AddBranch(BrnNam As String, NamLst As IEnumerable(Of String))
        Dim BrnNod As TreeNode = PrjTre.Nodes.Add(BrnNam, BrnNam & " (" & NamLst.Count.ToString & ")")
        For Each CurNam As String In NamLst
            BrnNod.Nodes.Add(CurNam)
        Next
    End Sub

    ''' <summary>Read the drawing into the tree</summary>
    Public Sub TreeLoad()
        PrjTre.BeginUpdate()
        PrjTre.Nodes.Clear()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * Survey points, with the groups that hold them
            Dim PntLst As List(Of SurveyPoint) = Points.GetAll()
            Dim PntNod As TreeNode = PrjTre.Nodes.Add("Points", "Points (" & PntLst.Count.ToString & ")")
            For Each GrpNam As String In Points.GroupNames()
                PntNod.Nodes.Add(GrpNam & " (" & Points.GetGroup(GrpNam).Count.ToString & ")")
            Next
            ' * Figures: the 3D polylines of model space, by name
            Dim FigLst As New List(Of String)
            For Each CurOid As ObjectId In ModelSpace(ActDbs, OpenMode.ForRead)
                Dim FigPl3 As Polyline3d = TryCast(CurOid.GetObject(OpenMode.ForRead), Polyline3d)
                If FigPl3 Is Nothing Then Continue For
                Dim FigNam As String = GenFigures.GetNameDesc(FigPl3).Item1
                FigLst.Add(If(GenStrings.IsValid(FigNam), FigNam, FigPl3.Handle.ToString))
            Next
            AddBranch("Figures", FigLst)
            AddBranch("Surfaces", Surfaces.GetNameDict().Keys)
            AddBranch("Alignments", Alignments.GetList())
            AddBranch("Parcels", Parcels.List())
            AddBranch("Boreholes", GeoBoreholes.GetAll().Select(Function(BorLog) BorLog.Tag))
            ' * Entity data: each table with the number of objects carrying it
            Dim DatLst As New List(Of String)
            For Each DatTbl As DataTable In EntityData.GetDataSet().Tables
                DatLst.Add(DatTbl.TableName & " (" & DatTbl.Rows.Count.ToString & ")")
            Next
            AddBranch("Entity Data", DatLst)
            ActTrn.Commit()
        End Using
        PrjTre.EndUpdate()
    End Sub

    Private Sub PrjRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrjRef.Click
        TreeLoad()
    End Sub

    Private Sub AppProject_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)
        TreeLoad()
    End Sub

End Class
