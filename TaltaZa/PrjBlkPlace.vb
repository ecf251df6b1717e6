Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Places a block of the drawing at each latitude/longitude row of the grid (decimal degrees or
''' degrees-minutes-seconds, elevation optional), transformed into the drawing system.
''' </summary>
Public Class PrjBlkPlace

    ''' <summary>
    ''' Registry key under which the last chosen block name is kept.
    ''' </summary>
    Private Const CmdNam As String = "PrjBlkPlc"

    Private Sub PrjBlkPlace_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            ' The block names are read inside a transaction that is never committed, since nothing
            ' is changed.
            BlkNam.Items.AddRange(SupExtDatabase.BlockList(ActDbs, False, False).ToArray)
        End Using
        Dim OldBlk As String = GenRegistry.RegGetValue("TaltaZa", CmdNam, "BlkNam", "")
        ' The last used block is selected if the drawing still has it, otherwise the first block.
        ' With no blocks nothing is selected, and BtnPlc then refuses to run.
        If BlkNam.Items.Contains(OldBlk) Then BlkNam.SelectedItem = OldBlk Else If BlkNam.Items.Count > 0 Then BlkNam.SelectedIndex = 0
    End Sub

    Private Sub BtnPlc_Click(sender As Object, e As EventArgs) Handles BtnPlc.Click
        If BlkNam.SelectedItem Is Nothing Then
            EchoString(ActEdt, "DS> No Block Selected!", True)
            Exit Sub
        End If
        ' * Every row read first, so a bad row places nothing
        Dim GeoLst As New List(Of Point3d)
        For Each CurRow As DataGridViewRow In CrdGrd.Rows
            ' An empty cell, such as one on the grid's new-row line, reads as an empty string
            ' instead of failing on ToString.
            Dim LatTxt As String = If(CurRow.Cells(ColLat.Index).Value, "").ToString
            Dim LonTxt As String = If(CurRow.Cells(ColLon.Index).Value, "").ToString
            Dim ElvTxt As String = If(CurRow.Cells(ColElv.Index).Value, "").ToString
            ' A row with both latitude and longitude empty is skipped, so blank rows are allowed.
            ' A row with only one of the two fails to read below.
            If GenStrings.IsInvalid(LatTxt) AndAlso GenStrings.IsInvalid(LonTxt) Then Continue For
            Dim LatDeg As Double, LonDeg As Double, ElvVal As Double = 0
            ' Latitude and longitude must both read. An elevation is read only when one is typed,
            ' otherwise it stays 0.
            If Not PrjCoordEntry.ReadValue(LatTxt, True, LatDeg) OrElse Not PrjCoordEntry.ReadValue(LonTxt, True, LonDeg) OrElse
               (GenStrings.IsValid(ElvTxt) AndAlso Not PrjCoordEntry.ReadValue(ElvTxt, False, ElvVal)) Then
                EchoString(ActEdt, "DS> Invalid Row " & (CurRow.Index + 1) & ": " & LatTxt & ", " & LonTxt, True)
                Exit Sub
            End If
            ' Points are stored with X as longitude and Y as latitude, the order FromLatLon takes.
            GeoLst.Add(New Point3d(LonDeg, LatDeg, ElvVal))
        Next
        ' The block name is saved only once every row has been read.
        GenRegistry.RegPutValue("TaltaZa", CmdNam, "BlkNam", BlkNam.SelectedItem.ToString)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            Dim BlkRec As BlockTableRecord = SupExtDatabase.BlockRecByName(ActDbs, BlkNam.SelectedItem.ToString, OpenMode.ForRead)
            For Each GeoPnt As Point3d In GeoLst
                ' Each block is inserted at scale 1 and rotation 0, with no attribute values.
                SupExtBlockRec.AddInsert(ActSpc, BlkRec, FromLatLon(GeoPnt), 1.0, 0.0, Nothing)
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> (" & GeoLst.Count & ") " & BlkNam.SelectedItem.ToString & " Blocks Placed", True)
        DialogResult = DialogResult.OK
    End Sub

End Class
