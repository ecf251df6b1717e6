Imports System.Globalization
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports DotNetSupp

''' <summary>
''' A WMS GetMap request built for the current view: the view's box in the drawing's coordinate
''' system (by its EPSG code), the chosen layers and an image width (the height from the view's
''' shape). The answer is saved beside the drawing with a world file and inserted over the view.
''' </summary>
Public Class ImgWmsBuild

    ''' <summary>
    ''' Registry key under which the form keeps its server, layers and width between runs; the load
    ''' and the request use the same key.
    ''' </summary>
    Private ObjKey As String = "ImgWmsGet"

    Private Sub MainForm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        If Not Debugger.IsAttached Then Me.Text = "TaltaZa " & Me.Text
        SrvUrl.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "SrvUrl", "")
        LayNam.Text = GenRegistry.RegGetValue("TaltaZa", ObjKey, "LayNam", "")
        ' A width of 1024 is used when none has been stored yet.
        ImgWid.Value = CDec(GenRegistry.RegGetValue("TaltaZa", ObjKey, "ImgWid", 1024))
        ' KeyPreview lets the form's KeyDown see Escape even while an input control has focus.
        Me.KeyPreview = True

    End Sub

    Private Sub WmsGet_Click(sender As Object, e As EventArgs) Handles WmsGet.Click

        ' Nothing is saved or requested unless all three inputs are present.
        If Not GenStrings.IsValid(SrvUrl.Text) OrElse Not GenStrings.IsValid(LayNam.Text) OrElse ImgWid.Value < 1 Then
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Server, Layers And Image Width Needed !!!", True)
            Exit Sub
        End If
        ' The inputs are stored before the request, so they persist even if the download fails.
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "SrvUrl", SrvUrl.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "LayNam", LayNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ImgWid", CInt(ImgWid.Value))

        ' * The view's box and the drawing system's EPSG code make the request
        Dim VueWin As List(Of Point3d) = SupExtEditor.CurrWindow(SupExtEditor.ActEdt)
        ' The first and third points of the view window are taken as the lower-left and
        ' upper-right corners.
        Dim MinPnt As Point3d = VueWin(0), MaxPnt As Point3d = VueWin(2)
        Dim EpsCod As Integer
        ' The EPSG code is looked up from the drawing's coordinate system inside a transaction.
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            EpsCod = Project.FindEpsgFromAlias(Project.DwgCodeGet)
            ActTrn.Commit()
        End Using
        Dim PixWid As Integer = CInt(ImgWid.Value)
        ' Height keeps the view's shape: a 1024-pixel width over a view 200 wide and 100 tall
        ' gives 1024 × 100 / 200 = 512; it never falls below 1.
        Dim PixHgt As Integer = Math.Max(1, CInt(Math.Round(PixWid * (MaxPnt.Y - MinPnt.Y) / (MaxPnt.X - MinPnt.X))))
        Dim InvCul As CultureInfo = CultureInfo.InvariantCulture
        ' The parameters are joined with "&" when the URL already has a query. Coordinates use
        ' invariant culture with up to six decimals, so 1234.5 is sent as "1234.5" whatever the
        ' local separator.
        Dim WebUrl As String = SrvUrl.Text & If(SrvUrl.Text.Contains("?"), "&", "?") &
            "SERVICE=WMS&VERSION=1.1.1&REQUEST=GetMap&LAYERS=" & Uri.EscapeDataString(LayNam.Text) & "&STYLES=" &
            "&SRS=EPSG:" & EpsCod.ToString(InvCul) &
            "&BBOX=" & String.Join(",", {MinPnt.X, MinPnt.Y, MaxPnt.X, MaxPnt.Y}.Select(Function(CrdVal) CrdVal.ToString("0.######", InvCul))) &
            "&WIDTH=" & PixWid & "&HEIGHT=" & PixHgt & "&FORMAT=image/png"

        Dim ImgFol As String = SupExtEditor.DwgPath(SupExtEditor.ActEdt)
        ' An unsaved drawing has no folder, so the image goes to the temp folder.
        If ImgFol = "" Then ImgFol = IO.Path.GetTempPath
        ' The name comes from a date-time key, so repeated requests get new files.
        Dim ImgNam As String = "WMS " & GenDateTime.DateTimeKey(Nothing)
        Dim ImgFil As String = IO.Path.Combine(ImgFol, ImgNam & ".png")
        Try
            GenSystem.WebDownload(WebUrl, ImgFil, "Default", "", "")
        Catch ex As Exception
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> WMS Request Failed: " & ex.Message, True)
            Exit Sub
        End Try

        ' * The image covers the view, its world file written from its placement
        Using ActTrn As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            Dim ModSpc As BlockTableRecord = SupExtDatabase.ModelSpace(SupExtDatabase.ActDbs, OpenMode.ForWrite)
            Dim ImgDef As RasterImageDef = SupExtDatabase.ActDbs.ImageLoad(ImgFil, ImgNam)
            ' The image is placed at the lower-left corner, given the view's height and then its
            ' width.
            Dim ImgObj As RasterImage = SupExtBlockRec.AddImage(ModSpc, ImgDef, MinPnt, MaxPnt.Y - MinPnt.Y, MaxPnt.X - MinPnt.X)
            ' The world file parameters are read from the placed image, so it must be added first.
            Dim WldPrm As Tuple(Of String, List(Of Double)) = ComSupport.WorldFileParms(ImgObj.ObjectId)
            ComSupport.WorldFileWrite(ComSupport.WorldFileName(WldPrm.Item1), WldPrm.Item2)
            ' The image is sent to the bottom of the draw order so existing entities show over it.
            SupExtBlockRec.MoveToBottom(ModSpc, ImgObj.ObjectId)
            ActTrn.Commit()
        End Using
        SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> WMS Image Inserted [" & ImgFil & "] " & PixWid & " x " & PixHgt, True)
        Me.Close()

    End Sub

    Private Sub WmsCls_Click(sender As Object, e As EventArgs) Handles WmsCls.Click

        Me.Close()

    End Sub

End Class
