' Commands that move point data between the active drawing and delimited text files, rotate, scale
' and re-coordinate entities, convert a typed value between units, and manage named views defined
' by view frame entities. In the point, rotate and scale commands every prompt comes before the
' transaction that changes the drawing, so cancelling any prompt leaves the drawing as it was.
' Where geometry is read or rewritten point by point, SupExtTransform.GetPoints and SetPoints do
' the work, so only the points they return are exported, scaled or transformed. Last answers are
' kept in the registry under TaltaZa and offered as defaults on the next run. ViewFrameViews keeps
' its current view in the module field CurVueNam between runs, and ViewFrameData supplies the
' frame names and outlines it needs.
Imports System.Windows.Forms
Imports Bricscad.EditorInput
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TDDb = Teigha.DatabaseServices
Imports TDApp = Bricscad.ApplicationServices.Application

''' <summary>
''' Command bodies for the TaltaZa add-on. Each Sub that reads or changes the drawing opens its own
''' transaction on the active database.
''' </summary>
Public Module GenCmdUtils

    ''' <summary>
    ''' Asks for the selection first and the target file second, so cancelling either ends the
    ''' command before any file is created. Points are written one per line, in selection-set order
    ''' and then in the order GetPoints returns them; the chosen filter decides the separator and
    ''' the axis order.
    ''' </summary>
    Public Sub PointExport()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim Res As Bricscad.EditorInput.PromptSelectionResult
        Res = ActEdt.GetSelection
        ' Any status other than OK, including Escape, ends the command here.
        If Res.Status <> Bricscad.EditorInput.PromptStatus.OK Then Exit Sub
        Dim Dlg As New SaveFileDialog
        ' FilterIndex is 1-based, so these four entries map in order to Cases 1 to 4 below; they
        ' share the same extensions and differ only in what the writer emits.
        Dlg.Filter = "Ascii X,Y,Z File|*.asc;*.csv;*.txt|" &
                     "Ascii X Y Z File|*.asc;*.csv;*.txt|" &
                     "Ascii Y,X,Z File|*.asc;*.csv;*.txt|" &
                     "Ascii Y X Z File|*.asc;*.csv;*.txt"
        Dlg.Title = "Select Data File"
        If Dlg.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
            ' False opens the file for overwrite rather than append, and Encoding.Default is the
            ' same encoding PointImport reads with.
            Using Writer As New IO.StreamWriter(Dlg.FileName, False, System.Text.Encoding.Default)
                For Each ObjId As ObjectId In Res.Value.GetObjectIds

                    ' Opened read-only through the transaction above; only its ObjectId is passed
                    ' on to GetPoints.
                    Dim M_Ent As Entity = ObjId.GetObject(OpenMode.ForRead)

                    Dim M_Pnts As List(Of Point3d) = SupExtTransform.GetPoints(M_Ent.ObjectId)

                    For Each M_Pnt In M_Pnts
                        ' Example, in a culture whose decimal separator is a point: (500.0, 300.0,
                        ' 12.5) is written as 500,300,12.5 for filter 1 and as 300 500 12.5 for
                        ' filter 4, because cases 3 and 4 swap X and Y.
                        Select Case Dlg.FilterIndex
                            Case 1
                                Writer.WriteLine($"{M_Pnt.X},{M_Pnt.Y},{M_Pnt.Z}")
                            Case 2
                                Writer.WriteLine($"{M_Pnt.X} {M_Pnt.Y} {M_Pnt.Z}")
                            Case 3
                                Writer.WriteLine($"{M_Pnt.Y},{M_Pnt.X},{M_Pnt.Z}")
                            Case 4
                                Writer.WriteLine($"{M_Pnt.Y} {M_Pnt.X} {M_Pnt.Z}")
                        End Select
                    Next
                Next
                Writer.Close()
            End Using

            ' Nothing in the drawing was changed, so the commit only ends the read-only
            ' transaction.
            M_Tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Reads a delimited text file line by line and appends one DBPoint to model space for each
    ''' line with enough fields, all in one transaction that is committed after the whole file is
    ''' read. The chosen filter tells which fields hold easting, northing and elevation, and whether
    ''' a leading point-label field comes first.
    ''' </summary>
    Public Sub PointImport()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim Dlg As New OpenFileDialog
        ' Filter order gives FilterIndex 1 to 4. ENZ and NEZ need three fields; PENZ and PNEZ need
        ' four, because their first field is a label that is never read.
        Dlg.Filter = "Ascii ENZ File|*.asc;*.csv;*.txt|" &
                     "Ascii NEZ File|*.asc;*.csv;*.txt|" &
                     "Ascii PENZ File|*.asc;*.csv;*.txt|" &
                     "Ascii PNEZ File|*.asc;*.csv;*.txt"
        Dlg.Title = "Select Data File"
        If Dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' M_Count and M_OldLoc drive the progress bar. M_OneNum, M_TwoNum and M_ThrNum become the
        ' X, Y and Z of each new point.
        Dim M_Count As Integer
        Dim M_OldLoc As Integer
        Dim M_OneNum As Double
        Dim M_TwoNum As Double
        Dim M_ThrNum As Double

        ' Stays unset until a line shows a separator. Once found, that separator is used for every
        ' later line, so a file must keep one separator throughout.
        Dim M_Sep As String = ""
        Dim M_Line As String

        ' The bar is given 100 steps; ProgressStop after the transaction closes ends it.
        SupExtEditor.ProgressInit(SupExtEditor.ActEdt, "Reading: ", 100L)

        Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
            ' Model space is opened for write once, before reading, and every new point is
            ' appended to it.
            Dim M_Btr As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Using Reader As New IO.StreamReader(Dlg.FileName, System.Text.Encoding.Default)
                ' Peek returns -1 only at end of stream, so every line is read, blank ones
                ' included.
                Do While (Reader.Peek() >= 0)
                    M_Line = Reader.ReadLine
                    ' Space is checked before comma and tab, so a line such as "10.5, 20.5, 3.0"
                    ' makes space the separator.
                    If Not GenStrings.IsValid(M_Sep) Then
                        If M_Line.Contains(" ") Then
                            M_Sep = " "
                        ElseIf M_Line.Contains(",") Then
                            M_Sep = ","
                        ElseIf M_Line.Contains(vbTab) Then
                            M_Sep = vbTab
                        End If
                    End If

                    ' Consecutive separators produce empty fields, which count toward the field
                    ' total and shift the positions of later values.
                    Dim M_List As List(Of String) = New List(Of String)(M_Line.Split(M_Sep))

                    ' Lines with too few fields, such as blank lines, add no point. Example for
                    ' PENZ: "P7 500.0 300.0 12.5" gives four fields, so X is 500.0 from field 1, Y
                    ' is 300.0 from field 2 and Z is 12.5 from field 3.
                    If M_List.Count >= If(Dlg.FilterIndex >= 3, 4, 3) Then
                        ' The inner count checks repeat the outer test, so each branch assigns all
                        ' three values. ENZ takes X from field 0 and Y from field 1; NEZ reverses
                        ' them, so field 0 becomes Y.
                        If Dlg.FilterIndex = 1 Then
                            If M_List.Count >= 3 Then
                                M_TwoNum = GenStrings.ToDouble(M_List(1))
                                M_OneNum = GenStrings.ToDouble(M_List(0))
                                M_ThrNum = GenStrings.ToDouble(M_List(2))
                            End If
                        ElseIf Dlg.FilterIndex = 2 Then
                            If M_List.Count >= 3 Then
                                M_TwoNum = GenStrings.ToDouble(M_List(0))
                                M_OneNum = GenStrings.ToDouble(M_List(1))
                                M_ThrNum = GenStrings.ToDouble(M_List(2))
                            End If
                        ElseIf Dlg.FilterIndex = 3 Then
                            If M_List.Count >= 4 Then
                                M_TwoNum = GenStrings.ToDouble(M_List(2))
                                M_OneNum = GenStrings.ToDouble(M_List(1))
                                M_ThrNum = GenStrings.ToDouble(M_List(3))
                            End If
                        ElseIf Dlg.FilterIndex = 4 Then
                            ' PNEZ reads field 1 as northing (Y) and field 2 as easting (X), the
                            ' reverse of PENZ.
                            If M_List.Count >= 4 Then
                                M_TwoNum = GenStrings.ToDouble(M_List(1))
                                M_OneNum = GenStrings.ToDouble(M_List(2))
                                M_ThrNum = GenStrings.ToDouble(M_List(3))
                            End If
                        End If

                    Dim M_Pnt As New Point3d(M_OneNum, M_TwoNum, M_ThrNum)

                    ' The point is appended to model space and registered with the transaction
                    ' before the Using block ends. This is the order the database API needs for a
                    ' new object to survive the commit.
                    Using M_DbPnt As New DBPoint(M_Pnt)
                        ' SetDatabaseDefaults gives the point the drawing's current defaults, such
                        ' as its current layer.
                        M_DbPnt.SetDatabaseDefaults()
                        M_Btr.AppendEntity(M_DbPnt)
                        M_Tx.AddNewlyCreatedDBObject(M_DbPnt, True)
                    End Using
                    End If

                    ' GenStream.Percentage computes the count from the reader. The bar moves only
                    ' when that value rises, so short lines do not each bump it.
                    M_Count = GenStream.Percentage(Reader)

                    If M_Count > M_OldLoc Then
                        SupExtEditor.ProgressBump(SupExtEditor.ActEdt)
                        M_OldLoc = M_Count
                    End If
                Loop
                Reader.Close()
            End Using
            ' Commit happens only after the whole file is read. An exception mid-file disposes the
            ' transaction uncommitted, and no point from that run remains.
            M_Tx.Commit()
        End Using

        SupExtEditor.ProgressStop(SupExtEditor.ActEdt)
    End Sub

    ''' <summary>
    ''' Rotates every entity in model space, not a selection, about a base point by the difference
    ''' between two directions the user gives. Entities on locked layers are skipped and reported
    ''' once at the end.
    ''' </summary>
    Public Sub RotateDwg()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim Opnt As Point3d
        Dim SrcDir As Double
        Dim TarDir As Double
        Dim Rotate As Double
        Dim IsLocked As Boolean

        SrcDir = ComSupport.GetDirection(ActEdt, "Source Direction", "SrcDir")

        ' A NaN result from ComSupport.GetDirection ends the command before anything changes. The
        ' same check follows the target direction.
        If Double.IsNaN(SrcDir) Then Exit Sub

        TarDir = ComSupport.GetDirection(ActEdt, "Target Direction", "TarDir")

        If Double.IsNaN(TarDir) Then Exit Sub

        ' The origin is the fallback base point. Enter (AllowNone), or any status other than OK
        ' and Cancel, keeps it, matching the [0,0] shown in the prompt.
        Opnt = Point3d.Origin

        Dim M_Opts As Bricscad.EditorInput.PromptPointOptions

        M_Opts = New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Base Point [0,0]:")
        M_Opts.AllowNone = True

        Dim M_Rslt As Bricscad.EditorInput.PromptPointResult

        M_Rslt = ActEdt.GetPoint(M_Opts)

        If M_Rslt.Status = Bricscad.EditorInput.PromptStatus.Cancel Then Exit Sub
        If M_Rslt.Status = Bricscad.EditorInput.PromptStatus.OK Then Opnt = M_Rslt.Value

        IsLocked = False
        ' The angle is formed from TarDir and SrcDir by GenDouble.Subtract. It is echoed before
        ' the drawing changes: in radians, in degrees through ToDegrees, and in DMS through
        ' FmtDmsAng.
        Rotate = DotNetSupp.GenDouble.Subtract(TarDir, SrcDir)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, _
                                $"DS> Rotating " & _
                                $"RAD:[{Rotate.ToString("N6")}], " & _
                                $" DD:[{GenDouble.ToDegrees(Rotate).ToString("N6")}], " & _
                                $" DMS:[{GenFormat.FmtDmsAng(GenDouble.ToDegrees(Rotate), 2).ToString}]", True)

        Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
            ' Model space is opened read-only for iteration. Each entity is upgraded to write on
            ' its own, and only when its layer is unlocked.
            Dim M_Btr As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForRead)
            For Each Ntt As ObjectId In M_Btr

                Dim M_Ent As Entity = Ntt.GetObject(OpenMode.ForRead)

                If Ntt.IsValid Then

                    Try
                        Dim M_LayTbl As LayerTableRecord
                        ' The layer record decides. A locked layer sets IsLocked and leaves the
                        ' entity untouched, so the warning after commit appears once however many
                        ' entities were skipped.
                        M_LayTbl = M_Ent.LayerId.GetObject(OpenMode.ForRead)

                        If M_LayTbl.IsLocked = False Then
                            M_Ent.UpgradeOpen()
                            ' The axis (0,0,1) turns entities in the world XY plane about Opnt,
                            ' counterclockwise seen from +Z for a positive angle. Example: Pi/2
                            ' about the origin moves a point at (10,0,0) to (0,10,0).
                            M_Ent.TransformBy(Matrix3d.Rotation(Rotate, New Vector3d(0, 0, 1), Opnt))
                        Else
                            IsLocked = True
                        End If

                    Catch ex As Exception
                    End Try

                End If

            Next

            M_Tx.Commit()
        End Using

        ' Shown after the commit, so unlocked entities stay rotated even when this warning
        ' appears.
        If IsLocked Then
            MsgBox("One or More Layers Locked ... Objects Skipped !!!", MsgBoxStyle.Exclamation, "TaltaZa")
        End If

    End Sub

    ''' <summary>
    ''' Scales selected entities uniformly by the factor between two unit codes, about a base point.
    ''' Both unit prompts default to the project's current unit code. A factor of exactly 1.0 stops
    ''' the command before a selection is asked for.
    ''' </summary>
    Public Sub ScaleUnits()

        SupExtEditor.ShowTextScreen(SupExtEditor.ActEdt)

        ' Lists every unit code with its name on the text screen, so the user can look up codes
        ' for the two prompts below. Each code is formatted to width 3 by GenStrings.RightChars.
        For Each ix As Integer In SupExtUnits.UnitList()
            SupExtEditor.EchoString(SupExtEditor.ActEdt, GenStrings.RightChars(ix.ToString, 3, " ") & ". " & SupExtUnits.UnitName(ix), True)
        Next

        Dim M_CurDef As Integer

        M_CurDef = Project.SystemDetails("").UniVal

        Dim M_IntOpts1 As New Bricscad.EditorInput.PromptIntegerOptions("DS> Current Units:")
        Dim M_IntRslt1 As Bricscad.EditorInput.PromptIntegerResult
        M_IntOpts1.DefaultValue = M_CurDef
        M_IntRslt1 = ActEdt.GetInteger(M_IntOpts1)

        If M_IntRslt1.Status = PromptStatus.OK Then
            Dim M_IntOpts2 As New Bricscad.EditorInput.PromptIntegerOptions("DS> Target Units:")
            Dim M_IntRslt2 As Bricscad.EditorInput.PromptIntegerResult
            M_IntOpts2.DefaultValue = M_CurDef
            M_IntRslt2 = ActEdt.GetInteger(M_IntOpts2)

            If M_IntRslt2.Status = PromptStatus.OK Then
                Dim M_Scale As Double
                ' The current unit goes first and the target second; the resulting factor
                ' multiplies distances from the base point.
                M_Scale = SupExtUnits.UnitScale(M_IntRslt1.Value, M_IntRslt2.Value)

                ' Equals is an exact comparison, so a factor such as 0.9999999 still goes ahead.
                If Not M_Scale.Equals(1.0) Then
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Resulting Scale Factor: " & M_Scale.ToString, True)

                    Dim M_SelRslt As Bricscad.EditorInput.PromptSelectionResult
                    M_SelRslt = ActEdt.GetSelection()
                    If M_SelRslt.Status <> PromptStatus.OK Then Exit Sub

                    Dim M_PntOpts As Bricscad.EditorInput.PromptPointOptions
                    M_PntOpts = New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Base Point <0.0,0.0,0.0>:")
                    M_PntOpts.AllowNone = True

                    Dim M_PntRslt As Bricscad.EditorInput.PromptPointResult
                    M_PntRslt = ActEdt.GetPoint(M_PntOpts)
                    If M_PntRslt.Status = PromptStatus.Cancel Then Exit Sub
                    ' Enter without a point (None) is accepted like a pick; any status other than
                    ' OK and None ends the command.
                    If M_PntRslt.Status <> PromptStatus.OK And M_PntRslt.Status <> PromptStatus.None Then Exit Sub

                    Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
                        Dim M_ObjId As ObjectId
                        Dim M_Ent As TDDb.Entity
                        For Each M_ObjId In M_SelRslt.Value.GetObjectIds
                            ' The last argument, forceOpenOnLockedLayer, is True, so entities on
                            ' locked layers are scaled too, unlike in RotateDwg. Erased objects
                            ' are not opened.
                            M_Ent = M_Tx.GetObject(M_ObjId, OpenMode.ForWrite, False, True)
                            ' Example: a factor of 1000 about base (10,0,0) moves a point at
                            ' (11,0,0) to (1010,0,0).
                            M_Ent.TransformBy(Matrix3d.Scaling(M_Scale, M_PntRslt.Value))
                        Next
                        M_Tx.Commit()
                    End Using
                Else
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Resulting Scale Factor is 1.0, Aborting", True)
                    Exit Sub
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Scales selected entities by separate X, Y and Z factors about a base point. It rewrites each
    ''' entity's points instead of using Matrix3d.Scaling, which takes a single factor. The factors
    ''' default to the last accepted values, stored under GenSclXyz.
    ''' </summary>
    Public Sub ScaleXYZ()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim M_RegSub As String = "GenSclXyz"

        Dim M_SelRslt As Bricscad.EditorInput.PromptSelectionResult
        M_SelRslt = ActEdt.GetSelection()
        If M_SelRslt.Status <> PromptStatus.OK Then Exit Sub

        Dim M_PntOpts As Bricscad.EditorInput.PromptPointOptions
        M_PntOpts = New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "DS> Base Point <0.0,0.0,0.0>:")
        M_PntOpts.AllowNone = True

        Dim M_PntRslt As Bricscad.EditorInput.PromptPointResult
        M_PntRslt = ActEdt.GetPoint(M_PntOpts)
        If M_PntRslt.Status = PromptStatus.Cancel Then Exit Sub
        If M_PntRslt.Status <> PromptStatus.OK And M_PntRslt.Status <> PromptStatus.None Then Exit Sub

        Dim M_DblOpts_1 As Bricscad.EditorInput.PromptDoubleOptions
        Dim M_DblRslt_1 As Bricscad.EditorInput.PromptDoubleResult

        M_DblOpts_1 = New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> X-Scale Factor:")
        ' HorDef, VerDef and ElvDef hold the X, Y and Z factors; each falls back to 1.0 if it was
        ' never saved.
        M_DblOpts_1.DefaultValue = GenRegistry.RegGetValue("TaltaZa", M_RegSub, "HorDef", 1.0)

        M_DblRslt_1 = ActEdt.GetDouble(M_DblOpts_1)
        If M_DblRslt_1.Status = PromptStatus.Cancel Then Exit Sub
        If M_DblRslt_1.Status <> PromptStatus.OK Then Exit Sub

        Dim M_DblOpts_2 As Bricscad.EditorInput.PromptDoubleOptions
        Dim M_DblRslt_2 As Bricscad.EditorInput.PromptDoubleResult

        M_DblOpts_2 = New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Y-Scale Factor:")
        M_DblOpts_2.DefaultValue = GenRegistry.RegGetValue("TaltaZa", M_RegSub, "VerDef", 1.0)
        M_DblRslt_2 = ActEdt.GetDouble(M_DblOpts_2)
        If M_DblRslt_2.Status = PromptStatus.Cancel Then Exit Sub
        If M_DblRslt_2.Status <> PromptStatus.OK Then Exit Sub

        Dim M_DblOpts_3 As Bricscad.EditorInput.PromptDoubleOptions
        Dim M_DblRslt_3 As Bricscad.EditorInput.PromptDoubleResult

        M_DblOpts_3 = New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Z-Scale Factor:")
        M_DblOpts_3.DefaultValue = GenRegistry.RegGetValue("TaltaZa", M_RegSub, "ElvDef", 1.0)
        M_DblRslt_3 = ActEdt.GetDouble(M_DblOpts_3)
        If M_DblRslt_3.Status = PromptStatus.Cancel Then Exit Sub
        If M_DblRslt_3.Status <> PromptStatus.OK Then Exit Sub

        ' All three exactly 1.0 would change nothing, so the command stops before writing
        ' anything.
        If M_DblRslt_1.Value = 1.0 And M_DblRslt_2.Value = 1.0 And M_DblRslt_3.Value = 1.0 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> All scale factors at 1.0, nothing to do!", True)
            Exit Sub
        End If

        ' Equal factors make a uniform scale, which is left to SCALE. For example 2, 2, 2 stops
        ' here, while 2, 2, 1 goes on.
        If M_DblRslt_1.Value = M_DblRslt_2.Value And M_DblRslt_2.Value = M_DblRslt_3.Value Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> All scale factors are equal, use SCALE command!", True)
            Exit Sub
        End If

        ' Saved only after both checks pass, so a rejected set of factors does not become the next
        ' default.
        GenRegistry.RegPutValue("TaltaZa", "GenSclXyz", "HorDef", M_DblRslt_1.Value)
        GenRegistry.RegPutValue("TaltaZa", "GenSclXyz", "VerDef", M_DblRslt_2.Value)
        GenRegistry.RegPutValue("TaltaZa", "GenSclXyz", "ElvDef", M_DblRslt_3.Value)

        Dim M_Scale As Double
        ' The mean of the X and Y factors is passed to SetPoints together with the points.
        ' Example: X 2.0 and Y 4.0 give 3.0; Z plays no part.
        M_Scale = GenDouble.DivideBy(GenDouble.Add(M_DblRslt_1.Value, M_DblRslt_2.Value), 2.0)

        Dim M_Scale3d As New Scale3d(M_DblRslt_1.Value, M_DblRslt_2.Value, M_DblRslt_3.Value)

        Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()

            For Each M_ObjId As ObjectId In M_SelRslt.Value.GetObjectIds
                ' Opened for write with forceOpenOnLockedLayer True, so entities on locked layers
                ' are changed as well.
                Dim M_Ent As Entity = M_Tx.GetObject(M_ObjId, OpenMode.ForWrite, False, True)
                Dim M_Pnts As List(Of Point3d)
                M_Pnts = SupExtTransform.GetPoints(M_Ent.ObjectId)
                If M_Pnts.Count > 0 Then
                    Dim M_TmpPnts As New List(Of Point3d)
                    For Each TmpPnt In M_Pnts
                        ' SupExtPoint3d.ScaleBy scales each point about the base point using the
                        ' three axis factors together.
                        M_TmpPnts.Add(SupExtPoint3d.ScaleBy(TmpPnt, M_PntRslt.Value, M_Scale3d))
                    Next
                    SupExtTransform.SetPoints(M_Ent.ObjectId, M_TmpPnts, M_Scale)
                Else
                    ' An entity for which GetPoints returns no points is left unchanged, and its
                    ' type name is shown on the command line.
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> Request Support for ({M_Ent.GetType.Name})", True)
                End If
            Next

            M_Tx.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Fits a coordinate transformation from three point pairs, each an old-system point and its
    ''' new-system point, and applies it to the points of selected entities. It then shows a summary
    ''' report, optionally a per-point report, and saves the pairs so the next run can Recall them.
    ''' Method and definition choices are remembered under ObjCrdTrn.
    ''' </summary>
    Public Sub Transform()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim M_Transform As New CoordTransform

        Dim M_OldPnts As List(Of Point3d)
        Dim M_NewPnts As List(Of Point3d)

        Dim M_RegSub As String = "ObjCrdTrn"
        Dim M_CanRec As Boolean
        Dim M_CalOpt As Integer

        M_OldPnts = New List(Of Point3d)
        M_NewPnts = New List(Of Point3d)

        ' CanRec becomes True only at the end of a run that transformed a selection, so Recall is
        ' offered only after such a run. CalOpt falls back to 2, Helmert.
        M_CanRec = GenRegistry.RegGetValue("TaltaZa", M_RegSub, "CanRec", False)
        M_CalOpt = GenRegistry.RegGetValue("TaltaZa", M_RegSub, "CalOpt", 2)

        Dim M_MthOpts As New Bricscad.EditorInput.PromptKeywordOptions(vbCrLf & "DS> Transform Method")
        M_MthOpts.Keywords.Add("Affine")
        M_MthOpts.Keywords.Add("Helmert")
        M_MthOpts.Keywords.Add("Sixparm")
        ' Choose is 1-based, so stored values 1, 2 and 3 pick Affine, Helmert and Sixparm. The
        ' Select Case below writes back the same numbering.
        M_MthOpts.Keywords.Default = Choose(CType(M_CalOpt, Double), "Affine", "Helmert", "Sixparm")

        Dim M_MthRslt As Bricscad.EditorInput.PromptResult
        M_MthRslt = ActEdt.GetKeywords(M_MthOpts)

        If M_MthRslt.Status = PromptStatus.OK Then
            Select Case M_MthRslt.StringResult
                Case "Affine"
                    M_CalOpt = 1
                Case "Helmert"
                    M_CalOpt = 2
                Case "Sixparm"
                    M_CalOpt = 3
            End Select

            GenRegistry.RegPutValue("TaltaZa", M_RegSub, "CalOpt", M_CalOpt)

            Dim M_DefOpts As New Bricscad.EditorInput.PromptKeywordOptions(vbCrLf & "DS> Definition Option")
            M_DefOpts.Keywords.Add("Lines")
            M_DefOpts.Keywords.Add("Points")
            If M_CanRec Then M_DefOpts.Keywords.Add("Recall")
            M_DefOpts.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", M_RegSub, "DefOpt", "Lines")

            Dim M_DefRslt As Bricscad.EditorInput.PromptResult
            M_DefRslt = ActEdt.GetKeywords(M_DefOpts)

            If M_DefRslt.Status = PromptStatus.OK Then
                GenRegistry.RegPutValue("TaltaZa", M_RegSub, "DefOpt", M_DefRslt.StringResult)

                Dim M_CanTrn As Boolean
                M_CanTrn = False

                Select Case M_DefRslt.StringResult
                    Case "Lines"
                        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select (3) Lines in Desired Order ...")

                        Dim M_Tps As List(Of TypedValue) = New List(Of TypedValue)
                        ' DXF group 0 is the entity type, so only LINE entities can be selected.
                        M_Tps.Add(New TypedValue(CType(0, DxfCode), "LINE"))
                        Dim M_Flt As New SelectionFilter(M_Tps.ToArray)
                        Dim M_Rslt As Bricscad.EditorInput.PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(M_Flt)

                        If M_Rslt.Status = PromptStatus.OK Then
                            ' Exactly three lines are required. Any other count leaves M_CanTrn
                            ' False, and the command ends with the Points Not Set message.
                            If M_Rslt.Value.GetObjectIds.Length = 3 Then

                                Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()

                                    ' L numbers the lines in the order the selection set returns
                                    ' them. For each line, the start point is the old-system point
                                    ' and the end point is the new-system point of that pair.
                                    ' Example: a line from (0,0) to (100,50) says old (0,0) maps
                                    ' to new (100,50).
                                    Dim L As Integer = 1
                                    For Each M_ObjId As ObjectId In M_Rslt.Value.GetObjectIds
                                        Dim M_Line As Line = M_ObjId.GetObject(OpenMode.ForWrite)

                                        Select Case L
                                            Case 1
                                                M_Transform.FirstPointSystemA = M_Line.StartPoint
                                                M_Transform.FirstPointSystemB = M_Line.EndPoint
                                            Case 2
                                                M_Transform.SecondPointSystemA = M_Line.StartPoint
                                                M_Transform.SecondPointSystemB = M_Line.EndPoint
                                            Case 3
                                                M_Transform.ThirdPointSystemA = M_Line.StartPoint
                                                M_Transform.ThirdPointSystemB = M_Line.EndPoint
                                        End Select
                                        L += 1
                                    Next

                                    M_Tx.Commit()
                                    M_CanTrn = True
                                End Using
                            End If
                        End If
                    Case "Points"
                        ' Six picks in fixed order: three old-system points, then three new-system
                        ' points. Pick n and pick n+3 form pair n. Cancelling any pick leaves
                        ' M_CanTrn False.
                        Dim M_PntRslt1 As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbCrLf & "DS> First Point Old System:")
                        If M_PntRslt1.Status = PromptStatus.OK Then

                            Dim M_PntRslt2 As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbCrLf & "DS> Second Point Old System:")
                            If M_PntRslt2.Status = PromptStatus.OK Then

                                Dim M_PntRslt3 As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbCrLf & "DS> Third Point Old System:")
                                If M_PntRslt3.Status = PromptStatus.OK Then

                                    Dim M_PntRslt4 As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbCrLf & "DS> First Point New System:")
                                    If M_PntRslt4.Status = PromptStatus.OK Then

                                        Dim M_PntRslt5 As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbCrLf & "DS> Second Point New System:")
                                        If M_PntRslt5.Status = PromptStatus.OK Then

                                            Dim M_PntRslt6 As Bricscad.EditorInput.PromptPointResult = SupExtEditor.ActEdt.GetPoint(vbCrLf & "DS> Third Point New System:")
                                            If M_PntRslt6.Status = PromptStatus.OK Then

                                                M_Transform.FirstPointSystemA = M_PntRslt1.Value
                                                M_Transform.FirstPointSystemB = M_PntRslt4.Value

                                                M_Transform.SecondPointSystemA = M_PntRslt2.Value
                                                M_Transform.SecondPointSystemB = M_PntRslt5.Value

                                                M_Transform.ThirdPointSystemA = M_PntRslt3.Value
                                                M_Transform.ThirdPointSystemB = M_PntRslt6.Value

                                                M_CanTrn = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ' Reloads the six points saved as strings at the end of the last run that
                    ' transformed a selection. The fallback strings apply only when a key is
                    ' missing.
                    Case "Recall"
                        SupExtPoint3d.SetByString(M_Transform.FirstPointSystemA, GenRegistry.RegGetValue("TaltaZa", M_RegSub, "FPSA", "0,0,0"))
                        SupExtPoint3d.SetByString(M_Transform.FirstPointSystemB, GenRegistry.RegGetValue("TaltaZa", M_RegSub, "FPSB", "0,0,0"))
                        SupExtPoint3d.SetByString(M_Transform.SecondPointSystemA, GenRegistry.RegGetValue("TaltaZa", M_RegSub, "SPSA", "0,1,0"))
                        SupExtPoint3d.SetByString(M_Transform.SecondPointSystemB, GenRegistry.RegGetValue("TaltaZa", M_RegSub, "SPSB", "0,1,0"))
                        SupExtPoint3d.SetByString(M_Transform.ThirdPointSystemA, GenRegistry.RegGetValue("TaltaZa", M_RegSub, "TPSA", "1,0,0"))
                        SupExtPoint3d.SetByString(M_Transform.ThirdPointSystemB, GenRegistry.RegGetValue("TaltaZa", M_RegSub, "TPSB", "1,0,0"))
                        M_CanTrn = True
                End Select

                If M_CanTrn Then

                    ' Interpolate fits the transformation from the three pairs using the chosen
                    ' method (1 Affine, 2 Helmert, 3 Sixparm). Its scale, rotation and translation
                    ' results are read below.
                    M_Transform.Interpolate(M_CalOpt)

                    ' ScaleX and ScaleY are treated as offsets from unit scale, as in the report,
                    ' which also adds 1.0 to each. Example: ScaleX 0.002 and ScaleY 0.004 give an
                    ' average of 1.003.
                    Dim M_AvgScl As Double = GenDouble.Add(GenDouble.MultiplyBy(GenDouble.Add(M_Transform.ScaleX, M_Transform.ScaleY), 0.5), 1.0)

                    SupExtEditor.ActEdt.WriteMessage("DS> Select Objects ...")
                    Dim M_Rslt As Bricscad.EditorInput.PromptSelectionResult = SupExtEditor.ActEdt.GetSelection()

                    ' Cancelling this selection skips the transformation, both reports and the
                    ' saving of the point pairs.
                    If M_Rslt.Status = PromptStatus.OK Then

                        Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()

                            For Each M_ObjId As ObjectId In M_Rslt.Value.GetObjectIds
                                Dim M_Ent As Entity = M_ObjId.GetObject(OpenMode.ForWrite)
                                Dim M_Pnts As List(Of Point3d)
                                M_Pnts = SupExtTransform.GetPoints(M_Ent.ObjectId)
                                ' M_OldPnts takes a copy of the points before Transform is called
                                ' on the list, and M_NewPnts a copy after. The two lists grow in
                                ' step, so index i in each refers to the same point in the detail
                                ' report. SetPoints writes back the list as it stands after
                                ' Transform.
                                M_OldPnts.AddRange(M_Pnts.ToArray)
                                M_Transform.Transform(M_Pnts)
                                M_NewPnts.AddRange(M_Pnts.ToArray)
                                ' M_AvgScl goes to SetPoints with the points, just as the mean
                                ' scale does in ScaleXYZ.
                                SupExtTransform.SetPoints(M_Ent.ObjectId, M_Pnts, M_AvgScl)
                            Next

                            M_Tx.Commit()

                        End Using

                        ' The grid is built in memory as a two-column table and passed to
                        ' SupExtDataGrid.PromptOutput, with its Tag text carried along.
                        Using LstRpt As New DataGridView
                            LstRpt.AllowUserToAddRows = False
                            LstRpt.RowHeadersVisible = False
                            LstRpt.Columns.Add("COL000", "Field")
                            LstRpt.Columns.Add("COL001", "Value")
                            LstRpt.Tag = "Tranformation Report"
                            LstRpt.Rows.Add("", "")
                            LstRpt.Rows.Add("Point1 Old System", SupExtPoint3d.ToStringXYZ(M_Transform.FirstPointSystemA, ""))
                            LstRpt.Rows.Add("Point2 Old System", SupExtPoint3d.ToStringXYZ(M_Transform.SecondPointSystemA, ""))
                            LstRpt.Rows.Add("Point3 Old System", SupExtPoint3d.ToStringXYZ(M_Transform.ThirdPointSystemA, ""))
                            LstRpt.Rows.Add("Point1 New System", SupExtPoint3d.ToStringXYZ(M_Transform.FirstPointSystemB, ""))
                            LstRpt.Rows.Add("Point2 New System", SupExtPoint3d.ToStringXYZ(M_Transform.SecondPointSystemB, ""))
                            LstRpt.Rows.Add("Point3 New System", SupExtPoint3d.ToStringXYZ(M_Transform.ThirdPointSystemB, ""))
                            ' Scale rows add 1.0 to ScaleX, ScaleY and ScaleZ, rotations are
                            ' converted from radians by ToDegrees, and translations are shown as
                            ' returned.
                            LstRpt.Rows.Add("Scale X Axis", (GenDouble.Add(M_Transform.ScaleX, 1.0).ToString))
                            LstRpt.Rows.Add("Scale Y Axis", (GenDouble.Add(M_Transform.ScaleY, 1.0).ToString))
                            LstRpt.Rows.Add("Scale Z Axis", (GenDouble.Add(M_Transform.ScaleZ, 1.0).ToString))
                            LstRpt.Rows.Add("Average XY Scale", M_AvgScl.ToString)
                            LstRpt.Rows.Add("Rotate X Axis", GenDouble.ToDegrees(M_Transform.RotationX).ToString)
                            LstRpt.Rows.Add("Rotate Y Axis", GenDouble.ToDegrees(M_Transform.RotationY).ToString)
                            LstRpt.Rows.Add("Rotate Z Axis", GenDouble.ToDegrees(M_Transform.RotationZ).ToString)
                            LstRpt.Rows.Add("Transform X Axis", M_Transform.TranslationX.ToString)
                            LstRpt.Rows.Add("Transform Y Axis", M_Transform.TranslationY.ToString)
                            LstRpt.Rows.Add("Transform Z Axis", M_Transform.TranslationZ.ToString)
                            SupExtDataGrid.PromptOutput(LstRpt)
                        End Using

                        ' The per-point report defaults to No, since it has one row for every
                        ' transformed point.
                        Dim M_OptRpt As New Bricscad.EditorInput.PromptKeywordOptions(vbCrLf & "DS> Generate Point Transform Report")
                        M_OptRpt.Keywords.Add("Yes")
                        M_OptRpt.Keywords.Add("No")
                        M_OptRpt.Keywords.Default = "No"
                        Dim M_RsltRpt As Bricscad.EditorInput.PromptResult
                        M_RsltRpt = ActEdt.GetKeywords(M_OptRpt)
                        If M_RsltRpt.Status = PromptStatus.OK AndAlso M_RsltRpt.StringResult = "Yes" Then
                            Using DtlRpt As New DataGridView
                                DtlRpt.AllowUserToAddRows = False
                                DtlRpt.RowHeadersVisible = False
                                DtlRpt.Columns.Add("COL000", "OldNorth")
                                DtlRpt.Columns.Add("COL001", "OldEast")
                                DtlRpt.Columns.Add("COL002", "NewNorth")
                                DtlRpt.Columns.Add("COL003", "NewEast")
                                DtlRpt.Columns.Add("COL004", "Azimuth")
                                DtlRpt.Columns.Add("COL005", "Distance")
                                DtlRpt.Tag = "Point Transform Report"

                                ' Columns list Y as North and X as East. Azimuth and distance run
                                ' from each old point to its new point, so each row shows how far,
                                ' and in which direction, that point moved.
                                For El As Integer = 0 To M_OldPnts.Count - 1
                                    Dim OldPnt As Point3d = M_OldPnts(El)
                                    Dim NewPnt As Point3d = M_NewPnts(El)
                                    Dim RowLoc As Integer = DtlRpt.Rows.Add
                                    DtlRpt(0, RowLoc).Value = OldPnt.Y.ToString("0.000")
                                    DtlRpt(1, RowLoc).Value = OldPnt.X.ToString("0.000")
                                    DtlRpt(2, RowLoc).Value = NewPnt.Y.ToString("0.000")
                                    DtlRpt(3, RowLoc).Value = NewPnt.X.ToString("0.000")
                                    DtlRpt(4, RowLoc).Value = GenFormat.FmtDmsAng(ExtMath.Azimuth(OldPnt, NewPnt), 0)
                                    DtlRpt(5, RowLoc).Value = ExtMath.Distance(OldPnt, NewPnt, False).ToString("0.000")
                                Next
                                SupExtDataGrid.PromptOutput(DtlRpt)
                            End Using
                        End If

                        ' Saved only after a selection has been transformed, so Recall reloads the
                        ' pairs of the last run that changed objects.
                        GenRegistry.RegPutValue("TaltaZa", M_RegSub, "CanRec", True)
                        GenRegistry.RegPutValue("TaltaZa", M_RegSub, "FPSA", SupExtPoint3d.ToStringXYZ(M_Transform.FirstPointSystemA, ""))
                        GenRegistry.RegPutValue("TaltaZa", M_RegSub, "FPSB", SupExtPoint3d.ToStringXYZ(M_Transform.FirstPointSystemB, ""))
                        GenRegistry.RegPutValue("TaltaZa", M_RegSub, "SPSA", SupExtPoint3d.ToStringXYZ(M_Transform.SecondPointSystemA, ""))
                        GenRegistry.RegPutValue("TaltaZa", M_RegSub, "SPSB", SupExtPoint3d.ToStringXYZ(M_Transform.SecondPointSystemB, ""))
                        GenRegistry.RegPutValue("TaltaZa", M_RegSub, "TPSA", SupExtPoint3d.ToStringXYZ(M_Transform.ThirdPointSystemA, ""))
                        GenRegistry.RegPutValue("TaltaZa", M_RegSub, "TPSB", SupExtPoint3d.ToStringXYZ(M_Transform.ThirdPointSystemB, ""))
                    End If
                Else
                    ' Reached when the Lines or Points input ended early, or when the selection
                    ' did not hold exactly three lines.
                    SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Points Not Set !!!", True)
                End If
            End If
        End If

        M_Transform = Nothing
    End Sub

    ''' <summary>
    ''' Converts one typed value from an alternate unit into the project's current unit. The result
    ''' is passed, followed by a carriage return, to SupExtEditor.SendCommand. The alternate unit is
    ''' remembered under AppGenSet as AltUni.
    ''' </summary>
    Public Sub UnitConvert()
        Dim M_CurDef As Integer = Project.SystemDetails("").UniVal
        Dim M_IntOpts1 As New Bricscad.EditorInput.PromptIntegerOptions("DS> Alternate Units:")
        M_IntOpts1.DefaultValue = GenRegistry.RegGetValue("TaltaZa", "AppGenSet", "AltUni", M_CurDef)
        Dim M_IntRslt1 As Bricscad.EditorInput.PromptIntegerResult
        M_IntRslt1 = ActEdt.GetInteger(M_IntOpts1)

        If M_IntRslt1.Status <> Bricscad.EditorInput.PromptStatus.OK Then Exit Sub

        GenRegistry.RegPutValue("TaltaZa", "AppGenSet", "AltUni", M_IntRslt1.Value)

        Dim M_Scale As Double
        ' The order here is alternate then current, the reverse of ScaleUnits (current then
        ' target), so the factor carries values from the alternate unit into the current one.
        ' Example: with a factor of 2.5, entering 4 sends 10.
        M_Scale = SupExtUnits.UnitScale(M_IntRslt1.Value, M_CurDef)
        SupExtEditor.EchoString(SupExtEditor.ActEdt, ">>DS> Resulting Scale Factor: " & M_Scale.ToString, True)

        Dim M_DblOpts As New Bricscad.EditorInput.PromptDoubleOptions(vbCrLf & "DS> Convert Value:")
        Dim M_DblRslt As Bricscad.EditorInput.PromptDoubleResult
        M_DblRslt = ActEdt.GetDouble(M_DblOpts)
        If M_DblRslt.Status <> Bricscad.EditorInput.PromptStatus.OK Then Exit Sub

        Dim M_Value As Double = M_DblRslt.Value * M_Scale
        Dim M_Return As String = M_Value.ToString & vbCr

        SupExtEditor.SendCommand(SupExtEditor.ActEdt, M_Return, False, True, True)

    End Sub

    ''' <summary>
    ''' This holds the name of the view last set, moved to or restored. As a module field it keeps its
    ''' value between runs of the command while the program stays loaded. Previous and Next
    ''' therefore continue from where the last run stopped.
    ''' </summary>
    Private CurVueNam As String = ""

    ''' <summary>
    ''' Reads a view frame through its graphics: the corners of its outline and its name (empty when
    ''' it shows none, or for another entity).
    ''' </summary>
    Private Function ViewFrameData(FrmEnt As TDDb.Entity, ByRef FrmPts As List(Of Point3d)) As String
        ViewFrameData = ""
        ' The DXF class name picks out view frame entities. For any other entity the function
        ' returns an empty name and does not assign FrmPts.
        If FrmEnt.ObjectId.ObjectClass.DxfName <> "AECC_VIEWFRAME" Then Exit Function
        Dim PrtCol As New DBObjectCollection
        ' Explode fills PrtCol with new entities that are not in the database, so each one is
        ' disposed after it is read; the frame itself is not changed.
        FrmEnt.Explode(PrtCol)
        For Each PrtEnt As TDDb.Entity In PrtCol
            ' If the frame yields several polylines or texts, the last of each wins, since each
            ' match overwrites the earlier one.
            If TypeOf PrtEnt Is TDDb.Polyline Then FrmPts = SupExtEntity.Points(PrtEnt, New PointParms(-1))
            If TypeOf PrtEnt Is DBText Then ViewFrameData = CType(PrtEnt, DBText).TextString
            PrtEnt.Dispose()
        Next
    End Function

    ''' <summary>
    ''' Runs a keyword loop over named views built from view frames. Set creates or updates one view
    ''' per selected frame. Restore goes to the view of one picked frame. Previous and Next step
    ''' through all views in sorted order, wrapping around. Ucs toggles aligning the UCS to each
    ''' restored view, and World resets twist and UCS. The loop ends only on eXit or Cancel.
    ''' </summary>
    Public Sub ViewFrameViews()

        SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim M_Exit As Boolean
        Dim M_RegKey As String
        Dim M_SetUcs As Boolean

        M_RegKey = "GenFrmVue"
        ' SetUcs persists between runs; the Ucs keyword flips it and saves it.
        M_SetUcs = GenRegistry.RegGetValue("TaltaZa", M_RegKey, "SetUcs", False)

        M_Exit = False

        While M_Exit = False

            SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> Current:{CurVueNam}, Ucs:{M_SetUcs.ToString}", True)

            Dim M_Opts As New Bricscad.EditorInput.PromptKeywordOptions(vbCrLf & "DS> Options: ")
            M_Opts.Keywords.Add("Previous")
            M_Opts.Keywords.Add("Next")
            M_Opts.Keywords.Add("Restore")
            M_Opts.Keywords.Add("Set")
            M_Opts.Keywords.Add("Ucs")
            M_Opts.Keywords.Add("World")
            M_Opts.Keywords.Add("eXit")
            M_Opts.AllowNone = True
            ' The default keyword is the option chosen last, saved as PriOpt after each OK answer.
            M_Opts.Keywords.Default = GenRegistry.RegGetValue("TaltaZa", M_RegKey, "PriOpt", "Set")
            Dim M_Rslt As Bricscad.EditorInput.PromptResult = ActEdt.GetKeywords(M_Opts)

            ' A status other than OK and Cancel falls through both branches, and the prompt
            ' repeats.
            If M_Rslt.Status = Bricscad.EditorInput.PromptStatus.OK Then

                GenRegistry.RegPutValue("TaltaZa", M_RegKey, "PriOpt", M_Rslt.StringResult)

                Select Case M_Rslt.StringResult

                    Case "Previous"
                        If GenStrings.IsValid(CurVueNam) Then

                            SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> Moving From [{CurVueNam}].", True)

                            Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()

                                ' The list is rebuilt and sorted on each step, so views added or
                                ' removed between steps are taken into account. Example: with the
                                ' sorted list A, B, C and current A, Previous moves to C; from C,
                                ' Next moves back to A.
                                Dim M_VueLst As List(Of String) = SupExtDatabase.ViewList(SupExtDatabase.ActDbs)
                                GenStrings.SortNumericAlpha(M_VueLst)
                                ' If the current name is no longer among the views, nothing moves
                                ' and CurVueNam keeps its value.
                                If M_VueLst.Contains(CurVueNam) Then
                                    Dim ViwTblLoc As Integer = M_VueLst.IndexOf(CurVueNam)
                                    If ViwTblLoc = 0 Then
                                        CurVueNam = M_VueLst(M_VueLst.Count - 1)
                                    Else
                                        CurVueNam = M_VueLst(ViwTblLoc - 1)
                                    End If
                                    Dim M_Vue As TDDb.ViewTableRecord
                                    Dim M_VueTbl As TDDb.ViewTable = SupExtDatabase.ActDbs.ViewTableId.GetObject(OpenMode.ForRead)
                                    If M_VueTbl.Has(CurVueNam) Then
                                        M_Vue = M_VueTbl(CurVueNam).GetObject(OpenMode.ForWrite)
                                        ActEdt.SetCurrentView(M_Vue)
                                        SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> View [{CurVueNam}] Restored.", True)
                                    End If
                                End If

                                M_Tx.Commit()
                            End Using

                            ' With the Ucs toggle on, the UCS is set to the view just restored.
                            ' CMDECHO is switched off so the command's prompts are not echoed. It
                            ' is then set back to what it was before.
                            If M_SetUcs = True Then
                                Dim M_CmdEcho As Object = TDApp.GetSystemVariable("CMDECHO")
                                TDApp.SetSystemVariable("CMDECHO", 0)
                                Using M_Cmds As New ResultBuffer
                                    ' _UCS with its _V option aligns the UCS to the current view.
                                    ' The leading underscores select the English command and
                                    ' option names.
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), "_UCS"))
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), "_V"))
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), ""))
                                    SupExtEditor.RunCommand(M_Cmds)
                                End Using
                                TDApp.SetSystemVariable("CMDECHO", M_CmdEcho)
                            End If

                        End If

                    Case "Next"
                        If GenStrings.IsValid(CurVueNam) Then

                            SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> Moving From [{CurVueNam}].", True)

                            Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
                                Dim M_VueLst As List(Of String) = SupExtDatabase.ViewList(SupExtDatabase.ActDbs)
                                GenStrings.SortNumericAlpha(M_VueLst)
                                If M_VueLst.Contains(CurVueNam) Then
                                    Dim ViwTblLoc As Integer = M_VueLst.IndexOf(CurVueNam)
                                    ' Mirror of Previous: the last entry wraps to index 0.
                                    If ViwTblLoc = M_VueLst.Count - 1 Then
                                        CurVueNam = M_VueLst(0)
                                    Else
                                        CurVueNam = M_VueLst(ViwTblLoc + 1)
                                    End If
                                    Dim M_Vue As TDDb.ViewTableRecord
                                    Dim M_VueTbl As TDDb.ViewTable = SupExtDatabase.ActDbs.ViewTableId.GetObject(OpenMode.ForRead)
                                    If M_VueTbl.Has(CurVueNam) Then
                                        M_Vue = M_VueTbl(CurVueNam).GetObject(OpenMode.ForWrite)
                                        ActEdt.SetCurrentView(M_Vue)
                                        SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> View [{CurVueNam}] Restored.", True)
                                    End If
                                End If
                                M_Tx.Commit()
                            End Using

                            ' Same UCS step as in Previous. It runs whenever the toggle is on,
                            ' even when no view was restored.
                            If M_SetUcs = True Then
                                Dim M_CmdEcho As Object = TDApp.GetSystemVariable("CMDECHO")
                                TDApp.SetSystemVariable("CMDECHO", 0)
                                Using M_Cmds As New ResultBuffer
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), "_UCS"))
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), "_V"))
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), ""))
                                    SupExtEditor.RunCommand(M_Cmds)
                                End Using
                                TDApp.SetSystemVariable("CMDECHO", M_CmdEcho)
                            End If

                        End If

                    Case "Restore"
                        Dim ObjOpt As New Bricscad.EditorInput.PromptEntityOptions(vbLf + "DS> Select ViewFrame: ")
                        ObjOpt.SetRejectMessage(vbLf + "DS> Selection Error !")
                        ' Any entity can be picked. CurVueNam is replaced by the picked frame's
                        ' name even when no view has that name, so a later Previous or Next starts
                        ' from it and, not finding it in the list, leaves the view as it is.
                        Dim ObjRes As Bricscad.EditorInput.PromptEntityResult = SupExtEditor.ActEdt.GetEntity(ObjOpt)
                        If ObjRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
                            Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
                                Dim VueTbl As TDDb.ViewTable = SupExtDatabase.ActDbs.ViewTableId.GetObject(OpenMode.ForRead)
                                ' * The picked frame's view becomes the current one
                                CurVueNam = ViewFrameData(ObjRes.ObjectId.GetObject(OpenMode.ForRead), New List(Of Point3d))
                                If VueTbl.Has(CurVueNam) Then
                                    Dim M_Vue As TDDb.ViewTableRecord = VueTbl(CurVueNam).GetObject(OpenMode.ForWrite)
                                    SupExtEditor.ActEdt.SetCurrentView(M_Vue)
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> View [{CurVueNam}] Restored.", True)
                                Else
                                    SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> View [{CurVueNam}] Not Found !!!", True)
                                End If
                                M_Tx.Commit()
                            End Using

                            ' Runs whenever the toggle is on, even after the Not Found message.
                            If M_SetUcs = True Then
                                Dim M_CmdEcho As Object = TDApp.GetSystemVariable("CMDECHO")
                                TDApp.SetSystemVariable("CMDECHO", 0)
                                Using M_Cmds As New ResultBuffer
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), "_UCS"))
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), "_V"))
                                    M_Cmds.Add(New TypedValue(CInt(LispDataType.Text), ""))
                                    SupExtEditor.RunCommand(M_Cmds)
                                End Using
                                TDApp.SetSystemVariable("CMDECHO", M_CmdEcho)
                            End If

                        End If

                    Case "Set"
                        Dim TypVals As New List(Of TDDb.TypedValue)
                        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Select ViewFrame Objects", True)
                        ' DxfCode.Start is group 0, the entity type, so only AECC_VIEWFRAME
                        ' objects pass the filter, the same class that ViewFrameData checks.
                        TypVals.Add(New TypedValue(CInt(DxfCode.Start), "AECC_VIEWFRAME"))
                        Dim SelFlt As New Bricscad.EditorInput.SelectionFilter(TypVals.ToArray)
                        Dim SelRes As Bricscad.EditorInput.PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(SelFlt)

                        If SelRes.Status = PromptStatus.OK Then
                            Dim VueCnt As Integer = 0
                            Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()
                                Dim VueTbl As TDDb.ViewTable = SupExtDatabase.ActDbs.ViewTableId.GetObject(OpenMode.ForRead)
                                For Each M_ObjId As ObjectId In SelRes.Value.GetObjectIds
                                    Dim M_Ent As TDDb.Entity = M_ObjId.GetObject(OpenMode.ForWrite)
                                    Dim M_Pnts As New List(Of Point3d)
                                    Dim VueNam As String = ViewFrameData(M_Ent, M_Pnts)
                                    Dim VueIds As ObjectId = ObjectId.Null
                                    Dim Vtbl As TDDb.ViewTableRecord = Nothing
                                    ' An existing view of the same name is updated in place.
                                    ' Otherwise a new record is added, and the view table is
                                    ' upgraded to write only in that case. Two frames with the
                                    ' same name therefore end with the rectangle of the later one.
                                    If VueTbl.Has(VueNam) Then
                                        Vtbl = VueTbl(VueNam).GetObject(OpenMode.ForWrite)
                                    Else
                                        Vtbl = New TDDb.ViewTableRecord
                                        Vtbl.Name = VueNam
                                        VueTbl.UpgradeOpen()
                                        VueTbl.Add(Vtbl)
                                        M_Tx.AddNewlyCreatedDBObject(Vtbl, True)
                                    End If
                                    ' The view is fitted to the outline corners that ViewFrameData
                                    ' read from the frame.
                                    SupExtViews.SetByRectangle(Vtbl, M_Pnts)
                                    SupExtEditor.SetStatus(SupExtEditor.ActEdt, $"DS> View [{VueNam}] Set")
                                    ' After the loop, CurVueNam holds the name of the last frame
                                    ' processed, so Previous and Next continue from there.
                                    CurVueNam = VueNam
                                    VueCnt += 1
                                Next
                                M_Tx.Commit()
                            End Using
                            ' The status text set for each frame is cleared once all frames are
                            ' done.
                            SupExtEditor.SetStatus(SupExtEditor.ActEdt, "")
                            SupExtEditor.EchoString(SupExtEditor.ActEdt, $"DS> Total of ({VueCnt}) Views Created/Updated.", True)
                        End If

                    Case "Ucs"
                        M_SetUcs = Not M_SetUcs
                        GenRegistry.RegPutValue("TaltaZa", M_RegKey, "SetUcs", M_SetUcs)

                    Case "World"
                        Using M_Tx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction()

                            Dim M_Vue As ViewTableRecord
                            Dim M_Dir As Vector3d
                            Dim M_Perp As Vector3d
                            Dim M_Fwd As Vector3d
                            Dim M_Mtx As Matrix3d

                            ' The view record comes from the editor, not from the transaction.
                            ' Twist and UCS are reset on it, and it is applied back before the UCS
                            ' matrix is built from its direction and target.
                            M_Vue = SupExtEditor.ActEdt.GetCurrentView
                            M_Vue.ViewTwist = 0.0
                            M_Vue.SetUcsToWorld()
                            SupExtEditor.ActEdt.SetCurrentView(M_Vue)
                            M_Dir = M_Vue.ViewDirection
                            M_Perp = M_Dir.GetPerpendicularVector
                            M_Fwd = M_Perp.CrossProduct(M_Dir.Negate)
                            ' The UCS is rebuilt with its origin at the view target and its Z axis
                            ' along the view direction. X and Y come from a perpendicular of that
                            ' direction and their cross product, so the UCS lies in the view plane.
                            M_Mtx = Matrix3d.AlignCoordinateSystem( _
                                Point3d.Origin, _
                                Vector3d.XAxis, _
                                Vector3d.YAxis, _
                                Vector3d.ZAxis, _
                                M_Vue.Target, _
                                M_Perp, _
                                M_Fwd, _
                                M_Dir)
                            SupExtEditor.ActEdt.CurrentUserCoordinateSystem = M_Mtx

                            M_Tx.Commit()
                        End Using
                        ' SNAPANG is reset to 0 so snap and grid line up with the world-aligned
                        ' view; the zoom then brings the whole drawing into view.
                        TDApp.SetSystemVariable("SNAPANG", 0.0)
                        SupExtEditor.ZoomExtents(SupExtEditor.ActEdt)

                    Case "eXit"
                        M_Exit = True
                        Exit Sub
                End Select

            ElseIf M_Rslt.Status = Bricscad.EditorInput.PromptStatus.Cancel Then
                ' Escape at the options prompt ends the command, just as eXit does.
                M_Exit = True
                Exit Sub
            End If

        End While
    End Sub


End Module
