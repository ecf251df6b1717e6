' Registers the plug-in's command-line commands with the host through CommandMethod attributes,
' grouped into image, label, parcel, pipe, point, plan-curve and profile regions. Each handler is
' a thin entry point that does one of three things: opens a modal dialog, shows a dockable palette
' set, or hands off to a shared utility class or module. Apart from ImgPltRas, each handler first
' calls VersionValid() and does nothing when it returns False; a few handlers also require
' SystemAssigned(). The two palette sets are built on first use and kept in the shared fields
' LnkIns and ThuRev, so later calls reuse the same palette. The HPP command toggles the shared
' AppHovPnt flag and clears AppLstOid, which other parts of the class read.
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Runtime

Partial Public Class AppCommand
#Region "Image"
    ''' <summary>
    ''' The palette set is built only on the first call, and the instance is cached in the shared
    ''' LnkIns field. Later calls skip construction and only make it visible again, so the user's
    ''' docking and sizing stay in place for the session.
    ''' </summary>
    <CommandMethod("ImgLnkIns")>
    Public Shared Sub ImgLnkIns()
        If VersionValid() Then
            ' Checking for Nothing keeps a single instance. If the field were cleared between
            ' calls, a second palette set with the same GUID would be created while the first one
            ' still existed.
            If LnkIns Is Nothing Then
                ' The fixed GUID is the identity the host uses to recognise this palette set. If
                ' it changes, the host treats the palette as a new one and any saved layout state
                ' no longer applies to it.
                LnkIns = New PaletteSet("ImgLnkIns", New Guid("DC9210A5-BF76-4053-9A8D-D5D906111573"))
                Dim imgLnk As New ImgLinkInspect
                LnkIns.Add("ImgLnkIns", imgLnk)
                ' The minimum size stops the user from collapsing the docked control below 100 by
                ' 100.
                LnkIns.MinimumSize = New Drawing.Size(100, 100)
            End If
            ' Visible is set outside the construction block. This lets a palette that the user
            ' closed reappear on the next invocation without being rebuilt.
            LnkIns.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' This is the only command here without a VersionValid() guard. It always just echoes a notice
    ''' to the command line and does no work.
    ''' </summary>
    <CommandMethod("ImgPltRas")>
    Public Shared Sub ImgPltRas()
        ActEdt.EchoString("DS> CAD Engine does not support this command !!!")
    End Sub

    ''' <summary>
    ''' ShowModalDialog blocks the command until the form closes, so the drawing cannot change
    ''' underneath the report while it is open.
    ''' </summary>
    <CommandMethod("ImgSymRep")>
    Public Shared Sub ImgSymRep()
        If VersionValid() Then
            Application.ShowModalDialog(New ImgSymReport)
        End If
    End Sub

    ''' <summary>
    ''' A dialog opens only when both checks pass. If the version is invalid, nothing is printed; if
    ''' no drawing system is assigned, only the command-line message appears.
    ''' </summary>
    <CommandMethod("ImgSymPlc")>
    Public Shared Sub ImgSymPlc()
        If VersionValid() Then
            If SystemAssigned() Then
                Application.ShowModalDialog(New ImgSymPlace())
            Else
                ActEdt.EchoString("DS> Current Drawing System Not Assigned!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' This follows the same lazy, cached palette pattern as ImgLnkIns. It uses its own field and
    ''' GUID so both palettes can exist side by side, and its minimum width is 120 instead of 100.
    ''' </summary>
    <CommandMethod("ImgThmRev")>
    Public Shared Sub ImgThmRev()
        If VersionValid() Then
            If ThuRev Is Nothing Then
                ThuRev = New PaletteSet("ImgThmRev", New Guid("FF118473-BAC8-425C-ADCC-B3FE4E71319E"))
                Dim rev As New ImgThumbReview
                ThuRev.Add("ImgThmRev", rev)
                ThuRev.MinimumSize = New Drawing.Size(120, 100)
            End If
            ThuRev.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Like ImgSymPlc and ImgWmsGet, this dialog is gated on SystemAssigned(). Without an assigned
    ''' drawing system the user gets only the echoed message.
    ''' </summary>
    <CommandMethod("ImgTmsTil")>
    Public Shared Sub ImgTmsTil()
        If VersionValid() Then
            If SystemAssigned() Then
                Application.ShowModalDialog(New ImgTmsTiles())
            Else
                ActEdt.EchoString("DS> Current Drawing System Not Assigned!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The command has no UI of its own. After the version check, all of its behaviour lives in
    ''' ImgCmdUtils.WorldCommand.
    ''' </summary>
    <CommandMethod("ImgWldCmd")>
    Public Shared Sub ImgWldCmd()
        If VersionValid() Then
            ImgCmdUtils.WorldCommand()
        End If
    End Sub

    ''' <summary>
    ''' The third command gated on an assigned drawing system. Its failure message is worded the
    ''' same as in ImgSymPlc and ImgTmsTil.
    ''' </summary>
    <CommandMethod("ImgWmsGet")>
    Public Shared Sub ImgWmsGet()
        If VersionValid() Then
            If SystemAssigned() Then
                Application.ShowModalDialog(New ImgWmsBuild)
            Else
                ActEdt.EchoString("DS> Current Drawing System Not Assigned!")
            End If
        End If
    End Sub
#End Region
#Region "Label"
    ''' <summary>
    ''' Each command in the label region delegates straight to a MapLabels method, and none of them
    ''' opens a dialog from here.
    ''' </summary>
    <CommandMethod("LabCrdPnt")>
    Public Shared Sub LabCrdPnt()
        If VersionValid() Then
            MapLabels.CoordBlock()
        End If
    End Sub

    ''' <summary>
    ''' LeaderTools serves two commands and tells them apart by the code string it receives: "LC1"
    ''' here and "LS1" for LabSegLea. A new code value needs matching handling inside LeaderTools.
    ''' </summary>
    <CommandMethod("LabCrdLea")>
    Public Shared Sub LabCrdLea()
        If VersionValid() Then
            MapLabels.LeaderTools("LC1")
        End If
    End Sub

    ''' <summary>
    ''' This command and LabCrvPik call two separate curve-label routines in MapLabels.
    ''' </summary>
    <CommandMethod("LabCrvOne")>
    Public Shared Sub LabCrvOne()
        If VersionValid() Then
            MapLabels.CrvLabOne()
        End If
    End Sub

    <CommandMethod("LabCrvPik")>
    Public Shared Sub LabCrvPik()
        If VersionValid() Then
            MapLabels.CrvLabPik()
        End If
    End Sub

    ''' <summary>
    ''' LineCurveTable is shared with LabLinTbl. This command passes "C", and LabLinTbl passes "L".
    ''' </summary>
    <CommandMethod("LabCrvTbl")>
    Public Shared Sub LabCrvTbl()
        If VersionValid() Then
            MapLabels.LineCurveTable("C")
        End If
    End Sub

    <CommandMethod("LabDirOne")>
    Public Shared Sub LabDirOne()
        If VersionValid() Then
            MapLabels.DirDisOne()
        End If
    End Sub

    <CommandMethod("LabDirTwo")>
    Public Shared Sub LabDirTwo()
        If VersionValid() Then
            MapLabels.DirDisTwo()
        End If
    End Sub

    ''' <summary>
    ''' This command and LabPerOfs both produce dimension-style labels through MapLabels
    ''' (DimFigureDist here, DimPerpOffsets there).
    ''' </summary>
    <CommandMethod("LabFigDim")>
    Public Shared Sub LabFigDim()
        If VersionValid() Then
            MapLabels.DimFigureDist()
        End If
    End Sub

    <CommandMethod("LabLinObj")>
    Public Shared Sub LabLinObj()
        If VersionValid() Then
            MapLabels.Objects()
        End If
    End Sub

    ''' <summary>
    ''' This is the "L" counterpart of LabCrvTbl and calls the same LineCurveTable routine.
    ''' </summary>
    <CommandMethod("LabLinTbl")>
    Public Shared Sub LabLinTbl()
        If VersionValid() Then
            MapLabels.LineCurveTable("L")
        End If
    End Sub

    <CommandMethod("LabPerOfs")>
    Public Shared Sub LabPerOfs()
        If VersionValid() Then
            MapLabels.DimPerpOffsets()
        End If
    End Sub

    <CommandMethod("LabPlnPrm")>
    Public Shared Sub LabPlnPrm()
        If VersionValid() Then
            MapLabels.PlnLabAdd()
        End If
    End Sub

    ''' <summary>
    ''' This sends the "LS1" code to the LeaderTools routine that LabCrdLea calls with "LC1".
    ''' </summary>
    <CommandMethod("LabSegLea")>
    Public Shared Sub LabSegLea()
        If VersionValid() Then
            MapLabels.LeaderTools("LS1")
        End If
    End Sub

    <CommandMethod("LabSlpPrm")>
    Public Shared Sub LabSlpPrm()
        If VersionValid() Then
            MapLabels.SlopeLabel()
        End If
    End Sub
#End Region
#Region "Parcels"
    ''' <summary>
    ''' The parcel region mixes direct calls into ParCmdUtils with modal dialogs, and two of the
    ''' report commands check first that parcel data exists.
    ''' </summary>
    <CommandMethod("ParBrkAll")>
    Public Shared Sub ParBrkAll()
        If VersionValid() Then
            ParCmdUtils.BreakAll()
        End If
    End Sub

    <CommandMethod("ParCnvObj")>
    Public Shared Sub ParCnvObj()
        If VersionValid() Then
            ParCmdUtils.Convert()
        End If
    End Sub

    <CommandMethod("ParDedInp")>
    Public Shared Sub ParDedInp()
        If VersionValid() Then
            ParCmdUtils.DeedEntry()
        End If
    End Sub

    ''' <summary>
    ''' The parcel count is read inside a transaction on the active database. Only the resulting
    ''' Boolean is kept, so the transaction has ended before any modal dialog opens. With zero
    ''' parcels the user gets a message box instead of the report.
    ''' </summary>
    <CommandMethod("ParDetRep")>
    Public Shared Sub ParDetRep()
        If VersionValid() Then
            Dim init As Boolean = False
            Using trans As Transaction = ActDbs.TransactionManager.StartTransaction
                init = (Parcels.List.Count > 0)
                ' The read-only transaction is committed rather than left to dispose uncommitted.
                ' Disposing an uncommitted transaction aborts it, which costs more than a commit
                ' and changes nothing.
                trans.Commit()
            End Using
            ' For example, with three parcels listed, init is True and ParDetReport opens. With an
            ' empty list, init stays False and only the exclamation box appears.
            If init Then
                Application.ShowModalDialog(New ParDetReport())
            Else
                MsgBox("No Parcels Defined", MsgBoxStyle.Exclamation, "TaltaZa")
            End If
        End If
    End Sub

    <CommandMethod("ParDrwSet")>
    Public Shared Sub ParDrwSet()
        If VersionValid() Then
            ParCmdUtils.SetbackOffsets()
        End If
    End Sub

    <CommandMethod("ParManDia")>
    Public Shared Sub ParManDia()
        If VersionValid() Then
            Application.ShowModalDialog(New ParManager)
        End If
    End Sub

    <CommandMethod("ParRedTxt")>
    Public Shared Sub ParRedTxt()
        If VersionValid() Then
            Application.ShowModalDialog(New ParLegReader)
        End If
    End Sub

    <CommandMethod("ParShpRed")>
    Public Shared Sub ParShpRed()
        If VersionValid() Then
            Application.ShowModalDialog(New ParShapeRead)
        End If
    End Sub

    <CommandMethod("ParShpWrt")>
    Public Shared Sub ParShpWrt()
        If VersionValid() Then
            Application.ShowModalDialog(New ParShapeWrite)
        End If
    End Sub

    ''' <summary>
    ''' This repeats the ParDetRep check exactly, with a different dialog. Any change to how the
    ''' parcel check works should be made in both places.
    ''' </summary>
    <CommandMethod("ParSumRep")>
    Public Shared Sub ParSumRep()
        If VersionValid() Then
            Dim init As Boolean = False
            ' As in ParDetRep, the transaction is opened only to read Parcels.List.Count, and it
            ' is committed before any UI is shown.
            Using trans As Transaction = ActDbs.TransactionManager.StartTransaction
                init = (Parcels.List.Count > 0)
                trans.Commit()
            End Using
            If init Then
                Application.ShowModalDialog(New ParSumReport())
            Else
                MsgBox("No Parcels Defined", MsgBoxStyle.Exclamation, "TaltaZa")
            End If
        End If
    End Sub

    ''' <summary>
    ''' ParWrtDes and ParRedTxt open separate forms (ParLegWriter and ParLegReader).
    ''' </summary>
    <CommandMethod("ParWrtDes")>
    Public Shared Sub ParWrtDes()
        If VersionValid() Then
            Application.ShowModalDialog(New ParLegWriter)
        End If
    End Sub
#End Region
#Region "Pipes"
    ''' <summary>
    ''' Pipe commands go to three helpers: PipCmdUtils, NetCmdUtils and StrCmdUtils. PipNetCnv is
    ''' the only one in this region that opens a dialog.
    ''' </summary>
    <CommandMethod("PipConFea")>
    Public Shared Sub PipConFea()
        If VersionValid() Then
            PipCmdUtils.Connect()
        End If
    End Sub

    <CommandMethod("PipDrwSol")>
    Public Shared Sub PipDrwSol()
        If VersionValid() Then
            PipCmdUtils.Draw3DGeom()
        End If
    End Sub

    <CommandMethod("PipNetCnv")>
    Public Shared Sub PipNetCnv()
        If VersionValid() Then
            Application.ShowModalDialog(New NetConvGeom)
        End If
    End Sub

    ''' <summary>
    ''' The import is handled by NetCmdUtils rather than PipCmdUtils, unlike the neighbouring pipe
    ''' commands.
    ''' </summary>
    <CommandMethod("PipNetImp")>
    Public Shared Sub PipNetImp()
        If VersionValid() Then
            NetCmdUtils.Import()
        End If
    End Sub

    <CommandMethod("PipSegPrp")>
    Public Shared Sub PipSegPrp()
        If VersionValid() Then
            PipCmdUtils.SegmentProps()
        End If
    End Sub

    ''' <summary>
    ''' Renaming goes through StrCmdUtils, a separate helper from the one used for pipe segments.
    ''' </summary>
    <CommandMethod("PipStrRen")>
    Public Shared Sub PipStrRen()
        If VersionValid() Then
            StrCmdUtils.Rename()
        End If
    End Sub
#End Region
#Region "Point"
    ''' <summary>
    ''' The Transparent flag lets the user run HPP while another command is waiting for input. Each
    ''' call flips the hover-point state: forced pick turns on when AppHovPnt is False, and off when
    ''' it is True.
    ''' </summary>
    <CommandMethod("HPP", CommandFlags.Transparent)>
    Public Shared Sub PointPump()
        If VersionValid() Then
            ' AppLstOid is reset to a null ObjectId on both the enable and the disable path, so no
            ' earlier object remains recorded after a toggle.
            AppLstOid = New ObjectId()
            ' For example, the first HPP sets forced pick on, stores True and echoes "Enabled.";
            ' the second HPP sets it off, stores False and echoes "Disabled". AppHovPnt must
            ' therefore stay in step with the editor's forced-pick state.
            If AppHovPnt = False Then
                ActEdt.TurnForcedPickOn()
                AppHovPnt = True
            Else
                ActEdt.TurnForcedPickOff()
                AppHovPnt = False
            End If
            ' The leading carriage return moves the echo to the start of the command line, which
            ' matters when HPP runs transparently in the middle of another prompt.
            ActEdt.EchoString(vbCr & "DS> Hover Point Pump ... " & IIf(AppHovPnt, "Enabled.", "Disabled"))
        End If
    End Sub

    ''' <summary>
    ''' PN2 and PN3 are transparent too and share one routine. The number passed, 2 or 3, is the
    ''' only difference between them.
    ''' </summary>
    <CommandMethod("PN2", CommandFlags.Transparent)>
    Public Shared Sub TransPoint2D()
        If VersionValid() Then PntCmdUtils.TransCmd(2)
    End Sub

    <CommandMethod("PN3", CommandFlags.Transparent)>
    Public Shared Sub TransPoint3D()
        If VersionValid() Then PntCmdUtils.TransCmd(3)
    End Sub

    ''' <summary>
    ''' The point region is the largest. Roughly, the Add, Conv, Edit, File, Inquiry, Intersection
    ''' and Shape command groups either call a PntCmdUtils method or open a dedicated modal form.
    ''' </summary>
    <CommandMethod("PntAddCen")>
    Public Shared Sub PntAddCen()
        If VersionValid() Then
            PntCmdUtils.Centroids()
        End If
    End Sub

    ''' <summary>
    ''' Commands that need user parameters open forms, while PntAddInt, PntAddLin, PntAddOfs and
    ''' PntAddSlp call PntCmdUtils directly.
    ''' </summary>
    <CommandMethod("PntAddDif")>
    Public Shared Sub PntAddDif()
        If VersionValid() Then
            Application.ShowModalDialog(New PntAddDiff())
        End If
    End Sub

    <CommandMethod("PntAddGrd")>
    Public Shared Sub PntAddGrd()
        If VersionValid() Then
            Application.ShowModalDialog(New PntAddGrid())
        End If
    End Sub

    <CommandMethod("PntAddInt")>
    Public Shared Sub PntAddInt()
        If VersionValid() Then
            PntCmdUtils.Interp()
        End If
    End Sub

    <CommandMethod("PntAddLin")>
    Public Shared Sub PntAddLin()
        If VersionValid() Then
            PntCmdUtils.OnLine()
        End If
    End Sub

    <CommandMethod("PntAddOfs")>
    Public Shared Sub PntAddOfs()
        If VersionValid() Then
            PntCmdUtils.Offset()
        End If
    End Sub

    <CommandMethod("PntAddObj")>
    Public Shared Sub PntAddObj()
        If VersionValid() Then
            Application.ShowModalDialog(New PntAddObjects())
        End If
    End Sub

    <CommandMethod("PntAddRad")>
    Public Shared Sub PntAddRad()
        If VersionValid() Then
            Application.ShowModalDialog(New PntAddRadial)
        End If
    End Sub

    <CommandMethod("PntAddSlp")>
    Public Shared Sub PntAddSlp()
        If VersionValid() Then
            PntCmdUtils.OnSlope()
        End If
    End Sub

    <CommandMethod("PntAddSng")>
    Public Shared Sub PntAddSng()
        If VersionValid() Then
            Application.ShowModalDialog(New PntAddDialog())
        End If
    End Sub

    <CommandMethod("PntAddTrv")>
    Public Shared Sub PntAddTrv()
        If VersionValid() Then
            Application.ShowModalDialog(New PntAddTraverse())
        End If
    End Sub

    ''' <summary>
    ''' Block conversion opens a dialog. The explode, layer, leader and node conversions below run
    ''' directly through PntCmdUtils.
    ''' </summary>
    <CommandMethod("PntCnvBlk")>
    Public Shared Sub PntCnvBlk()
        If VersionValid() Then
            Application.ShowModalDialog(New PntConvBlock())
        End If
    End Sub

    <CommandMethod("PntCnvExp")>
    Public Shared Sub PntCnvExp()
        If VersionValid() Then
            PntCmdUtils.ConvertExplode()
        End If
    End Sub

    <CommandMethod("PntCnvLay")>
    Public Shared Sub PntCnvLay()
        If VersionValid() Then
            PntCmdUtils.ConvertLayers()
        End If
    End Sub

    <CommandMethod("PntCnvLea")>
    Public Shared Sub PntCnvLea()
        If VersionValid() Then
            PntCmdUtils.ConvertLeaders()
        End If
    End Sub

    <CommandMethod("PntCnvNod")>
    Public Shared Sub PntCnvNod()
        If VersionValid() Then
            PntCmdUtils.ConvertNodes()
        End If
    End Sub

    <CommandMethod("PntCnvTxt")>
    Public Shared Sub PntCnvTxt()
        If VersionValid() Then
            Application.ShowModalDialog(New PntConvText())
        End If
    End Sub

    ''' <summary>
    ''' PntDrwLin calls PntCmdUtils.DrawLinear directly, while PntDrwAut opens the PntAutoDraw form.
    ''' </summary>
    <CommandMethod("PntDrwLin")>
    Public Shared Sub PntDrwLin()
        If VersionValid() Then
            PntCmdUtils.DrawLinear()
        End If
    End Sub

    <CommandMethod("PntDrwAut")>
    Public Shared Sub PntDrwAut()
        If VersionValid() Then
            Application.ShowModalDialog(New PntAutoDraw())
        End If
    End Sub

    ''' <summary>
    ''' The edit commands that follow split the same way: attribute, average, duplicate, elevation,
    ''' property, renumber, rotate, scale and snap go to PntCmdUtils, while clusters, spread and
    ''' transform open forms.
    ''' </summary>
    <CommandMethod("PntEdtAtt")>
    Public Shared Sub PntEdtAtt()
        If VersionValid() Then
            PntCmdUtils.Attribute()
        End If
    End Sub

    <CommandMethod("PntEdtAvg")>
    Public Shared Sub PntEdtAvg()
        If VersionValid() Then
            PntCmdUtils.Average()
        End If
    End Sub

    <CommandMethod("PntEdtClu")>
    Public Shared Sub PntEdtClu()
        If VersionValid() Then
            Application.ShowModalDialog(New PntEditClusters())
        End If
    End Sub

    <CommandMethod("PntEdtDup")>
    Public Shared Sub PntEdtDup()
        If VersionValid() Then
            PntCmdUtils.Duplicates()
        End If
    End Sub

    <CommandMethod("PntEdtElv")>
    Public Shared Sub PntEdtElv()
        If VersionValid() Then
            PntCmdUtils.Elevation()
        End If
    End Sub

    <CommandMethod("PntEdtPrp")>
    Public Shared Sub PntEdtPrp()
        If VersionValid() Then
            PntCmdUtils.Properties()
        End If
    End Sub

    <CommandMethod("PntEdtRen")>
    Public Shared Sub PntEdtRen()
        If VersionValid() Then
            PntCmdUtils.Renumber()
        End If
    End Sub

    <CommandMethod("PntEdtRot")>
    Public Shared Sub PntEdtRot()
        If VersionValid() Then
            PntCmdUtils.Rotate()
        End If
    End Sub

    <CommandMethod("PntEdtScl")>
    Public Shared Sub PntEdtScl()
        If VersionValid() Then
            PntCmdUtils.Scale()
        End If
    End Sub

    <CommandMethod("PntEdtSnp")>
    Public Shared Sub PntEdtSnp()
        If VersionValid() Then
            PntCmdUtils.Snap()
        End If
    End Sub

    <CommandMethod("PntEdtSpr")>
    Public Shared Sub PntEdtSpr()
        If VersionValid() Then
            Application.ShowModalDialog(New PntEditSpread())
        End If
    End Sub

    <CommandMethod("PntEdtTrn")>
    Public Shared Sub PntEdtTrn()
        If VersionValid() Then
            Application.ShowModalDialog(New PntEditTransform())
        End If
    End Sub

    ''' <summary>
    ''' Each file-based point command opens its own modal form; none of them calls PntCmdUtils from
    ''' here.
    ''' </summary>
    <CommandMethod("PntFilCmb")>
    Public Shared Sub PntFilCmb()
        If VersionValid() Then
            Application.ShowModalDialog(New PntFileCombine())
        End If
    End Sub

    <CommandMethod("PntFilCmp")>
    Public Shared Sub PntFilCmp()
        If VersionValid() Then
            Application.ShowModalDialog(New PntFileCompare())
        End If
    End Sub

    <CommandMethod("PntFilCnv")>
    Public Shared Sub PntFilCnv()
        If VersionValid() Then
            Application.ShowModalDialog(New PntFileConvert())
        End If
    End Sub

    <CommandMethod("PntFilExp")>
    Public Shared Sub PntFilExp()
        If VersionValid() Then
            Application.ShowModalDialog(New PntFileExport())
        End If
    End Sub

    <CommandMethod("PntFilHar")>
    Public Shared Sub PntFilHar()
        If VersionValid() Then
            Application.ShowModalDialog(New PntFileHarvest())
        End If
    End Sub

    <CommandMethod("PntFilImp")>
    Public Shared Sub PntFilImp()
        If VersionValid() Then
            Application.ShowModalDialog(New PntFileImport())
        End If
    End Sub

    <CommandMethod("PntFilTxt")>
    Public Shared Sub PntFilTxt()
        If VersionValid() Then
            Application.ShowModalDialog(New PntFileText)
        End If
    End Sub

    <CommandMethod("PntFilVue")>
    Public Shared Sub PntFilVue()
        If VersionValid() Then
            Application.ShowModalDialog(New PntFileView())
        End If
    End Sub

    ''' <summary>
    ''' Group commands run through PntCmdUtils, while the group manager is a separate modal form
    ''' below.
    ''' </summary>
    <CommandMethod("PntGrpCmd")>
    Public Shared Sub PntGrpCmd()
        If VersionValid() Then
            PntCmdUtils.GroupCommands()
        End If
    End Sub

    <CommandMethod("PntGrpMgr")>
    Public Shared Sub PntGrpMgr()
        If VersionValid() Then
            Application.ShowModalDialog(New PntGroupMgr())
        End If
    End Sub

    ''' <summary>
    ''' The inquiry commands mix forms (compare, report, stakeout, table) with direct PntCmdUtils
    ''' calls (hyperlink, inverse, list, select, status, zoom).
    ''' </summary>
    <CommandMethod("PntInqCmp")>
    Public Shared Sub PntInqCmp()
        If VersionValid() Then
            Application.ShowModalDialog(New PntInqCompare())
        End If
    End Sub

    <CommandMethod("PntInqHyp")>
    Public Shared Sub PntInqHyp()
        If VersionValid() Then
            PntCmdUtils.HyperLink()
        End If
    End Sub

    <CommandMethod("PntInqInv")>
    Public Shared Sub PntInqInv()
        If VersionValid() Then
            PntCmdUtils.Inverse()
        End If
    End Sub

    <CommandMethod("PntInqLst")>
    Public Shared Sub PntInqLst()
        If VersionValid() Then
            PntCmdUtils.List()
        End If
    End Sub

    <CommandMethod("PntInqRep")>
    Public Shared Sub PntInqRep()
        If VersionValid() Then
            Application.ShowModalDialog(New PntInqReport())
        End If
    End Sub

    ''' <summary>
    ''' This uses the single-line If form, but it behaves the same as the block guard used
    ''' elsewhere.
    ''' </summary>
    <CommandMethod("PntInqSel")>
    Public Shared Sub PntInqSel()
        If VersionValid() Then PntCmdUtils.Selects()
    End Sub

    <CommandMethod("PntInqSta")>
    Public Shared Sub PntInqSta()
        If VersionValid() Then
            PntCmdUtils.Status()
        End If
    End Sub

    <CommandMethod("PntInqStk")>
    Public Shared Sub PntInqStk()
        If VersionValid() Then
            Application.ShowModalDialog(New PntInqStakeout())
        End If
    End Sub

    <CommandMethod("PntInqTbl")>
    Public Shared Sub PntInqTbl()
        If VersionValid() Then
            Application.ShowModalDialog(New PntInqTable())
        End If
    End Sub

    <CommandMethod("PntInqZom")>
    Public Shared Sub PntInqZom()
        If VersionValid() Then
            PntCmdUtils.ZoomTo()
        End If
    End Sub

    ''' <summary>
    ''' Four intersection commands each map to their own PntCmdUtils routine: IsectBrgBrg,
    ''' IsectBrgDis, IsectDisDis and Isect4Points.
    ''' </summary>
    <CommandMethod("PntIntBrg")>
    Public Shared Sub PntIntBrg()
        If VersionValid() Then
            PntCmdUtils.IsectBrgBrg()
        End If
    End Sub

    <CommandMethod("PntIntBrd")>
    Public Shared Sub PntIntBrd()
        If VersionValid() Then
            PntCmdUtils.IsectBrgDis()
        End If
    End Sub

    <CommandMethod("PntIntDis")>
    Public Shared Sub PntIntDis()
        If VersionValid() Then
            PntCmdUtils.IsectDisDis()
        End If
    End Sub

    <CommandMethod("PntIntPts")>
    Public Shared Sub PntIntPts()
        If VersionValid() Then
            PntCmdUtils.Isect4Points()
        End If
    End Sub

    <CommandMethod("PntLabNea")>
    Public Shared Sub PntLabNea()
        If VersionValid() Then
            PntCmdUtils.LabelNear()
        End If
    End Sub

    ''' <summary>
    ''' The command name PntDrwWrp dispatches to PntCmdUtils.Shrink, so a search by command name
    ''' will not find the routine.
    ''' </summary>
    <CommandMethod("PntDrwWrp")>
    Public Shared Sub PntDrwWrp()
        If VersionValid() Then
            PntCmdUtils.Shrink()
        End If
    End Sub

    ''' <summary>
    ''' SetNext goes through PntCmdUtils like the other direct point commands, and no dialog is
    ''' involved.
    ''' </summary>
    <CommandMethod("PntSetNxt")>
    Public Shared Sub PntSetNxt()
        If VersionValid() Then
            PntCmdUtils.SetNext()
        End If
    End Sub

    ''' <summary>
    ''' Point shape reading and writing use separate forms, in the same way as the parcel shape
    ''' commands.
    ''' </summary>
    <CommandMethod("PntShpRed")>
    Public Shared Sub PntShpRed()
        If VersionValid() Then
            Application.ShowModalDialog(New PntShapeRead())
        End If
    End Sub

    <CommandMethod("PntShpWrt")>
    Public Shared Sub PntShpWrt()
        If VersionValid() Then
            Application.ShowModalDialog(New PntShapeWrite())
        End If
    End Sub
#End Region
#Region "Plancurve"
    ''' <summary>
    ''' Most plan-curve commands open forms. PlcGrpCmd and PlcSetElv are the exceptions and call
    ''' PlcCmdUtils.
    ''' </summary>
    <CommandMethod("PlcDelInt")>
    Public Shared Sub PlcDelInt()
        If VersionValid() Then
            Application.ShowModalDialog(New PlcIntermediate)
        End If
    End Sub

    <CommandMethod("PlcEdtElv")>
    Public Shared Sub PlcEdtElv()
        If VersionValid() Then
            Application.ShowModalDialog(New PlcElevEdit)
        End If
    End Sub

    ''' <summary>
    ''' PlcGrpCmd calls PlcCmdUtils.ContourGroup; its command name and method name differ.
    ''' </summary>
    <CommandMethod("PlcGrpCmd")>
    Public Shared Sub PlcGrpCmd()
        If VersionValid() Then
            PlcCmdUtils.ContourGroup()
        End If
    End Sub

    <CommandMethod("PlcLayInd")>
    Public Shared Sub PlcLayInd()
        If VersionValid() Then
            Application.ShowModalDialog(New PlcIndexLayer)
        End If
    End Sub

    <CommandMethod("PlcLabElv")>
    Public Shared Sub PlcLabElv()
        If VersionValid() Then
            Application.ShowModalDialog(New PlcElevLabel)
        End If
    End Sub

    <CommandMethod("PlcSetElv")>
    Public Shared Sub PlcSetElv()
        If VersionValid() Then
            PlcCmdUtils.SetElevations()
        End If
    End Sub

    <CommandMethod("PlcShpRed")>
    Public Shared Sub PlcShpRed()
        If VersionValid() Then
            Application.ShowModalDialog(New PlcShapeRead)
        End If
    End Sub
    ''' <summary>
    ''' Volume calculation opens the PlcVolumes form, so all of its behaviour lies in that form.
    ''' </summary>
    <CommandMethod("PlcVolCal")>
    Public Shared Sub PlcVolCal()
        If VersionValid() Then
            Application.ShowModalDialog(New PlcVolumes())
        End If
    End Sub
#End Region
#Region "Profile"
    ''' <summary>
    ''' Profile export goes through ProCmdUtils, while the polyline, object and sampling commands
    ''' each open a form.
    ''' </summary>
    <CommandMethod("ProExpFil")>
    Public Shared Sub ProExpFil()
        If VersionValid() Then
            ProCmdUtils.ExportFile()
        End If
    End Sub
    <CommandMethod("ProFrmPln")>
    Public Shared Sub ProFrmPln()
        If VersionValid() Then
            Application.ShowModalDialog(New ProPolyline)
        End If
    End Sub

    ''' <summary>
    ''' Slope labels in the profile region come from ComDrawing.AddLabels rather than ProCmdUtils.
    ''' Changes to profile labelling belong in that class.
    ''' </summary>
    <CommandMethod("ProLabSlp")>
    Public Shared Sub ProLabSlp()
        If VersionValid() Then
            ComDrawing.AddLabels()
        End If
    End Sub

    <CommandMethod("ProIntObj")>
    Public Shared Sub ProIntObj()
        If VersionValid() Then
            Application.ShowModalDialog(New ProObjects)
        End If
    End Sub
    ''' <summary>
    ''' Surface sampling is the last registered command and follows the guarded modal-dialog
    ''' pattern.
    ''' </summary>
    <CommandMethod("ProSmpSur")>
    Public Shared Sub ProSmpSur()
        If VersionValid() Then
            Application.ShowModalDialog(New ProSample())
        End If
    End Sub
#End Region
End Class
