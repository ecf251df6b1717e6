' Stand-in for the BricsCAD .NET API: the small host program that loads a plug-in and runs its
' commands from a script. Written for the TaltaZa project; it is not BricsCAD's code.
'
' Command line (stdin, a script file, or Host.Execute):
' - A line is a command (case-insensitive; leading _ - . ' are ignored) or the answer to the prompt
'   that is waiting. Words after a command name on the same line answer its first prompts (a space is
'   Enter, as when typing), except for the host commands below which take the rest of the line.
' - Answers: points x,y[,z]; numbers; keywords (a unique beginning is enough); an empty line is Enter;
'   *CANCEL* is Esc. Entity pick: #HANDLE (hex) or a point (the nearest entity). Selection lines:
'   ALL, L (last), P (previous), #H #H ..., W x1,y1 x2,y2 (window), C x1,y1 x2,y2 (crossing), a point; an empty
'   line ends the selection.
' - (name arg ...) calls a LispFunction: strings in quotes, numbers, points as (x y z), nil, T.
' - Host commands: OPEN FILE, SAVEAS FILE, DUMP, NETLOAD FILE, QUIT. Native commands the plug-in
'   sends: REGEN, REGENALL, REDRAW, ZOOM, ERASE, LINE, ARC (Enter at the first prompt of LINE or ARC
'   continues from the last line or arc drawn, an ARC tangent to it; LINE's next point takes Angle or
'   Length, then asks both). A native command that the
'   plug-in's Editor.Command leaves open goes on reading the script lines, as from the user.
' - At a waiting prompt, 'NAME runs a plug-in command registered CommandFlags.Transparent; the words
'   it sends (SendStringToExecute) answer the prompt.
' - Lines starting with @ act on an open dialog or palette (see Dialogs.vb).
' Everything is written to Console.Out, so tests can capture it with Console.SetOut.
' Standard input is read on a thread of its own, so open dialogs and palettes are painted while the host waits.

Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Bricscad.StandIn

    ''' <summary>Starts the stand-in host, loads plug-ins and runs command lines.</summary>
    Public Module Host

        Private Class CmdDef
            Friend Name As String
            Friend Method As MethodInfo
            Friend Source As String
        End Class

        Private ReadOnly CmdTbl As New Dictionary(Of String, CmdDef)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly LspTbl As New Dictionary(Of String, CmdDef)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly ExtApp As New List(Of IExtensionApplication)
        Private ReadOnly InsTbl As New Dictionary(Of Tuple(Of Type, Document), Object)
        Private ReadOnly PlgDir As New List(Of String)

        Private InpRdr As TextReader
        Private ReadOnly FrontQ As New LinkedList(Of String)
        Private ReadOnly PendQ As New List(Of String)
        Private ReadOnly ArgStk As New Stack(Of Queue(Of String))
        Private AtLinBeg As Boolean = True
        Private QuitReq As Boolean
        Private ShutDone As Boolean

        ''' <summary>The command running now (CMDNAMES), or "".</summary>
        Friend CurrentCommand As String = ""
        ''' <summary>How many transparent commands run inside a waiting prompt now (CMDACTIVE 2).</summary>
        Friend TransparentDepth As Integer
        Friend LastPoint As Point3d
        ' * End and end direction of the last segment LINE or ARC drew, and in which drawing (kept when it is erased)
        Private LstSegDbs As Database, LstSegEnd As Point3d, LstSegDir As Vector3d

        ' ------------------------------------------------------------------ public entry points

        ''' <summary>Runs the host: [--drawing FILE] PLUGIN.dll ... ; reads stdin until EOF or QUIT.
        ''' BehindCheck keeps a plug-in's commands when its Initialize throws (tests and tries only).</summary>
        Public Function Start(Args As String(), BehindCheck As Boolean) As Integer
            Dim DwgFil As String = Nothing
            Dim PlgLst As New List(Of String)
            Dim ArgIdx As Integer = 0
            Do While ArgIdx < Args.Length
                If Args(ArgIdx) = "--drawing" AndAlso ArgIdx + 1 < Args.Length Then
                    DwgFil = Args(ArgIdx + 1)
                    ArgIdx += 2
                ElseIf Args(ArgIdx).StartsWith("--") Then
                    Console.Error.WriteLine("usage: Bricscad.exe [--drawing FILE] PLUGIN.dll ...")
                    Return 2
                Else
                    PlgLst.Add(Args(ArgIdx))
                    ArgIdx += 1
                End If
            Loop
            ' * As in the CAD program, no managed program starts the plug-in: the host runs in a domain of its
            ' * own whose base is the plug-in's folder, so the plug-in's My.Application.Info is the plug-in itself
            If PlgLst.Count > 0 AndAlso Assembly.GetEntryAssembly() IsNot Nothing Then
                Dim DomSet As New AppDomainSetup With {.ApplicationBase = IO.Path.GetDirectoryName(IO.Path.GetFullPath(PlgLst(0))),
                                                       .ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
                Dim PlgDom As AppDomain = AppDomain.CreateDomain("Bricscad", Nothing, DomSet)
                Try
                    Return CType(PlgDom.CreateInstanceFromAndUnwrap(GetType(PluginDomain).Assembly.Location, GetType(PluginDomain).FullName), PluginDomain).Start(Args, BehindCheck)
                Finally
                    ' * Unloading finalizes what the domain kept open, e.g. writes the registry keys set in it
                    AppDomain.Unload(PlgDom)
                End Try
            End If
            Try
                EnsureDocument(DwgFil)
            Catch ExcVal As System.Exception
                PrintLine("Error: cannot open " & DwgFil & ": " & ExcVal.Message)
                Return 2
            End Try
            Dim AllLod As Boolean = True
            For Each PlgFil As String In PlgLst
                If Not NetLoad(PlgFil, BehindCheck) Then AllLod = False
            Next
            InpRdr = New PumpedReader(Console.In)
            RunLoop()
            Shutdown()
            Console.Out.Flush()
            Return If(AllLod, 0, 1)
        End Function

        ''' <summary>Starts the host inside the plug-in's own application domain (see Start).</summary>
        Public Class PluginDomain
            Inherits MarshalByRefObject

            Public Function Start(Args As String(), BehindCheck As Boolean) As Integer
                Return Host.Start(Args, BehindCheck)
            End Function
        End Class

        ''' <summary>NETLOADs a plug-in: registers its CommandMethod / LispFunction methods and calls
        ''' Initialize of its IExtensionApplication classes. False when the load was aborted.</summary>
        Public Function NetLoad(Path As String, BehindCheck As Boolean) As Boolean
            EnsureDocument(Nothing)
            Dim FulPth As String = IO.Path.GetFullPath(Path)
            Dim PlgAsm As Assembly
            Try
                If Not PlgDir.Contains(IO.Path.GetDirectoryName(FulPth)) Then PlgDir.Add(IO.Path.GetDirectoryName(FulPth))
                PlgAsm = Assembly.LoadFrom(FulPth)
            Catch ExcVal As System.Exception
                PrintLine("NETLOAD: cannot load " & Path & ": " & ExcVal.Message)
                Return False
            End Try
            Dim TypLst As Type()
            Try
                TypLst = PlgAsm.GetTypes()
            Catch ExcVal As ReflectionTypeLoadException
                TypLst = ExcVal.Types.Where(Function(T) T IsNot Nothing).ToArray()
                For Each LodExc As System.Exception In ExcVal.LoaderExceptions.Take(5)
                    PrintLine("NETLOAD: " & LodExc.Message)
                Next
            End Try
            Dim NewCmd As New List(Of String), NewLsp As New List(Of String)
            For Each TypVal As Type In TypLst.Where(Function(T) T.IsPublic OrElse T.IsNestedPublic)
                For Each MthVal As MethodInfo In TypVal.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                    For Each CmdAtt As CommandMethodAttribute In MthVal.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        If CmdTbl.ContainsKey(CmdAtt.GlobalName) Then PrintLine("NETLOAD: command " & CmdAtt.GlobalName & " is defined again")
                        CmdTbl(CmdAtt.GlobalName) = New CmdDef With {.Name = CmdAtt.GlobalName.ToUpperInvariant, .Method = MthVal, .Source = FulPth}
                        NewCmd.Add(CmdAtt.GlobalName)
                    Next
                    For Each LspAtt As LispFunctionAttribute In MthVal.GetCustomAttributes(GetType(LispFunctionAttribute), False)
                        LspTbl(LspAtt.GlobalName) = New CmdDef With {.Name = LspAtt.GlobalName, .Method = MthVal, .Source = FulPth}
                        NewLsp.Add(LspAtt.GlobalName)
                    Next
                Next
            Next
            For Each TypVal As Type In TypLst.Where(Function(T) T.IsClass AndAlso Not T.IsAbstract AndAlso GetType(IExtensionApplication).IsAssignableFrom(T))
                Dim AppObj As IExtensionApplication = Nothing
                Try
                    AppObj = CType(Activator.CreateInstance(TypVal), IExtensionApplication)
                    AppObj.Initialize()
                Catch ExcVal As System.Exception
                    Dim InnExc As System.Exception = Unwrap(ExcVal)
                    PrintLine("Error: " & TypVal.Name & ".Initialize failed: " & InnExc.Message & " (" & InnExc.GetType.FullName & ")")
                    TraceError(InnExc)
                    If Not BehindCheck Then
                        For Each CmdNam As String In NewCmd
                            CmdTbl.Remove(CmdNam)
                        Next
                        For Each LspNam As String In NewLsp
                            LspTbl.Remove(LspNam)
                        Next
                        PrintLine("NETLOAD: loading of " & IO.Path.GetFileName(FulPth) & " was aborted.")
                        Return False
                    End If
                    PrintLine("NETLOAD: " & IO.Path.GetFileName(FulPth) & " stays loaded behind the start-up check.")
                End Try
                If AppObj IsNot Nothing Then ExtApp.Add(AppObj)
            Next
            FlushPending()
            Return True
        End Function

        ''' <summary>Runs script text (one or more lines) as if typed: commands with their answers.
        ''' Prompts read only from this text; when it runs out a waiting prompt is cancelled.</summary>
        Public Sub Execute(Line As String)
            EnsureDocument(Nothing)
            Dim OldRdr As TextReader = InpRdr
            InpRdr = New StringReader(If(Line, ""))
            Try
                RunLoop()
            Finally
                InpRdr = OldRdr
                QuitReq = False
            End Try
        End Sub

        ''' <summary>Ends the session: BeginQuit, QuitWillStart, DocumentToBeDestroyed, Terminate of loaded plug-ins.</summary>
        Public Sub Shutdown()
            If ShutDone Then Exit Sub
            ShutDone = True
            Dialogs.CloseAll()
            Try
                Application.RaiseQuit()
            Catch ExcVal As System.Exception
                PrintLine("Error: " & Unwrap(ExcVal).Message)
            End Try
            For Each DocVal As Document In Application.DocumentManager.ToList()
                Try
                    Application.DocumentManager.Close(DocVal)
                Catch ExcVal As System.Exception
                    PrintLine("Error: " & Unwrap(ExcVal).Message)
                End Try
            Next
            If Not AtLinBeg Then Print(vbLf)
            For Each AppObj As IExtensionApplication In ExtApp
                Try
                    AppObj.Terminate()
                Catch ExcVal As System.Exception
                    PrintLine("Error: " & AppObj.GetType.Name & ".Terminate failed: " & Unwrap(ExcVal).Message)
                End Try
            Next
            Console.Out.Flush()
        End Sub

        ''' <summary>The database of the active document.</summary>
        Public ReadOnly Property WorkingDatabase As Database
            Get
                Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
                Return If(ActDoc Is Nothing, Nothing, ActDoc.Database)
            End Get
        End Property

        ''' <summary>Names of the registered commands.</summary>
        Public Function CommandNames() As List(Of String)
            Return CmdTbl.Keys.ToList()
        End Function

        ' ------------------------------------------------------------------ documents

        Private Sub EnsureDocument(DwgFil As String)
            If Application.DocumentManager.Count > 0 Then Exit Sub
            OpenDocument(DwgFil)
        End Sub

        Private Sub OpenDocument(DwgFil As String)
            Dim NewDbs As New Database(DwgFil Is Nothing, False)
            If DwgFil IsNot Nothing Then NewDbs.ReadDwgFile(DwgFil, FileOpenMode.OpenForReadAndAllShare, True, "")
            Dim OldDoc As Document = Application.DocumentManager.MdiActiveDocument
            ' OPEN closes the active document before it adds the new one, so this host never has
            ' more than one drawing open. BricsCAD keeps the drawings that are already open and
            ' adds the new one beside them.
            If OldDoc IsNot Nothing Then Application.DocumentManager.Close(OldDoc)
            Application.DocumentManager.Add(New Document(NewDbs, If(DwgFil, "Drawing1.dwg")))
        End Sub

        ' ------------------------------------------------------------------ output

        ''' <summary>Writes text as the command line shows it (CR and CRLF become LF).</summary>
        Friend Sub Print(Txt As String)
            If String.IsNullOrEmpty(Txt) Then Exit Sub
            Txt = Txt.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            If AtLinBeg AndAlso Txt.StartsWith(vbLf) Then Txt = Txt.Substring(1)
            If Txt = "" Then Exit Sub
            Console.Out.Write(Txt)
            AtLinBeg = Txt.EndsWith(vbLf)
        End Sub

        ''' <summary>Writes a line of its own.</summary>
        Friend Sub PrintLine(Txt As String)
            If Not AtLinBeg Then Console.Out.Write(vbLf)
            Console.Out.Write(Txt.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf) & vbLf)
            AtLinBeg = True
        End Sub

        Private Sub TraceError(ExcVal As System.Exception)
            If Environment.GetEnvironmentVariable("STANDIN_TRACE") IsNot Nothing Then PrintLine(ExcVal.ToString)
        End Sub

        Private Function Unwrap(ExcVal As System.Exception) As System.Exception
            Do While TypeOf ExcVal Is TargetInvocationException AndAlso ExcVal.InnerException IsNot Nothing
                ExcVal = ExcVal.InnerException
            Loop
            Return ExcVal
        End Function

        ' ------------------------------------------------------------------ input

        ''' <summary>The next input line: arguments of a running Editor.Command, typed-ahead words, then the script.
        ''' A command its arguments leave open goes on reading the typed-ahead words and the script, as from the user.</summary>
        Friend Function NextLine() As String
            If ArgStk.Count > 0 Then
                Dim ArgQue As Queue(Of String) = ArgStk.Peek
                If ArgQue.Count > 0 Then Return ArgQue.Dequeue()
            End If
            If FrontQ.Count > 0 Then
                Dim LinTxt As String = FrontQ.First.Value
                FrontQ.RemoveFirst()
                Return LinTxt
            End If
            If InpRdr Is Nothing Then Return Nothing
            Dim RdrTxt As String = InpRdr.ReadLine()
            If RdrTxt IsNot Nothing Then RdrTxt = RdrTxt.TrimEnd(ChrW(13))
            Return RdrTxt
        End Function

        ''' <summary>Standard input read by a thread of its own: while the host waits for the next line, open
        ''' dialogs and palettes are still painted (the UI thread goes on pumping their messages).</summary>
        Private Class PumpedReader
            Inherits TextReader

            Private ReadOnly LinQue As New Concurrent.BlockingCollection(Of String)

            Friend Sub New(SrcRdr As TextReader)
                Dim RdrThr As New Threading.Thread(Sub()
                                                       Dim LinTxt As String = SrcRdr.ReadLine()
                                                       Do While LinTxt IsNot Nothing
                                                           LinQue.Add(LinTxt)
                                                           LinTxt = SrcRdr.ReadLine()
                                                       Loop
                                                       LinQue.CompleteAdding()
                                                   End Sub) With {.IsBackground = True}
                RdrThr.Start()
            End Sub

            Public Overrides Function ReadLine() As String
                Dim LinTxt As String = Nothing
                Do Until LinQue.TryTake(LinTxt, 20)
                    If LinQue.IsCompleted Then Return Nothing
                    If System.Windows.Forms.Application.OpenForms.Count > 0 Then System.Windows.Forms.Application.DoEvents()
                Loop
                Return LinTxt
            End Function
        End Class

        ''' <summary>Puts a line back to be read next.</summary>
        Friend Sub PushBack(LinTxt As String)
            FrontQ.AddFirst(LinTxt)
        End Sub

        ''' <summary>Shows a prompt, reads the answer and echoes it; Nothing for Esc or the end of input.</summary>
        Friend Function ReadAnswer(PmtTxt As String) As String
            PmtTxt = If(PmtTxt, "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            If AtLinBeg Then PmtTxt = PmtTxt.TrimStart(ChrW(10)) Else If Not PmtTxt.StartsWith(vbLf) Then PmtTxt = vbLf & PmtTxt
            Print(PmtTxt)
            Dim InpTxt As String = NextLine()
            ' * A transparent command typed with a leading ' runs now; what it sends answers this prompt
            Do While InpTxt IsNot Nothing AndAlso RunTransparent(InpTxt)
                Print(PmtTxt.TrimStart(ChrW(10)))
                InpTxt = NextLine()
            Loop
            If InpTxt Is Nothing OrElse InpTxt.Trim.ToUpperInvariant = "*CANCEL*" Then
                Print("*Cancel*" & vbLf)
                Return Nothing
            End If
            Print(InpTxt & vbLf)
            AtLinBeg = True
            Return InpTxt
        End Function

        ''' <summary>'NAME of a CommandFlags.Transparent plug-in command: runs it inside the waiting prompt;
        ''' the words it sends (SendStringToExecute) are read next. False for any other answer.</summary>
        Private Function RunTransparent(InpTxt As String) As Boolean
            Dim TrmTxt As String = InpTxt.Trim
            If Not TrmTxt.StartsWith("'") Then Return False
            Dim SpcPos As Integer = TrmTxt.IndexOf(" "c)
            Dim CmdNam As String = CleanName(If(SpcPos < 0, TrmTxt, TrmTxt.Substring(0, SpcPos)))
            Dim CmdVal As CmdDef = Nothing
            If Not CmdTbl.TryGetValue(CmdNam, CmdVal) Then Return False
            If Not CmdVal.Method.GetCustomAttributes(GetType(CommandMethodAttribute), False).Cast(Of CommandMethodAttribute).Any(Function(A) A.GlobalName.Equals(CmdNam, StringComparison.OrdinalIgnoreCase) AndAlso (A.Flags And CommandFlags.Transparent) <> 0) Then Return False
            Print(TrmTxt & vbLf)
            AtLinBeg = True
            If SpcPos >= 0 Then
                Dim WrdLst As String() = TrmTxt.Substring(SpcPos + 1).Trim.Split(" "c)
                For Idx As Integer = WrdLst.Length - 1 To 0 Step -1
                    FrontQ.AddFirst(WrdLst(Idx))
                Next
            End If
            Dim PndCnt As Integer = PendQ.Count
            Dim OutCmd As String = CurrentCommand
            TransparentDepth += 1
            Try
                RunCommand(CmdNam)
            Finally
                TransparentDepth -= 1
            End Try
            ' * Only what the transparent command sent answers the prompt; what was queued before waits
            For Idx As Integer = PendQ.Count - 1 To PndCnt Step -1
                FrontQ.AddFirst(PendQ(Idx))
                PendQ.RemoveAt(Idx)
            Next
            If OutCmd <> "" Then PrintLine("Resuming " & OutCmd & " command.")
            Return True
        End Function

        ''' <summary>SendStringToExecute: the words run after the current command (a space is Enter).</summary>
        Friend Sub QueueTyped(CmdTxt As String)
            Dim TxtVal As String = CmdTxt.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
            If TxtVal.EndsWith(" ") Then TxtVal = TxtVal.Substring(0, TxtVal.Length - 1)
            PendQ.AddRange(TxtVal.Split(" "c))
            If CurrentCommand = "" AndAlso ArgStk.Count = 0 Then FlushPending()
        End Sub

        Private Sub FlushPending()
            For Idx As Integer = PendQ.Count - 1 To 0 Step -1
                FrontQ.AddFirst(PendQ(Idx))
            Next
            PendQ.Clear()
        End Sub

        ''' <summary>Editor.Command: runs a command at once, its prompts answered by the given values, then (left open) by what the user types.</summary>
        Friend Sub RunNow(ParLst As Object())
            Dim TokLst As New List(Of String)
            For Each ParVal As Object In ParLst
                TokLst.Add(InputText(ParVal))
            Next
            If TokLst.Count = 0 Then Exit Sub
            Dim CmdNam As String = TokLst(0)
            ArgStk.Push(New Queue(Of String)(TokLst.Skip(1)))
            Try
                RunCommand(CleanName(CmdNam))
            Finally
                ArgStk.Pop()
            End Try
        End Sub

        Private Function InputText(ParVal As Object) As String
            If ParVal Is Nothing Then Return ""
            If TypeOf ParVal Is Point3d Then Return PropWriter.ValueText(ParVal)
            If TypeOf ParVal Is Point2d Then Return PropWriter.ValueText(ParVal)
            If TypeOf ParVal Is ObjectId Then Return "#" & CType(ParVal, ObjectId).Handle.ToString
            If TypeOf ParVal Is SelectionSet Then Return String.Join(" ", CType(ParVal, SelectionSet).GetObjectIds().Select(Function(I) "#" & I.Handle.ToString))
            If TypeOf ParVal Is ObjectIdCollection Then Return String.Join(" ", CType(ParVal, ObjectIdCollection).Cast(Of ObjectId).Select(Function(I) "#" & I.Handle.ToString))
            Return Convert.ToString(ParVal, CultureInfo.InvariantCulture)
        End Function

        ' ------------------------------------------------------------------ the command loop

        Private Sub RunLoop()
            Do While Not QuitReq
                FlushPending()
                Dim LinTxt As String = NextLine()
                If LinTxt Is Nothing Then Exit Do
                ProcessLine(LinTxt)
            Loop
        End Sub

        Private Function CleanName(CmdTxt As String) As String
            Return CmdTxt.Trim.TrimStart("_"c, "-"c, "."c, "'"c)
        End Function

        Private Sub ProcessLine(LinTxt As String)
            Dim TrmTxt As String = LinTxt.Trim
            If TrmTxt = "" OrElse TrmTxt.ToUpperInvariant = "*CANCEL*" Then Exit Sub
            PrintLine("Command: " & TrmTxt)
            If TrmTxt.StartsWith("@") Then
                Dialogs.ApplyToPalette(TrmTxt)
                Exit Sub
            End If
            If TrmTxt.StartsWith("(") Then
                CallLisp(TrmTxt)
                Exit Sub
            End If
            Dim CurPnt As Point3d
            If Application.DocumentManager.MdiActiveDocument IsNot Nothing AndAlso Application.DocumentManager.MdiActiveDocument.Editor.ForcedPick AndAlso TryPoint(TrmTxt, CurPnt) Then
                Application.DocumentManager.MdiActiveDocument.Editor.MoveCursor(CurPnt)
                Exit Sub
            End If
            Dim SpcPos As Integer = TrmTxt.IndexOf(" "c)
            Dim CmdNam As String = CleanName(If(SpcPos < 0, TrmTxt, TrmTxt.Substring(0, SpcPos)))
            Dim RstTxt As String = If(SpcPos < 0, "", TrmTxt.Substring(SpcPos + 1).Trim)
            Select Case CmdNam.ToUpperInvariant
                Case "QUIT", "EXIT"
                    QuitReq = True
                    Exit Sub
                Case "OPEN", "SAVEAS", "NETLOAD"
                    If RstTxt = "" Then RstTxt = ReadAnswer("File name: ")
                    If String.IsNullOrWhiteSpace(RstTxt) Then Exit Sub
                    HostCommand(CmdNam.ToUpperInvariant, RstTxt.Trim(""""c))
                    Exit Sub
                Case "DUMP"
                    DrawingFile.Dump(WorkingDatabase)
                    Exit Sub
            End Select
            If RstTxt <> "" Then
                Dim WrdLst As String() = RstTxt.Split(" "c)
                For Idx As Integer = WrdLst.Length - 1 To 0 Step -1
                    FrontQ.AddFirst(WrdLst(Idx))
                Next
            End If
            RunCommand(CmdNam)
        End Sub

        Private Sub HostCommand(CmdNam As String, FilNam As String)
            Try
                Select Case CmdNam
                    Case "OPEN" : OpenDocument(FilNam)
                    Case "SAVEAS"
                        Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
                        ActDoc.Database.SaveAs(FilNam, DwgVersion.Current)
                        ActDoc.Name = FilNam
                    Case "NETLOAD" : NetLoad(FilNam, False)
                End Select
            Catch ExcVal As System.Exception
                PrintLine("Error: " & Unwrap(ExcVal).Message)
            End Try
        End Sub

        ''' <summary>Runs a plug-in or native command between CommandWillStart and CommandEnded.</summary>
        Private Sub RunCommand(CmdNam As String)
            Dim CmdVal As CmdDef = Nothing
            Dim NatAct As Action = Nothing
            If Not CmdTbl.TryGetValue(CmdNam, CmdVal) AndAlso Not NativeCommand(CmdNam, NatAct) Then
                PrintLine("Unknown command """ & CmdNam.ToUpperInvariant & """.")
                Exit Sub
            End If
            Dim GlbNam As String = If(CmdVal IsNot Nothing, CmdVal.Name, CmdNam.ToUpperInvariant)
            Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim OldCmd As String = CurrentCommand
            CurrentCommand = GlbNam
            Try
                ActDoc.RaiseWillStart(GlbNam)
                If CmdVal IsNot Nothing Then
                    Dim TgtObj As Object = Nothing
                    If Not CmdVal.Method.IsStatic Then TgtObj = Instance(CmdVal.Method.DeclaringType, ActDoc)
                    Dialogs.EnsureTimer()
                    CmdVal.Method.Invoke(TgtObj, Nothing)
                Else
                    NatAct()
                End If
            Catch ExcVal As System.Exception
                Dim InnExc As System.Exception = Unwrap(ExcVal)
                PrintLine("Error: " & InnExc.Message & " (" & InnExc.GetType.FullName & ")")
                TraceError(InnExc)
            Finally
                Try
                    ActDoc.RaiseEnded(GlbNam)
                Catch ExcVal As System.Exception
                    PrintLine("Error: " & Unwrap(ExcVal).Message)
                End Try
                CurrentCommand = OldCmd
                If OldCmd = "" AndAlso ArgStk.Count = 0 Then FlushPending()
            End Try
        End Sub

        Private Function Instance(TypVal As Type, DocVal As Document) As Object
            Dim KeyVal As Tuple(Of Type, Document) = Tuple.Create(TypVal, DocVal)
            Dim ObjVal As Object = Nothing
            If Not InsTbl.TryGetValue(KeyVal, ObjVal) Then
                ObjVal = Activator.CreateInstance(TypVal)
                InsTbl(KeyVal) = ObjVal
            End If
            Return ObjVal
        End Function

        ' ------------------------------------------------------------------ native commands

        Private Function NativeCommand(CmdNam As String, ByRef NatAct As Action) As Boolean
            Select Case CmdNam.ToUpperInvariant
                ' REGEN, REGENALL, REDRAW, REDRAWALL and UPDATESCREEN run as empty actions here,
                ' so they only raise the command start and end events. In BricsCAD they regenerate
                ' or repaint the display.
                Case "REGEN", "REGENALL", "REDRAW", "REDRAWALL", "UPDATESCREEN"
                    NatAct = Sub()
                             End Sub
                Case "ZOOM" : NatAct = AddressOf NativeZoom
                Case "ERASE" : NatAct = AddressOf NativeErase
                Case "LINE" : NatAct = AddressOf NativeLine
                Case "ARC" : NatAct = AddressOf NativeArc
                Case "MOVE" : NatAct = AddressOf NativeMove
                Case "FILLET" : NatAct = AddressOf NativeFillet
                Case "INSERT" : NatAct = AddressOf NativeInsert
                Case "UCS" : NatAct = AddressOf NativeUcs
                Case "SETVAR" : NatAct = Sub() NativeSetVar(Nothing)
                Case Else
                    ' * A system variable's name works as a command that sets it
                    Try
                        SysVars.GetVar(CmdNam)
                    Catch ExcVal As Teigha.Runtime.Exception
                        Return False
                    End Try
                    NatAct = Sub() NativeSetVar(CmdNam)
            End Select
            Return True
        End Function

        ''' <summary>FILLET at FILLETRAD, in plan: Polyline rounds each corner of a polyline between two
        ''' straight sides that still hold the arc's ends; two lines are cut back (or extended) from
        ''' their crossing to the arc's ends and joined by the arc (at the crossing's elevation), which
        ''' is drawn last. A radius of 0 only meets the lines at their crossing.</summary>
        Private Sub NativeFillet()
            Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim RadVal As Double = Convert.ToDouble(SysVars.GetVar("FILLETRAD"), CultureInfo.InvariantCulture)
            Dim OneTxt As String = ReadAnswer("Select first object or [Polyline]: ")
            If OneTxt Is Nothing Then Exit Sub
            Dim PikPnt As Point3d
            If {"P", "POLYLINE"}.Contains(OneTxt.Trim.TrimStart("_"c).ToUpperInvariant) Then
                Dim PlnTxt As String = ReadAnswer("Select 2D polyline: ")
                If PlnTxt Is Nothing Then Exit Sub
                Using ActTrn As Transaction = ActDoc.Database.TransactionManager.StartTransaction()
                    Dim PlnIdn As ObjectId = PickEntity(ActDoc.Database, PlnTxt, PikPnt)
                    If PlnIdn.IsNull OrElse Not TypeOf ActTrn.GetObject(PlnIdn, OpenMode.ForRead) Is Polyline Then Exit Sub
                    FilletPolyline(CType(ActTrn.GetObject(PlnIdn, OpenMode.ForWrite), Polyline), RadVal)
                    ActTrn.Commit()
                End Using
                Exit Sub
            End If
            Dim TwoTxt As String = ReadAnswer("Select second object: ")
            If TwoTxt Is Nothing Then Exit Sub
            Using ActTrn As Transaction = ActDoc.Database.TransactionManager.StartTransaction()
                Dim OneIdn As ObjectId = PickEntity(ActDoc.Database, OneTxt, PikPnt), TwoIdn As ObjectId = PickEntity(ActDoc.Database, TwoTxt, PikPnt)
                If OneIdn.IsNull OrElse TwoIdn.IsNull Then Exit Sub
                ' FILLET here handles only two Line entities, or a Polyline picked through the
                ' Polyline option. If either pick is not a Line, or the lines are parallel, the
                ' command ends with no message and no change. BricsCAD's FILLET also works on
                ' arcs, circles and other curves.
                Dim OneLin As Line = TryCast(ActTrn.GetObject(OneIdn, OpenMode.ForWrite), Line), TwoLin As Line = TryCast(ActTrn.GetObject(TwoIdn, OpenMode.ForWrite), Line)
                If OneLin Is Nothing OrElse TwoLin Is Nothing Then Exit Sub
                Dim CrsPts As New Point3dCollection
                OneLin.IntersectWith(TwoLin, Intersect.ExtendBoth, CrsPts, IntPtr.Zero, IntPtr.Zero)
                If CrsPts.Count = 0 Then Exit Sub
                Dim CrnPnt As Point3d = CrsPts(0)
                ' * Each line keeps its end away from the crossing
                Dim OneBeg As Boolean = FlatDist(OneLin.StartPoint, CrnPnt) < FlatDist(OneLin.EndPoint, CrnPnt)
                Dim TwoBeg As Boolean = FlatDist(TwoLin.StartPoint, CrnPnt) < FlatDist(TwoLin.EndPoint, CrnPnt)
                Dim OneFar As Point3d = If(OneBeg, OneLin.EndPoint, OneLin.StartPoint), TwoFar As Point3d = If(TwoBeg, TwoLin.EndPoint, TwoLin.StartPoint)
                Dim OneDir As New Vector3d(OneFar.X - CrnPnt.X, OneFar.Y - CrnPnt.Y, 0), TwoDir As New Vector3d(TwoFar.X - CrnPnt.X, TwoFar.Y - CrnPnt.Y, 0)
                Dim HlfAng As Double = OneDir.GetAngleTo(TwoDir) / 2
                If HlfAng < 0.000000001 OrElse Math.PI / 2 - HlfAng < 0.000000001 Then Exit Sub
                Dim TanLen As Double = RadVal / Math.Tan(HlfAng)
                If TanLen > OneDir.Length OrElse TanLen > TwoDir.Length Then
                    PrintLine("Radius is too large.")
                    Exit Sub
                End If
                Dim OneTan As Point3d = CrnPnt + OneDir.GetNormal() * TanLen, TwoTan As Point3d = CrnPnt + TwoDir.GetNormal() * TanLen
                ' * The moved ends keep the line's grade
                OneTan = New Point3d(OneTan.X, OneTan.Y, OneFar.Z + (CrnPnt.Z - OneFar.Z) * (1 - TanLen / OneDir.Length))
                TwoTan = New Point3d(TwoTan.X, TwoTan.Y, TwoFar.Z + (CrnPnt.Z - TwoFar.Z) * (1 - TanLen / TwoDir.Length))
                If OneBeg Then OneLin.StartPoint = OneTan Else OneLin.EndPoint = OneTan
                If TwoBeg Then TwoLin.StartPoint = TwoTan Else TwoLin.EndPoint = TwoTan
                If RadVal > 0 Then
                    Dim CenPnt As Point3d = CrnPnt + (OneDir.GetNormal() + TwoDir.GetNormal()).GetNormal() * (RadVal / Math.Sin(HlfAng))
                    Dim BegAng As Double = Math.Atan2(OneTan.Y - CenPnt.Y, OneTan.X - CenPnt.X), EndAng As Double = Math.Atan2(TwoTan.Y - CenPnt.Y, TwoTan.X - CenPnt.X)
                    ' * Entity arcs run counter-clockwise: the short way round
                    Dim SwpAng As Double = EndAng - BegAng
                    If SwpAng < 0 Then SwpAng += 2 * Math.PI
                    If SwpAng > Math.PI Then
                        Dim TmpAng As Double = BegAng : BegAng = EndAng : EndAng = TmpAng
                    End If
                    Dim NewArc As New Arc(CenPnt, RadVal, BegAng, EndAng)
                    NewArc.SetDatabaseDefaults(ActDoc.Database)
                    NewArc.SetPropertiesFrom(OneLin)
                    CType(ActTrn.GetObject(ActDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(NewArc)
                    ActTrn.AddNewlyCreatedDBObject(NewArc, True)
                End If
                ActTrn.Commit()
            End Using
        End Sub

        Private Function FlatDist(OnePnt As Point3d, TwoPnt As Point3d) As Double
            Return Math.Sqrt((OnePnt.X - TwoPnt.X) ^ 2 + (OnePnt.Y - TwoPnt.Y) ^ 2)
        End Function

        ''' <summary>Rounds the corners of a polyline between straight sides: each corner becomes two
        ''' vertices joined by a bulge, when its tangent length still fits on both sides.</summary>
        Private Sub FilletPolyline(PlnVal As Polyline, RadVal As Double)
            Dim VtxCnt As Integer = PlnVal.NumberOfVertices
            ' A polyline is left unchanged when the radius is 0 or less, or when it has fewer than
            ' three vertices. Only corners between two straight segments are rounded here; a
            ' corner next to a bulged segment keeps its vertex as it is.
            If RadVal <= 0 OrElse VtxCnt < 3 Then Exit Sub
            Dim PntLst As New List(Of Point2d), BlgLst As New List(Of Double)
            For VtxIdx As Integer = 0 To VtxCnt - 1
                PntLst.Add(PlnVal.GetPoint2dAt(VtxIdx)) : BlgLst.Add(PlnVal.GetBulgeAt(VtxIdx))
            Next
            Dim TakBeg(VtxCnt - 1) As Double, TakEnd(VtxCnt - 1) As Double
            Dim NewPts As New List(Of Point2d), NewBlg As New List(Of Double)
            For VtxIdx As Integer = 0 To VtxCnt - 1
                Dim PrvIdx As Integer = (VtxIdx + VtxCnt - 1) Mod VtxCnt, NxtIdx As Integer = (VtxIdx + 1) Mod VtxCnt
                Dim HasBth As Boolean = (VtxIdx > 0 AndAlso VtxIdx < VtxCnt - 1) OrElse PlnVal.Closed
                If HasBth AndAlso BlgLst(PrvIdx) = 0 AndAlso BlgLst(VtxIdx) = 0 Then
                    Dim InnVec As New Vector3d(PntLst(VtxIdx).X - PntLst(PrvIdx).X, PntLst(VtxIdx).Y - PntLst(PrvIdx).Y, 0)
                    Dim OutVec As New Vector3d(PntLst(NxtIdx).X - PntLst(VtxIdx).X, PntLst(NxtIdx).Y - PntLst(VtxIdx).Y, 0)
                    Dim TrnAng As Double = InnVec.GetAngleTo(OutVec)
                    Dim TanLen As Double = RadVal * Math.Tan(TrnAng / 2)
                    If TrnAng > 0.000000001 AndAlso TrnAng < Math.PI - 0.000000001 AndAlso TanLen + TakBeg(PrvIdx) <= InnVec.Length AndAlso TanLen + TakEnd(VtxIdx) <= OutVec.Length Then
                        TakEnd(PrvIdx) = TanLen : TakBeg(VtxIdx) = TanLen
                        Dim BlgVal As Double = Math.Tan(TrnAng / 4) * If(InnVec.X * OutVec.Y - InnVec.Y * OutVec.X > 0, 1, -1)
                        Dim InnTan As Vector3d = InnVec.GetNormal() * TanLen, OutTan As Vector3d = OutVec.GetNormal() * TanLen
                        NewPts.Add(New Point2d(PntLst(VtxIdx).X - InnTan.X, PntLst(VtxIdx).Y - InnTan.Y)) : NewBlg.Add(BlgVal)
                        NewPts.Add(New Point2d(PntLst(VtxIdx).X + OutTan.X, PntLst(VtxIdx).Y + OutTan.Y)) : NewBlg.Add(0)
                        Continue For
                    End If
                End If
                NewPts.Add(PntLst(VtxIdx)) : NewBlg.Add(BlgLst(VtxIdx))
            Next
            For VtxIdx As Integer = VtxCnt - 1 To 0 Step -1
                PlnVal.RemoveVertexAt(VtxIdx)
            Next
            For VtxIdx As Integer = 0 To NewPts.Count - 1
                PlnVal.AddVertexAt(VtxIdx, NewPts(VtxIdx), NewBlg(VtxIdx), 0, 0)
            Next
        End Sub

        ''' <summary>MOVE: a selection, a base point and a second point; the objects move by the difference.</summary>
        Private Sub NativeMove()
            Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim SelRes As PromptSelectionResult = ActDoc.Editor.GetSelection()
            If SelRes.Status <> PromptStatus.OK Then Exit Sub
            Dim BasRes As PromptPointResult = ActDoc.Editor.GetPoint("Base point: ")
            If BasRes.Status <> PromptStatus.OK Then Exit Sub
            Dim DstRes As PromptPointResult = ActDoc.Editor.GetPoint("Second point: ")
            If DstRes.Status <> PromptStatus.OK Then Exit Sub
            Dim MovMat As Matrix3d = Matrix3d.Displacement(BasRes.Value.GetVectorTo(DstRes.Value))
            Using ActTrn As Transaction = ActDoc.Database.TransactionManager.StartTransaction()
                For Each EntIdn As ObjectId In SelRes.Value.GetObjectIds()
                    CType(ActTrn.GetObject(EntIdn, OpenMode.ForWrite), Entity).TransformBy(MovMat)
                Next
                ActTrn.Commit()
            End Using
        End Sub

        ''' <summary>-INSERT: a block name or drawing file (read in as a block of its file name), an
        ''' insertion point, a scale factor and a rotation angle in degrees.</summary>
        Private Sub NativeInsert()
            Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim BlkNam As String = ReadAnswer("Enter Block name or [?]: ")
            If BlkNam Is Nothing OrElse BlkNam.Trim = "" Then Exit Sub
            BlkNam = BlkNam.Trim.Trim(""""c)
            Dim InsRes As PromptPointResult = ActDoc.Editor.GetPoint("Insertion point: ")
            If InsRes.Status <> PromptStatus.OK Then Exit Sub
            Dim SclTxt As String = ReadAnswer("Scale factor <1>: ")
            If SclTxt Is Nothing Then Exit Sub
            Dim RotTxt As String = ReadAnswer("Rotation angle <0>: ")
            If RotTxt Is Nothing Then Exit Sub
            Dim SclVal As Double = If(SclTxt.Trim = "", 1.0, Double.Parse(SclTxt, CultureInfo.InvariantCulture))
            Dim RotVal As Double = If(RotTxt.Trim = "", 0.0, Double.Parse(RotTxt, CultureInfo.InvariantCulture)) * Math.PI / 180
            Using ActTrn As Transaction = ActDoc.Database.TransactionManager.StartTransaction()
                Dim BlkTbl As BlockTable = CType(ActTrn.GetObject(ActDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim BlkIdn As ObjectId
                If BlkTbl.Has(BlkNam) Then
                    BlkIdn = BlkTbl(BlkNam)
                ElseIf IO.File.Exists(BlkNam) Then
                    Using SrcDbs As New Database(False, True)
                        SrcDbs.ReadDwgFile(BlkNam, FileOpenMode.OpenForReadAndAllShare, True, "")
                        BlkIdn = ActDoc.Database.Insert(IO.Path.GetFileNameWithoutExtension(BlkNam), SrcDbs, True)
                    End Using
                Else
                    PrintLine("Block """ & BlkNam & """ not found.")
                    Exit Sub
                End If
                Dim MdlRec As BlockTableRecord = CType(ActTrn.GetObject(ActDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                Dim NewRef As New BlockReference(InsRes.Value, BlkIdn) With {.ScaleFactors = New Scale3d(SclVal), .Rotation = RotVal}
                NewRef.SetDatabaseDefaults(ActDoc.Database)
                MdlRec.AppendEntity(NewRef)
                ActTrn.AddNewlyCreatedDBObject(NewRef, True)
                ActTrn.Commit()
            End Using
        End Sub

        ''' <summary>UCS: View turns the UCS to the current view (its X axis across the screen, its origin
        ''' kept); World or Enter resets it.</summary>
        Private Sub NativeUcs()
            Dim ActEdt As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim OptTxt As String = ReadAnswer("Specify origin of UCS or [View/World] <World>: ")
            If OptTxt Is Nothing Then Exit Sub
            ' Only View, World and Enter change the UCS here. An origin point, or any other
            ' option, is read and then ignored, so the UCS stays as it was. In BricsCAD, an origin
            ' point given at this prompt moves the UCS to that point.
            Select Case OptTxt.Trim.TrimStart("_"c).ToUpperInvariant
                Case "V", "VIEW"
                    Dim OrgPnt As Point3d = ActEdt.CurrentUserCoordinateSystem * Point3d.Origin
                    Dim TwsAng As Double = CDbl(Application.GetSystemVariable("VIEWTWIST"))
                    ActEdt.CurrentUserCoordinateSystem = Matrix3d.Displacement(Point3d.Origin.GetVectorTo(OrgPnt)) * Matrix3d.Rotation(-TwsAng, Vector3d.ZAxis, Point3d.Origin)
                Case "", "W", "WORLD"
                    ActEdt.CurrentUserCoordinateSystem = Matrix3d.Identity
            End Select
        End Sub

        ''' <summary>SETVAR, or a variable's name typed as a command: shows the value and sets a new one (Enter keeps it).</summary>
        Private Sub NativeSetVar(VarNam As String)
            If VarNam Is Nothing Then
                VarNam = ReadAnswer("Variable name: ")
                If VarNam Is Nothing OrElse VarNam.Trim = "" Then Exit Sub
                VarNam = VarNam.Trim
            End If
            Dim OldVal As Object = Application.GetSystemVariable(VarNam)
            Dim NewTxt As String = ReadAnswer("Enter new value for " & VarNam.ToUpperInvariant & " <" & Convert.ToString(OldVal, CultureInfo.InvariantCulture) & ">: ")
            If NewTxt Is Nothing OrElse NewTxt.Trim = "" Then Exit Sub
            Application.SetSystemVariable(VarNam, NewTxt.Trim)
        End Sub

        ''' <summary>ZOOM: Window makes the window the current view; Extents, All or Enter show the model's extents again.</summary>
        Private Sub NativeZoom()
            Dim ActEdt As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim OptTxt As String = ReadAnswer("Zoom [All/Center/Extents/Previous/Window/Object] <Extents>: ")
            If OptTxt Is Nothing Then Exit Sub
            Select Case OptTxt.Trim.TrimStart("_"c).ToUpperInvariant
                Case "W", "WINDOW"
                    Dim FstRes As PromptPointResult = ActEdt.GetPoint("First corner: ")
                    If FstRes.Status <> PromptStatus.OK Then Exit Sub
                    Dim OppRes As PromptPointResult = ActEdt.GetPoint("Opposite corner: ")
                    If OppRes.Status <> PromptStatus.OK Then Exit Sub
                    ActEdt.SetCurrentView(New ViewTableRecord With {.CenterPoint = New Point2d((FstRes.Value.X + OppRes.Value.X) / 2, (FstRes.Value.Y + OppRes.Value.Y) / 2),
                                                                     .Width = Math.Abs(OppRes.Value.X - FstRes.Value.X), .Height = Math.Abs(OppRes.Value.Y - FstRes.Value.Y)})
                Case "", "E", "EXTENTS", "A", "ALL"
                    ActEdt.ZoomExtents()
                ' ZOOM Center reads its two answers and then ignores them. ZOOM Object asks for a
                ' selection and ignores it too. Both cases only raise the view-changed event, so
                ' the view stays as it was. In BricsCAD these options change the view.
                Case "C", "CENTER"
                    If ReadAnswer("Center point: ") Is Nothing Then Exit Sub
                    If ReadAnswer("Magnification or height: ") Is Nothing Then Exit Sub
                Case "O", "OBJECT"
                    Application.DocumentManager.MdiActiveDocument.Editor.GetSelection()
            End Select
            Application.DocumentManager.MdiActiveDocument.RaiseViewChanged()
        End Sub

        Private Sub NativeErase()
            Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim SelRes As PromptSelectionResult = ActDoc.Editor.GetSelection()
            If SelRes.Status <> PromptStatus.OK Then Exit Sub
            Using ActTrn As Transaction = ActDoc.Database.TransactionManager.StartTransaction()
                For Each EntIdn As ObjectId In SelRes.Value.GetObjectIds()
                    ActTrn.GetObject(EntIdn, OpenMode.ForWrite).Erase()
                Next
                ActTrn.Commit()
            End Using
        End Sub

        Private Sub NativeLine()
            Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim PntRes As PromptPointResult = ActDoc.Editor.GetPoint("Start of line: ")
            Dim PrvPnt As Point3d
            Dim TanDir As Vector3d
            If PntRes.Status = PromptStatus.OK Then
                PrvPnt = PntRes.Value
            ElseIf PntRes.Status <> PromptStatus.None OrElse Not LastLineArcEnd(ActDoc.Database, PrvPnt, TanDir) Then
                ' * Enter continues from the end of the last line or arc drawn
                Exit Sub
            End If
            Do
                ' LINE offers only the Angle and Length keywords at the next-point prompt. There
                ' is no Undo option and no Close option, so a closed figure needs its first point
                ' typed again. BricsCAD's LINE also offers Undo and Close here.
                Dim NxtOpt As New PromptPointOptions("Next point: ") With {.AppendKeywordsToMessage = False}
                NxtOpt.Keywords.Add("Angle") : NxtOpt.Keywords.Add("Length")
                PntRes = ActDoc.Editor.GetPoint(NxtOpt)
                Dim EndPnt As Point3d = PntRes.Value
                If PntRes.Status = PromptStatus.Keyword Then
                    ' * Angle or Length: both are asked, in the order of the option, and give the next point
                    Dim AngFst As Boolean = PntRes.StringResult = "Angle"
                    Dim AngRes As PromptDoubleResult = Nothing, LenRes As PromptDoubleResult = Nothing
                    If AngFst Then AngRes = ActDoc.Editor.GetAngle(New PromptAngleOptions("Angle of line: "))
                    If Not AngFst OrElse AngRes.Status = PromptStatus.OK Then LenRes = ActDoc.Editor.GetDistance("Length of line: ")
                    If Not AngFst AndAlso LenRes.Status = PromptStatus.OK Then AngRes = ActDoc.Editor.GetAngle(New PromptAngleOptions("Angle of line: "))
                    If AngRes Is Nothing OrElse LenRes Is Nothing OrElse AngRes.Status <> PromptStatus.OK OrElse LenRes.Status <> PromptStatus.OK Then Exit Do
                    EndPnt = PrvPnt + New Vector3d(Math.Cos(AngRes.Value), Math.Sin(AngRes.Value), 0) * LenRes.Value
                ElseIf PntRes.Status <> PromptStatus.OK Then
                    Exit Do
                End If
                Using ActTrn As Transaction = ActDoc.Database.TransactionManager.StartTransaction()
                    Dim MdlRec As BlockTableRecord = CType(ActTrn.GetObject(ActDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                    Dim NewLin As New Line(PrvPnt, EndPnt)
                    NewLin.SetDatabaseDefaults(ActDoc.Database)
                    MdlRec.AppendEntity(NewLin)
                    ActTrn.AddNewlyCreatedDBObject(NewLin, True)
                    ActTrn.Commit()
                End Using
                If EndPnt <> PrvPnt Then LstSegDbs = ActDoc.Database : LstSegEnd = EndPnt : LstSegDir = PrvPnt.GetVectorTo(EndPnt).GetNormal()
                PrvPnt = EndPnt
            Loop
        End Sub

        ''' <summary>End point and end direction of the last segment LINE or ARC drew in this drawing (also when
        ''' erased since), else of the last line or arc in the current space.</summary>
        Private Function LastLineArcEnd(Dbs As Database, ByRef EndPnt As Point3d, ByRef EndDir As Vector3d) As Boolean
            If LstSegDbs Is Dbs Then EndPnt = LstSegEnd : EndDir = LstSegDir : Return True
            For Each EntVal As Entity In Enumerable.Reverse(Dbs.ModelEntities())
                If TypeOf EntVal Is Line Then
                    Dim CurLin As Line = CType(EntVal, Line)
                    EndPnt = CurLin.EndPoint
                    EndDir = CurLin.StartPoint.GetVectorTo(CurLin.EndPoint).GetNormal()
                    Return True
                ElseIf TypeOf EntVal Is Arc Then
                    ' * An arc runs counter-clockwise: its end tangent turns left of the radius
                    Dim CurArc As Arc = CType(EntVal, Arc)
                    EndPnt = CurArc.EndPoint
                    EndDir = Vector3d.ZAxis.CrossProduct(CurArc.Center.GetVectorTo(CurArc.EndPoint)).GetNormal()
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>ARC: start, second and end point; Enter at the start continues tangent from the last
        ''' line or arc to an end point.</summary>
        Private Sub NativeArc()
            Dim ActDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim PntRes As PromptPointResult = ActDoc.Editor.GetPoint("Start point of arc or [Center]: ")
            Dim NewArc As Arc = Nothing, IsCcw As Boolean
            If PntRes.Status = PromptStatus.OK Then
                Dim BegPnt As Point3d = PntRes.Value
                PntRes = ActDoc.Editor.GetPoint("Second point of arc: ")
                If PntRes.Status <> PromptStatus.OK Then Exit Sub
                Dim MidPnt As Point3d = PntRes.Value
                PntRes = ActDoc.Editor.GetPoint("End point of arc: ")
                If PntRes.Status <> PromptStatus.OK Then Exit Sub
                Dim CirArc As New CircularArc3d(BegPnt, MidPnt, PntRes.Value)
                Dim BegAng As Double = Math.Atan2(BegPnt.Y - CirArc.Center.Y, BegPnt.X - CirArc.Center.X)
                Dim EndAng As Double = Math.Atan2(PntRes.Value.Y - CirArc.Center.Y, PntRes.Value.X - CirArc.Center.X)
                ' * Entity arcs run counter-clockwise: a clockwise pick order is stored from its end
                If CirArc.Normal.Z < 0 Then NewArc = New Arc(CirArc.Center, CirArc.Radius, EndAng, BegAng) Else NewArc = New Arc(CirArc.Center, CirArc.Radius, BegAng, EndAng)
                IsCcw = CirArc.Normal.Z >= 0
            ElseIf PntRes.Status = PromptStatus.None Then
                Dim BegPnt As Point3d, TanDir As Vector3d
                If Not LastLineArcEnd(ActDoc.Database, BegPnt, TanDir) Then Exit Sub
                PntRes = ActDoc.Editor.GetPoint("End point of arc: ")
                If PntRes.Status <> PromptStatus.OK Then Exit Sub
                ' * Centre on the normal of the tangent, equally far from both ends
                Dim ChdVec As Vector3d = BegPnt.GetVectorTo(PntRes.Value)
                Dim NrmDir As Vector3d = Vector3d.ZAxis.CrossProduct(TanDir)
                Dim NrmDot As Double = ChdVec.DotProduct(NrmDir)
                If Math.Abs(NrmDot) < 0.000000001 Then Exit Sub
                Dim RadVal As Double = ChdVec.DotProduct(ChdVec) / (2 * NrmDot)
                Dim CenPnt As Point3d = BegPnt + NrmDir.MultiplyBy(RadVal)
                Dim BegAng As Double = Math.Atan2(BegPnt.Y - CenPnt.Y, BegPnt.X - CenPnt.X)
                Dim EndAng As Double = Math.Atan2(PntRes.Value.Y - CenPnt.Y, PntRes.Value.X - CenPnt.X)
                ' * A centre on the left turns counter-clockwise
                If RadVal > 0 Then NewArc = New Arc(CenPnt, RadVal, BegAng, EndAng) Else NewArc = New Arc(CenPnt, -RadVal, EndAng, BegAng)
                IsCcw = RadVal > 0
            Else
                ' Any answer other than a point or Enter ends ARC with no arc drawn. So the Center
                ' option named in the prompt does nothing here, while BricsCAD's ARC can draw from
                ' a centre point and offers other ways to define the arc.
                Exit Sub
            End If
            Using ActTrn As Transaction = ActDoc.Database.TransactionManager.StartTransaction()
                Dim MdlRec As BlockTableRecord = CType(ActTrn.GetObject(ActDoc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                NewArc.SetDatabaseDefaults(ActDoc.Database)
                MdlRec.AppendEntity(NewArc)
                ActTrn.AddNewlyCreatedDBObject(NewArc, True)
                ActTrn.Commit()
            End Using
            ' * The arc ends at the last point given, turning the way it was drawn
            LstSegDbs = ActDoc.Database : LstSegEnd = PntRes.Value
            LstSegDir = Vector3d.ZAxis.CrossProduct(NewArc.Center.GetVectorTo(PntRes.Value)).GetNormal() * If(IsCcw, 1.0, -1.0)
        End Sub

        ' ------------------------------------------------------------------ LISP

        Private Sub CallLisp(LinTxt As String)
            Dim Pos As Integer = 0
            Dim ExpVal As Object
            Try
                ExpVal = ReadExpr(LinTxt, Pos)
            Catch ExcVal As FormatException
                PrintLine("; error: malformed list: " & ExcVal.Message)
                Exit Sub
            End Try
            Dim ExpLst As List(Of Object) = TryCast(ExpVal, List(Of Object))
            If ExpLst Is Nothing OrElse ExpLst.Count = 0 OrElse Not TypeOf ExpLst(0) Is LspSym Then
                PrintLine("; error: bad function")
                Exit Sub
            End If
            Dim FncNam As String = CType(ExpLst(0), LspSym).Name
            Dim FncDef As CmdDef = Nothing
            ' Only names that a loaded plug-in registered with LispFunction can be called here. A
            ' built-in AutoLISP function such as setq is reported as having no function
            ' definition, while BricsCAD's LISP interpreter would run it.
            If Not LspTbl.TryGetValue(FncNam, FncDef) Then
                PrintLine("; error: no function definition: " & FncNam.ToUpperInvariant)
                Exit Sub
            End If
            Dim ArgBuf As ResultBuffer = Nothing
            If ExpLst.Count > 1 Then
                ArgBuf = New ResultBuffer
                For Each ArgVal As Object In ExpLst.Skip(1)
                    AddLispValue(ArgBuf, ArgVal)
                Next
            End If
            Try
                Dim TgtObj As Object = Nothing
                If Not FncDef.Method.IsStatic Then TgtObj = Instance(FncDef.Method.DeclaringType, Application.DocumentManager.MdiActiveDocument)
                Dim ParCnt As Integer = FncDef.Method.GetParameters().Length
                Dim ResVal As Object = FncDef.Method.Invoke(TgtObj, If(ParCnt = 0, Nothing, New Object() {ArgBuf}))
                PrintLine(LispText(ResVal))
            Catch ExcVal As System.Exception
                Dim InnExc As System.Exception = Unwrap(ExcVal)
                PrintLine("; error: " & InnExc.Message)
                TraceError(InnExc)
            End Try
        End Sub

        Private Class LspSym
            Friend Name As String
        End Class

        Private Function ReadExpr(Txt As String, ByRef Pos As Integer) As Object
            Do While Pos < Txt.Length AndAlso Char.IsWhiteSpace(Txt(Pos))
                Pos += 1
            Loop
            If Pos >= Txt.Length Then Throw New FormatException("unexpected end")
            If Txt(Pos) = "("c Then
                Pos += 1
                Dim LstVal As New List(Of Object)
                Do
                    Do While Pos < Txt.Length AndAlso Char.IsWhiteSpace(Txt(Pos))
                        Pos += 1
                    Loop
                    If Pos >= Txt.Length Then Throw New FormatException("missing )")
                    If Txt(Pos) = ")"c Then Pos += 1 : Return LstVal
                    LstVal.Add(ReadExpr(Txt, Pos))
                Loop
            End If
            If Txt(Pos) = """"c Then
                Dim SbdVal As New Text.StringBuilder
                Pos += 1
                Do While Pos < Txt.Length AndAlso Txt(Pos) <> """"c
                    If Txt(Pos) = "\"c AndAlso Pos + 1 < Txt.Length Then Pos += 1
                    SbdVal.Append(Txt(Pos))
                    Pos += 1
                Loop
                Pos += 1
                Return SbdVal.ToString
            End If
            Dim BegPos As Integer = Pos
            Do While Pos < Txt.Length AndAlso Not Char.IsWhiteSpace(Txt(Pos)) AndAlso Txt(Pos) <> ")"c AndAlso Txt(Pos) <> "("c
                Pos += 1
            Loop
            Dim AtmTxt As String = Txt.Substring(BegPos, Pos - BegPos)
            Dim IntVal As Integer
            If Integer.TryParse(AtmTxt, NumberStyles.Integer, CultureInfo.InvariantCulture, IntVal) Then Return IntVal
            Dim DblVal As Double
            If Double.TryParse(AtmTxt, NumberStyles.Float, CultureInfo.InvariantCulture, DblVal) Then Return DblVal
            Return New LspSym With {.Name = AtmTxt}
        End Function

        ''' <summary>
        ''' Arguments are passed as literal values and are never evaluated. A symbol other than nil
        ''' or T arrives as its own name in a Text value. A nested list that is not a 2D or 3D point
        ''' arrives as a ListBegin/ListEnd group. In BricsCAD's LISP, a symbol is evaluated as a
        ''' variable and a nested list is evaluated as a function call before the call is made.
        ''' </summary>
        Private Sub AddLispValue(ArgBuf As ResultBuffer, ArgVal As Object)
            If TypeOf ArgVal Is String Then
                ArgBuf.Add(New TypedValue(LispDataType.Text, ArgVal))
            ElseIf TypeOf ArgVal Is Integer Then
                Dim IntVal As Integer = CInt(ArgVal)
                If IntVal >= Short.MinValue AndAlso IntVal <= Short.MaxValue Then ArgBuf.Add(New TypedValue(LispDataType.Int16, CShort(IntVal))) Else ArgBuf.Add(New TypedValue(LispDataType.Int32, IntVal))
            ElseIf TypeOf ArgVal Is Double Then
                ArgBuf.Add(New TypedValue(LispDataType.Double, ArgVal))
            ElseIf TypeOf ArgVal Is LspSym Then
                Dim SymNam As String = CType(ArgVal, LspSym).Name.ToUpperInvariant
                If SymNam = "NIL" Then
                    ArgBuf.Add(New TypedValue(LispDataType.Nil))
                ElseIf SymNam = "T" Then
                    ArgBuf.Add(New TypedValue(LispDataType.T_atom))
                Else
                    ArgBuf.Add(New TypedValue(LispDataType.Text, CType(ArgVal, LspSym).Name))
                End If
            Else
                Dim LstVal As List(Of Object) = CType(ArgVal, List(Of Object))
                If (LstVal.Count = 2 OrElse LstVal.Count = 3) AndAlso LstVal.All(Function(V) TypeOf V Is Integer OrElse TypeOf V Is Double) Then
                    Dim CrdLst As Double() = LstVal.Select(Function(V) Convert.ToDouble(V, CultureInfo.InvariantCulture)).ToArray()
                    If CrdLst.Length = 2 Then
                        ArgBuf.Add(New TypedValue(LispDataType.Point2d, New Point2d(CrdLst(0), CrdLst(1))))
                    Else
                        ArgBuf.Add(New TypedValue(LispDataType.Point3d, New Point3d(CrdLst(0), CrdLst(1), CrdLst(2))))
                    End If
                Else
                    ArgBuf.Add(New TypedValue(LispDataType.ListBegin))
                    For Each SubVal As Object In LstVal
                        AddLispValue(ArgBuf, SubVal)
                    Next
                    ArgBuf.Add(New TypedValue(LispDataType.ListEnd))
                End If
            End If
        End Sub

        Private Function LispText(ResVal As Object) As String
            If ResVal Is Nothing Then Return "nil"
            If TypeOf ResVal Is ResultBuffer Then
                Dim ValLst As TypedValue() = CType(ResVal, ResultBuffer).AsArray()
                If ValLst.Length = 0 Then Return "nil"
                Dim TxtLst As List(Of String) = ValLst.Select(Function(V) LispAtom(V)).ToList()
                If TxtLst.Count = 1 Then Return TxtLst(0)
                Return ("(" & String.Join(" ", TxtLst) & ")").Replace("( ", "(").Replace(" )", ")")
            End If
            If TypeOf ResVal Is TypedValue Then Return LispAtom(CType(ResVal, TypedValue))
            Return LispAtom(New TypedValue(0, ResVal))
        End Function

        Private Function LispAtom(TypVal As TypedValue) As String
            Select Case TypVal.TypeCode
                Case LispDataType.Nil : Return "nil"
                Case LispDataType.T_atom : Return "T"
                Case LispDataType.ListBegin : Return "("
                Case LispDataType.ListEnd : Return ")"
            End Select
            Dim ObjVal As Object = TypVal.Value
            If ObjVal Is Nothing Then Return "nil"
            If TypeOf ObjVal Is String Then Return """" & CStr(ObjVal).Replace("\", "\\").Replace("""", "\""") & """"
            If TypeOf ObjVal Is Point3d Then
                Dim PntVal As Point3d = CType(ObjVal, Point3d)
                Return "(" & PropWriter.Num(PntVal.X) & " " & PropWriter.Num(PntVal.Y) & " " & PropWriter.Num(PntVal.Z) & ")"
            End If
            If TypeOf ObjVal Is Point2d Then Return "(" & PropWriter.Num(CType(ObjVal, Point2d).X) & " " & PropWriter.Num(CType(ObjVal, Point2d).Y) & ")"
            If TypeOf ObjVal Is ObjectId Then Return "<Entity name: " & CType(ObjVal, ObjectId).Handle.ToString & ">"
            If TypeOf ObjVal Is Boolean Then Return If(CBool(ObjVal), "T", "nil")
            Return PropWriter.ValueText(ObjVal)
        End Function

        ' ------------------------------------------------------------------ points, picks, selections

        ''' <summary>x,y or x,y,z.</summary>
        Friend Function TryPoint(InpTxt As String, ByRef PntVal As Point3d) As Boolean
            Dim PrtLst As String() = InpTxt.Trim.Split(","c)
            If PrtLst.Length < 2 OrElse PrtLst.Length > 3 Then Return False
            Dim CrdLst(2) As Double
            For Idx As Integer = 0 To PrtLst.Length - 1
                If Not Double.TryParse(PrtLst(Idx).Trim, NumberStyles.Float, CultureInfo.InvariantCulture, CrdLst(Idx)) Then Return False
            Next
            PntVal = New Point3d(CrdLst(0), CrdLst(1), CrdLst(2))
            Return True
        End Function

        ''' <summary>Entities of all layouts (model space first), not erased.</summary>
        Friend Function AllSpaceEntities(Dbs As Database) As List(Of ObjectId)
            Dim IdnLst As New List(Of ObjectId)(Dbs.ModelEntities().Select(Function(E) E.ObjectId))
            Dim PprIdn As ObjectId = Dbs.TableEntry(Dbs.BlkTbl, BlockTableRecord.PaperSpace)
            If Not PprIdn.IsNull Then IdnLst.AddRange(CType(Dbs.ObjTbl(PprIdn.Hnd), BlockTableRecord))
            Return IdnLst
        End Function

        Friend Function FilterIds(Dbs As Database, IdnLst As List(Of ObjectId), FltVal As SelectionFilter) As List(Of ObjectId)
            If FltVal Is Nothing Then Return IdnLst
            Return IdnLst.Where(Function(I) FltVal.Matches(CType(Dbs.ObjTbl(I.Hnd), Entity))).ToList()
        End Function

        ''' <summary>
        ''' The pick distance here is 1% of the plan diagonal of the model-space extents, and never
        ''' less than 0.000001. For example, entities spanning 0,0 to 300,400 give a diagonal of 500
        ''' and a tolerance of 5 drawing units. BricsCAD measures its pick box in screen pixels
        ''' (PICKBOX), so there the tolerance depends on the zoom.
        ''' </summary>
        Private Function PickTolerance(Dbs As Database) As Double
            Dim ExtVal As New Extents3d
            For Each EntVal As Entity In Dbs.ModelEntities()
                ExtVal.AddExtents(SafeExtents(EntVal))
            Next
            If ExtVal.IsEmpty Then Return 0.000001
            Dim DiaLen As Double = Math.Sqrt((ExtVal.MaxPoint.X - ExtVal.MinPoint.X) ^ 2 + (ExtVal.MaxPoint.Y - ExtVal.MinPoint.Y) ^ 2)
            Return Math.Max(0.000001, DiaLen * 0.01)
        End Function

        Private Function SafeExtents(EntVal As Entity) As Extents3d
            Try
                Return EntVal.ComputeExtents()
            Catch
                Return New Extents3d
            End Try
        End Function

        ''' <summary>Model space entities within the pick tolerance of a point, nearest first.</summary>
        Friend Function EntitiesNear(Dbs As Database, PntVal As Point3d) As List(Of ObjectId)
            Dim TolVal As Double = PickTolerance(Dbs)
            Return Dbs.ModelEntities().Select(Function(E) New KeyValuePair(Of Entity, Double)(E, SafeDistance(E, PntVal))).
                Where(Function(K) K.Value <= TolVal).OrderBy(Function(K) K.Value).Select(Function(K) K.Key.ObjectId).ToList()
        End Function

        Private Function SafeDistance(EntVal As Entity, PntVal As Point3d) As Double
            Try
                Return EntVal.PlanDistance(PntVal)
            Catch
                Return Double.MaxValue
            End Try
        End Function

        ''' <summary>#HANDLE or a point; Null when nothing is there.</summary>
        Friend Function PickEntity(Dbs As Database, InpTxt As String, ByRef PikPnt As Point3d) As ObjectId
            Dim TrmTxt As String = InpTxt.Trim
            If TrmTxt.StartsWith("#") Then
                Dim HndVal As Long
                ' A handle is read as hexadecimal. A handle that is unknown, erased or not an
                ' entity gives Null. For an entity that is not a curve, the pick point becomes the
                ' centre of its extents, or the origin when the extents are empty.
                If Not Long.TryParse(TrmTxt.Substring(1), NumberStyles.HexNumber, CultureInfo.InvariantCulture, HndVal) Then Return ObjectId.Null
                Dim ObjVal As DBObject = Nothing
                If Not Dbs.ObjTbl.TryGetValue(HndVal, ObjVal) OrElse ObjVal.ErsFlg OrElse Not TypeOf ObjVal Is Entity Then Return ObjectId.Null
                Dim CrvVal As Curve = TryCast(ObjVal, Curve)
                If CrvVal IsNot Nothing Then
                    PikPnt = CrvVal.StartPoint
                Else
                    Dim ExtVal As Extents3d = SafeExtents(CType(ObjVal, Entity))
                    PikPnt = If(ExtVal.IsEmpty, Point3d.Origin, New Point3d((ExtVal.MinPoint.X + ExtVal.MaxPoint.X) / 2, (ExtVal.MinPoint.Y + ExtVal.MaxPoint.Y) / 2, (ExtVal.MinPoint.Z + ExtVal.MaxPoint.Z) / 2))
                End If
                Return ObjVal.ObjectId
            End If
            Dim PntVal As Point3d
            If Not TryPoint(TrmTxt, PntVal) Then Return ObjectId.Null
            PikPnt = PntVal
            Dim NeaLst As List(Of ObjectId) = EntitiesNear(Dbs, PntVal)
            Return If(NeaLst.Count = 0, ObjectId.Null, NeaLst(0))
        End Function

        ''' <summary>The entities one selection line names; Nothing when the line is not valid.</summary>
        Friend Function SelectByInput(Dbs As Database, InpTxt As String, PrvLst As List(Of ObjectId)) As List(Of ObjectId)
            Dim TokLst As String() = InpTxt.Trim.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim ResLst As New List(Of ObjectId)
            Dim Idx As Integer = 0
            Do While Idx < TokLst.Length
                ' * A leading _ marks the English option (_L), as typed in BricsCAD
                Dim TokTxt As String = TokLst(Idx).ToUpperInvariant.TrimStart("_"c)
                Select Case TokTxt
                    Case "ALL"
                        ResLst.AddRange(AllSpaceEntities(Dbs))
                    Case "L", "LAST"
                        Dim MdlLst As List(Of Entity) = Dbs.ModelEntities()
                        If MdlLst.Count > 0 Then ResLst.Add(MdlLst(MdlLst.Count - 1).ObjectId)
                    Case "P", "PREVIOUS"
                        ResLst.AddRange(PrvLst)
                    Case "W", "C", "WINDOW", "CROSSING"
                        Dim PntA As Point3d, PntB As Point3d
                        ' The W and C options here read both corners from the same selection line
                        ' as the keyword. If either corner is missing or not a point, the whole
                        ' line is rejected. BricsCAD asks for the two corners at prompts of their
                        ' own.
                        If Idx + 2 >= TokLst.Length OrElse Not TryPoint(TokLst(Idx + 1), PntA) OrElse Not TryPoint(TokLst(Idx + 2), PntB) Then Return Nothing
                        ResLst.AddRange(WindowSelect(Dbs, PntA, PntB, TokTxt.StartsWith("C")))
                        Idx += 2
                    Case Else
                        Dim PikPnt As Point3d
                        Dim EntIdn As ObjectId = PickEntity(Dbs, TokLst(Idx), PikPnt)
                        If EntIdn.IsNull Then
                            If TokTxt.StartsWith("#") OrElse TryPoint(TokTxt, PikPnt) Then PrintLine("Nothing found at " & TokLst(Idx) & ".") : Exit Select
                            Return Nothing
                        End If
                        ResLst.Add(EntIdn)
                End Select
                Idx += 1
            Loop
            Return ResLst.Distinct().ToList()
        End Function

        ''' <summary>Window (entirely inside) or crossing (inside or crossing the border) selection in plan.</summary>
        Friend Function WindowSelect(Dbs As Database, PntA As Point3d, PntB As Point3d, IsCrs As Boolean) As List(Of ObjectId)
            Dim MinX As Double = Math.Min(PntA.X, PntB.X), MaxX As Double = Math.Max(PntA.X, PntB.X)
            Dim MinY As Double = Math.Min(PntA.Y, PntB.Y), MaxY As Double = Math.Max(PntA.Y, PntB.Y)
            Dim ResLst As New List(Of ObjectId)
            For Each EntVal As Entity In Dbs.ModelEntities()
                Dim ExtVal As Extents3d = SafeExtents(EntVal)
                If ExtVal.IsEmpty Then Continue For
                ' The window test compares only the entity's extents box with the window. Crossing
                ' selection also takes any non-curve entity whose extents overlap the window.
                ' Curves are checked against the window through their sample points. BricsCAD
                ' tests the entity's actual geometry against the window or crossing border.
                Dim IsInn As Boolean = ExtVal.MinPoint.X >= MinX AndAlso ExtVal.MaxPoint.X <= MaxX AndAlso ExtVal.MinPoint.Y >= MinY AndAlso ExtVal.MaxPoint.Y <= MaxY
                If IsInn Then
                    ResLst.Add(EntVal.ObjectId)
                ElseIf IsCrs AndAlso ExtVal.MaxPoint.X >= MinX AndAlso ExtVal.MinPoint.X <= MaxX AndAlso ExtVal.MaxPoint.Y >= MinY AndAlso ExtVal.MinPoint.Y <= MaxY Then
                    If Not TypeOf EntVal Is Curve OrElse CrossesBox(EntVal.SamplePoints(), MinX, MinY, MaxX, MaxY) Then ResLst.Add(EntVal.ObjectId)
                End If
            Next
            Return ResLst
        End Function

        ''' <summary>The model space entities that the fence (an open line through the points) crosses, in plan.</summary>
        Friend Function FenceSelect(Dbs As Database, FncPnt As Point3dCollection) As List(Of ObjectId)
            Dim ResLst As New List(Of ObjectId)
            For Each EntVal As Entity In Dbs.ModelEntities()
                Dim SmpLst As List(Of Point3d) = EntVal.SamplePoints()
                Dim IsHit As Boolean = False
                For FncIdx As Integer = 0 To FncPnt.Count - 2
                    For SmpIdx As Integer = 0 To SmpLst.Count - 2
                        If SegmentsCross(FncPnt(FncIdx), FncPnt(FncIdx + 1), SmpLst(SmpIdx), SmpLst(SmpIdx + 1)) Then IsHit = True : Exit For
                    Next
                    If IsHit Then Exit For
                Next
                If IsHit Then ResLst.Add(EntVal.ObjectId)
            Next
            Return ResLst
        End Function

        ''' <summary>True when two pieces cross or touch in plan.</summary>
        Friend Function SegmentsCross(OneBeg As Point3d, OneEnd As Point3d, TwoBeg As Point3d, TwoEnd As Point3d) As Boolean
            Dim DenVal As Double = (OneEnd.X - OneBeg.X) * (TwoEnd.Y - TwoBeg.Y) - (OneEnd.Y - OneBeg.Y) * (TwoEnd.X - TwoBeg.X)
            If Math.Abs(DenVal) < 0.000000001 Then Return False
            Dim OneFac As Double = ((TwoBeg.X - OneBeg.X) * (TwoEnd.Y - TwoBeg.Y) - (TwoBeg.Y - OneBeg.Y) * (TwoEnd.X - TwoBeg.X)) / DenVal
            Dim TwoFac As Double = ((TwoBeg.X - OneBeg.X) * (OneEnd.Y - OneBeg.Y) - (TwoBeg.Y - OneBeg.Y) * (OneEnd.X - OneBeg.X)) / DenVal
            Return OneFac >= 0 AndAlso OneFac <= 1 AndAlso TwoFac >= 0 AndAlso TwoFac <= 1
        End Function

        Private Function CrossesBox(PntLst As List(Of Point3d), MinX As Double, MinY As Double, MaxX As Double, MaxY As Double) As Boolean
            For Idx As Integer = 0 To PntLst.Count - 1
                Dim PntA As Point3d = PntLst(Idx)
                If PntA.X >= MinX AndAlso PntA.X <= MaxX AndAlso PntA.Y >= MinY AndAlso PntA.Y <= MaxY Then Return True
                If Idx = PntLst.Count - 1 Then Exit For
                Dim PntB As Point3d = PntLst(Idx + 1)
                ' Clip the piece against the box (Liang-Barsky).
                Dim DltX As Double = PntB.X - PntA.X, DltY As Double = PntB.Y - PntA.Y
                Dim TBeg As Double = 0, TEnd As Double = 1, IsOut As Boolean = False
                For Each Edg As Double() In {New Double() {-DltX, PntA.X - MinX}, New Double() {DltX, MaxX - PntA.X}, New Double() {-DltY, PntA.Y - MinY}, New Double() {DltY, MaxY - PntA.Y}}
                    If Edg(0) = 0 Then
                        If Edg(1) < 0 Then IsOut = True
                    Else
                        Dim TVal As Double = Edg(1) / Edg(0)
                        If Edg(0) < 0 Then TBeg = Math.Max(TBeg, TVal) Else TEnd = Math.Min(TEnd, TVal)
                    End If
                Next
                If Not IsOut AndAlso TBeg <= TEnd Then Return True
            Next
            Return False
        End Function

        ' ------------------------------------------------------------------ assembly resolution

        Sub New()
            ' Assemblies that fail to load are looked up by simple name: "Bricscad" maps to this
            ' host's own assembly. Any other name is looked for as .dll and then .exe in each
            ' plug-in folder, in the order the folders were NETLOADed.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly
        End Sub

        Private Function ResolveAssembly(sender As Object, e As ResolveEventArgs) As Assembly
            Dim AsmNam As String = New AssemblyName(e.Name).Name
            If AsmNam = "Bricscad" Then Return GetType(Host).Assembly
            For Each DirNam As String In PlgDir
                For Each ExtTxt As String In {".dll", ".exe"}
                    Dim FilNam As String = Path.Combine(DirNam, AsmNam & ExtTxt)
                    If File.Exists(FilNam) Then Return Assembly.LoadFrom(FilNam)
                Next
            Next
            Return Nothing
        End Function
    End Module

End Namespace
