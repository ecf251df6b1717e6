Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DotNetSupp

''' <summary>
''' Figures: survey linework (lines, arcs, polylines) read and written as vertex lists, with a
''' name and description kept in the figure's DSMW_XDATA fields NAME and DESC.
''' </summary>
Public Module GenFigures

    ''' <summary>Return the vertices of a figure; an entity that is not a figure gives an empty list</summary>
    Public Function GetData(FigEnt As Entity) As List(Of Vertex3d)
        GetData = New List(Of Vertex3d)
        If TypeOf FigEnt Is Line Then
            Dim FigLin As Line = FigEnt
            GetData.Add(New Vertex3d(FigLin.StartPoint))
            GetData.Add(New Vertex3d(FigLin.EndPoint))
        ElseIf TypeOf FigEnt Is Arc Then
            Dim FigArc As Arc = FigEnt
            ' * The bulge is the tangent of a quarter of the included angle
            Dim IncAng As Double = FigArc.EndAngle - FigArc.StartAngle
            If IncAng < 0 Then IncAng += 2 * Math.PI
            GetData.Add(New Vertex3d(FigArc.StartPoint, Math.Tan(IncAng / 4)))
            GetData.Add(New Vertex3d(FigArc.EndPoint))
        ElseIf TypeOf FigEnt Is Polyline Then
            Dim FigPln As Polyline = FigEnt
            For VtxIdx As Integer = 0 To FigPln.NumberOfVertices - 1
                GetData.Add(New Vertex3d(FigPln.GetPoint3dAt(VtxIdx), FigPln.GetBulgeAt(VtxIdx)))
            Next
        ElseIf TypeOf FigEnt Is Polyline3d Then
            Dim FigPl3 As Polyline3d = FigEnt
            For Each VtxOid As ObjectId In FigPl3
                Dim CurVtx As PolylineVertex3d = VtxOid.GetObject(OpenMode.ForRead)
                GetData.Add(New Vertex3d(CurVtx.Position))
            Next
        End If
    End Function

    ''' <summary>Replace the vertices of a figure (polylines; a line takes the first and last vertex)</summary>
    Public Sub SetData(FigEnt As Entity, VtxLst As List(Of Vertex3d))
        If VtxLst.Count < 2 Then Exit Sub
        If Not FigEnt.IsWriteEnabled Then FigEnt.UpgradeOpen()
        If TypeOf FigEnt Is Line Then
            Dim FigLin As Line = FigEnt
            FigLin.StartPoint = VtxLst(0).Point
            FigLin.EndPoint = VtxLst(VtxLst.Count - 1).Point
        ElseIf TypeOf FigEnt Is Polyline Then
            Dim FigPln As Polyline = FigEnt
            ' * Add the new vertices after the old ones, then drop the old ones
            Dim OldCnt As Integer = FigPln.NumberOfVertices
            For Each CurVtx As Vertex3d In VtxLst
                FigPln.AddVertexAt(FigPln.NumberOfVertices, SupExtPoint3d.To2D(CurVtx.Point), CurVtx.Bulge, 0, 0)
            Next
            For VtxIdx As Integer = OldCnt - 1 To 0 Step -1
                FigPln.RemoveVertexAt(VtxIdx)
            Next
        ElseIf TypeOf FigEnt Is Polyline3d Then
            Dim FigPl3 As Polyline3d = FigEnt
            Dim OldLst As New List(Of ObjectId)
            For Each VtxOid As ObjectId In FigPl3
                OldLst.Add(VtxOid)
            Next
            For Each CurVtx As Vertex3d In VtxLst
                Using NewVtx As New PolylineVertex3d(CurVtx.Point)
                    FigPl3.AppendVertex(NewVtx)
                    FigPl3.Database.TransactionManager.TopTransaction.AddNewlyCreatedDBObject(NewVtx, True)
                End Using
            Next
            For Each VtxOid As ObjectId In OldLst
                VtxOid.GetObject(OpenMode.ForWrite).Erase()
            Next
        End If
    End Sub

    ''' <summary>Return the figure's name (Item1) and description (Item2)</summary>
    Public Function GetNameDesc(FigEnt As Entity) As GenStrings.StringPair
        Dim XdaDic As Dictionary(Of String, String) = SupExtEntity.GetExtended(FigEnt, "DSMW_XDATA")
        Dim FigNam As String = "", FigDes As String = ""
        XdaDic.TryGetValue("NAME", FigNam)
        XdaDic.TryGetValue("DESC", FigDes)
        Return New GenStrings.StringPair(FigNam, FigDes)
    End Function

End Module
