' Point entity with one Position; its constructor changes the base color index 256 to 255.
Imports DotNetSupp.EntitySupp
Public Class DbPointX
    Inherits EntityX

    Public Sub New()
        ColorIndex = 255
    End Sub

    Public Property Position As PointX


End Class
