' Extension methods for MPolygon: one appends a loop built from bulge vertices, and the other
' counts the vertices across all loops.
Imports Autodesk.AutoCAD.DatabaseServices

Public Module SumExtMPolygon

    ''' <summary>
    ''' Add loop to MPolygon
    ''' Creates MPolygonLoop instance
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub AddLoop(ByVal PolObj As MPolygon,
                       ByVal BulLst As List(Of BulgeVertex),
                       Optional ExcCro As Boolean = False,
                       Optional TolVal As Double = 0)

        Dim AddLnq As New MPolygonLoop
        For Each BulVrt In BulLst
            AddLnq.Add(BulVrt)
        Next

        ' The crossing flag and the tolerance pass straight through to AppendMPolygonLoop.
        PolObj.AppendMPolygonLoop(AddLnq, ExcCro, TolVal)

    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function VertexCount(ByVal PolObj As MPolygon) As Integer

        Dim Edf As BulgeVertexCollection
        Dim ResVal As Integer = 0

        ' Adds up the vertex count of every loop; a polygon with no loops gives 0.
        For P = 0 To PolObj.NumMPolygonLoops - 1
            Edf = PolObj.GetMPolygonLoopAt(P)
            ResVal += Edf.Count
        Next

        Return ResVal

    End Function

End Module
