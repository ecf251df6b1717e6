' Windows form for managing the drawing's linetypes. FillList reads the linetypes and their
' descriptions into LtpDic, shows the current one, and rebuilds the list from LtpDic's keys. The
' list and the description label both read from LtpDic. Each button handler opens its own
' transaction, changes the database, and then calls FillList, so the list always matches the
' drawing. Loading skips names the table already has, and deleting erases only what Purge reports
' as unused.
Imports System.IO
Imports DotNetSupp
Imports Teigha.DatabaseServices

''' <summary>
''' Linetype manager: lists the drawing's linetypes, loads the new ones of a .lin file, sets the
''' current linetype and deletes the selected linetypes the drawing does not use.
''' </summary>
Partial Public Class GenLtpMan

#Region " Class Members "

    ''' <summary>
    ''' Registry key under which the last .lin folder is remembered.
    ''' </summary>
    Dim ObjKey As String = "GenLtpMan"
    ''' <summary>The drawing's linetypes (ByLayer/ByBlock left out) and their descriptions.</summary>
    Dim LtpDic As New Dictionary(Of String, String)

#End Region ' Class Members

#Region " AutoCAD Procedures "

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        FillList()
    End Sub

    Private Sub LtpLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LtpLst.SelectedIndexChanged
        If LtpLst.SelectedItem Is Nothing Then
            DscLab.Text = ""
        Else
            ' The list holds exactly LtpDic's keys, so the selected item's text is always a valid
            ' key here.
            DscLab.Text = LtpDic(LtpLst.SelectedItem.ToString)
        End If
    End Sub

    Private Sub LtpLod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LtpLod.Click
        Dim LinFil As String
        Using Dlg As New OpenFileDialog
            Dlg.Filter = "Linetype File (*.lin)|*.lin"
            Dlg.Title = "Select Linetype File"
            ' The remembered folder starts out empty and is applied only while it still exists on
            ' disk.
            Dim LinFol As String = RegGetValue("TaltaZa", ObjKey, "LinFol", "")
            If Directory.Exists(LinFol) Then Dlg.InitialDirectory = LinFol
            If Dlg.ShowDialog <> DialogResult.OK Then Exit Sub
            LinFil = Dlg.FileName
        End Using
        ' The folder is stored only after a file was chosen, since a cancelled dialog exits above.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LinFol", Path.GetDirectoryName(LinFil))

        ' * The linetypes of the file ("*NAME,description" lines) the drawing lacks
        Dim LodCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim LtpTbl As LinetypeTable = ActTrn.GetObject(ActDbs.LinetypeTableId, OpenMode.ForRead)
            For Each LinTxt As String In File.ReadAllLines(LinFil)
                If Not LinTxt.StartsWith("*") Then Continue For
                ' The name is the text between the asterisk and the first comma, e.g.
                ' "*DASHED,Dashed __ __" gives "DASHED"; a bare "*" gives an empty name and is
                ' skipped.
                Dim LtpNam As String = LinTxt.Substring(1).Split(","c)(0).Trim
                If LtpNam = "" OrElse LtpTbl.Has(LtpNam) Then Continue For
                ActDbs.LoadLineTypeFile(LtpNam, LinFil)
                LodCnt += 1
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> Loaded (" & LodCnt & ") Linetypes.", True)
        FillList()
    End Sub

    Private Sub LtpCur_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LtpCur.Click
        If LtpLst.SelectedItem Is Nothing Then Exit Sub
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim LtpTbl As LinetypeTable = ActTrn.GetObject(ActDbs.LinetypeTableId, OpenMode.ForRead)
            ' The selected name is a key of the linetype table, so the indexer returns its record
            ' id.
            ActDbs.Celtype = LtpTbl(LtpLst.SelectedItem.ToString)
            ActTrn.Commit()
        End Using
        FillList()
    End Sub

    Private Sub LtpDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LtpDel.Click
        If LtpLst.SelectedItems.Count = 0 Then Exit Sub
        Dim DelCnt As Integer = 0
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim LtpTbl As LinetypeTable = ActTrn.GetObject(ActDbs.LinetypeTableId, OpenMode.ForRead)
            Dim IdsCol As New ObjectIdCollection
            For Each LtpNam As Object In LtpLst.SelectedItems
                IdsCol.Add(LtpTbl(LtpNam.ToString))
            Next
            ' * Purge keeps the linetypes in use (by entities, layers, current, standard) out
            ActDbs.Purge(IdsCol)
            ' After Purge only the unused ids remain in the collection, so each one can be erased
            ' and counted.
            For Each LtpOid As ObjectId In IdsCol
                ActTrn.GetObject(LtpOid, OpenMode.ForWrite).Erase()
                DelCnt += 1
            Next
            ActTrn.Commit()
        End Using
        ' Selected count minus deleted count gives the in-use count, e.g. 5 selected and 3 erased
        ' reports 2 in use. The selection must be read before FillList clears the list.
        EchoString(ActEdt, "DS> Deleted (" & DelCnt & ") Linetypes, (" & LtpLst.SelectedItems.Count - DelCnt & ") In Use.", True)
        FillList()
    End Sub

    ''' <summary>Fill the list with the drawing's linetypes and show the current one</summary>
    Private Sub FillList()
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            LtpDic = LtypeCommentDict(ActDbs, False)
            ' Celtype is an id, so the record is opened to read its name.
            CurLab.Text = "Current: " & CType(ActTrn.GetObject(ActDbs.Celtype, OpenMode.ForRead), LinetypeTableRecord).Name
            ActTrn.Commit()
        End Using
        LtpLst.Items.Clear()
        LtpLst.Items.AddRange(LtpDic.Keys.ToArray)
        ' Rebuilding the list drops the selection, so the description is cleared to match.
        DscLab.Text = ""
    End Sub

#End Region ' AutoCAD Procedures

End Class
