Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading.Tasks

''' <summary>
''' System helpers: message pumping, swapping, file-dialog filters, file names and relative
''' paths, launching files, and web access.
''' </summary>
Public Module GenSystem

    ''' <summary>
    ''' Fixed public site whose HTTP Date header gives the web date.
    ''' </summary>
    Private Const WebTimUrl As String = "https://www.microsoft.com/"

    ''' <summary>
    ''' Time allowed for the web date, in milliseconds.
    ''' </summary>
    Private Const WebTimOut As Integer = 3000

#Region "Process"

    ''' <summary>
    ''' Lets pending window messages run, so echoed text and progress show during long work.
    ''' </summary>
    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Exchanges two values of the same type. Properties passed here are written back by VB.
    ''' </summary>
    Public Sub SwapWith(Of T)(ByRef ValOne As T, ByRef ValTwo As T)
        Dim TmpVal As T = ValOne
        ValOne = ValTwo
        ValTwo = TmpVal
    End Sub

    ''' <summary>
    ''' Opens a file with its associated program, or a web address in the default browser. A
    ''' failure is reported in a message box.
    ''' </summary>
    Public Sub FileLaunch(FilNam As String)
        If String.IsNullOrWhiteSpace(FilNam) Then Exit Sub
        Try
            Dim PrcInf As New ProcessStartInfo(FilNam) With {.UseShellExecute = True}
            Process.Start(PrcInf)
        Catch ex As Exception
            MsgBox("Unable to open:" & vbCrLf & FilNam & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

#End Region

#Region "File dialog filters"

    ''' <summary>
    ''' Builds an OpenFileDialog/SaveFileDialog filter from entries such as "LAS Point Cloud
    ''' (*.las)" or "Tagged Image (*.tif;*.tiff)": each becomes "Description|patterns". With
    ''' more than one entry, a first "All Supported Files" entry lists every pattern. Entries
    ''' that already hold "|" are used as they are.
    ''' </summary>
    Public Function ExtFilters(FltLst As List(Of String)) As String
        Dim PrtLst As New List(Of String)
        Dim AllLst As New List(Of String)
        If FltLst Is Nothing Then Return ""
        For Each FltStr As String In FltLst
            If String.IsNullOrWhiteSpace(FltStr) Then Continue For
            If FltStr.Contains("|") Then
                PrtLst.Add(FltStr.Trim)
                Dim PatStr As String = FltStr.Substring(FltStr.IndexOf("|"c) + 1)
                For Each PatItm As String In PatStr.Split(";"c)
                    If PatItm.Trim.Length > 0 AndAlso Not AllLst.Contains(PatItm.Trim) Then AllLst.Add(PatItm.Trim)
                Next
            Else
                Dim PatLst As List(Of String) = FilterPatterns(FltStr)
                If PatLst.Count = 0 Then Continue For
                PrtLst.Add(FltStr.Trim & "|" & String.Join(";", PatLst))
                For Each PatItm As String In PatLst
                    If Not AllLst.Contains(PatItm) Then AllLst.Add(PatItm)
                Next
            End If
        Next
        If PrtLst.Count > 1 Then PrtLst.Insert(0, "All Supported Files|" & String.Join(";", AllLst))
        Return String.Join("|", PrtLst)
    End Function

    ''' <summary>
    ''' True when any filter entry lists the extension, case ignored. The extension may be given
    ''' with or without its point: ".las" and "LAS" both match "(*.las)".
    ''' </summary>
    Public Function ExtContains(FltLst As IEnumerable(Of String), ExtStr As String) As Boolean
        If FltLst Is Nothing OrElse String.IsNullOrWhiteSpace(ExtStr) Then Return False
        Dim ChkExt As String = "*." & ExtStr.Trim.TrimStart("."c)
        For Each FltStr As String In FltLst
            If String.IsNullOrWhiteSpace(FltStr) Then Continue For
            Dim PatLst As List(Of String)
            If FltStr.Contains("|") Then
                PatLst = New List(Of String)(FltStr.Substring(FltStr.IndexOf("|"c) + 1).Split(";"c))
            Else
                PatLst = FilterPatterns(FltStr)
            End If
            For Each PatItm As String In PatLst
                If String.Equals(PatItm.Trim, ChkExt, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' The patterns inside the last parentheses of a filter entry: "Grid (*.grd;*.asc)" gives
    ''' {"*.grd", "*.asc"}.
    ''' </summary>
    Private Function FilterPatterns(FltStr As String) As List(Of String)
        Dim PatLst As New List(Of String)
        Dim BegIdx As Integer = FltStr.LastIndexOf("("c)
        Dim EndIdx As Integer = FltStr.LastIndexOf(")"c)
        If BegIdx < 0 OrElse EndIdx <= BegIdx Then Return PatLst
        For Each PatItm As String In FltStr.Substring(BegIdx + 1, EndIdx - BegIdx - 1).Split(";"c, ","c)
            Dim TrmPat As String = PatItm.Trim
            If TrmPat.StartsWith("*.") Then PatLst.Add(TrmPat)
        Next
        Return PatLst
    End Function

#End Region

#Region "File names and paths"

    ''' <summary>
    ''' Adds text to a file name before its extension, optionally changing the extension:
    ''' ("C:\a\site.las", " (Grounded)", ".laz") gives "C:\a\site (Grounded).laz". An empty
    ''' extension keeps the original one.
    ''' </summary>
    Public Function FileNameAppended(FilNam As String, AddStr As String, NewExt As String) As String
        If FilNam Is Nothing Then FilNam = ""
        Dim SepIdx As Integer = FilNam.LastIndexOfAny(New Char() {"\"c, "/"c})
        Dim DotIdx As Integer = FilNam.LastIndexOf("."c)
        Dim BasStr As String, ExtStr As String
        If DotIdx > SepIdx + 1 Then
            BasStr = FilNam.Substring(0, DotIdx)
            ExtStr = FilNam.Substring(DotIdx)
        Else
            BasStr = FilNam
            ExtStr = ""
        End If
        If Not String.IsNullOrEmpty(NewExt) Then ExtStr = If(NewExt.StartsWith("."), NewExt, "." & NewExt)
        Return BasStr & AddStr & ExtStr
    End Function

    ''' <summary>
    ''' True when the name is a relative path: not starting at a drive ("C:"), a root ("\" or
    ''' "/"), a network share or a web address.
    ''' </summary>
    Public Function IsRelativeName(FilNam As String) As Boolean
        If String.IsNullOrWhiteSpace(FilNam) Then Return False
        Dim TmpStr As String = FilNam.Trim
        If TmpStr.StartsWith("\") OrElse TmpStr.StartsWith("/") Then Return False
        If TmpStr.Length > 1 AndAlso TmpStr(1) = ":"c Then Return False
        If TmpStr.Contains("://") Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Makes a target path relative to a base, for links stored with a drawing. The base is
    ''' a folder when it ends with a separator or names an existing folder; otherwise it is a
    ''' file and its folder is used. "C:\Job\site.dwg" with "C:\Job\Photos\a.jpg" gives
    ''' "Photos\a.jpg"; "C:\Job\Dwg\" with "C:\Job\Photos\a.jpg" gives "..\Photos\a.jpg".
    ''' Targets on another drive or root come back unchanged. Case is ignored when matching.
    ''' </summary>
    Public Function GetRelativePath(BasPth As String, TgtPth As String) As String
        If String.IsNullOrWhiteSpace(BasPth) OrElse String.IsNullOrWhiteSpace(TgtPth) Then Return TgtPth
        If IsRelativeName(TgtPth) Then Return TgtPth
        Dim SepChr As Char = PathSeparator(BasPth)
        Dim BasLst As List(Of String) = PathParts(BaseFolder(BasPth))
        Dim TgtLst As List(Of String) = PathParts(TgtPth)
        If BasLst.Count = 0 OrElse TgtLst.Count = 0 Then Return TgtPth
        If Not String.Equals(BasLst(0), TgtLst(0), StringComparison.OrdinalIgnoreCase) Then Return TgtPth
        Dim CmnNum As Integer = 0
        While CmnNum < BasLst.Count AndAlso CmnNum < TgtLst.Count AndAlso String.Equals(BasLst(CmnNum), TgtLst(CmnNum), StringComparison.OrdinalIgnoreCase)
            CmnNum += 1
        End While
        Dim RetLst As New List(Of String)
        For UpsIdx As Integer = CmnNum To BasLst.Count - 1
            RetLst.Add("..")
        Next
        For TgtIdx As Integer = CmnNum To TgtLst.Count - 1
            RetLst.Add(TgtLst(TgtIdx))
        Next
        Return String.Join(SepChr.ToString, RetLst)
    End Function

    ''' <summary>
    ''' Turns a relative link back into a full path, the reverse of GetRelativePath:
    ''' "C:\Job\site.dwg" with "..\Photos\a.jpg" gives "C:\Photos\a.jpg". "." and ".." parts are
    ''' resolved. A full path comes back unchanged.
    ''' </summary>
    Public Function GetRelativeRev(BasPth As String, RelPth As String) As String
        If String.IsNullOrWhiteSpace(RelPth) Then Return RelPth
        If Not IsRelativeName(RelPth) OrElse String.IsNullOrWhiteSpace(BasPth) Then Return RelPth
        Dim SepChr As Char = PathSeparator(BasPth)
        Dim BasFol As String = BaseFolder(BasPth)
        Dim RetLst As List(Of String) = PathParts(BasFol)
        Dim RotNum As Integer = If(RetLst.Count > 0, 1, 0)
        For Each PrtStr As String In PathParts(RelPth)
            If PrtStr = "." Then Continue For
            If PrtStr = ".." Then
                If RetLst.Count > RotNum Then RetLst.RemoveAt(RetLst.Count - 1)
                Continue For
            End If
            RetLst.Add(PrtStr)
        Next
        Dim RetStr As String = String.Join(SepChr.ToString, RetLst)
        ' A path from the root keeps its leading separator ("/home/x" or "\\server\share").
        If BasFol.StartsWith("\\") OrElse BasFol.StartsWith("//") Then
            RetStr = New String(SepChr, 2) & RetStr
        ElseIf BasFol.StartsWith("\") OrElse BasFol.StartsWith("/") Then
            RetStr = SepChr & RetStr
        End If
        Return RetStr
    End Function

    ''' <summary>
    ''' True when the file exists and another program holds it open (for example a workbook
    ''' open in Excel). A missing file is not in use.
    ''' </summary>
    Public Function FileInUse(FilNam As String) As Boolean
        If String.IsNullOrWhiteSpace(FilNam) OrElse Not File.Exists(FilNam) Then Return False
        Try
            Using FilStm As New FileStream(FilNam, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                FilStm.Close()
            End Using
            Return False
        Catch ex As IOException
            Return True
        Catch ex As UnauthorizedAccessException
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Copies the file to the same name with ".bak" added ("photo.jpg.bak"), replacing an
    ''' older backup, before the file is overwritten in place. A missing file is left alone.
    ''' </summary>
    Public Sub BackupFile(FilNam As String)
        If String.IsNullOrWhiteSpace(FilNam) OrElse Not File.Exists(FilNam) Then Exit Sub
        File.Copy(FilNam, FilNam & ".bak", True)
    End Sub

    ''' <summary>
    ''' The folder of a base path: the path itself when it ends with a separator or is an
    ''' existing folder, else the part before its last separator.
    ''' </summary>
    Private Function BaseFolder(BasPth As String) As String
        Dim TmpStr As String = BasPth.Trim
        If TmpStr.EndsWith("\") OrElse TmpStr.EndsWith("/") Then Return TmpStr.TrimEnd("\"c, "/"c)
        If Directory.Exists(TmpStr) Then Return TmpStr
        Dim SepIdx As Integer = TmpStr.LastIndexOfAny(New Char() {"\"c, "/"c})
        If SepIdx < 0 Then Return ""
        Return TmpStr.Substring(0, SepIdx)
    End Function

    ''' <summary>
    ''' The non-empty parts of a path split on either separator.
    ''' </summary>
    Private Function PathParts(PthStr As String) As List(Of String)
        Dim RetLst As New List(Of String)
        For Each PrtStr As String In PthStr.Split("\"c, "/"c)
            If PrtStr.Length > 0 Then RetLst.Add(PrtStr)
        Next
        Return RetLst
    End Function

    ''' <summary>
    ''' "/" for paths written with forward slashes only, else "\".
    ''' </summary>
    Private Function PathSeparator(PthStr As String) As Char
        If PthStr.Contains("/") AndAlso Not PthStr.Contains("\") Then Return "/"c
        Return "\"c
    End Function

#End Region

#Region "Web"

    ''' <summary>
    ''' Gets today's date and time from a fixed public web source: the Date header of an HTTPS
    ''' HEAD request, within about three seconds. On success DatVal receives the local time and
    ''' the result is True; when the date cannot be had (no network, timeout, no header) the
    ''' result is False and DatVal is left as it was. No setting changes the source or skips
    ''' the request.
    ''' </summary>
    Public Function WebDateTime(ByRef DatVal As Date) As Boolean
        Dim ReqObj As HttpWebRequest = Nothing
        Try
            ReqObj = CType(WebRequest.Create(WebTimUrl), HttpWebRequest)
            ReqObj.Method = "HEAD"
            ReqObj.Timeout = WebTimOut
            ReqObj.ReadWriteTimeout = WebTimOut
            ReqObj.AllowAutoRedirect = False
            Dim ReqCpy As HttpWebRequest = ReqObj
            ' The request runs on a task so that name resolution, which the request timeout does
            ' not cover, is bounded too.
            Dim WebTsk As Task(Of String) = Task.Run(Function() ReadDateHeader(ReqCpy))
            If Not WebTsk.Wait(WebTimOut) Then
                ReqObj.Abort()
                Return False
            End If
            Dim HdrStr As String = WebTsk.Result
            If String.IsNullOrEmpty(HdrStr) Then Return False
            Dim WebDat As Date
            If Not Date.TryParse(HdrStr, Globalization.CultureInfo.InvariantCulture,
                                 Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, WebDat) Then Return False
            DatVal = Date.SpecifyKind(WebDat, DateTimeKind.Utc).ToLocalTime
            Return True
        Catch ex As Exception
            If ReqObj IsNot Nothing Then ReqObj.Abort()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the request and returns its Date header, also from an error response (a site that
    ''' refuses HEAD still dates its answer). Nothing when no answer came.
    ''' </summary>
    Private Function ReadDateHeader(ReqObj As HttpWebRequest) As String
        Try
            Using ResObj As WebResponse = ReqObj.GetResponse
                Return ResObj.Headers("Date")
            End Using
        Catch ex As WebException
            If ex.Response IsNot Nothing Then
                Using ResObj As WebResponse = ex.Response
                    Return ResObj.Headers("Date")
                End Using
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Downloads a web address to a file, for example one map tile into the tile cache.
    ''' SecPro picks the security protocol as listed in the tile dialog ("SSL3", "TLS1.0",
    ''' "TLS1.1", "TLS1.2", "TLS1.3"; "Default" or anything else leaves the system choice). A
    ''' user name sends basic credentials with the password. The file is written only after the
    ''' whole answer arrived; a failed download throws its WebException and writes nothing.
    ''' </summary>
    Public Sub WebDownload(WebUrl As String, FilNam As String, SecPro As String, UsrNam As String, PasWrd As String)
        Select Case If(SecPro, "").Trim.ToUpperInvariant
            Case "SSL3" : ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3
            Case "TLS1.0" : ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls
            Case "TLS1.1" : ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11
            Case "TLS1.2" : ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Case "TLS1.3" : ServicePointManager.SecurityProtocol = CType(12288, SecurityProtocolType)
        End Select
        Dim ReqObj As HttpWebRequest = CType(WebRequest.Create(WebUrl), HttpWebRequest)
        ReqObj.Method = "GET"
        ReqObj.Timeout = 30000
        ReqObj.UserAgent = "DotNetSupp/1.0"
        If Not String.IsNullOrEmpty(UsrNam) Then
            ReqObj.Credentials = New NetworkCredential(UsrNam, PasWrd)
            Dim AutStr As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(UsrNam & ":" & PasWrd))
            ReqObj.Headers(HttpRequestHeader.Authorization) = "Basic " & AutStr
        End If
        Dim BytAry() As Byte
        Using ResObj As WebResponse = ReqObj.GetResponse
            Using ResStm As Stream = ResObj.GetResponseStream
                Using MemStm As New MemoryStream
                    ResStm.CopyTo(MemStm)
                    BytAry = MemStm.ToArray
                End Using
            End Using
        End Using
        Dim FolNam As String = Path.GetDirectoryName(FilNam)
        If Not String.IsNullOrEmpty(FolNam) AndAlso Not Directory.Exists(FolNam) Then Directory.CreateDirectory(FolNam)
        File.WriteAllBytes(FilNam, BytAry)
    End Sub

#End Region

End Module
