Option Explicit On

''' <summary>
''' A TabControl whose tab headers can follow a dark theme. Until SetColors is called it looks
''' and behaves exactly like a TabControl; after it, the headers are drawn with the given
''' colours (a plain TabControl paints them in system colours whatever its BackColor).
''' </summary>
Public Class TabControlX
    Inherits TabControl

    Private HdrBak As Color = Color.Empty
    Private HdrFor As Color = Color.Empty

    ''' <summary>
    ''' Draws the tab headers with the given background and text colours; the selected tab is
    ''' drawn a little lighter. Color.Empty for both returns to normal drawing.
    ''' </summary>
    Public Sub SetColors(BakCol As Color, ForCol As Color)
        HdrBak = BakCol
        HdrFor = ForCol
        If HdrBak.IsEmpty AndAlso HdrFor.IsEmpty Then
            DrawMode = TabDrawMode.Normal
        Else
            DrawMode = TabDrawMode.OwnerDrawFixed
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        If DrawMode <> TabDrawMode.OwnerDrawFixed OrElse e.Index < 0 OrElse e.Index >= TabPages.Count Then
            MyBase.OnDrawItem(e)
            Exit Sub
        End If
        Dim TabRec As Rectangle = GetTabRect(e.Index)
        Dim IsSel As Boolean = (e.Index = SelectedIndex)
        Dim BakCol As Color = If(HdrBak.IsEmpty, SystemColors.Control, HdrBak)
        If IsSel Then BakCol = GenColor.Adjust(BakCol, 1.35F)
        Dim ForCol As Color = If(HdrFor.IsEmpty, SystemColors.ControlText, HdrFor)
        Using BakBrs As New SolidBrush(BakCol)
            e.Graphics.FillRectangle(BakBrs, TabRec)
        End Using
        TextRenderer.DrawText(e.Graphics, TabPages(e.Index).Text, Font, TabRec, ForCol,
                              TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        MyBase.OnDrawItem(e)
    End Sub

End Class
