' Integrates the TaltaZa extension into AutoCAD's startup and shutdown and into per-document
' events. Initialize registers autoloading and the menu, hooks the handlers, loads MPolygon
' support and then either finishes pending updates or enforces the evaluation check. Terminate
' cleans up files and may launch the updater. Command, modify and text-size events share the
' queued-object list AppUpdLst and the AppUpdAct flag with the update code, so objects modified
' during a command are refreshed once that command ends. Pointer hover draws transient point,
' triangle and contour feedback, and the drawing is cleared again when commands or documents reset
' it.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Microsoft.Win32
Imports DotNetSupp

Public Class AppStartup
    Implements IExtensionApplication

#Region "Data Members"
    ''' <summary>
    ''' Set by ViewChange and cleared only by AppIsIdle or DocDestroyed; VueTim holds the time of
    ''' the latest view change, so the idle check runs only after 2.5 seconds without further
    ''' changes.
    ''' </summary>
    Private VueChg As Boolean = False  'used to throttle viewport changes in paper space
    Private VueTim As Date = Now
    Private QuiCmd As Boolean = False
    Private QuiPrv As ObjectId = ObjectId.Null
    ''' <summary>
    ''' Commands after whose end the queued dynamic-update objects are not passed to ObjectUpdate.
    ''' </summary>
    Private InvLst As New List(Of String)({"QSAVE", "TESTGM", "U"})
#End Region

#Region "Interface Implementations"
    Public Sub Initialize() Implements IExtensionApplication.Initialize

        ' Register TaltaZa auto-load args...
        Dim AppPth = My.Application.Info.DirectoryPath & "\"
        ' Registry registration and menu loading run only when the assembly folder path does not
        ' contain ".bundle".
        If Not My.Application.Info.DirectoryPath.Contains(".bundle") Then
            Dim AppDsc = My.Application.Info.Description
            Dim AppDll = AppPth & My.Application.Info.AssemblyName & ".dll"
            Dim AppKey = ProductKeyFull(ActEdt) & "\Applications\TaltaZa"
            ' The key is created only when it has no Description value yet; otherwise only LOADER
            ' is kept in step with the current DLL location.
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\" & AppKey, "Description", Nothing) = Nothing Then
                Dim AppReg As RegistryKey = Nothing
                AppReg = Registry.CurrentUser.CreateSubKey(AppKey)
                AppReg.SetValue("DESCRIPTION", AppDsc, RegistryValueKind.String)
                AppReg.SetValue("LOADER", AppDll, RegistryValueKind.String)
                ' AutoCAD demand-load flags: LOADCTRLS 2 loads the module at startup, and MANAGED
                ' 1 marks it as a .NET assembly.
                AppReg.SetValue("LOADCTRLS", 2, RegistryValueKind.DWord)
                AppReg.SetValue("MANAGED", 1, RegistryValueKind.DWord)
                AppReg.Close()
                Dim Msg = vbCr & "*** TaltaZa Registered for Autoloading ***" & vbCrLf
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Msg)
            Else ' Update the assembly load path in the registration key if it has changed...
                Dim AppReg = Registry.CurrentUser.OpenSubKey(AppKey, True)
                ' The comparison ignores case, so a path that differs only in letter case is not
                ' rewritten.
                If AppReg.GetValue("LOADER").ToString.ToUpper <> AppDll.ToUpper Then
                    AppReg.SetValue("LOADER", AppDll, RegistryValueKind.String)
                    Dim Msg = vbCr & "*** TaltaZa Autoloading Registration Updated ***" & vbCrLf
                    Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Msg)
                End If
                AppReg.Close()
            End If

            ' Determine if the TaltaZa PartialCUIx is already loaded...
            Dim IsLoad As Boolean = False
            ' Menu group names are compared in upper case, so the partial CUIx is loaded only if
            ' no group named TaltaZa in any casing exists.
            For Each Elem In Application.AcadApplication.MenuGroups
                If Elem.Name.ToUpper = "TaltaZa".ToUpper Then
                    IsLoad = True
                    Exit For
                End If
            Next

            ' Load the TaltaZa PartialCUIx...
            If Not IsLoad Then Application.LoadPartialMenu(AppPth & "TaltaZa.cuix")

        End If

        ' Register Event Handlers for TaltaZa Commands...
        AddHandler Application.DocumentManager.DocumentCreated, AddressOf DocCreated
        ' DocumentCreated covers only documents opened later; the document already active at load
        ' time is hooked separately by the AddDocEvents call below.
        AddHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf DocDestroyed
        AddHandler Application.SystemVariableChanged, AddressOf SysVarChanged

        ' Initialize the Graphics Overrule...
        AppSupport.AppOvrObj = New RegenOverrule

        ' Load the AutoCAD MPolygonObj Library...
        EchoString(ActEdt, "DS> Loading MPolygon Support for AutoCAD ... ", False)
        ' The module name carries the host's major version, for example major version 24 gives
        ' "AcMPolygonObj24.dbx".
        Dim ResNam As String = "AcMPolygonObj" & Application.Version.Major & ".dbx"
        SystemObjects.DynamicLinker.LoadModule(ResNam, False, False)
        EchoString(ActEdt, "DS> Loading MPolygon Support for AutoCAD ... Done", True)

        ' Set Global Variables...
        AppSupport.AppUseBlu = VersionNum(ActEdt) >= 23.1

        ' Register and Initialize the Document Events for the Active Editor...
        AddDocEvents(Application.DocumentManager.MdiActiveDocument)

        ' Determine the AutoCAD version information to display...
        Dim ArcBit As Integer = Marshal.SizeOf(GetType(IntPtr)) * 8
        ' The major version is an integer, so the "0.0" format shows a major version of 3 as
        ' "3.0".
        Dim LogStr As String = "DS> AlreMex TaltaZa " & My.Application.Info.Version.Major.ToString("0.0")

        ' Display the Loading Successful Message, with Platform and Version Info...
        EchoString(ActEdt, LogStr & " (" & ArcBit.ToString & "bit) " & "Loaded.", True)

        ' Set Help File...
        SetHelpFile(ActEdt, "Combined")

        ' This section checks the update system variable, and if it is set to no, the app
        ' runs in 'Eval Mode' until a fixed expiry date, then throws an exception and
        ' prevents the app from loading...
        If AppDllUpd Then ' if you assume a Standard NETLOAD runtime initialize...
            If File.Exists(AppPth & "Update.msg") Then
                ' The message is shown once, because the file is deleted right after it is read.
                EchoString(ActEdt, File.ReadAllText(AppPth & "Update.msg"), True)
                File.Delete(AppPth & "Update.msg")
            End If
            If File.Exists(AppPth & "Update.exe.new") Then
                ' File.Move fails when the target exists, so the old Update.exe is deleted before
                ' the new file is renamed into place.
                If File.Exists(AppPth & "Update.exe") Then File.Delete(AppPth & "Update.exe")
                File.Move(AppPth & "Update.exe.new", AppPth & "Update.exe")
            End If
        Else  ' assume the DLL auto-load bundle Demo/Trial option is being used...
            Dim DemFlg As Boolean = False
            Dim DateVal As Date = #12/31/2099#
            ' DayCnt is computed only when WebDateTime returns True; if it returns False, DemFlg
            ' stays False and loading is refused.
            If GenSystem.WebDateTime(DateVal) Then
                Dim DayCnt As Integer = DateDiff("d", DateVal, #9/15/2024#)  ' Trial Timer
                ' A count of zero or less, meaning the fixed date has been reached or passed,
                ' leaves DemFlg False.
                If DayCnt > 0 Then
                    EchoString(ActEdt, "DS> Limited Time Eval (" & DayCnt & ") Days Remaining.", True)
                    DemFlg = True
                End If
            End If
            ' This throw happens after the event handlers and the active document's events are
            ' already hooked.
            If Not DemFlg Then Throw New Autodesk.AutoCAD.Runtime.Exception(CType(503, ErrorStatus))
        End If

    End Sub
    Public Sub Terminate() Implements IExtensionApplication.Terminate

        ' Cleanup old updates after restart...
        If AppDelLst.Count > 0 Then
            ' Each path collected in AppDelLst is deleted at shutdown, and a failing delete throws
            ' out of Terminate.
            For Each FilNam In AppDelLst
                File.Delete(FilNam)
            Next
        End If

        ' Check if the DotNetUpdate interval was exceeded and start Update...
        If AppDllUpd Then 'check the NetLoad option...
            ' Whole days since the last updater start; for example a last date 10 days ago with
            ' UpdNumDay 7 starts the updater, and AppChkNow forces a start regardless of age.
            Dim UpdDayCnt As Integer = DateDiff("d", MapDefault.UpdLstDat, Now)
            If AppChkNow OrElse UpdDayCnt >= MapDefault.UpdNumDay Then
                ' The updater is launched only if no process named "Update" is running; UpdLstDat
                ' is reset to now, so the interval starts counting again.
                If Process.GetProcessesByName("Update").Length = 0 Then
                    GenUpdate.Start(My.Application.Info, MapDefault.UpdDatSrc, "TaltaZa".ToLower)
                    MapDefault.UpdLstDat = Now
                End If
            End If
        End If

    End Sub
#End Region

#Region "Event Handlers"
    Private Sub AddDocEvents(UseDoc As Document)

        ' Documents without a database get no handlers and no warnings; DocDestroyed applies the
        ' same test before unhooking.
        If UseDoc.Database Is Nothing Then Exit Sub
        AddHandler UseDoc.CommandWillStart, AddressOf CmdStarted
        AddHandler UseDoc.CommandEnded, AddressOf CmdEnded
        AddHandler UseDoc.ViewChanged, AddressOf ViewChange
        AddHandler UseDoc.Database.ObjectOpenedForModify, AddressOf ObjOpenForMod
        AddHandler UseDoc.Editor.PointMonitor, AddressOf HovCallBack

        ' on app load: warn about drawing base point and units...
        If MapDefault.DisDwgWrn Then ' check for ignoring settings...
            ' The base-point warning is printed whenever IsValid accepts the INSBASE point.
            Dim BasPnt As Point3d = Application.GetSystemVariable("INSBASE")
            If IsValid(BasPnt) Then
                EchoString(ActEdt, "DS> WARNING: Drawing Base Point has NonZero Values !!!", True)
                EchoString(ActEdt, "DS> Base Point Value: " & UseDoc.Database.Insbase.ToString, True)
            End If
            Dim UnitVal As Integer = Application.GetSystemVariable("INSUNITS")
            If UnitVal.Equals(1) Then ' check for Inches setting...
                EchoString(ActEdt, "DS> WARNING: Drawing Units is set to inches !!!", True)
            ElseIf UnitVal.Equals(5) Then ' check for Centimeters setting...
                EchoString(ActEdt, "DS> WARNING: Drawing Units is set to centimeters !!!", True)
            End If
        End If

    End Sub
    Private Sub CmdStarted(sender As Object, e As CommandEventArgs)
        Dim UseStr As String = e.GlobalCommandName.ToUpper
        ' REGENALL and undo clear the transient graphics; every other command empties any update
        ' queue left by a failed earlier command before it starts.
        If UseStr = "REGENALL" OrElse UseStr = "U" Then
            DrawClear(ActEdt)
        Else ' clear any potential update objects from a failed command invocations...
            If AppDynUpd Then
                AppUpdAct = False
                AppUpdLst.Clear()
            End If
        End If
    End Sub
    Private Sub CmdEnded(sender As Object, e As CommandEventArgs)
        ' Queued objects are dispatched only when dynamic updating is on, no update is already
        ' active and something was queued; while AppUpdAct is set, ObjOpenForMod also ignores
        ' modifications.
        If AppDynUpd AndAlso Not AppUpdAct AndAlso AppUpdLst.Count > 0 Then
            If Not InvLst.Contains(e.GlobalCommandName.ToUpper) Then
                AppCommand.ObjectUpdate(AppUpdLst)
            End If
        End If
    End Sub
    Private Sub DocCreated(sender As Object, e As DocumentCollectionEventArgs)
        AddDocEvents(e.Document)
    End Sub
    Private Sub DocDestroyed(sender As Object, e As DocumentCollectionEventArgs)
        If e.Document.Database Is Nothing Then Exit Sub
        ' The handlers removed here are exactly the five that AddDocEvents attached, so a closed
        ' document keeps no references to this instance.
        DrawClear(ActEdt)
        RemoveHandler e.Document.CommandWillStart, AddressOf CmdStarted
        RemoveHandler e.Document.CommandEnded, AddressOf CmdEnded
        RemoveHandler e.Document.Database.ObjectOpenedForModify, AddressOf ObjOpenForMod
        RemoveHandler e.Document.ViewChanged, AddressOf ViewChange
        RemoveHandler e.Document.Editor.PointMonitor, AddressOf HovCallBack
        VueChg = False
    End Sub
    Private Sub HovCallBack(sender As Editor, e As PointMonitorEventArgs)

        Dim TriCha As Double
        Dim TriDir As Double
        Dim TriPnt As Point3d

        ' Handle Hover on Map Point Symbols...
        If AppHovPnt Then
            ' Only the first picked entity that differs from AppLstOid and is accepted by
            ' PumpPntString is reported, and it is stored in AppLstOid so that hovering over the
            ' same entity does not report it again.
            Dim FulPtr = e.Context.GetPickedEntities
            If FulPtr.Length > 0 Then
                Using PtrTrn = ActEdt.Document.TransactionManager.StartTransaction
                    For FulInd = 0 To FulPtr.Length - 1
                        Dim FulSub As FullSubentityPath = FulPtr(FulInd)
                        Dim ObjId As ObjectId = FulSub.GetObjectIds(0)
                        If Not ObjId.Equals(AppLstOid) Then
                            Dim ActEnt As Entity = ObjId.GetObject(OpenMode.ForRead)
                            ' PntLoc keeps its default value unless the entity is a block
                            ' reference named MapDefault.PntSymNam, and that value is still passed
                            ' to PumpPntString.
                            Dim PntLoc As Point3d = Nothing
                            If SplitLast(ActEnt.GetType.Name, "") = "BlockReference" Then
                                Dim ActBlk As BlockReference = ActEnt
                                If ActBlk.Name.Equals(MapDefault.PntSymNam) Then
                                    PntLoc = ActBlk.Position
                                End If
                            End If
                            If PumpPntString(ActEdt, PntLoc) Then
                                AppLstOid = ObjId
                                Exit For
                            End If
                        End If
                    Next
                End Using
            End If
        End If

        ' Handle Hover on surface and Triangles..
        If AppHovTri Then
            Dim TxtStr As String = ""
            Dim MapPnt As Point3d = e.Context.RawPoint
            Dim TxtSiz As Double = ActDbs.Textsize
            Using ActTrn = ActDbs.TransactionManager.StartTransaction
                Dim SurVal = Surfaces.ElevAtPoint(MapPnt, AppHovSur)
                TxtStr = "SimpleTin: " & SurVal.ToString("0.00")
                Dim SurTri = Surfaces.GetTriangleAt(MapPnt, AppHovSur)
                If SurTri IsNot Nothing Then
                    ' The triangle's third point serves as the dedup key in AppHovCen, so the
                    ' graphics are redrawn only when the pointer moves onto a different triangle.
                    TriPnt = SurTri.Point(2)
                    If Not TriPnt.Equals(AppHovCen) Then
                        ' Holding Shift keeps the previously drawn triangles, so successive hovers
                        ' accumulate on screen.
                        If Not My.Computer.Keyboard.ShiftKeyDown Then DrawClear(ActEdt)
                        DrawLine(ActEdt, SurTri.PointA, SurTri.PointB, 7) ' draw the triangle...
                        DrawLine(ActEdt, SurTri.PointB, SurTri.PointC, 7) ' draw the triangle...
                        DrawLine(ActEdt, SurTri.PointC, SurTri.PointA, 7) ' draw the triangle...
                        Dim IntSeg = SurTri.Contours(2.0)
                        For Each Seg In IntSeg
                            ' Contours come at a 2.0 spacing, and only those whose elevation is a
                            ' multiple of 10 are drawn as labelled index contours; for example Z
                            ' 120 gives 0 and is labelled, while Z 122 gives 2 and is drawn in
                            ' colour 9 only.
                            Dim CurWrk As Double = Seg.BegPnt.Z Mod 10
                            If CurWrk.Equals(0) Then ' if interval...
                                Dim RotDir = Azimuth(Seg.BegPnt, Seg.EndPnt)
                                ' Folding azimuths above 180 into 0 to 180 keeps labels from
                                ' reading upside down; for example 250 becomes 70.
                                If RotDir > 180 Then RotDir -= 180
                                DrawLine(ActEdt, Seg.BegPnt, Seg.EndPnt, 5) ' draw the interval contour...
                                DrawText(ActEdt, Seg.MidPnt, Seg.BegPnt.Z.ToString("0"), TxtSiz * 0.6, Azimuth2Math(RotDir), 5)
                            Else ' if not an interval marker...
                                DrawLine(ActEdt, Seg.BegPnt, Seg.EndPnt, 9) ' draw the contour...
                            End If
                        Next
                        TriDir = SurTri.Aspect
                        TriCha = SurTri.Slope
                        ' The slope is shown as an absolute value with a literal "<" prefix and
                        ' one decimal, so -12.34 displays as "<12.3", rotated by the triangle's
                        ' aspect.
                        DrawText(ActEdt, TriPnt, Math.Abs(TriCha).ToString("<0.0"), TxtSiz, Azimuth2Math(Math.Abs(TriDir)), 1)
                        AppHovCen = TriPnt  'set the current highlight triangle center for dedup...
                    End If
                Else
                    ' Leaving the surface clears the drawing and resets AppHovCen, so the next
                    ' triangle hovered over is always drawn.
                    DrawClear(ActEdt)
                    AppHovCen = Nothing ' clear the dedup registry variable since no triangle...
                End If
                ActTrn.Commit()
            End Using
            ' The tooltip receives the elevation text whenever IsValid accepts it.
            If IsValid(TxtStr) Then e.AppendToolTipText(TxtStr)
        End If
    End Sub
    Private Sub ObjOpenForMod(o As Object, e As ObjectEventArgs)
        ' While an update is running, or dynamic updating is off, modifications are not queued, so
        ' objects that the update itself changes are not queued again.
        If AppUpdAct OrElse AppDynUpd = False Then Exit Sub ' if updates blocked or inactive...
        If e.DBObject.IsErased Then Exit Sub
        Dim ObjPtr As ObjectId = e.DBObject.ObjectId 'pointer to ObjectId of Modified object...
        If e.DBObject.GetXDataForApplication("DSMW_UPDATE") IsNot Nothing Then 'check for a dynamic update object...
            ' Objects carrying DSMW_UPDATE xdata queue themselves once; the Contains check
            ' prevents duplicate entries.
            If Not AppUpdLst.Contains(ObjPtr) Then AppUpdLst.Add(ObjPtr)
        End If
        If e.DBObject.GetXDataForApplication("DSCS_LNKGEOUPD") IsNot Nothing Then 'check dynamic cross section objects...
            Using Ribuf = e.DBObject.GetXDataForApplication("DSCS_LNKGEOUPD")
                For Each Tv In Ribuf
                    ' Type code 1005 is the xdata database-handle code; each such handle is
                    ' converted through ObjMix2Oid and the linked object is queued instead of this
                    ' one.
                    If Tv.TypeCode = 1005 Then
                        AppUpdLst.Add(ObjMix2Oid(Tv.Value))
                    End If
                Next
            End Using
        End If
    End Sub
    Private Sub SysVarChanged(sender As Object, e As SystemVariableChangedEventArgs)
        ' Rescaling runs only when TEXTSIZE is changed by the SETVAR command, not by other
        ' commands that touch the variable.
        If e.Name.ToUpper = "TEXTSIZE" And Application.GetSystemVariable("CMDNAMES").ToUpper = "SETVAR" Then
            TextSizeChange()
        End If
    End Sub
    Private Sub TextSizeChange()
        If Not AppDynUpd Then Return 'exit dynamic texting is not turned on...
        Dim TxtSiz As Double = ActDbs.Textsize ' the new text size to set...
        Using txBgn = ActDbs.TransactionManager.StartTransaction
            If MapDefault.PntSizUpd Then  ' change MW Point size...
                Dim MapPnt = Points.GetAll
                ' Points are rescaled to the new text size only when at least one point exists.
                If MapPnt.Count > 0 Then Points.SetScale(MapPnt, TxtSiz)
            End If
            If MapDefault.LblSizUpd Then   ' change MW Objects...
                Dim ObjUpd As New List(Of TypedValue)
                ObjUpd.Add(New TypedValue(1001, "DSMW_UPDATE"))
                Dim ObjFil As New SelectionFilter(ObjUpd.ToArray)
                ' The filter matches entities that carry xdata registered to DSMW_UPDATE, that is
                ' the dynamic label objects.
                Dim SelSet = ActEdt.SelectAll(New SelectionFilter(ObjUpd.ToArray))
                If SelSet.Value IsNot Nothing Then
                    Dim ObjLst As New List(Of ObjectId)(SelSet.Value.GetObjectIds)  ' pull the list from the set...
                    For Each ElmOid In ObjLst
                        Dim ElmEnt As Entity = ElmOid.GetObject(OpenMode.ForWrite)
                        Dim ElmVal As String
                        Try
                            Dim XdtAry = ElmEnt.GetXDataForApplication("DSMW_UPDATE").AsArray
                            ' Element 0 of the xdata is the application name, so element 1 holds
                            ' the label kind that selects the resize rule below; kinds other than
                            ' CLM and DD1 are left unchanged.
                            ElmVal = XdtAry(1).Value
                            Select Case ElmVal
                                Case "CLM"
                                    Using ObjMtx As MText = ElmEnt
                                        ObjMtx.TextHeight = TxtSiz
                                    End Using
                                Case "DD1"
                                    Dim ObjBrf As BlockReference = ElmEnt
                                    If ObjBrf.AttributeCollection.Count > 0 Then
                                        For Each AttOid As ObjectId In ObjBrf.AttributeCollection
                                            Dim DbAttRef As AttributeReference = AttOid.GetObject(OpenMode.ForWrite)
                                            Dim TxtRot As Double = Math2Azimuth(DbAttRef.Rotation)
                                            ' HgtDif is the change in height, and the TOPLINE and
                                            ' BOTLINE attributes are moved by it in opposite
                                            ' directions perpendicular to their rotation; for
                                            ' example growing text from 2.0 to 2.5 moves each one
                                            ' by 0.5.
                                            Dim HgtDif As Double = TxtSiz - DbAttRef.Height
                                            If DbAttRef.Tag = "TOPLINE" Then
                                                DbAttRef.AlignmentPoint = _
                                                    PntPolar(DbAttRef.AlignmentPoint, TxtRot + 270, HgtDif, Double.MinValue)
                                            ElseIf DbAttRef.Tag = "BOTLINE" Then
                                                DbAttRef.AlignmentPoint = _
                                                    PntPolar(DbAttRef.AlignmentPoint, TxtRot + 90, HgtDif, Double.MinValue)
                                            End If
                                            DbAttRef.Height = ActDbs.Textsize
                                            DbAttRef.Dispose()
                                        Next
                                    End If
                            End Select
                        Finally
                            ' The Finally disposes the entity even when the cast or the xdata
                            ' lookup throws; such an exception still leaves the method, and the
                            ' uncommitted transaction is then rolled back when it is disposed.
                            ElmEnt?.Dispose()
                        End Try
                    Next
                End If
            End If
            txBgn.Commit()
        End Using
        ' The regen makes the new sizes visible once the transaction has been committed.
        ActEdt.Regen()
    End Sub
    Private Sub ViewChange(sender As Object, e As EventArgs)
        VueChg = True
        VueTim = Now
    End Sub
    Private Sub AppIsIdle(sender As Object, e As EventArgs)
        If VueChg And ActDoc IsNot Nothing Then
            ' Debounce: the action runs only once at least 2.5 seconds have passed since the
            ' latest ViewChange.
            If Now.Subtract(VueTim).TotalSeconds > 2.5 Then
                ' Acts only in a paper-space layout (TILEMODE 0) when CVPORT is 2.
                If Application.GetSystemVariable("TILEMODE") = 0 AndAlso Application.GetSystemVariable("CVPORT") = 2 Then
                    EchoString(ActEdt, "Paper Space Viewport Changed !!!", True)
                    Using DocLoc = ActDoc.LockDocument
                        Using ActTrn = ActDbs.TransactionManager.StartTransaction
                            Dim BlkTbl = ModelSpace(ActDbs, OpenMode.ForWrite)
                            Dim DocVpt = ActEdt.ActiveViewportId
                            Dim VptHdl = CType(DocVpt.GetObject(OpenMode.ForRead), Viewport)
                            Using DocLay = LayoutManager.Current
                                Dim LayNam = DocLay.CurrentLayout
                                Dim LayVid = DocLay.GetLayoutId(LayNam)
                                Dim LayRec = CType(LayVid.GetObject(OpenMode.ForRead), Layout)
                                Dim BlkLay = 1
                            End Using
                            Using CurVue = ActEdt.GetCurrentView
                                Dim VueLst = CurrWindow(ActEdt)
                                ' The current window outline is added to model space as a closed
                                ' lightweight polyline inside the locked document's transaction.
                                Dim VuePly = AddLwPolyline(BlkTbl, VueLst, Nothing)
                                VuePly.Closed = True
                                Dim VpnLay = 1
                            End Using
                            ActTrn.Commit()
                        End Using
                    End Using
                End If
                ' The flag is cleared once the 2.5 seconds have elapsed, whether or not the
                ' paper-space condition matched, so each burst of view changes is handled once.
                VueChg = False
            End If
        End If
    End Sub
#End Region

End Class
