''' <summary>
''' Places the text shown in a WinForms WebBrowser into the active drawing as a new MText. The form
''' that hosts the browser is hidden and disabled while the user picks the upper left corner in the
''' editor, then restored. The MText is created in a transaction on the current space. It starts
''' with no wrapping width and is then widened to fit its text.
''' </summary>
Public Module ExtBrowser

    Public Sub SendToMtext(ByVal WrkWeb As System.Windows.Forms.WebBrowser)

        ' check for valid text string
        If DotNetSupp.GenStrings.IsValid(WrkWeb.DocumentText) Then
            ' hide current form
            Dim WrkForm As System.Windows.Forms.Form = Nothing
            ' The form is hidden only when the browser sits in a control tree, and the same test
            ' guards restoring it below, so both branches act on the same form.
            If WrkWeb.Parent IsNot Nothing Then
                WrkForm = WrkWeb.FindForm
                WrkForm.Hide()
                WrkForm.Enabled = False
            End If

            ' ask user for upper left corner point insetion
            Dim PntOpts = New Bricscad.EditorInput.PromptPointOptions(
                vbNewLine & "DS> Pick Upper Left Corner:")
            ' Any status other than OK, such as a cancelled pick, skips the drawing work but still
            ' falls through to restoring the form.
            Dim PntRslt = SupExtEditor.ActEdt.GetPoint(PntOpts)
            Dim Status As Bricscad.EditorInput.PromptStatus = PntRslt.Status

            If Status = Bricscad.EditorInput.PromptStatus.OK Then
                ' assign selected point to variable
                Dim Point3d As Teigha.Geometry.Point3d = PntRslt.Value
                Dim CurDb As Teigha.DatabaseServices.Database = Bricscad.ApplicationServices _
                        .Application.DocumentManager.MdiActiveDocument.Database

                'open table
                Using Trn As Teigha.DatabaseServices.Transaction = CurDb.TransactionManager.StartTransaction
                    'open table for writing
                    Dim BlkTbl As Teigha.DatabaseServices.BlockTable = DirectCast(
                            CurDb.BlockTableId.GetObject(Teigha.DatabaseServices.OpenMode.ForWrite),
                            Teigha.DatabaseServices.BlockTable)
                    'get current space for writing
                    Dim BlkTrc As Teigha.DatabaseServices.BlockTableRecord =
                        DirectCast(Trn.GetObject(CurDb.CurrentSpaceId, Teigha.DatabaseServices.OpenMode.ForWrite),
                                      Teigha.DatabaseServices.BlockTableRecord)

                    ' create autocad MText 
                    Using MxtObj = New Teigha.DatabaseServices.MText
                        MxtObj.SetDatabaseDefaults(CurDb)
                        ' define MText dimension & main data
                        MxtObj.Location = Point3d
                        MxtObj.Attachment = Teigha.DatabaseServices.AttachmentPoint.TopLeft
                        ' Zero width means no wrapping, so each paragraph stays on one line and
                        ' ActualWidth below measures the longest one.
                        MxtObj.Width = 0.0#
                        ' Line breaks become \P, the MText paragraph code, because MText contents
                        ' do not treat vbNewLine as a break.
                        MxtObj.Contents = DotNetSupp.GenBrowser.TextString(WrkWeb).Replace(vbNewLine, "\P")

                        ' apped new object to current space
                        BlkTrc.AppendEntity(MxtObj)
                        Trn.AddNewlyCreatedDBObject(MxtObj, True)
                        ' Width is set only after the entity is in the database, so ActualWidth is
                        ' measured first; a 5 percent margin is added, so text 20 units wide gets
                        ' a width of 21.
                        MxtObj.Width = MxtObj.ActualWidth * 1.05R
                    End Using
                    Trn.Commit()
                End Using
            End If

            ' restore main form
            If WrkWeb.Parent IsNot Nothing Then
                WrkForm.Enabled = True
                WrkForm.Show()
            End If

        Else
            ' Text that fails the validity check gets only an audible beep; no form is hidden and
            ' nothing is drawn.
            Beep()

        End If

    End Sub

End Module
