Imports Teigha.GraphicsInterface

''' <summary>
''' The drawing overrule the plug-in registers for figure labelling (arcs, lines, faces and
''' polylines); created once at start-up and held in AppSupport.AppOvrObj.
''' </summary>
Public Class RegenOverrule
    Inherits DrawableOverrule

End Class
