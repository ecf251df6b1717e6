' Runs an interactive command that exports the vertices of selected profile objects or lightweight
' polylines to a CSV, DXF or DWG file. The output folder, file type, drawing version and
' extents-box switch are read from the registry under the "ProExpFil" key and changed through a
' keyword menu. Each setting is written back as soon as it changes, so the next run starts from
' the last choices. The menu repeats until the user cancels or picks Proceed. Proceed then asks
' for a selection and a file name, reads each object's points inside one transaction on the active
' drawing, and writes the file from them.
Imports DotNetSupp.GenRegistry
Imports System.IO
Imports System.Windows.Forms

Imports Bricscad.Colors
Imports Bricscad.EditorInput
Imports Bricscad.Geometry

Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Holds the export command as a shared routine with no module-level state, so all settings live in
''' locals and the registry.
''' </summary>
Module ProCmdUtils

    ''' <summary>
    ''' Each pass of the loop echoes the current settings and prompts for one option. It then either
    ''' stores a new value or, on Proceed or cancel, ends the loop.
    ''' </summary>
    Public Sub ExportFile()

        Call SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt, "")

        Dim strVerOpt As String
        Dim strAddExt As String
        Dim strTypOpt As String
        Dim strFilPth As String
        Dim strSysCmd As String

        ' Set Defaults

        strSysCmd = "ProExpFil"

        ' The folder falls back to the current drawing's path when no value is stored; type,
        ' version and extents fall back to dXf, 2010 and No.
        strFilPth = RegGetValue("TaltaZa", strSysCmd, "FilPth", SupExtEditor.DwgPath(SupExtEditor.ActEdt))
        strTypOpt = RegGetValue("TaltaZa", strSysCmd, "FilTyp", "dXf")
        strVerOpt = RegGetValue("TaltaZa", strSysCmd, "DwgVer", "2010")
        strAddExt = RegGetValue("TaltaZa", strSysCmd, "AddExt", "No")

        Dim bolQuit As Boolean = False

        Do While bolQuit = False

            ' Echoed at the top of every pass, so after each change the user sees the updated
            ' values before the next prompt.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Type: [" & strTypOpt & "], Version: [" & strVerOpt & "], Extents: [" & strAddExt & "]", True)

            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Folder [" & strFilPth & "]", True)

            ' Get Option

            Dim pKeyOpts As New PromptKeywordOptions(vbCrLf & "DS> Option:")
            pKeyOpts.Keywords.Add("Extents")
            pKeyOpts.Keywords.Add("Folder")
            pKeyOpts.Keywords.Add("Type")
            pKeyOpts.Keywords.Add("Version")
            pKeyOpts.Keywords.Add("Proceed")
            ' Pressing Enter takes Proceed, which returns status OK rather than Keyword. Both
            ' statuses are accepted below, while cancel or any other status ends the loop at the
            ' Else branch.
            pKeyOpts.Keywords.Default = "Proceed"
            Dim pKeyRes As PromptResult = SupExtEditor.ActEdt.GetKeywords(pKeyOpts)

            ' Keep Going ?

            If pKeyRes.Status = PromptStatus.OK Or pKeyRes.Status = PromptStatus.Keyword Then

                Dim strKeyRes As String = pKeyRes.StringResult

                Dim strOptKey As String = strKeyRes

                ' StringResult holds the keyword's full name even when the user types a shorter
                ' form. The cases therefore match the exact spellings added above, including the
                ' mixed-case type names.
                Select Case strOptKey

                    Case "Extents" ' Set Extents Option

                        Dim pKeyOpts2 As New PromptKeywordOptions(vbCrLf & "DS> Extents:")
                        pKeyOpts2.Keywords.Add("Yes")
                        pKeyOpts2.Keywords.Add("No")
                        ' The current value is offered as the default, so pressing Enter keeps it
                        ' and writes the same value back to the registry.
                        pKeyOpts2.Keywords.Default = strAddExt
                        Dim pKeyRes2 As PromptResult = SupExtEditor.ActEdt.GetKeywords(pKeyOpts2)

                        If pKeyRes2.Status = PromptStatus.OK Or pKeyRes2.Status = PromptStatus.Keyword Then

                            Dim strKeyRes2 As String = pKeyRes2.StringResult

                            Dim strOptKey2 As String = strKeyRes2

                            strAddExt = strOptKey2
                            RegPutValue("TaltaZa", strSysCmd, "AddExt", strAddExt)

                        End If

                    Case "Folder" ' Set Output File Folder

                        ' The path is stored only when the user confirms with OK, and new folders
                        ' cannot be created from this dialog.
                        Using pFolderBrowserDialog As New FolderBrowserDialog
                            pFolderBrowserDialog.Description = "Select Output Folder"
                            pFolderBrowserDialog.ShowNewFolderButton = False
                            pFolderBrowserDialog.SelectedPath = strFilPth
                            Dim pDialogResult As DialogResult = pFolderBrowserDialog.ShowDialog()
                            If pDialogResult = System.Windows.Forms.DialogResult.OK Then
                                strFilPth = pFolderBrowserDialog.SelectedPath
                                RegPutValue("TaltaZa", strSysCmd, "FilPth", strFilPth)
                            End If
                        End Using

                    Case "Type" ' Set Output Type Option

                        Dim pKeyOpts2 As New PromptKeywordOptions(vbCrLf & "DS> Format:")
                        pKeyOpts2.Keywords.Add("Csv")
                        pKeyOpts2.Keywords.Add("dXf")
                        pKeyOpts2.Keywords.Add("dWg")
                        ' The default is re-read from the registry rather than taken from
                        ' strTypOpt; both hold the same value because each change is written to
                        ' the registry at once.
                        pKeyOpts2.Keywords.Default = RegGetValue("TaltaZa", strSysCmd, "FilTyp", "dXf")
                        Dim pKeyRes2 As PromptResult = SupExtEditor.ActEdt.GetKeywords(pKeyOpts2)

                        If pKeyRes2.Status = PromptStatus.OK Or pKeyRes2.Status = PromptStatus.Keyword Then

                            Dim strKeyRes2 As String = pKeyRes2.StringResult

                            Dim strOptKey2 As String = strKeyRes2

                            ' The chosen spelling (Csv, dXf or dWg) is what the export branch and
                            ' the save filter later use, so these names must stay in step with the
                            ' Select Case cases below.
                            strTypOpt = strOptKey2
                            RegPutValue("TaltaZa", strSysCmd, "FilTyp", strTypOpt)

                        End If

                    Case "Version" ' Set Version Option

                        Dim pKeyOpts3 As New PromptKeywordOptions(vbCrLf & "DS> Version:")
                        pKeyOpts3.Keywords.Add("2000")
                        pKeyOpts3.Keywords.Add("2004")
                        pKeyOpts3.Keywords.Add("2007")
                        pKeyOpts3.Keywords.Add("2010")
                        pKeyOpts3.Keywords.Add("2013")
                        pKeyOpts3.Keywords.Add("2018")
                        ' The version string is turned into a drawing version by
                        ' SupExtDrawing.DwgVersEnum when a DXF or DWG file is written.
                        pKeyOpts3.Keywords.Default = RegGetValue("TaltaZa", strSysCmd, "DwgVer", strVerOpt)
                        Dim pKeyRes3 As PromptResult = SupExtEditor.ActEdt.GetKeywords(pKeyOpts3)

                        If pKeyRes3.Status = PromptStatus.OK Or pKeyRes3.Status = PromptStatus.Keyword Then

                            Dim strKeyRes3 As String = pKeyRes3.StringResult

                            Dim strOptKey3 As String = strKeyRes3

                            strVerOpt = strOptKey3
                            RegPutValue("TaltaZa", strSysCmd, "DwgVer", strVerOpt)

                        End If

                    Case "Proceed" ' Option to Proceed

                        SupExtEditor.ActEdt.WriteMessage(vbLf & "DS> Select Profile Objects to Export ...")

                        Dim pTypValAry As New List(Of TypedValue)
                        With pTypValAry
                            ' Only profile entities and lightweight polylines can be picked; the
                            ' comma-separated list is matched against entity type names.
                            .Add(New TypedValue(DxfCode.Start, "AECC_PROFILE,LWPOLYLINE"))
                        End With

                        Dim pSelFil As New SelectionFilter(pTypValAry.ToArray)

                        Dim pSelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(pSelFil)

                        If pSelRes.Status = PromptStatus.OK Then

                            Using pSaveFileDialog As New SaveFileDialog

                                With pSaveFileDialog
                                    ' For type dXf the filter becomes "Output File (*.dxf)|*.dxf",
                                    ' since the stored keyword is lowercased.
                                    .Filter = "Output File (*." & strTypOpt.ToLower & ")|*." & strTypOpt.ToLower & ""
                                    .Title = "Designate Output File"
                                    ' A trailing backslash is appended to the stored folder for
                                    ' the dialog's starting directory.
                                    .InitialDirectory = strFilPth & "\"
                                End With

                                If pSaveFileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                                    Dim strProLnkTyp As String = "0"

                                    Dim strGrdTxt As New List(Of String)
                                    Dim intGrdPnt As New List(Of Integer)
                                    Dim pGrdPntLst As New List(Of List(Of Point2d))
                                    Dim pGrdLayNamLst As New Dictionary(Of ObjectId, ObjectId) ' Key is Original, Value is copy

                                    ' The transaction only reads the selected objects and is
                                    ' committed after every object has been processed.
                                    Using pTrans As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction

                                        For Each objId As ObjectId In pSelRes.Value.GetObjectIds

                                            Dim dblCurSta As Double = 0.0 : Dim bolFst As Boolean = False : Dim pCurPntLst As New List(Of Point2d) : Dim pCurLnkExt As New Extents3d
                                            ' The profile's points are its vertices (X station, Y elevation), collected with its extents.
                                            Dim pCurEnt As Entity = pTrans.GetObject(objId, OpenMode.ForRead)
                                            pCurPntLst = GenFigures.GetData(pCurEnt).Select(Function(pVtx) SupExtPoint3d.To2D(pVtx.Point)).ToList : pCurLnkExt = pCurEnt.GeometricExtents

                                            ' A profile needs more than two points to be exported:
                                            ' an object with two vertices is reported by its id
                                            ' and skipped, and it adds nothing to pGrdPntLst.
                                            If pCurPntLst.Count > 2 Then
                                                pGrdPntLst.Add(pCurPntLst)

                                                ' The output is written once per qualifying object,
                                                ' each time from the whole accumulated list, so the
                                                ' file is overwritten and the last write holds every
                                                ' exported object. For example, objects with 3 and
                                                ' then 4 points give a CSV of a header plus 3 rows,
                                                ' which is then rewritten as a header plus 7 rows.
                                                Select Case strTypOpt
                                                    Case "Csv"
                                                        ' Append is False, so each open replaces the file's
                                                        ' contents. Rows are one station, elevation pair per
                                                        ' vertex, with no separator between objects.
                                                        Using pStreamWriter As New StreamWriter(pSaveFileDialog.FileName, False, System.Text.Encoding.Default)
                                                            pStreamWriter.WriteLine("Station,Elevation")
                                                            For Each pPnt As List(Of Point2d) In pGrdPntLst
                                                                For Each pCoo As Point2d In pPnt
                                                                    pStreamWriter.WriteLine("{0},{1}", pCoo.X, pCoo.Y)
                                                                Next
                                                            Next
                                                            pStreamWriter.Close()
                                                        End Using
                                                    Case "dXf", "dWg"
                                                        ' Create Output Drawing
                                                        Dim pDwg As New Database(True, False)
                                                        Using pTransaction As Teigha.DatabaseServices.Transaction = pDwg.TransactionManager.StartTransaction
                                                            Dim pBtr As BlockTableRecord = SupExtDatabase.ModelSpace(pDwg, OpenMode.ForWrite)

                                                            ' Draw PolyLine with Coordinates
                                                            Dim intGrdPntNum As Integer = 0
                                                            For Each pPnt As List(Of Point2d) In pGrdPntLst
                                                                Dim pCurPlyLin As New Polyline
                                                                ' Every polyline goes on the layer named by
                                                                ' strProLnkTyp, which is fixed at "0" above.
                                                                pCurPlyLin.LayerId = SupExtDatabase.LayerAdd(pDwg, strProLnkTyp, -1)
                                                                For intPtNum As Integer = 0 To pPnt.Count - 1
                                                                    ' Each 2D vertex is added in list order with zero
                                                                    ' bulge and zero widths, giving a straight-segment
                                                                    ' polyline of station against elevation.
                                                                    pCurPlyLin.AddVertexAt(intPtNum, pPnt(intPtNum), 0, 0, 0)
                                                                Next
                                                                pBtr.AppendEntity(pCurPlyLin)
                                                                pTransaction.AddNewlyCreatedDBObject(pCurPlyLin, True)
                                                                intGrdPntNum += 1
                                                            Next

                                                            ' Create Extent Lines
                                                            If strAddExt = "Yes" Then
                                                                ' Extents are drawn only when SupExtPoint3d.IsValid
                                                                ' accepts them.
                                                                If SupExtPoint3d.IsValid(pCurLnkExt) Then
                                                                    ' Draw Extent Box
                                                                    Dim pLin0 As New Line(New Point3d(pCurLnkExt.MinPoint.X, pCurLnkExt.MinPoint.Y, 0), New Point3d(pCurLnkExt.MinPoint.X, pCurLnkExt.MaxPoint.Y, 0)) : pBtr.AppendEntity(pLin0) : pTransaction.AddNewlyCreatedDBObject(pLin0, True)
                                                                    Dim pLin1 As New Line(New Point3d(pCurLnkExt.MinPoint.X, pCurLnkExt.MaxPoint.Y, 0), New Point3d(pCurLnkExt.MaxPoint.X, pCurLnkExt.MaxPoint.Y, 0)) : pBtr.AppendEntity(pLin1) : pTransaction.AddNewlyCreatedDBObject(pLin1, True)
                                                                    Dim pLin2 As New Line(New Point3d(pCurLnkExt.MaxPoint.X, pCurLnkExt.MaxPoint.Y, 0), New Point3d(pCurLnkExt.MaxPoint.X, pCurLnkExt.MinPoint.Y, 0)) : pBtr.AppendEntity(pLin2) : pTransaction.AddNewlyCreatedDBObject(pLin2, True)
                                                                    Dim pLin3 As New Line(New Point3d(pCurLnkExt.MaxPoint.X, pCurLnkExt.MinPoint.Y, 0), New Point3d(pCurLnkExt.MinPoint.X, pCurLnkExt.MinPoint.Y, 0)) : pBtr.AppendEntity(pLin3) : pTransaction.AddNewlyCreatedDBObject(pLin3, True)
                                                                End If
                                                            End If

                                                            ' The commit comes before the save below so that the
                                                            ' new polylines and lines are part of the database
                                                            ' that gets written.
                                                            pTransaction.Commit()

                                                        End Using

                                                        ' Save Database
                                                        If strTypOpt = "dXf" Then
                                                            ' DXF output uses the chosen version as mapped by
                                                            ' DwgVersEnum. The DWG branch also zooms the new
                                                            ' drawing to its extents before saving.
                                                            pDwg.DxfOut(pSaveFileDialog.FileName, 16, SupExtDrawing.DwgVersEnum(strVerOpt))
                                                        ElseIf strTypOpt = "dWg" Then
                                                            SupExtDatabase.ZoomExtents(pDwg)
                                                            pDwg.SaveAs(pSaveFileDialog.FileName, SupExtDrawing.DwgVersEnum(strVerOpt))
                                                        End If
                                                End Select

                                            Else
                                                SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Object (" & SupExtObjectId.AsString(objId) & ") No Profile Points Found !!!", True)
                                            End If

                                        Next

                                        pTrans.Commit()

                                    End Using

                                End If

                            End Using

                        End If

                        ' Reached after Proceed whatever the outcome, so a cancelled selection or
                        ' save dialog ends the command rather than returning to the menu.
                        bolQuit = True

                End Select

            Else

                ' Cancelling the main menu ends the command without exporting, and any settings
                ' already changed stay saved in the registry.
                bolQuit = True

            End If

        Loop

    End Sub

End Module
