Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' A legal description's calls read into a new parcel from a point of beginning: each "thence"
''' call is a line by bearing and distance or a curve to the left or right by its chord bearing
''' and distance and its delta, as ParLegWriter writes them. The boundary is closed back to the
''' beginning.
''' </summary>
Public Class ParLegReader

    Private Const BrgPat As String = "([NS])\s*(\d+)°\s*(\d+)'\s*(\d+(?:\.\d+)?)""\s*([EW])"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        ParNam.Text = GenDateTime.DateTimeKey(Nothing)
        BegPnt.Text = "0,0"
        Me.KeyPreview = True

    End Sub

    Private Sub ParAdd_Click(sender As Object, e As EventArgs) Handles ParAdd.Click

        ' * The point of beginning, then one vertex per call
        Dim CrdStr As String() = BegPnt.Text.Split(","c)
        If CrdStr.Length < 2 OrElse Not IsNumeric(CrdStr(0)) OrElse Not IsNumeric(CrdStr(1)) Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Point of Beginning Not Valid: " & BegPnt.Text, True)
            Exit Sub
        End If
        Dim CurPnt As New Point2d(GenStrings.ToDouble(CrdStr(0)), GenStrings.ToDouble(CrdStr(1)))
        Dim VtxLst As New List(Of Point2d) From {CurPnt}
        Dim BulLst As New List(Of Double)
        For Each CalStr As String In Regex.Split(DesTxt.Text, "thence", RegexOptions.IgnoreCase).Skip(1)
            Dim BrgMat As Match = Regex.Match(CalStr, BrgPat)
            Dim DisMat As Match = Regex.Match(CalStr, "distance of\s*([\d.]+)", RegexOptions.IgnoreCase)
            If Not BrgMat.Success OrElse Not DisMat.Success Then Continue For
            Dim AziDeg As Double = GenConvert.Brg2Az(BrgMat.Value)
            Dim DisVal As Double = GenStrings.ToDouble(DisMat.Groups(1).Value)
            ' * A curve's bulge from its delta, turning left counter-clockwise
            Dim CurBul As Double = 0.0
            Dim DelMat As Match = Regex.Match(CalStr, "delta of\s*([\d°'"".\s]+)", RegexOptions.IgnoreCase)
            If CalStr.ToLower.Contains("curve") AndAlso DelMat.Success Then
                CurBul = Math.Tan(GenConvert.Dms2DD(DelMat.Groups(1).Value.Trim.TrimEnd(","c)) * Math.PI / 180.0 / 4)
                If CalStr.ToLower.Contains("right") Then CurBul = -CurBul
            End If
            CurPnt = New Point2d(CurPnt.X + DisVal * Math.Sin(AziDeg * Math.PI / 180.0), CurPnt.Y + DisVal * Math.Cos(AziDeg * Math.PI / 180.0))
            BulLst.Add(CurBul) : VtxLst.Add(CurPnt)
        Next
        ' * The call back to the beginning closes the boundary and is no vertex of its own
        If VtxLst.Count > 1 AndAlso VtxLst.Last.GetDistanceTo(VtxLst(0)) < 0.01 Then VtxLst.RemoveAt(VtxLst.Count - 1)
        If VtxLst.Count < 3 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Fewer Than Two Calls Read !!!", True)
            Exit Sub
        End If

        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Dim ParPln As New Polyline
            ParPln.SetDatabaseDefaults()
            For VtxIdx As Integer = 0 To VtxLst.Count - 1
                ParPln.AddVertexAt(VtxIdx, VtxLst(VtxIdx), If(VtxIdx < BulLst.Count, BulLst(VtxIdx), 0.0), 0, 0)
            Next
            Dim PlnOid As ObjectId = ModSpc.AppendEntity(ParPln)
            ActTrn.AddNewlyCreatedDBObject(ParPln, True)
            If Parcels.AddPolyline(ParNam.Text.Trim, PlnOid, "").IsNull Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcel Not Created (Name In Use Or No Area): " & ParNam.Text, True)
                ActTrn.Abort()
                Exit Sub
            End If
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Parcel " & ParNam.Text.Trim & " Created: " & VtxLst.Count & " Courses, Area " & Math.Abs(ParPln.Area).ToString("0.000"), True)
            ActTrn.Commit()
        End Using
        Me.Close()

    End Sub

    Private Sub DesCls_Click(sender As Object, e As EventArgs) Handles DesCls.Click

        Me.Close()

    End Sub

End Class
