Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TaltaZa

' The linetype and symbol legends (GenLtpLeg, GenSymLeg), the linetype manager (GenLtpMan) and the
' draw order by layer (ObjOrdLay), each run through its command in the host.

Public Class LegendTests

    ''' <summary>
    ''' Reads MdiActiveDocument on each call, so once OpenRun has opened the test drawing it returns
    ''' that drawing's database and not one held from earlier.
    ''' </summary>
    Private Shared Function ActDbs() As Database
        Return Application.DocumentManager.MdiActiveDocument.Database
    End Function

    ''' <summary>The model space entities of the active drawing, in the order made.</summary>
    Private Shared Function Entities() As List(Of Entity)
        ' GetObject needs an open transaction. Each model space id is cast with CType, so a
        ' non-entity object there would throw InvalidCastException.
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Return SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead).Cast(Of ObjectId).Select(Function(I) CType(I.GetObject(OpenMode.ForRead), Entity)).ToList
        End Using
    End Function

    <Fact>
    Public Sub LinetypeLegendOfUsedLinetypesDrawsSampleAndLabelRows()
        ' * DASHED is used by a line, HIDDEN by a layer, BORDER by nothing
        Dim RunOut As String = SpineRun.OpenRun("LTYPE name=DASHED comments=""Dashed __ __""" & vbLf & "LTYPE name=HIDDEN" & vbLf &
                                                "LTYPE name=BORDER" & vbLf & "LAYER name=WALLS color=1 linetype=HIDDEN" & vbLf &
                                                "LINE handle=2A start=0,0 end=10,0 linetype=DASHED",
                                                "GenLtpLeg" & vbLf & "Used" & vbLf & "100,100")
        ' There are three rows: Continuous, DASHED from the line and HIDDEN from layer WALLS.
        ' BORDER, which nothing uses, is left out under the Used option.
        Assert.Contains("DS> Linetype Legend: (3) Linetypes.", RunOut)
        Dim EntLst As List(Of Entity) = Entities()
        ' Sample lines start at the picked X of 100, which leaves out the drawing's own line at
        ' 0,0. Creation order is the row order, from top to bottom.
        Dim LinLst = EntLst.OfType(Of Line).Where(Function(L) L.StartPoint.X = 100).ToList
        Assert.Equal({"Continuous", "DASHED", "HIDDEN"}, LinLst.Select(Function(L) L.Linetype).ToArray)
        ' * Rows 2.5 text heights apart, the label after the 20 text heights long sample
        Assert.True(LinLst(1).StartPoint.IsEqualTo(New Point3d(100, 93.75, 0)))
        ' The second row's 93.75 is 100 less 2.5 × 2.5, so the text height is 2.5. The label X is
        ' 100, plus the 20-height sample (50), plus one more height, giving 152.5. The contents
        ' join the name and the description with a dash.
        Dim LabTxt As MText = EntLst.OfType(Of MText).Single(Function(T) T.Contents = "DASHED - Dashed __ __")
        Assert.True(LabTxt.Location.IsEqualTo(New Point3d(152.5, 93.75, 0)))
    End Sub

    <Fact>
    Public Sub SymbolLegendFitsEachBlockIntoItsRowWithName()
        ' Each block holds one circle: TREE is 4 units across and centred on its origin, MH is 1
        ' unit across and centred at 1,1.
        Dim RunOut As String = SpineRun.OpenRun("BLOCK handle=50 name=TREE comments=""Tree symbol""" & vbLf & "CIRCLE owner=50 center=0,0,0 radius=2" & vbLf &
                                                "BLOCK handle=60 name=MH" & vbLf & "CIRCLE owner=60 center=1,1,0 radius=0.5",
                                                "GenSymLeg" & vbLf & "All" & vbLf & "200,100")
        Assert.Contains("DS> Symbol Legend: (2) Symbols.", RunOut)
        Dim EntLst As List(Of Entity) = Entities()
        ' * MH first: its 1 unit wide circle scaled to the 5 unit square and centred at 202.5,100
        Dim MhxRef As BlockReference = EntLst.OfType(Of BlockReference).Single(Function(B) B.Name = "MH")
        ' The scale is the 5 unit square over the block's width: 5 / 1 for MH.
        Assert.Equal(5.0, MhxRef.ScaleFactors.X, 9)
        ' Rows run in name order, MH before TREE. The insertion point is the row centre less the
        ' scaled offset of the circle centre: 202.5 - 5 × 1 and 100 - 5 × 1 give 197.5,95.
        Assert.True(MhxRef.Position.IsEqualTo(New Point3d(197.5, 95, 0)))
        Dim TreRef As BlockReference = EntLst.OfType(Of BlockReference).Single(Function(B) B.Name = "TREE")
        ' TREE's circle is centred on its base point, so its position is the second row's centre
        ' itself, 7.5 units (1.5 squares) below the first.
        Assert.True(TreRef.Position.IsEqualTo(New Point3d(202.5, 92.5, 0)))
        Assert.Contains(EntLst.OfType(Of MText), Function(T) T.Contents = "TREE - Tree symbol")
    End Sub

    <Fact>
    Public Sub LinetypeManagerLoadsSetsCurrentAndDeletesOnlyUnused()
        Dim LinFil As String = Path.Combine(Path.GetTempPath, "legend_test.lin")
        File.WriteAllText(LinFil, ";; test" & vbLf & "*BORDER,Border __ . __" & vbLf & "A,.5,-.25,0,-.25" & vbLf &
                                  "*CENTER,Center ____ _" & vbLf & "A,1.25,-.25,.25,-.25" & vbLf & "*DASHED,Dashed" & vbLf & "A,.5,-.25")
        Dim RunOut As String = SpineRun.OpenRun("LTYPE name=DASHED comments=Mine" & vbLf & "LINE handle=2A start=0,0 end=10,0 linetype=DASHED",
                                                "GenLtpMan" & vbLf & "@LtpLod" & vbLf & "@file=" & LinFil & vbLf &
                                                "@LtpLst=CENTER" & vbLf & "@LtpCur" & vbLf &
                                                "@LtpLst=BORDER" & vbLf & "@LtpLst=CENTER" & vbLf & "@LtpLst=DASHED" & vbLf & "@LtpDel" & vbLf & "@Accept")
        ' DASHED already exists in the drawing, so only BORDER and CENTER are loaded from the
        ' file, and the drawing's DASHED keeps its own description.
        Assert.Contains("DS> Loaded (2) Linetypes.", RunOut)
        ' Of the three selected, CENTER is current and DASHED is used by the line, so only BORDER
        ' is removed.
        Assert.Contains("DS> Deleted (1) Linetypes, (2) In Use.", RunOut)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim LtpDic As Dictionary(Of String, String) = SupExtDatabase.LtypeCommentDict(ActDbs, False)
            Assert.Equal({"CENTER", "Continuous", "DASHED"}, LtpDic.Keys.OrderBy(Function(N) N, StringComparer.OrdinalIgnoreCase).ToArray)
            Assert.Equal("Center ____ _", LtpDic("CENTER"))
            Assert.Equal("Mine", LtpDic("DASHED"))
            Assert.Equal("CENTER", CType(ActDbs.Celtype.GetObject(OpenMode.ForRead), LinetypeTableRecord).Name)
        End Using
    End Sub

    <Fact>
    Public Sub DrawOrderByLayerPutsLayersTopOfListOnTop()
        ' Clears the stored layer order so the dialog lists the drawing's layers afresh instead of
        ' an order saved by an earlier run.
        DotNetSupp.GenRegistry.RegPutValue("TaltaZa", "DisOrdByLayer", "LayOrd", "")
        ' * Listed 0, A, B, C; C moved to the top gives C, 0, A, B
        Dim RunOut As String = SpineRun.OpenRun("LAYER name=A color=1" & vbLf & "LAYER name=B color=2" & vbLf & "LAYER name=C color=3" & vbLf &
                                                "LINE handle=2A layer=A start=0,0 end=10,0" & vbLf & "LINE handle=2B layer=B start=0,1 end=10,1" & vbLf &
                                                "LINE handle=2C layer=C start=0,2 end=10,2" & vbLf & "LINE handle=2D layer=A start=0,3 end=10,3",
                                                "ObjOrdLay" & vbLf & "@LayLst=C" & vbLf & "@LayUp" & vbLf & "@LayUp" & vbLf & "@LayUp" & vbLf & "@Accept")
        Assert.Contains("DS> Draw Order Set By (4) Layers.", RunOut)
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction
            Dim CurBtr As BlockTableRecord = SupExtDatabase.ModelSpace(ActDbs, OpenMode.ForRead)
            ' GetFullDrawOrder lists the model space ids from first drawn to last. A layer higher
            ' in the list is drawn later, and lines on the same layer keep their handle order, 2A
            ' before 2D.
            Dim DrwOrd As DrawOrderTable = CurBtr.DrawOrderTableId.GetObject(OpenMode.ForRead)
            ' * Drawn first to last: B, then A's two lines, then C on top
            Assert.Equal({"2B", "2A", "2D", "2C"}, DrwOrd.GetFullDrawOrder(0).Cast(Of ObjectId).Select(Function(I) I.Handle.ToString).ToArray)
        End Using
    End Sub

End Class
