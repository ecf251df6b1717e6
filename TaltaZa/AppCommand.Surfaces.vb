' Maps typed command names for the project, section and surface tools to shared handlers on
' AppCommand, which the CAD host calls when a user enters one of those names. Handlers generally
' first ask VersionValid and stop silently when it reports false. Many project commands, plus
' SurLidGnd, also need SystemAssigned; when it reports false they echo a message to the active
' editor and do nothing else. Past those gates a handler does one thing: opens a freshly built
' form as a modal dialog, delegates to PrjCmdUtils, SecCmdUtils, SurCmdUtils or SurLidarUtils,
' sends coordinate text to the command line, or shows a palette set held in a shared field.
Imports Teigha.Runtime
Imports Teigha.DatabaseServices

Imports Bricscad.ApplicationServices
Imports BrxApp = Bricscad.ApplicationServices.Application

Imports Bricscad.EditorInput
Imports BrxEd = Bricscad.EditorInput.Editor

Imports TG = Teigha.Geometry

Partial Public Class AppCommand

#Region "Project Commands"

    ''' <summary>
    ''' CommandFlags.Transparent lets AC run while another command is waiting for input, for example
    ''' when typed with a leading apostrophe at a prompt, so AltCrdEntry can start without
    ''' cancelling that command.
    ''' </summary>
    <CommandMethod("AC", CommandFlags.Transparent)> Public Shared Sub PrjAltEnt()

        ' This gate is used by nearly every handler in this class: when VersionValid reports
        ' false, the command returns at once and this code shows no message.
        If VersionValid() = vbFalse Then Exit Sub
        ' Commands that depend on the drawing's assigned system stop here when SystemAssigned
        ' reports false, echoing the same "DS>" text each time. Every later handler with this
        ' check follows the identical pattern.
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        ' The handler hands off entirely to PrjCmdUtils.AltCrdEntry and checks no result
        ' afterwards.
        PrjCmdUtils.AltCrdEntry()

    End Sub

    ''' <summary>
    ''' LGP is also transparent, so it can be typed at another command's prompt. It sends the last
    ''' stored GPS position to the command line as X,Y,Z text, as if the user had typed it.
    ''' </summary>
    <CommandMethod("LGP", CommandFlags.Transparent)> Public Shared Sub PrjGpsPos()

        If VersionValid() = vbFalse Then Exit Sub
        ' When AppLstGps fails SupExtPoint3d.IsValid, nothing is sent and no message is shown, so
        ' an unset position never reaches the command line.
        If SupExtPoint3d.IsValid(AppLstGps) = vbFalse Then Exit Sub
        Dim lCmd As String = ""
        ' InvariantCulture forces a period as the decimal separator. Under a culture that uses a
        ' decimal comma, 12.5 would be written as 12,5 and read as two separate values, which
        ' would break the comma-separated X,Y,Z format.
        lCmd = lCmd & AppLstGps.X.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," ' East
        lCmd = lCmd & AppLstGps.Y.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," ' North
        ' The carriage return acts like pressing Enter and submits the coordinate. For AppLstGps =
        ' (500000.25, 4200000.5, 12), the text sent is "500000.25,4200000.5,12" followed by
        ' Chr(13).
        lCmd = lCmd & AppLstGps.Z.ToString(System.Globalization.CultureInfo.InvariantCulture) & Chr(13) ' End with a carriage return.
        SupExtEditor.SendCommand(SupExtEditor.ActEdt, lCmd, vbFalse, vbTrue, vbTrue)
    End Sub

    ''' <summary>
    ''' A new PrjAltGrid is built on every run, so this handler carries no form instance over from
    ''' one invocation to the next.
    ''' </summary>
    <CommandMethod("PrjAltGrd")> Public Shared Sub PrjAltGrd()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        ' ShowModalDialog blocks until the form closes, so the command does not return, and the
        ' drawing cannot be used, while the dialog is open.
        BrxApp.ShowModalDialog(New PrjAltGrid)

    End Sub

    ''' <summary>
    ''' Once both checks pass, the handler delegates to PrjCmdUtils.AltPointUdp and gets no result
    ''' back.
    ''' </summary>
    <CommandMethod("PrjAltUdp")> Public Shared Sub PrjAltUdp()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.AltPointUdp()

    End Sub

    ''' <summary>
    ''' This handler uses the same two gates and then hands off to PrjCmdUtils.AltLabels.
    ''' </summary>
    <CommandMethod("PrjAltLbl")> Public Shared Sub PrjAltLbl()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.AltLabels()

    End Sub

    ''' <summary>
    ''' PrjAltList opens only when a drawing system is assigned, like the other system-dependent
    ''' dialogs in this region.
    ''' </summary>
    <CommandMethod("PrjAltLst")> Public Shared Sub PrjAltLst()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        BrxApp.ShowModalDialog(New PrjAltList)

    End Sub

    <CommandMethod("PrjAltSys")> Public Shared Sub PrjAltSys()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        BrxApp.ShowModalDialog(New PrjAltSysSet)

    End Sub

    ''' <summary>
    ''' PrjBlkPlace is reachable only after both the version and system checks pass.
    ''' </summary>
    <CommandMethod("PrjBlkPlc")> Public Shared Sub PrjBlkPlc()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        BrxApp.ShowModalDialog(New PrjBlkPlace)

    End Sub

    ''' <summary>
    ''' PrjCnvLlc, PrjCrdEnt, PrjDwgHar, PrjExtOpt, PrjDwgSys, PrjFndSys, PrjObjTrn and PrjXmlFil
    ''' skip the SystemAssigned check, so they also run in a drawing whose system has not been set.
    ''' </summary>
    <CommandMethod("PrjCnvLlc")> Public Shared Sub PrjCnvLlc()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New PrjCnvLatLon)

    End Sub

    <CommandMethod("PrjCrdEnt")> Public Shared Sub PrjCrdEnt()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New PrjCoordEntry)

    End Sub

    ''' <summary>
    ''' The PrjCursorTrack palette is built lazily and kept in the shared CurTrk field, so repeated
    ''' runs reuse one palette set and one control instead of creating new ones.
    ''' </summary>
    <CommandMethod("PrjCurTrk")> Public Shared Sub PrjCurTrk()

        If VersionValid() = vbFalse Then Exit Sub

        If IsNothing(CurTrk) = vbTrue Then
            Const strName As String = "PrjCurTrk"
            ' The fixed Guid identifies this palette set to the host across sessions, which is how
            ' its saved size, position and docking are restored. Changing the Guid makes the host
            ' treat it as a new palette.
            Dim pstGuid As New Guid("1CE6A13F-A2E3-473F-BEAC-980A4BB56CE6")
            CurTrk = New Bricscad.Windows.PaletteSet(strName, pstGuid)
            Dim NewControl As PrjCursorTrack = New PrjCursorTrack()
            ' The control is added as the set's single tab, named PrjCurTrk.
            CurTrk.Add("PrjCurTrk", NewControl)
            ' MinimumSize stops the palette from being shrunk below 250 by 100.
            CurTrk.MinimumSize = New Size(250, 100)
        End If

        ' Visible is set on every run, not only after creation, so a palette the user has closed
        ' is shown again by the next call.
        CurTrk.Visible = True

    End Sub

    <CommandMethod("PrjDwgHar")> Public Shared Sub PrjDwgHar()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New PrjDwgHarvest)

    End Sub

    ''' <summary>
    ''' PrjExtOpt opens no dialog itself; it calls PrjCmdUtils.SetExternalDwgs directly after the
    ''' version gate.
    ''' </summary>
    <CommandMethod("PrjExtOpt")> Public Shared Sub PrjExtOpt()

        If VersionValid() = vbFalse Then Exit Sub

        PrjCmdUtils.SetExternalDwgs()

    End Sub

    <CommandMethod("PrjDwgSys")> Public Shared Sub PrjDwgSys()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New PrjDwgSysSet)

    End Sub

    <CommandMethod("PrjExlPrc")> Public Shared Sub PrjExlPrc()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        BrxApp.ShowModalDialog(New PrjExcelParse)

    End Sub

    <CommandMethod("PrjFndSys")> Public Shared Sub PrjFndSys()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New PrjFindSystem)

    End Sub

    ''' <summary>
    ''' PrjGeoCod and PrjGeoInv differ only in the PrjCmdUtils routine they call. Both require an
    ''' assigned system first.
    ''' </summary>
    <CommandMethod("PrjGeoCod")> Public Shared Sub PrjGeoCod()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.GeoCoding()

    End Sub

    <CommandMethod("PrjGeoInv")> Public Shared Sub PrjGeoInv()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.GeoInverse()

    End Sub

    ''' <summary>
    ''' PrjGnisQuery, like the other system-dependent dialogs, opens only after SystemAssigned
    ''' passes.
    ''' </summary>
    <CommandMethod("PrjGnsQue")> Public Shared Sub PrjGnsQue()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        BrxApp.ShowModalDialog(New PrjGnisQuery)

    End Sub

    <CommandMethod("PrjGooMap")> Public Shared Sub PrjGooMap()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.GooMapCmds()

    End Sub

    <CommandMethod("PrjMrkCmd")> Public Shared Sub PrjMrkCmd()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.GeoMrkCmds()

    End Sub

    ''' <summary>
    ''' This uses the same lazy pattern as PrjCurTrk, but with its own shared field GpsTrk and its
    ''' own Guid, so the two palettes are separate sets and can be open together.
    ''' </summary>
    <CommandMethod("PrjGpsTrk")> Public Shared Sub PrjGpsTrk()

        If VersionValid() = vbFalse Then Exit Sub

        If IsNothing(GpsTrk) = vbTrue Then
            Const strName As String = "PrjGpsTrk"
            Dim pstGuid As New Guid("02C4A2DA-CAF9-4DA2-82FC-CD714B2765A5")
            GpsTrk = New Bricscad.Windows.PaletteSet(strName, pstGuid)
            Dim NewControl As PrjGpsTrack = New PrjGpsTrack()
            GpsTrk.Add("PrjGpsTrk", NewControl)
            GpsTrk.MinimumSize = New Size(210, 100)
            ' KeepFocus is set only on this palette; the other palette sets in this class leave it
            ' unset.
            GpsTrk.KeepFocus = vbTrue
        End If

        GpsTrk.Visible = True

    End Sub

    ''' <summary>
    ''' PrjGtfExp and PrjGtfImp both need an assigned system and then delegate to
    ''' PrjCmdUtils.GtfsExport or GtfsImport.
    ''' </summary>
    <CommandMethod("PrjGtfExp")> Public Shared Sub PrjGtfExp()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.GtfsExport()

    End Sub

    <CommandMethod("PrjGtfImp")> Public Shared Sub PrjGtfImp()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.GtfsImport()

    End Sub

    <CommandMethod("PrjObjTrn")> Public Shared Sub PrjObjTrn()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New PrjObjectTran)

    End Sub

    ''' <summary>
    ''' PrjOsmVue and PrjOsmImp both need an assigned system before OsmSetView or OsmGetData runs.
    ''' </summary>
    <CommandMethod("PrjOsmVue")> Public Shared Sub PrjOsmVue()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.OsmSetView()

    End Sub

    <CommandMethod("PrjOsmImp")> Public Shared Sub PrjOsmImp()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.OsmGetData()

    End Sub

    ''' <summary>
    ''' After the same two gates, PrjSlpTil hands off to PrjCmdUtils.SlippyTiles.
    ''' </summary>
    <CommandMethod("PrjSlpTil")> Public Shared Sub PrjSlpTil()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        PrjCmdUtils.SlippyTiles()

    End Sub

    ''' <summary>
    ''' PrjXmlFil opens PrjLandXmlFile with only the version gate.
    ''' </summary>
    <CommandMethod("PrjXmlFil")> Public Shared Sub PrjXmlFil()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New PrjLandXmlFile)

    End Sub

#End Region

#Region "Section Commands"

    ''' <summary>
    ''' No section command checks SystemAssigned. After the version gate, each one opens a dialog,
    ''' calls SecCmdUtils, or shows a palette.
    ''' </summary>
    <CommandMethod("SecConPts")> Public Shared Sub SecConPts()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SecConnect)

    End Sub

    <CommandMethod("SecInsMul")> Public Shared Sub SecInsMul()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SecInsert)

    End Sub

    <CommandMethod("SecGenVue")> Public Shared Sub SecGenVue()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SecGenerate)

    End Sub

    ''' <summary>
    ''' SecHecExp and SecHecImp delegate straight to SecCmdUtils.HecRasExport and HecRasImport.
    ''' </summary>
    <CommandMethod("SecHecExp")> Public Shared Sub SecHecExp()

        If VersionValid() = vbFalse Then Exit Sub

        SecCmdUtils.HecRasExport()

    End Sub

    <CommandMethod("SecHecImp")> Public Shared Sub SecHecImp()

        If VersionValid() = vbFalse Then Exit Sub

        SecCmdUtils.HecRasImport()

    End Sub

    <CommandMethod("SecIntObj")> Public Shared Sub SecIntObj()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SecSampleObjects)

    End Sub

    <CommandMethod("SecLabOpt")> Public Shared Sub SecLabOpt()

        If VersionValid() = vbFalse Then Exit Sub

        SecCmdUtils.LabelOptions()

    End Sub

    <CommandMethod("SecPlnPrp")> Public Shared Sub SecPlnPrp()

        If VersionValid() = vbFalse Then Exit Sub

        SecCmdUtils.PolyProperties()

    End Sub

    <CommandMethod("SecQuiRev")> Public Shared Sub SecQuiRev()

        If VersionValid() = vbFalse Then Exit Sub

        ' SecReview is shown only when ProductType reports the AutoCAD engine. For any other
        ' product type, the command echoes a "not support" message and opens nothing.
        If SupExtEditor.ProductType(SupExtEditor.ActEdt) = SupExtEditor.ProductEnum.AutoCAD Then
            BrxApp.ShowModalDialog(New SecReview)
        Else
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> CAD Engine does not support this command !!!", vbTrue)
        End If

    End Sub

    <CommandMethod("SecSmpExt")> Public Shared Sub SecSmpExt()

        If VersionValid() = vbFalse Then Exit Sub

        SecCmdUtils.SampleExtend()

    End Sub

    <CommandMethod("SecSmpExp")> Public Shared Sub SecSmpExp()

        If VersionValid() = vbFalse Then Exit Sub

        SecCmdUtils.SampleExport()

    End Sub

    <CommandMethod("SecSmpLid")> Public Shared Sub SecSmpLid()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SecSampleLidar)

    End Sub

    <CommandMethod("SecSmpLin")> Public Shared Sub SecSmpLin()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SecSampleLines)

    End Sub

    <CommandMethod("SecSmpSur")> Public Shared Sub SecSmpSur()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SecSampleSurface)

    End Sub

    <CommandMethod("SecVueSel")> Public Shared Sub SecVueSel()

        If VersionValid() = vbFalse Then Exit Sub

        ' The SecViewSelect palette is created once and kept in SelVue. Its tab is added as
        ' "SelVueSel", a different string from the set name "SecVueSel".
        If IsNothing(SelVue) = vbTrue Then
            Const strName As String = "SecVueSel"
            Dim pstGuid As New Guid("6B94FC73-5E7F-46B4-9F99-32EFB38F7BD6")
            SelVue = New Bricscad.Windows.PaletteSet(strName, pstGuid)
            Dim NewControl As SecViewSelect = New SecViewSelect()
            SelVue.Add("SelVueSel", NewControl)
            ' The minimum size here is 310 by 120, larger than the project palettes.
            SelVue.MinimumSize = New Size(310, 120)
        End If

        SelVue.Visible = True

    End Sub

    <CommandMethod("SecVueSiz")> Public Shared Sub SecVueSiz()

        If VersionValid() = vbFalse Then Exit Sub

        SecCmdUtils.ViewResize()

    End Sub

#End Region

#Region "Surface Commands"

    ''' <summary>
    ''' Most surface commands, after the version gate, either call SurCmdUtils or SurLidarUtils or
    ''' open a modal Sur form. SurLidGnd is the only one in this region that also checks
    ''' SystemAssigned.
    ''' </summary>
    <CommandMethod("SurCnvMes")> Public Shared Sub SurCnvMes()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.ConvertMesh()

    End Sub

    <CommandMethod("SurCnvSec")> Public Shared Sub SurCnvSec()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.SectToPlan()

    End Sub

    <CommandMethod("SurCnvTyp")> Public Shared Sub SurCnvTyp()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.ConvertType()

    End Sub

    <CommandMethod("SurColRng")> Public Shared Sub SurColRng()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurColorRange)

    End Sub

    <CommandMethod("SurConGen")> Public Shared Sub SurConGen()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurContour)

    End Sub

    <CommandMethod("SurConLab")> Public Shared Sub SurConLab()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.ContourLabels()

    End Sub

    <CommandMethod("SurDatRep")> Public Shared Sub SurDatRep()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurDataReport)

    End Sub

    <CommandMethod("SurDisBlk")> Public Shared Sub SurDisBlk()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurDisplayBlock)

    End Sub

    <CommandMethod("SurDrwBnd")> Public Shared Sub SurDrwBnd()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.DrawBoundary()

    End Sub

    <CommandMethod("SurDrpObj")> Public Shared Sub SurDrpObj()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurDrape)

    End Sub

    <CommandMethod("SurExpPts")> Public Shared Sub SurExpPts()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.ExportPts()

    End Sub

    <CommandMethod("SurFacCmd")> Public Shared Sub SurFacCmd()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.FaceCmds()

    End Sub

    <CommandMethod("SurFilCvt")> Public Shared Sub SurFilCvt()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurFileConvert)

    End Sub

    <CommandMethod("SurFilExp")> Public Shared Sub SurFilExp()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurFileExport)

    End Sub

    ''' <summary>
    ''' SurFilImp calls SurCmdUtils.Import directly, whereas SurFilExp and SurFilCvt open dialogs.
    ''' </summary>
    <CommandMethod("SurFilImp")> Public Shared Sub SurFilImp()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.Import()

    End Sub

    <CommandMethod("SurFilRev")> Public Shared Sub SurFilRev()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurReview)

    End Sub

    <CommandMethod("SurGrdEdt")> Public Shared Sub SurGrdEdt()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurGridEdit)

    End Sub

    <CommandMethod("SurGrdMak")> Public Shared Sub SurGrdMak()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurGridCreate)

    End Sub

    <CommandMethod("SurGrdPth")> Public Shared Sub SurGrdPth()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurGradePath)

    End Sub

    <CommandMethod("SurGrdRec")> Public Shared Sub SurGrdRec()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurGridRecon)

    End Sub

    <CommandMethod("SurGrdVec")> Public Shared Sub SurGrdVec()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurGradeVecs)

    End Sub

    ''' <summary>
    ''' Every SurLid command apart from SurLidEdt hands straight off to a SurLidarUtils routine, and
    ''' no form is created here.
    ''' </summary>
    <CommandMethod("SurLidCom")> Public Shared Sub SurLidCom()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.CombineFiles()

    End Sub

    <CommandMethod("SurLidCnv")> Public Shared Sub SurLidCnv()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.ConvertFiles()

    End Sub

    <CommandMethod("SurLidCol")> Public Shared Sub SurLidCol()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.ColorByImage()

    End Sub

    <CommandMethod("SurLidCrp")> Public Shared Sub SurLidCrp()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.CropBoundary()

    End Sub

    <CommandMethod("SurLidEdt")> Public Shared Sub SurLidEdt()

        If VersionValid() = vbFalse Then Exit Sub

        ' The SurLidarEdit palette is kept in CurLidEdt and built once with its own Guid. Its
        ' minimum size of 200 by 250 is the only one here that is taller than it is wide.
        If IsNothing(CurLidEdt) = vbTrue Then
            Const strName As String = "SurLidEdt"
            Dim pstGuid As New Guid("A515518E-6847-4603-9422-6DA10870940E")
            CurLidEdt = New Bricscad.Windows.PaletteSet(strName, pstGuid)
            Dim NewControl As SurLidarEdit = New SurLidarEdit()
            CurLidEdt.Add("SurLidEdt", NewControl)
            CurLidEdt.MinimumSize = New Size(200, 250)
        End If

        CurLidEdt.Visible = True

    End Sub

    <CommandMethod("SurLidExt")> Public Shared Sub SurLidExt()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.ExtractOpts()

    End Sub

    ''' <summary>
    ''' SurLidGnd is the only lidar command that requires an assigned system; it stops with the
    ''' usual message before ClassGround runs.
    ''' </summary>
    <CommandMethod("SurLidGnd")> Public Shared Sub SurLidGnd()

        If VersionValid() = vbFalse Then Exit Sub
        If SystemAssigned() = vbFalse Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Current Drawing System Not Assigned!", vbTrue)
            Exit Sub
        End If

        SurLidarUtils.ClassGround()

    End Sub

    <CommandMethod("SurLidLst")> Public Shared Sub SurLidLst()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.ListReport()

    End Sub

    <CommandMethod("SurLidMak")> Public Shared Sub SurLidMak()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.DrawingMake()

    End Sub

    <CommandMethod("SurLidPad")> Public Shared Sub SurLidPad()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.BuildingPads()

    End Sub

    <CommandMethod("SurLidPlt")> Public Shared Sub SurLidPlt()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.PlotPoints()

    End Sub

    <CommandMethod("SurLidPrj")> Public Shared Sub SurLidPrj()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.ProjectTo()

    End Sub

    <CommandMethod("SurLidRot")> Public Shared Sub SurLidRot()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.Rotate()

    End Sub

    <CommandMethod("SurLidScl")> Public Shared Sub SurLidScl()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.Scale()

    End Sub

    <CommandMethod("SurLidSpl")> Public Shared Sub SurLidSpl()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.SplitFile()

    End Sub

    <CommandMethod("SurLidTil")> Public Shared Sub SurLidTil()

        If VersionValid() = vbFalse Then Exit Sub

        SurLidarUtils.DrawTiles()

    End Sub

    <CommandMethod("SurManDia")> Public Shared Sub SurManDia()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurManager)

    End Sub

    <CommandMethod("SurMasPts")> Public Shared Sub SurMasPts()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurMassPoints)

    End Sub

    <CommandMethod("SurMulPrc")> Public Shared Sub SurMulPrc()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurMultiProc)

    End Sub

    <CommandMethod("SurOfsAvg")> Public Shared Sub SurOfsAvg()

        SurCmdUtils.OffsetAverage()

    End Sub

    <CommandMethod("SurPadDes")> Public Shared Sub SurPadDes()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurPadDesign)

    End Sub

    <CommandMethod("SurPndSpl")> Public Shared Sub SurPndSpl()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.SpillPoint()

    End Sub

    <CommandMethod("SurPntEdt")> Public Shared Sub SurPntEdt()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.PointEdit()

    End Sub

    <CommandMethod("SurPltAll")> Public Shared Sub SurPltAll()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurPlotAll)

    End Sub

    <CommandMethod("SurQuiMak")> Public Shared Sub SurQuiMak()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.QuickMake()

    End Sub

    <CommandMethod("SurShpRed")> Public Shared Sub SurShpRed()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurShapeRead)

    End Sub

    <CommandMethod("SurSolMak")> Public Shared Sub SurSolMak()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurMakeSolid)

    End Sub

    <CommandMethod("SurSolSpl")> Public Shared Sub SurSolSpl()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.SplitSolid()

    End Sub

    <CommandMethod("SurSptAnn")> Public Shared Sub SurSptAnn()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurSpotAnno)

    End Sub

    <CommandMethod("SurTagBnd")> Public Shared Sub SurTagBnd()

        If VersionValid() = vbFalse Then Exit Sub

        ' SurTagBnd and SurTagBrk share SurCmdUtils.TagFigures and differ only in the tag string
        ' they pass, "BND" or "BRK".
        SurCmdUtils.TagFigures("BND")

    End Sub

    <CommandMethod("SurTagBrk")> Public Shared Sub SurTagBrk()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.TagFigures("BRK")

    End Sub

    <CommandMethod("SurTinMak")> Public Shared Sub SurTinMak()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurTinCreate)

    End Sub

    ''' <summary>
    ''' SurTinGrd calls TinToGrid directly, while SurTinMak and SurTinRec open their own forms.
    ''' </summary>
    <CommandMethod("SurTinGrd")> Public Shared Sub SurTinGrd()

        If VersionValid() = vbFalse Then Exit Sub

        SurCmdUtils.TinToGrid()

    End Sub

    <CommandMethod("SurTinRec")> Public Shared Sub SurTinRec()

        If VersionValid() = vbFalse Then Exit Sub

        BrxApp.ShowModalDialog(New SurTinRecon)

    End Sub

#End Region

End Class
