Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

''' <summary>Jobs that rest on outside parts: the FileGDB programs packed in SupportExec.bin, transparent
''' commands inside a waiting prompt, a native command the plug-in leaves open, and exact curve areas.</summary>
Public Class OutsidePartsTests

    ''' <summary>The model-space entities of the active drawing of one type.</summary>
    Private Shared Function Ents(Of T As Entity)() As List(Of T)
        Dim CurDbs As Database = Application.DocumentManager.MdiActiveDocument.Database
        Using ActTrn As Transaction = CurDbs.TransactionManager.StartTransaction
            Return (From EntId As ObjectId In SupExtDatabase.ModelSpace(CurDbs, OpenMode.ForRead) Select EntObj = EntId.GetObject(OpenMode.ForRead) Where TypeOf EntObj Is T Select CType(EntObj, T)).ToList
        End Using
    End Function

    <Fact>
    Public Sub MapFilGdbExportThenImportGivesBackTheTables()
        Dim GdbFol As String = Path.Combine(Path.GetTempPath, "outside_parts", "Sample.gdb")
        If Directory.Exists(GdbFol) Then Directory.Delete(GdbFol, True)
        ' * xunit loads a shadow copy of TaltaZa.dll: the build's pack goes beside the DLL as loaded, as installed
        SpineRun.LoadTaltaZa()
        Dim PckFil As String = Path.Combine(AppSupport.AppTopFol, "SupportExec.bin")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SupportExec.bin"), PckFil, True)
        Dim CmdOut As String
        Try
            OpenRun("CIRCLE layer=Trees center=5,6,0 radius=1.5" & vbLf & "LWPOLYLINE layer=Lots v=0,0 v=10,0 v=10,8",
                    "MapFilGdb" & vbLf & "@TabCon=Export" & vbLf & "@ExpSel" & vbLf & "ALL" & vbLf & vbLf & "@FilFol=" & GdbFol & vbLf & "@Accept")
            ' * Into a new drawing: the importer gives the data set back and the dialog draws its tables
            CmdOut = OpenRun("", "MapFilGdb" & vbLf & "@TabCon=Import" & vbLf & "@file=" & GdbFol & vbLf & "@FilSel" & vbLf & "@Accept")
        Finally
            If PckFil <> Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SupportExec.bin") Then File.Delete(PckFil)
        End Try
        Assert.Contains("DS> Listing Extracted Tables", CmdOut)
        Dim TrePnt As DBPoint = Ents(Of DBPoint)().Single
        Assert.Equal("TREES_CI", TrePnt.Layer)
        Assert.Equal(New Point3d(5, 6, 0), TrePnt.Position)
        Dim LotPln As Polyline = Ents(Of Polyline)().Single
        Assert.Equal("LOTS_PL", LotPln.Layer)
        Assert.Equal({"0,0", "10,0", "10,8"}, Enumerable.Range(0, LotPln.NumberOfVertices).Select(Function(I) LotPln.GetPoint2dAt(I).X & "," & LotPln.GetPoint2dAt(I).Y))
    End Sub

    <Fact>
    Public Sub UnitConvertTypedTransparentlyAnswersTheLineLength()
        ' * 10 feet in a metre drawing: 'UC sends 3.048, the length LINE waits for
        Dim CmdOut As String = OpenRun("HEADER INSUNITS=6", "LINE" & vbLf & "0,0" & vbLf & "Length" & vbLf & "'UC" & vbLf & "2" & vbLf & "10" & vbLf & "90" & vbLf & vbLf)
        Assert.DoesNotContain("Unknown command", CmdOut)
        Dim NewLin As Line = Ents(Of Line)().Single
        Assert.Equal(0.0, NewLin.EndPoint.X, 9)
        Assert.Equal(3.048, NewLin.EndPoint.Y, 9)
    End Sub

    <Fact>
    Public Sub DrawTangentArcGoesOnFromThePickedEnd()
        ' * Picked near (100,0): ARC goes on west from there, tangent, to the point typed next
        OpenRun("LINE handle=2D start=100,0,0 end=110,0,0", "CrvDrwTan" & vbLf & "Arc" & vbLf & "101,0" & vbLf & "90,10")
        Dim NewArc As Arc = Ents(Of Arc)().Single
        Assert.Equal(100.0, NewArc.Center.X, 9)
        Assert.Equal(10.0, NewArc.Center.Y, 9)
        Assert.Equal(10.0, NewArc.Radius, 9)
        ' * Drawn clockwise from (100,0) to (90,10): kept counter-clockwise from its end
        Assert.Equal(90.0, NewArc.StartPoint.X, 9) : Assert.Equal(10.0, NewArc.StartPoint.Y, 9)
        Assert.Equal(100.0, NewArc.EndPoint.X, 9) : Assert.Equal(0.0, NewArc.EndPoint.Y, 9)
    End Sub

    <Fact>
    Public Sub PickTestListsTheExactAreaOfACircle()
        Assert.Contains("Area = 78.5398", OpenRun("CIRCLE handle=2D center=0,0,0 radius=5", "PickTest" & vbLf & "#2D"))
    End Sub

End Class
