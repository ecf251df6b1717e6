' Entity type that adds nothing to EntityX, so it carries only a color index, a layer and extended
' data.
Imports DotNetSupp.EntitySupp
Public Class NullX
    Inherits EntityX

End Class
