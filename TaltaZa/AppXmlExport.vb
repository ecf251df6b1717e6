Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Export the drawing's survey points and figures (3D polylines) to a LandXML file: points as
''' CgPoint (northing easting elevation, name and description), figures as PlanFeature (name and
''' description) with an IrregularLine whose PntList3D holds the vertices; a closed figure repeats
''' its first vertex at the end.
''' </summary>
Partial Public Class AppXmlExport

#Region " Class Members "

    ''' <summary>
    ''' Used as the registry key for saved settings and as the help topic.
    ''' </summary>
    Dim ObjKey As String = "DwgXmlExp"
    ''' <summary>The LandXML namespace</summary>
    Const LxmNsp As String = "http://www.landxml.org/schema/LandXML-1.2"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    ''' <summary>Northing easting elevation of a point, as LandXML writes them</summary>
    Private Function NezText(CurPnt As Point3d) As String
        ' LandXML puts northing (Y) before easting (X), then elevation. InvariantCulture keeps a
        ' dot as the decimal mark in any locale; for example, X=500.5, Y=1200.25, Z=10 gives
        ' "1200.25 500.5 10".
        Return String.Join(" ", {CurPnt.Y, CurPnt.X, CurPnt.Z}.Select(Function(CrdVal) CrdVal.ToString(CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' The whole document is built in memory while the drawing is read inside one transaction. It
    ''' is saved to FilNam.Text only after that transaction commits, and the point and figure counts
    ''' are then echoed.
    ''' </summary>
    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim PntCnt As Integer = 0, FigCnt As Integer = 0
        Dim XmlDoc As New XmlDocument
        XmlDoc.AppendChild(XmlDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
        ' Every element is created in LxmNsp so that children share the root's namespace instead
        ' of getting an empty xmlns of their own.
        Dim RooElm As XmlElement = XmlDoc.AppendChild(XmlDoc.CreateElement("LandXML", LxmNsp))
        RooElm.SetAttribute("version", "1.2")
        ' Date and time are taken from the local clock at the moment of export.
        RooElm.SetAttribute("date", Now.ToString("yyyy-MM-dd"))
        RooElm.SetAttribute("time", Now.ToString("HH:mm:ss"))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' * Survey points
            If ExpPnt.Checked Then
                ' The CgPoints container exists only when points are chosen; points follow the
                ' order of Points.GetAll.
                Dim PntElm As XmlElement = RooElm.AppendChild(XmlDoc.CreateElement("CgPoints", LxmNsp))
                For Each SurPnt As SurveyPoint In Points.GetAll()
                    Dim CgpElm As XmlElement = PntElm.AppendChild(XmlDoc.CreateElement("CgPoint", LxmNsp))
                    ' The name and desc attributes come from Point and RawDescription, which
                    ' AppXmlImport reads back into Point and both description fields.
                    CgpElm.SetAttribute("name", SurPnt.Point)
                    CgpElm.SetAttribute("desc", SurPnt.RawDescription)
                    CgpElm.InnerText = NezText(SurPnt.Location)
                    PntCnt += 1
                Next
            End If
            ' * Figures: the 3D polylines of model space
            If ExpFig.Checked Then
                Dim FigElm As XmlElement = RooElm.AppendChild(XmlDoc.CreateElement("PlanFeatures", LxmNsp))
                ' Only 3D polylines in model space count as figures; every other entity fails the
                ' TryCast and is skipped.
                For Each CurOid As ObjectId In ModelSpace(ActDbs, OpenMode.ForRead)
                    Dim FigPl3 As Polyline3d = TryCast(CurOid.GetObject(OpenMode.ForRead), Polyline3d)
                    If FigPl3 Is Nothing Then Continue For
                    Dim PntLst As List(Of Point3d) = GenFigures.GetData(FigPl3).Select(Function(CurVtx) CurVtx.Point).ToList
                    ' A figure with fewer than two vertices cannot form a line, so it is neither
                    ' written nor counted.
                    If PntLst.Count < 2 Then Continue For
                    ' Repeating the first vertex is what lets the importer detect a closed figure:
                    ' a closed triangle A B C is written as A B C A, four triples.
                    If FigPl3.Closed Then PntLst.Add(PntLst(0))
                    Dim NamDes As GenStrings.StringPair = GenFigures.GetNameDesc(FigPl3)
                    Dim PlfElm As XmlElement = FigElm.AppendChild(XmlDoc.CreateElement("PlanFeature", LxmNsp))
                    PlfElm.SetAttribute("name", NamDes.Item1)
                    PlfElm.SetAttribute("desc", NamDes.Item2)
                    ' CoordGeom is only a wrapper; LinElm is the IrregularLine inside it.
                    Dim LinElm As XmlElement = PlfElm.AppendChild(XmlDoc.CreateElement("CoordGeom", LxmNsp)).AppendChild(XmlDoc.CreateElement("IrregularLine", LxmNsp))
                    LinElm.AppendChild(XmlDoc.CreateElement("Start", LxmNsp)).InnerText = NezText(PntLst(0))
                    ' For a closed figure, End equals Start because the list already ends with the
                    ' repeated first vertex.
                    LinElm.AppendChild(XmlDoc.CreateElement("End", LxmNsp)).InnerText = NezText(PntLst(PntLst.Count - 1))
                    ' All triples are joined into one flat space-separated list, which the
                    ' importer splits back into groups of three.
                    LinElm.AppendChild(XmlDoc.CreateElement("PntList3D", LxmNsp)).InnerText = String.Join(" ", PntLst.Select(Function(CurPnt) NezText(CurPnt)))
                    FigCnt += 1
                Next
            End If
            ' The transaction only read objects, so committing it changes nothing in the drawing.
            ActTrn.Commit()
        End Using
        ' The file is written only after every element is built; an existing file of that name is
        ' replaced.
        XmlDoc.Save(FilNam.Text)
        EchoString(ActEdt, "DS> " & PntCnt.ToString & " Points, " & FigCnt.ToString & " Figures Exported to [" & FilNam.Text & "]", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' This handler also runs on both check boxes. Accept is enabled only when GenStrings.IsValid
    ''' accepts the name and at least one of points or figures is chosen.
    ''' </summary>
    Private Sub FilNam_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilNam.TextChanged, ExpPnt.CheckedChanged, ExpFig.CheckedChanged
        Accept.Enabled = GenStrings.IsValid(FilNam.Text) AndAlso (ExpPnt.Checked OrElse ExpFig.Checked)
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        Using SavDlg As New SaveFileDialog
            SavDlg.Filter = "LandXML Files (*.xml)|*.xml"
            SavDlg.FileName = FilNam.Text
            SavDlg.Title = "Export XML File"
            If SavDlg.ShowDialog = DialogResult.OK Then FilNam.Text = SavDlg.FileName
        End Using
    End Sub

    ''' <summary>
    ''' These settings are stored on any close, whether after OK or after Cancel.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilNam", FilNam.Text)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ExpPnt", ExpPnt.Checked.ToString)
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "ExpFig", ExpFig.Checked.ToString)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        FilNam.Text = RegGetValue("TaltaZa", ObjKey, "FilNam", "")
        ' The stored values are the "True"/"False" strings written on closing; when nothing is
        ' stored, both options start checked.
        ExpPnt.Checked = CBool(RegGetValue("TaltaZa", ObjKey, "ExpPnt", "True"))
        ExpFig.Checked = CBool(RegGetValue("TaltaZa", ObjKey, "ExpFig", "True"))

    End Sub

#End Region ' AutoCAD Procedures

End Class
