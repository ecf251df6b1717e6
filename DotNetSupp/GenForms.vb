Option Explicit On

Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

''' <summary>
''' Windows Forms helpers: a dark theme, instant progress values, list controls and tree
''' check boxes.
''' </summary>
Public Module GenForms

    ''' <summary>
    ''' Tree view helpers.
    ''' </summary>
    Public NotInheritable Class TreeViewExt

        Private Sub New()
        End Sub

        Private Const TvFirst As Integer = &H1100
        Private Const TvmSetItemW As Integer = TvFirst + 63
        Private Const TvifState As Integer = &H8
        Private Const TvisStateImageMask As Integer = &HF000

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Private Structure TvItem
            Public Mask As Integer
            Public HndItm As IntPtr
            Public State As Integer
            Public StateMask As Integer
            Public TxtPtr As IntPtr
            Public TxtMax As Integer
            Public ImgIdx As Integer
            Public SelImg As Integer
            Public ChlNum As Integer
            Public LngPrm As IntPtr
        End Structure

        <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function SendMessage(HndWnd As IntPtr, MsgNum As Integer, WrdPrm As IntPtr, ByRef LngPrm As TvItem) As IntPtr
        End Function

        ''' <summary>
        ''' Removes the check box of one node in a tree view that shows check boxes, so group
        ''' nodes can carry only checkable children. The node must already be in a tree whose
        ''' window exists; otherwise nothing changes. Where the Windows tree control is not
        ''' available the node keeps its box.
        ''' </summary>
        Public Shared Sub HideCheckBox(TreNod As TreeNode)
            If TreNod Is Nothing OrElse TreNod.TreeView Is Nothing Then Exit Sub
            If Not TreNod.TreeView.IsHandleCreated OrElse TreNod.Handle = IntPtr.Zero Then Exit Sub
            Dim ItmDat As New TvItem With {
                .HndItm = TreNod.Handle,
                .Mask = TvifState,
                .StateMask = TvisStateImageMask,
                .State = 0}
            Try
                SendMessage(TreNod.TreeView.Handle, TvmSetItemW, IntPtr.Zero, ItmDat)
            Catch ex As EntryPointNotFoundException
            Catch ex As DllNotFoundException
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Gives a form or control and all its children dark colours: a dark grey base, or a dark
    ''' blue-grey one when UseBlu is set, with light text. Grids, tool strips, inputs and
    ''' TabControlX headers are included.
    ''' </summary>
    Public Sub SetDark(CtlObj As Control, UseBlu As Boolean)
        If CtlObj Is Nothing Then Exit Sub
        Dim BakCol As Color = If(UseBlu, Color.FromArgb(30, 37, 50), Color.FromArgb(45, 45, 48))
        Dim InpCol As Color = If(UseBlu, Color.FromArgb(42, 52, 70), Color.FromArgb(62, 62, 66))
        Dim ForCol As Color = Color.FromArgb(230, 230, 230)
        ApplyDark(CtlObj, BakCol, InpCol, ForCol)
    End Sub

    Private Sub ApplyDark(CtlObj As Control, BakCol As Color, InpCol As Color, ForCol As Color)
        If TypeOf CtlObj Is WebBrowser Then Exit Sub
        If TypeOf CtlObj Is TextBoxBase OrElse TypeOf CtlObj Is ComboBox OrElse TypeOf CtlObj Is ListBox OrElse
           TypeOf CtlObj Is NumericUpDown OrElse TypeOf CtlObj Is TreeView OrElse TypeOf CtlObj Is ListView OrElse
           TypeOf CtlObj Is DateTimePicker Then
            CtlObj.BackColor = InpCol
            CtlObj.ForeColor = ForCol
        Else
            CtlObj.BackColor = BakCol
            CtlObj.ForeColor = ForCol
        End If
        If TypeOf CtlObj Is ButtonBase Then
            Dim BtnObj As ButtonBase = CType(CtlObj, ButtonBase)
            If TypeOf CtlObj Is Button Then
                BtnObj.FlatStyle = FlatStyle.Flat
                BtnObj.BackColor = InpCol
                BtnObj.FlatAppearance.BorderColor = GenColor.Adjust(InpCol, 1.5F)
            End If
        ElseIf TypeOf CtlObj Is DataGridView Then
            Dim GrdObj As DataGridView = CType(CtlObj, DataGridView)
            GrdObj.EnableHeadersVisualStyles = False
            GrdObj.BackgroundColor = BakCol
            GrdObj.GridColor = GenColor.Adjust(InpCol, 1.4F)
            GrdObj.DefaultCellStyle.BackColor = InpCol
            GrdObj.DefaultCellStyle.ForeColor = ForCol
            GrdObj.DefaultCellStyle.SelectionBackColor = Color.FromArgb(0, 90, 158)
            GrdObj.DefaultCellStyle.SelectionForeColor = Color.White
            GrdObj.ColumnHeadersDefaultCellStyle.BackColor = BakCol
            GrdObj.ColumnHeadersDefaultCellStyle.ForeColor = ForCol
            GrdObj.RowHeadersDefaultCellStyle.BackColor = BakCol
            GrdObj.RowHeadersDefaultCellStyle.ForeColor = ForCol
        ElseIf TypeOf CtlObj Is ToolStrip Then
            Dim TlsObj As ToolStrip = CType(CtlObj, ToolStrip)
            TlsObj.RenderMode = ToolStripRenderMode.System
            For Each TlsItm As ToolStripItem In TlsObj.Items
                DarkItem(TlsItm, BakCol, InpCol, ForCol)
            Next
        ElseIf TypeOf CtlObj Is TabControlX Then
            CType(CtlObj, TabControlX).SetColors(BakCol, ForCol)
        End If
        For Each ChdCtl As Control In CtlObj.Controls
            ApplyDark(ChdCtl, BakCol, InpCol, ForCol)
        Next
    End Sub

    Private Sub DarkItem(TlsItm As ToolStripItem, BakCol As Color, InpCol As Color, ForCol As Color)
        If TypeOf TlsItm Is ToolStripComboBox OrElse TypeOf TlsItm Is ToolStripTextBox Then
            TlsItm.BackColor = InpCol
        Else
            TlsItm.BackColor = BakCol
        End If
        TlsItm.ForeColor = ForCol
        If TypeOf TlsItm Is ToolStripDropDownItem Then
            For Each SubItm As ToolStripItem In CType(TlsItm, ToolStripDropDownItem).DropDownItems
                DarkItem(SubItm, BakCol, InpCol, ForCol)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets a progress bar at once, without the animated fill that lags behind fast work. The
    ''' value is held within the bar's range.
    ''' </summary>
    <Extension>
    Public Sub SetValue(PrgBar As ProgressBar, NewVal As Integer)
        If PrgBar Is Nothing Then Exit Sub
        NewVal = Math.Max(PrgBar.Minimum, Math.Min(PrgBar.Maximum, NewVal))
        ' Moving past the value and back skips the animation, which only runs forward.
        If NewVal < PrgBar.Maximum Then
            PrgBar.Value = NewVal + 1
            PrgBar.Value = NewVal
        Else
            PrgBar.Maximum += 1
            PrgBar.Value = NewVal + 1
            PrgBar.Value = NewVal
            PrgBar.Maximum -= 1
        End If
    End Sub

    ''' <summary>
    ''' The texts of the checked items of a checked list box, in list order.
    ''' </summary>
    Public Function CheckedStrings(ChkBox As CheckedListBox) As List(Of String)
        Dim RetLst As New List(Of String)
        If ChkBox Is Nothing Then Return RetLst
        For Each ChkItm As Object In ChkBox.CheckedItems
            RetLst.Add(ChkBox.GetItemText(ChkItm))
        Next
        Return RetLst
    End Function

End Module
