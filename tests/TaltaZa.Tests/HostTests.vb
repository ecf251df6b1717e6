Imports Bricscad.StandIn
Imports Teigha.Runtime

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A plug-in for the host tests: one command that asks for a point, and a start-up class that
''' refuses while Refuse is set.
''' </summary>
Public Class SamplePlugin
    Implements IExtensionApplication

    ''' <summary>
    ''' Shared state read by Initialize; tests that set it reset it in Finally, and test
    ''' parallelization is disabled for the assembly so two tests never see each other's value.
    ''' </summary>
    Public Shared Refuse As Boolean

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        ' Throwing here is what makes the host report a failed start for the load.
        If Refuse Then Throw New Teigha.Runtime.Exception(CType(438, ErrorStatus))
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub

    <CommandMethod("SamplePnt")>
    Public Shared Sub SamplePnt()
        Dim ActEdt = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Dim PntRes = ActEdt.GetPoint("Point: ")
        ' The picked X and Y are printed with a slash, so an answer of 3,4 prints "Sample got
        ' 3/4".
        ActEdt.WriteMessage(vbLf & "Sample got " & PntRes.Value.X & "/" & PntRes.Value.Y)
    End Sub

End Class

Public Module HostRun

    ''' <summary>Runs the lines in the host and returns what it printed.</summary>
    Public Function Run(Lines As String) As String
        ' Console output is redirected for the call and restored in Finally even if the host
        ' throws.
        Dim OldOut = Console.Out
        Dim NewOut As New StringWriter
        Console.SetOut(NewOut)
        Try
            Host.Execute(Lines)
        Finally
            Console.SetOut(OldOut)
        End Try
        Return NewOut.ToString
    End Function

    ''' <summary>NETLOADs a plug-in and returns whether the load went through and what the host printed.</summary>
    Public Function Load(Path As String, BehindCheck As Boolean, ByRef Output As String) As Boolean
        Dim OldOut = Console.Out
        Dim NewOut As New StringWriter
        Console.SetOut(NewOut)
        Try
            Load = Host.NetLoad(Path, BehindCheck)
        Finally
            Console.SetOut(OldOut)
            ' Output is filled in Finally, so the caller gets whatever the host printed even when
            ' NetLoad throws.
            Output = NewOut.ToString
        End Try
    End Function

End Module

Public Class HostTests

    ''' <summary>
    ''' The plug-in loaded is this test assembly, which contains SamplePlugin.
    ''' </summary>
    Private ReadOnly SmpPth As String = GetType(SamplePlugin).Assembly.Location

    <Fact>
    Public Sub LoadsPluginAndRunsCommandFromScript()
        SamplePlugin.Refuse = False
        Dim LodOut As String = ""
        Assert.True(Load(SmpPth, False, LodOut))
        ' Names are compared in upper case; the script then calls the command in lower case with
        ' an underscore prefix.
        Assert.Contains("SAMPLEPNT", Host.CommandNames().Select(Function(N) N.ToUpper))
        Assert.Contains("Sample got 3/4", Run("_samplepnt" & vbLf & "3,4"))
    End Sub

    <Fact>
    Public Sub RefusedStartDropsCommandsUnlessBehindCheck()
        SamplePlugin.Refuse = True
        Dim LodOut As String = ""
        Try
            Assert.False(Load(SmpPth, False, LodOut))
            Assert.Contains("Initialize failed", LodOut)
            Assert.DoesNotContain("SAMPLEPNT", Host.CommandNames().Select(Function(N) N.ToUpper))
            Assert.Contains("Unknown command", Run("SAMPLEPNT"))
            ' Loading behind the check succeeds despite the refusal and makes the command usable.
            Assert.True(Load(SmpPth, True, LodOut))
            Assert.Contains("Sample got 1/2", Run("SAMPLEPNT" & vbLf & "1,2"))
        Finally
            SamplePlugin.Refuse = False
        End Try
    End Sub

    <Fact>
    Public Sub DrawingWrittenByHandOpensDumpsAndSaves()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "host_test.dwg")
        Dim NewFil As String = Path.Combine(Path.GetTempPath, "host_test_saved.dwg")
        ' The drawing is a text line of the host's format, carrying a layer and two XData values.
        File.WriteAllText(DwgFil, "LINE layer=Road start=0,0,0 end=10,0,0 x1001=DSMW_UPDATE x1000=CLM" & vbLf)
        Dim DmpOut As String = Run("OPEN " & DwgFil & vbLf & "DUMP" & vbLf & "SAVEAS " & NewFil)
        Assert.Contains("Road", DmpOut)
        Assert.Contains("DSMW_UPDATE", DmpOut)
        ' The saved copy keeps the line's end point in the same text form.
        Assert.Contains("end=10,0,0", File.ReadAllText(NewFil))
    End Sub

End Class
