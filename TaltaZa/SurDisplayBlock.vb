Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' The display of a surface: its insertions in model space shown or hidden and put on a layer
''' (made when the drawing lacks it).
''' </summary>
Partial Public Class SurDisplayBlock

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurDisBlk"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim RefCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            If GenStrings.IsValid(LayNam.Text) Then SurFormUtils.LayerId(ActTrn, LayNam.Text.Trim, -1)
            For Each SurRef As BlockReference In SurfaceRefs(SurNam.Text)
                SurRef.UpgradeOpen()
                SurRef.Visible = ShoBlk.Checked
                If GenStrings.IsValid(LayNam.Text) Then SurRef.Layer = LayNam.Text.Trim
                RefCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Surface [" & SurNam.Text & "] (" & RefCnt & ") Insertions " & If(ShoBlk.Checked, "Shown", "Hidden") &
                   If(GenStrings.IsValid(LayNam.Text), " on Layer [" & LayNam.Text.Trim & "]", ""), True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            LayNam.Items.AddRange(KeyArray(SupExtDatabase.LayerDictionary(ActDbs)))
        End Using

        ' With no surfaces there is nothing to show, so OK stays disabled.
        Accept.Enabled = SurFormUtils.FillNames(SurNam, ObjKey)

    End Sub

    Private Sub SurNam_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SurNam.SelectedIndexChanged
        ' * The choices start from the first insertion of the surface
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SurRef As BlockReference = SurfaceRefs(SurNam.Text).FirstOrDefault
            ShoBlk.Checked = SurRef Is Nothing OrElse SurRef.Visible
            LayNam.Text = If(SurRef Is Nothing, "", SurRef.Layer)
        End Using
    End Sub

#End Region ' AutoCAD Procedures

#Region " Surface Procedures "

    ''' <summary>The insertions of a surface in model space, open for read</summary>
    Private Shared Function SurfaceRefs(SurNam As String) As List(Of BlockReference)
        SurfaceRefs = New List(Of BlockReference)
        Dim SurBtr As BlockTableRecord = SupExtDatabase.BlockRecByName(ActDbs, SurNam, OpenMode.ForRead)
        If SurBtr Is Nothing Then Exit Function
        For Each EntOid As ObjectId In SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead)
            Dim SurRef As BlockReference = TryCast(EntOid.GetObject(OpenMode.ForRead), BlockReference)
            If SurRef IsNot Nothing AndAlso SurRef.BlockTableRecord = SurBtr.ObjectId Then SurfaceRefs.Add(SurRef)
        Next
    End Function

#End Region ' Surface Procedures

End Class
