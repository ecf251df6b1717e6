''' <summary>
''' Plugs the application into the CAD host's extension lifecycle. Initialize registers the assembly
''' for autoloading, refreshes its partial menu, wires application and document events, installs the
''' regen overrule and runs either the update-message handling or an evaluation-period check.
''' Terminate deletes queued files and may launch the external updater. At runtime, ObjOpenForMod
''' fills AppSupport.AppUpdLst with ids of tagged objects and CmdEnded passes that list to
''' AppCommand.ObjectUpdate. CmdStarted resets the list before each command, and the hover,
''' text-size and view handlers share state through AppSupport and the VueChg/VueTim fields.
''' </summary>
Public Class AppStartup
    Implements Teigha.Runtime.IExtensionApplication

    ''' <summary>
    ''' Set by ViewChange and cleared by AppIsIdle or DocDestroyed, so only one viewport pass runs
    ''' per burst of view changes.
    ''' </summary>
    Private VueChg As Boolean = False 'view change needs update
    ''' <summary>
    ''' AppIsIdle measures the quiet period from this stamp.
    ''' </summary>
    Private VueTim As DateTime = Now 'view change update time
    Private QuiCmd As Boolean = False 'quiescent command needs to be set
    Private QuiPrv As Teigha.DatabaseServices.ObjectId = Teigha.DatabaseServices.ObjectId.Null 'quiescent command preview
    ''' <summary>
    ''' CmdEnded compares the upper-cased global command name against these entries, so they must
    ''' stay upper case.
    ''' </summary>
    Private InvLst As New List(Of String)({"QSAVE", "TESTGM", "U"}) 'list of commands that invalidate pick lists

    Sub Initialize() Implements Teigha.Runtime.IExtensionApplication.Initialize

        ' The trailing backslash lets file names be appended directly, as in the update files and
        ' the menu path below.
        Dim UsrDir As String = My.Application.Info.DirectoryPath & "\"
        Dim BitNum As Integer, AppMsg As String

        'Register Assembly for Autoloading
        If Not My.Application.Info.DirectoryPath.Contains(".bundle") Then
            ' Registration and menu handling are skipped when the assembly runs from a path
            ' containing ".bundle".
            Dim AppDsc As String = My.Application.Info.Description
            Dim AppLoc As String = UsrDir & My.Application.Info.AssemblyName & ".dll"
            ' The key is built under the host product's registry root, which
            ' SupExtEditor.ProductKeyFull returns for the active editor.
            Dim AplKey As String = SupExtEditor.ProductKeyFull(SupExtEditor.ActEdt) & "\Applications\TaltaZa"
            ' A missing Description value is taken to mean the application has never been
            ' registered, so the whole key is created. Otherwise only the loader path is checked.
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\" & AplKey, "Description", Nothing) = Nothing Then
                Dim AppReg As Microsoft.Win32.RegistryKey = Nothing
                AppReg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(AplKey)
                AppReg.SetValue("DESCRIPTION", AppDsc, Microsoft.Win32.RegistryValueKind.String)
                AppReg.SetValue("LOADER", AppLoc, Microsoft.Win32.RegistryValueKind.String)
                AppReg.SetValue("LOADCTRLS", 2, Microsoft.Win32.RegistryValueKind.DWord)
                AppReg.SetValue("MANAGED", 1, Microsoft.Win32.RegistryValueKind.DWord)
                AppMsg = vbCr & "*** TaltaZa Registered for Autoloading ***" & vbCrLf
                IntelliCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(AppMsg)
            Else
                Dim AppReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(AplKey, True)
                ' The comparison ignores case, so a path that differs only in letter case is not
                ' rewritten. A moved assembly gets its LOADER value updated.
                If AppReg.GetValue("LOADER").ToString.ToUpper <> AppLoc.ToUpper Then
                    AppReg.SetValue("LOADER", AppLoc, Microsoft.Win32.RegistryValueKind.String)
                    AppMsg = vbCr & "*** TaltaZa Autoloading Registration Updated ***" & vbCrLf
                    IntelliCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(AppMsg)
                End If
                AppReg.Close()
            End If

            'Menu Check and Update
            Dim MnuSrc As String = My.Application.Info.DirectoryPath
            ' Both menu paths go through NoEndSlash, so a source folder or ROAMABLEROOTPREFIX
            ' value ending in a backslash does not produce a doubled separator.
            Dim MnuBld As String = DotNetSupp.GenStrings.NoEndSlash(MnuSrc) & "\TaltaZa.cuix"
            Dim MnuUsr As String = IntelliCAD.ApplicationServices.Core.Application.GetSystemVariable("ROAMABLEROOTPREFIX")
            Dim MnuCui As String = DotNetSupp.GenStrings.NoEndSlash(MnuUsr) & "\TaltaZa.cuix"
            If System.IO.File.Exists(MnuBld) AndAlso System.IO.File.Exists(MnuCui) Then
                Dim DatBld As DateTime = System.IO.File.GetLastWriteTime(MnuBld)
                Dim DatCui As DateTime = System.IO.File.GetLastWriteTime(MnuCui)
                Dim Resultime As TimeSpan = DatBld.Subtract(DatCui)
                ' Any difference in write time counts, not only whole hours. For example, a
                ' one-second gap gives about 0.00028 hours, which is above zero. The user copy is
                ' then unloaded and deleted, and the line below reloads the shipped file.
                If Math.Abs(Resultime.TotalHours) > 0 Then
                    ' The menu is unloaded before its file is deleted. The load check below then
                    ' finds it absent and loads the copy from the assembly folder.
                    IntelliCAD.ApplicationServices.Application.UnloadPartialMenu("TaltaZa")
                    System.IO.File.Delete(MnuCui)
                End If
            End If
            ' This runs whether or not the copies differed, so a first start with no user copy
            ' also gets the menu loaded.
            If IntelliCAD.ApplicationServices.Core.Application.IsPartialMenuLoaded("TaltaZa") = False Then IntelliCAD.ApplicationServices.Application.LoadPartialMenu(UsrDir & "TaltaZa.cuix")
        End If

        'Add Application Events
        AddHandler IntelliCAD.ApplicationServices.Core.Application.DocumentManager.DocumentCreated, AddressOf DocCreated
        ' DocDestroyed detaches the document-level handlers that AddDocEvents attached, keeping
        ' handlers paired per document.
        AddHandler IntelliCAD.ApplicationServices.Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf DocDestroyed
        ' Only TEXTSIZE changes are acted on, in SysVarChanged.
        AddHandler IntelliCAD.ApplicationServices.Core.Application.SystemVariableChanged, AddressOf SysVarChanged

        'Add Application Object Overrule for Regen
        AppSupport.AppOvrObj = New RegenOverrule

        'Add Document Events (Commands/Object Opened for Modify etc...)
        AddDocEvents(IntelliCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)


        'Get the Bits of the System
        BitNum = System.Runtime.InteropServices.Marshal.SizeOf(GetType(System.IntPtr)) * 8

        'Echo Loaded Message
        Dim AppStr As String = "DS> AlreMex TaltaZa " & My.Application.Info.Version.Major.ToString("0.0")
        ' The major version is formatted with "0.0", so a major version of 3 prints as 3.0.
        SupExtEditor.EchoString(SupExtEditor.ActEdt, AppStr & " (" & BitNum.ToString & "bit) Loaded.", True)
        SupExtEditor.SetHelpFile(SupExtEditor.ActEdt, "Combined")

        'Check for Updating DLL
        If AppSupport.AppDllUpd Then
            If System.IO.File.Exists(UsrDir & "Update.msg") Then
                SupExtEditor.EchoString(SupExtEditor.ActEdt, System.IO.File.ReadAllText(UsrDir & "Update.msg"), True)
                System.IO.File.Delete(UsrDir & "Update.msg")
            End If
            If System.IO.File.Exists(UsrDir & "Update.exe.new") Then
                ' The old executable is deleted before the move because File.Move fails when the
                ' target already exists.
                System.IO.File.Delete(UsrDir & "Update.exe")
                System.IO.File.Move(UsrDir & "Update.exe.new", UsrDir & "Update.exe")
            End If
        Else
            Dim EvlDon As Boolean = False
            ' This starting value is passed to WebDateTime, and the result below depends on
            ' whatever date it holds after that call.
            Dim EvlDat As Date = New Date(2099, 12, 31)
            If DotNetSupp.GenSystem.WebDateTime(EvlDat) = True Then
                Dim CnxDat As Date = New Date(2024, 9, 15)
                ' DateDiff counts days from EvlDat to CnxDat, so the count is positive only while
                ' EvlDat is earlier than CnxDat.
                Dim AddCnt As Integer = CInt(DateDiff("d", EvlDat, CnxDat))
                If AddCnt > 0 Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Limited Time Eval (" & CStr(AddCnt) & ") Days Remaining.", True)
                    EvlDon = True
                End If
            End If
            ' Loading is aborted with a host runtime exception when the web date could not be
            ' obtained or the day count is zero or negative.
            If EvlDon = False Then Throw New Teigha.Runtime.Exception(CType(436, Teigha.Runtime.ErrorStatus))
        End If

    End Sub

    ''' <summary>
    ''' Runs when the host unloads the application, after the document events have done their work.
    ''' </summary>
    Sub Terminate() Implements Teigha.Runtime.IExtensionApplication.Terminate

        'Remove Update Updaters
        If AppSupport.AppDelLst.Count > 0 Then
            ' Each path queued in AppSupport.AppDelLst is deleted here at shutdown.
            For Each EntLoc As String In AppSupport.AppDelLst
                System.IO.File.Delete(EntLoc)
            Next
        End If

        'Update Check Updaters
        If AppSupport.AppDllUpd Then
            ' Whole days since the last recorded check. For example, with UpdNumDay set to 7 and
            ' the last check 8 days ago, 8 >= 7 starts the updater.
            Dim AddCnt As Integer = CInt(DateDiff("d", MapDefault.UpdLstDat, Now()))
            If (AppSupport.AppChkNow OrElse AddCnt >= MapDefault.UpdNumDay) Then
                ' No new updater is started while a process named "Update" is running. The
                ' last-check date is recorded only when one is started.
                If Process.GetProcessesByName("Update").Length = 0 Then
                    DotNetSupp.GenUpdate.Start(My.Application.Info, MapDefault.UpdDatSrc, "TaltaZa".ToLower)
                    MapDefault.UpdLstDat = Now
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called for the active document at startup and for each new document through DocCreated. The
    ''' same handlers serve every document and act on the active editor and database.
    ''' </summary>
    Private Sub AddDocEvents(ByVal UseDoc As IntelliCAD.ApplicationServices.Document)

        ' Documents without a database get no handlers and no warnings.
        If UseDoc.Database Is Nothing = False Then
            AddHandler UseDoc.CommandWillStart, AddressOf CmdStarted
            AddHandler UseDoc.CommandEnded, AddressOf CmdEnded
            AddHandler UseDoc.ViewChanged, AddressOf ViewChange
            AddHandler UseDoc.Database.ObjectOpenedForModify, AddressOf ObjOpenForMod
            AddHandler UseDoc.Editor.PointMonitor, New IntelliCAD.EditorInput.PointMonitorEventHandler(AddressOf HovCallBack)
            If MapDefault.DisDwgWrn = True Then
                Dim BasPnt As Teigha.Geometry.Point3d = CType(IntelliCAD.ApplicationServices.Core.Application.GetSystemVariable("INSBASE"), Teigha.Geometry.Point3d)
                ' The warning is shown when SupExtPoint3d.IsValid accepts INSBASE. The second line
                ' prints the database Insbase value.
                If SupExtPoint3d.IsValid(BasPnt) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> WARNING: Drawing Base Point has NonZero Values !!!", True)
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Base Point Value: " & UseDoc.Database.Insbase.ToString, True)
                End If
                ' INSUNITS values 1 and 5 produce the inches and centimeters warnings. Any other
                ' unit value passes silently.
                Dim LngUnit As Integer = CInt(IntelliCAD.ApplicationServices.Core.Application.GetSystemVariable("INSUNITS"))
                If LngUnit.Equals(1) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> WARNING: Drawing Units is set to inches !!!", True)
                ElseIf LngUnit.Equals(5) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> WARNING: Drawing Units is set to centimeters !!!", True)
                End If
            End If
            ' CGEOCS is set only when the host reports version 11.1 or later. Project.DwgCodeGet
            ' is called inside a transaction on the active database.
            If SupExtEditor.VersionNum(SupExtEditor.ActEdt) >= 11.1 Then
                Using ActTra As Teigha.DatabaseServices.Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                    Dim CodStr As String = Project.DwgCodeGet()
                    IntelliCAD.ApplicationServices.Core.Application.SetSystemVariable("CGEOCS", CodStr)
                    ActTra.Commit()
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' REGENALL and U clear the transient graphics. Every other command starts a fresh collection
    ''' for dynamic updates by clearing AppUpdLst and resetting AppUpdAct.
    ''' </summary>
    Private Sub CmdStarted(ByVal sender As Object, e As IntelliCAD.ApplicationServices.CommandEventArgs)

        Select Case e.GlobalCommandName.ToUpper
            Case "REGENALL", "U"
                SupExtEditor.DrawClear(SupExtEditor.ActEdt)
            Case Else
                If AppSupport.AppDynUpd Then
                    AppSupport.AppUpdAct = False
                    AppSupport.AppUpdLst.Clear()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' AppUpdLst is filled by ObjOpenForMod while the command runs. It is handed to
    ''' AppCommand.ObjectUpdate only when dynamic update is on, no update is active, the list is not
    ''' empty, and the command is not in InvLst.
    ''' </summary>
    Private Sub CmdEnded(ByVal sender As Object, e As IntelliCAD.ApplicationServices.CommandEventArgs)

        If AppSupport.AppDynUpd = True Then
            If AppSupport.AppUpdAct = False Then
                If AppSupport.AppUpdLst.Count > 0 Then
                    If InvLst.Contains(e.GlobalCommandName.ToUpper) = False Then
                        ' AppUpdLst itself is passed, so anything ObjectUpdate does to the list is
                        ' seen by the next command.
                        AppCommand.ObjectUpdate(AppSupport.AppUpdLst)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each newly created document gets the same per-document handlers that Initialize attached to
    ''' the active one.
    ''' </summary>
    Private Sub DocCreated(ByVal sender As Object, e As IntelliCAD.ApplicationServices.DocumentCollectionEventArgs)

        AddDocEvents(e.Document)

    End Sub

    Private Sub DocDestroyed(ByVal sender As Object, e As IntelliCAD.ApplicationServices.DocumentCollectionEventArgs)

        If e.Document.Database Is Nothing = False Then
            ' Transient graphics are cleared on the active editor, and VueChg is reset so a view
            ' change pending from the closing document is not processed later.
            SupExtEditor.DrawClear(SupExtEditor.ActEdt)
            RemoveHandler e.Document.CommandWillStart, AddressOf CmdStarted
            RemoveHandler e.Document.CommandEnded, AddressOf CmdEnded
            RemoveHandler e.Document.Database.ObjectOpenedForModify, AddressOf ObjOpenForMod
            RemoveHandler e.Document.ViewChanged, AddressOf ViewChange
            VueChg = False
        End If

    End Sub

    ''' <summary>
    ''' Serves two independent hover modes. With AppHovPnt, it reports the position of a
    ''' point-symbol block under the cursor. With AppHovTri, it shows the simple-TIN elevation in
    ''' the tooltip and draws the surface triangle under the cursor with its contours and slope.
    ''' </summary>
    Private Sub HovCallBack(ByVal sender As IntelliCAD.EditorInput.Editor, e As IntelliCAD.EditorInput.PointMonitorEventArgs)

        If AppSupport.AppHovPnt Then
            ' Picked entities are walked in order. The first one that differs from AppLstOid is
            ' handled, so hovering over the same entity again does nothing.
            Dim SlcSub() As Teigha.DatabaseServices.FullSubentityPath = e.Context.GetPickedEntities
            If SlcSub.Length > 0 Then
                Using SlcTra = SupExtEditor.ActEdt.Document.TransactionManager.StartTransaction
                    For I As Integer = 0 To SlcSub.Length - 1
                        Dim SubPth As Teigha.DatabaseServices.FullSubentityPath = SlcSub(I)
                        ' The first id in each subentity path is used as the picked entity.
                        Dim SlcOid As Teigha.DatabaseServices.ObjectId() = SubPth.GetObjectIds
                        Dim SlcEnt As Teigha.DatabaseServices.ObjectId = SlcOid(0)
                        If SlcEnt.Equals(AppSupport.AppLstOid) = False Then
                            Dim EntObj As Teigha.DatabaseServices.Entity = SlcEnt.GetObject(Teigha.DatabaseServices.OpenMode.ForRead)
                            ' EntLoc stays at the default point unless the entity is a block
                            ' reference named MapDefault.PntSymNam, in which case it takes the
                            ' block position.
                            Dim EntLoc As New Teigha.Geometry.Point3d
                            If DotNetSupp.GenStrings.SplitLast(EntObj.GetType.Name, "") = "BlockReference" Then
                                Dim SlcBlk As Teigha.DatabaseServices.BlockReference = EntObj
                                If SlcBlk.Name.Equals(MapDefault.PntSymNam) Then EntLoc = SlcBlk.Position
                            End If
                            ' AppLstOid is updated only when PumpPntString returns True, and the
                            ' loop then stops at that entity.
                            If SupExtEditor.PumpPntString(SupExtEditor.ActEdt, EntLoc) Then
                                AppSupport.AppLstOid = SlcEnt
                                Exit For
                            End If
                        End If
                    Next
                End Using
            End If
        End If
        If AppSupport.AppHovTri Then
            Dim HovStr As String = ""
            ' The database TEXTSIZE scales the contour labels (60%) and the slope label (100%).
            Dim TxtSiz As Double = SupExtDatabase.ActDbs.Textsize
            Dim CurPnt As Teigha.Geometry.Point3d = e.Context.RawPoint
            Using SlcTra = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                ' The elevation text is built whenever AppHovTri is on, even when no triangle is
                ' found below, so the tooltip still shows it.
                Dim TinElv As Double = Surfaces.ElevAtPoint(CurPnt, AppSupport.AppHovSur)
                HovStr = "SimpleTin: " & TinElv.ToString("0.00")
                Dim TriSmp As Triangle = Surfaces.GetTriangleAt(CurPnt, AppSupport.AppHovSur)
                If TriSmp Is Nothing = False Then
                    ' The point returned by Item(2) labels the slope and is cached in AppHovCen,
                    ' so redrawing happens only when the cursor moves onto a different triangle.
                    Dim CenPnt As Teigha.Geometry.Point3d = TriSmp.Item(2)
                    If CenPnt.Equals(AppSupport.AppHovCen) = False Then
                        ' Holding Shift keeps the earlier triangles on screen, so several can be
                        ' compared.
                        If My.Computer.Keyboard.ShiftKeyDown = False Then SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                        SupExtEditor.DrawLine(SupExtEditor.ActEdt, TriSmp.PointA, TriSmp.PointB, 7)
                        SupExtEditor.DrawLine(SupExtEditor.ActEdt, TriSmp.PointB, TriSmp.PointC, 7)
                        SupExtEditor.DrawLine(SupExtEditor.ActEdt, TriSmp.PointC, TriSmp.PointA, 7)
                        Dim ConSeg As List(Of Segment) = TriSmp.Contours(2)
                        For Each ConPrt As Segment In ConSeg
                            ' Contours whose start elevation is a multiple of 10 are drawn in
                            ' color 5 with a rounded label. All others are drawn in color 9. For
                            ' example, Z = 120 gives 0 and is labelled, while Z = 123 or 120.5
                            ' gives a nonzero remainder.
                            Dim CurInt As Double = ConPrt.BegPnt.Z Mod 10
                            If CurInt.Equals(0) Then
                                Dim CntAng As Double = ExtMath.Azimuth(ConPrt.BegPnt, ConPrt.EndPnt)
                                ' Folding azimuths above 180 back by 180 keeps labels from reading
                                ' upside down. For example, 250 becomes 70.
                                If CntAng > 180 Then CntAng -= 180
                                SupExtEditor.DrawLine(SupExtEditor.ActEdt, ConPrt.BegPnt, ConPrt.EndPnt, 5)
                                SupExtEditor.DrawText(SupExtEditor.ActEdt, ConPrt.MidPnt, ConPrt.BegPnt.Z.ToString("0"),
                                                      TxtSiz * 0.6, DotNetSupp.GenMath.Azimuth2Math(CntAng), 5)
                            Else
                                SupExtEditor.DrawLine(SupExtEditor.ActEdt, ConPrt.BegPnt, ConPrt.EndPnt, 9)
                            End If
                        Next
                        Dim SmpAsp As Double = TriSmp.Aspect
                        Dim SmpSlp As Double = TriSmp.Slope
                        ' The "<" in the format string is copied literally, so a slope of -12.345
                        ' displays as "<12.3". Text rotation follows the absolute aspect converted
                        ' from azimuth to math angle.
                        SupExtEditor.DrawText(SupExtEditor.ActEdt, CenPnt, Math.Abs(SmpSlp).ToString("<0.0"), TxtSiz, DotNetSupp.GenMath.Azimuth2Math(Math.Abs(SmpAsp)), 1)
                        AppSupport.AppHovCen = CenPnt
                    End If
                Else
                    ' Leaving the surface clears the graphics and resets AppHovCen, so the next
                    ' triangle found is always drawn.
                    SupExtEditor.DrawClear(SupExtEditor.ActEdt)
                    AppSupport.AppHovCen = Nothing
                End If
                SlcTra.Commit()
            End Using
            If DotNetSupp.GenStrings.IsValid(HovStr) Then e.AppendToolTipText(HovStr)
        End If

    End Sub

    ''' <summary>
    ''' Runs for each object opened for write while dynamic update is on and no update is active. It
    ''' collects ids that CmdEnded will pass to AppCommand.ObjectUpdate.
    ''' </summary>
    Private Sub ObjOpenForMod(ByVal o As Object, e As Teigha.DatabaseServices.ObjectEventArgs)

        If AppSupport.AppUpdAct = False Then
            If AppSupport.AppDynUpd = True Then
                If e.DBObject.IsErased = False Then
                    Dim EntOid As Teigha.DatabaseServices.ObjectId = e.DBObject.ObjectId
                    If e.DBObject.GetXDataForApplication("DSMW_UPDATE") Is Nothing = False Then
                        ' Objects carrying DSMW_UPDATE xdata are added once each.
                        If AppSupport.AppUpdLst.Contains(EntOid) = False Then AppSupport.AppUpdLst.Add(EntOid)
                    End If
                    If e.DBObject.GetXDataForApplication("DSCS_LNKGEOUPD") Is Nothing = False Then
                        Using UpdLnk As Teigha.DatabaseServices.ResultBuffer = e.DBObject.GetXDataForApplication("DSCS_LNKGEOUPD")
                            For Each ValLnk As Teigha.DatabaseServices.TypedValue In UpdLnk
                                ' Only values with type code 1005 in the DSCS_LNKGEOUPD xdata are
                                ' converted with ObjMix2Oid. These linked ids are added without a
                                ' duplicate check, so the same id can appear more than once.
                                If ValLnk.TypeCode = 1005 Then AppSupport.AppUpdLst.Add(SupExtObjectId.ObjMix2Oid(ValLnk.Value))
                            Next
                        End Using
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub SysVarChanged(ByVal sender As Object, e As IntelliCAD.ApplicationServices.SystemVariableChangedEventArgs)

        If e.Name.ToUpper = "TEXTSIZE" Then TextSizeChange()

    End Sub

    ''' <summary>
    ''' Reacts to a TEXTSIZE change when dynamic update is on. It rescales survey points and, when
    ''' enabled, the text of DSMW_UPDATE-tagged labels, all in one transaction, followed by a regen
    ''' so the new sizes show.
    ''' </summary>
    Private Sub TextSizeChange()

        If AppSupport.AppDynUpd Then
            Dim TxtSiz As Double = SupExtDatabase.ActDbs.Textsize
            Using DB As Teigha.DatabaseServices.Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
                If MapDefault.PntSizUpd Then
                    Dim CurCol As List(Of SurveyPoint) = Points.GetAll()
                    If CurCol.Count > 0 Then Points.SetScale(CurCol, TxtSiz)
                End If
                If MapDefault.LblSizUpd Then
                    Dim AppFlt As New List(Of Teigha.DatabaseServices.TypedValue)
                    AppFlt.Add(New Teigha.DatabaseServices.TypedValue(1001, "DSMW_UPDATE"))
                    Dim TypFlt As New IntelliCAD.EditorInput.SelectionFilter(AppFlt.ToArray)
                    ' The filter matches on the xdata application name, so only entities carrying
                    ' DSMW_UPDATE are returned.
                    Dim SSPrompt As IntelliCAD.EditorInput.PromptSelectionResult = SupExtEditor.ActEdt.SelectAll(New IntelliCAD.EditorInput.SelectionFilter(AppFlt.ToArray))
                    If SSPrompt.Value Is Nothing = False Then
                        Dim EntLst As New List(Of Teigha.DatabaseServices.ObjectId)(SSPrompt.Value.GetObjectIds)
                        For Each EntOid As Teigha.DatabaseServices.ObjectId In EntLst
                            Dim EntObj As Teigha.DatabaseServices.Entity = EntOid.GetObject(Teigha.DatabaseServices.OpenMode.ForWrite)
                            Using EntObj
                                Dim EntVal As Array = EntObj.GetXDataForApplication("DSMW_UPDATE").AsArray
                                ' The second xdata item (index 1) holds the label kind. "CLM" is
                                ' handled as MText and "DD1" as a block with attributes. Other
                                ' kinds are left untouched.
                                Dim ValStr As String = CType(EntVal(1), Teigha.DatabaseServices.TypedValue).Value
                                Select Case ValStr
                                    Case "CLM"
                                        Dim EntMtx As Teigha.DatabaseServices.MText = EntObj
                                        Using EntMtx
                                            EntMtx.TextHeight = TxtSiz
                                        End Using
                                    Case "DD1"
                                        Dim EntBlk As Teigha.DatabaseServices.BlockReference = EntObj
                                        If EntBlk.AttributeCollection.Count > 0 Then
                                            For Each AttRef As Teigha.DatabaseServices.ObjectId In EntBlk.AttributeCollection
                                                Dim EnaSet As Teigha.DatabaseServices.AttributeReference = AttRef.GetObject(Teigha.DatabaseServices.OpenMode.ForWrite)
                                                Dim AttAng As Double = DotNetSupp.GenMath.Math2Azimuth(EnaSet.Rotation)
                                                ' The height change is the offset. For example, a
                                                ' new size of 3 on attributes 2 high gives 1.
                                                ' TOPLINE moves 1 toward the attribute angle plus
                                                ' 270 and BOTLINE 1 toward plus 90, so the two lines
                                                ' move in opposite directions and keep their spacing
                                                ' relative to the new height.
                                                Dim AdjOff As Double = TxtSiz - EnaSet.Height
                                                If EnaSet.Tag = "TOPLINE" Then
                                                    EnaSet.AlignmentPoint = ExtMath.PntPolar(EnaSet.AlignmentPoint, AttAng + 270, AdjOff, Double.MinValue)
                                                ElseIf EnaSet.Tag = "BOTLINE" Then
                                                    EnaSet.AlignmentPoint = ExtMath.PntPolar(EnaSet.AlignmentPoint, AttAng + 90, AdjOff, Double.MinValue)
                                                End If
                                                ' TEXTSIZE is read again here, which gives the same
                                                ' value as TxtSiz inside this handler.
                                                EnaSet.Height = SupExtDatabase.ActDbs.Textsize
                                                EnaSet.Dispose()
                                            Next
                                        End If
                                End Select
                            End Using
                        Next
                    End If
                End If
                DB.Commit()
            End Using
            SupExtEditor.ActEdt.Regen()
        End If

    End Sub

    ''' <summary>
    ''' Rewrites the elevation attributes of every survey point to the block Z, using the editor's
    ''' decimal count. For example, 2 decimals give format "F2", so Z = 12.3456 becomes "12.35".
    ''' </summary>
    Private Sub PrecisionChange()

        Dim DecStr As String = "F" & SupExtEditor.Decimals(SupExtEditor.ActEdt).ToString
        Dim ElvTag As String = MapDefault.PntAttElv
        ' MapDefault.PntAttElv is a comma-separated tag list. Tags are compared upper-cased, so
        ' list entries must be upper case to match.
        Dim AttLst() As String = ElvTag.Split(CChar(","))
        Dim ValCol As New List(Of String)(AttLst)
        Using AppTra As Teigha.DatabaseServices.Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim PntCol As List(Of SurveyPoint) = Points.GetAll()
            If PntCol.Count > 0 Then
                For Each PntSet As SurveyPoint In PntCol
                    Dim EntBlk As Teigha.DatabaseServices.BlockReference = PntSet.ObjectId.GetObject(Teigha.DatabaseServices.OpenMode.ForRead)
                    If EntBlk.AttributeCollection.Count > 0 Then
                        For Each AttOid As Teigha.DatabaseServices.ObjectId In EntBlk.AttributeCollection
                            Dim EnaSet As Teigha.DatabaseServices.AttributeReference = AttOid.GetObject(Teigha.DatabaseServices.OpenMode.ForWrite)
                            If ValCol.Contains(EnaSet.Tag.ToUpper) Then EnaSet.TextString = EntBlk.Position.Z.ToString(DecStr)
                        Next
                    End If
                Next
            End If
            AppTra.Commit()
        End Using
        SupExtEditor.ActEdt.Regen()

    End Sub

    ''' <summary>
    ''' Only records the change. The work is deferred to AppIsIdle so that a run of pan or zoom
    ''' events is handled once.
    ''' </summary>
    Private Sub ViewChange(sender As Object, e As EventArgs)
        VueChg = True
        VueTim = Now
    End Sub

    ''' <summary>
    ''' When the last view change is more than 2.5 seconds old and the active viewport has CVPORT 2
    ''' in a paper-space layout, it adds a closed polyline of the current view window to model
    ''' space. For example, a change stamped 3 seconds ago qualifies, while one stamped 1 second ago
    ''' waits for a later idle call.
    ''' </summary>
    Private Sub AppIsIdle(ByVal sender As Object, ByVal e As EventArgs)

        If VueChg And SupExtEditor.ActDoc Is Nothing = False Then
            Dim Ellapse As Date = Now
            If Ellapse.Subtract(VueTim).TotalSeconds > 2.5 Then
                If IntelliCAD.ApplicationServices.Core.Application.GetSystemVariable("TILEMODE") = 0 AndAlso IntelliCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT") = 2 Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "Paper Space Viewport Changed !!!", True)
                    ' The document is locked because the polyline is written to model space from
                    ' an idle callback rather than from a command.
                    Using AppLck As IntelliCAD.ApplicationServices.DocumentLock = SupExtEditor.ActDoc.LockDocument()
                        Using AppTra As Teigha.DatabaseServices.Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
                            Dim DrwMst As Teigha.DatabaseServices.BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, Teigha.DatabaseServices.OpenMode.ForWrite)
                            Dim VprOid As Teigha.DatabaseServices.ObjectId = SupExtEditor.ActEdt.ActiveViewportId
                            Dim ActVpr As Teigha.DatabaseServices.Viewport = VprOid.GetObject(Teigha.DatabaseServices.OpenMode.ForRead)
                            Using LayMng As Teigha.DatabaseServices.LayoutManager = Teigha.DatabaseServices.LayoutManager.Current
                                Dim ActNam As String = LayMng.CurrentLayout
                                Dim EntOid As Teigha.DatabaseServices.ObjectId = LayMng.GetLayoutId(ActNam)
                                Dim DrwSht As Teigha.DatabaseServices.Layout = EntOid.GetObject(Teigha.DatabaseServices.OpenMode.ForRead)
                            End Using
                            Using ActVue As Teigha.DatabaseServices.ViewTableRecord = SupExtEditor.ActEdt.GetCurrentView
                                Dim VueWnd As List(Of Teigha.Geometry.Point3d) = SupExtEditor.CurrWindow(SupExtEditor.ActEdt)
                                Dim SldWnd As Teigha.DatabaseServices.Polyline = SupExtBlockRec.AddLwPolyline(DrwMst, VueWnd, Nothing)
                                SldWnd.Closed = True
                            End Using
                            AppTra.Commit()
                        End Using
                    End Using
                End If
                ' The flag is cleared once the quiet period has passed, even when the viewport
                ' test fails, so each burst of view changes is checked only once.
                VueChg = False
            End If
        End If

    End Sub

End Class
