Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' Ground elevations from the web elevation service (ComWebElev) over a window of the drawing,
''' whose coordinate system places it on the earth: the samples as they come or on a grid of a
''' spacing, built into a surface or drawn as points. Elevations come in metres and are scaled
''' to the drawing units.
''' </summary>
Partial Public Class SurWebElev

#Region " Class Members "

    ''' <summary>The window picked in the drawing, in drawing coordinates</summary>
    Dim AreExt As Extents3d
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurWebElv"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim StaTim As Date = Now
        Dim ZomNum As Integer = CInt(ZomLev.Value)
        Dim GrdVal As Double = Math.Abs(GenStrings.ToDouble(GrdSpc.Text))
        Dim UniScl As Double = SupExtUnits.UnitScale(6, -1)

        EchoString(ActEdt, "DS> Obtaining Web Elevations ... ", False)
        GenSystem.DoEvents()
        ' * The request reaches two samples beyond the window, so a grid covers the window's edges
        Dim MrgDis As Double = 2 * 40075016.686 / 2 ^ ZomNum / 16 * UniScl
        Dim ReqExt As New Extents3d(AreExt.MinPoint - New Vector3d(MrgDis, MrgDis, 0), AreExt.MaxPoint + New Vector3d(MrgDis, MrgDis, 0))
        Dim GeoExt As Extents3d = Project.TransformExtents(Project.DwgCodeGet, "LL84", ReqExt)
        Dim WebDtm As New ComWebElev(ComWebElev.WebProvider.None)
        Dim RefPnt As List(Of Point3d) = Project.FromLatLon(WebDtm.TilePoints(GeoExt, ZomNum))
        RefPnt = RefPnt.Select(Function(CurPnt) New Point3d(CurPnt.X, CurPnt.Y, CurPnt.Z * UniScl)).ToList
        EchoString(ActEdt, "DS> Obtaining Web Elevations ... " & Now.Subtract(StaTim).TotalSeconds.ToString("0.0000 Seconds"), True)

        Dim OutPnt As List(Of Point3d)
        If GrdVal > 0 AndAlso RefPnt.Count >= 3 Then
            ' * Grid nodes over the window from a triangulation of the samples
            Dim RefSur As New TinSurface
            RefSur.ShowPrompt(False)
            RefSur.SetPoints(RefPnt)
            RefSur.Build(False)
            Dim GrdSur As New GridSurface(GenDateTime.DateTimeKey(Nothing), AreExt, GrdVal)
            GrdSur.ApplyTriangulation(RefSur)
            OutPnt = GrdSur.Points
        Else
            OutPnt = RefPnt.Where(Function(CurPnt) CurPnt.X >= AreExt.MinPoint.X AndAlso CurPnt.X <= AreExt.MaxPoint.X AndAlso
                                                   CurPnt.Y >= AreExt.MinPoint.Y AndAlso CurPnt.Y <= AreExt.MaxPoint.Y).ToList
        End If
        EchoString(ActEdt, "DS> Total of (" & OutPnt.Count & ") Web Elevation Points Obtained.", True)

        If OutSur.Checked Then
            Dim WebSur As New TinSurface
            WebSur.Name = SurNam.Text
            WebSur.SetPoints(OutPnt)
            WebSur.Build(True)
        Else
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim MdlSpc As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
                For Each CurPnt As Point3d In OutPnt
                    MdlSpc.AddPoint(CurPnt)
                Next
                ActTrn.Commit()
            End Using
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ZomLev", CInt(ZomLev.Value))
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdSpc", GrdSpc.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "OutSur", OutSur.Checked)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        ZomLev.Value = CInt(RegGetValue("TaltaZa", ObjKey, "ZomLev", 15))
        GrdSpc.Text = RegGetValue("TaltaZa", ObjKey, "GrdSpc", "0.0")
        OutSur.Checked = RegGetValue("TaltaZa", ObjKey, "OutSur", True)
        OutPts.Checked = Not OutSur.Checked
        SurNam.Text = GenDateTime.DateTimeKey(Nothing)
        ' With no window there is nothing to ask for, so OK waits for one.
        Me.Accept.Enabled = False

    End Sub

    Private Sub SelAre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelAre.Click
        ' The dialog steps aside so the user can pick in the drawing.
        FormHide(ActEdt, Me, False)
        Dim BegRes As PromptPointResult = ActEdt.GetPoint(New PromptPointOptions(vbLf & "DS> First Corner: "))
        If BegRes.Status = PromptStatus.OK Then
            Dim EndRes As PromptPointResult = ActEdt.GetCorner(New PromptCornerOptions(vbLf & "DS> Opposite Corner: ", BegRes.Value))
            If EndRes.Status = PromptStatus.OK Then
                AreExt = New Extents3d
                AreExt.AddPoint(New Point3d(BegRes.Value.X, BegRes.Value.Y, 0))
                AreExt.AddPoint(New Point3d(EndRes.Value.X, EndRes.Value.Y, 0))
                AreStr.Text = (AreExt.MaxPoint.X - AreExt.MinPoint.X).ToString("0.00") & " x " & (AreExt.MaxPoint.Y - AreExt.MinPoint.Y).ToString("0.00")
                Me.Accept.Enabled = True
            End If
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub OutOpt_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutSur.CheckedChanged, OutPts.CheckedChanged
        SurNam.Enabled = OutSur.Checked
    End Sub

#End Region ' AutoCAD Procedures

End Class
