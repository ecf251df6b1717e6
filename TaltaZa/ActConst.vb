''' <summary>
''' Constants of the running application.
''' </summary>
Public Module ActConst

    ''' <summary>Help topic of the figure and modify tools</summary>
    Public Const MWModName As String = "TaltaZa"

End Module
