' Stand-in for the BricsCAD .NET API: entry point of the stand-in host program (Bricscad.exe).
' Written for the TaltaZa project; it is not BricsCAD's code.

Namespace Bricscad.StandIn

    ''' <summary>Bricscad.exe [--drawing FILE] PLUGIN.dll ... &lt; script</summary>
    Public Module Program

        <STAThread>
        Public Function Main(Args As String()) As Integer
            Return Host.Start(Args, False)
        End Function
    End Module

End Namespace
