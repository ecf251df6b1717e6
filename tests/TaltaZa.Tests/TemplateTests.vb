Imports System.IO
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports TaltaZa

' Template (typical section) design, SurTplDes: parts left and right of the centreline kept in a
' template file and drawn as a cross-section polyline.

Public Class TemplateTests

    <Fact>
    Public Sub TemplateSavedLoadedAndDrawnAsSection()
        Dim TplFil As String = Path.Combine(Path.GetTempPath, "taltaza_road.tpl")
        ' * Two parts on the left (3.5 at -2 %, then 2 at -4 %), one on the right, in the file the
        ' * dialog remembers (a file dialog opened from a form is not driven under the test runner)
        File.WriteAllLines(TplFil, {"Template 1", "Left 3.5 -2", "Left 2 -4", "Right 3.5 -2"})
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "SurTplDes", "TplFil", TplFil)
        ' * Drawn with its centreline at 100,200, elevation 50
        Dim DrwOut As String = SpineRun.OpenRun("LAYER name=0", "SurTplDes" & vbLf & "@Accept" & vbLf & "100,200,50" & vbLf)
        Assert.Contains("DS> Template Drawn: 3 Parts, Width 9.000", DrwOut)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Dim SecPln As Polyline = SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead).Cast(Of ObjectId).
                Select(Function(O) TryCast(O.GetObject(OpenMode.ForRead), Polyline)).Single(Function(P) P IsNot Nothing)
            Assert.Equal(50.0, SecPln.Elevation)
            Dim VtxLst As String() = Enumerable.Range(0, SecPln.NumberOfVertices).Select(Function(I) SecPln.GetPoint2dAt(I).X.ToString("0.###") & "," & SecPln.GetPoint2dAt(I).Y.ToString("0.###")).ToArray
            Assert.Equal({"94.5,199.85", "96.5,199.93", "100,200", "103.5,199.93"}, VtxLst)
        End Using
    End Sub

End Class
