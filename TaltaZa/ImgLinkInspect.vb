' A form that shows the image linked from whichever drawing entity the cursor hovers over. Loading
' the form hooks DocCreated onto the document manager and also runs it once for the active
' document, so that document and any created later get HoverCallBack on their editor's point
' monitor. On each hover, the first hyperlink with an image extension is resolved to a file,
' loaded into the picture box, and the labels are filled with the file name and, except for GIF,
' coordinates, direction and pixel size. The clear button and the file label act on this same
' display state.
Imports System.IO

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports DotNetSupp
Imports DotNetSupp.GenImage
Imports DotNetSupp.GenSystem
Imports DotNetSupp.GenForms
Imports AppSupport.SupExtEditor

Public Class ImgLinkInspect
    ''' <summary>
    ''' Key handed to ShowHelp to select this tool's help topic.
    ''' </summary>
    Private ObjKey As String = "ImgLnkIns"

    ''' <summary>
    ''' Upper case without a dot, because hyperlink names are upper-cased and cut after their last
    ''' dot before lookup.
    ''' </summary>
    Private ExtLst As List(Of String) = New List(Of String)(New String() {"BMP", "EMF", "GIF", "JPG", "PNG", "TIF", "TIFF", "WMF"})

    '##########################################################
    '##########################################################

    '                METODI FORM 

    '##########################################################
    '##########################################################
    Private Sub DocCreated(sender As Object, e As DocumentCollectionEventArgs)
        'Ho la necessita di inserire i monitor true point ...
        Dim Doc As Document = If(e Is Nothing, Application.DocumentManager.MdiActiveDocument, e.Document)
        ' When called with Nothing the active document is used; each call adds another handler, so
        ' calling it twice for one document would run HoverCallBack twice per move.
        AddHandler Doc.Editor.PointMonitor, AddressOf HoverCallBack
    End Sub

    ''' <summary>
    ''' The bitmap is disposed before the reference is dropped so its resources are released at
    ''' once.
    ''' </summary>
    Private Sub ImgClr_Click(sender As Object, e As EventArgs) Handles ImgClr.Click
        If Not PicBox.Image Is Nothing Then
            PicBox.Image.Dispose()
            PicBox.Image = Nothing
        End If

        FilLbl.Text = ""
        CrdLbl.Text = ""
        DirLbl.Text = ""
        PixLbl.Text = ""
    End Sub

    Private Sub HoverCallBack(sender As Object, e As PointMonitorEventArgs)
        ' Any exception during a hover is discarded, leaving the previous image and labels shown.
        Try
            Dim entPat() As FullSubentityPath = e.Context.GetPickedEntities()
            If entPat.Length > 0 Then
                ' Only the first picked entity, and below only its first object id, is inspected.
                Dim fsp As FullSubentityPath = entPat(0)
                Using tr As Transaction = ActEdt.Document.TransactionManager.StartTransaction()
                    Dim ent As Entity = CType(tr.GetObject(fsp.GetObjectIds()(0), OpenMode.ForRead), Entity)
                    Dim ImgPat As String = ""

                    'Inserisco il controllo dell' estenzione
                    If ent.Hyperlinks.Count > 0 Then
                        Using HypCol As HyperLinkCollection = ent.Hyperlinks
                            For Each Lnk As HyperLink In HypCol
                                ' Names of three characters or fewer are skipped; for "site.jpg"
                                ' dotPos is 4 and lnkExt is "JPG", a match, so later links are
                                ' ignored.
                                If Lnk.Name.Length > 3 Then
                                    Dim dotPos As Integer = Lnk.Name.LastIndexOf("."c)
                                    Dim lnkExt As String = Lnk.Name.ToUpper.Substring(dotPos + 1)
                                    If ExtLst.Contains(lnkExt) Then
                                        ImgPat = Lnk.Name
                                        Exit For
                                    End If
                                End If
                            Next
                        End Using
                    End If

                    If ImgPat.Length > 0 Then
                        'Verifico l analisi del patch relativo
                        If IsRelativeName(ImgPat) Then
                            ' A relative link is resolved against the full path of the current
                            ' drawing.
                            ImgPat = GetRelativeRev(DwgFull(ActEdt), ImgPat)
                        End If

                        ' If the file is missing nothing is cleared, so the last shown image
                        ' stays.
                        If File.Exists(ImgPat) Then
                            'Pulisco il tutto se ci sono informazioni
                            If Not PicBox.Image Is Nothing Then
                                PicBox.Image.Dispose()
                                PicBox.Image = Nothing
                            End If

                            If Path.GetExtension(ImgPat).ToUpper = ".GIF" Then
                                ' GIF files skip the geo lookup, so the coordinate, direction and
                                ' size labels are cleared.
                                PicBox.Image = New Bitmap(ImgPat)
                                CrdLbl.Text = "" : DirLbl.Text = "" : PixLbl.Text = ""
                            Else
                                ' ReadWrite sharing allows opening a file another process holds;
                                ' the image is copied into a new Bitmap because an image from
                                ' FromStream depends on its stream, which is closed here.
                                Using FlsStr As System.IO.FileStream = New FileStream(ImgPat, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                    Using TmpImg As Image = Image.FromStream(FlsStr)
                                        PicBox.Image = New Bitmap(TmpImg)
                                    End Using

                                    Dim ImgInf As ImageInfo = GetGeoInfo(ImgPat)
                                    ' Only orientation value 6 is corrected; any other value
                                    ' leaves the bitmap as loaded.
                                    If ImgInf.CamOri = 6 Then PicBox.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
                                    FlsStr.Close()

                                    'Aggiungo le informazioni su coordinate e direzione
                                    CrdLbl.Text = ImgInf.LatVal.ToString("0.000000") & "," & ImgInf.LngVal.ToString("0.000000") & "," & ImgInf.AltVal.ToString("0.00")
                                    DirLbl.Text = ImgInf.VueDir & " @ " & ImgInf.VueDis
                                    PixLbl.Text = CStr(ImgInf.PixWid) & " x " & CStr(ImgInf.PixHgt)
                                End Using
                            End If

                            ' The label holds the name without extension, which is what
                            ' FilLbl_Click copies; the tooltip keeps the full path.
                            FilLbl.Text = Path.GetFileNameWithoutExtension(ImgPat)
                            FilLbl.ToolTipText = ImgPat
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Theme follows the host's dark setting.
        If DarkTheme(ActEdt) Then SetDark(Me, AppUseBlu)

        'Ho bisogno di veicolare tutto sull'evento documentCreated
        AddHandler Application.DocumentManager.DocumentCreated, AddressOf DocCreated
        'Provo a lanciarlo
        DocCreated(Nothing, Nothing)

    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        ' Help is shown only while at least one document is open.
        If Application.DocumentManager.Count > 0 Then ShowHelp(ActEdt, ObjKey)
    End Sub

    Private Sub FilLbl_Click(sender As Object, e As EventArgs) Handles FilLbl.Click
        ' With no image shown the label is empty and nothing is copied.
        If String.IsNullOrEmpty(FilLbl.Text) Then Exit Sub
        Clipboard.Clear()
        Clipboard.SetText(FilLbl.Text)
        EchoString(ActEdt, vbCrLf & "DS> [" & FilLbl.Text & "] Copied to Clipboard !!!", True)
    End Sub

End Class
