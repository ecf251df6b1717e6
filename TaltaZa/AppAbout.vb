' An about dialog that fills its labels from the assembly's info, the DLL's file time and the CAD
' serial system variable, and closes when Escape is pressed.
Imports System.IO
Imports System.Windows.Forms.Design
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports TD = Teigha.Runtime
Imports BCD = Bricscad.Runtime
Imports DotNetSupp

Public NotInheritable Class AppAbout

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim mykey As Keys

        mykey = e.KeyCode
        If mykey = Keys.Escape Then
            Me.Close()
        End If

    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)

        Me.Text = String.Format(" AlreMex TaltaZa {0}",
                                My.Application.Info.Version.ToString)
        PrdNam.Text = My.Application.Info.ProductName
        PrdVer.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        AsmNam.Text = My.Application.Info.AssemblyName & ".dll"
        CpyNot.Text = My.Application.Info.Copyright
        ComNam.Text = My.Application.Info.CompanyName
        ' The path reuses the DLL name set in AsmNam just above, so that label must be filled
        ' first; a missing file gives a fixed placeholder time, not an exception.
        FilDat.Text = File.GetLastWriteTime(My.Application.Info.DirectoryPath & "\" & AsmNam.Text)
        CadSer.Text = Bricscad.ApplicationServices.Application.GetSystemVariable("_PKSER")
        ' AppDllUpd alone picks between the two status texts.
        If AppDllUpd Then
            AppSta.Text = "Full Functionality Installation"
        Else
            AppSta.Text = "Limited Time Evaluation Build"
        End If
        ' With key preview on, the form's KeyDown handler sees Escape even when a child control
        ' has focus.
        Me.KeyPreview = True

    End Sub

End Class
