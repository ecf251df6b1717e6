Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports System.IO
Imports DotNetSupp

Public Class ImgLinkInspect

    'IMAGEINSPECTION 

    Private ObjKey As String = "ImgLnkIns"
    Private ExtLst As New List(Of String) From {"BMP", "EMF", "GIF", "JPG", "PNG", "TIF", "TIFF", "WMF"}

    ''' <summary>
    ''' HOOKS THE HOVER CHECK TO THE CREATED DOCUMENT'S EDITOR. THE LOAD HANDLER ALSO CALLS IT WITH
    ''' NOTHING ARGUMENTS, SO THE ACTIVE DOCUMENT IS USED WHEN E IS NOTHING.
    ''' </summary>
    Private Sub DocCreated(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        'INSTANCIATE IMAGE HOVER CHECK
        Dim NewDoc As Autodesk.AutoCAD.ApplicationServices.Document = If(e Is Nothing, Application.DocumentManager.MdiActiveDocument, e.Document)
        AddHandler NewDoc.Editor.PointMonitor, AddressOf HoverCallBack
    End Sub

    Private Sub ImgClr_Click(sender As Object, e As EventArgs) Handles ImgClr.Click
        If PicBox.Image IsNot Nothing Then
            PicBox.Image.Dispose()
            PicBox.Image = Nothing
        End If

        FilLbl.Text = ""
        CrdLbl.Text = ""
        DirLbl.Text = ""
        PixLbl.Text = ""
    End Sub

    ''' <summary>
    ''' ANY EXCEPTION IS SWALLOWED, SO A FAILED HOVER LEAVES THE PANEL SHOWING WHATEVER IT SHOWED
    ''' BEFORE.
    ''' </summary>
    Private Sub HoverCallBack(sender As Object, e As PointMonitorEventArgs)
        Try

            'RESPONSE FOR EACH HOVER
            Dim PkdLst As FullSubentityPath() = e.Context.GetPickedEntities()
            ' HOVERING OVER EMPTY SPACE PICKS NOTHING, SO THE LAST IMAGE STAYS ON SCREEN.
            If PkdLst.Length > 0 Then
                'GET FIRST ENTITY IN CONTEXT
                Dim PkdFst As FullSubentityPath = PkdLst(0)
                'START TRANSACTION
                Using ActTrn As Transaction = SupExtEditor.ActEdt().Document.TransactionManager.StartTransaction()
                    'GET ENTITY IN CONTEXT
                    Dim ActEnt As Entity = ActTrn.GetObject(PkdFst.GetObjectIds()(0), OpenMode.ForRead)
                    'ENTITY HAS HYPERLINKS
                    'RETRIEVE FIRST IMG LINK
                    Dim ImgLnk As String = ""
                    If ActEnt.Hyperlinks.Count > 0 Then
                        Using HypLst As HyperLinkCollection = ActEnt.Hyperlinks
                            Dim HypLnk As HyperLink
                            For Each HypLnk In HypLst
                                If HypLnk.Name.Length > 3 Then
                                    ' THE CHARACTERS AFTER THE LAST DOT ARE COMPARED, SO "photo.jpg"
                                    ' GIVES "JPG". NAMES OF THREE CHARACTERS OR FEWER ARE SKIPPED
                                    ' BY THE CHECK ABOVE.
                                    Dim DotPos As Integer = HypLnk.Name.LastIndexOf("."c)
                                    Dim HypExt As String = If(DotPos >= 0, HypLnk.Name.Substring(DotPos + 1).ToUpper, "")
                                    If ExtLst.Contains(HypExt) Then
                                        ImgLnk = HypLnk.Name
                                        ' THE FIRST LINK WITH A LISTED EXTENSION WINS. LATER IMAGE
                                        ' LINKS ARE IGNORED.
                                        Exit For
                                    End If
                                End If
                            Next
                        End Using
                    End If
                    'LINK FOUND
                    If ImgLnk.Length > 0 Then
                        'IMAGE FOUND AND REFERENCED BY RELATIVE PATH
                        'RETRIEVE ABSOLUTE PATH
                        If GenSystem.IsRelativeName(ImgLnk) Then ImgLnk = GenSystem.GetRelativeRev(SupExtEditor.DwgFull(SupExtEditor.ActEdt()), ImgLnk)
                        'VERIFY EXISTANCE
                        If File.Exists(ImgLnk) Then
                            'IMAGE EXISTS CLEAR CURRENT
                            If PicBox.Image IsNot Nothing Then
                                ' DISPOSE THE OLD IMAGE BEFORE REPLACING IT SO ITS UNMANAGED
                                ' BITMAP IS RELEASED ON EVERY HOVER.
                                PicBox.Image.Dispose()
                                PicBox.Image = Nothing
                            End If
                            'REQUIRE SPECIAL HANDLING SINCE DRAWING NETSUPP FAILS TO OPEN IMAGE FROMFILE
                            If Path.GetExtension(ImgLnk).ToUpper = ".GIF" Then
                                'GIF
                                PicBox.Image = New Bitmap(ImgLnk)
                                CrdLbl.Text = ""
                                DirLbl.Text = ""
                                PixLbl.Text = ""
                            Else
                                'NON GIF
                                Dim AddInfo As GenImage.ImageInfo
                                Using FleStr As New FileStream(ImgLnk, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                    ' FILESHARE.READWRITE LETS THE FILE OPEN EVEN WHILE ANOTHER
                                    ' PROCESS HAS IT OPEN FOR WRITING.
                                    Using FleImg As Image = Image.FromStream(FleStr)
                                        PicBox.Image = New Bitmap(FleImg)
                                    End Using
                                    'GET ADDITIONAL INFO FROM FILE
                                    AddInfo = GenImage.GetGeoInfo(ImgLnk)
                                    ' ONLY ORIENTATION VALUE 6 IS HANDLED, BY TURNING THE IMAGE A
                                    ' QUARTER TURN CLOCKWISE.
                                    If AddInfo.CamOri = 6 Then PicBox.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)

                                    FleStr.Close()
                                End Using

                                ' LATITUDE AND LONGITUDE GET SIX DECIMALS AND ALTITUDE TWO, FOR
                                ' EXAMPLE "51.123456,4.654321,12.30".
                                CrdLbl.Text = AddInfo.LatVal.ToString("0.000000") & "," & AddInfo.LngVal.ToString("0.000000") & "," & AddInfo.AltVal.ToString("0.00")
                                DirLbl.Text = AddInfo.VueDir & " @ " & AddInfo.VueDis
                                PixLbl.Text = AddInfo.PixWid & " x " & AddInfo.PixHgt
                            End If
                            FilLbl.Text = Path.GetFileNameWithoutExtension(ImgLnk)
                            FilLbl.ToolTipText = ImgLnk
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' DOCCREATED IS CALLED DIRECTLY SO THE DOCUMENT ALREADY OPEN AT LOAD ALSO GETS THE HOVER
    ''' HANDLER.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'SET COLOR
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt()) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)

        'EVENT HANDLER FOR DOCUMENT CREATION IN APPLICATION
        AddHandler Application.DocumentManager.DocumentCreated, AddressOf DocCreated

        'RUN SUB TO CREATE OBJECTS FOR INDIVIDUAL DOCUMENT INSTANCIATION
        DocCreated(Nothing, Nothing)
    End Sub

    Private Sub ShoHlp_Click(sender As Object, e As EventArgs) Handles ShoHlp.Click
        If Application.DocumentManager.Count > 0 Then SupExtEditor.ShowHelp(SupExtEditor.ActEdt(), ObjKey)
    End Sub

    Private Sub FilLbl_Click(sender As Object, e As EventArgs) Handles FilLbl.Click
        ' AFTER A CLEAR THE LABEL IS EMPTY, SO NOTHING IS COPIED.
        If String.IsNullOrEmpty(FilLbl.Text) Then Exit Sub
        Clipboard.Clear()
        Clipboard.SetText(FilLbl.Text)
        SupExtEditor.EchoString(SupExtEditor.ActEdt(), vbNewLine & "DS> [" & FilLbl.Text & "] Copied to Clipboard !!!", True)
    End Sub

End Class
