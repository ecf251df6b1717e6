Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows

Partial Public Class AppCommand


  ''' <summary>
  ''' Saves the current AppSupport.AppUpdAct and clears AppUpdAct, so the flag stays False until the
  ''' matching UpdatePop.
  ''' </summary>
  Public Shared Sub UpdatePush()
    UpdSta = AppSupport.AppUpdAct
    AppUpdAct = False
  End Sub
  ''' <summary>
  ''' Restores the value saved by UpdatePush, then resets the slot to False. A Pop with no Push
  ''' before it therefore sets AppUpdAct to False.
  ''' </summary>
  Public Shared Sub UpdatePop()
    AppUpdAct = UpdSta
    UpdSta = False
  End Sub

  ''' <summary>
  ''' Lisp entry point. Argument layout: index 1 up to Length-5 are file names, Length-3 is the
  ''' surface type, and the last two are corner points. Index 0 and Length-4 are never read. Returns
  ''' one code when QuickMakeTin reports success and a different code for every other outcome.
  ''' </summary>
  <LispFunction("dsmw_maketin")> _
  Public Shared Function dsmw_makesurface(ByVal ArgBuf As ResultBuffer) As ResultBuffer

    Dim args As Array
    Dim fileName As String
    Dim fileEx As Extents3d
    Dim surfaceType As String
    Dim surfaceChkList As List(Of String)
    Dim ip As Point3d, op As Point3d
    Dim cnt As Integer

    Dim bSuccess As Boolean = False
    fileEx = New Extents3d ' in WCS 
    surfaceChkList = New List(Of String) ' List of surfaces that are checked (old and new) 

    ' Collect the arguments 
    args = ArgBuf.AsArray
    ' The last three arguments are read by fixed position from the end, so at least three
    ' arguments are required or the indexing throws. With 6 arguments only args(1) is taken as a
    ' file, args(3) is the type, and args(4) and args(5) are the corners.
    surfaceType = CStr(args(args.Length - 3).Value)
    ' Each corner argument must hold a Point3d value, or CType throws.
    ip = CType(args(args.Length - 2).Value, Point3d)
    op = CType(args(args.Length - 1).Value, Point3d)

    ' Collect list of file(s) to add, update first 
    For cnt = 1 To args.Length - 5
      fileName = CStr(args(cnt).Value)
      ' Forward slashes are turned into backslashes, so the names passed to QuickCollect use a
      ' single separator style.
      fileName = fileName.Replace("/", "\")
      ' Files that do not exist are skipped without any message. If none of the names exist, the
      ' result is the failure code. Duplicate names are kept as given.
      If IO.File.Exists(fileName) Then
        surfaceChkList.Add(fileName)
      End If
    Next

    'Check the file list to determine if the list is valid 
    If surfaceChkList.Count > 0 Then
      ' In exec, we are only allowing new surfaces to be made off of updated files 
      ' If the files have not changed, the code will not let you make a surfcace 
      Dim QDums As List(Of Point3d) = Surfaces.QuickCollect(surfaceChkList)
      ' Clipping happens only when both corners are valid. Otherwise every collected point goes to
      ' the surface.
      If SupExtPoint3d.IsValid(ip) AndAlso SupExtPoint3d.IsValid(op) Then
        ' AddPoint grows the box to take in each point, so the two corners can be given in either
        ' order.
        Dim io As Extents3d = New Extents3d
        io.AddPoint(ip)
        io.AddPoint(op)
        QDums = SupExtPoint3d.InteriorPts(QDums, io)
      End If
      ' The window can remove every point. In that case no surface is built and the failure code
      ' is returned.
      If QDums.Count > 0 Then
        bSuccess = Surfaces.QuickMakeTin(QDums, surfaceType)
      End If
    End If

    ' Check for success / failure 
    If bSuccess Then
      Return New ResultBuffer( _
        New TypedValue(5021))
    Else
      Return New ResultBuffer( _
          New TypedValue(5019))
    End If


  End Function

  ''' <summary>
  ''' Opens the project tree palette. It is built once per session and kept in PrjTre.
  ''' </summary>
  <CommandMethod("DwgPrjTre")> _
  Public Shared Sub DwgPrjTre()

    ' Check the version.... stop if not current
    If VersionValid() Then
      ' The palette and its AppProject control are created only on the first call. Later calls
      ' reuse the same instance.
      If PrjTre Is Nothing Then
        ' This GUID identifies the palette set to the host, so it must stay the same from one
        ' build to the next.
        PrjTre = New PaletteSet("DwgPrjTre", New System.Guid("256EDE1B-A412-458C-8069-3117C2B152B3"))
        Dim projTreDock As New AppProject()
        PrjTre.Add("DwgPrjTre", projTreDock)
        PrjTre.MinimumSize = New System.Drawing.Size(120, 100)
      End If
      ' Set on every call, so running the command again reopens a palette the user has closed.
      PrjTre.Visible = True
    End If

  End Sub

  <CommandMethod("DwgXmlExp")> _
  Public Shared Sub DwgXmlExp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p3 As AppXmlExport
      p3 = New AppXmlExport()
      ' ShowModalDialog blocks until the dialog closes, so the command ends only after the user
      ' dismisses it.
      Application.ShowModalDialog(p3)
    End If
  End Sub

  <CommandMethod("DwgXmlImp")> _
  Public Shared Sub DwgXmlImp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p3 As AppXmlImport
      p3 = New AppXmlImport()
      Application.ShowModalDialog(p3)
    End If
  End Sub


  <CommandMethod("AboutTaltaZa")> _
  Public Shared Sub AppShoAbo()
    ' Show the results....
    Dim dwgDiag As New AppAbout()
    Application.ShowModalDialog(dwgDiag)
  End Sub

  <CommandMethod("AppSetDia")> _
  Public Shared Sub AppSetDia()
    ' Show the results....
    Dim dwgDiag As New AppSetForm()
    Application.ShowModalDialog(dwgDiag)
  End Sub

  <CommandMethod("AppShoHlp")> _
  Public Shared Sub AppShoHlp()
    Dim edt As Editor = ActEdt()
    ShowHelp(edt, "@support")
  End Sub

  ''' <summary>
  ''' Only echoes the notice and sets AppChkNow. The update itself does not run until the CAD
  ''' application closes.
  ''' </summary>
  <CommandMethod("AppUpdNow")> _
  Public Shared Sub AppUpdNow()

    EchoString(ActEdt(), "DS> TaltaZa is set to update when the CAD application closes.", True)
    EchoString(ActEdt(), "DS> Save all drawings as needed and close your CAD application to begin.", True)
    EchoString(ActEdt(), "DS> Allow adequate time before restarting your CAD application.", True)

    ' --- hack hack hack 
    AppChkNow = True

  End Sub

  <CommandMethod("GMCLEAR")> _
  Public Shared Sub GMCLEAR()

    Dim edt As Editor = ActEdt()
    DrawClear(edt)

  End Sub

  ''' <summary>
  ''' Loads the plug-in's menu (TaltaZa.cui) from the plug-in's folder, as Initialize does.
  ''' </summary>
  <CommandMethod("GMCUI")> _
  Public Shared Sub GMCUI()
    Dim path As String = My.Application.Info.DirectoryPath + "\"
    If IO.File.Exists(path & "TaltaZa.cui") Then
      Application.AcadApplication.MenuGroups.Load(path & "TaltaZa.cui")
    Else
      EchoString(ActEdt(), "DS> Menu File Not Found [" & path & "TaltaZa.cui]", True)
    End If
  End Sub
#Region "Alignment Commands"

  <CommandMethod("AliBlkPlc")> _
  Public Shared Sub AliBlkPlc()
    ' Open the inquiry dialog ...
    If VersionValid() Then
      Dim dwgDiag As New AliBlkPlace()
      Application.ShowModalDialog(dwgDiag)
    End If
  End Sub

  <CommandMethod("AliCnvEnt")> _
  Public Shared Sub AliCntEnt()
    If VersionValid() Then
      AliCmdUtils.ConvertEnts()
    End If
  End Sub

  <CommandMethod("AliDetRep")> _
  Public Shared Sub AliDetRep()
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As New AliDetReport()
      Application.ShowModalDialog(p)
    End If
  End Sub

  <CommandMethod("AliLabEdg")> _
  Public Shared Sub AliLabEdg()
    ' Check the version.... stop if not current
    If VersionValid() Then
      Dim dwgDiag As New AliLabEdges()
      Application.ShowModalDialog(dwgDiag)
    End If
  End Sub

  <CommandMethod("AliLabOfs")> _
  Public Shared Sub AliLabOfs()

    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.LabelStaOfs()
    End If
  End Sub

  <CommandMethod("AliMakPol")> _
  Public Shared Sub AliMakPol()
    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.CreatePolys()
    End If
  End Sub

  <CommandMethod("AliPntAdd")> _
  Public Shared Sub AliPntAdd()
    ' Check the version.... stop if not current
    If VersionValid() Then
      Dim mine As New AliPntAdd()
      Application.ShowModalDialog(mine)
    End If
  End Sub

  <CommandMethod("AliPntImp")> _
  Public Shared Sub AliPntImp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      Dim mine As New AliPntImport()
      Application.ShowModalDialog(mine)
    End If
  End Sub

  <CommandMethod("AliPntInv")> _
  Public Shared Sub AliPntInv()
    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.PointInverse()
    End If
  End Sub

  <CommandMethod("AliPntRot")> _
  Public Shared Sub AliPntRot()
    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.RotatePts()
    End If
  End Sub

  <CommandMethod("AliSetPrp")> _
  Public Shared Sub AliSetPrp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim dwgDiag As AliProperties


      dwgDiag = New AliProperties()
      Application.ShowModalDialog(dwgDiag)
    End If

  End Sub

  <CommandMethod("AliSmpFig")> _
  Public Shared Sub AliSmpFig()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim dwgDiag As AliSample
      dwgDiag = New AliSample()
      Application.ShowModalDialog(dwgDiag)
    End If
  End Sub

  <CommandMethod("AliSnpPts")> _
  Public Shared Sub AliSnpPts()
    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.SnapPoints()
    End If
  End Sub


  <CommandMethod("AliStaCen")> _
  Public Shared Sub AliStaCen()

    ' Check the version.... stop if not current
    If VersionValid() Then
      Dim dwgDiag As New AliStation
      Application.ShowModalDialog(dwgDiag)
    End If


  End Sub

  <CommandMethod("AliTagRel")> _
  Public Shared Sub AliTagRel()
    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.TagRelatives()
    End If
  End Sub

  <CommandMethod("AliZomSta")> _
  Public Shared Sub AliZomSta()
    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.ZoomSta()
    End If
  End Sub


  ''' <summary>
  ''' Transparent lets this run from inside another command's prompt. It passes 2, and SO3 passes 3,
  ''' to the same routine.
  ''' </summary>
  <CommandMethod("SO2", CommandFlags.Transparent)> _
  Public Shared Sub StaOfs2D()
    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.StaOffTrans(2)
    End If
  End Sub

  <CommandMethod("SO3", CommandFlags.Transparent)> _
  Public Shared Sub StaOfs3D()
    ' Check the version.... stop if not current
    If VersionValid() Then
      AliCmdUtils.StaOffTrans(3)
    End If
  End Sub


#End Region

#Region "Drawing Commands"

  <CommandMethod("DrwBufZon")> _
  Public Shared Sub DrwBufZon()
    ' Check the version.... stop if not current
    If VersionValid() Then
      DrwCmdUtils.BufferZone()
    End If
  End Sub


  <CommandMethod("DrwFitLin")> _
  Public Shared Sub DrwFitLin()
    ' Check the version.... stop if not current
    If VersionValid() Then
      DrwCmdUtils.BestFitLine()
    End If
  End Sub


  <CommandMethod("DrwMapGrd")> _
  Public Shared Sub DrwMapGrd()
    ' Check the version.... stop if not current
    If VersionValid() Then

      Dim dwgDiag As DrwMapGrid
      dwgDiag = New DrwMapGrid()
      Application.ShowModalDialog(dwgDiag)
    End If

  End Sub


  <CommandMethod("DrwPrkGeo")> _
  Public Shared Sub DrwPrkGeo()
    ' Check the version.... stop if not current
    If VersionValid() Then
      DrwParkMod.Parking()
    End If
  End Sub


  <CommandMethod("DrwSlpLin")> _
  Public Shared Sub DrwSlpLin()
    ' Check the version.... stop if not current
    If VersionValid() Then
      Dim dwgDiag As DrwSlopeLines
      dwgDiag = New DrwSlopeLines()
      Application.ShowModalDialog(dwgDiag)
    End If
  End Sub

  <CommandMethod("DrwThiPol")> _
  Public Shared Sub DrwThiPol()

    ' Check the version.... stop if not current
    If VersionValid() Then
      DrwCmdUtils.ThiessenPolygons()
    End If

  End Sub


  <CommandMethod("DrwTxtAlo")> _
  Public Shared Sub DrwTxtAlo()
    ' Check the version.... stop if not current
    If VersionValid() Then
      DrwTxtAlong.ObjectText()
    End If
  End Sub


  <CommandMethod("DrwWrpPts")> _
  Public Shared Sub DrwWrpPts()
    ' Check the version.... stop if not current
    If VersionValid() Then
      DrwCmdUtils.WrapPoints()
    End If

  End Sub


#End Region

#Region "Entity Data Commands"


  <CommandMethod("EntDatBrk")> _
  Public Shared Sub EntDatBrk()

    ' Check the version.... stop if not current
    If VersionValid() Then
      EntDataCmds.Break()
    End If
  End Sub


  <CommandMethod("EntDatCon")> _
  Public Shared Sub EntDatCon()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As EntDataCont

      p = New EntDataCont()
      Application.ShowModalDialog(p)
    End If
  End Sub


  <CommandMethod("EntDatCpy")> _
  Public Shared Sub EntDatCpy()
    ' Check the version.... stop if not current
    If VersionValid() Then
      EntDataCmds.Copy()
    End If
  End Sub


  <CommandMethod("EntDatDel")> _
  Public Shared Sub EntDatDel()
    ' Check the version.... stop if not current
    If VersionValid() Then
      EntDataCmds.Delete()
    End If
  End Sub

  <CommandMethod("EntDatDrw")> _
  Public Shared Sub EntDatDrw()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As EntDataDraw
      p = New EntDataDraw()
      Application.ShowModalDialog(p)
    End If
  End Sub

  <CommandMethod("EntDatElv")> _
  Public Shared Sub EntDatElv()
    ' Check the version.... stop if not current
    If VersionValid() Then
      EntDataCmds.Elevate()
    End If
  End Sub


  <CommandMethod("EntDatExp")> _
  Public Shared Sub EntDatExp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      EntDataCmds.Explode()
    End If
  End Sub

  ''' <summary>
  ''' Opens the floating entity-data palette.
  ''' </summary>
  <CommandMethod("EntDatFlt")> _
  Public Shared Sub EntDatFlt()

    ' Check the version.... stop if not current
    If VersionValid() Then
      If FltEdt Is Nothing Then
      ' This GUID identifies the palette set to the host, so it must stay the same from one build
      ' to the next.
      FltEdt = New PaletteSet("EntDatFlt", "EntDatFlt", New System.Guid("196CBE4C-D1AE-4042-924A-693AC7542B5C"))
      FltEdt.Style = PaletteSetStyles.ShowPropertiesMenu Or PaletteSetStyles.ShowAutoHideButton Or PaletteSetStyles.ShowCloseButton Or PaletteSetStyles.Snappable
      FltEdt.MinimumSize = New System.Drawing.Size(175, 75)
      FltEdt.Visible = True

      Dim FltCtl As EntDataFloat = New EntDataFloat
      FltEdt.Add("EntDatFlt", FltCtl)
      ' Dock is set after Add, so the control fills the palette's client area.
      FltCtl.Dock = System.Windows.Forms.DockStyle.Fill
      ' KeepFocus keeps keyboard focus in the palette instead of handing it back to the drawing.
      FltEdt.KeepFocus = True
      End If
      FltEdt.Visible = True
    End If

  End Sub

  <CommandMethod("EntDatFnd")> _
  Public Shared Sub EntDatFnd()
    ' Check the version.... stop if not current
    If VersionValid() Then
      EntDataCmds.FindValue()
    End If
  End Sub

  <CommandMethod("EntDatMan")> _
  Public Shared Sub EntDatMan()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As EntDataGrid

      p = New EntDataGrid()
      Application.ShowModalDialog(p)

    End If
  End Sub

  <CommandMethod("EntDatLab")> _
  Public Shared Sub EntDatLab()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As EntDataLabel

      p = New EntDataLabel()
      Application.ShowModalDialog(p)

    End If
  End Sub

  <CommandMethod("EntDatLit")> _
  Public Shared Sub EntDatLit()
    ' Check the version.... stop if not current
    If VersionValid() Then
      EntDataCmds.Highlight()
    End If
  End Sub

  <CommandMethod("EntDatPrp")> _
  Public Shared Sub EntDatPrp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As EntDataProp

      p = New EntDataProp()
      Application.ShowModalDialog(p)


    End If
  End Sub

  <CommandMethod("EntDatTbl")> _
  Public Shared Sub EntDatTbl()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As EntDataTable

      p = New EntDataTable()
      Application.ShowModalDialog(p)

    End If
  End Sub

#End Region

#Region "Figuration Commands"

  ''' <summary>
  ''' Transparent, so vertex following can be started while another command is waiting for input.
  ''' </summary>
  <CommandMethod("FFV", CommandFlags.Transparent)> _
  Public Shared Sub FigFolVtx()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Follow()
    End If
  End Sub


  <CommandMethod("FigAreSld")> _
  Public Shared Sub FigAreSld()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.AreaSlide()
    End If
  End Sub


  <CommandMethod("FigAutCon")> _
  Public Shared Sub FigAutCon()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Connect()
    End If
  End Sub


  <CommandMethod("FigBrkOpt")> _
  Public Shared Sub FigBrkOpt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Break()
    End If
  End Sub


  <CommandMethod("FigClsOpt")> _
  Public Shared Sub FigClsOpt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Close()
    End If
  End Sub


  <CommandMethod("FigChgOrg")> _
  Public Shared Sub FigChgOrg()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Origin()
    End If
  End Sub


  <CommandMethod("FigCnvTyp")> _
  Public Shared Sub FigCnvTyp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Convert()
    End If
  End Sub

  <CommandMethod("FigConCnt")> _
  Public Shared Sub FigConCnt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As FigContentCount
      p = New FigContentCount()
      Application.ShowModalDialog(p)

    End If
  End Sub


  <CommandMethod("FigDelLbl")> _
  Public Shared Sub FigDelLbl()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.DeleteLabels()
    End If
  End Sub


  <CommandMethod("FigDatOut")> _
  Public Shared Sub FigDatOut()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Output()
    End If
  End Sub

  <CommandMethod("FigDetRep")> _
  Public Shared Sub FigDetRep()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As FigDetReport

      p = New FigDetReport()
      Application.ShowModalDialog(p)

    End If
  End Sub


  <CommandMethod("FigDifCmd")> _
  Public Shared Sub FigDifCmd()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Difference()
    End If
  End Sub


  <CommandMethod("FigDrwBat")> _
  Public Shared Sub FigDrwBat()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.DrawBatch()
    End If
  End Sub


  <CommandMethod("FigDrwDay")> _
  Public Shared Sub FigDrwDay()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Use a select/draw process for best performance.
      FigCmdUtils.Daylight()
    End If
  End Sub


  <CommandMethod("FigDrwMid")> _
  Public Shared Sub FigDrwMid()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Use a select/draw process for best performance.
      FigCmdUtils.Draw.Midway()
    End If
  End Sub


  <CommandMethod("FigDrwOfs")> _
  Public Shared Sub FigDrwOfs()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Select/transform process.
      FigCmdUtils.Offsets()
    End If
  End Sub

  <CommandMethod("FigDrwTrv")> _
  Public Shared Sub FigDrwTrv()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Use a select/draw process for best performance.
      FigCmdUtils.Traverse()
    End If
  End Sub


  <CommandMethod("FigElvOpt")> _
  Public Shared Sub FigElvOpt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Elevations()
    End If
  End Sub


  <CommandMethod("FigExtInf")> _
  Public Shared Sub FigExtInf()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Statistics()
    End If
  End Sub


  <CommandMethod("FigGeoAud")> _
  Public Shared Sub FigGeoAud()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Audit()
    End If
  End Sub


  <CommandMethod("FigGrdElv")> _
  Public Shared Sub FigGrdElv()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Grade()
    End If
  End Sub

  <CommandMethod("FigLabInf")> _
  Public Shared Sub FigLabInf()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Overrules()
    End If
  End Sub

  <CommandMethod("FigLnkOfs")> _
  Public Shared Sub FigLnkOfs()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As FigLinkOffsets


      p = New FigLinkOffsets()
      Application.ShowModalDialog(p)
    End If
  End Sub


  <CommandMethod("FigMrkOpt")> _
  Public Shared Sub FigMrkOpt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Mark()
    End If
  End Sub


  <CommandMethod("FigPntRep")> _
  Public Shared Sub FigPntRep()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.PointReport()
    End If
  End Sub


  <CommandMethod("FigPrjSur")> _
  Public Shared Sub FigPrjSur()

    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Project()
    End If
  End Sub


  <CommandMethod("FigRemArc")> _
  Public Shared Sub FigRemArc()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.RemoveArcs()
    End If
  End Sub


  <CommandMethod("FigResArc")> _
  Public Shared Sub FigResArc()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.RestoreArcs()
    End If
  End Sub


  <CommandMethod("FigSelCmd")> _
  Public Shared Sub FigSelCmd()

    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.SelectBy()
    End If
  End Sub

  <CommandMethod("FigSegAdj")> _
  Public Shared Sub FigSegAdj()

    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Differentiate between drawn line
      'job and feature adjust.... both ARE, different....

      FigCmdUtils.Segment()
    End If

  End Sub


  <CommandMethod("FigSegJoi")> _
  Public Shared Sub FigSegJoi()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.JoinSegments()
    End If
  End Sub


  <CommandMethod("FigSegRev")> _
  Public Shared Sub FigSegRev()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Reverse()
    End If
  End Sub

  <CommandMethod("FigSegStr")> _
  Public Shared Sub FigSegStr()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Straighten()
    End If
  End Sub

  <CommandMethod("FigSclOpt")> _
  Public Shared Sub FigSclOpt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Scale()
    End If
  End Sub


  <CommandMethod("FigSetClk")> _
  Public Shared Sub FigSetClk()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.SetClkWise()
    End If
  End Sub

  <CommandMethod("FigSubDiv")> _
  Public Shared Sub FigSubDiv()
    ' Check the version.... stop if not current
    If VersionValid() Then
      Application.ShowModalDialog(New FigSubdivide())
    End If


  End Sub


  <CommandMethod("FigSumRep")> _
  Public Shared Sub FigSumRep()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As FigSumReport

      p = New FigSumReport()
      Application.ShowModalDialog(p)
    End If
  End Sub


  <CommandMethod("FigSurCut")> _
  Public Shared Sub FigSurCut()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As FigSurfaceCuts
      p = New FigSurfaceCuts()
      Application.ShowModalDialog(p)

    End If
  End Sub


  <CommandMethod("FigVtxCom")> _
  Public Shared Sub FigVtxCom()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Commit()
    End If
  End Sub
  <CommandMethod("FigVtxDel")> _
  Public Shared Sub FigVtxDel()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Delete()
    End If
  End Sub
  <CommandMethod("FigVtxDen")> _
  Public Shared Sub FigVtxDen()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Densify()
    End If
  End Sub
  <CommandMethod("FigVtxEdt")> _
  Public Shared Sub FigVtxEdt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Edit()
    End If
  End Sub
  <CommandMethod("FigVtxFil")> _
  Public Shared Sub FigVtxFil()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Fillet()
    End If
  End Sub
  <CommandMethod("FigVtxIns")> _
  Public Shared Sub FigVtxIns()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Insert()
    End If
  End Sub
  <CommandMethod("FigVtxLin")> _
  Public Shared Sub FigVtxLin()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Linear()
    End If
  End Sub
  <CommandMethod("FigSnpPts")> _
  Public Shared Sub FigSnpPts()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Snap()
    End If
  End Sub
  <CommandMethod("FigVtxTag")> _
  Public Shared Sub FigVtxTag()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.TagEdit()
    End If
  End Sub
  <CommandMethod("FigVtxWed")> _
  Public Shared Sub FigVtxWed()
    ' Check the version.... stop if not current
    If VersionValid() Then
      FigCmdUtils.Vertex.Weed()
    End If
  End Sub

#End Region

#Region "Geology Commands"


  <CommandMethod("GeoBorCol")> _
  Public Shared Sub GeoBorCol()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As GeoBoreColumns


      p = New GeoBoreColumns()
      Application.ShowModalDialog(p)
    End If
  End Sub


  <CommandMethod("GeoBorCyl")> _
  Public Shared Sub GeoBorCyl()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As GeoBoreCylinders


      p = New GeoBoreCylinders()
      Application.ShowModalDialog(p)

    End If
  End Sub

  <CommandMethod("GeoBorEdt")> _
  Public Shared Sub GeoBorEdt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As GeoBoreEditor


      p = New GeoBoreEditor()
      Application.ShowModalDialog(p)
    End If
  End Sub


  <CommandMethod("GeoBorExp")> _
  Public Shared Sub GeoBorExp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As GeoBoreExport


      p = New GeoBoreExport()
      Application.ShowModalDialog(p)
    End If
  End Sub


  <CommandMethod("GeoBorImp")> _
  Public Shared Sub GeoBorImp()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As GeoBoreImport


      p = New GeoBoreImport()
      Application.ShowModalDialog(p)
    End If
  End Sub


  <CommandMethod("GeoBorPts")> _
  Public Shared Sub GeoBorPts()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As GeoBorePoints


      p = New GeoBorePoints()
      Application.ShowModalDialog(p)
    End If
  End Sub


  <CommandMethod("GeoBorZom")> _
  Public Shared Sub GeoBorZom()
    ' Check the version.... stop if not current
    If VersionValid() Then
      Dim p As GeoBoreZoom


      p = New GeoBoreZoom()
      ' This is the only modeless dialog here. The command returns at once while the dialog stays
      ' open, and no reference to it is kept in this class.
      Application.ShowModelessDialog(p)
    End If
  End Sub


  <CommandMethod("GeoStrEdt")> _
  Public Shared Sub GeoStrEdt()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Returns DialogResult.
      Dim p As GeoStrataEditor


      p = New GeoStrataEditor()
      Application.ShowModalDialog(p)
    End If
  End Sub


#End Region

#Region "Image Commands"

  <CommandMethod("ImgChgRes")> _
  Public Shared Sub ImgChgRes()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ImgCmdUtils.Resolution()
    End If
  End Sub

  <CommandMethod("ImgGeoIns")> _
  Public Shared Sub ImgGeoIns()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Geo insertion runs only when a drawing system is assigned. Otherwise the command just
      ' echoes a message and changes nothing.
      If SystemAssigned() Then
        ImgCmdUtils.GeoInsert()
      Else
        ActEdt.EchoString("DS> Current Drawing System Not Assigned!", True)
      End If
    End If
  End Sub


  <CommandMethod("ImgGpsUpd")> _
  Public Shared Sub ImgGpsUpd()
    ' Check the version.... stop if not current
    If VersionValid() Then
      ' Same rule as ImgGeoIns. Without an assigned drawing system only the message is shown.
      If SystemAssigned() Then
        ImgCmdUtils.GpsUpdate()
      Else
        ActEdt.EchoString("DS> Current Drawing System Not Assigned!", True)
      End If
    End If
  End Sub


#End Region

End Class
