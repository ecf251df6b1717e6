Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Draws a map coordinate grid over a window: grid lines, or crosses (ticks) where the grid lines
''' meet, at a chosen interval, with the easting labels along the bottom edge and the northing
''' labels along the left edge.
''' </summary>
Partial Public Class DrwMapGrid

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "DrwMapGrd"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        ' Abs makes a negative interval, tick size or text height act as its positive value.
        Dim IntDst As Double = Math.Abs(ToDouble(IntVal.Text))
        ' Min and Max let the corners be typed or picked in either order; SelWin_Click writes the
        ' picked corners unsorted.
        Dim BegX As Double = Math.Min(ToDouble(MinX.Text), ToDouble(MaxX.Text))
        Dim EndX As Double = Math.Max(ToDouble(MinX.Text), ToDouble(MaxX.Text))
        Dim BegY As Double = Math.Min(ToDouble(MinY.Text), ToDouble(MaxY.Text))
        Dim EndY As Double = Math.Max(ToDouble(MinY.Text), ToDouble(MaxY.Text))
        Dim TicHaf As Double = Math.Abs(ToDouble(TicSiz.Text)) / 2
        Dim TxtSiz As Double = Math.Abs(ToDouble(TxtHgt.Text))
        Dim FmtStr As String = FormatStr(CInt(DecNum.Value), False)
        ' The divisions by IntDst below need a nonzero interval, and a window of zero width or
        ' height leaves no grid.
        If IntDst = 0 OrElse EndX = BegX OrElse EndY = BegY Then
            EchoString(ActEdt, "DS> Interval and window must not be empty", True)
            Exit Sub
        End If

        ' * Grid values: the multiples of the interval inside the window
        Dim XvlLst As New List(Of Double)
        ' Example: BegX 105, EndX 390 and interval 100 give indexes Ceiling(1.05) = 2 to
        ' Floor(3.9) = 3, so the values 200 and 300. The 0.000001 slack keeps a bound that sits on
        ' a multiple, such as 200, when the division comes out a hair off.
        For CurIdx As Long = CLng(Math.Ceiling(BegX / IntDst - 0.000001)) To CLng(Math.Floor(EndX / IntDst + 0.000001))
            XvlLst.Add(CurIdx * IntDst)
        Next
        Dim YvlLst As New List(Of Double)
        For CurIdx As Long = CLng(Math.Ceiling(BegY / IntDst - 0.000001)) To CLng(Math.Floor(EndY / IntDst + 0.000001))
            YvlLst.Add(CurIdx * IntDst)
        Next

        ' LinCnt counts Line entities for the closing report.
        Dim LinCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            ' * Lines across the window, or a cross at every grid point
            If GrdLin.Checked Then
                ' Each easting gets a line from the bottom edge to the top edge, and each northing
                ' a line from the left edge to the right.
                For Each CurX As Double In XvlLst
                    AddLine(CurBtr, CurX, BegY, CurX, EndY)
                    LinCnt += 1
                Next
                For Each CurY As Double In YvlLst
                    AddLine(CurBtr, BegX, CurY, EndX, CurY)
                    LinCnt += 1
                Next
            Else
                For Each CurX As Double In XvlLst
                    For Each CurY As Double In YvlLst
                        ' Each tick is two lines of full length TicSiz centred on the grid point;
                        ' TicSiz 10 runs from X-5 to X+5.
                        AddLine(CurBtr, CurX - TicHaf, CurY, CurX + TicHaf, CurY)
                        AddLine(CurBtr, CurX, CurY - TicHaf, CurX, CurY + TicHaf)
                        LinCnt += 2
                    Next
                Next
            End If
            ' * Coordinate labels: eastings below the bottom edge, northings left of the left edge
            For Each CurX As Double In XvlLst
                ' The label's top centre sits half a text height below the bottom edge. The height
                ' is set on the object reopened for write in the same transaction.
                Dim TxtOid As ObjectId = AddMtext(CurBtr, New Point3d(CurX, BegY - TxtSiz / 2, 0), 0, AttachmentPoint.TopCenter, CurX.ToString(FmtStr))
                CType(TxtOid.GetObject(OpenMode.ForWrite), MText).TextHeight = TxtSiz
            Next
            For Each CurY As Double In YvlLst
                ' The middle-right attachment right-aligns each northing label half a text height
                ' left of the left edge, level with its grid line.
                Dim TxtOid As ObjectId = AddMtext(CurBtr, New Point3d(BegX - TxtSiz / 2, CurY, 0), 0, AttachmentPoint.MiddleRight, CurY.ToString(FmtStr))
                CType(TxtOid.GetObject(OpenMode.ForWrite), MText).TextHeight = TxtSiz
            Next
            ActTrn.Commit()
        End Using
        ' There is one label per easting and one per northing, whichever style was drawn.
        EchoString(ActEdt, "DS> Map grid: " & LinCnt & " lines, " & (XvlLst.Count + YvlLst.Count) & " labels", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' This also runs when Accept and Cancel close the form, so the options are saved either way.
    ''' The window corners are not saved; they are reset from the drawing extents on load.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "GrdLin", GrdLin.Checked)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TicSiz", TicSiz.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TxtHgt", TxtHgt.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "DecNum", DecNum.Value)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        IntVal.Text = RegGetValue("TaltaZa", ObjKey, "IntVal", "100.0")
        GrdLin.Checked = RegGetValue("TaltaZa", ObjKey, "GrdLin", True)
        ' The tick option is set opposite to the lines option so the pair starts consistent.
        GrdTic.Checked = Not GrdLin.Checked
        TicSiz.Text = RegGetValue("TaltaZa", ObjKey, "TicSiz", "10.0")
        TxtHgt.Text = RegGetValue("TaltaZa", ObjKey, "TxtHgt", "2.5")
        DecNum.Value = CDec(RegGetValue("TaltaZa", ObjKey, "DecNum", 0))

        ' * The window starts as the drawing extents
        Dim ExtMin As Point3d = ActDbs.Extmin
        Dim ExtMax As Point3d = ActDbs.Extmax
        ' When the maximum X is below the minimum, as in an empty drawing, the extents are not
        ' valid and the boxes keep their designer values.
        If ExtMax.X >= ExtMin.X Then
            MinX.Text = ExtMin.X.ToString("0.000") : MinY.Text = ExtMin.Y.ToString("0.000")
            MaxX.Text = ExtMax.X.ToString("0.000") : MaxY.Text = ExtMax.Y.ToString("0.000")
        End If
    End Sub

    Private Sub SelWin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelWin.Click
        FormHide(ActEdt, Me, False)
        Dim PntRes As Bricscad.EditorInput.PromptPointResult = ActEdt.GetPoint(vbCrLf & "DS> First corner:")
        If PntRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
            ' GetCorner drags a rectangle from the first corner as the other corner is chosen.
            Dim CorRes As Bricscad.EditorInput.PromptPointResult = ActEdt.GetCorner(New Bricscad.EditorInput.PromptCornerOptions(vbCrLf & "DS> Other corner:", PntRes.Value))
            If CorRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
                MinX.Text = PntRes.Value.X.ToString("0.000") : MinY.Text = PntRes.Value.Y.ToString("0.000")
                MaxX.Text = CorRes.Value.X.ToString("0.000") : MaxY.Text = CorRes.Value.Y.ToString("0.000")
            End If
        End If
        FormShow(ActEdt, Me, False)
    End Sub

    ''' <summary>
    ''' One handler serves both options, so the tick size box follows whichever of them changes.
    ''' </summary>
    Private Sub GrdOpt_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrdLin.CheckedChanged, GrdTic.CheckedChanged
        ' The tick size matters only for ticks.
        TicSiz.Enabled = GrdTic.Checked
    End Sub

#End Region ' AutoCAD Procedures

End Class
