Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

''' <summary>
''' Cut and fill volumes between a base surface and a comparison surface or a fixed elevation,
''' optionally inside a closed boundary, reported to the command line. Fill is where the
''' comparison lies above the base, cut where it lies below.
''' </summary>
Partial Public Class SurVolumes

#Region " Class Members "

    ''' <summary>Boundary vertices in plan, empty when none is selected</summary>
    Dim BndLst As New List(Of Point3d)
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurVolCal"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim StaTim As Date = Now
        Dim CutVol As Double, FilVol As Double, AreVal As Double
        Dim ElvLev As Double = GenStrings.ToDouble(ElvVal.Text)
        Dim UseBnd As Boolean = BndUse.Checked AndAlso BndLst.Count >= 3

        EchoString(ActEdt, "DS> Calculating Volumes ... ", False)
        GenSystem.DoEvents()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim BasTri As List(Of Triangle) = Surfaces.Triangles(BasNam.Text)
            Dim CmpTri As List(Of Triangle) = If(CmpSur.Checked, Surfaces.Triangles(CmpNam.Text), Nothing)
            Calculate(BasTri, CmpTri, ElvLev, If(UseBnd, BndLst, Nothing), CutVol, FilVol, AreVal)
        End Using
        EchoString(ActEdt, "DS> Calculating Volumes ... " & Now.Subtract(StaTim).TotalSeconds.ToString("0.0000 Seconds"), True)
        EchoString(ActEdt, "DS> Volume from [" & BasNam.Text & "] to " & If(CmpSur.Checked, "[" & CmpNam.Text & "]", "Elevation " & ElvLev.ToString("0.000")) &
                   If(UseBnd, " inside Boundary", ""), True)
        EchoString(ActEdt, "DS> Cut: " & CutVol.ToString("0.000") & ", Fill: " & FilVol.ToString("0.000") &
                   ", Net (Fill - Cut): " & (FilVol - CutVol).ToString("0.000") & ", Area: " & AreVal.ToString("0.000"), True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CmpSur", CmpSur.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ElvVal", ElvVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "BasNam", BasNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "CmpNam", CmpNam.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        CmpSur.Checked = RegGetValue("TaltaZa", ObjKey, "CmpSur", True)
        CmpElv.Checked = Not CmpSur.Checked
        ElvVal.Text = RegGetValue("TaltaZa", ObjKey, "ElvVal", "0.0")
        BndUse.Checked = False
        SelBnd.Enabled = False

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SurArr As String() = KeyArray(Surfaces.GetNameDict)
            BasNam.Items.AddRange(SurArr)
            CmpNam.Items.AddRange(SurArr)
        End Using
        If BasNam.Items.Count > 0 Then
            ' * The last surfaces used are chosen again when the drawing still has them
            Dim OldBas As String = RegGetValue("TaltaZa", ObjKey, "BasNam", "")
            Dim OldCmp As String = RegGetValue("TaltaZa", ObjKey, "CmpNam", "")
            BasNam.Text = If(BasNam.Items.Contains(OldBas), OldBas, BasNam.Items.Item(0))
            CmpNam.Text = If(CmpNam.Items.Contains(OldCmp), OldCmp, CmpNam.Items.Item(Math.Min(1, CmpNam.Items.Count - 1)))
        Else
            ' With no surfaces there is nothing to measure, so OK stays disabled.
            Me.Accept.Enabled = False
        End If

    End Sub

    Private Sub SelBnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelBnd.Click
        ' The dialog steps aside so the user can pick in the drawing.
        FormHide(ActEdt, Me, False)
        Dim EntOpt As New PromptEntityOptions(vbLf & "DS> Select Closed Boundary: ")
        Dim EntRes As PromptEntityResult = ActEdt.GetEntity(EntOpt)
        If EntRes.Status = PromptStatus.OK Then
            Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim BndCrv As Curve = TryCast(EntRes.ObjectId.GetObject(OpenMode.ForRead), Curve)
                If BndCrv IsNot Nothing AndAlso BndCrv.Closed Then
                    BndLst = SupExtCurve.DeCurved(BndCrv).Closed(False, 0.0)
                    BndStr.Text = "(" & BndLst.Count.ToString & ") Vertices"
                Else
                    EchoString(ActEdt, "DS> Boundary Not Closed!", True)
                End If
            End Using
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub CmpOpt_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmpSur.CheckedChanged, CmpElv.CheckedChanged
        CmpNam.Enabled = CmpSur.Checked
        ElvVal.Enabled = CmpElv.Checked
    End Sub

    Private Sub BndUse_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles BndUse.CheckedChanged
        SelBnd.Enabled = BndUse.Checked
    End Sub

#End Region ' AutoCAD Procedures

#Region " Volume Procedures "

    ''' <summary>
    ''' Cut and fill (both positive) and the plan area measured between base triangles and
    ''' comparison triangles, or the level ElvLev when CmpTri is Nothing, inside BndPnt when given.
    ''' Each base triangle is cut by the boundary and by every comparison triangle it overlaps; on
    ''' each piece both surfaces are planes, so the difference is linear and is integrated exactly.
    ''' </summary>
    Friend Shared Sub Calculate(BasTri As List(Of Triangle), CmpTri As List(Of Triangle), ElvLev As Double, BndPnt As List(Of Point3d),
                                ByRef CutVol As Double, ByRef FilVol As Double, ByRef AreVal As Double)
        CutVol = 0 : FilVol = 0 : AreVal = 0
        Dim BndPth As Clipper2Lib.PathsD = Nothing
        If BndPnt IsNot Nothing Then
            BndPth = New Clipper2Lib.PathsD From {New Clipper2Lib.PathD(BndPnt.Select(Function(CurPnt) New Clipper2Lib.PointD(CurPnt.X, CurPnt.Y)))}
        End If
        Dim CmpExt As List(Of Extents3d) = Nothing
        If CmpTri IsNot Nothing Then CmpExt = CmpTri.Select(Function(CurTri) SupExtPoint3d.Extents(CurTri.Points)).ToList
        For Each CurTri As Triangle In BasTri
            ' * The base triangle, cut down to the boundary when there is one
            Dim PceLst As New List(Of List(Of Point2d))
            Dim TriPce As New List(Of Point2d) From {SupExtPoint3d.To2D(CurTri.PointA), SupExtPoint3d.To2D(CurTri.PointB), SupExtPoint3d.To2D(CurTri.PointC)}
            If BndPth Is Nothing Then
                PceLst.Add(TriPce)
            Else
                Dim TriPth As New Clipper2Lib.PathsD From {New Clipper2Lib.PathD(TriPce.Select(Function(CurPnt) New Clipper2Lib.PointD(CurPnt.X, CurPnt.Y)))}
                For Each InsPth As Clipper2Lib.PathD In Clipper2Lib.Clipper.Intersect(TriPth, BndPth, Clipper2Lib.FillRule.NonZero, 6)
                    PceLst.Add(InsPth.Select(Function(CurPnt) New Point2d(CurPnt.x, CurPnt.y)).ToList)
                Next
            End If
            Dim TriExt As Extents3d = SupExtPoint3d.Extents(CurTri.Points)
            For Each CurPce As List(Of Point2d) In PceLst
                If CmpTri Is Nothing Then
                    AddPiece(CurPce, Function(CurPnt) ElvLev - CurTri.ElevationAt(CurPnt), CutVol, FilVol, AreVal)
                    Continue For
                End If
                For CmpIdx As Integer = 0 To CmpTri.Count - 1
                    Dim OthExt As Extents3d = CmpExt(CmpIdx)
                    If OthExt.MinPoint.X > TriExt.MaxPoint.X OrElse OthExt.MaxPoint.X < TriExt.MinPoint.X OrElse
                       OthExt.MinPoint.Y > TriExt.MaxPoint.Y OrElse OthExt.MaxPoint.Y < TriExt.MinPoint.Y Then Continue For
                    Dim OthTri As Triangle = CmpTri(CmpIdx)
                    ' * The piece clipped by the three sides of the comparison triangle, taken counter-clockwise
                    Dim OthCrn As New List(Of Point2d) From {SupExtPoint3d.To2D(OthTri.PointA), SupExtPoint3d.To2D(OthTri.PointB), SupExtPoint3d.To2D(OthTri.PointC)}
                    If SignedArea(OthCrn) < 0 Then OthCrn.Reverse()
                    Dim OvrPce As List(Of Point2d) = CurPce
                    For EdgIdx As Integer = 0 To 2
                        Dim EdgBeg As Point2d = OthCrn(EdgIdx), EdgEnd As Point2d = OthCrn((EdgIdx + 1) Mod 3)
                        OvrPce = ClipHalf(OvrPce, Function(CurPnt) (EdgEnd.X - EdgBeg.X) * (CurPnt.Y - EdgBeg.Y) - (EdgEnd.Y - EdgBeg.Y) * (CurPnt.X - EdgBeg.X))
                        If OvrPce.Count < 3 Then Exit For
                    Next
                    If OvrPce.Count >= 3 Then AddPiece(OvrPce, Function(CurPnt) OthTri.ElevationAt(CurPnt) - CurTri.ElevationAt(CurPnt), CutVol, FilVol, AreVal)
                Next
            Next
        Next
    End Sub

    ''' <summary>Add a piece's positive difference to fill and its negative difference to cut, and its area</summary>
    Private Shared Sub AddPiece(CurPce As List(Of Point2d), DifFun As Func(Of Point3d, Double), ByRef CutVol As Double, ByRef FilVol As Double, ByRef AreVal As Double)
        Dim DifFlt As Func(Of Point2d, Double) = Function(CurPnt) DifFun(New Point3d(CurPnt.X, CurPnt.Y, 0))
        FilVol += Integral(ClipHalf(CurPce, DifFlt), DifFlt)
        CutVol -= Integral(ClipHalf(CurPce, Function(CurPnt) -DifFlt(CurPnt)), DifFlt)
        AreVal += Math.Abs(SignedArea(CurPce))
    End Sub

    ''' <summary>
    ''' The integral of a linear function over a polygon, by a fan of triangles each weighted by
    ''' the function at its centroid; the sign follows the polygon's area being taken positive.
    ''' </summary>
    Private Shared Function Integral(CurPce As List(Of Point2d), LinFun As Func(Of Point2d, Double)) As Double
        Dim SumAre As Double = 0, SumVal As Double = 0
        For PntIdx As Integer = 1 To CurPce.Count - 2
            Dim FanAre As Double = SignedArea({CurPce(0), CurPce(PntIdx), CurPce(PntIdx + 1)}.ToList)
            ' * Pieces without area (slivers, vertical faces) add nothing
            If Math.Abs(FanAre) < 0.000000000001 Then Continue For
            Dim CtrPnt As New Point2d((CurPce(0).X + CurPce(PntIdx).X + CurPce(PntIdx + 1).X) / 3, (CurPce(0).Y + CurPce(PntIdx).Y + CurPce(PntIdx + 1).Y) / 3)
            SumAre += FanAre
            SumVal += FanAre * LinFun(CtrPnt)
        Next
        Return If(SumAre < 0, -SumVal, SumVal)
    End Function

    ''' <summary>The part of a polygon where a linear function is zero or more (one Sutherland-Hodgman step)</summary>
    Private Shared Function ClipHalf(CurPce As List(Of Point2d), LinFun As Func(Of Point2d, Double)) As List(Of Point2d)
        Dim OutPce As New List(Of Point2d)
        For PntIdx As Integer = 0 To CurPce.Count - 1
            Dim CurPnt As Point2d = CurPce(PntIdx), NxtPnt As Point2d = CurPce((PntIdx + 1) Mod CurPce.Count)
            Dim CurVal As Double = LinFun(CurPnt), NxtVal As Double = LinFun(NxtPnt)
            If CurVal >= 0 Then OutPce.Add(CurPnt)
            If (CurVal >= 0) <> (NxtVal >= 0) Then
                Dim CrsFac As Double = CurVal / (CurVal - NxtVal)
                OutPce.Add(New Point2d(CurPnt.X + (NxtPnt.X - CurPnt.X) * CrsFac, CurPnt.Y + (NxtPnt.Y - CurPnt.Y) * CrsFac))
            End If
        Next
        Return OutPce
    End Function

    ''' <summary>The plan area of a polygon, positive when counter-clockwise</summary>
    Private Shared Function SignedArea(CurPce As List(Of Point2d)) As Double
        Dim SgnAre As Double = 0
        For PntIdx As Integer = 0 To CurPce.Count - 1
            Dim CurPnt As Point2d = CurPce(PntIdx), NxtPnt As Point2d = CurPce((PntIdx + 1) Mod CurPce.Count)
            SgnAre += CurPnt.X * NxtPnt.Y - NxtPnt.X * CurPnt.Y
        Next
        Return SgnAre / 2
    End Function

#End Region ' Volume Procedures

End Class
