''' <summary>
''' Base for drawing entities, holding a color index, a layer and a string-to-string extended data
''' map. The constructor sets the color index to 256, overriding the 255 initializer. Setting
''' Extended stores a copy of the given dictionary, and Nothing is ignored, so the previous map
''' stays.
''' </summary>
Public Class EntityX
    Public Sub New()
        ColorIndex = 256
        Layer = ""
        Extended = New Dictionary(Of String, String)
    End Sub

    Public Property ColorIndex As Integer = 255

    Public Property Extended As Dictionary(Of String, String)
        Get
            Return _ExtDat
        End Get
        Set(value As Dictionary(Of String, String))
            If value IsNot Nothing Then
                _ExtDat = New Dictionary(Of String, String)(value)
            End If
        End Set
    End Property

    Public Property Layer As String = ""

    Private _ExtDat As Dictionary(Of String, String)
End Class
