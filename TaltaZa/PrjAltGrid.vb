Imports System.Globalization
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Draws the grid of the alternate system over the view: polylines along constant alternate X
''' and Y at an interval of that system's units (degrees for a geographic one), on a layer.
''' </summary>
Public Class PrjAltGrid

    ''' <summary>
    ''' Registry key under which the last interval and layer name are kept between runs of the grid
    ''' form.
    ''' </summary>
    Private Const CmdNam As String = "PrjAltGrd"
    ''' <summary>
    ''' Each grid line is sampled at SegCnt + 1 = 21 evenly spaced points across the alternate box.
    ''' Once transformed back into the drawing system, a line that bends there becomes 20 polyline
    ''' segments rather than one straight chord.
    ''' </summary>
    Private Const SegCnt As Integer = 20

    Private Sub PrjAltGrid_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "Alternate System Grid - " & AppAltSys
        ' The default interval depends on the kind of alternate system: 100 units for a projected
        ' one and 0.01 for a geographic one.
        GrdInt.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "GrdInt", If(Project.IsProjected(AppAltSys), "100", "0.01"))
        LayNam.Text = GenRegistry.RegGetValue("TaltaZa", CmdNam, "LayNam", "ALT-GRID")
    End Sub

    Private Sub BtnDrw_Click(sender As Object, e As EventArgs) Handles BtnDrw.Click
        Dim IntVal As Double
        ' The interval is read with the invariant culture, so a decimal point is expected in any
        ' locale. Zero or negative values are rejected because the Step loops below would never
        ' advance.
        If Not Double.TryParse(GrdInt.Text, NumberStyles.Float, CultureInfo.InvariantCulture, IntVal) OrElse IntVal <= 0 Then
            EchoString(ActEdt, "DS> Invalid Interval: " & GrdInt.Text, True)
            Exit Sub
        End If
        ' An empty layer name falls back to layer "0".
        If GenStrings.IsInvalid(LayNam.Text) Then LayNam.Text = "0"
        ' * The view's box in the alternate system
        Dim DwgSys As String = DwgCodeGet()
        Dim AltExt As New Extents3d
        ' The corners of the current window are transformed and the extents grow around them. The
        ' box is therefore axis-aligned in the alternate system and covers the whole transformed
        ' view.
        For Each CrnPnt As Point3d In Project.TransformPoints(DwgSys, AppAltSys, CurrWindow(ActEdt))
            AltExt.AddPoint(CrnPnt)
        Next
        ' This gives the first multiple of the interval at or above the box's lower edge. For
        ' example, a minimum X of 1234.5 with interval 100 gives Ceiling(12.345) = 13, so 1300.
        Dim MinX As Double = Math.Ceiling(AltExt.MinPoint.X / IntVal) * IntVal, MinY As Double = Math.Ceiling(AltExt.MinPoint.Y / IntVal) * IntVal
        ' This estimates the number of lines in both families. A box running from 1300 to 2560 in
        ' X with interval 100 adds 12.6 for X alone. Above 500 the command stops before saving
        ' settings or drawing anything.
        Dim LinCnt As Double = (AltExt.MaxPoint.X - MinX) / IntVal + (AltExt.MaxPoint.Y - MinY) / IntVal
        If LinCnt > 500 Then
            EchoString(ActEdt, "DS> Too Many Grid Lines, Raise The Interval!", True)
            Exit Sub
        End If
        ' Settings are saved only after the interval and line count have passed their checks.
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "GrdInt", GrdInt.Text)
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "LayNam", LayNam.Text)
        Dim PlyCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' The layer is ensured, with colour 8, before any polyline is assigned to it.
            SupExtDatabase.LayerAdd(ActDbs, LayNam.Text, 8)
            Dim GrdLst As New List(Of List(Of Point3d))
            ' The upper bound is padded by a thousandth of the interval. Without it, rounding in
            ' the accumulated Step could drop a line that falls exactly on the box's maximum edge.
            For AltX As Double = MinX To AltExt.MaxPoint.X + IntVal / 1000 Step IntVal
                Dim AltLst As New List(Of Point3d)
                For SegIdx As Integer = 0 To SegCnt
                    ' These are lines of constant alternate X, with Y sampled from the box's
                    ' minimum to its maximum.
                    AltLst.Add(New Point3d(AltX, AltExt.MinPoint.Y + (AltExt.MaxPoint.Y - AltExt.MinPoint.Y) * SegIdx / SegCnt, 0))
                Next
                GrdLst.Add(AltLst)
            Next
            For AltY As Double = MinY To AltExt.MaxPoint.Y + IntVal / 1000 Step IntVal
                Dim AltLst As New List(Of Point3d)
                For SegIdx As Integer = 0 To SegCnt
                    ' These are lines of constant alternate Y, with X sampled across the full box
                    ' width.
                    AltLst.Add(New Point3d(AltExt.MinPoint.X + (AltExt.MaxPoint.X - AltExt.MinPoint.X) * SegIdx / SegCnt, AltY, 0))
                Next
                GrdLst.Add(AltLst)
            Next
            For Each AltLst As List(Of Point3d) In GrdLst
                ' The whole sampled list is transformed back into the drawing system in one call
                ' and becomes a single lightweight polyline.
                Dim NewPly As Polyline = SupExtBlockRec.AddLwPolyline(ActSpc, Project.TransformPoints(AppAltSys, DwgSys, AltLst), Nothing)
                NewPly.Layer = LayNam.Text
                PlyCnt += 1
            Next
            ' Without this commit the layer and polylines would be discarded when the transaction
            ' is disposed.
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & PlyCnt & ") Grid Lines Drawn, " & AppAltSys, True)
        DialogResult = DialogResult.OK
    End Sub

End Class
