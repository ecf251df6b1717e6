' Fills an about dialog with the running assembly's product details, its file write time and
' AutoCAD's ONLINEUSERID value, and closes on Escape.
Imports System.IO
Imports DotNetSupp
Imports DotNetSupp.GenForms
Public NotInheritable Class AppAbout
    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DarkTheme(ActEdt()) Then SetDark(Me, AppUseBlu)
        Text = $" AlreMex TaltaZa {My.Application.Info.Version.ToString}"
        PrdNam.Text = My.Application.Info.ProductName
        PrdVer.Text = $"Version {My.Application.Info.Version.ToString}"
        AsmNam.Text = $"{My.Application.Info.AssemblyName}.dll"
        CpyNot.Text = My.Application.Info.Copyright
        ComNam.Text = My.Application.Info.CompanyName
        ' The path reuses the AsmNam label set just above, so that label must be filled first; a
        ' missing file gives a default time rather than an exception.
        FilDat.Text = File.GetLastWriteTime(My.Application.Info.DirectoryPath & "\" & AsmNam.Text)
        CadSer.Text = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("ONLINEUSERID")
        If AppDllUpd = True Then AppSta.Text = "Full Functionality Installation" Else AppSta.Text = "Limited Time Evaluation Build"
        ' KeyPreview lets the form receive Escape before focused controls do, so the KeyDown
        ' handler fires.
        KeyPreview = True
    End Sub
End Class
