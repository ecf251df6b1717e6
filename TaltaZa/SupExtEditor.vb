Imports System.Runtime.CompilerServices
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface
Imports DotNetSupp

''' <summary>
''' Editor helpers: the active document and editor, command-line messages, command help, the
''' host version, transient markers and object snaps.
''' </summary>
Public Module SupExtEditor

    ''' <summary>
    ''' Help topic and file set by the running command; ShowHelp-style callers read them.
    ''' </summary>
    Public HlpTop As String = ""
    Public HlpFil As String = ""

    ''' <summary>
    ''' Transient markers drawn by the Draw* helpers, kept until DrawClear removes them.
    ''' </summary>
    Private DrwLst As New List(Of Entity)

    ''' <summary>
    ''' Depth of TransPush/TransPop and UpdatePush/UpdatePop pairs.
    ''' </summary>
    Private TrnDep As Integer = 0
    Private UpdDep As Integer = 0

    ''' <summary>
    ''' Progress meter state: maximum and current position.
    ''' </summary>
    Private PrgMax As Long = 0
    Private PrgPos As Long = 0
    Private PrgTxt As String = ""

    ''' <summary>Return the active document</summary>
    Public Function ActDoc() As Document
        Return Application.DocumentManager.MdiActiveDocument
    End Function

    ''' <summary>Return the editor of the active document</summary>
    Public Function ActEdt() As Editor
        ' * No document open, no editor
        If ActDoc() Is Nothing Then Return Nothing
        Return ActDoc.Editor
    End Function

    ''' <summary>Write a message to the command line; True starts a new line, False rewrites the current one</summary>
    <Extension>
    Public Sub EchoString(CurEdt As Editor, EchStr As String, Optional NewLin As Boolean = False)
        If CurEdt Is Nothing Then Exit Sub
        If NewLin Then
            CurEdt.WriteMessage(vbLf & EchStr)
        ElseIf EchStr.StartsWith(vbCr) Then
            CurEdt.WriteMessage(EchStr)
        Else
            CurEdt.WriteMessage(vbCr & EchStr)
        End If
    End Sub

    ''' <summary>Set the help topic shown when the user asks for help during the current command</summary>
    Public Sub SetCommandHelp(CurEdt As Editor, HlpStr As String)
        HlpTop = HlpStr
    End Sub

    ''' <summary>Set the help file used by the plug-in's help topics</summary>
    Public Sub SetHelpFile(CurEdt As Editor, FilNam As String)
        HlpFil = FilNam
    End Sub

    ''' <summary>Return the host's registry root for this product, e.g. Software\Bricsys\BricsCAD\V24x64\en_US</summary>
    Public Function ProductKeyFull(CurEdt As Editor) As String
        Return HostApplicationServices.Current.UserRegistryProductRootKey
    End Function

    ''' <summary>Return the bit width of the host process: 64 or 32</summary>
    Public Function BitDepth(CurEdt As Editor) As Integer
        Return Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr)) * 8
    End Function

    ''' <summary>Return the drawing's insertion units (INSUNITS)</summary>
    <Extension>
    Public Function InsUnits(CurEdt As Editor) As Integer
        Return CInt(Application.GetSystemVariable("INSUNITS"))
    End Function

    ''' <summary>Return the host version as major.minor, e.g. 24.2</summary>
    Public Function VersionNum(CurEdt As Editor) As Single
        Dim AppVer As Version = Application.Version
        ' * Minor is a single digit in the host's numbering, so 24.2 stays 24.2
        Return CSng(Val(AppVer.Major.ToString & "." & AppVer.Minor.ToString))
    End Function

    ''' <summary>Return the name of the active drawing file, e.g. Site.dwg</summary>
    Public Function DwgName(CurEdt As Editor) As String
        Return IO.Path.GetFileName(DwgFull(CurEdt))
    End Function

    ''' <summary>Return the full path of the active drawing file</summary>
    Public Function DwgFull(CurEdt As Editor) As String
        If CurEdt Is Nothing Then Return ""
        Return CurEdt.Document.Name
    End Function

    ''' <summary>Return the drawing background colour</summary>
    <Extension>
    Public Function BackColor(CurEdt As Editor) As System.Drawing.Color
        Return System.Drawing.Color.Black
    End Function

    ''' <summary>Suspend screen updates; paired with UpdatePop</summary>
    Public Sub UpdatePush()
        UpdDep += 1
    End Sub

    ''' <summary>Resume screen updates and refresh once the outermost pair ends</summary>
    Public Sub UpdatePop()
        If UpdDep > 0 Then UpdDep -= 1
        If UpdDep = 0 Then Application.UpdateScreen()
    End Sub

    ''' <summary>Mark the start of a lookup that may open its own transaction; paired with TransPop</summary>
    Public Sub TransPush(CurEdt As Editor)
        TrnDep += 1
    End Sub

    ''' <summary>Mark the end of a TransPush pair</summary>
    Public Sub TransPop(CurEdt As Editor)
        If TrnDep > 0 Then TrnDep -= 1
    End Sub

    ''' <summary>Start a progress meter with a label and maximum count</summary>
    <Extension>
    Public Sub ProgressInit(CurEdt As Editor, PrgLab As String, PrgCnt As Long)
        PrgTxt = PrgLab
        PrgMax = PrgCnt
        PrgPos = 0
        EchoString(CurEdt, "DS> " & PrgTxt & " 0%", False)
    End Sub

    ''' <summary>Advance the progress meter by one step</summary>
    <Extension>
    Public Sub ProgressBump(CurEdt As Editor)
        PrgPos += 1
        If PrgMax > 0 Then EchoString(CurEdt, "DS> " & PrgTxt & " " & CInt(Math.Min(PrgPos, PrgMax) * 100 / PrgMax) & "%", False)
    End Sub

    ''' <summary>End the progress meter</summary>
    <Extension>
    Public Sub ProgressStop(CurEdt As Editor)
        PrgMax = 0
        PrgPos = 0
        PrgTxt = ""
    End Sub

    ''' <summary>Return the corners of the current view window, lower-left first, counter-clockwise</summary>
    Public Function CurrWindow(CurEdt As Editor) As List(Of Point3d)
        CurrWindow = New List(Of Point3d)
        Using CurVue As ViewTableRecord = CurEdt.GetCurrentView
            Dim VueCen As Point2d = CurVue.CenterPoint
            Dim HlfWid As Double = CurVue.Width / 2
            Dim HlfHgt As Double = CurVue.Height / 2
            CurrWindow.Add(New Point3d(VueCen.X - HlfWid, VueCen.Y - HlfHgt, 0))
            CurrWindow.Add(New Point3d(VueCen.X + HlfWid, VueCen.Y - HlfHgt, 0))
            CurrWindow.Add(New Point3d(VueCen.X + HlfWid, VueCen.Y + HlfHgt, 0))
            CurrWindow.Add(New Point3d(VueCen.X - HlfWid, VueCen.Y + HlfHgt, 0))
        End Using
    End Function

    ''' <summary>Zoom the current view to a window, enlarged by a fraction of its size on each side</summary>
    <Extension>
    Public Sub ZoomWindow(CurEdt As Editor, MinPnt As Point3d, MaxPnt As Point3d, ExpFac As Double)
        Dim VueWid As Double = Math.Abs(MaxPnt.X - MinPnt.X)
        Dim VueHgt As Double = Math.Abs(MaxPnt.Y - MinPnt.Y)
        Using CurVue As ViewTableRecord = CurEdt.GetCurrentView
            CurVue.CenterPoint = New Point2d((MinPnt.X + MaxPnt.X) / 2, (MinPnt.Y + MaxPnt.Y) / 2)
            CurVue.Width = VueWid * (1 + ExpFac * 2)
            CurVue.Height = VueHgt * (1 + ExpFac * 2)
            CurEdt.SetCurrentView(CurVue)
        End Using
    End Sub

    ''' <summary>
    ''' Return the points where the line from BegPnt to EndPnt first crosses each entity of the
    ''' types (a DXF start list such as "LWPOLYLINE"), keyed by point and ordered from BegPnt on.
    ''' </summary>
    <Extension>
    Public Function FencePoints(CurEdt As Editor, BegPnt As Point3d, EndPnt As Point3d, EntTyp As String) As Dictionary(Of Point3d, ObjectId)
        Dim FncDic As New Dictionary(Of Point3d, ObjectId)
        Dim SelFil As New SelectionFilter(New TypedValue() {New TypedValue(DxfCode.Start, EntTyp)})
        Dim SelRes As PromptSelectionResult = CurEdt.SelectFence(New List(Of Point3d) From {BegPnt, EndPnt}.ToCollection, SelFil)
        If SelRes.Status <> PromptStatus.OK Then Return FncDic
        Dim CrsLst As New List(Of KeyValuePair(Of Point3d, ObjectId))
        Using FncLin As New Line(BegPnt, EndPnt)
            For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                Dim CrsPnt As List(Of Point3d) = SupExtEntity.IntersectPoints(FncLin, EntOid.GetObject(OpenMode.ForRead))
                If CrsPnt.Count = 0 Then Continue For
                ' * The crossing nearest the fence's start stands for the entity
                CrsLst.Add(New KeyValuePair(Of Point3d, ObjectId)(CrsPnt.OrderBy(Function(CurPnt) BegPnt.DistanceTo(CurPnt)).First, EntOid))
            Next
        End Using
        For Each CrsKvp As KeyValuePair(Of Point3d, ObjectId) In CrsLst.OrderBy(Function(CurKvp) BegPnt.DistanceTo(CurKvp.Key))
            If Not FncDic.ContainsKey(CrsKvp.Key) Then FncDic.Add(CrsKvp.Key, CrsKvp.Value)
        Next
        Return FncDic
    End Function

    ''' <summary>A label: the point it stands at, its text and its object</summary>
    Public Structure PntLabType
        Dim PntLoc As Point3d
        Dim LabStr As String
        Dim LabOid As ObjectId
    End Structure

    ''' <summary>Return the shown texts and mtexts among the objects as labels at the centre of their extents</summary>
    Public Function VisibleLabels(OidLst As List(Of ObjectId)) As List(Of PntLabType)
        Dim LabLst As New List(Of PntLabType)
        For Each EntOid As ObjectId In OidLst
            Dim CurEnt As Entity = TryCast(EntOid.GetObject(OpenMode.ForRead), Entity)
            If CurEnt Is Nothing OrElse Not CurEnt.Visible Then Continue For
            If Not TypeOf CurEnt Is DBText AndAlso Not TypeOf CurEnt Is MText Then Continue For
            LabLst.Add(New PntLabType With {.PntLoc = SupExtExtents3d.Center(CurEnt.GeometricExtents), .LabStr = SupExtEntity.GetText(CurEnt, False), .LabOid = EntOid})
        Next
        Return LabLst
    End Function

    ''' <summary>Mark a point with a temporary cross one text height across, in a colour (see DrawClear)</summary>
    Public Sub GrMarker(MrkPnt As Point3d, ColIdx As Integer)
        Dim HlfSze As Double = TextSize(ActEdt) / 2
        DrawLine(ActEdt, MrkPnt + New Vector3d(-HlfSze, -HlfSze, 0), MrkPnt + New Vector3d(HlfSze, HlfSze, 0), ColIdx)
        DrawLine(ActEdt, MrkPnt + New Vector3d(-HlfSze, HlfSze, 0), MrkPnt + New Vector3d(HlfSze, -HlfSze, 0), ColIdx)
    End Sub

    ''' <summary>Show the text window with the command history</summary>
    Public Sub ShowTextScreen(CurEdt As Editor)
        Application.DisplayTextScreen = True
    End Sub

    ''' <summary>Zoom the current view to the drawing's extents</summary>
    Public Sub ZoomExtents(CurEdt As Editor)
        Dim CurDbs As Database = CurEdt.Document.Database
        CurDbs.UpdateExt(True)
        If CurDbs.Extmin.X > CurDbs.Extmax.X Then Exit Sub
        ZoomWindow(CurEdt, CurDbs.Extmin, CurDbs.Extmax, 0)
    End Sub

    ''' <summary>Remove every transient marker drawn by the Draw* helpers</summary>
    Public Sub DrawClear(CurEdt As Editor)
        If DrwLst.Count = 0 Then Exit Sub
        Dim TrnMgr As TransientManager = TransientManager.CurrentTransientManager
        For Each DrwEnt As Entity In DrwLst
            TrnMgr.EraseTransient(DrwEnt, New IntegerCollection())
            DrwEnt.Dispose()
        Next
        DrwLst.Clear()
    End Sub

    ''' <summary>Draw a transient line in a colour index</summary>
    Public Sub DrawLine(CurEdt As Editor, BegPnt As Point3d, EndPnt As Point3d, ColIdx As Integer)
        Dim DrwLin As New Line(BegPnt, EndPnt)
        DrwLin.ColorIndex = ColIdx
        DrawAdd(DrwLin)
    End Sub

    ''' <summary>Draw transient text centred on a point, rotation in radians</summary>
    Public Sub DrawText(CurEdt As Editor, TxtPnt As Point3d, TxtStr As String, TxtHgt As Double, TxtRot As Double, ColIdx As Integer)
        Dim DrwTxt As New DBText()
        DrwTxt.TextString = TxtStr
        DrwTxt.Height = TxtHgt
        DrwTxt.Rotation = TxtRot
        DrwTxt.HorizontalMode = TextHorizontalMode.TextCenter
        DrwTxt.VerticalMode = TextVerticalMode.TextVerticalMid
        DrwTxt.Position = TxtPnt
        DrwTxt.AlignmentPoint = TxtPnt
        DrwTxt.ColorIndex = ColIdx
        DrawAdd(DrwTxt)
    End Sub

    ''' <summary>Hand a marker to the host's transient graphics and keep it for DrawClear</summary>
    Private Sub DrawAdd(DrwEnt As Entity)
        TransientManager.CurrentTransientManager.AddTransient(DrwEnt, TransientDrawingMode.DirectShortTerm, 128, New IntegerCollection())
        DrwLst.Add(DrwEnt)
    End Sub

    ''' <summary>
    ''' Show the details of the survey point at a location on the command line; inside a transparent
    ''' command (FFV) the location answers the prompt of the command it interrupted.
    ''' </summary>
    Public Function PumpPntString(CurEdt As Editor, PntLoc As Point3d) As Boolean
        PumpPntString = False
        ' * The origin stands for "no point symbol here"
        If Not SupExtPoint3d.IsValid(PntLoc) Then Exit Function
        If (CInt(Application.GetSystemVariable("CMDACTIVE")) And 2) <> 0 Then
            Dim InvCul As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            CurEdt.Document.SendStringToExecute(PntLoc.X.ToString(InvCul) & "," & PntLoc.Y.ToString(InvCul) & "," & PntLoc.Z.ToString(InvCul) & " ", True, False, False)
            Return True
        End If
        ' * Find the point symbol at the location
        For Each CurPnt As SurveyPoint In Points.GetAll
            If CurPnt.Location.IsEqualTo(PntLoc) Then
                EchoString(CurEdt, "DS> Point: " & CurPnt.Point &
                           "  N: " & CurPnt.Northing.ToString("0.000") &
                           "  E: " & CurPnt.Easting.ToString("0.000") &
                           "  Z: " & CurPnt.Elevation.ToString("0.000") &
                           "  D: " & CurPnt.RawDescription, True)
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Return the object snap point of a mode (_nea, _end, _mid, _cen) on the curve nearest to a
    ''' point, within the aperture; the origin when nothing is found.
    ''' </summary>
    <Extension>
    Public Function GetOsnap(CurEdt As Editor, PicPnt As Point3d, Optional osnSuf As String = "_nea", Optional bKillPick As Boolean = True) As Point3d
        GetOsnap = New Point3d
        Dim SnpMod As String = osnSuf.Replace("_", "").ToUpper
        Dim ApeTol As Double = OsnapTolerance()
        Dim BstDis As Double = Double.MaxValue
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
            For Each EntOid As ObjectId In MdlSpc
                Dim CurCrv As Curve = TryCast(ActTrn.GetObject(EntOid, OpenMode.ForRead), Curve)
                ' * Only visible curves take part
                If CurCrv Is Nothing OrElse CurCrv.IsErased Then Continue For
                Dim CrvPnt As Point3d = CurCrv.GetClosestPointTo(PicPnt, False)
                ' * Curves outside the aperture are not snapped to
                If CrvPnt.DistanceTo(PicPnt) > ApeTol Then Continue For
                Dim SnpLst As New List(Of Point3d)
                Select Case SnpMod
                    Case "NEA"
                        SnpLst.Add(CrvPnt)
                    Case "END"
                        SnpLst.Add(CurCrv.StartPoint)
                        SnpLst.Add(CurCrv.EndPoint)
                        ' * A polyline's segments end at its vertices
                        If TypeOf CurCrv Is Polyline Then SnpLst.AddRange(SupExtEntity.Points(CurCrv, New PointParms(MaxDist:=-1)))
                    Case "MID"
                        If TypeOf CurCrv Is Polyline Then
                            ' * The middle of the polyline segment under the pick
                            Dim CurPln As Polyline = CurCrv
                            Dim SegPar As Double = Math.Floor(CurPln.GetParameterAtPoint(CrvPnt))
                            If SegPar >= CurPln.EndParam Then SegPar -= 1
                            SnpLst.Add(CurPln.GetPointAtParameter(SegPar + 0.5))
                        Else
                            Dim CrvLen As Double = CurCrv.GetDistanceAtParameter(CurCrv.EndParam)
                            SnpLst.Add(CurCrv.GetPointAtDist(CrvLen / 2))
                        End If
                    Case "CEN"
                        If TypeOf CurCrv Is Arc Then SnpLst.Add(CType(CurCrv, Arc).Center)
                        If TypeOf CurCrv Is Circle Then SnpLst.Add(CType(CurCrv, Circle).Center)
                        If TypeOf CurCrv Is Polyline Then
                            ' * The centre of the polyline arc segment under the pick; a straight segment has none
                            Dim CurPln As Polyline = CurCrv
                            Dim SegIdx As Integer = CInt(Math.Floor(CurPln.GetParameterAtPoint(CrvPnt)))
                            If SegIdx >= CurPln.EndParam Then SegIdx -= 1
                            If CurPln.GetBulgeAt(SegIdx) <> 0 Then SnpLst.Add(CurPln.GetArcSegmentAt(SegIdx).Center)
                        End If
                End Select
                For Each SnpPnt As Point3d In SnpLst
                    Dim SnpDis As Double = SnpPnt.DistanceTo(PicPnt)
                    If SnpMod = "CEN" Then SnpDis = CrvPnt.DistanceTo(PicPnt)
                    If SnpDis < BstDis Then
                        BstDis = SnpDis
                        GetOsnap = SnpPnt
                    End If
                Next
            Next
            ActTrn.Commit()
        End Using
    End Function

    ''' <summary>Snap aperture in drawing units: APERTURE pixels at the current view scale</summary>
    Private Function OsnapTolerance() As Double
        Dim ApePix As Double = CDbl(Application.GetSystemVariable("APERTURE"))
        Dim VueSiz As Double = CDbl(Application.GetSystemVariable("VIEWSIZE"))
        Dim ScrSiz As Point2d = CType(Application.GetSystemVariable("SCREENSIZE"), Point2d)
        If ScrSiz.Y <= 0 Then Return ApePix
        Return ApePix * VueSiz / ScrSiz.Y
    End Function

    ''' <summary>Return the current space of the active drawing opened for write in the top transaction</summary>
    Public Function ActSpc() As BlockTableRecord
        Return SupExtDatabase.ActDbs.CurrentSpaceId.GetObject(OpenMode.ForWrite)
    End Function

    ''' <summary>Return the number of entities in the active drawing's model space</summary>
    Public Function ModelCount(CurEdt As Editor) As Integer
        Dim EntCnt As Integer = 0
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
                EntCnt += 1
            Next
        End Using
        Return EntCnt
    End Function

    ''' <summary>Return the full path of the active drawing file</summary>
    Public Function FullName(CurEdt As Editor) As String
        Return DwgFull(CurEdt)
    End Function

    ''' <summary>Return the drawing's default text height (TEXTSIZE)</summary>
    Public Function TextSize(CurEdt As Editor) As Double
        Return SupExtDatabase.ActDbs.Textsize
    End Function

    ''' <summary>Return True when the host shows its dark colour theme (COLORTHEME 0)</summary>
    Public Function DarkTheme(CurEdt As Editor) As Boolean
        Return CInt(Application.GetSystemVariable("COLORTHEME")) = 0
    End Function

    ''' <summary>Step a dialog out of the way while the user picks in the drawing; the dialog stays open</summary>
    Public Sub FormHide(CurEdt As Editor, CurFrm As Form, UseMin As Boolean)
        ' * Transparent instead of hidden: hiding a modal dialog would end it
        CurFrm.Opacity = 0
    End Sub

    ''' <summary>Bring a dialog back after FormHide</summary>
    Public Sub FormShow(CurEdt As Editor, CurFrm As Form, UseMin As Boolean)
        CurFrm.Opacity = 1
        CurFrm.Activate()
    End Sub

    ''' <summary>Show a topic of the plug-in's help file set by SetHelpFile</summary>
    Public Sub ShowHelp(CurEdt As Editor, HlpKey As String)
        If String.IsNullOrEmpty(HlpFil) OrElse Not IO.File.Exists(HlpFil) Then
            EchoString(CurEdt, "DS> Help not available: " & HlpKey, True)
            Exit Sub
        End If
        Help.ShowHelp(Nothing, HlpFil, HelpNavigator.Topic, HlpKey & ".htm")
    End Sub

    ''' <summary>Make objects the pick-first selection of the editor</summary>
    Public Sub SetSelection(CurEdt As Editor, OidLst As List(Of ObjectId))
        CurEdt.SetImpliedSelection(OidLst.ToArray)
    End Sub

    ''' <summary>Highlight objects in the drawing</summary>
    Public Sub Highlight(CurEdt As Editor, OidLst As List(Of ObjectId))
        Using CurTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In OidLst
                Dim CurEnt As Entity = TryCast(CurTrn.GetObject(EntOid, OpenMode.ForRead), Entity)
                If CurEnt IsNot Nothing Then CurEnt.Highlight()
            Next
            CurTrn.Commit()
        End Using
    End Sub

    ''' <summary>Show a text in the status bar (MODEMACRO); "" clears it</summary>
    <Extension>
    Public Sub SetStatus(CurEdt As Editor, StaTxt As String)
        Application.SetSystemVariable("MODEMACRO", StaTxt)
    End Sub

    ''' <summary>Show or hide the frames of wipeouts (WIPEOUTFRAME)</summary>
    Public Sub WipeoutFrames(CurEdt As Editor, ShoFrm As Boolean)
        Application.SetSystemVariable("WIPEOUTFRAME", CShort(If(ShoFrm, 1, 0)))
    End Sub

    ''' <summary>Erase the objects of a list that carry XData of an application (e.g. old labels) and return the others</summary>
    Public Function XdataDelete(CurEdt As Editor, AppNam As String, OidLst As List(Of ObjectId)) As List(Of ObjectId)
        Dim RemLst As New List(Of ObjectId)
        For Each EntOid As ObjectId In OidLst
            Dim CurObj As DBObject = EntOid.GetObject(OpenMode.ForRead)
            If CurObj.GetXDataForApplication(AppNam) IsNot Nothing Then
                CurObj.UpgradeOpen()
                CurObj.Erase()
            Else
                RemLst.Add(EntOid)
            End If
        Next
        Return RemLst
    End Function

    ''' <summary>Size of a transient marker: one hundredth of the view height</summary>
    Private Function MarkerSize() As Double
        Dim VueSiz As Double = CDbl(Application.GetSystemVariable("VIEWSIZE"))
        Return If(VueSiz > 0, VueSiz / 100, 1)
    End Function

    ''' <summary>Draw a transient dot (small circle) at a point, its size (diameter) in drawing units</summary>
    Public Sub DrawDot(CurEdt As Editor, DotPnt As Point3d, MrkSiz As Double)
        Dim DrwCir As New Circle(DotPnt, Vector3d.ZAxis, MrkSiz / 2)
        DrawAdd(DrwCir)
    End Sub

    ''' <summary>Draw a transient triangle around a point, its corners a size in drawing units from it</summary>
    Public Sub DrawTriangle(CurEdt As Editor, TriPnt As Point3d, MrkSiz As Double)
        Dim CrnLst As New List(Of Point3d)
        For Each CrnAzi As Double In {0.0, 120.0, 240.0}
            CrnLst.Add(ExtMath.PntPolar(TriPnt, CrnAzi, MrkSiz))
        Next
        For CrnIdx As Integer = 0 To 2
            DrawLine(CurEdt, CrnLst(CrnIdx), CrnLst((CrnIdx + 1) Mod 3), 256)
        Next
    End Sub

    ''' <summary>Draw a transient square around a point, its side a size in drawing units</summary>
    Public Sub DrawSquare(CurEdt As Editor, SqrPnt As Point3d, MrkSiz As Double)
        Dim HlfSiz As Double = MrkSiz / 2
        Dim CrnLst As New List(Of Point3d)({SqrPnt + New Vector3d(-HlfSiz, -HlfSiz, 0), SqrPnt + New Vector3d(HlfSiz, -HlfSiz, 0),
                                            SqrPnt + New Vector3d(HlfSiz, HlfSiz, 0), SqrPnt + New Vector3d(-HlfSiz, HlfSiz, 0)})
        For CrnIdx As Integer = 0 To 3
            DrawLine(CurEdt, CrnLst(CrnIdx), CrnLst((CrnIdx + 1) Mod 4), 256)
        Next
    End Sub

    ''' <summary>Draw a transient plus sign on a point, its arms a size in drawing units long</summary>
    Public Sub DrawPlus(CurEdt As Editor, PlsPnt As Point3d, MrkSiz As Double)
        DrawLine(CurEdt, PlsPnt + New Vector3d(-MrkSiz, 0, 0), PlsPnt + New Vector3d(MrkSiz, 0, 0), 256)
        DrawLine(CurEdt, PlsPnt + New Vector3d(0, -MrkSiz, 0), PlsPnt + New Vector3d(0, MrkSiz, 0), 256)
    End Sub

    ''' <summary>Draw a transient arrow with its head on a point, pointing along an azimuth (degrees)</summary>
    Public Sub DrawArrow(CurEdt As Editor, ArrPnt As Point3d, ArrAzi As Double, ColIdx As Integer)
        Dim MrkSiz As Double = MarkerSize()
        DrawLine(CurEdt, ExtMath.PntPolar(ArrPnt, ArrAzi + 180, MrkSiz * 3), ArrPnt, ColIdx)
        DrawLine(CurEdt, ArrPnt, ExtMath.PntPolar(ArrPnt, ArrAzi + 150, MrkSiz), ColIdx)
        DrawLine(CurEdt, ArrPnt, ExtMath.PntPolar(ArrPnt, ArrAzi + 210, MrkSiz), ColIdx)
    End Sub

    ''' <summary>Draw a transient pointer (arrow head only) on a point along an azimuth (degrees), a size in drawing units long</summary>
    Public Sub DrawPointer(CurEdt As Editor, PtrPnt As Point3d, PtrAzi As Double, MrkSiz As Double)
        Dim LftPnt As Point3d = ExtMath.PntPolar(PtrPnt, PtrAzi + 160, MrkSiz * 1.5)
        Dim RgtPnt As Point3d = ExtMath.PntPolar(PtrPnt, PtrAzi + 200, MrkSiz * 1.5)
        DrawLine(CurEdt, PtrPnt, LftPnt, 256)
        DrawLine(CurEdt, LftPnt, RgtPnt, 256)
        DrawLine(CurEdt, RgtPnt, PtrPnt, 256)
    End Sub

    ''' <summary>Draw a transient arc through three points in a colour index</summary>
    Public Sub DrawArc(CurEdt As Editor, BegPnt As Point3d, MidPnt As Point3d, EndPnt As Point3d, ColIdx As Integer)
        ' * Points in a line draw as straight segments
        If BegPnt.GetVectorTo(MidPnt).CrossProduct(MidPnt.GetVectorTo(EndPnt)).Length < 0.000000001 Then
            DrawLine(CurEdt, BegPnt, MidPnt, ColIdx)
            DrawLine(CurEdt, MidPnt, EndPnt, ColIdx)
            Exit Sub
        End If
        Using CurArc As New CircularArc3d(BegPnt, MidPnt, EndPnt)
            Dim ArcPts As New List(Of Point3d) From {BegPnt}
            ArcPts.AddRange(ExtCircularArc.Points(CurArc))
            ArcPts.Add(EndPnt)
            For PntIdx As Integer = 1 To ArcPts.Count - 1
                DrawLine(CurEdt, ArcPts(PntIdx - 1), ArcPts(PntIdx), ColIdx)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Run a native command at once: the first value names it, the rest answer its prompts (an
    ''' empty text is Enter). Return PromptStatus.OK, or PromptStatus.Error when it failed.
    ''' </summary>
    Public Function RunCommand(CmdBuf As ResultBuffer) As Integer
        Dim ParLst As New List(Of Object)
        For Each CurVal As TypedValue In CmdBuf
            ParLst.Add(CurVal.Value)
        Next
        Try
            ActEdt.Command(ParLst.ToArray)
            Return PromptStatus.OK
        Catch ExcObj As System.Exception
            Return PromptStatus.Error
        End Try
    End Function

    ''' <summary>Return the folder of the active drawing file, ending in a separator (callers append names to it)</summary>
    Public Function DwgPath(CurEdt As Editor) As String
        Dim DwgFil As String = DwgFull(CurEdt)
        If String.IsNullOrEmpty(DwgFil) Then Return ""
        Dim DwgFol As String = IO.Path.GetDirectoryName(DwgFil)
        If String.IsNullOrEmpty(DwgFol) Then Return ""
        Return DwgFol.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Return the full name of a file found by its bare name in the active drawing's folder or
    ''' the folders below it, or "" when none holds it.
    ''' </summary>
    Public Function FindInPath(CurEdt As Editor, FilNam As String) As String
        Dim DwgFol As String = DwgPath(CurEdt)
        If String.IsNullOrEmpty(FilNam) OrElse String.IsNullOrEmpty(DwgFol) OrElse Not IO.Directory.Exists(DwgFol) Then Return ""
        ' * The drawing folder first, then its sub-folders
        If IO.File.Exists(IO.Path.Combine(DwgFol, FilNam)) Then Return IO.Path.Combine(DwgFol, FilNam)
        Try
            For Each FndNam As String In IO.Directory.EnumerateFiles(DwgFol, FilNam, IO.SearchOption.AllDirectories)
                Return FndNam
            Next
        Catch ExcObj As System.Exception
        End Try
        Return ""
    End Function

    ''' <summary>Return True when model space holds raster images</summary>
    Public Function HasImages(CurEdt As Editor) As Boolean
        Using ActTrn As Transaction = CurEdt.Document.Database.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(CurEdt.Document.Database, OpenMode.ForRead)
            For Each EntOid As ObjectId In MdlSpc
                If TypeOf EntOid.GetObject(OpenMode.ForRead) Is RasterImage Then Return True
            Next
        End Using
        Return False
    End Function

    ''' <summary>CAD programs the plug-in is built for</summary>
    Public Enum ProductEnum
        AutoCAD
        BricsCAD
        IntelliCAD
    End Enum

    ''' <summary>Return the CAD program this build runs in (the DCADCore build constant)</summary>
    Public Function ProductType(CurEdt As Editor) As ProductEnum
#If DCADCore = "BCAD" Then
        Return ProductEnum.BricsCAD
#ElseIf DCADCore = "ICAD" Then
        Return ProductEnum.IntelliCAD
#Else
        Return ProductEnum.AutoCAD
#End If
    End Function

    ''' <summary>Return the title of the host's main window, for AppActivate</summary>
    Public Function Caption(CurEdt As Editor) As String
        Return Process.GetCurrentProcess.MainWindowTitle
    End Function

    ''' <summary>
    ''' Queue a command line for the active document, run once the current command ends (vbCr or a
    ''' space ends each input)
    ''' </summary>
    Public Sub SendCommand(CurEdt As Editor, CmdStr As String, ActDoc As Boolean, WrpUpd As Boolean, EchCmd As Boolean)
        CurEdt.Document.SendStringToExecute(CmdStr, ActDoc, WrpUpd, EchCmd)
    End Sub

    ''' <summary>Zoom the current view to a centre point; a height of 0 keeps the current view height</summary>
    Public Sub ZoomCenter(CurEdt As Editor, CenPnt As Point3d, VueHgt As Double)
        Using CurVue As ViewTableRecord = CurEdt.GetCurrentView
            If VueHgt > 0 Then
                CurVue.Width = CurVue.Width * VueHgt / CurVue.Height
                CurVue.Height = VueHgt
            End If
            CurVue.CenterPoint = New Point2d(CenPnt.X, CenPnt.Y)
            CurEdt.SetCurrentView(CurVue)
        End Using
    End Sub

    ''' <summary>Return the centre of the current view</summary>
    Public Function Center(CurEdt As Editor) As Point3d
        Using CurVue As ViewTableRecord = CurEdt.GetCurrentView
            Return New Point3d(CurVue.CenterPoint.X, CurVue.CenterPoint.Y, 0)
        End Using
    End Function

    ''' <summary>Show the command prompt again after the drawing changed</summary>
    Public Sub ShowPrompt(CurEdt As Editor)
        CurEdt.PostCommandPrompt()
    End Sub

    ''' <summary>Move a selection from a base point to a second point the user picks (a rubber band shows the move); inside the caller's transaction</summary>
    Public Sub DragMove(CurEdt As Editor, SelSet As SelectionSet, BasPnt As Point3d)
        Dim PnoEnd As New PromptPointOptions(vbCrLf & "DS> Second Point:") : PnoEnd.UseBasePoint = True : PnoEnd.BasePoint = BasPnt
        Dim PnrEnd As PromptPointResult = CurEdt.GetPoint(PnoEnd)
        If PnrEnd.Status <> PromptStatus.OK Then Exit Sub
        Dim MovMat As Matrix3d = Matrix3d.Displacement(BasPnt.GetVectorTo(PnrEnd.Value))
        For Each SelOid As ObjectId In SelSet.GetObjectIds
            Dim SelEnt As Entity = SelOid.GetObject(OpenMode.ForWrite)
            SelEnt.TransformBy(MovMat)
        Next
    End Sub

End Module
