Imports System.Data
Imports Bricscad.ApplicationServices
Imports Bricscad.StandIn
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TaltaZa

' The entity data (ENT) and pipe network (PIP) jobs: object data kept as DSMW_XDATA fields and
' carried through copy, break and explode; EPA SWMM input files drawn and imported as pipe
' networks; 3D pipes as solids or thick circles.

Public Class EntityDataTests

    ''' <summary>
    ''' This is the table key form that TableList returns and that GetDataDict and Initialize take.
    ''' </summary>
    Private Const DatKey As String = "XD¦DSMW_XDATA"

    ''' <summary>Loads the commands and opens a drawing of the given object lines (DSMW_XDATA registered).</summary>
    Private Shared Sub OpenDrawing(ObjLin As String)
        SpineRun.LoadTaltaZa()
        Dim DwgFil As String = Path.Combine(Path.GetTempPath, "entdata_test.dwg")
        File.WriteAllText(DwgFil, "APPID name=DSMW_XDATA" & vbLf & ObjLin & vbLf)
        Run("OPEN " & DwgFil)
    End Sub

    Private Shared Function ActDbs() As Database
        ' The active document is read on every call, so after each OPEN the tests reach the newly
        ' opened drawing.
        Return Application.DocumentManager.MdiActiveDocument.Database
    End Function

    Private Shared Function Oid(HndStr As String) As ObjectId
        ' The handle text is parsed as hexadecimal. False asks for an existing id rather than a
        ' newly created one.
        Return ActDbs.GetObjectId(False, New Handle(System.Convert.ToInt64(HndStr, 16)), 0)
    End Function

    ''' <summary>The data fields of an object, read the way the commands read them.</summary>
    Private Shared Function Fields(HndStr As String) As Dictionary(Of String, String)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            ' An object with no table gives an empty dictionary here instead of being passed to
            ' GetDataDict, which lets tests assert Empty after data is detached.
            If EntityData.TableList(Oid(HndStr)).Count = 0 Then Return New Dictionary(Of String, String)
            Return EntityData.GetDataDict(Oid(HndStr), DatKey)
        End Using
    End Function

    ''' <summary>The live entities of a type in model space with their NAME field.</summary>
    Private Shared Function Named(Of T As Entity)() As List(Of Tuple(Of T, String))
        Dim EntLst As New List(Of Tuple(Of T, String))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead)
            For Each EntOid As ObjectId In MdlSpc
                ' TryCast skips entities of other types.
                Dim CurEnt As T = TryCast(EntOid.GetObject(OpenMode.ForRead), T)
                If CurEnt Is Nothing Then Continue For
                ' Fields are read through SupExtEntity.GetExtended under the application name, not
                ' through EntityData. A missing NAME becomes "".
                Dim FldDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(CurEnt, "DSMW_XDATA")
                EntLst.Add(Tuple.Create(CurEnt, If(FldDic.ContainsKey("NAME"), FldDic("NAME"), "")))
            Next
        End Using
        Return EntLst
    End Function

    Private Shared Function DataFile(FilNam As String) As String
        ' Climbs three folders from the test binaries to the data folder beside them.
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", FilNam))
    End Function

    <Fact>
    Public Sub TableAttachReadEditAndDetach()
        ' Only 2A has data. 2B and 2C start bare, to receive data by copy and by Initialize.
        OpenDrawing("LINE handle=2A start=0,0 end=10,0 x1001=DSMW_XDATA x1000=NAME¦Main x1000=LANES¦2" & vbLf &
                    "LINE handle=2B start=0,5 end=10,5" & vbLf & "LINE handle=2C start=0,9 end=10,9")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Assert.Equal({DatKey}, EntityData.TableList(Oid("2A")).ToArray)
            Assert.Empty(EntityData.TableList(Oid("2B")))
            ' Read: the table types its columns from the values
            Dim DatTbl As DataTable = EntityData.GetDataTable(DatKey, New List(Of ObjectId) From {Oid("2A")})
            Assert.Equal("2A", DatTbl.Rows(0)("Handle"))
            ' The LANES value "2" makes the column an Integer, while Handle stays text.
            Assert.Equal(GetType(Integer), DatTbl.Columns("LANES").DataType)
            ' Attach: the fields of the drawing, empty, only to an object without data
            Assert.True(EntityData.Initialize(Oid("2C"), DatKey))
            ' Initialize refuses an object that already has the table.
            Assert.False(EntityData.Initialize(Oid("2A"), DatKey))
            ' Edit: values are merged
            EntityData.SetDataDict(Oid("2A"), DatKey, New Dictionary(Of String, String) From {{"LANES", "4"}})
            ' Without Commit the changes would not be seen by Fields, which opens its own
            ' transaction.
            ActTrn.Commit()
        End Using
        ' 2C received the drawing's field names with empty values.
        Assert.Equal("", Fields("2C")("LANES"))
        Assert.Equal("Main", Fields("2A")("NAME"))
        Assert.Equal("4", Fields("2A")("LANES"))
        ' Copy to a second object
        Run("EntDatCpy" & vbLf & "#2A" & vbLf & "#2B" & vbLf & vbLf)
        Assert.Equal("4", Fields("2B")("LANES"))
        ' Delete: "No" keeps the field names with empty values, "Yes" detaches the data
        Assert.Contains("modified on 1 objects", Run("EntDatDel" & vbLf & "#2B" & vbLf & vbLf & "No"))
        Assert.Equal("", Fields("2B")("NAME"))
        Run("EntDatDel" & vbLf & "#2A" & vbLf & vbLf & "Yes")
        Assert.Empty(Fields("2A"))
        ' Detaching 2A leaves the data copied to 2B in place.
        Assert.True(Fields("2B").ContainsKey("LANES"))
    End Sub

    <Fact>
    Public Sub HandleTextThatIsNotHexGivesTheNullId()
        OpenDrawing("LINE handle=2A start=0,0 end=10,0")
        Assert.Equal(Oid("2A"), SupExtObjectId.ObjMix2Oid("2A"))
        ' Text that is not hexadecimal, such as XYZ, gives ObjectId.Null rather than an exception.
        Assert.Equal(ObjectId.Null, SupExtObjectId.ObjMix2Oid("XYZ"))
    End Sub

    <Fact>
    Public Sub BreakGivesEveryPieceTheData()
        OpenDrawing("LINE handle=2A start=0,0 end=10,0 x1001=DSMW_XDATA x1000=NAME¦Main" & vbLf & "POINT handle=2B position=5,5")
        ' The picks 3,1 and 6,-1 lie off the line, yet the pieces break at x = 3 and x = 6. The
        ' line splits into 0-3, 3-6 and 6-10, whose lengths sum to 10.
        Run("EntDatBrk" & vbLf & "#2A" & vbLf & "3,1" & vbLf & "6,-1")
        Dim LinLst As List(Of Tuple(Of Line, String)) = Named(Of Line)()
        Assert.Equal(3, LinLst.Count)
        Assert.All(LinLst, Sub(L) Assert.Equal("Main", L.Item2))
        Assert.Equal(10.0, LinLst.Sum(Function(L) L.Item1.GetDistanceAtParameter(L.Item1.EndParam)), 6)
        Assert.Contains(LinLst, Function(L) L.Item1.StartPoint.IsEqualTo(New Point3d(3, 0, 0)) AndAlso L.Item1.EndPoint.IsEqualTo(New Point3d(6, 0, 0)))
        ' A point cannot be broken and is reported as not linear.
        Assert.Contains("not linear", Run("EntDatBrk" & vbLf & "#2B"))
    End Sub

    <Fact>
    Public Sub ExplodeGivesEveryPieceTheDataAndLeavesOthers()
        ' The third value on the middle vertex turns the second segment into an arc, as the single
        ' Arc named Fence shows. The first segment becomes a line.
        OpenDrawing("LWPOLYLINE handle=2A v=0,0 v=10,0,1 v=10,10 x1001=DSMW_XDATA x1000=NAME¦Fence" & vbLf &
                    "LINE handle=2B start=0,20 end=10,20 x1001=DSMW_XDATA x1000=NAME¦Road")
        Run("EntDatExp" & vbLf & "ALL" & vbLf & vbLf)
        Assert.Empty(Named(Of Polyline)())
        Assert.Equal({"Fence"}, Named(Of Arc)().Select(Function(A) A.Item2).ToArray)
        Assert.Equal({"Fence", "Road"}, Named(Of Line)().Select(Function(L) L.Item2).OrderBy(Function(N) N).ToArray)
    End Sub

    <Fact>
    Public Sub FindValueSelectsMatchesAndHighlightCounts()
        OpenDrawing("LINE handle=2A start=0,0 end=10,0 x1001=DSMW_XDATA x1000=NAME¦Main" & vbLf &
                    "LINE handle=2B start=0,5 end=10,5 x1001=DSMW_XDATA x1000=NAME¦Side" & vbLf &
                    "LINE handle=2C start=0,9 end=10,9")
        ' The search ignores case
        Assert.Contains("Total of (1) Figures Selected", Run("EntDatFnd" & vbLf & "ALL" & vbLf & vbLf & "NAME" & vbLf & "MAI"))
        ' The found object is left as the implied selection, holding only 2A.
        Assert.Equal({Oid("2A")}, Application.DocumentManager.MdiActiveDocument.Editor.SelectImplied().Value.GetObjectIds())
        Assert.Contains("Total of (1) Figures Selected", Run("EntDatFnd" & vbLf & "ALL" & vbLf & vbLf & "NAME" & vbLf & "Main"))
        ' Present counts 2A and 2B, and Absent counts 2C alone.
        Assert.Contains("DS> 2 Qualifying Objects Found.", Run("EntDatLit" & vbLf & "Present" & vbLf & "ALL" & vbLf & vbLf))
        Assert.Contains("DS> 1 Qualifying Objects Found.", Run("EntDatLit" & vbLf & "Absent" & vbLf & "ALL" & vbLf & vbLf))
    End Sub

    <Fact>
    Public Sub SwmmFileImportsAsPipeNetwork()
        OpenDrawing("")
        ' The @file line precedes the command so that the command's file prompt receives the path.
        ' The network is named after the file.
        Assert.Contains("Network two_nodes: (2) Structures, (1) Pipes Imported.", Run("@file=" & DataFile("two_nodes.inp") & vbLf & "PipNetImp"))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim NetDic As Dictionary(Of String, ObjectId) = ComPipes.NetworkDictionary()
            ' Networks are keyed by the name with a DSPN_ prefix, each holding the id of a group
            ' of parts.
            Assert.Equal({"DSPN_two_nodes"}, NetDic.Keys.ToArray)
            Dim NetGrp As Group = NetDic("DSPN_two_nodes").GetObject(OpenMode.ForRead)
            Dim PrtLst As List(Of Entity) = NetGrp.GetAllEntityIds.Select(Function(I) CType(I.GetObject(OpenMode.ForRead), Entity)).ToList
            ' Structures: inverts and rims from the junctions
            Dim StrLst As List(Of NetStructure) = PrtLst.OfType(Of BlockReference).Select(Function(B) ComPipes.StructureGetInfo(B)).OrderBy(Function(S) S.StrNam).ToList
            Assert.Equal({"J1", "J2"}, StrLst.Select(Function(S) S.StrNam).ToArray)
            Assert.Equal(105.0, StrLst(0).RimElv)
            Assert.Equal(98.0, StrLst(1).SmpElv)
            Assert.True(StrLst(1).RimLoc.IsEqualTo(New Point2d(1030, 2040)))
            ' Pipe: ends at the structures, inlet raised by its offset, half the diameter as size
            Dim PipInf As NetPipe = ComPipes.PipeGetInfo(PrtLst.OfType(Of Mline).Single)
            Assert.Equal("C1", PipInf.PipNam)
            Assert.Equal("J1", PipInf.BegStr)
            Assert.Equal("J2", PipInf.EndStr)
            ' J1's invert of 100 plus the inlet offset of 0.5 gives 100.5.
            Assert.Equal(100.5, PipInf.BegElv)
            Assert.Equal(98.0, PipInf.EndElv)
            ' The conduit's diameter of 0.6 is halved into the pipe size.
            Assert.Equal(0.3, PipInf.PipSiz, 9)
            Assert.True(PipInf.BegPnt.IsEqualTo(New Point2d(1000, 2000)))
        End Using
    End Sub

    <Fact>
    Public Sub SwmmFileDrawsNodesAndConduitsInDialog()
        SpineRun.LoadTaltaZa()
        OpenDrawing("")
        ' The dialog is driven by its file button, the path, then Accept.
        Run("EpaSwmImp" & vbLf & "@FilSel" & vbLf & "@file=" & DataFile("two_nodes.inp") & vbLf & "@Accept")
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim MdlSpc As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead)
            Dim EntLst As List(Of Entity) = MdlSpc.Cast(Of ObjectId).Select(Function(I) CType(I.GetObject(OpenMode.ForRead), Entity)).ToList
            Dim MrkLst = EntLst.OfType(Of GeoPositionMarker).Where(Function(M) M.Layer = "EPA-SWMM-COORDINATES").ToList
            Assert.Equal({"J1", "J2"}, MrkLst.Select(Function(M) M.Text).OrderBy(Function(N) N).ToArray)
            Dim ConPln As Polyline = EntLst.OfType(Of Polyline).Single(Function(P) P.Layer = "EPA-SWMM-CONDUITS")
            Assert.True(ConPln.StartPoint.IsEqualTo(New Point3d(1000, 2000, 0)))
            Assert.True(ConPln.EndPoint.IsEqualTo(New Point3d(1030, 2040, 0)))
            Dim ConTxt As MText = EntLst.OfType(Of MText).Single(Function(T) T.Contents = "C1")
            ' The label sits at the conduit's midpoint: (1000 + 1030) / 2 and (2000 + 2040) / 2.
            Assert.True(ConTxt.Location.IsEqualTo(New Point3d(1015, 2020, 0)))
        End Using
    End Sub

    <Fact>
    Public Sub PipeIsDrawnAsSolidOrThickCircle()
        OpenDrawing("LINE handle=2A start=0,0 end=30,40")
        ' The pipe runs from 0,0 to 30,40, a length of 50, level at elevation 100.
        Dim PipDat As New NetPipe("P1") With {.TypNam = "Cylinder", .PipSiz = 0.3, .PipThk = 0.05, .PipOid = Oid("2A"),
                                              .BegPnt = New Point2d(0, 0), .BegElv = 100, .EndPnt = New Point2d(30, 40), .EndElv = 100}
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim SolOid As ObjectId = ComPipes.PipeAdd3D(PipDat, Draw3dMode.UseSol)
            Dim SolExt As Extents3d = CType(SolOid.GetObject(OpenMode.ForRead), Solid3d).GeometricExtents
            ' X is compared at zero decimals because the solid's round section can push its
            ' extents slightly past 30.
            Assert.Equal(30.0, SolExt.MaxPoint.X, 0)
            ' The top lies the size 0.3 above the elevation of 100.
            Assert.Equal(100.3, SolExt.MaxPoint.Z, 2)
            ' The thick circle runs the pipe's length and is lifted by size less wall
            Dim CirOid As ObjectId = ComPipes.PipeAdd3D(PipDat, Draw3dMode.UseThk)
            Dim CirObj As Circle = CirOid.GetObject(OpenMode.ForRead)
            ' The thickness is the 3-4-5 length of 50.
            Assert.Equal(50.0, CirObj.Thickness, 9)
            ' 100 + 0.3 size - 0.05 wall = 100.25.
            Assert.Equal(100.25, CirObj.Center.Z, 9)
            ' A Box type draws no solid and returns the null id.
            Assert.True(ComPipes.PipeAdd3D(New NetPipe("P2") With {.TypNam = "Box"}, Draw3dMode.UseSol).IsNull)
            ' Both 3D pipes point at the 2D pipe and go with it
            ComPipes.Remove3D(New List(Of ObjectId) From {Oid("2A")})
            Assert.True(SolOid.IsErased)
            Assert.True(CirOid.IsErased)
            ActTrn.Commit()
        End Using
    End Sub

<Fact>
    Public Sub WrapPathsUnitesClosedOutlines()
        ' Two overlapping squares and one apart: two outlines, the first of area 100 + 100 - 25
        Dim SqrOne As New List(Of Point3d) From {New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 10, 0), New Point3d(0, 10, 0)}
        ' Shifting by 5,5 leaves a 5 x 5 overlap with the first square, so their union is 100 +
        ' 100 - 25 = 175.
        Dim SqrTwo As List(Of Point3d) = SqrOne.Select(Function(P) P + New Vector3d(5, 5, 0)).ToList
        ' Moved 50 along X, the third square touches neither of the others and stays an outline of
        ' its own.
        Dim SqrThr As List(Of Point3d) = SqrOne.Select(Function(P) P + New Vector3d(50, 0, 0)).ToList
        Dim RngLst As List(Of List(Of Point3d)) = ComSupport.WrapPaths(New List(Of List(Of Point3d)) From {SqrOne, SqrTwo, SqrThr})
        Assert.Equal(2, RngLst.Count)
        ' Shoelace formula; the absolute value makes the area independent of ring orientation.
        Dim AreLst As List(Of Double) = RngLst.Select(Function(R) Math.Abs(Enumerable.Range(0, R.Count).Sum(Function(I) R(I).X * R((I + 1) Mod R.Count).Y - R((I + 1) Mod R.Count).X * R(I).Y)) / 2).OrderBy(Function(A) A).ToList
        Assert.Equal(100.0, AreLst(0), 6)
        Assert.Equal(175.0, AreLst(1), 6)
    End Sub

End Class
