Imports System.Globalization
Imports Clipper2Lib
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A dialog that sets the SWMM subcatchment properties of closed polylines from their outline, a
''' surface and the impervious outlines on a layer: Area (acres in foot drawings, hectares
''' otherwise), Width (area over the longest distance across), %Slope (the mean slope of the
''' surface under it) and %Imperv (the share covered by impervious outlines). They are
''' stored as the polylines' SubCatchments data, with a Name where none is kept, which is what
''' EpaSwmmImport stores and EpaSwmmCmdUtils.MakeInput writes.
''' </summary>
Partial Public Class EpaSwmmSurface

    Dim OidLst As New List(Of ObjectId)
    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "EpaSwmSur"

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        ' * Drawing units to feet (acres) or meters (hectares)
        Dim UseFet As Boolean = {1, 2, 3, 21}.Contains(InsUnits(ActEdt))
        Dim UntScl As Double = UnitScale(-1, If(UseFet, 2, 6))
        Dim AreDiv As Double = If(UseFet, 43560.0, 10000.0)
        Dim CatCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim TriLst As List(Of Triangle) = Surfaces.Triangles(SurNam.Text)
            ' * Impervious outlines, all turned counter-clockwise so overlaps add up once
            Dim ImpPth As New PathsD
            If GenStrings.IsValid(ImpLay.Text) Then
                Dim BlkRec As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForRead)
                For Each EntOid As ObjectId In BlkRec
                    Dim ImpPln As Polyline = TryCast(EntOid.GetObject(OpenMode.ForRead), Polyline)
                    If ImpPln Is Nothing OrElse Not ImpPln.Closed OrElse Not ImpPln.Layer.Equals(ImpLay.Text, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim CurPth As PathD = ToPath(EpaSwmmCmdUtils.PolylinePoints(ImpPln))
                    If Not Clipper.IsPositive(CurPth) Then CurPth.Reverse()
                    ImpPth.Add(CurPth)
                Next
            End If
            For Each CurOid As ObjectId In OidLst
                Dim CurPln As Polyline = CurOid.GetObject(OpenMode.ForRead)
                If Not CurPln.Closed OrElse CurPln.NumberOfVertices < 3 Then Continue For
                Dim PlnPnt As List(Of Point3d) = EpaSwmmCmdUtils.PolylinePoints(CurPln)
                Dim PlnAre As Double = SupExtPoint3d.Area(PlnPnt)
                Dim DatKey As String = EntityData.TableKey("SubCatchments")
                Dim DatDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurPln, "DSMW_XDATA")
                Dim NewDic As New Dictionary(Of String, String)
                ' A polyline without a name is named after its handle
                If Not DatDic.ContainsKey("Name") OrElse GenStrings.IsInvalid(DatDic("Name")) Then NewDic.Add("Name", "S" & CurOid.Handle.Value.ToString("X"))
                NewDic.Add("Area", Num(PlnAre * UntScl * UntScl / AreDiv))
                ' * Width: the area over the longest overland flow length, taken as the longest
                '   distance between two vertices
                Dim FloLen As Double = 0
                For Each BegPnt As Point3d In PlnPnt
                    For Each EndPnt As Point3d In PlnPnt
                        FloLen = Math.Max(FloLen, BegPnt.DistanceTo(EndPnt))
                    Next
                Next
                NewDic.Add("Width", Num(PlnAre * UntScl / FloLen))
                ' * Slope: mean of the surface triangles, weighted by their plan area inside
                Dim SlpSum As Double = 0
                Dim TriSum As Double = 0
                Dim PlnExt As Extents3d = SupExtPoint3d.Extents(PlnPnt)
                For Each CurTri As Triangle In TriLst
                    If CurTri.Points.Max(Function(CurPnt) CurPnt.X) < PlnExt.MinPoint.X OrElse CurTri.Points.Min(Function(CurPnt) CurPnt.X) > PlnExt.MaxPoint.X OrElse
                       CurTri.Points.Max(Function(CurPnt) CurPnt.Y) < PlnExt.MinPoint.Y OrElse CurTri.Points.Min(Function(CurPnt) CurPnt.Y) > PlnExt.MaxPoint.Y Then Continue For
                    Dim TriAre As Double = Math.Abs(Clipper.Area(Clipper.Intersect(New PathsD From {ToPath(CurTri.Points)}, New PathsD From {ToPath(PlnPnt)}, FillRule.NonZero, 4)))
                    SlpSum += CurTri.Slope * TriAre
                    TriSum += TriAre
                Next
                If TriSum > 0 Then NewDic.Add("%Slope", Num(SlpSum / TriSum))
                ' * Impervious: the part of the outline the impervious outlines cover
                If ImpPth.Count > 0 Then
                    Dim ImpAre As Double = Clipper.Area(Clipper.Intersect(New PathsD From {ToPath(PlnPnt)}, ImpPth, FillRule.NonZero, 4))
                    NewDic.Add("%Imperv", Num(Math.Abs(ImpAre) / PlnAre * 100))
                End If
                EntityData.SetDataDict(CurOid, DatKey, NewDic)
                CatCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & CatCnt & ") Subcatchments Updated.", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Settings are saved on every close, including Cancel.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SurNam", SurNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ImpLay", ImpLay.Text)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ImpLay.Text = RegGetValue("TaltaZa", ObjKey, "ImpLay", "")
        ' The empty entry leaves the slope alone
        SurNam.Items.Add("")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            SurNam.Items.AddRange(KeyArray(Surfaces.GetNameDict))
        End Using
        Dim SurStr As String = RegGetValue("TaltaZa", ObjKey, "SurNam", "")
        SurNam.Text = If(SurNam.Items.Contains(SurStr), SurStr, "")

    End Sub

    Private Sub SelObj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelObj.Click
        ' The dialog is hidden so the user can pick in the drawing, and it is shown again whatever
        ' the prompt returns.
        FormHide(ActEdt, Me, False)
        Dim SelFlt As New Bricscad.EditorInput.SelectionFilter({New TypedValue(DxfCode.Start, "LWPOLYLINE")})
        Dim SelRes = ActEdt.GetSelection(SelFlt)
        If SelRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            OidLst = New List(Of ObjectId)(SelRes.Value.GetObjectIds)
            ResStr.Text = "(" & OidLst.Count.ToString & ") Objects"
            Me.Accept.Enabled = True
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    Private Sub ShoHlp_Click(ByVal Sender As Object, ByVal Click As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt, ObjKey)
    End Sub

    ''' <summary>Return a number as stored: invariant, up to four decimals</summary>
    Private Function Num(CurVal As Double) As String
        Return CurVal.ToString("0.####", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Return points as a clipping path in plan</summary>
    Private Function ToPath(PntLst As List(Of Point3d)) As PathD
        Return New PathD(PntLst.Select(Function(CurPnt) New PointD(CurPnt.X, CurPnt.Y)))
    End Function

End Class
