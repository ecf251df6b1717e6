Imports Teigha.GraphicsInterface

''' <summary>
''' The drawing overrule the plug-in registers for figure labelling (arcs, lines, faces and
''' polylines); created once at start-up and held in AppSupport.AppOvrObj.
''' </summary>
Public Class RegenOverrule
    Inherits DrawableOverrule

    ''' <summary>Labels are on (the FIG label toggle)</summary>
    Public PrcActTog As Boolean

    ''' <summary>Figure kinds labelled: arcs, 3D faces, lines, light-weight and 3D polylines, feature lines, and figures inside block references</summary>
    Public PrcArcObj As Boolean, PrcFacObj As Boolean, PrcLinObj As Boolean, PrcPlnObj As Boolean, PrcPl3Obj As Boolean, PrcFeaObj As Boolean, PrcRefObj As Boolean

    ''' <summary>Label colour (its text as chosen in the label options)</summary>
    Public DrwLabCol As String

    ''' <summary>Segment labels: coloured by slope, label, direction arrow, grade, distance</summary>
    Public DrwSegCol As Boolean, DrwSegLbl As Boolean, DrwSegArr As Boolean, DrwSegGrd As Boolean, DrwSegDis As Boolean

    ''' <summary>Vertex labels: label, tick, station, elevation, low/high point</summary>
    Public DrwVtxLbl As Boolean, DrwVtxTic As Boolean, DrwVtxSta As Boolean, DrwVtxElv As Boolean, DrwVtxLhl As Boolean

    ''' <summary>Shortest segment that gets a label</summary>
    Public PrmMinLen As Double

    ''' <summary>Slope colours: each slope (percent) to the colour of segments up to it</summary>
    Public DrwSlpDic As New Dictionary(Of Double, System.Drawing.Color)


End Class
