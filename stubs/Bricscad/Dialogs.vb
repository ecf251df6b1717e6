' Stand-in for the BricsCAD .NET API: how the stand-in host shows the plug-in's dialogs and palettes
' and lets a script drive them. Written for the TaltaZa project; it is not BricsCAD's code.
'
' While a modal dialog (Application.ShowModalDialog, or a file dialog it opens) is shown, a WinForms
' timer reads the next script lines:
'   @Name=value        sets a control: text box text, check/radio box 1/0, numeric value, combo or
'                      list item by its text, tab page by its text, date
'   @Grid[row,col]=v   sets a grid cell (col is an index or a column name)
'   @Grid[row,col]     double-clicks a grid cell
'   @Grid[Name]=v      sets the property Name of the object a property grid shows (v as its
'                      type converter reads it, invariant culture)
'   @Name              clicks a button, menu or tool strip item (a disabled one takes no click)
'   @file=PATH         answers the next Open/Save/Folder dialog (also at the command prompt, for a
'                      file dialog the next command opens)
' A line without @ closes the topmost dialog as Cancel and is then read as usual; at the end of the
' input every open dialog is cancelled, so a run always ends. While a palette (or a modeless dialog,
' Application.ShowModelessDialog) is shown, @ lines at
' the command prompt act on it. Dialogs need an X display (xvfb-run).

Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms

Namespace Bricscad.StandIn

    Friend Module Dialogs

        Private ReadOnly PalLst As New List(Of Form)
        Private ReadOnly ModLst As New List(Of Form)
        ''' <summary>The modal dialogs whose Load has run: a dialog is driven only then, as a user sees it only then.</summary>
        Private ReadOnly LodLst As New List(Of Form)
        Private DrvTmr As Timer
        Private IsBusy As Boolean
        Private ActPnd As Boolean
        ''' <summary>The form whose scripted action (e.g. a button click) is running: script lines wait
        ''' for it to finish unless it opened another dialog.</summary>
        Private RunFrm As Form
        Private CnlFrm As Form, CnlCnt As Integer
        ''' <summary>The answer for the next file or folder dialog.</summary>
        Friend NextFile As String
        ''' <summary>The file dialog last seen on top, and when it was first seen.</summary>
        Private FilFrm As Form, FilSen As Date
        ''' <summary>Browsers without an engine, and the timer that marks them loaded (see WatchBrowsers).</summary>
        Private ReadOnly WebLst As New List(Of WebBrowser)
        Private WebTmr As Threading.Timer

        Friend Function ShowModal(OwnWin As IWin32Window, FrmVal As Form) As DialogResult
            EnsureTimer()
            WatchBrowsers(FrmVal)
            ModLst.Add(FrmVal)
            AddHandler FrmVal.Load, Sub() LodLst.Add(FrmVal)
            Try
                FrmVal.StartPosition = FormStartPosition.CenterScreen
                KeepGroupSizes(FrmVal)
                If OwnWin Is Nothing Then Return FrmVal.ShowDialog()
                Return FrmVal.ShowDialog(OwnWin)
            Finally
                ModLst.Remove(FrmVal)
                LodLst.RemoveAll(Function(F) F Is FrmVal)
            End Try
        End Function

        ''' <summary>Mono sizes an auto-sized group box that an auto-sized child fills from its present
        ''' height plus its caption, so it grows at every layout without end (an auto-sized form with it,
        ''' until painting fails): such a group box keeps its designer size.</summary>
        Private Sub KeepGroupSizes(CtlVal As Control)
            For Each ChdVal As Control In CtlVal.Controls
                If TypeOf ChdVal Is GroupBox AndAlso ChdVal.AutoSize AndAlso ChdVal.Controls.Cast(Of Control)().Any(Function(C) C.Dock = DockStyle.Fill AndAlso C.AutoSize) Then ChdVal.AutoSize = False
                KeepGroupSizes(ChdVal)
            Next
        End Sub

        Friend Sub AddPalette(FrmVal As Form)
            EnsureTimer()
            If Not PalLst.Contains(FrmVal) Then PalLst.Add(FrmVal)
        End Sub

        Friend Sub RemovePalette(FrmVal As Form)
            PalLst.Remove(FrmVal)
        End Sub

        ''' <summary>A modeless dialog is driven as a palette until it closes.</summary>
        Friend Sub ShowModeless(FrmVal As Form)
            AddPalette(FrmVal)
            AddHandler FrmVal.FormClosed, Sub(S, E) RemovePalette(FrmVal)
            FrmVal.Show()
        End Sub

        Friend Sub CloseAll()
            For Each FrmVal As Form In ModLst.ToList()
                FrmVal.DialogResult = DialogResult.Cancel
            Next
            For Each FrmVal As Form In PalLst.ToList()
                FrmVal.Close()
            Next
            PalLst.Clear()
        End Sub

        ''' <summary>An @ line typed at the command prompt acts on the topmost palette; "@file=PATH" there
        ''' answers the next file dialog a command opens.</summary>
        Friend Sub ApplyToPalette(LinTxt As String)
            If LinTxt.StartsWith("@file=", StringComparison.OrdinalIgnoreCase) Then
                NextFile = LinTxt.Substring(6).Trim.Trim(""""c)
                EnsureTimer()
                Exit Sub
            End If
            Dim PalFrm As Form = PalLst.LastOrDefault(Function(F) F.Visible AndAlso Not F.IsDisposed)
            If PalFrm Is Nothing Then
                Host.PrintLine("No dialog or palette is open.")
                Exit Sub
            End If
            Apply(PalFrm, LinTxt)
            Application.DoEvents()
        End Sub

        ''' <summary>Starts the script driver (once); the host also starts it before a plug-in command runs,
        ''' so forms and message boxes a command shows itself are driven too.</summary>
        Friend Sub EnsureTimer()
            If DrvTmr IsNot Nothing Then Exit Sub
            DrvTmr = New Timer With {.Interval = 40}
            AddHandler DrvTmr.Tick, AddressOf DriverTick
            DrvTmr.Start()
        End Sub

        ''' <summary>The open dialog on top: a file dialog the host did not open itself, or ours.</summary>
        Private Function TopDialog() As Form
            Dim FrmLst As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(F) F.Visible AndAlso Not F.IsDisposed AndAlso Not PalLst.Contains(F)).ToList()
            If Environment.GetEnvironmentVariable("STANDIN_DIALOGS") IsNot Nothing Then Host.PrintLine("forms: " & String.Join(", ", FrmLst.Select(Function(F) F.GetType.FullName & If(F.Modal, "(modal)", ""))))
            Dim FilIdx As Integer = FrmLst.FindLastIndex(AddressOf IsFileDialog)
            ' * Mono's own question over a file dialog (a file that is not there, a file to overwrite) is on top
            If FilIdx >= 0 Then Return If(FrmLst.Skip(FilIdx + 1).LastOrDefault(Function(F) F.Modal), FrmLst(FilIdx))
            Dim ModFrm As Form = FrmLst.LastOrDefault(Function(F) F.Modal)
            If ModFrm IsNot Nothing Then Return ModFrm
            Return ModLst.LastOrDefault(Function(F) F.Visible)
        End Function

        Private Function IsFileDialog(FrmVal As Form) As Boolean
            Dim TypNam As String = FrmVal.GetType.FullName & "|" & If(FrmVal.GetType.DeclaringType Is Nothing, "", FrmVal.GetType.DeclaringType.FullName)
            Return TypNam.Contains("FileDialog") OrElse TypNam.Contains("FolderBrowser") OrElse TypNam.Contains("CommonDialog")
        End Function

        Private Sub DriverTick(sender As Object, e As EventArgs)
            If IsBusy OrElse ActPnd Then Exit Sub
            Dim TopFrm As Form = TopDialog()
            If TopFrm Is Nothing Then Exit Sub
            If TopFrm Is RunFrm Then Exit Sub
            If ModLst.Contains(TopFrm) AndAlso Not LodLst.Contains(TopFrm) Then Exit Sub
            If IsFileDialog(TopFrm) Then
                If TopFrm IsNot FilFrm Then FilFrm = TopFrm : FilSen = Date.Now
                ' * Mono fills a file dialog's list on a worker thread: a dialog answered before that is
                ' * done can take the process down, so it is given half a second
                If (Date.Now - FilSen).TotalMilliseconds < 500 Then Exit Sub
            End If
            IsBusy = True
            Try
                If TopFrm.GetType.FullName.Contains("MessageBox") AndAlso Application.OpenForms.Cast(Of Form)().Any(AddressOf IsFileDialog) Then
                    ' * Answered as a user would: Yes to overwrite a file, OK to a file that is not there (the dialog stays)
                    Dim AllBtn As New List(Of Control)
                    Collect(TopFrm, AllBtn)
                    Dim AnsBtn As Button = AllBtn.OfType(Of Button).OrderBy(Function(B) If(B.Text.Replace("&", "") = "Yes", 0, 1)).FirstOrDefault(Function(B) {"Yes", "OK"}.Contains(B.Text.Replace("&", "")))
                    If AnsBtn IsNot Nothing Then
                        Dim AskFld As FieldInfo = TopFrm.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                        Host.PrintLine("(file dialog: " & If(AskFld Is Nothing, TopFrm.Text, CStr(AskFld.GetValue(TopFrm))).Replace(vbLf, " ") & " " & AnsBtn.Text.Replace("&", "") & ")")
                        Later(TopFrm, Sub() AnsBtn.PerformClick())
                        Exit Sub
                    End If
                End If
                If IsFileDialog(TopFrm) AndAlso NextFile IsNot Nothing Then
                    Dim FilNam As String = NextFile
                    NextFile = Nothing
                    Later(TopFrm, Sub() AnswerFileDialog(TopFrm, FilNam))
                    Exit Sub
                End If
                Dim LinTxt As String = Host.NextLine()
                If LinTxt Is Nothing Then
                    Host.PrintLine("(end of input: dialog " & TopFrm.Text & " cancelled)")
                    For Each FrmVal As Form In Application.OpenForms.Cast(Of Form)().Where(Function(F) F.Modal).ToList()
                        FrmVal.DialogResult = DialogResult.Cancel
                    Next
                    For Each FrmVal As Form In ModLst.ToList()
                        FrmVal.DialogResult = DialogResult.Cancel
                    Next
                    Exit Sub
                End If
                LinTxt = LinTxt.Trim
                If Not LinTxt.StartsWith("@") Then
                    Host.PushBack(LinTxt)
                    ' A form that does not close (e.g. one waiting for a dialog it opened) is closed with all the others.
                    CnlCnt = If(TopFrm Is CnlFrm, CnlCnt + 1, 0)
                    CnlFrm = TopFrm
                    If CnlCnt = 0 Then Host.PrintLine("(dialog " & TopFrm.Text & " cancelled)")
                    TopFrm.DialogResult = DialogResult.Cancel
                    If CnlCnt > 10 Then
                        For Each FrmVal As Form In Application.OpenForms.Cast(Of Form)().Where(Function(F) F.Modal).Reverse().ToList()
                            FrmVal.DialogResult = DialogResult.Cancel
                            FrmVal.Close()
                        Next
                    End If
                    Exit Sub
                End If
                CnlFrm = Nothing
                Host.PrintLine(LinTxt)
                If IsFileDialog(TopFrm) Then
                    If LinTxt.StartsWith("@file=", StringComparison.OrdinalIgnoreCase) Then
                        Dim FilNam As String = LinTxt.Substring(6).Trim.Trim(""""c)
                        Later(TopFrm, Sub() AnswerFileDialog(TopFrm, FilNam))
                    Else
                        Later(TopFrm, Sub() Apply(TopFrm, LinTxt))
                    End If
                Else
                    Later(TopFrm, Sub() Apply(TopFrm, LinTxt))
                End If
            Catch ExcVal As Exception
                Host.PrintLine("Dialog driver: " & ExcVal.Message)
            Finally
                IsBusy = False
            End Try
        End Sub

        ''' <summary>Mono's WebBrowser is busy (IsBusy) until its engine reports the page loaded; there is
        ''' no browser engine here (Mono's needs libgluezilla), so none ever does, and a form that waits for
        ''' it pumps messages for ever (not even a WinForms timer ticks then). A thread marks the browsers of
        ''' a shown dialog loaded, as a loaded page would.</summary>
        Private Sub WatchBrowsers(CtlVal As Control)
            If TypeOf CtlVal Is WebBrowser Then
                SyncLock WebLst
                    WebLst.Add(CType(CtlVal, WebBrowser))
                    If WebTmr Is Nothing Then WebTmr = New Threading.Timer(AddressOf MarkBrowsers, Nothing, 20, 20)
                End SyncLock
            End If
            For Each ChdVal As Control In CtlVal.Controls
                WatchBrowsers(ChdVal)
            Next
        End Sub

        Private Sub MarkBrowsers(StaVal As Object)
            Dim RdyFld As FieldInfo = GetType(WebBrowserBase).GetField("documentReady", BindingFlags.Instance Or BindingFlags.NonPublic)
            SyncLock WebLst
                WebLst.RemoveAll(Function(W) W.IsDisposed)
                If RdyFld IsNot Nothing Then WebLst.ForEach(Sub(W) RdyFld.SetValue(W, True))
            End SyncLock
        End Sub

        ''' <summary>Runs an action from the form's message loop, so a dialog it opens is driven too.</summary>
        Private Sub Later(FrmVal As Form, ActVal As Action)
            ActPnd = True
            FrmVal.BeginInvoke(New MethodInvoker(Sub()
                                                     ActPnd = False
                                                     Dim OldFrm As Form = RunFrm
                                                     RunFrm = FrmVal
                                                     Try
                                                         ActVal()
                                                     Catch ExcVal As Exception
                                                         Dim InnExc As Exception = If(TypeOf ExcVal Is TargetInvocationException AndAlso ExcVal.InnerException IsNot Nothing, ExcVal.InnerException, ExcVal)
                                                         Host.PrintLine("Error: " & InnExc.Message)
                                                     Finally
                                                         RunFrm = OldFrm
                                                     End Try
                                                 End Sub))
        End Sub

        ''' <summary>Applies one @ line to a form.</summary>
        Friend Sub Apply(FrmVal As Form, LinTxt As String)
            Dim BodTxt As String = LinTxt.Substring(1)
            If BodTxt.StartsWith("file=", StringComparison.OrdinalIgnoreCase) Then
                NextFile = BodTxt.Substring(5).Trim.Trim(""""c)
                Exit Sub
            End If
            Dim EqlPos As Integer = BodTxt.IndexOf("="c)
            Dim NamTxt As String = If(EqlPos < 0, BodTxt, BodTxt.Substring(0, EqlPos)).Trim
            Dim ValTxt As String = If(EqlPos < 0, Nothing, BodTxt.Substring(EqlPos + 1))
            Dim PrgBrk As Integer = NamTxt.IndexOf("["c)
            Dim PrpGrd As PropertyGrid = If(PrgBrk > 0, TryCast(FindNamed(FrmVal, NamTxt.Substring(0, PrgBrk)), PropertyGrid), Nothing)
            If PrpGrd IsNot Nothing Then
                Dim PrpDsc As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(PrpGrd.SelectedObject)(NamTxt.Substring(PrgBrk + 1).TrimEnd("]"c).Trim)
                If PrpDsc Is Nothing Then Host.PrintLine("No property " & NamTxt & " in " & FrmVal.Name & ".") : Exit Sub
                PrpDsc.SetValue(PrpGrd.SelectedObject, PrpDsc.Converter.ConvertFromInvariantString(ValTxt))
                PrpGrd.Refresh()
                Exit Sub
            End If
            Dim RowIdx As Integer = -1, ColTxt As String = Nothing
            Dim BrkPos As Integer = NamTxt.IndexOf("["c)
            If BrkPos > 0 AndAlso NamTxt.EndsWith("]") Then
                Dim IdxTxt As String() = NamTxt.Substring(BrkPos + 1, NamTxt.Length - BrkPos - 2).Split(","c)
                RowIdx = CInt(IdxTxt(0).Trim)
                ColTxt = If(IdxTxt.Length > 1, IdxTxt(1).Trim, "0")
                NamTxt = NamTxt.Substring(0, BrkPos)
            End If
            Dim CtlVal As Object = FindNamed(FrmVal, NamTxt)
            ' * A message box's buttons have no names: "@Yes" clicks the button showing that text
            Dim AllBtn As New List(Of Control)
            If CtlVal Is Nothing Then Collect(FrmVal, AllBtn) : CtlVal = AllBtn.OfType(Of Button).FirstOrDefault(Function(B) String.Equals(B.Text.Replace("&", ""), NamTxt, StringComparison.OrdinalIgnoreCase))
            If CtlVal Is Nothing Then
                Host.PrintLine("No control named " & NamTxt & " in " & FrmVal.Name & ".")
                Exit Sub
            End If
            If RowIdx >= 0 Then
                Dim GrdVal As DataGridView = TryCast(CtlVal, DataGridView)
                If GrdVal Is Nothing Then Host.PrintLine(NamTxt & " is not a grid.") : Exit Sub
                Dim ColIdx As Integer
                If Not Integer.TryParse(ColTxt, ColIdx) Then ColIdx = GrdVal.Columns(ColTxt).Index
                If ValTxt Is Nothing Then
                    Dim CelArg As New DataGridViewCellEventArgs(ColIdx, RowIdx)
                    For Each MthNam As String In {"OnCellDoubleClick", "OnCellContentDoubleClick"}
                        GrdVal.GetType.GetMethod(MthNam, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(DataGridViewCellEventArgs)}, Nothing).Invoke(GrdVal, {CelArg})
                    Next
                    Exit Sub
                End If
                ' * Rows are added as a user types into the new row (kept last when the grid has one)
                Do While GrdVal.DataSource Is Nothing AndAlso GrdVal.Rows.Count - If(GrdVal.AllowUserToAddRows, 1, 0) <= RowIdx
                    GrdVal.Rows.Add()
                Loop
                GrdVal.Rows(RowIdx).Cells(ColIdx).Value = ValTxt
                ' * As a user's typing does, the edit ends on the cell (CellEndEdit)
                GrdVal.GetType.GetMethod("OnCellEndEdit", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(DataGridViewCellEventArgs)}, Nothing).Invoke(GrdVal, {New DataGridViewCellEventArgs(ColIdx, RowIdx)})
                Exit Sub
            End If
            If ValTxt Is Nothing Then
                Click(CtlVal)
            Else
                SetValue(CtlVal, ValTxt)
            End If
        End Sub

        Private Function IsTrue(ValTxt As String) As Boolean
            Return {"1", "TRUE", "YES", "ON"}.Contains(ValTxt.Trim.ToUpperInvariant)
        End Function

        Private Sub SetValue(CtlVal As Object, ValTxt As String)
            Select Case True
                Case TypeOf CtlVal Is CheckBox : CType(CtlVal, CheckBox).Checked = IsTrue(ValTxt)
                Case TypeOf CtlVal Is RadioButton : CType(CtlVal, RadioButton).Checked = IsTrue(ValTxt)
                Case TypeOf CtlVal Is NumericUpDown : CType(CtlVal, NumericUpDown).Value = Decimal.Parse(ValTxt, CultureInfo.InvariantCulture)
                Case TypeOf CtlVal Is TrackBar : CType(CtlVal, TrackBar).Value = CInt(ValTxt)
                Case TypeOf CtlVal Is DateTimePicker : CType(CtlVal, DateTimePicker).Value = Date.Parse(ValTxt, CultureInfo.InvariantCulture)
                Case TypeOf CtlVal Is ComboBox
                    Dim CmbVal As ComboBox = CType(CtlVal, ComboBox)
                    Dim ItmIdx As Integer = FindItem(CmbVal.Items, ValTxt)
                    If ItmIdx >= 0 Then
                        CmbVal.SelectedIndex = ItmIdx
                    ElseIf CmbVal.DropDownStyle = ComboBoxStyle.DropDownList Then
                        Host.PrintLine("No item " & ValTxt & " in " & CmbVal.Name & ".")
                    Else
                        CmbVal.Text = ValTxt
                    End If
                Case TypeOf CtlVal Is ListBox
                    Dim LstVal As ListBox = CType(CtlVal, ListBox)
                    Dim ItmIdx As Integer = FindItem(LstVal.Items, ValTxt)
                    If ItmIdx < 0 Then Host.PrintLine("No item " & ValTxt & " in " & LstVal.Name & ".") : Exit Sub
                    If TypeOf LstVal Is CheckedListBox Then CType(LstVal, CheckedListBox).SetItemChecked(ItmIdx, True)
                    If LstVal.SelectionMode = SelectionMode.MultiSimple OrElse LstVal.SelectionMode = SelectionMode.MultiExtended Then LstVal.SetSelected(ItmIdx, True) Else LstVal.SelectedIndex = ItmIdx
                Case TypeOf CtlVal Is ListView
                    Dim LvwVal As ListView = CType(CtlVal, ListView)
                    Dim LvwItm As ListViewItem = LvwVal.Items.Cast(Of ListViewItem)().FirstOrDefault(Function(I) String.Equals(I.Text, ValTxt, StringComparison.OrdinalIgnoreCase))
                    If LvwItm Is Nothing Then Host.PrintLine("No item " & ValTxt & " in " & LvwVal.Name & ".") : Exit Sub
                    LvwItm.Selected = True
                Case TypeOf CtlVal Is TabControl
                    Dim TabCtl As TabControl = CType(CtlVal, TabControl)
                    For Each TabPag As TabPage In TabCtl.TabPages
                        If String.Equals(TabPag.Text, ValTxt, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(TabPag.Name, ValTxt, StringComparison.OrdinalIgnoreCase) Then TabCtl.SelectedTab = TabPag
                    Next
                Case TypeOf CtlVal Is ToolStripMenuItem : CType(CtlVal, ToolStripMenuItem).Checked = IsTrue(ValTxt)
                Case TypeOf CtlVal Is ToolStripItem : CType(CtlVal, ToolStripItem).Text = ValTxt
                Case TypeOf CtlVal Is Control : CType(CtlVal, Control).Text = ValTxt
            End Select
        End Sub

        Private Function FindItem(ItmLst As IList, ValTxt As String) As Integer
            For Idx As Integer = 0 To ItmLst.Count - 1
                If String.Equals(Convert.ToString(ItmLst(Idx), CultureInfo.InvariantCulture), ValTxt, StringComparison.OrdinalIgnoreCase) Then Return Idx
            Next
            Return -1
        End Function

        Private Sub Click(CtlVal As Object)
            ' * A disabled button or item takes no click, as for a user
            If (TypeOf CtlVal Is Control AndAlso Not CType(CtlVal, Control).Enabled) OrElse (TypeOf CtlVal Is ToolStripItem AndAlso Not CType(CtlVal, ToolStripItem).Enabled) Then
                Host.PrintLine(CtlVal.Name & " is disabled.")
                Exit Sub
            End If
            If TypeOf CtlVal Is ToolStripItem Then
                CType(CtlVal, ToolStripItem).PerformClick()
            ElseIf TypeOf CtlVal Is Button AndAlso CType(CtlVal, Button).CanSelect Then
                CType(CtlVal, Button).PerformClick()
            Else
                Dim ClkMth As MethodInfo = CtlVal.GetType.GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(EventArgs)}, Nothing)
                ClkMth.Invoke(CtlVal, {EventArgs.Empty})
            End If
        End Sub

        ''' <summary>A control, menu or tool strip item with the name (ignoring case).</summary>
        Private Function FindNamed(CtlVal As Control, NamTxt As String) As Object
            If String.Equals(CtlVal.Name, NamTxt, StringComparison.OrdinalIgnoreCase) AndAlso Not TypeOf CtlVal Is Form Then Return CtlVal
            Dim StrVal As ToolStrip = TryCast(CtlVal, ToolStrip)
            If StrVal IsNot Nothing Then
                Dim ItmVal As ToolStripItem = FindItemNamed(StrVal.Items, NamTxt)
                If ItmVal IsNot Nothing Then Return ItmVal
            End If
            If CtlVal.ContextMenuStrip IsNot Nothing Then
                Dim ItmVal As ToolStripItem = FindItemNamed(CtlVal.ContextMenuStrip.Items, NamTxt)
                If ItmVal IsNot Nothing Then Return ItmVal
            End If
            For Each ChdVal As Control In CtlVal.Controls
                Dim FndVal As Object = FindNamed(ChdVal, NamTxt)
                If FndVal IsNot Nothing Then Return FndVal
            Next
            Return Nothing
        End Function

        Private Function FindItemNamed(ItmLst As ToolStripItemCollection, NamTxt As String) As ToolStripItem
            For Each ItmVal As ToolStripItem In ItmLst
                If String.Equals(ItmVal.Name, NamTxt, StringComparison.OrdinalIgnoreCase) Then Return ItmVal
                Dim DrpVal As ToolStripDropDownItem = TryCast(ItmVal, ToolStripDropDownItem)
                If DrpVal IsNot Nothing Then
                    Dim SubVal As ToolStripItem = FindItemNamed(DrpVal.DropDownItems, NamTxt)
                    If SubVal IsNot Nothing Then Return SubVal
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Types the path into the file dialog's name box and presses its Open/Save/OK button.</summary>
        Private Sub AnswerFileDialog(FrmVal As Form, FilNam As String)
            Dim AllCtl As New List(Of Control)
            Collect(FrmVal, AllCtl)
            If Environment.GetEnvironmentVariable("STANDIN_DIALOGS") IsNot Nothing Then
                For Each FldInf As FieldInfo In FrmVal.GetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
                    Host.PrintLine("field " & FldInf.Name & " : " & FldInf.FieldType.FullName)
                Next
                For Each CtlVal As Control In AllCtl
                    Host.PrintLine("control " & CtlVal.GetType.FullName & " name=" & CtlVal.Name & " text=" & CtlVal.Text)
                Next
            End If
            Dim TypNam As String = FrmVal.GetType.FullName & If(FrmVal.GetType.DeclaringType Is Nothing, "", FrmVal.GetType.DeclaringType.FullName)
            Dim OwnFld As FieldInfo = FrmVal.GetType.GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            Dim OwnDlg As Object = If(OwnFld Is Nothing, Nothing, OwnFld.GetValue(FrmVal))
            If TypeOf OwnDlg Is FolderBrowserDialog Then
                CType(OwnDlg, FolderBrowserDialog).SelectedPath = IO.Path.GetFullPath(FilNam)
                FrmVal.DialogResult = DialogResult.OK
                Exit Sub
            End If
            If TypNam.Contains("FolderBrowser") Then
                ' The folder dialog keeps its choice in the dialog object it belongs to.
                For Each FldInf As FieldInfo In FrmVal.GetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
                    Dim FldVal As Object = FldInf.GetValue(FrmVal)
                    If TypeOf FldVal Is FolderBrowserDialog Then CType(FldVal, FolderBrowserDialog).SelectedPath = FilNam
                Next
                FrmVal.DialogResult = DialogResult.OK
                Exit Sub
            End If
            Dim NamBox As Control = AllCtl.FirstOrDefault(Function(C) TypeOf C Is ComboBox AndAlso C.Name.ToLowerInvariant.Contains("filename"))
            ' Otherwise the combo box on the row of the "File name:" label.
            Dim NamLbl As Control = AllCtl.FirstOrDefault(Function(C) TypeOf C Is Label AndAlso C.Text.Replace("&", "").StartsWith("File name", StringComparison.OrdinalIgnoreCase))
            If NamBox Is Nothing AndAlso NamLbl IsNot Nothing Then
                NamBox = AllCtl.Where(Function(C) TypeOf C Is ComboBox AndAlso Not C.GetType.Name.StartsWith("Dir")).OrderBy(Function(C) Math.Abs(C.Top - NamLbl.Top)).FirstOrDefault()
            End If
            If NamBox Is Nothing Then NamBox = AllCtl.FirstOrDefault(Function(C) TypeOf C Is ComboBox AndAlso CType(C, ComboBox).DropDownStyle <> ComboBoxStyle.DropDownList)
            If NamBox Is Nothing Then NamBox = AllCtl.FirstOrDefault(Function(C) TypeOf C Is TextBox)
            If NamBox Is Nothing Then Host.PrintLine("File dialog: no file name box.") : Exit Sub
            NamBox.Text = IO.Path.GetFullPath(FilNam)
            Dim OkBtn As Button = AllCtl.OfType(Of Button).FirstOrDefault(Function(B) {"&OPEN", "OPEN", "&SAVE", "SAVE", "OK", "&OK"}.Contains(B.Text.ToUpperInvariant))
            If OkBtn Is Nothing Then OkBtn = TryCast(FrmVal.AcceptButton, Button)
            If OkBtn Is Nothing Then Host.PrintLine("File dialog: no Open/Save button.") : Exit Sub
            OkBtn.PerformClick()
        End Sub

        Private Sub Collect(CtlVal As Control, AllCtl As List(Of Control))
            For Each ChdVal As Control In CtlVal.Controls
                AllCtl.Add(ChdVal)
                Collect(ChdVal, AllCtl)
            Next
        End Sub
    End Module

End Namespace
