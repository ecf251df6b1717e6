' Holds the application's user settings as one flat set of properties that a .NET property grid
' can show and edit, grouped by Category attributes and labelled by DisplayName attributes. Most
' members are plain auto-properties with no validation, so ranges given in descriptions (such as
' colour numbers 1-254) are not enforced here. One numeric setting keeps its value as text in a
' private field and converts it on every access. Two string converters at the end turn free-text
' properties into pick lists: one is built from drawing files found in a folder, the other from a
' fixed pair of method names.
Imports System.ComponentModel

''' <summary>
''' Until something assigns them, every property keeps its type's default: Nothing for strings,
''' False for Booleans and zero for numbers. Nothing in this class fills in starting values.
''' </summary>
Public Class AppSetClass

  ''' <summary>
  ''' Backing text for GenMidOrd. It stays Nothing until the setter first runs, and only that setter
  ''' writes it.
  ''' </summary>
  Private _GenMidOrd As String

  ''' <summary>
  ''' The property grid reads these attributes. Category picks the collapsible group, Description
  ''' fills the help pane, and DisplayName replaces the code name as the row label, so renaming the
  ''' property leaves the label the user sees unchanged.
  ''' </summary>
  <Category("Alignment")> _
  <Description("Format string for alignment (and other) station values.")> _
  <DisplayName("Station Format")> _
  Public Property AliStaFmt As String

  <Category("Alignment")> _
  <Description("Format string for leader based labels.")> _
  <DisplayName("Sta/Ofs Format")> _
  Public Property AliLeaFmt As String

  <Category("Display")> _
  <Description("Display important drawing warnings.")> _
  <DisplayName("Drawing Warnings")> _
  Public Property DisDwgWrn As Boolean

  <Category("Display")> _
  <Description("Turn off FIELDDISPLAY when generating fields.")> _
  <DisplayName("Field Display")> _
  Public Property DisFldOff As Boolean

  <Category("Display")> _
  <Description("Controls visibility of temporary graphic markers.")> _
  <DisplayName("Glyth Display")> _
  Public Property DisGlyTog As Boolean

  <Category("Display")> _
  <Description("Overrule built-in generation allowing 3dPolylines to display linetypes.")> _
  <DisplayName("Polyline3d Ltype")> _
  Public Property DisPlnLtp As Boolean

  ''' <summary>
  ''' The Editor attribute swaps the plain text box for a folder-browse dialog in the grid. The
  ''' value is still a plain string path, and nothing here checks that the folder exists.
  ''' </summary>
  <Category("Folders")> _
  <Description("Data folder containing default blocks in various categories.")> _
  <DisplayName("Data Folder")> _
  <Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property GenDatFol As String

  ''' <summary>
  ''' The Point Symbol drop-down reads its folder from MapDefault.GenPntFol, not from the object
  ''' being edited. The list therefore reflects whatever folder that member holds when the list is
  ''' built.
  ''' </summary>
  <Category("Folders")> _
  <Description("Folder containing variations on survey point blocks.")> _
  <DisplayName("Point Folder")> _
  <Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property GenPntFol As String

  <Category("Folders")> _
  <Description("Default (root) folder for drawing symbols.")> _
  <DisplayName("Symbol Folder")> _
  <Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property GenSymFol As String

  <Category("Folders")> _
  <Description("Default folder for downloaded content such as slippy tile images.")> _
  <DisplayName("Web Folder")> _
  <Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property GenWebFol As String

  <Category("General")> _
  <Description("Character(s) to use a spacer between bearing letters and numbers (default is single space).")> _
  <DisplayName("Bearing Spacer")> _
  Public Property GenBrgSpc As String

  ''' <summary>
  ''' The description ties this to Dynamic Update, but the two are independent Booleans here and no
  ''' coupling is enforced in this class.
  ''' </summary>
  <Category("General")> _
  <Description("Determines whether reports generate static or dynamic tables, requires updates on (below).")> _
  <DisplayName("Dynamic Tables")> _
  Public Property GenDynTbl As Boolean

  <Category("General")> _
  <Description("Automatically update linked objects on change.")> _
  <DisplayName("Dynamic Update")> _
  Public Property GenDynUpd As Boolean

  ''' <summary>
  ''' Exposed as a Double but stored as text. The setter formats with CStr and the getter parses
  ''' with CDbl, both under the current culture, so setting 0.25 stores "0.25" and reads back 0.25.
  ''' </summary>
  <Category("General")> _
  <Description("Default value for curve approximation tools.")> _
  <DisplayName("Middle Ordinate")> _
  Public Property GenMidOrd As Double
    Get
      ' The conversion runs on every read. Because only the setter writes the field, and it always
      ' writes CStr of a Double, the text parses back under the same culture.
      Return CDbl(_GenMidOrd)
    End Get
    Set(value As Double)
      ' CStr follows the current decimal separator, so 0.25 may become "0,25". This stays
      ' consistent with CDbl only while the culture does not change between the write and the
      ' read.
      _GenMidOrd = CStr(value)
    End Set
  End Property

  <Category("General")> _
  <Description("Use azimuths instead of bearings in entry and reports.")> _
  <DisplayName("Use Azimuths")> _
  Public Property GenUseAzi As Boolean

  <Category("Geotech")> _
  <Description("Default block name for boreholes.")> _
  <DisplayName("Borehole Block")> _
  Public Property GeoBorBlk As String

  <Category("Geotech")> _
  <Description("Default layer for new borehole inserts.")> _
  <DisplayName("Borehole Layer")> _
  Public Property GeoBorLay As String

  <Category("Geotech")> _
  <Description("Default scale for new borehole inserts.")> _
  <DisplayName("Borehole Scale")> _
  Public Property GeoBorScl As Single

  <Category("Geotech")> _
  <Description("Block tag name for borehole identifier.")> _
  <DisplayName("Borehole TagName")> _
  Public Property GeoBorTag As String

  <Category("Geotech")> _
  <Description("Default strata definition path + file.")> _
  <DisplayName("Strata File Name")> _
  Public Property GeoCstFil As String

  <Category("HtmlParms")> _
  <Description("Background color for all html based reports.")> _
  <DisplayName("Background Color")> _
  Public Property HtmBakCol As String

  <Category("HtmlParms")> _
  <Description("Border color for all html based report tables.")> _
  <DisplayName("Border Color")> _
  Public Property HtmBdrCol As String

  <Category("HtmlParms")> _
  <Description("Border color for all html based report text.")> _
  <DisplayName("Foreground Color")> _
  Public Property HtmForCol As String

  <Category("HtmlParms")> _
  <Description("Font name for all html based report text.")> _
  <DisplayName("Font Name")> _
  Public Property HtmFntNam As String

  <Category("HtmlParms")> _
  <Description("Font name for all html based report text.")> _
  <DisplayName("Font Name")> _
  Public Property HtmFntSiz As String

  ''' <summary>
  ''' The backslash-P sequence is stored exactly as typed. Nothing in this class interprets it or
  ''' any other template code.
  ''' </summary>
  <Category("Labels")> _
  <Description("Template for area labels, use \P for new line.")> _
  <DisplayName("Area Template")> _
  Public Property LblAreTpl As String

  <Category("Labels")> _
  <Description("Template for top line of curve label.")> _
  <DisplayName("Curve Top Line")> _
  Public Property LblCrvTop As String

  <Category("Labels")> _
  <Description("Template for bottom line of curve label.")> _
  <DisplayName("Curve Bottom Line")> _
  Public Property LblCrvBot As String

  ''' <summary>
  ''' Although this is described as a length threshold, it is typed as String. The grid therefore
  ''' accepts any text, and no numeric parsing happens here; the same holds for Curve Spacing and
  ''' Linear Minimum.
  ''' </summary>
  <Category("Labels")> _
  <Description("Curved segments less than this length are labeled with tags instead of labels.")> _
  <DisplayName("Curve Minimum")> _
  Public Property LblCrvMin As String

  <Category("Labels")> _
  <Description("Controls the looseness of characters around curve labels (default = 1.0, smaller number equals tighter text).")> _
  <DisplayName("Curve Spacing")> _
  Public Property LblCrvSpc As String

  <Category("Labels")> _
  <Description("Block definition to use for linear labels (must reside in the data folder).")> _
  <DisplayName("Linear Block")> _
  Public Property LblLinBlk As String

  <Category("Labels")> _
  <Description("Default block visibility parameter (dynamic block must be used).")> _
  <DisplayName("Linear Visibility")> _
  Public Property LblLinVis As String

  <Category("Labels")> _
  <Description("Template for top line of linear label (like direction/distance).")> _
  <DisplayName("Linear Top Line")> _
  Public Property LblLinTop As String

  <Category("Labels")> _
  <Description("Template for bottom line of linear label (like direction/distance).")> _
  <DisplayName("Linear Bottom Line")> _
  Public Property LblLinBot As String

  <Category("Labels")> _
  <Description("Straight segments less than this length are labeled with tags instead of labels.")> _
  <DisplayName("Linear Minimum")> _
  Public Property LblLinMin As String

  <Category("Labels")> _
  <Description("Template for coordinate leader labels, use \P for new line.")> _
  <DisplayName("Leader Coord")> _
  Public Property LblLeaCrd As String

  <Category("Labels")> _
  <Description("Template for leader labels on curve segments, use \P for new line.")> _
  <DisplayName("Leader Curve")> _
  Public Property LblLeaCrv As String

  <Category("Labels")> _
  <Description("Template for leader labels on linear segments, use \P for new line.")> _
  <DisplayName("Leader Linear")> _
  Public Property LblLeaLin As String

  <Category("Labels")> _
  <Description("Default template for slope labels.")> _
  <DisplayName("Slope Template")> _
  Public Property LblSlpTpl As String

  <Category("Labels")> _
  <Description("Resize existing labels when the TextSize variable changes.")> _
  <DisplayName("TextSize Update")> _
  Public Property LblSizUpd As Boolean

  <Category("Labels")> _
  <Description("Orient labels to text readability (toward east) to avoid upside down labels.")> _
  <DisplayName("Text Orientation")> _
  Public Property LblTxtOri As Boolean

  <Category("Parcels")> _
  <Description("Included extended parcel information in reports.")> _
  <DisplayName("Include Extended")> _
  Public Property ParIncExt As Boolean

  <Category("Points")> _
  <Description("Attribute tags qualifying as point names (separate with commas).")> _
  <DisplayName("Attribute Name Tags")> _
  Public Property PntAttNam As String

  <Category("Points")> _
  <Description("Attribute tags qualifying as point descriptions (separate with commas).")> _
  <DisplayName("Attribute Desc Tags")> _
  Public Property PntAttDes As String

  <Category("Points")> _
  <Description("Attribute tags qualifying as point elevations (separate with commas).")> _
  <DisplayName("Attribute Elev Tags")> _
  Public Property PntAttElv As String

  ''' <summary>
  ''' This is a count of decimal places. Per the description, a value of 3 would treat two
  ''' coordinates as equal when they match after rounding to thousandths. Negative values are not
  ''' rejected here.
  ''' </summary>
  <Category("Points")> _
  <Description("The number of decimal place rounding for point coordinates to be considered equal.")> _
  <DisplayName("Decimal Tolerance")> _
  Public Property PntDecTol As Integer

  <Category("Points")> _
  <Description("Prompt for descriptions when creating points (command line tools).")> _
  <DisplayName("Description Prompts")> _
  Public Property PntPmtDes As Boolean

  <Category("Points")> _
  <Description("Prompt for elevations when creating points (command line tools).")> _
  <DisplayName("Elevation Prompts")> _
  Public Property PntPmtElv As Boolean

  ''' <summary>
  ''' The TypeConverter makes this row a drop-down of block names built by PntSymCls. Because that
  ''' converter is exclusive, the grid offers only listed names, but code can still assign any
  ''' string.
  ''' </summary>
  <Category("Points")> _
  <Description("Select the default point block for future placement.")> _
  <DisplayName("Point Symbol")> _
  <TypeConverter(GetType(PntSymCls))> _
  Public Property PntSymNam As String

  <Category("Points")> _
  <Description("Resize existing points when the TextSize variable changes.")> _
  <DisplayName("TextSize Update")> _
  Public Property PntSizUpd As Boolean

  <Category("Points")> _
  <Description("Default format for point file operations such as read.")> _
  <DisplayName("Text File Format")> _
  Public Property PntTxtFmt As String

  ''' <summary>
  ''' The 1-254 range exists only in the description. The Integer accepts any value, and the same
  ''' applies to the minor colour below.
  ''' </summary>
  <Category("Surface")> _
  <Description("Default color number (1-254) for major contours or major contour layers created.")> _
  <DisplayName("Contour Color (Major)")> _
  Public Property SurColMaj As Integer

  <Category("Surface")> _
  <Description("Default color number (1-254) for minor contours or minor contour layers created.")> _
  <DisplayName("Contour Color (Minor)")> _
  Public Property SurColMin As Integer

  <Category("Surface")> _
  <Description("When generating surfaces (stored in drawing), generate bounding corner geometry.")> _
  <DisplayName("Draw Bounding Corners")> _
  Public Property SurDrwBnd As Boolean

  <Category("Surface")> _
  <Description("When generating surfaces (stored in drawing), generate tin triangles geometry.")> _
  <DisplayName("Draw TIN Geometry")> _
  Public Property SurDrwTin As Boolean

  <Category("Surface")> _
  <Description("When generating surfaces (stored in drawing), the maximum number of triangles for SubDMesh.")> _
  <DisplayName("Draw SubDMesh Maximum")> _
  Public Property SurDrwMax As Integer

  <Category("Surface")> _
  <Description("When generating surfaces (stored in drawing), generate contour geometry.")> _
  <DisplayName("Draw TIN Contours")> _
  Public Property SurDrwCon As Boolean

  ''' <summary>
  ''' Only the minor interval is stored. Per the description, a minor interval of 0.5 implies majors
  ''' every 2.5, and no major value is kept in this class.
  ''' </summary>
  <Category("Surface")> _
  <Description("When generating contours, the minor interval to use (major = 5x).")> _
  <DisplayName("Draw Contour Interval")> _
  Public Property SurDrwInt As Single

  ''' <summary>
  ''' In .NET custom numeric formats a single quote delimits literal text, so it must be escaped
  ''' with a backslash to print as a foot mark. For example, 12.34 with 0.0\' gives 12.3'.
  ''' </summary>
  <Category("Surface")> _
  <Description("Format string for spot elevations (foot mark must be escaped, use example 0.0\' for feet at one decimal place.")> _
  <DisplayName("Spot Elevation Format")> _
  Public Property SurSptFmt As String

  ''' <summary>
  ''' The grid restricts this setting to the two names supplied by TinMthCls.
  ''' </summary>
  <Category("Surface")> _
  <Description("Select the default triangulation method to use.")> _
  <DisplayName("Tin Method")> _
  <TypeConverter(GetType(TinMthCls))> _
  Public Property SurTinMth As String

  ''' <summary>
  ''' This is a single string that may hold either a folder path or a server name. Nothing here
  ''' tells the two apart.
  ''' </summary>
  <Category("Updates")> _
  <Description("Source location from which to pull the updated files.  Can be a shared network folder (like G:\AlreMex\TaltaZa) or the default (server.alremex.com).")> _
  <DisplayName("Update Source")> _
  Public Property UpdDatSrc As String

  ''' <summary>
  ''' This stays at Date's minimum value until something assigns it.
  ''' </summary>
  <Category("Updates")> _
  <Description("The last date the application attempted to update.  This field is generally not changed by the user!")> _
  <DisplayName("Last Update")> _
  Public Property UpdLstDat As Date

  <Category("Updates")> _
  <Description("The number of days to wait between checking for updates.  Recommend value is 3 for three days between.")> _
  <DisplayName("Number of Days")> _
  Public Property UpdNumDay As Integer

  <Category("Updates")> _
  <Description("Check for updates when this CAD session closes (setting is not saved and reverts to false next session).")> _
  <DisplayName("Check on Close")> _
  Public Property UpdChkNow As Boolean

End Class

''' <summary>
''' The grid first calls GetStandardValuesSupported and GetStandardValuesExclusive to decide how to
''' draw the row. It then calls GetStandardValues to fill the drop-down.
''' </summary>
Public Class PntSymCls
  Inherits StringConverter

  ''' <summary>
  ''' The list is rebuilt on every call with no caching, so .dwg files added to the folder appear
  ''' the next time the grid asks for values.
  ''' </summary>
  Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
    ' Intialize array of point block names.
    Dim arr = If(System.IO.Directory.Exists(MapDefault.GenPntFol), System.IO.Directory.GetFiles(MapDefault.GenPntFol, "*.dwg"), New String() {})
    ' GetFiles lists only the folder's top level and returns files in file-system order. A missing
    ' folder yields the empty array, which produces an empty list rather than an exception.
    For i As Integer = 0 To arr.Length - 1
      ' Each entry is overwritten in place with the bare block name, so a path ending in
      ' "\Circle.dwg" becomes "Circle". That is the form the list offers for PntSymNam.
      arr(i) = System.IO.Path.GetFileNameWithoutExtension(arr(i))
    Next
    'Construct list of values.
    Dim vals As New StandardValuesCollection(arr)
    'Send list to Properties window.
    Return vals
  End Function

  Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
    ' Returning True tells the grid to show a drop-down arrow for this row.
    Return True
  End Function

  Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
    ' Returning True makes the list pick-only in the grid, so the user cannot type a name that is
    ' not in the folder.
    Return True
  End Function

End Class
''' <summary>
''' Follows the same converter pattern as PntSymCls, but with a fixed list that does not depend on
''' any folder or setting.
''' </summary>
Public Class TinMthCls
  Inherits StringConverter

  ''' <summary>
  ''' The array order sets the drop-down order, with Delaunay first. Dim arr(1) allocates indices 0
  ''' and 1, so adding a method requires raising that bound.
  ''' </summary>
  Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
    ' Intialize array of triangulation methods.
    Dim arr(1) As String : arr(0) = "Delaunay" : arr(1) = "Dwyer"
    'Construct list of values.
    Dim vals As New StandardValuesCollection(arr)
    'Send list to Properties window.
    Return vals
  End Function

  Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
    Return True
  End Function

  Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
    ' Returning True makes the grid limit Tin Method to exactly these two names.
    Return True
  End Function

End Class
