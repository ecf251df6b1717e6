' Loads the TaltaZa plug-in into BricsCAD, then wires per-document and application events that
' drive its dynamic updates and hover feedback. Initialize registers the DLL for autoloading and
' loads its menu unless running from a bundle folder, hooks events, then runs either the update
' housekeeping or a time-limit check that throws to abort loading. Command, modify and text-size
' events feed the shared AppSupport update list, which CmdEnded passes to AppCommand.ObjectUpdate.
' View changes set a flag and a timestamp that AppIsIdle reads to outline the current paper-space
' window in model space.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports DotNetSupp

''' <summary>
''' The host creates this class once per load, calls Initialize, and calls Terminate at unload;
''' Terminate is also wired to both quit events.
''' </summary>
Public Class AppStartup
    Implements IExtensionApplication

    ''' <summary>
    ''' Set by every ViewChanged and cleared by AppIsIdle after acting, or by DocDestroyed.
    ''' </summary>
    Private VueChg As Boolean = False
    ''' <summary>
    ''' Time of the latest view change, so AppIsIdle acts only once changes have stopped for 2.5
    ''' seconds.
    ''' </summary>
    Private VueTim As Date = Now
    Private QuiCmd As Boolean = False
    Private QuiPrv As ObjectId = ObjectId.Null
    ''' <summary>
    ''' Commands after which CmdEnded never runs ObjectUpdate, even if objects were collected;
    ''' compared in upper case.
    ''' </summary>
    Private InvLst As New List(Of String)({"QSAVE", "TESTGM", "U"})

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        Dim AppPth As String = My.Application.Info.DirectoryPath & "\"

        ' Registration and menu loading are skipped entirely when the DLL runs from a path
        ' containing ".bundle".
        If Not (My.Application.Info.DirectoryPath.Contains(".bundle")) Then
            Dim AppDesr As String
            Dim AppDll As String
            AppDesr = My.Application.Info.Description
            AppDll = AppPth & My.Application.Info.AssemblyName & ".dll"

            Dim AppRegSub As String
            ' Uses the current product's registry root, so each product profile gets its own
            ' TaltaZa entry.
            AppRegSub = ProductKeyFull(ActEdt()) & "\Applications\TaltaZa"
            ' GetValue returns Nothing when the key or value is absent, which marks a first run;
            ' registry value names are case-insensitive, so "DESCRIPTION" written below satisfies
            ' this check later.
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\" & AppRegSub, "Description", Nothing) = Nothing Then
                Dim AppRegKey As RegistryKey
                AppRegKey = Nothing
                AppRegKey = Registry.CurrentUser.CreateSubKey(AppRegSub)
                AppRegKey.SetValue("DESCRIPTION", AppDesr, RegistryValueKind.String)
                AppRegKey.SetValue("LOADER", AppDll, RegistryValueKind.String)
                ' LOADCTRLS 2 and MANAGED 1 are the host's demand-load settings for loading a
                ' managed DLL at startup.
                AppRegKey.SetValue("LOADCTRLS", 2, RegistryValueKind.DWord)
                AppRegKey.SetValue("MANAGED", 1, RegistryValueKind.DWord)
                AppRegKey.Close()
                Dim AppMsg As String = vbCr & "*** TaltaZa Registered for Autoloading ***" & vbCrLf
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(AppMsg)
            Else
                Dim AppRegKey As RegistryKey
                AppRegKey = Registry.CurrentUser.OpenSubKey(AppRegSub, True)
                ' Case-insensitive compare; if the DLL has moved since registration, only LOADER
                ' is rewritten and the other values are kept.
                If Not (AppRegKey.GetValue("LOADER").ToString.ToUpper = AppDll.ToUpper) Then
                    AppRegKey.SetValue("LOADER", AppDll, RegistryValueKind.String)
                    Dim AppMsg As String = vbCr & "*** TaltaZa Autoloading Registration Updated ***" & vbCrLf
                    Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(AppMsg)
                End If
                AppRegKey.Close()
            End If

            Dim CuiExs As Boolean = False
            For Each GrpCui In Application.AcadApplication.MenuGroups
                ' Menu group names are matched without regard to case, and the .cui file is loaded
                ' only when no group matches, so it is never loaded twice.
                If GrpCui.Name.ToUpper = "TaltaZa".ToUpper Then
                    CuiExs = True
                    Exit For
                End If
            Next
            If Not (CuiExs) Then Application.AcadApplication.MenuGroups.Load(AppPth & "TaltaZa" & ".cui")
        End If

        AddHandler Application.DocumentManager.DocumentCreated, AddressOf DocCreated
        AddHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf DocDestroyed
        AddHandler Application.SystemVariableChanged, AddressOf SysVarChanged
        AddHandler Application.BeginQuit, Sub() Terminate()
        AddHandler Application.QuitWillStart, Sub() Terminate()

        AppSupport.AppOvrObj = New RegenOverrule

        ' A drawing already open at load raises no DocumentCreated, so the active one is wired
        ' here by hand.
        AddDocEvents(Application.DocumentManager.MdiActiveDocument)

        Dim AppPltNam As String
        ' Pointer size in bytes times 8 gives 64 in a 64-bit process and 32 in a 32-bit one.
        Dim AppPltBit As Integer = Marshal.SizeOf(GetType(IntPtr)) * 8
        ' Only the major version is shown, formatted with one decimal, so major 3 prints as "3.0".
        AppPltNam = "DS> AlreMex TaltaZa" & " " & My.Application.Info.Version.Major.ToString("0.0")
        EchoString(ActEdt(), AppPltNam & " (" & AppPltBit.ToString & "bit) Loaded.", True)
        SetHelpFile(ActEdt(), "Combined")

        If AppSupport.AppDllUpd Then
            ' Update.msg is shown once and then deleted, so the message appears only on the first
            ' load after an update.
            If IO.File.Exists(AppPth & "Update.msg") Then
                EchoString(ActEdt, IO.File.ReadAllText(AppPth & "Update.msg"), True)
                IO.File.Delete(AppPth & "Update.msg")
            End If
            ' A staged Update.exe.new replaces Update.exe here, at load time.
            If IO.File.Exists(AppPth & "Update.exe.new") Then
                IO.File.Copy(AppPth & "Update.exe.new", AppPth & "Update.exe", True)
                IO.File.Delete(AppPth & "Update.exe.new")
            End If
        Else
            Dim TimExp As Boolean = False
            Dim TmpDat As Date = #12/31/2099#
            ' The day count is computed only when WebDateTime returns True, using the date it
            ' leaves in TmpDat.
            If GenSystem.WebDateTime(TmpDat) Then
                ' Days from that date to a fixed cutoff: 10 days before the cutoff gives 10,
                ' prints "10 Days Remaining" and loading continues.
                Dim TmpDif As Integer = CInt(DateDiff("d", TmpDat, #9/15/2024#))
                If TmpDif > 0 Then
                    EchoString(ActEdt, "DS> Limited Time Eval (" & TmpDif & ") Days Remaining.", True)
                    TimExp = True
                End If
            End If
            ' On or after the cutoff, or when WebDateTime returns False, TimExp stays False and
            ' the throw aborts Initialize.
            If Not (TimExp) Then
                Throw New Teigha.Runtime.Exception(CType(438, ErrorStatus))
            End If
        End If
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate

        If AppSupport.AppDelLst.Count > 0 Then
            ' Deletes every file queued in AppDelLst.
            For Each FilNam As String In AppSupport.AppDelLst
                IO.File.Delete(FilNam)
            Next
        End If

        If AppSupport.AppDllUpd Then
            ' Days since the last update run. With UpdNumDay 7, a last run 8 days ago starts the
            ' updater, and one 6 days ago does not, unless AppChkNow or UpdChkNow (Check on Close) is set.
            Dim TmpDif As Integer = CInt(DateDiff("d", MapDefault.UpdLstDat, Now))
            If AppSupport.AppChkNow OrElse MapDefault.Current.UpdChkNow OrElse TmpDif >= MapDefault.UpdNumDay Then
                ' No updater starts while a process named "Update" is running, and UpdLstDat is
                ' reset only when one is actually started.
                If Process.GetProcessesByName("Update").Length = 0 Then
                    GenUpdate.Start(My.Application.Info, MapDefault.UpdDatSrc, "TaltaZa".ToLower)
                    MapDefault.UpdLstDat = Now
                End If
            End If
        End If
    End Sub

    Private Sub AddDocEvents(ByVal UseDoc As Document)
        ' A document without a database gets no handlers and no warnings.
        If UseDoc.Database Is Nothing Then Exit Sub

        AddHandler UseDoc.CommandWillStart, AddressOf CmdStarted
        AddHandler UseDoc.CommandEnded, AddressOf CmdEnded
        AddHandler UseDoc.ViewChanged, AddressOf ViewChange
        AddHandler UseDoc.Database.ObjectOpenedForModify, AddressOf ObjOpenForMod
        AddHandler UseDoc.Editor.PointMonitor, AddressOf HovCallBack

        If MapDefault.DisDwgWrn Then
            ' INSBASE is read from the active drawing's system variable, while the second message
            ' prints UseDoc's own Insbase.
            Dim IntBas As Point3d = CType(Application.GetSystemVariable("INSBASE"), Point3d)
            If SupExtPoint3d.IsValid(IntBas) Then
                EchoString(ActEdt(), "DS> WARNING: Drawing Base Point has NonZero Values !!!", True)
                EchoString(ActEdt(), "DS> Base Point Value: " & UseDoc.Database.Insbase.ToString, True)
            End If
            Dim IntUnt As Integer = CInt(Application.GetSystemVariable("INSUNITS"))
            ' INSUNITS 1 is inches and 5 is centimeters; any other unit gives no warning.
            If IntUnt.Equals(1) Then
                EchoString(ActEdt(), "DS> WARNING: Drawing Units is set to inches !!!", True)
            ElseIf IntUnt.Equals(5) Then
                EchoString(ActEdt(), "DS> WARNING: Drawing Units is set to centimeters !!!", True)
            End If
        End If
    End Sub

    Private Sub CmdStarted(ByVal sender As Object, ByVal e As CommandEventArgs)

        Select Case e.GlobalCommandName.ToUpper
            ' REGENALL and U clear the transient graphics; the update list is left untouched, and
            ' U is also in InvLst, so no update follows it.
            Case "REGENALL", "U"
                DrawClear(ActEdt)
            Case Else
                ' Every other command clears AppUpdAct and the pending list, so each command
                ' collects only the objects it modifies itself.
                If AppSupport.AppDynUpd Then
                    AppSupport.AppUpdAct = False
                    AppSupport.AppUpdLst.Clear()
                End If
        End Select
    End Sub

    Private Sub CmdEnded(ByVal sender As Object, ByVal e As CommandEventArgs)

        ' For example, MOVE on an object with DSMW_UPDATE xdata adds its id through ObjOpenForMod,
        ' and when MOVE ends this passes the list to ObjectUpdate.
        If AppSupport.AppDynUpd AndAlso
            Not (AppSupport.AppUpdAct) AndAlso
            AppSupport.AppUpdLst.Count > 0 AndAlso
            Not (InvLst.Contains(e.GlobalCommandName.ToUpper)) Then AppCommand.ObjectUpdate(AppSupport.AppUpdLst)

    End Sub

    Private Sub DocCreated(ByVal sender As Object, ByVal e As Bricscad.ApplicationServices.DocumentCollectionEventArgs)
        AddDocEvents(e.Document)
    End Sub

    Private Sub DocDestroyed(ByVal sender As Object, ByVal e As Bricscad.ApplicationServices.DocumentCollectionEventArgs)

        ' Same early exit as AddDocEvents, so removal mirrors adding.
        If e.Document.Database Is Nothing Then Exit Sub
        DrawClear(ActEdt)
        RemoveHandler e.Document.CommandWillStart, AddressOf CmdStarted
        RemoveHandler e.Document.CommandEnded, AddressOf CmdEnded
        RemoveHandler e.Document.Database.ObjectOpenedForModify, AddressOf ObjOpenForMod
        RemoveHandler e.Document.ViewChanged, AddressOf ViewChange
        RemoveHandler e.Document.Editor.PointMonitor, AddressOf HovCallBack
        ' Clears any pending view change so AppIsIdle does not act for the closed drawing.
        VueChg = False
    End Sub

    Private Sub HovCallBack(ByVal sender As Editor, ByVal e As PointMonitorEventArgs)

        ' First part: reports the position of a point-symbol block under the cursor.
        If AppSupport.AppHovPnt Then

            Dim CurFulLst() As FullSubentityPath
            CurFulLst = e.Context.GetPickedEntities()
            If CurFulLst.Length > 0 Then
                Using AcTrn As Transaction = ActEdt.Document.TransactionManager.StartTransaction
                    For CurFulIdx As Integer = 0 To CurFulLst.Length - 1
                        Dim CurFulPth As FullSubentityPath
                        CurFulPth = CurFulLst(CurFulIdx)
                        Dim CurObjId As ObjectId
                        CurObjId = CurFulPth.GetObjectIds()(0)
                        ' Skips the entity reported last, so hovering over the same object does
                        ' not report it again and again.
                        If Not (CurObjId.Equals(AppSupport.AppLstOid)) Then
                            Dim AcEnt As Entity
                            AcEnt = CType(CurObjId.GetObject(OpenMode.ForRead), Entity)
                            Dim HovPnt As Point3d
                            HovPnt = New Point3d
                            If GenStrings.SplitLast(AcEnt.GetType().Name, "") = "BlockReference" Then
                                Dim AcRef As BlockReference
                                AcRef = CType(AcEnt, BlockReference)
                                ' Only blocks named PntSymNam give their position; any other
                                ' entity passes a default Point3d.
                                If AcRef.Name.Equals(MapDefault.PntSymNam) Then HovPnt = AcRef.Position
                            End If
                            ' The first entity for which PumpPntString returns True becomes
                            ' AppLstOid and ends the search.
                            If PumpPntString(ActEdt, HovPnt) Then
                                AppSupport.AppLstOid = CurObjId
                                Exit For
                            End If
                        End If
                    Next
                End Using
            End If
        End If

        ' Second part: shows the surface elevation in the tooltip and outlines the surface
        ' triangle under the cursor.
        If AppSupport.AppHovTri Then

            Dim HovTxt As String = ""
            Dim HovHgt As Double = ActDbs.Textsize
            Dim HovCtr As Point3d = e.Context.RawPoint
            Using AcTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                Dim HovElv As Double = Surfaces.ElevAtPoint(HovCtr, AppSupport.AppHovSur)
                HovTxt = "SimpleTin: " & HovElv.ToString("0.00")
                Dim MapTri As Triangle = Surfaces.GetTriangleAt(HovCtr, AppSupport.AppHovSur)
                If MapTri IsNot Nothing Then
                    ' Item(2) of the triangle is the key for redrawing: graphics are rebuilt only
                    ' when the cursor enters a different triangle.
                    Dim TriCtr As Point3d = MapTri.Item(2)
                    If Not (TriCtr.Equals(AppSupport.AppHovCen)) Then
                        ' Holding Shift keeps earlier drawings, so several triangles can be
                        ' outlined together.
                        If Not (My.Computer.Keyboard.ShiftKeyDown) Then DrawClear(ActEdt)
                        DrawLine(ActEdt, MapTri.PointA, MapTri.PointB, 7)
                        DrawLine(ActEdt, MapTri.PointB, MapTri.PointC, 7)
                        DrawLine(ActEdt, MapTri.PointC, MapTri.PointA, 7)
                        Const MajSeg As Double = 2
                        Dim DrwTri As List(Of Segment) = MapTri.Contours(MajSeg)
                        For Each TriSeg As Segment In DrwTri
                            ' Contours come every 2 units, and every fifth (multiples of 10) is
                            ' labelled: Z 20 gives remainder 0 and a colour-5 labelled line, while
                            ' Z 22 gives 2 and a plain colour-9 line.
                            Dim SegRem As Double = TriSeg.BegPnt.Z Mod (MajSeg * 5)
                            If SegRem.Equals(0) Then
                                Dim SegAng As Double = ExtMath.Azimuth(TriSeg.BegPnt, TriSeg.EndPnt)
                                ' Folds the label direction into 0–180, so 250 becomes 70 and the
                                ' text never reads upside down.
                                If SegAng > 180 Then SegAng -= 180
                                DrawLine(ActEdt, TriSeg.BegPnt, TriSeg.EndPnt, 5)
                                DrawText(ActEdt, TriSeg.MidPnt, TriSeg.BegPnt.Z.ToString("0"), HovHgt * 0.6, GenMath.Azimuth2Math(SegAng), 5)
                            Else
                                DrawLine(ActEdt, TriSeg.BegPnt, TriSeg.EndPnt, 9)
                            End If
                        Next
                        Dim TmpAsp As Double = MapTri.Aspect
                        Dim TmpSlp As Double = MapTri.Slope
                        ' The format's "<" is copied literally, so a slope of -3.46 prints "<3.5",
                        ' turned by the absolute aspect.
                        DrawText(ActEdt, TriCtr, Math.Abs(TmpSlp).ToString("<0.0"), HovHgt, GenMath.Azimuth2Math(Math.Abs(TmpAsp)), 1)
                        AppSupport.AppHovCen = TriCtr
                    End If
                Else
                    ' Off the surface: clears the graphics and resets the key, so re-entering any
                    ' triangle redraws it.
                    DrawClear(ActEdt)
                    AppSupport.AppHovCen = New Point3d
                End If
                AcTrn.Commit()
            End Using

            ' HovTxt is always set above, so the tooltip is appended whenever AppHovTri is on.
            If GenStrings.IsValid(HovTxt) Then e.AppendToolTipText(HovTxt)
        End If

    End Sub

    Private Sub ObjOpenForMod(ByVal o As Object, ByVal e As ObjectEventArgs)

        ' Nothing is collected while AppUpdAct is True, or for erased objects.
        If Not (AppSupport.AppUpdAct) AndAlso
            AppSupport.AppDynUpd AndAlso
            Not (e.DBObject.IsErased) Then

            Dim CurObjIdn As ObjectId = e.DBObject.ObjectId
            ' Objects carrying DSMW_UPDATE xdata are added once each.
            If e.DBObject.GetXDataForApplication("DSMW_UPDATE") IsNot Nothing AndAlso
                Not (AppSupport.AppUpdLst.Contains(CurObjIdn)) Then AppSupport.AppUpdLst.Add(CurObjIdn)

            If e.DBObject.GetXDataForApplication("DSCS_LNKGEOUPD") IsNot Nothing Then
                Using LnkCdeBuf As ResultBuffer = e.DBObject.GetXDataForApplication("DSCS_LNKGEOUPD")
                    For Each LnkTypVal As TypedValue In LnkCdeBuf
                        ' Group code 1005 holds an xdata database handle; each one is turned into
                        ' an ObjectId and added as found.
                        If LnkTypVal.TypeCode = 1005 Then
                            AppSupport.AppUpdLst.Add(ObjMix2Oid(LnkTypVal.Value))
                        End If
                    Next
                End Using
            End If

        End If

    End Sub

    Private Sub SysVarChanged(ByVal sender As Object, ByVal e As SystemVariableChangedEventArgs)

        ' Case-insensitive match; every other system variable is ignored.
        If e.Name.ToUpper = "TEXTSIZE" Then TextSizeChange()

    End Sub

    Private Sub TextSizeChange()

        If AppSupport.AppDynUpd Then
            Dim TxtHgt As Double = ActDbs.Textsize
            Using AcTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                If MapDefault.PntSizUpd Then
                    ' Survey points are rescaled only if at least one exists.
                    Dim PntLst As List(Of SurveyPoint) = Points.GetAll
                    If PntLst.Count > 0 Then Points.SetScale(PntLst, TxtHgt)
                End If
                If MapDefault.LblSizUpd Then
                    Dim FltVal As New List(Of TypedValue)()
                    ' Group code 1001 filters by registered application name, so only entities
                    ' carrying DSMW_UPDATE xdata are selected.
                    FltVal.Add(New TypedValue(1001, "DSMW_UPDATE"))
                    Dim CurFlt As New SelectionFilter(FltVal.ToArray())
                    Dim AcSel As PromptSelectionResult
                    AcSel = ActEdt.SelectAll(New SelectionFilter(FltVal.ToArray))
                    ' Value is Nothing when nothing matched, which skips the relabelling.
                    If AcSel.Value IsNot Nothing Then
                        Dim AceLst As New List(Of ObjectId)(AcSel.Value.GetObjectIds)
                        For Each AceIds As ObjectId In AceLst
                            Using AcEnt As Entity = AceIds.GetObject(OpenMode.ForWrite)
                                Dim ObjXTyp As Array
                                ObjXTyp = AcEnt.GetXDataForApplication("DSMW_UPDATE").AsArray
                                ' Index 0 is the application name entry, so index 1 is the first
                                ' data item, the label kind.
                                Dim ObjStr As String = CStr(CType(ObjXTyp(1), TypedValue).Value)
                                Select Case ObjStr
                                    Case "CLM"
                                        Using AcMtx As MText = AcEnt
                                            AcMtx.TextHeight = TxtHgt
                                        End Using
                                    Case "DD1"
                                        Dim AcBlk As BlockReference
                                        AcBlk = CType(AcEnt, BlockReference)
                                        If AcBlk.AttributeCollection.Count > 0 Then
                                            For Each AtrRfId As ObjectId In AcBlk.AttributeCollection
                                                Dim AcAtr As AttributeReference
                                                AcAtr = CType(AtrRfId.GetObject(OpenMode.ForWrite), AttributeReference)
                                                Dim AtrRot As Double = GenMath.Math2Azimuth(AcAtr.Rotation)
                                                ' The attribute moves by the height difference:
                                                ' changing from 2.5 to 3 gives 0.5, applied at
                                                ' azimuth rotation+270 for TOPLINE and rotation+90
                                                ' for BOTLINE; a smaller new height gives a negative
                                                ' difference.
                                                Dim AtrDif As Double = TxtHgt - AcAtr.Height
                                                If AcAtr.Tag = "TOPLINE" Then
                                                    AcAtr.AlignmentPoint = ExtMath.PntPolar(AcAtr.AlignmentPoint, AtrRot + 270.0, AtrDif, Double.MinValue)
                                                ElseIf AcAtr.Tag = "BOTLINE" Then
                                                    AcAtr.AlignmentPoint = ExtMath.PntPolar(AcAtr.AlignmentPoint, AtrRot + 90.0, AtrDif, Double.MinValue)
                                                End If
                                                AcAtr.Height = ActDbs.Textsize
                                                AcAtr.Dispose()
                                            Next
                                        End If
                                End Select
                            End Using
                        Next
                    End If
                End If
                AcTrn.Commit()
            End Using
            ' Regenerates so the new heights and positions show at once.
            ActEdt.Regen()
        End If

    End Sub

    Private Sub ViewChange(ByVal sender As Object, ByVal e As EventArgs)
        VueChg = True
        ' Each change restarts the 2.5 second wait in AppIsIdle.
        VueTim = Now
    End Sub

    Private Sub AppIsIdle(ByVal sender As Object, ByVal e As EventArgs)
        If VueChg And Not (ActDoc() Is Nothing) Then
            ' Acts only once views have been quiet for over 2.5 seconds: a change at t and an idle
            ' call at t+1 do nothing, and a call at t+3 proceeds.
            If Now.Subtract(VueTim).TotalSeconds > 2.5 Then
                ' TILEMODE 0 means a layout is current; the outline is drawn only when CVPORT is 2
                ' as well.
                If (Application.GetSystemVariable("TILEMODE") = 0) AndAlso (Application.GetSystemVariable("CVPORT") = 2) Then
                    EchoString(ActEdt(), "Paper Space Viewport Changed !!!", True)
                    ' The lock is needed because idle handlers run outside a command, where
                    ' writing to the database requires it.
                    Using AcDocLck As DocumentLock = ActDoc.LockDocument
                        Using AcTrn As Transaction = ActDbs.TransactionManager.StartTransaction
                            Dim AcMs As BlockTableRecord
                            AcMs = ModelSpace(ActDbs, OpenMode.ForWrite)
                            Dim AcVptId As ObjectId
                            AcVptId = ActEdt.ActiveViewportId
                            Dim AcVpt As Viewport
                            AcVpt = CType(AcVptId.GetObject(OpenMode.ForRead), Viewport)
                            Dim AcLay As Layout
                            Dim AcLayNam As String
                            Dim AcLayId As ObjectId
                            Dim LayNdx As Integer
                            Using AcLayMgr As LayoutManager = LayoutManager.Current
                                AcLayNam = AcLayMgr.CurrentLayout
                                AcLayId = AcLayMgr.GetLayoutId(AcLayNam)
                                AcLay = CType(AcLayId.GetObject(OpenMode.ForRead), Layout)
                                LayNdx = 1
                            End Using
                            Using AcVue As ViewTableRecord = ActEdt.GetCurrentView
                                Dim VptPnt As List(Of Point3d)
                                VptPnt = CurrWindow(ActEdt)
                                Dim CurLwp As Polyline
                                ' Adds the current window corners as a closed lightweight polyline
                                ' in model space.
                                CurLwp = AddLwPolyline(AcMs, VptPnt, Nothing)
                                CurLwp.Closed = True
                                Dim VueNdx As Integer = 1
                            End Using
                            AcTrn.Commit()
                        End Using
                    End Using
                End If
                ' Reached once the wait has passed, whether or not an outline was drawn, so each
                ' burst of view changes is handled only once.
                VueChg = False
            End If
        End If
    End Sub

End Class
