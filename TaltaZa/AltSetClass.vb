' Holds drawing options as plain auto-properties with no logic; the ComponentModel attributes let
' a property grid group every entry under "Settings" and show its display name and description
' instead of the short property name.
Imports System.ComponentModel

''' <summary>
''' With no constructor, each Boolean starts False, each number 0 and LayNam Nothing until a caller
''' assigns them.
''' </summary>
Friend Class AltSetClass

#Region " Settings "

    ''' <summary>
    ''' The four side flags are independent, so any mix, including none, can be set.
    ''' </summary>
    <CategoryAttribute("Settings"), DisplayNameAttribute("Coordinates Left"),
    DescriptionAttribute("Label Coordinates on Left Side.")>
    Public Property CrdLft As Boolean

    <CategoryAttribute("Settings"), DisplayNameAttribute("Coordinates Right"),
    DescriptionAttribute("Label Coordinates on Right Side.")>
    Public Property CrdRgt As Boolean

    <CategoryAttribute("Settings"), DisplayNameAttribute("Coordinates Top"),
    DescriptionAttribute("Label Coordinates on Top Side.")>
    Public Property CrdTop As Boolean

    <CategoryAttribute("Settings"), DisplayNameAttribute("Coordinates Bottom"),
    DescriptionAttribute("Label Coordinates on Bottom Side.")>
    Public Property CrdBot As Boolean

    <CategoryAttribute("Settings"), DisplayNameAttribute("Coordinates Rotate"),
    DescriptionAttribute("Rotate Labels on Top/Bottom.")>
    Public Property CrdRot As Boolean

    ''' <summary>
    ''' Only the description gives meaning to 0 and 256; the property itself accepts any Integer.
    ''' </summary>
    <CategoryAttribute("Settings"), DisplayNameAttribute("Draw Geometry Color"),
    DescriptionAttribute("Draw Color Number (0=ByBlock, 256=ByLayer).")>
    Public Property DrwCol As Integer

    <CategoryAttribute("Settings"), DisplayNameAttribute("Draw Tic Marks"),
    DescriptionAttribute("Draw Tic Marks (Instead of Lines).")>
    Public Property DrwTic As Boolean

    ''' <summary>
    ''' Stored as given with no range check, so zero or negative sizes pass through.
    ''' </summary>
    <CategoryAttribute("Settings"), DisplayNameAttribute("Draw Tic Size"),
    DescriptionAttribute("Tic Leg Size.")>
    Public Property TicSiz As Double

    <CategoryAttribute("Settings"), DisplayNameAttribute("Label Text Size"),
    DescriptionAttribute("Label Text Size.")>
    Public Property TxtSiz As Double

    <CategoryAttribute("Settings"), DisplayNameAttribute("Draw Layer Name"),
    DescriptionAttribute("Layer for Geometry.")>
    Public Property LayNam As String

    <CategoryAttribute("Settings"), DisplayNameAttribute("Draw Layer Lock"),
    DescriptionAttribute("Lock Layer to Protect.")>
    Public Property LayLok As Boolean

#End Region

End Class
