Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' HTML reports in a WebBrowser control: building a report from a title, header values and a
''' table; per-report style settings; and sending the report to the default browser, the
''' clipboard, Excel or Word.
''' </summary>
''' <remarks>
''' A class with shared members rather than a module: SendToExcel, SendToWord and
''' SendToClipboard also exist in GenDataGrid, whose versions callers use unqualified, and a
''' second module with those names would make such calls ambiguous. Callers always write
''' GenBrowser.Member.
''' Style settings are kept in the registry per report form (the form that holds the
''' browser), under DotNetSupp\GenBrowser.FormName.
''' </remarks>
Public NotInheritable Class GenBrowser

    Private Sub New()
    End Sub

    Private Const RegApp As String = "DotNetSupp"

    ''' <summary>The last report made in each browser, for a browser without an engine that gives its page back.</summary>
    Private Shared ReadOnly RepHtm As New System.Runtime.CompilerServices.ConditionalWeakTable(Of WebBrowser, String)

#Region "Report settings"

    ''' <summary>
    ''' Whether report tables are drawn with cell borders (default True).
    ''' </summary>
    Public Shared Function ReportBorder(WebObj As WebBrowser) As Boolean
        Return ReadBoolean(WebObj, "Border", True)
    End Function

    Public Shared Sub SetReportBorder(WebObj As WebBrowser, BdrVal As Boolean)
        SaveSetting(WebObj, "Border", BdrVal.ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' The report's font face (default "Arial").
    ''' </summary>
    Public Shared Function ReportFont(WebObj As WebBrowser) As String
        Dim FntStr As String = ReadSetting(WebObj, "Font", "Arial")
        Return If(String.IsNullOrWhiteSpace(FntStr), "Arial", FntStr)
    End Function

    Public Shared Sub SetReportFont(WebObj As WebBrowser, FntNam As String)
        SaveSetting(WebObj, "Font", If(FntNam, ""))
    End Sub

    ''' <summary>
    ''' The report's HTML font size, 1 to 7 (1 is 8 pt, 3 is 12 pt; default 2).
    ''' </summary>
    Public Shared Function ReportSize(WebObj As WebBrowser) As Integer
        Return Math.Max(1, Math.Min(7, ReadInteger(WebObj, "Size", 2)))
    End Function

    Public Shared Sub SetReportSize(WebObj As WebBrowser, SizVal As Integer)
        SaveSetting(WebObj, "Size", Math.Max(1, Math.Min(7, SizVal)).ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' The cell padding of report tables in pixels, 0 to 20 (default 2).
    ''' </summary>
    Public Shared Function ReportPadding(WebObj As WebBrowser) As Integer
        Return Math.Max(0, Math.Min(20, ReadInteger(WebObj, "Padding", 2)))
    End Function

    Public Shared Sub SetReportPadding(WebObj As WebBrowser, PadVal As Integer)
        SaveSetting(WebObj, "Padding", Math.Max(0, Math.Min(20, PadVal)).ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Decimals shown for fractional numbers in report tables, 0 to 8 (default 2).
    ''' </summary>
    Public Shared Function ReportDecimals(WebObj As WebBrowser) As Integer
        Return Math.Max(0, Math.Min(8, ReadInteger(WebObj, "Decimals", 2)))
    End Function

    Public Shared Sub SetReportDecimals(WebObj As WebBrowser, DecVal As Integer)
        SaveSetting(WebObj, "Decimals", Math.Max(0, Math.Min(8, DecVal)).ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Whether numbers in report tables are grouped with commas (default False).
    ''' </summary>
    Public Shared Function ReportCommas(WebObj As WebBrowser) As Boolean
        Return ReadBoolean(WebObj, "Commas", False)
    End Function

    Public Shared Sub SetReportCommas(WebObj As WebBrowser, ComVal As Boolean)
        SaveSetting(WebObj, "Commas", ComVal.ToString(CultureInfo.InvariantCulture))
    End Sub

#End Region

#Region "Report"

    ''' <summary>
    ''' Shows a report in the browser: the title, a block of "label: value" lines from HdrDic,
    ''' the table with its column captions as headings, and optional closing lines from
    ''' FtrDic. Fractional numbers get the report's decimals and whole numbers none, grouped
    ''' with commas when that setting is on, right aligned; the style settings above apply.
    ''' Any of HdrDic, DatTab and FtrDic may be Nothing.
    ''' </summary>
    Public Shared Sub ReportGenerate(WebObj As WebBrowser, RepTit As String, HdrDic As Dictionary(Of String, String),
                                     DatTab As DataTable, FtrDic As Dictionary(Of String, String))
        If WebObj Is Nothing Then Exit Sub
        Dim UseBdr As Boolean = ReportBorder(WebObj)
        Dim FntNam As String = ReportFont(WebObj)
        Dim FntSiz As Integer = ReportSize(WebObj)
        Dim PadNum As Integer = ReportPadding(WebObj)
        Dim DecNum As Integer = ReportDecimals(WebObj)
        Dim UseCom As Boolean = ReportCommas(WebObj)
        Dim DecFmt As String = GenFormat.FormatStr(DecNum, UseCom)
        Dim IntFmt As String = GenFormat.FormatStr(0, UseCom)
        Dim HtmBld As New StringBuilder
        HtmBld.AppendLine("<!DOCTYPE html>")
        HtmBld.AppendLine("<html><head><meta charset=""utf-8""><meta http-equiv=""X-UA-Compatible"" content=""IE=edge"">")
        HtmBld.AppendLine("<title>" & GenStrings.MarkupScan(RepTit) & "</title>")
        HtmBld.AppendLine("<style>")
        HtmBld.AppendLine("body {font-family: '" & FntNam.Replace("'", "") & "', sans-serif; font-size: " & PointSize(FntSiz).ToString(CultureInfo.InvariantCulture) & "pt;}")
        HtmBld.AppendLine("table {border-collapse: collapse; font-size: inherit;}")
        HtmBld.AppendLine("td, th {padding: " & PadNum.ToString(CultureInfo.InvariantCulture) & "px;" & If(UseBdr, " border: 1px solid #808080;", "") & "}")
        HtmBld.AppendLine("th {background-color: #E0E0E0;}")
        HtmBld.AppendLine(".num {text-align: right;}")
        HtmBld.AppendLine(".lbl {text-align: right; border: none;}")
        HtmBld.AppendLine(".val {font-weight: bold; border: none;}")
        HtmBld.AppendLine("</style></head><body>")
        If Not String.IsNullOrEmpty(RepTit) Then HtmBld.AppendLine("<h3>" & GenStrings.MarkupScan(RepTit) & "</h3>")
        AppendPairs(HtmBld, HdrDic)
        If DatTab IsNot Nothing AndAlso DatTab.Columns.Count > 0 Then
            HtmBld.AppendLine("<table>")
            HtmBld.Append("<tr>")
            For Each DatCol As DataColumn In DatTab.Columns
                HtmBld.Append("<th>" & GenStrings.MarkupScan(DatCol.Caption) & "</th>")
            Next
            HtmBld.AppendLine("</tr>")
            For Each DatRow As DataRow In DatTab.Rows
                If DatRow.RowState = DataRowState.Deleted Then Continue For
                HtmBld.Append("<tr>")
                For Each DatCol As DataColumn In DatTab.Columns
                    Dim CelVal As Object = DatRow(DatCol)
                    If IsDBNull(CelVal) OrElse CelVal Is Nothing Then
                        HtmBld.Append("<td></td>")
                    ElseIf TypeOf CelVal Is Double OrElse TypeOf CelVal Is Single OrElse TypeOf CelVal Is Decimal Then
                        HtmBld.Append("<td class=""num"">" & CType(CelVal, IFormattable).ToString(DecFmt, CultureInfo.CurrentCulture) & "</td>")
                    ElseIf TypeOf CelVal Is Integer OrElse TypeOf CelVal Is Long OrElse TypeOf CelVal Is Short OrElse TypeOf CelVal Is Byte OrElse TypeOf CelVal Is UInteger Then
                        HtmBld.Append("<td class=""num"">" & CType(CelVal, IFormattable).ToString(IntFmt, CultureInfo.CurrentCulture) & "</td>")
                    Else
                        HtmBld.Append("<td>" & GenStrings.MarkupScan(CelVal.ToString) & "</td>")
                    End If
                Next
                HtmBld.AppendLine("</tr>")
            Next
            HtmBld.AppendLine("</table>")
        End If
        AppendPairs(HtmBld, FtrDic)
        HtmBld.AppendLine("</body></html>")
        ReportKeep(WebObj, HtmBld.ToString)
        WebObj.DocumentText = HtmBld.ToString
    End Sub

    ''' <summary>
    ''' Keeps a report shown in a browser for sending (a browser without an engine gives no page
    ''' back): ReportGenerate keeps its own; a form that writes its report into the browser itself
    ''' hands it in here.
    ''' </summary>
    Public Shared Sub ReportKeep(WebObj As WebBrowser, HtmStr As String)
        RepHtm.Remove(WebObj)
        RepHtm.Add(WebObj, HtmStr)
    End Sub

    ''' <summary>
    ''' The report's visible text, one line per table row or paragraph, without markup.
    ''' </summary>
    Public Shared Function TextString(WebObj As WebBrowser) As String
        If WebObj Is Nothing Then Return ""
        Try
            If WebObj.Document IsNot Nothing AndAlso WebObj.Document.Body IsNot Nothing Then
                Dim BdyTxt As String = WebObj.Document.Body.InnerText
                If BdyTxt IsNot Nothing Then Return BdyTxt
            End If
        Catch ex As Exception
            ' Without a live document the markup below is used.
        End Try
        Return PlainText(DocumentHtml(WebObj))
    End Function

#End Region

#Region "Send to"

    ''' <summary>
    ''' Opens the report in the default web browser, from a temporary file.
    ''' </summary>
    Public Shared Sub SendToBrowser(WebObj As WebBrowser)
        Dim TmpFil As String = TempReport(WebObj)
        If TmpFil.Length > 0 Then GenSystem.FileLaunch(TmpFil)
    End Sub

    ''' <summary>
    ''' Puts the report on the clipboard both as HTML (pasting into Word or Excel keeps the
    ''' table) and as plain text.
    ''' </summary>
    Public Shared Sub SendToClipboard(WebObj As WebBrowser)
        Dim HtmStr As String = DocumentHtml(WebObj)
        If HtmStr.Length = 0 Then Exit Sub
        Dim DatObj As New DataObject
        DatObj.SetData(DataFormats.Html, ClipboardHtml(HtmStr))
        DatObj.SetData(DataFormats.UnicodeText, TextString(WebObj))
        Clipboard.SetDataObject(DatObj, True)
    End Sub

    ''' <summary>
    ''' Opens the report in Excel, which reads the HTML tables into a sheet. When Excel is not
    ''' installed a message says so.
    ''' </summary>
    Public Shared Sub SendToExcel(WebObj As WebBrowser)
        Dim TmpFil As String = TempReport(WebObj)
        If TmpFil.Length = 0 Then Exit Sub
        Dim XlsApp As Object = GenDataGrid.OfficeApp("Excel.Application", "Microsoft Excel")
        If XlsApp Is Nothing Then Exit Sub
        Try
            XlsApp.Workbooks.Open(TmpFil)
            XlsApp.Visible = True
        Catch ex As Exception
            XlsApp.Visible = True
            MsgBox("Excel could not open the report:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the report in Word. When Word is not installed a message says so.
    ''' </summary>
    Public Shared Sub SendToWord(WebObj As WebBrowser)
        Dim TmpFil As String = TempReport(WebObj)
        If TmpFil.Length = 0 Then Exit Sub
        GenDataGrid.OpenInWord(TmpFil, "report")
    End Sub

#End Region

#Region "Helpers"

    Private Shared Sub AppendPairs(HtmBld As StringBuilder, PrsDic As Dictionary(Of String, String))
        If PrsDic Is Nothing OrElse PrsDic.Count = 0 Then Exit Sub
        HtmBld.AppendLine("<table>")
        For Each KvpItm As KeyValuePair(Of String, String) In PrsDic
            HtmBld.AppendLine("<tr><td class=""lbl"">" & GenStrings.MarkupScan(KvpItm.Key) & "</td><td class=""val"">" & GenStrings.MarkupScan(KvpItm.Value) & "</td></tr>")
        Next
        HtmBld.AppendLine("</table><br>")
    End Sub

    ''' <summary>
    ''' Points of the HTML font sizes 1 to 7.
    ''' </summary>
    Private Shared Function PointSize(SizVal As Integer) As Integer
        Dim PntAry() As Integer = {8, 10, 12, 14, 18, 24, 36}
        Return PntAry(Math.Max(1, Math.Min(7, SizVal)) - 1)
    End Function

    Private Shared Function DocumentHtml(WebObj As WebBrowser) As String
        If WebObj Is Nothing Then Return ""
        Dim HtmStr As String = Nothing
        Try
            HtmStr = WebObj.DocumentText
        Catch ex As Exception
            HtmStr = Nothing
        End Try
        If String.IsNullOrEmpty(HtmStr) Then RepHtm.TryGetValue(WebObj, HtmStr)
        Return If(HtmStr, "")
    End Function

    Private Shared Function TempReport(WebObj As WebBrowser) As String
        Dim HtmStr As String = DocumentHtml(WebObj)
        If HtmStr.Length = 0 Then Return ""
        Dim TmpFil As String = Path.Combine(Path.GetTempPath, "DotNetSupp_" & GenDateTime.DateTimeKey() & ".htm")
        File.WriteAllText(TmpFil, HtmStr, Encoding.UTF8)
        Return TmpFil
    End Function

    Private Shared Function PlainText(HtmStr As String) As String
        If String.IsNullOrEmpty(HtmStr) Then Return ""
        Dim TmpStr As String = Regex.Replace(HtmStr, "<(style|script|title)[^>]*>.*?</\1>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        TmpStr = Regex.Replace(TmpStr, "</tr>|<br\s*/?>|</p>|</h\d>", vbCrLf, RegexOptions.IgnoreCase)
        TmpStr = Regex.Replace(TmpStr, "</t[dh]>", vbTab, RegexOptions.IgnoreCase)
        TmpStr = Regex.Replace(TmpStr, "<[^>]+>", "")
        TmpStr = Regex.Replace(TmpStr, "[\r\n]+\s*", vbCrLf)
        Return Net.WebUtility.HtmlDecode(TmpStr).Trim
    End Function

    ''' <summary>
    ''' The HTML clipboard format: a header of byte offsets, then the page with fragment marks.
    ''' </summary>
    Private Shared Function ClipboardHtml(HtmStr As String) As String
        Dim BdyBeg As Integer = HtmStr.IndexOf("<body", StringComparison.OrdinalIgnoreCase)
        Dim BdyEnd As Integer = HtmStr.LastIndexOf("</body>", StringComparison.OrdinalIgnoreCase)
        Dim FrgStr As String
        If BdyBeg >= 0 AndAlso BdyEnd > BdyBeg Then
            Dim TagEnd As Integer = HtmStr.IndexOf(">"c, BdyBeg) + 1
            FrgStr = HtmStr.Substring(TagEnd, BdyEnd - TagEnd)
        Else
            FrgStr = HtmStr
        End If
        Const HdrFmt As String = "Version:0.9" & vbCrLf & "StartHTML:{0:D10}" & vbCrLf & "EndHTML:{1:D10}" & vbCrLf &
                                 "StartFragment:{2:D10}" & vbCrLf & "EndFragment:{3:D10}" & vbCrLf
        Dim PreStr As String = "<html><body><!--StartFragment-->"
        Dim PstStr As String = "<!--EndFragment--></body></html>"
        Dim HdrLen As Integer = String.Format(CultureInfo.InvariantCulture, HdrFmt, 0, 0, 0, 0).Length
        Dim BegHtm As Integer = HdrLen
        Dim BegFrg As Integer = BegHtm + Encoding.UTF8.GetByteCount(PreStr)
        Dim EndFrg As Integer = BegFrg + Encoding.UTF8.GetByteCount(FrgStr)
        Dim EndHtm As Integer = EndFrg + Encoding.UTF8.GetByteCount(PstStr)
        Return String.Format(CultureInfo.InvariantCulture, HdrFmt, BegHtm, EndHtm, BegFrg, EndFrg) & PreStr & FrgStr & PstStr
    End Function

    Private Shared Function SettingGroup(WebObj As WebBrowser) As String
        Dim FrmNam As String = ""
        If WebObj IsNot Nothing Then
            Dim FrmObj As Form = WebObj.FindForm
            If FrmObj IsNot Nothing Then FrmNam = FrmObj.Name
            If String.IsNullOrEmpty(FrmNam) Then FrmNam = WebObj.Name
        End If
        If String.IsNullOrEmpty(FrmNam) Then FrmNam = "Default"
        Return "GenBrowser." & FrmNam
    End Function

    Private Shared Function ReadSetting(WebObj As WebBrowser, KeyNam As String, DefStr As String) As String
        Try
            Dim RegVal As Object = GenRegistry.RegGetValue(RegApp, SettingGroup(WebObj), KeyNam, DefStr)
            If RegVal Is Nothing Then Return DefStr
            Return RegVal.ToString
        Catch ex As Exception
            Return DefStr
        End Try
    End Function

    Private Shared Sub SaveSetting(WebObj As WebBrowser, KeyNam As String, ValStr As String)
        Try
            GenRegistry.RegPutValue(RegApp, SettingGroup(WebObj), KeyNam, ValStr)
        Catch ex As Exception
            ' A registry that cannot be written keeps the defaults; the report still shows.
        End Try
    End Sub

    Private Shared Function ReadBoolean(WebObj As WebBrowser, KeyNam As String, DefVal As Boolean) As Boolean
        Dim BolVal As Boolean
        If Boolean.TryParse(ReadSetting(WebObj, KeyNam, DefVal.ToString(CultureInfo.InvariantCulture)), BolVal) Then Return BolVal
        Return DefVal
    End Function

    Private Shared Function ReadInteger(WebObj As WebBrowser, KeyNam As String, DefVal As Integer) As Integer
        Dim IntVal As Integer
        If Integer.TryParse(ReadSetting(WebObj, KeyNam, DefVal.ToString(CultureInfo.InvariantCulture)), NumberStyles.Integer, CultureInfo.InvariantCulture, IntVal) Then Return IntVal
        Return DefVal
    End Function

#End Region

End Class
