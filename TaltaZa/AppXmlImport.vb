' Choosing a file loads it once in FilNam_TextChanged to show its CgPoint and PlanFeature counts
' and to enable Accept. Accept loads it again and reads the CgPoints into SurveyPoints before any
' transaction. It then adds those points with Points.Add and writes each PntList3D under every
' PlanFeature as a Polyline3d in model space, all in one transaction. NezPoints converts LandXML's
' northing-first coordinate text into drawing points. The file path persists under ObjKey.
Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports DotNetSupp
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Import survey points and figures from a LandXML file (as AppXmlExport writes it): each
''' CgPoint with coordinates becomes a survey point (a number the drawing already has is not
''' added), each PlanFeature's IrregularLine a 3D polyline figure with the feature's name and
''' description (closed when its last vertex repeats its first).
''' </summary>
Partial Public Class AppXmlImport

#Region " Class Members "

    ''' <summary>
    ''' Registry subkey for the remembered file path.
    ''' </summary>
    Dim ObjKey As String = "DwgXmlImp"

#End Region ' Class Members

#Region " AutoCAD Procedures "

    ''' <summary>Points of a LandXML coordinate text: northing easting elevation triples (DimCnt 3) or pairs</summary>
    Private Function NezPoints(CrdTxt As String, DimCnt As Integer) As List(Of Point3d)
        NezPoints = New List(Of Point3d)
        ' Comma is a separator here, so "1,5" becomes two values, not 1.5. Values are parsed with
        ' the invariant culture.
        Dim CrdLst As Double() = CrdTxt.Split({" "c, vbTab, vbCr, vbLf, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(CrdStr) Double.Parse(CrdStr, CultureInfo.InvariantCulture)).ToArray
        ' A trailing incomplete group is dropped. Seven values with DimCnt 3 give points at
        ' indexes 0 and 3; index 6 exceeds 7-3 and stops the loop.
        For CrdIdx As Integer = 0 To CrdLst.Length - DimCnt Step DimCnt
            ' LandXML gives northing first, so X takes the second value (easting) and Y the first.
            ' Pairs get Z 0.
            NezPoints.Add(New Point3d(CrdLst(CrdIdx + 1), CrdLst(CrdIdx), If(DimCnt > 2, CrdLst(CrdIdx + 2), 0)))
        Next
    End Function

    Private Sub Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept.Click
        Dim XmlDoc As New XmlDocument()
        ' With no resolver, external DTDs and entities are not fetched while loading.
        XmlDoc.XmlResolver = Nothing
        ' Accept is enabled only after FilNam_TextChanged has loaded this path without an
        ' XmlException.
        XmlDoc.Load(FilNam.Text)
        ' * Survey points: a CgPoint with two values has no elevation
        Dim PntLst As New List(Of SurveyPoint)
        ' The "*" namespace matches elements in any namespace, so the LandXML namespace URI does
        ' not matter.
        For Each CgpElm As XmlElement In XmlDoc.GetElementsByTagName("CgPoint", "*")
            ' Three or more values mean a triple. "5000.0 2000.0 100.0" becomes point (2000, 5000,
            ' 100), and only the first point at 622 is used.
            Dim CrdCnt As Integer = CgpElm.InnerText.Split({" "c, vbTab, ","c}, StringSplitOptions.RemoveEmptyEntries).Length
            ' A CgPoint without at least two coordinates, such as an empty one, is skipped.
            If CrdCnt < 2 Then Continue For
            Dim SurPnt As New SurveyPoint
            ' GetAttribute returns an empty string when the attribute is missing.
            SurPnt.Point = CgpElm.GetAttribute("name")
            SurPnt.RawDescription = CgpElm.GetAttribute("desc")
            SurPnt.FullDescription = SurPnt.RawDescription
            SurPnt.Location = NezPoints(CgpElm.InnerText, If(CrdCnt > 2, 3, 2))(0)
            PntLst.Add(SurPnt)
        Next
        Dim PntCnt As Integer, FigCnt As Integer
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' Points whose number the drawing already has are not counted in PntCnt.
            PntCnt = Points.Add(PntLst, True, "").Count
            ' * Figures
            Dim MdlSpc As BlockTableRecord = ModelSpace(ActDbs, OpenMode.ForWrite)
            For Each PlfElm As XmlElement In XmlDoc.GetElementsByTagName("PlanFeature", "*")
                ' The search covers all descendants, so every PntList3D under a feature becomes
                ' its own figure sharing the feature's name.
                For Each PntElm As XmlElement In PlfElm.GetElementsByTagName("PntList3D", "*")
                    Dim FigPnt As List(Of Point3d) = NezPoints(PntElm.InnerText, 3)
                    ' A repeated first vertex marks a closed figure. A B C A becomes three
                    ' vertices with the closed flag set.
                    Dim IsCls As Boolean = FigPnt.Count > 2 AndAlso FigPnt(FigPnt.Count - 1).IsEqualTo(FigPnt(0))
                    If IsCls Then FigPnt.RemoveAt(FigPnt.Count - 1)
                    ' Lists left with fewer than two vertices make no figure.
                    If FigPnt.Count < 2 Then Continue For
                    Dim NewPl3 As New Polyline3d(Poly3dType.SimplePoly, SupExtPntCollection.ToCollection(FigPnt), IsCls)
                    NewPl3.SetDatabaseDefaults()
                    MdlSpc.AppendEntity(NewPl3)
                    ActTrn.AddNewlyCreatedDBObject(NewPl3, True)
                    ' The name and description are attached after the polyline is in the database
                    ' and the transaction.
                    GenFigures.SetNameDesc(NewPl3, New GenStrings.StringPair(PlfElm.GetAttribute("name"), PlfElm.GetAttribute("desc")))
                    FigCnt += 1
                Next
            Next
            ActTrn.Commit()
        End Using
        EchoString(ActEdt, "DS> " & PntCnt.ToString & " Points, " & FigCnt.ToString & " Figures Imported from [" & FilNam.Text & "]", True)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub FilNam_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilNam.TextChanged
        ' * A readable XML file shows its point and figure counts
        Accept.Enabled = False
        If Not File.Exists(FilNam.Text) Then Exit Sub
        Dim XmlDoc As New XmlDocument()
        XmlDoc.XmlResolver = Nothing
        Try
            XmlDoc.Load(FilNam.Text)
        Catch ex As XmlException
            ' Only an XmlException is caught here; the note replaces the counts, and Accept stays
            ' disabled.
            FilInf.Text = "Not an XML File"
            Exit Sub
        End Try
        ' These are raw element counts. The import can yield fewer points or figures, or more
        ' figures when a feature holds several PntList3D.
        FilInf.Text = "(" & XmlDoc.GetElementsByTagName("CgPoint", "*").Count.ToString & ") Points, (" & XmlDoc.GetElementsByTagName("PlanFeature", "*").Count.ToString & ") Figures"
        Accept.Enabled = True
    End Sub

    Private Sub FilSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilSel.Click
        Using OpnDlg As New OpenFileDialog
            OpnDlg.Filter = "LandXML Files (*.xml)|*.xml"
            OpnDlg.FileName = FilNam.Text
            OpnDlg.Title = "Import XML File"
            If OpnDlg.ShowDialog = DialogResult.OK Then FilNam.Text = OpnDlg.FileName
        End Using
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Store window properties
        GenRegistry.RegPutValue("TaltaZa", ObjKey, "FilNam", FilNam.Text)
    End Sub

    ''' <summary>
    ''' Restoring FilNam.Text raises TextChanged, which previews the remembered file and enables
    ''' Accept when it loads.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Set theme
        If DarkTheme(ActEdt) Then SetDark(Me, AppSupport.AppUseBlu)

        ' Append product name to title
        If System.Diagnostics.Debugger.IsAttached = False Then Me.Text = "TaltaZa " & Me.Text

        ' Set Option Variables
        FilNam.Text = RegGetValue("TaltaZa", ObjKey, "FilNam", "")

    End Sub

#End Region ' AutoCAD Procedures

End Class
