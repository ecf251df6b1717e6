Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' A transformation from one coordinate system to another, made once and used for many points,
''' extents and drawing objects. ToLatLon is the same transformation; callers make it with "LL84"
''' as the target system.
''' </summary>
Public Class ProjectX
    Implements IDisposable

    Private PrjTrn As GeoCoordinateTransformer

    ''' <summary>Source and target system IDs</summary>
    Public Sub New(SrcNam As String, TarNam As String)
        PrjTrn = GeoCoordinateTransformer.Create(SrcNam, TarNam)
    End Sub

    ''' <summary>Transform a point in place</summary>
    Public Sub TransformPoint(ByRef PrjPnt As Point3d)
        PrjPnt = PrjTrn.TransformPoint(PrjPnt)
    End Sub

    ''' <summary>Transform three coordinates in place</summary>
    Public Sub TransformXYZ(ByRef PosX As Double, ByRef PosY As Double, ByRef PosZ As Double)
        Dim NewPnt As Point3d = PrjTrn.TransformPoint(New Point3d(PosX, PosY, PosZ))
        PosX = NewPnt.X : PosY = NewPnt.Y : PosZ = NewPnt.Z
    End Sub

    ''' <summary>Transform extents in place: the box of its four transformed corners</summary>
    Public Sub TransformExtents(ByRef PrjExt As Extents3d)
        Dim MinPnt As Point3d = PrjExt.MinPoint, MaxPnt As Point3d = PrjExt.MaxPoint
        Dim NewExt As New Extents3d(PrjTrn.TransformPoint(MinPnt), PrjTrn.TransformPoint(MinPnt))
        NewExt.AddPoint(PrjTrn.TransformPoint(New Point3d(MinPnt.X, MaxPnt.Y, MinPnt.Z)))
        NewExt.AddPoint(PrjTrn.TransformPoint(New Point3d(MaxPnt.X, MinPnt.Y, MaxPnt.Z)))
        NewExt.AddPoint(PrjTrn.TransformPoint(MaxPnt))
        PrjExt = NewExt
    End Sub

    ''' <summary>Transformed point</summary>
    Public Function ToLatLon(PrjPnt As Point3d) As Point3d
        Return PrjTrn.TransformPoint(PrjPnt)
    End Function

    ''' <summary>Transformed points</summary>
    Public Function ToLatLon(PrjPts As List(Of Point3d)) As List(Of Point3d)
        Dim NewLst As New List(Of Point3d)
        For Each PrjPnt As Point3d In PrjPts
            NewLst.Add(PrjTrn.TransformPoint(PrjPnt))
        Next
        Return NewLst
    End Function

    ''' <summary>
    ''' Move every vertex, position or centre of the drawing objects into the target system
    ''' (polylines, lines, points, circles, arcs, texts and block references).
    ''' </summary>
    Public Sub TransformObjects(ObjIds As List(Of ObjectId))
        Using ActTrn As Transaction = ActDbs.TransactionManager.StartTransaction()
            For Each ObjIdx As ObjectId In ObjIds
                Dim ObjEnt As Entity = ActTrn.GetObject(ObjIdx, OpenMode.ForWrite)
                Select Case True
                    Case TypeOf ObjEnt Is Polyline
                        Dim CurPly As Polyline = ObjEnt
                        For VtxIdx As Integer = 0 To CurPly.NumberOfVertices - 1
                            Dim NewPnt As Point3d = PrjTrn.TransformPoint(CurPly.GetPoint3dAt(VtxIdx))
                            CurPly.SetPointAt(VtxIdx, New Point2d(NewPnt.X, NewPnt.Y))
                        Next
                    Case TypeOf ObjEnt Is Line
                        Dim CurLin As Line = ObjEnt
                        CurLin.StartPoint = PrjTrn.TransformPoint(CurLin.StartPoint)
                        CurLin.EndPoint = PrjTrn.TransformPoint(CurLin.EndPoint)
                    Case TypeOf ObjEnt Is DBPoint
                        Dim CurPnt As DBPoint = ObjEnt
                        CurPnt.Position = PrjTrn.TransformPoint(CurPnt.Position)
                    Case TypeOf ObjEnt Is Circle
                        Dim CurCir As Circle = ObjEnt
                        CurCir.Center = PrjTrn.TransformPoint(CurCir.Center)
                    Case TypeOf ObjEnt Is Arc
                        Dim CurArc As Arc = ObjEnt
                        CurArc.Center = PrjTrn.TransformPoint(CurArc.Center)
                    Case TypeOf ObjEnt Is DBText
                        Dim CurTxt As DBText = ObjEnt
                        CurTxt.Position = PrjTrn.TransformPoint(CurTxt.Position)
                    Case TypeOf ObjEnt Is MText
                        Dim CurTxt As MText = ObjEnt
                        CurTxt.Location = PrjTrn.TransformPoint(CurTxt.Location)
                    Case TypeOf ObjEnt Is BlockReference
                        Dim BlkRef As BlockReference = ObjEnt
                        BlkRef.Position = PrjTrn.TransformPoint(BlkRef.Position)
                End Select
            Next
            ActTrn.Commit()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If PrjTrn IsNot Nothing Then PrjTrn.Dispose()
        PrjTrn = Nothing
    End Sub

End Class
