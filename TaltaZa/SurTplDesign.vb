Imports System.IO
Imports System.Globalization
Imports System.Windows.Forms
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Template (typical section) design: a list of parts left and right of the centreline, each a
''' width and a slope in percent, kept in a plain template file and drawn as a cross-section.
''' </summary>
Partial Public Class SurTplDesign

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "SurTplDes"
    ''' <summary>
    ''' The template file last loaded or saved: offered by the next save and loaded again when
    ''' the dialog opens.
    ''' </summary>
    Dim LstFil As String = ""

#End Region ' Class Members

#Region " Template Procedures "

    ''' <summary>
    ''' The section as points (offset, rise) from the centreline, far left to far right. Each grid
    ''' row is one part on its side, listed outward from the centreline: its width runs on from the
    ''' end of the previous part of that side at its slope in percent (negative falls away from the
    ''' centreline). Rows without a width are skipped.
    ''' </summary>
    Private Function SectionPoints() As List(Of Point2d)
        Dim LftLst As New List(Of Point2d)
        Dim RgtLst As New List(Of Point2d)
        Dim LftPnt As New Point2d(0, 0)
        Dim RgtPnt As New Point2d(0, 0)
        For Each CurRow As DataGridViewRow In TplGrd.Rows
            If CurRow.IsNewRow Then Continue For
            Dim WidVal As Double = Math.Abs(ToDouble(System.Convert.ToString(CurRow.Cells(TplWid.Index).Value)))
            Dim SlpVal As Double = ToDouble(System.Convert.ToString(CurRow.Cells(TplSlp.Index).Value))
            If WidVal = 0 Then Continue For
            If String.Equals(System.Convert.ToString(CurRow.Cells(TplSid.Index).Value), "Left", StringComparison.OrdinalIgnoreCase) Then
                LftPnt = New Point2d(LftPnt.X - WidVal, LftPnt.Y + WidVal * SlpVal / 100)
                LftLst.Insert(0, LftPnt)
            Else
                RgtPnt = New Point2d(RgtPnt.X + WidVal, RgtPnt.Y + WidVal * SlpVal / 100)
                RgtLst.Add(RgtPnt)
            End If
        Next
        LftLst.Add(New Point2d(0, 0))
        LftLst.AddRange(RgtLst)
        Return LftLst
    End Function

    ''' <summary>
    ''' Reads a template file: a first line "Template 1", then one part a line as "Side Width
    ''' Slope", e.g. "Left 3.6 -2". With any other first line the grid is left as it is.
    ''' </summary>
    Private Sub LoadTemplate(ByVal FilNam As String)
        Dim FilLin As String() = File.ReadAllLines(FilNam)
        If FilLin.Length = 0 OrElse FilLin(0).Trim <> "Template 1" Then
            EchoString(ActEdt, "DS> Not A Template File: " & FilNam, True)
            Exit Sub
        End If
        TplGrd.Rows.Clear()
        For Each CurLin As String In FilLin.Skip(1)
            Dim Tokens As String() = CurLin.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If Tokens.Length < 3 Then Continue For
            ' * The side as the grid's list spells it
            Dim SidStr As String = If(String.Equals(Tokens(0), "Left", StringComparison.OrdinalIgnoreCase), "Left", "Right")
            TplGrd.Rows.Add(SidStr, Tokens(1), Tokens(2))
        Next
        LstFil = FilNam
        TplPic.Invalidate()
    End Sub

    ''' <summary>
    ''' Writes the grid in the layout LoadTemplate reads.
    ''' </summary>
    Private Sub SaveTemplate(ByVal FilNam As String)
        Using Sw As New StreamWriter(FilNam, False, System.Text.Encoding.Default)
            Sw.WriteLine("Template 1")
            For Each CurRow As DataGridViewRow In TplGrd.Rows
                If CurRow.IsNewRow Then Continue For
                Dim WidVal As Double = Math.Abs(ToDouble(System.Convert.ToString(CurRow.Cells(TplWid.Index).Value)))
                Dim SlpVal As Double = ToDouble(System.Convert.ToString(CurRow.Cells(TplSlp.Index).Value))
                Dim SidStr As String = If(String.Equals(System.Convert.ToString(CurRow.Cells(TplSid.Index).Value), "Left", StringComparison.OrdinalIgnoreCase), "Left", "Right")
                Sw.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", SidStr, WidVal, SlpVal))
            Next
        End Using
        LstFil = FilNam
    End Sub

#End Region ' Template Procedures

#Region " AutoCAD Procedures "

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim SecPnt As List(Of Point2d) = SectionPoints()
        If SecPnt.Count < 2 Then
            EchoString(ActEdt, "DS> Template Has No Parts!", True)
            Exit Sub
        End If

        ' * The section is drawn with its centreline at a picked point
        FormHide(ActEdt, Me, False)
        Dim PntOpt As New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Centreline Point:")
        Dim PntRes As Bricscad.EditorInput.PromptPointResult = ActEdt.GetPoint(PntOpt)
        If PntRes.Status <> Bricscad.EditorInput.PromptStatus.OK Then
            FormShow(ActEdt, Me, False)
            Exit Sub
        End If
        Dim BasPnt As Point3d = PntRes.Value

        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CurBtr As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            Using SecPln As New Polyline
                SecPln.SetDatabaseDefaults()
                For ItmIdx As Integer = 0 To SecPnt.Count - 1
                    SecPln.AddVertexAt(ItmIdx, New Point2d(BasPnt.X + SecPnt(ItmIdx).X, BasPnt.Y + SecPnt(ItmIdx).Y), 0, 0, 0)
                Next
                SecPln.Elevation = BasPnt.Z
                CurBtr.AppendEntity(SecPln)
                ActTrn.AddNewlyCreatedDBObject(SecPln, True)
            End Using
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Template Drawn: " & (SecPnt.Count - 1).ToString & " Parts, Width " &
                   (SecPnt.Last.X - SecPnt.First.X).ToString("0.000", CultureInfo.InvariantCulture), True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "TplFil", LstFil)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' * The last template comes back, or a two-lane crown to start from
        Dim TplFil As String = RegGetValue("TaltaZa", ObjKey, "TplFil", "")
        If TplFil.Length > 0 AndAlso File.Exists(TplFil) Then
            LoadTemplate(TplFil)
        Else
            TplGrd.Rows.Add("Left", "3.6", "-2")
            TplGrd.Rows.Add("Right", "3.6", "-2")
        End If

    End Sub

    Private Sub ShoHlp_Click(ByVal Sender As Object, ByVal Click As EventArgs) Handles ShoHlp.Click
        ShowHelp(ActEdt, ObjKey)
    End Sub

    Private Sub TplNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TplNew.Click
        TplGrd.Rows.Clear()
        LstFil = ""
        TplPic.Invalidate()
    End Sub

    Private Sub TplAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TplAdd.Click
        ' * A new part goes to the end of the list; rows are removed with the Delete key
        TplGrd.Rows.Add("Right", "", "")
    End Sub

    Private Sub TplLod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TplLod.Click
        Using Dlg As New OpenFileDialog
            Dlg.Filter = "Template Files (*.tpl)|*.tpl"
            Dlg.Title = "Select Template File"
            If Dlg.ShowDialog = DialogResult.OK Then
                LoadTemplate(Dlg.FileName)
            End If
        End Using
    End Sub

    Private Sub TplSav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TplSav.Click
        Using Dlg As New SaveFileDialog
            Dlg.Filter = "Template Files (*.tpl)|*.tpl"
            Dlg.Title = "Select Template File"
            If LstFil.Length > 0 Then Dlg.FileName = LstFil
            If Dlg.ShowDialog = DialogResult.OK Then
                SaveTemplate(Dlg.FileName)
            End If
        End Using
    End Sub

    Private Sub TplGrd_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles TplGrd.CellValueChanged, TplGrd.RowsRemoved
        TplPic.Invalidate()
    End Sub

    ''' <summary>
    ''' Shows the section scaled to the box, heights exaggerated up to ten times so that cross
    ''' slopes can be seen; the centreline is the dashed line.
    ''' </summary>
    Private Sub TplPic_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles TplPic.Paint
        Dim SecPnt As List(Of Point2d) = SectionPoints()
        If SecPnt.Count < 2 Then Exit Sub
        Dim MinX As Double = SecPnt.Min(Function(P) P.X), MaxX As Double = SecPnt.Max(Function(P) P.X)
        Dim MinY As Double = SecPnt.Min(Function(P) P.Y), MaxY As Double = SecPnt.Max(Function(P) P.Y)
        Dim BoxWid As Double = TplPic.ClientSize.Width - 20, BoxHgt As Double = TplPic.ClientSize.Height - 20
        Dim SclX As Double = BoxWid / (MaxX - MinX)
        Dim SclY As Double = If(MaxY - MinY > 0, Math.Min(SclX * 10, BoxHgt / (MaxY - MinY)), SclX)
        Dim MidY As Double = (MaxY + MinY) / 2
        Dim PicPnt As Drawing.PointF() = SecPnt.Select(Function(P) New Drawing.PointF(CSng(10 + (P.X - MinX) * SclX), CSng(TplPic.ClientSize.Height / 2 - (P.Y - MidY) * SclY))).ToArray
        Dim CtrX As Single = CSng(10 - MinX * SclX)
        Using CtrPen As New Drawing.Pen(Drawing.Color.Gray) With {.DashStyle = Drawing.Drawing2D.DashStyle.Dash}
            e.Graphics.DrawLine(CtrPen, CtrX, 0, CtrX, TplPic.ClientSize.Height)
        End Using
        e.Graphics.DrawLines(Drawing.Pens.Blue, PicPnt)
    End Sub

#End Region ' AutoCAD Procedures

End Class
