' Creates batches of numbered closed figures in model space, picked by a keyword prompt. Grid mode
' tiles the extents of a selected polyline or spline with cells of the GRIDUNIT size. It keeps
' each cell that has a corner inside the figure and names the kept cells with a running four-digit
' number. Labels and Picking modes first gather seed points, each keyed by a label's text or by a
' running number. A boundary is then traced around each seed, the resulting polylines are added,
' and the first figure of each seed is named with its key. The last option and begin number are
' stored between runs through RegGetValue and RegPutValue.
Imports Teigha.Geometry
Imports DotNetSupp
Imports SupExtDatabase
Imports SupExtEditor
Imports SupExtEntity
Imports System.Math

Imports BCad = Bricscad.ApplicationServices
Imports Bcdb = Teigha.DatabaseServices
Imports Bced = Bricscad.EditorInput
Imports Bcgi = Bricscad.GraphicsInterface

Partial Module FigCmdUtils

    Sub DrawBatch()

        SetCommandHelp(ActEdt, "")
        ' Every stored value for this command is read and written under this one section name, so
        ' the chosen option and the begin number carry over to the next run.
        Dim S0 As String = "FigMakBat"
        Dim O0 As New Bced.PromptKeywordOptions(vbLf & "DS> Create Option: ")
        O0.Keywords.Add("Grid")
        O0.Keywords.Add("Labels")
        O0.Keywords.Add("Picking")
        O0.AllowNone = True
        ' With AllowNone set, pressing Enter returns this default, which is the option saved last
        ' time, or Labels on a first run.
        O0.Keywords.Default = CStr(RegGetValue("TaltaZa", S0, "MakOpt", "Labels"))
        Dim R0 As Bced.PromptResult = ActEdt.GetKeywords(O0)
        ' Any other status, such as Esc, ends the command without changes.
        If R0.Status = Bced.PromptStatus.OK Then

            ' The option is saved before any later prompt, so it is remembered even if a following
            ' prompt is cancelled.
            RegPutValue("TaltaZa", S0, "MakOpt", R0.StringResult)
            If (R0.StringResult = "Grid") Then
                ' GRIDUNIT supplies the cell width in X and the cell height in Y.
                Dim BrxXY As Point2d = CType(BCad.Application.GetSystemVariable("GRIDUNIT"), Point2d)
                EchoString(ActEdt, "DS> Grid Settings - X: " & BrxXY.X.ToString & "   Y: " & BrxXY.Y.ToString, True)

                Dim O1 As New Bced.PromptEntityOptions(vbLf & "DS> Select Extents Figure: ")
                O1.SetRejectMessage(vbLf & "DS> Selection Error !")
                ' The second argument asks for an exact type match, so only these four classes are
                ' accepted and derived types are rejected.
                O1.AddAllowedClass(GetType(Bcdb.Polyline), True)
                O1.AddAllowedClass(GetType(Bcdb.Polyline2d), True)
                O1.AddAllowedClass(GetType(Bcdb.Polyline3d), True)
                O1.AddAllowedClass(GetType(Bcdb.Spline), True)
                Dim R1 As Bced.PromptEntityResult = ActEdt.GetEntity(O1)
                If R1.Status = Bced.PromptStatus.OK Then

                    Dim O2 As New Bced.PromptIntegerOptions(vbCrLf & "DS> Begin Cell Number:")
                    O2.DefaultValue = CInt(RegGetValue("TaltaZa", S0, "BegNum", 1))
                    Dim R2 As Bced.PromptIntegerResult = ActEdt.GetInteger(O2)
                    If R2.Status = Bced.PromptStatus.OK Then

                        ' The begin number is saved as entered, not as the number reached after
                        ' the batch.
                        RegPutValue("TaltaZa", S0, "BegNum", R2.Value)
                        Dim OIDs As New List(Of Bcdb.ObjectId)
                        Dim Number As Integer = R2.Value
                        Using Ts0 = ActDbs.TransactionManager.StartTransaction

                            Dim MSR As Bcdb.BlockTableRecord = ModelSpace(ActDbs, Bcdb.OpenMode.ForWrite)
                            Dim E1 As Bcdb.Entity = CType(R1.ObjectId.GetObject(Bcdb.OpenMode.ForRead), Bcdb.Entity)

                            ' The outline's point list is what the enclosure test below checks
                            ' cell corners against.
                            Dim XY1 As List(Of Point3d) = SupExtEntity.Points(E1, New PointParms(-1.0))
                            Dim minX As Double = RoundBy(E1.GeometricExtents.MinPoint.X, -BrxXY.X)
                            Dim minY As Double = RoundBy(E1.GeometricExtents.MinPoint.Y, -BrxXY.Y)
                            Dim maxX As Double = RoundBy(E1.GeometricExtents.MaxPoint.X, +BrxXY.X)
                            Dim maxY As Double = RoundBy(E1.GeometricExtents.MaxPoint.Y, +BrxXY.Y)

                            ' The loops run while the start value is at most maxY or maxX, so a
                            ' cell may start exactly on the max value and reach one grid unit
                            ' beyond it. For example, minY 0, maxY 20 and a Y unit of 10 give rows
                            ' starting at 0, 10 and 20.
                            For Y1 As Double = minY To maxY Step BrxXY.Y
                                ' Y is the outer loop, so numbering runs along each row from left
                                ' to right, and rows run from the bottom upward.
                                For X1 As Double = minX To maxX Step BrxXY.X
                                    ' The corners go lower-left, upper-left, upper-right, then
                                    ' lower-right, which is also the vertex order of the new
                                    ' polyline.
                                    Dim XY0 As New List(Of Point3d)
                                    XY0.Add(New Point3d(X1, Y1, 0))
                                    XY0.Add(New Point3d(X1, Y1 + BrxXY.Y, 0))
                                    XY0.Add(New Point3d(X1 + BrxXY.X, Y1 + BrxXY.Y, 0))
                                    XY0.Add(New Point3d(X1 + BrxXY.X, Y1, 0))
                                    Dim Test As Boolean = False
                                    For Each XY2 As Point3d In XY0
                                        ' One enclosed corner is enough to keep a cell. A cell
                                        ' that covers part of the figure but has no corner inside
                                        ' it is not kept.
                                        If SupExtPoint3d.Encloses(XY1, XY2) Then Test = True : Exit For
                                    Next
                                    If Test Then
                                        Dim P0 As Bcdb.Polyline = CType(SupExtBlockRec.AddPolyline(MSR, XY0, Nothing), Bcdb.Polyline)
                                        ' The name is zero-padded to four digits, so 7 becomes
                                        ' "0007". Numbers past 9999 simply get more digits.
                                        SetNameDesc(P0, New StringPair(Number.ToString("0000"), ""))
                                        P0.Closed = True
                                        OIDs.Add(P0.ObjectId)
                                        ' The number advances only for kept cells, so the names of
                                        ' one batch are consecutive.
                                        Number = Number + 1
                                    End If
                                Next
                            Next
                            Ts0.Commit()
                        End Using

                    End If
                End If

            Else
                ' A height of 0, which Enter also gives, turns zooming off, because the trace loop
                ' zooms only when this value is above 0.
                Dim O2 As New Bced.PromptDoubleOptions(vbCrLf & "DS> Zoom Height:")
                O2.AllowZero = True
                O2.AllowNone = True
                O2.DefaultValue = 0
                Dim R2 As Bced.PromptDoubleResult = ActEdt.GetDouble(O2)
                If R2.Status = Bced.PromptStatus.OK Then

                    ' Each key becomes the name of a figure and maps to the seed point that is
                    ' traced for it. Both seed modes fill this dictionary.
                    Dim P0 As New Dictionary(Of String, Point3d)
                    Select Case R0.StringResult
                        Case "Labels"
                            Dim FTList As New List(Of Bcdb.TypedValue)
                            ' DXF code 0 limits the selection to these entity types, and code 410
                            ' limits it to the current layout named by CTAB.
                            FTList.Add(New Bcdb.TypedValue(0, "ATTDEF,DIMENSION,INSERT,LEADER,MULTILEADER,MTEXT,TEXT,TOLERANCE"))
                            FTList.Add(New Bcdb.TypedValue(410, BCad.Application.GetSystemVariable("CTAB")))
                            Dim FT As New Bced.SelectionFilter(FTList.ToArray)
                            Dim R1 As Bced.PromptSelectionResult = ActEdt.GetSelection(FT)
                            If R1.Status = Bced.PromptStatus.OK Then
                                Using Ts0 As Bcdb.Transaction = ActDbs.TransactionManager.StartTransaction
                                    For Each B0 As Bcdb.ObjectId In R1.Value.GetObjectIds
                                        Dim E0 As Bcdb.Entity = CType(B0.GetObject(Bcdb.OpenMode.ForRead), Bcdb.Entity)
                                        Dim S1 As String = E0.GetText(False)
                                        ' The seed is the centre of the label's extents, so a
                                        ' label must sit inside the area it names.
                                        Dim XY0 As Point3d = E0.GeometricExtents.Center()
                                        ' When labels repeat the same text, only the first one met
                                        ' keeps its seed, and the others are ignored.
                                        If Not P0.ContainsKey(S1) Then P0.Add(S1, XY0)
                                    Next
                                    Ts0.Commit()
                                End Using
                            End If

                        Case "Picking"
                            Dim O3 As New Bced.PromptIntegerOptions(vbCrLf & "DS> Begin Number:")
                            ' Picking uses the same BegNum value as Grid mode, so either mode
                            ' starts from the number entered last in either one.
                            O3.DefaultValue = CInt(RegGetValue("TaltaZa", S0, "BegNum", 1))
                            Dim R3 As Bced.PromptIntegerResult = ActEdt.GetInteger(O3)
                            If R3.Status = Bced.PromptStatus.OK Then
                                RegPutValue("TaltaZa", S0, "BegNum", R3.Value)
                                Dim Stop0 As Boolean = False
                                Dim Number As Integer = R3.Value
                                ' Picking continues until a point prompt returns anything other
                                ' than OK, such as Enter or Esc.
                                Do Until Stop0
                                    Dim O4 As New Bced.PromptPointOptions(vbCrLf & "DS> Pick Inside (" & Number & "):")
                                    Dim R4 As Bced.PromptPointResult = ActEdt.GetPoint(O4)
                                    If R4.Status = Bced.PromptStatus.OK Then
                                        ' Unlike Grid names, these keys are not padded, so 7 stays
                                        ' "7". The number rises by one for each pick, so keys do
                                        ' not repeat within one run.
                                        P0.Add(Number.ToString, R4.Value)
                                        Number = Number + 1
                                    Else
                                        Stop0 = True
                                    End If
                                Loop
                            End If

                    End Select

                    ' P0 stays empty when the label selection is cancelled or when no point is
                    ' picked.
                    If P0.Count > 0 Then
                        Dim FROIDs As New Dictionary(Of String, Bcdb.ObjectId)
                        ' Echo is muted only while tracing. Afterwards these variables are set
                        ' back to their earlier values.
                        Dim oCmdEcho As Object = BCad.Application.GetSystemVariable("CMDECHO")
                        ' NOMUTT is saved along with CMDECHO so that the Finally block can restore
                        ' both, even if tracing throws.
                        Dim oNoMutt As Object = BCad.Application.GetSystemVariable("NOMUTT")
                        BCad.Application.SetSystemVariable("CMDECHO", 0)
                        BCad.Application.SetSystemVariable("NOMUTT", 1)
                        Try
                        Dim LoopStart As Date = Now()
                        EchoString(ActEdt, "DS> Determining Figure Areas ... ", False)
                        ' DoEvents lets the progress message appear before the trace loop blocks
                        ' the editor.
                        GenSystem.DoEvents()
                        Using Ts1 As Bcdb.Transaction = ActDbs.TransactionManager.StartTransaction
                            Dim MSR As Bcdb.BlockTableRecord = ModelSpace(ActDbs, Bcdb.OpenMode.ForWrite)
                            For Each KVP0 As KeyValuePair(Of String, Point3d) In P0
                                ' The view is centred on the seed at the requested height before
                                ' that seed is traced.
                                If R2.Value > 0 Then ZoomCenter(ActEdt, KVP0.Value, R2.Value)
                                ' Passing False turns island detection off, so only the outer
                                ' boundary around the seed is traced.
                                Dim DBOC As Bcdb.DBObjectCollection = ActEdt.TraceBoundary(KVP0.Value, False)
                                For Each DBO0 As Bcdb.DBObject In DBOC
                                    If TypeOf DBO0 Is Bcdb.Region Then
                                        Dim RP0 As Bcdb.Region = CType(DBO0, Bcdb.Region)
                                        ' A region result is converted into polylines, and only
                                        ' those polylines are added to model space.
                                        Dim DBOC1 As Bcdb.DBObjectCollection = RP0.ToPolylines()
                                        For Each DBO1 As Bcdb.Polyline In DBOC1
                                            MSR.AppendEntity(DBO1)
                                            Ts1.AddNewlyCreatedDBObject(DBO1, True)
                                            ' Dictionary allows one figure per seed key, so only
                                            ' the first polyline of a seed is recorded for naming.
                                            If Not FROIDs.ContainsKey(KVP0.Key) Then FROIDs.Add(KVP0.Key, DBO1.ObjectId)
                                        Next
                                        ' The region itself is never added to the database, so it
                                        ' is disposed here once its polylines are taken.
                                        RP0.Dispose()
                                    ElseIf TypeOf DBO0 Is Bcdb.Polyline Then
                                        Dim PL0 As Bcdb.Polyline = CType(DBO0, Bcdb.Polyline)
                                        MSR.AppendEntity(PL0)
                                        Ts1.AddNewlyCreatedDBObject(PL0, True)
                                        ' Polyline results are added as returned, with the same
                                        ' one-figure-per-key rule as the region case.
                                        If Not FROIDs.ContainsKey(KVP0.Key) Then FROIDs.Add(KVP0.Key, PL0.ObjectId)
                                    End If
                                Next
                            Next
                            ' The traced figures are committed before naming starts, and naming
                            ' runs in its own transaction.
                            Ts1.Commit()
                        End Using
                        ' The elapsed seconds cover the whole trace loop, including any zooming.
                        EchoString(ActEdt, "DS> Determining Figure Areas ... " & Now.Subtract(LoopStart).TotalSeconds.ToString("0.0000 Seconds"), True)
                        GenSystem.DoEvents()
                        Finally
                        BCad.Application.SetSystemVariable("NOMUTT", oNoMutt)
                        BCad.Application.SetSystemVariable("CMDECHO", oCmdEcho)
                        End Try

                        ' Keys whose trace produced nothing are not in FROIDs, so they get no
                        ' figure and are missing from the reported range.
                        If FROIDs.Count > 0 Then
                            Dim Nums As New List(Of String)
                            Using Ts1 As Bcdb.Transaction = ActDbs.TransactionManager.StartTransaction
                                For Each KVP0 As KeyValuePair(Of String, Bcdb.ObjectId) In FROIDs
                                    ' The figure is reopened for write so that SetNameDesc can
                                    ' change its name.
                                    Dim E0 As Bcdb.Entity = CType(KVP0.Value.GetObject(Bcdb.OpenMode.ForWrite), Bcdb.Entity)
                                    Dim SP0 As New StringPair(KVP0.Key, "")
                                    SetNameDesc(E0, SP0)
                                    Nums.Add(KVP0.Key)
                                Next
                                Ts1.Commit()
                            End Using
                            If Nums.Count > 0 Then
                                ' The range report lists every key that received a figure, in the
                                ' order the seeds were gathered.
                                EchoString(ActEdt, "DS> Range: " & Points.RangeString(Nums), True)
                            End If
                        Else
                            ' This message appears when no seed produced a region or polyline.
                            EchoString(ActEdt, "DS> No Resulting Figures Created !!!", True)
                        End If
                    Else
                        EchoString(ActEdt, "DS> No Seed Points Collected !!!", True)
                    End If
                End If
            End If
        End If

    End Sub

End Module
