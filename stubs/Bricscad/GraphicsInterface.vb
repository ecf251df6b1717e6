' Stand-in for the BricsCAD .NET API (Teigha.GraphicsInterface: drawable overrules and transient
' graphics), written for the TaltaZa project from its callers. It is not BricsCAD's code: there is no
' display, so the transient manager only holds the drawables it is given until they are erased.

Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.GraphicsInterface

    ''' <summary>Base of overrules that change how objects draw (never drawn by the stand-in).</summary>
    Public Class DrawableOverrule
        Inherits Overrule
    End Class

    ''' <summary>How long and where a transient is drawn.</summary>
    Public Enum TransientDrawingMode
        DirectShortTerm = 0
        Highlight = 1
        DirectTopmost = 2
        Main = 3
        Contrast = 4
    End Enum

    ''' <summary>Holds the transient drawables in the order they were added.</summary>
    Public Class TransientManager
        Inherits DisposableWrapper

        Private Shared ReadOnly CurMgr As New TransientManager
        Private ReadOnly DrwLst As New List(Of Object)

        Public Shared ReadOnly Property CurrentTransientManager As TransientManager
            Get
                Return CurMgr
            End Get
        End Property

        Public Function AddTransient(drawable As Object, mode As TransientDrawingMode, subDrawingMode As Integer, viewportNumbers As IntegerCollection) As Boolean
            If drawable Is Nothing OrElse DrwLst.Contains(drawable) Then Return False
            DrwLst.Add(drawable)
            Return True
        End Function

        Public Function EraseTransient(drawable As Object, viewportNumbers As IntegerCollection) As Boolean
            Return DrwLst.Remove(drawable)
        End Function
    End Class

End Namespace
