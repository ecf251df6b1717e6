Imports System.IO
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports DotNetSupp

''' <summary>
''' Palette of thumbnails of the images linked in the drawing: every object whose hyperlink names
''' an image file (a relative link taken from the drawing's folder) shows that image, named by
''' the file; choosing a thumbnail selects its object.
''' </summary>
Public Class ImgThumbReview

    Private ObjKey As String = "ImgThmRev"

    ''' <summary>Upper case, as the link's extension is upper-cased before the lookup (as in ImgLinkInspect).</summary>
    Private ExtLst As New List(Of String)({"BMP", "GIF", "JPG", "JPEG", "PNG", "TIF", "TIFF"})

    Private Sub ImgThumbReview_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ThmLst.LargeImageList = New ImageList With {.ImageSize = New Size(96, 96), .ColorDepth = ColorDepth.Depth24Bit}
        ThmLst.View = View.LargeIcon
        ThumbsFill()

    End Sub

    Private Sub ThmRef_Click(sender As Object, e As EventArgs) Handles ThmRef.Click

        ThumbsFill()

    End Sub

    ''' <summary>Fill the list with one thumbnail per object linked to an existing image file</summary>
    Private Sub ThumbsFill()

        ThmLst.Items.Clear()
        For Each OldImg As Image In ThmLst.LargeImageList.Images : OldImg.Dispose() : Next
        ThmLst.LargeImageList.Images.Clear()
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.SelectAll()
        If SelRes.Status = PromptStatus.OK Then
            Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim CurEnt As Entity = ActTrn.GetObject(EntOid, OpenMode.ForRead)
                    If CurEnt.Hyperlinks.Count = 0 Then Continue For
                    ' * The first link naming an image file is the object's image
                    Dim ImgPat As String = ""
                    For Each CurLnk As HyperLink In CurEnt.Hyperlinks
                        If ExtLst.Contains(Path.GetExtension(CurLnk.Name).TrimStart("."c).ToUpper) Then ImgPat = CurLnk.Name : Exit For
                    Next
                    If ImgPat = "" Then Continue For
                    If GenSystem.IsRelativeName(ImgPat) Then ImgPat = GenSystem.GetRelativeRev(SupExtEditor.DwgFull(SupExtEditor.ActEdt), ImgPat)
                    If Not File.Exists(ImgPat) Then Continue For
                    Using ImgBmp As Bitmap = GenImage.LoadByStream(ImgPat)
                        ThmLst.LargeImageList.Images.Add(ImgBmp.GetThumbnailImage(96, 96, Nothing, IntPtr.Zero))
                    End Using
                    ThmLst.Items.Add(New ListViewItem(Path.GetFileName(ImgPat), ThmLst.LargeImageList.Images.Count - 1) With {.Tag = EntOid, .ToolTipText = ImgPat})
                Next
                ActTrn.Commit()
            End Using
        End If
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Linked Images: " & ThmLst.Items.Count, True)

    End Sub

    Private Sub ThmLst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ThmLst.SelectedIndexChanged

        If ThmLst.SelectedItems.Count = 0 Then Exit Sub
        Dim EntOid As ObjectId = CType(ThmLst.SelectedItems(0).Tag, ObjectId)
        If EntOid.IsErased Then Exit Sub
        SupExtEditor.SetSelection(SupExtEditor.ActEdt, New List(Of ObjectId) From {EntOid})
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Image: " & ThmLst.SelectedItems(0).ToolTipText, True)

    End Sub

End Class
