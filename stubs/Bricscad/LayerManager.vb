' Stand-in for the BricsCAD .NET API (Teigha.LayerManager: layer filters and layer groups), written
' for the TaltaZa project from its callers. It is not BricsCAD's code. Plain holders: a tree of
' filters under a root; a layer group is an id filter holding layer ids. They are kept with the
' database while it is open, not in the drawing file.

Imports Teigha.DatabaseServices

Namespace Teigha.LayerManager

    ''' <summary>A named layer filter with filters nested below it.</summary>
    Public Class LayerFilter

        Public Property Name As String = ""

        Public ReadOnly Property NestedFilters As New LayerFilterCollection

        ''' <summary>True for a filter that lists layers by id (a layer group).</summary>
        Public Overridable ReadOnly Property IsIdFilter As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>A layer group: the layers it lists by id.</summary>
    Public Class LayerGroup
        Inherits LayerFilter

        Public ReadOnly Property LayerIds As New ObjectIdCollection

        Public Overrides ReadOnly Property IsIdFilter As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>The filters of a level of the tree.</summary>
    Public Class LayerFilterCollection
        Implements IEnumerable

        Private ReadOnly FilLst As New List(Of LayerFilter)

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return FilLst.GetEnumerator()
        End Function
    End Class

    ''' <summary>All layer filters of a drawing, under one root.</summary>
    Public Class LayerFilterTree

        Public ReadOnly Property Root As New LayerFilter With {.Name = "All"}
    End Class

End Namespace
