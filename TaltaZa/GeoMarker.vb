Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' Geographic position markers: a point with a label text and notes, in the current space.
''' </summary>
Public Module GeoMarker

    ''' <summary>What a marker shows: its point, its label and its notes</summary>
    Public Structure MarkerData
        Public InsPnt As Point3d
        Public TxtStr As String
        Public NotStr As String
    End Structure

    ''' <summary>Add a marker to the current space in the top transaction and return its id</summary>
    Public Function Add(MrkDat As MarkerData) As ObjectId
        Dim NewMrk As New GeoPositionMarker
        NewMrk.SetDatabaseDefaults()
        NewMrk.Position = MrkDat.InsPnt
        NewMrk.Text = If(MrkDat.TxtStr, "")
        NewMrk.Notes = If(MrkDat.NotStr, "")
        Add = SupExtEditor.ActSpc.AppendEntity(NewMrk)
        SupExtDatabase.ActTrn.AddNewlyCreatedDBObject(NewMrk, True)
    End Function

End Module
