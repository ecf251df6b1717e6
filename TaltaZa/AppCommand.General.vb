' Registers the plug-in's command names with the CAD host through CommandMethod attributes,
' grouping them by surface, EPA SWMM, curves, project, map, object and general tasks. Each handler
' is a thin entry point: it first checks VersionValid, then opens a modal dialog, calls a static
' utility routine, or shows a dockable palette set. Some handlers also require
' Project.SystemAssigned or a non-empty drawing and report failures to the active editor through
' EchoString. The DmsDec and LibSym palette sets are shared fields that are created on first use
' and reused afterwards.
Option Strict Off
Option Explicit On

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Bricscad.Windows
Imports Teigha.DatabaseServices

Partial Public Class AppCommand

#Region "Command Arguments"

#End Region

#Region "Surface Functions"

    ''' <summary>
    ''' ShowModalDialog blocks until the user closes the form, so the command ends only when the
    ''' dialog is dismissed.
    ''' </summary>
    <CommandMethod("SurTplDes")>
    Public Shared Sub SurTplDes()
        If VersionValid() Then
            Application.ShowModalDialog(New SurTplDesign)
        End If
    End Sub

    <CommandMethod("SurVolCal")>
    Public Shared Sub SurVolCal()
        If VersionValid() Then
            Application.ShowModalDialog(New SurVolumes)
        End If
    End Sub

    <CommandMethod("SurWebElv")>
    Public Shared Sub SurWebElv()
        If VersionValid() Then
            ' The dialog opens only when the drawing has an assigned system; otherwise the message
            ' goes to the active editor and nothing else happens.
            If Project.SystemAssigned = True Then
                Application.ShowModalDialog(New SurWebElev)
            Else
                EchoString(ActEdt, "DS> Current Drawing System Not Assigned!", True)
            End If
        End If
    End Sub

#End Region

#Region "Software Package - EPA SWMM"

    <CommandMethod("EpaSwmImp")>
    Public Shared Sub EpaSwmImp()
        If VersionValid() Then
            Application.ShowModalDialog(New EpaSwmmImport)
        End If
    End Sub

    <CommandMethod("EpaSwmMak")>
    Public Shared Sub EpaSwmMak()
        ' Unlike the import and surface commands, this runs MakeInput directly, with no dialog of
        ' its own.
        If VersionValid() Then EpaSwmmCmdUtils.MakeInput()
    End Sub

    <CommandMethod("EpaSwmSur")>
    Public Shared Sub EpaSwmSur()
        If VersionValid() Then
            Application.ShowModalDialog(New EpaSwmmSurface)
        End If
    End Sub

#End Region

#Region "Curves Functions"

    <CommandMethod("CrvCalDia")>
    Public Shared Sub CrvCalDia()
        If VersionValid() Then
            Application.ShowModalDialog(New CrvCalcDia)
        End If
    End Sub

    <CommandMethod("CrvDrwTan")>
    Public Shared Sub CrvDrwTan()
        If VersionValid() Then CrvCmdUtils.DrawTangent()
    End Sub

    <CommandMethod("CrvGenCom")>
    Public Shared Sub CrvGenCom()
        If VersionValid() Then CrvCmdUtils.Complement()
    End Sub

    <CommandMethod("CrvQuiFit")>
    Public Shared Sub CrvQuiFit()
        If VersionValid() Then CrvCmdUtils.QuickFit()
    End Sub

    <CommandMethod("CrvGenDrl")>
    Public Shared Sub CrvGenDrl()
        If VersionValid() Then CrvCmdUtils.DirRadLen()
    End Sub

    <CommandMethod("CrvGenLpp")>
    Public Shared Sub CrvGenLpp()
        If VersionValid() Then CrvCmdUtils.PntPntLen()
    End Sub

    <CommandMethod("CrvGenPpp")>
    Public Shared Sub CrvGenPpp()
        If VersionValid() Then CrvCmdUtils.PntPntPnt()
    End Sub

    <CommandMethod("CrvGenRdd")>
    Public Shared Sub CrvGenRdd()
        If VersionValid() Then CrvCmdUtils.RadDirDir()
    End Sub

    <CommandMethod("CrvGenRpp")>
    Public Shared Sub CrvGenRpp()
        If VersionValid() Then CrvCmdUtils.RadPntPnt()
    End Sub

    <CommandMethod("CrvGenPtt")>
    Public Shared Sub CrvGenPtt()
        If VersionValid() Then CrvCmdUtils.PntTanTan()
    End Sub

#End Region

#Region "Project Functions"

    <CommandMethod("MapFilHtm")>
    Public Shared Sub MapFilHtm()
        If VersionValid() Then GenFileUtils.ExportHtml()
    End Sub

    <CommandMethod("MapFilExp")>
    Public Shared Sub MapFilExp()
        If VersionValid() Then
            Application.ShowModalDialog(New MapExport)
        End If
    End Sub

    <CommandMethod("MapFilExt")>
    Public Shared Sub MapFilExt()
        If VersionValid() Then GenFileUtils.FileExtents()
    End Sub

    <CommandMethod("MapFilGdb")>
    Public Shared Sub MapFilGdb()
        If VersionValid() Then
            Application.ShowModalDialog(New MapFileGdb)
        End If
    End Sub

    <CommandMethod("MapFilImp")>
    Public Shared Sub MapFilImp()
        If VersionValid() Then
            Application.ShowModalDialog(New MapImport)
        End If
    End Sub

    <CommandMethod("MapFilPub")>
    Public Shared Sub MapFilPub()
        If VersionValid() Then
            ' The emptiness test runs before the system test, so a drawing with no model objects
            ' reports "Appears Empty" even when a system is assigned. The "Not Assigned" message
            ' appears only when ModelCount is above zero.
            If SupExtEditor.ModelCount(ActEdt) > 0 Then
                If Project.SystemAssigned = True Then
                    Application.ShowModalDialog(New MapPublish)
                Else
                    EchoString(ActEdt, "DS> Current Drawing System Not Assigned!", True)
                End If
            Else
                EchoString(ActEdt, "DS> Current Drawing Appears Empty !!!", True)
            End If
        End If
    End Sub

#End Region

#Region "Map Functions"

    <CommandMethod("MapShpMan")>
    Public Shared Sub MapShpMan()
        If VersionValid() Then
            Application.ShowModalDialog(New MapShapeMan)
        End If
    End Sub

    <CommandMethod("TrmFxlCmd")>
    Public Shared Sub TrmFxlCmd()
        ' This is the one command in the file that calls its routine without first checking
        ' VersionValid.
        GenFileUtils.TrimbleFXL()
    End Sub

#End Region

#Region "Objects Functions"

    <CommandMethod("ObjCrdTrn")>
    Public Shared Sub ObjCrdTrn()
        If VersionValid() Then GenCmdUtils.Transform()
    End Sub

    <CommandMethod("ObjOrdLay")>
    Public Shared Sub ObjOrdLay()
        If VersionValid() Then
            Application.ShowModalDialog(New DisOrdByLayer)
        End If
    End Sub

#End Region

#Region "General Functions"

    <CommandMethod("GenDmsDec")>
    Public Shared Sub GenDmsDec()
        If VersionValid() Then
            ' The palette set is built only on the first call and kept in the shared DmsDec field.
            ' Later calls skip construction and just make the same instance visible again.
            If DmsDec Is Nothing Then
                ' The fixed GUID gives the palette set a stable identity with the host across
                ' sessions, so it must stay unchanged and must differ from the symbol palette's
                ' GUID.
                DmsDec = New PaletteSet("GenDmsDec", New Guid("{A28C4761-6E7E-46AE-B61F-9C90064A9B71}"))
                Dim con As New GenDmsConv
                DmsDec.Add("GenDmsDec", con)
                ' The 525 by 100 minimum keeps the conversion control from shrinking below a
                ' usable width when docked or resized.
                DmsDec.MinimumSize = New Size(525, 100)
                DmsDec.KeepFocus = True
            End If
            ' Setting Visible on every call brings back a palette the user has closed, because
            ' closing hides it rather than clearing DmsDec.
            DmsDec.Visible = True
        End If
    End Sub

    <CommandMethod("GenLtpLeg")>
    Public Shared Sub GenLtpLeg()
        If VersionValid() Then GenLegends.LtypeLegend()
    End Sub

    <CommandMethod("GenLtpMan")>
    Public Shared Sub GenLtpMan()
        If VersionValid() Then
            ' Inside this method, New GenLtpMan names the dialog type, not the command method of
            ' the same name.
            Application.ShowModalDialog(New GenLtpMan)
        End If
    End Sub

    <CommandMethod("GenPntExp")>
    Public Shared Sub GenPntExp()
        If VersionValid() Then GenCmdUtils.PointExport()
    End Sub

    <CommandMethod("GenPntImp")>
    Public Shared Sub GenPntImp()
        If VersionValid() Then GenCmdUtils.PointImport()
    End Sub

    <CommandMethod("GenRotDwg")>
    Public Shared Sub GenRotDwg()
        If VersionValid() Then GenCmdUtils.RotateDwg()
    End Sub

    <CommandMethod("GenSclXyz")>
    Public Shared Sub GenSclXyz()
        If VersionValid() Then GenCmdUtils.ScaleXYZ()
    End Sub

    <CommandMethod("GenSclUni")>
    Public Shared Sub GenSclUni()
        If VersionValid() Then GenCmdUtils.ScaleUnits()
    End Sub

    <CommandMethod("GenSymLeg")>
    Public Shared Sub GenSymLeg()
        If VersionValid() Then GenLegends.SymbolLegend()
    End Sub

    <CommandMethod("GenSymMan")>
    Public Shared Sub GenSymMan()
        If VersionValid() Then
            ' This follows the same lazy pattern as GenDmsDec, with LibSym holding the single
            ' symbol-manager palette for the session.
            If LibSym Is Nothing Then
                LibSym = New PaletteSet("GenSymMan", New Guid("{FEE01BD8-7EB6-472D-BB41-7F6F4C9A38A5}"))
                ' As with GenLtpMan, New here builds the GenSymMan control type; the palette tab
                ' is registered under the different name "SymbolMan".
                Dim con As New GenSymMan
                LibSym.Add("SymbolMan", con)
                LibSym.MinimumSize = New Size(200, 100)
                LibSym.KeepFocus = True
            End If
            LibSym.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' The Transparent flag lets "UC" run while another command is active, for example in the
    ''' middle of a prompt. The typed command name is "UC" rather than the method name.
    ''' </summary>
    <CommandMethod("UC", CommandFlags.Transparent)>
    Public Shared Sub GenUniCnv()
        If VersionValid() Then GenCmdUtils.UnitConvert()
    End Sub

    <CommandMethod("GenVueFrm")>
    Public Shared Sub GenVueFrm()
        ' Like the other utility commands, this has no dialog or palette of its own and hands all
        ' work to GenCmdUtils after the version check.
        If VersionValid() Then GenCmdUtils.ViewFrameViews()
    End Sub

#End Region


End Class
