' Edits a table that maps numeric values to RGB colors in a grid. Each row holds a value, red,
' green and blue, and a fifth cell whose background shows the color. GenerateSample repaints that
' swatch cell and is called after every path that changes a row's color: picking a color, typing
' in a cell, loading a file and building a range. Rows come from a space-separated .clr text file
' or from a linear color ramp between two swatch buttons. Tables can be sorted by value, saved
' back in the same format, or sent out to a table, a spreadsheet, a document or a browser. The
' range settings are restored from the registry on load and saved again when the form closes.
Imports System.Windows.Forms.DataGridView
Imports System.Drawing
Imports System.IO
Imports DotNetSupp
Public Class FigLabelOpt
    ''' <summary>
    ''' Path of the last .clr file loaded or saved; it is offered as the default name in the save
    ''' dialog.
    ''' </summary>
    Private LstFil As String = ""
    ''' <summary>
    ''' Used both as the registry section for the range settings and as the help topic key.
    ''' </summary>
    Private ObjKey As String = "FigLabInf"
    ''' <summary>
    ''' Border color for the two range swatches; set to white under the dark theme so the border
    ''' stays visible.
    ''' </summary>
    Private BdrCol As System.Drawing.Color = Color.Black
#Region " Standard Form Methods "
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If DarkTheme(ActEdt()) Then
            SetDark(Me, AppUseBlu)
            BdrCol = Color.White
        End If
        If Not Debugger.IsAttached() Then Me.Text = "TaltaZa " & Me.Text
        ' The saved text is read back as it was stored, with no numeric check; RngBld checks it
        ' later.
        IntVal.Text = RegGetValue("TaltaZa", ObjKey, "IntVal", "5.0")
        MinVal.Text = RegGetValue("TaltaZa", ObjKey, "MinVal", "10.0")
        MaxVal.Text = RegGetValue("TaltaZa", ObjKey, "MaxVal", "50.0")
        ' These two start colors are not saved, so the ramp resets to dark gray to light gray on
        ' every load.
        RngMin.BackColor = Color.FromArgb(96, 96, 96)
        RngMax.BackColor = Color.FromArgb(240, 240, 240)
        LabFea.Enabled = False : LabFea.Checked = False
        ' Clearing the current cell means ColSel does nothing until the user picks a cell.
        WrkGrd.CurrentCell = Nothing
    End Sub
    ''' <summary>
    ''' Runs for both Accept and Cancel, since both only close the form, so range settings are saved
    ''' either way.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RegPutValue("TaltaZa", ObjKey, "IntVal", IntVal.Text)
        RegPutValue("TaltaZa", ObjKey, "MinVal", MinVal.Text)
        RegPutValue("TaltaZa", ObjKey, "MaxVal", MaxVal.Text)
    End Sub
    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Me.Close()
    End Sub
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub
#End Region
#Region " Color Data "
    Private Sub ColSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColSel.Click
        ' Open Dialog and Select Color
        If WrkGrd.RowCount > 0 AndAlso WrkGrd.CurrentCell IsNot Nothing Then
            Dim ValRed As String
            Dim ValGrn As String
            Dim ValBlu As String
            Dim ValSrc As System.Drawing.Color
            ' Columns 1 to 3 hold red, green and blue as text or numbers, and FromArgb converts
            ' them to integers; a value outside 0 to 255 makes FromArgb throw.
            ValRed = CType(WrkGrd.Item(1, WrkGrd.CurrentCell.RowIndex).Value, String)
            ValGrn = CType(WrkGrd.Item(2, WrkGrd.CurrentCell.RowIndex).Value, String)
            ValBlu = CType(WrkGrd.Item(3, WrkGrd.CurrentCell.RowIndex).Value, String)
            ValSrc = System.Drawing.Color.FromArgb(255, ValRed, ValGrn, ValBlu)
            Using UsrDlg As New ColorDialog
                UsrDlg.AllowFullOpen = True
                UsrDlg.AnyColor = True
                UsrDlg.Color = ValSrc
                UsrDlg.FullOpen = True
                If UsrDlg.ShowDialog() = DialogResult.OK Then
                    Dim ValRGB As Drawing.Color = UsrDlg.Color
                    ' Color components are written back as bytes, which the save routine later
                    ' reads as strings.
                    WrkGrd.Item(1, WrkGrd.CurrentCell.RowIndex).Value = ValRGB.R
                    WrkGrd.Item(2, WrkGrd.CurrentCell.RowIndex).Value = ValRGB.G
                    WrkGrd.Item(3, WrkGrd.CurrentCell.RowIndex).Value = ValRGB.B
                    GenerateSample(WrkGrd.CurrentCell.RowIndex)
                End If
            End Using
        End If
    End Sub
    Private Sub GenSmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GenSmp.Click
        ' Stops at RowCount - 2, which leaves out the last grid row, the blank new-entry row when
        ' user adding is on.
        For RowIdx As Integer = 0 To WrkGrd.RowCount - 2
            GenerateSample(RowIdx)
        Next
    End Sub
    Private Sub TbrNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrNew.Click
        WrkGrd.Rows.Clear()
    End Sub
    Private Sub TbrLod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrLod.Click
        Using Dlg As New OpenFileDialog
            Dlg.Filter = "Color Tables (*.clr)|*.clr"
            Dlg.Title = "Select Text File"
            If Dlg.ShowDialog = DialogResult.OK Then
                LoadColorTable(Dlg.FileName)
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Loads only a file whose first line is exactly "ColorMap 1 1"; otherwise the grid is left
    ''' untouched, but LstFil is still set.
    ''' </summary>
    Private Sub LoadColorTable(ByVal FilNam As String)
        If File.Exists(FilNam) Then
            Using Sw As New StreamReader(FilNam, System.Text.Encoding.Default)
                Dim FilLin As String = Sw.ReadLine()
                If FilLin = "ColorMap 1 1" Then
                    Dim Tokens As List(Of String)
                    Dim Sptrs() As Char = {" "c}
                    WrkGrd.SuspendLayout()
                    WrkGrd.Rows.Clear()
                    Do While Sw.Peek >= 0
                        FilLin = Sw.ReadLine
                        ' Each data line is split on single spaces, so "15 114 114 114" gives
                        ' value 15 and RGB 114, 114, 114; lines with fewer than four tokens or a
                        ' non-numeric value throw.
                        Tokens = New List(Of String)(FilLin.Split(Sptrs))
                        WrkGrd.Rows.Add(CType(Tokens(0), Double), Tokens(1), Tokens(2), Tokens(3))
                        ' After Rows.Add, the new row sits just above the blank entry row, at
                        ' RowCount - 2.
                        GenerateSample(WrkGrd.RowCount - 2)
                    Loop
                    WrkGrd.ResumeLayout()
                End If
                LstFil = FilNam
                Sw.Close()
            End Using
        End If
    End Sub
    Private Sub TbrSav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrSav.Click
        ' Lets Get the File Name
        Using Dlg As New SaveFileDialog
            Dlg.Filter = "Color Tables (*.clr)|*.clr"
            Dlg.Title = "Select Text File"
            If LstFil.Length > 0 Then Dlg.FileName = LstFil
            If Dlg.ShowDialog = DialogResult.OK Then
                LstFil = Dlg.FileName
                Using Sw As New StreamWriter(LstFil, False, System.Text.Encoding.Default)
                    ' Lets Write the File
                    Dim ColVal As Integer
                    Dim RefVal As Double
                    Dim RedVal, GrnVal, BluVal As String
                    ' Writes the same header and the "value R G B" line format that LoadColorTable
                    ' expects, so saved files load back.
                    Sw.WriteLine("ColorMap 1 1")
                    For RowIdx As Integer = 0 To WrkGrd.RowCount - 2
                        RefVal = CType(WrkGrd.Item(0, RowIdx).Value, Double)
                        RedVal = CType(WrkGrd.Item(1, RowIdx).Value, String)
                        GrnVal = CType(WrkGrd.Item(2, RowIdx).Value, String)
                        BluVal = CType(WrkGrd.Item(3, RowIdx).Value, String)
                        ColVal = RGB(CType(RedVal, Integer), CType(GrnVal, Integer), CType(BluVal, Integer))
                        ' RefVal is written with the default Double formatting, so "30.00" from a
                        ' built range is saved as 30.
                        Sw.WriteLine(String.Format("{0} {1} {2} {3}", RefVal, RedVal, GrnVal, BluVal))
                    Next
                    Sw.Close()
                End Using
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Used by DataGridView.Sort(IComparer) to order whole rows by their number instead of their
    ''' text.
    ''' </summary>
    Private Class RangeCompare
        Implements IComparer
        Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
            Implements IComparer.Compare

            'Compare extracts the value from each row and compares them.
            Dim RowOne As DataGridViewRow = CType(x, DataGridViewRow)
            Dim RowTwo As DataGridViewRow = CType(y, DataGridViewRow)

            ' Orders rows ascending by the number in the Value column. Equal values compare as 0.
            Dim ValOne As Double, ValTwo As Double
            ' TryParse yields 0 on failure, so blank or non-numeric values sort as zero; with
            ' numeric parsing, "5.00" comes before "10.00", which a text sort would reverse.
            Double.TryParse(CStr(RowOne.Cells(0).Value), ValOne)
            Double.TryParse(CStr(RowTwo.Cells(0).Value), ValTwo)
            Return ValOne.CompareTo(ValTwo)
        End Function
    End Class
    Private Sub TbrSrt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrSrt.Click
        WrkGrd.Sort(New RangeCompare)
    End Sub
    Private Sub TbrTbl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrTbl.Click
        ' Send to Table
        Dim GrdTbl As System.Windows.Forms.DataGridView
        ' Works on a clone, so removing the RGB columns leaves the editor grid intact; the
        ' exported table keeps the value and swatch.
        GrdTbl = GenDataGrid.Clone(WrkGrd)
        GrdTbl.Columns.Remove("ColRed")
        GrdTbl.Columns.Remove("ColBlu")
        GrdTbl.Columns.Remove("ColGrn")
        GrdTbl.Tag = "Color Legend"
        SendToTable(GrdTbl)
        ' The clone is only needed for the SendToTable call and is disposed right after it
        ' returns.
        GrdTbl.Dispose()
    End Sub
    Private Sub TbrExl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrExl.Click
        SendToExcel(WrkGrd, False)
    End Sub
    Private Sub TbrWrd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrWrd.Click
        SendToWord(WrkGrd, False)
    End Sub
    Private Sub TbrPrt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrPrt.Click
        SendToBrowser(WrkGrd)
    End Sub
    Private Sub TbrHlp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbrHlp.Click
        ShowHelp(ActEdt(), ObjKey)
    End Sub
#End Region
#Region " Draw Options "
    Private Sub DrwVtx_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DrwVtx.CheckedChanged
        VtxTic.Enabled = DrwVtx.Checked
        VtxSta.Enabled = DrwVtx.Checked
        VtxElv.Enabled = DrwVtx.Checked
    End Sub
    Private Sub VtxElv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VtxElv.CheckedChanged
        ' Tracks only VtxElv.Checked, not whether VtxElv itself is enabled through DrwVtx.
        VtxLhl.Enabled = VtxElv.Checked
        VtxOhl.Enabled = VtxElv.Checked
    End Sub
    Private Sub DrwSeg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DrwSeg.CheckedChanged
        SegArr.Enabled = DrwSeg.Checked
        SegGrd.Enabled = DrwSeg.Checked
        SegDis.Enabled = DrwSeg.Checked
    End Sub
#End Region
#Region " Automatic Cell Updates "
    Private Sub WrkGrd_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WrkGrd.CurrentCellDirtyStateChanged
        ' Trap On Edit
        If WrkGrd.IsCurrentCellDirty Then
            ' Commits each change as it happens, so the cell value is already stored when
            ' CellEndEdit regenerates the swatch.
            WrkGrd.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub
    Private Sub WrkGrd_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles WrkGrd.CellEndEdit
        GenerateSample(e.RowIndex)
    End Sub
    ''' <summary>
    ''' Repaints the swatch in column 4 of the given row from its columns 1 to 3; each must convert
    ''' to an integer from 0 to 255, or the conversion or FromArgb throws.
    ''' </summary>
    Private Sub GenerateSample(ByVal GrdRow As Integer)
        Dim ValRed As String
        Dim ValGrn As String
        Dim ValBlu As String
        Dim ValSrc As System.Drawing.Color
        ValRed = CType(WrkGrd.Item(1, GrdRow).Value, String)
        ValGrn = CType(WrkGrd.Item(2, GrdRow).Value, String)
        ValBlu = CType(WrkGrd.Item(3, GrdRow).Value, String)
        ValSrc = System.Drawing.Color.FromArgb(255, ValRed, ValGrn, ValBlu)
        WrkGrd.Item(4, GrdRow).Style.BackColor = ValSrc
    End Sub
#End Region
    Private Sub RngBld_Click(sender As Object, e As EventArgs) Handles RngBld.Click
        ' Only blank fields get a message; non-numeric bounds or a zero step leave the grid
        ' unchanged without notice.
        If MinVal.Text.Length > 0 AndAlso MaxVal.Text.Length > 0 Then
            ' The nonzero step check matters because a For loop with Step 0 would never end.
            If IsNumeric(MinVal.Text) AndAlso IsNumeric(MaxVal.Text) AndAlso ToDouble(IntVal.Text) <> 0 Then
                WrkGrd.Rows.Clear()
                Dim StrVal As Double = ToDouble(MinVal.Text)
                Dim EndVal As Double = ToDouble(MaxVal.Text)
                Dim StpVal As Double = ToDouble(IntVal.Text)
                Dim Str1 As Drawing.Color = RngMin.BackColor
                Dim Str2 As Drawing.Color = RngMax.BackColor
                ' CInt promotes the bytes to Integer so a darker end color gives a negative
                ' difference instead of a Byte overflow.
                Dim DifR As Integer = CInt(Str2.R) - Str1.R
                Dim DifG As Integer = CInt(Str2.G) - Str1.G
                Dim DifB As Integer = CInt(Str2.B) - Str1.B
                Dim LevCnt As Integer = CInt((EndVal - StrVal) / StpVal + 1)
                Dim GrpVal As Double
                Dim IdxVal As Integer
                Dim PerVal As Double
                ' Example with the defaults (min 10, max 50, step 5): nine rows, 10 to 50. If the
                ' step's sign does not lead from min to max, no rows are added.
                For GrpVal = StrVal To EndVal Step StpVal
                    IdxVal = WrkGrd.Rows.Add()
                    ' PerVal is the fraction of the way from min to max. At 30 it is
                    ' (30-10)/(50-10) = 0.5, so red = 96 + 144 * 0.5 = 168 with the default
                    ' swatches. When min equals max, the fraction is 0 to avoid dividing by zero.
                    PerVal = If(EndVal = StrVal, 0, (GrpVal - StrVal) / (EndVal - StrVal))
                    ' Stored as text with two decimals, for example "30.00"; RangeCompare parses
                    ' it back to a number for sorting.
                    WrkGrd.Item(0, IdxVal).Value = GrpVal.ToString("f2")
                    WrkGrd.Item(1, IdxVal).Value = CInt(Str1.R + (DifR * PerVal))
                    WrkGrd.Item(2, IdxVal).Value = CInt(Str1.G + (DifG * PerVal))
                    WrkGrd.Item(3, IdxVal).Value = CInt(Str1.B + (DifB * PerVal))
                    GenerateSample(IdxVal)
                Next
            End If
        Else : MsgBox("Min/Max Values Cannot Be Blank", MsgBoxStyle.Exclamation, Me.Text)
        End If
    End Sub
    ''' <summary>
    ''' Shared by both range swatches. sender is late bound, so BackColor is read and set on
    ''' whichever button raised the click. The chosen color becomes that end of the RngBld ramp.
    ''' </summary>
    Private Sub RngPik_Click(sender As Object, e As EventArgs) Handles RngMin.Click, RngMax.Click
        Using Dlg As New ColorDialog
            Dlg.AllowFullOpen = True : Dlg.AnyColor = True : Dlg.FullOpen = True
            Dlg.Color = CType(sender.BackColor, System.Drawing.Color)
            If Dlg.ShowDialog = DialogResult.OK Then
                sender.BackColor = Dlg.Color
            End If
        End Using
    End Sub
    Private Sub RngMin_Paint(sender As Object, e As PaintEventArgs) Handles RngMin.Paint
        Dim G As Graphics = e.Graphics
        ' The rectangle spans the whole control, so DrawBorder draws a one-pixel solid outline on
        ' its outer edge in BdrCol.
        Dim rect As New Rectangle(0, 0, RngMin.Width, RngMin.Height)
        ControlPaint.DrawBorder(G, rect, BdrCol, ButtonBorderStyle.Solid)
    End Sub
    Private Sub RngMax_Paint(sender As Object, e As PaintEventArgs) Handles RngMax.Paint
        Dim G As Graphics = e.Graphics
        ' Same border drawing as RngMin_Paint, for the upper-end swatch.
        Dim rect As New Rectangle(0, 0, RngMax.Width, RngMax.Height)
        ControlPaint.DrawBorder(G, rect, BdrCol, ButtonBorderStyle.Solid)
    End Sub
End Class
