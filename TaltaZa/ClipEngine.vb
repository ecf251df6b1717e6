Imports Clipper2Lib

''' <summary>
''' The polygon clipping engine in the shape ComSupport calls it (options in the constructor, AddPath
''' with a closed flag, Execute with the solution before the fill rule), joined to the Clipper2
''' package.
''' </summary>
Public Class Clipper64
    Inherits Clipper2Lib.Clipper64

    ''' <summary>Options as bit flags: 1 reverses the solution paths, 4 keeps collinear vertices</summary>
    Public Sub New(ClpOpt As Integer)
        ReverseSolution = (ClpOpt And 1) <> 0
        PreserveCollinear = (ClpOpt And 4) <> 0
    End Sub

    ''' <summary>Add a path as clip, or as closed (polygon) or open subject</summary>
    Public Sub AddPath(PntLst As List(Of Point64), PthTyp As PathType, IsClo As Boolean)
        If PthTyp = PathType.Clip Then
            AddClip(New Path64(PntLst))
        ElseIf IsClo Then
            AddSubject(New Path64(PntLst))
        Else
            AddOpenSubject(New Path64(PntLst))
        End If
    End Sub

    ''' <summary>Run the operation and add the closed solution paths to SolCol</summary>
    Public Overloads Function Execute(ClpTyp As ClipType, SolCol As List(Of List(Of Point64)), FilRul As FillRule) As Boolean
        Dim SolPth As New Paths64
        Execute = Execute(ClpTyp, FilRul, SolPth)
        SolCol.AddRange(SolPth)
    End Function

End Class
