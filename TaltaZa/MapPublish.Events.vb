' Event handlers for the MapPublish form: they pick colours, the output file and drawing geometry,
' edit the KML block/image grid, and save every option to the registry on close. Geometry
' selection hides the form, prompts in the active editor, stores the chosen ObjectIds in OidLst
' and then shows the form again. KML grid rows are written to a settings file as a header line, a
' count line and one ¦-separated line per row. Loading goes through LoadFile, and the chosen path
' is kept in KmlSet, which is saved on close. Several handlers only switch Enabled on dependent
' controls.
Imports System.IO
Imports System.Text
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports DotNetSupp

Partial Public Class MapPublish
    Inherits Form

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' One handler serves all six colour swatch panels; casting sender to Panel makes each click
    ''' edit only the clicked swatch. The dialog opens on the current colour, and cancelling leaves
    ''' the colour unchanged. FormClosing stores these colours as ARGB integers.
    ''' </summary>
    Private Sub ColChg_Click(sender As Object, e As EventArgs) Handles FtrBak.Click,
                                                                       FtrFor.Click,
                                                                       HdrBak.Click,
                                                                       HdrFor.Click,
                                                                       IndBak.Click,
                                                                       IndFor.Click

        Dim Pnl As Panel = DirectCast(sender, Panel)
        Using ColWpn As New ColorDialog
            ColWpn.FullOpen = True
            ColWpn.Color = Pnl.BackColor
            If ColWpn.ShowDialog = DialogResult.OK Then

                Pnl.BackColor = ColWpn.Color

            End If
        End Using

    End Sub

    Private Sub FilSel_Click(sender As Object, e As EventArgs) Handles FilSel.Click

        Using ObjHtm As New SaveFileDialog
            ' The filter follows the output options: KML with ASCII gives .kml and KML with zipped
            ' gives .kmz. Anything else gives .htm, including OutKml checked while neither KmlAsc
            ' nor KmlZip is checked.
            If OutKml.Checked = True And KmlAsc.Checked = True Then
                ObjHtm.Filter = "Keyhole Markup Language Files (*.kml)|*.kml"
            ElseIf OutKml.Checked = True And KmlZip.Checked = True Then
                ObjHtm.Filter = "Keyhole Markup Zipped Files (*.kmz)|*.kmz"
            Else
                ObjHtm.Filter = "Hypertext Markup Language Files (*.htm)|*.htm"
            End If
            ObjHtm.Title = "Specify Output File"
            ' Seeding the dialog with the current text makes it open on the previously chosen
            ' file.
            ObjHtm.FileName = FilNam.Text

            If ObjHtm.ShowDialog = DialogResult.OK Then

                FilNam.Text = ObjHtm.FileName

            End If
        End Using

    End Sub

    Private Sub GeoSel_Click(sender As Object, e As EventArgs) Handles GeoSel.Click

        ' The form is hidden so the user can select in the drawing; FormShow runs after both
        ' branches, so the form always comes back.
        FormHide(ActEdt, Me, False)

        Dim GeoDta As PromptSelectionResult = ActEdt.GetSelection
        If GeoDta.Status = PromptStatus.OK Then

            ' A new list replaces the old one rather than adding to it.
            Me.OidLst = New List(Of ObjectId)(GeoDta.Value.GetObjectIds)

        Else

            ' A cancelled or failed selection discards any earlier selection instead of keeping
            ' it.
            Me.OidLst.Clear()

        End If

        FormShow(ActEdt, Me, False)

    End Sub

    ''' <summary>
    ''' All three fill options raise this handler, so the value control and its label are enabled
    ''' only while GeoFal is checked.
    ''' </summary>
    Private Sub GeoFillChecksChanged(sender As Object, e As EventArgs) Handles GeoFno.CheckedChanged,
                                                                               GeoFal.CheckedChanged,
                                                                               GeoFda.CheckedChanged

        ' Activate Stuff
        GeoFpv.Enabled = GeoFal.Checked
        GeoFlb.Enabled = GeoFal.Checked

    End Sub

    ''' <summary>
    ''' Both radios are handled because the one being unchecked also raises CheckedChanged. The
    ''' layer list is usable only with GeoUsl, and the select button only with GeoUsd.
    ''' </summary>
    Private Sub GeoOrganizeEvent(sender As Object, e As EventArgs) Handles GeoUsl.CheckedChanged, GeoUsd.CheckedChanged

        GeoLay.Enabled = GeoUsl.Checked
        GeoSel.Enabled = GeoUsd.Checked

    End Sub

    Private Sub GmpBro_Click(sender As Object, e As EventArgs) Handles GmpBro.Click

        GenSystem.FileLaunch("https://developers.google.com/maps/documentation/javascript/tutorial#api_key")

    End Sub

    Private Sub KmlBlk_Click(sender As Object, e As EventArgs) Handles KmlBlk.Click

        ' The picker needs a name-to-description map; every block gets an empty description.
        Dim LstItm As New Dictionary(Of String, String)
        Const Rnd As String = ""

        ' The transaction only wraps reading the block list and is disposed without Commit.
        Using ActDbs.TransactionManager.StartTransaction
            For Each BlkNam As String In BlockList(ActDbs, False, False)
                LstItm.Add(BlkNam, Rnd)
            Next
        End Using

        ' Select Single Block
        Dim NewBlk As String = GenSelectMod.SelectItem("Select Block", LstItm, False)
        ' An empty result means nothing was picked, and the grid is left untouched.
        If NewBlk.Length > 0 Then
            Dim CelAct As DataGridViewCell = KmlGrd.CurrentCell
            ' With no current cell a row is added first, then the name goes into the BlkNam column
            ' of the current cell's row.
            If CelAct Is Nothing Then
                KmlGrd.Rows.Add(1)
            End If
            KmlGrd.Item("BlkNam", KmlGrd.CurrentCell.RowIndex).Value = NewBlk
            ' Marking the cell dirty makes the grid treat the programmatic value as a pending user
            ' edit.
            KmlGrd.NotifyCurrentCellDirty(True)
        End If

    End Sub

    Private Sub KmlBro_Click(sender As Object, e As EventArgs) Handles KmlBro.Click

        SendToBrowser(KmlGrd)

    End Sub

    Private Sub KmlExl_Click(sender As Object, e As EventArgs) Handles KmlExl.Click

        GenDataGrid.SendToExcel(KmlGrd, False)

    End Sub

    Private Sub KmlImg_Click(sender As Object, e As EventArgs) Handles KmlImg.Click

        Using ObjPng As New OpenFileDialog
            ObjPng.Filter = "Portable Network Graphics Files (*.png)|*.png"
            ObjPng.Title = "Select Image File"

            If ObjPng.ShowDialog = DialogResult.OK Then

                ' The chosen path goes into the ImgFil column of the row that holds the current
                ' cell.
                KmlGrd.Item("ImgFil", KmlGrd.CurrentCell.RowIndex).Value = ObjPng.FileName
                KmlGrd.NotifyCurrentCellDirty(True)

            End If
        End Using

    End Sub

    Private Sub KmlLinkOptionChange(sender As Object, e As EventArgs) Handles KmlEmb.CheckedChanged, KmlLnk.CheckedChanged

        ' Width and height settings apply only to embedded images, so they are disabled when
        ' linking is chosen.
        KmlWlb.Enabled = KmlEmb.Checked
        KmlWid.Enabled = KmlEmb.Checked
        KmlHlb.Enabled = KmlEmb.Checked
        KmlHgt.Enabled = KmlEmb.Checked

    End Sub

    Private Sub KmlOpn_Click(sender As Object, e As EventArgs) Handles KmlOpn.Click

        Using LsnSet As New OpenFileDialog
            LsnSet.Filter = "KML Settings (*.mks)|*.mks"
            LsnSet.Title = "Select Settings File"

            If LsnSet.ShowDialog = DialogResult.OK Then

                Me.LoadFile(LsnSet.FileName)
                ' The path is remembered so FormClosing can store it as LstSet.
                Me.KmlSet = LsnSet.FileName

            End If
        End Using

    End Sub

    Private Sub KmlSav_Click(sender As Object, e As EventArgs) Handles KmlSav.Click

        ' The grid's last row is never written, so at least two rows are needed. For example,
        ' RowCount 4 writes a count of 3 and rows 0 to 2.
        If KmlGrd.RowCount > 1 Then

            Using LsnSet As New SaveFileDialog
                LsnSet.Filter = "MapPublish KML Settings (*.mks)|*.mks"
                LsnSet.Title = "Specify Output File"
                ' With no overwrite prompt and append set to False, an existing file is replaced
                ' silently.
                LsnSet.OverwritePrompt = False

                If LsnSet.ShowDialog = DialogResult.OK Then

                    ' The ¦ separator is written in the system default code page, so the file must
                    ' be read back with that same encoding to split correctly.
                    Using SetWrt As New StreamWriter(LsnSet.FileName, False, Encoding.Default)
                        ' Header is FilKey followed by " 1.0", then a line with the row count.
                        SetWrt.WriteLine(Me.FilKey & " 1.0")
                        SetWrt.WriteLine(KmlGrd.RowCount - 1)
                        For EntLoo As Integer = 0 To KmlGrd.RowCount - 2
                            Dim LinBuf As String = ""
                            ' The fields are block name, image file, scale and colour, in that
                            ' order. An empty cell concatenates as an empty string, so each line
                            ' always has four fields.
                            LinBuf &= KmlGrd.Item("BlkNam", EntLoo).Value
                            LinBuf &= "¦"
                            LinBuf &= KmlGrd.Item("ImgFil", EntLoo).Value
                            LinBuf &= "¦"
                            LinBuf &= KmlGrd.Item("ImgScl", EntLoo).Value
                            LinBuf &= "¦"
                            LinBuf &= KmlGrd.Item("ImgCol", EntLoo).Value
                            SetWrt.WriteLine(LinBuf)
                        Next
                        SetWrt.Close()
                    End Using

                End If
            End Using

        Else

            MsgBox("Nothing To Process")

        End If

    End Sub

    Private Sub KmlTbl_Click(sender As Object, e As EventArgs) Handles KmlTbl.Click

        SendToTable(KmlGrd)

    End Sub

    Private Sub KmlWrd_Click(sender As Object, e As EventArgs) Handles KmlWrd.Click

        GenDataGrid.SendToWord(KmlGrd, False)

    End Sub

    Private Sub LayAllNonClick(sender As Object, e As EventArgs) Handles LayNon.Click,
                                                                         LayAll.Click

        ' One handler serves both buttons: sender Is LayAll selects every item, and LayNon clears
        ' every item.
        For LayIdx As Integer = 0 To GeoLay.Items.Count - 1
            GeoLay.SetSelected(LayIdx, sender Is LayAll)
        Next

    End Sub

    Private Sub LeaBak_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LeaBak.SelectedIndexChanged

        ' The same pair runs from the overlay grid handler, always UpdateCheck before UpdateRange.
        UpdateCheck()
        UpdateRange()

    End Sub

    Private Sub LeaOvl_CurrentCellChanged(sender As Object, e As EventArgs) Handles LeaOvl.CurrentCellChanged

        UpdateCheck()
        UpdateRange()

    End Sub

    Private Sub LeaOvl_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles LeaOvl.CurrentCellDirtyStateChanged

        ' A checkbox edit stays uncommitted until the cell loses focus. Committing at once makes a
        ' tick change the cell value immediately.
        If Me.LeaOvl.IsCurrentCellDirty AndAlso _
            Me.LeaOvl.Columns(Me.LeaOvl.CurrentCell.ColumnIndex).CellType.Equals(GetType(DataGridViewCheckBoxCell)) Then
            Me.LeaOvl.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

    End Sub

    ''' <summary>
    ''' Runs on every close, including Cancel and Escape, so options persist even when nothing is
    ''' published. All values go under TaltaZa with ObjKey as the subkey.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "OutKml", Me.OutKml.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "OutLea", Me.OutLea.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "OutGmp", Me.OutGmp.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GmpKey", Me.GmpKey.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GmpOpt", Me.GmpOpt.SelectedIndex)

        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GeoUsd", Me.GeoUsd.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GeoUsl", Me.GeoUsl.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GeoEdg", Me.GeoEdg.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GeoFno", Me.GeoFno.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GeoFal", Me.GeoFal.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GeoFda", Me.GeoFda.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GeoFpv", Me.GeoFpv.Value)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "GeoOvr", Me.GeoOvr.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "ColAdj", Me.ColAdj.Value)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "LinWid", Me.LinWid.Value)

        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "LeaBak", Me.LeaBak.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "FntNam", Me.FntNam.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "FntSiz", Me.FntSiz.Text)
        ' Colours are stored as ARGB integers, since a Color cannot be written directly.
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "FtrBak", Me.FtrBak.BackColor.ToArgb)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "FtrFor", Me.FtrFor.BackColor.ToArgb)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "FtrHgt", Me.FtrHgt.Value)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "FtrTxt", Me.FtrTxt.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "HdrBak", Me.HdrBak.BackColor.ToArgb)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "HdrFor", Me.HdrFor.BackColor.ToArgb)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "HdrHgt", Me.HdrHgt.Value)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "HdrTxt", Me.HdrTxt.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "IndBak", Me.IndBak.BackColor.ToArgb)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "IndFor", Me.IndFor.BackColor.ToArgb)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "IndWid", Me.IndWid.Value)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "IndZom", Me.IndZom.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "ShoNow", Me.ShoNow.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "ZomIni", Me.ZomIni.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "KmlLnk", Me.KmlLnk.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "KmlEmb", Me.KmlEmb.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "KmlWid", Me.KmlWid.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "KmlHgt", Me.KmlHgt.Text)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "KmlAsc", Me.KmlAsc.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "KmlZip", Me.KmlZip.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "KmlPrp", Me.KmlPrp.Checked)
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "KmlNod", Me.KmlNod.Checked)
        ' The last settings file path is stored under the name LstSet, not KmlSet.
        GenRegistry.RegPutValue("TaltaZa", Me.ObjKey, "LstSet", Me.KmlSet)

    End Sub

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Closing here also passes through FormClosing, so Escape saves the options as Cancel
        ' does.
        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

End Class
