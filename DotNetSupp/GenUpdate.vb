Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Starts the application's updater.
''' </summary>
Public Module GenUpdate

    ''' <summary>
    ''' Name of the updater program kept beside the add-in DLL.
    ''' </summary>
    Private Const UpdExe As String = "Update.exe"

    ''' <summary>
    ''' Starts Update.exe from the folder of the calling assembly, passing the update source and
    ''' the application name as its two arguments (each quoted). The call returns at once; the
    ''' updater runs on after the host closes. Without Update.exe nothing is started, and a
    ''' failed start is reported in a message box.
    ''' </summary>
    Public Sub Start(AppInf As AssemblyInfo, SrcStr As String, AppNam As String)
        If AppInf Is Nothing Then Exit Sub
        Dim UpdPth As String = Path.Combine(AppInf.DirectoryPath, UpdExe)
        If Not File.Exists(UpdPth) Then Exit Sub
        Try
            Dim PrcInf As New ProcessStartInfo(UpdPth)
            PrcInf.Arguments = GenStrings.InQuotes(If(SrcStr, ""), """") & " " & GenStrings.InQuotes(If(AppNam, ""), """")
            PrcInf.WorkingDirectory = AppInf.DirectoryPath
            PrcInf.UseShellExecute = False
            Process.Start(PrcInf)
        Catch ex As Exception
            MsgBox("Unable to start the updater:" & vbCrLf & UpdPth & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

End Module
