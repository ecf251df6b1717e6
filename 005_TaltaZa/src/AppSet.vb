' Defines the settings object whose properties are laid out for editing in a property grid, plus
' two string converters that turn two of its text properties into drop-down choices. On each
' property, Category groups it, DisplayName labels its row, Description fills the help pane, and
' Editor or TypeConverter replaces plain text entry with a folder browser or a list of allowed
' values. PntSymCls builds its list each time the list is requested, by scanning the point-block
' folder for drawing files, so the choices follow that folder's contents. TinMthCls returns a
' fixed pair of names. Only GenMidOrd has hand-written accessors; every other property is an
' auto-property that keeps its value as typed.
Imports System.ComponentModel
''' <summary>
''' The class has no constructor, so every auto-property starts at its type's default (False, 0,
''' Nothing or the zero Date) until something assigns it. Nothing in the class checks a value; any
''' range or format limit appears only in the Description text shown to the user.
''' </summary>
Public Class AppSetClass
	''' <summary>
	''' Backing text for GenMidOrd; the public property converts to and from Double on every access,
	''' so this field only ever holds what the setter wrote.
	''' </summary>
	Private _GenMidOrd As String
	Private _LblSclFac As String
	<Category("Alignment"), Description("Format string for alignment (and other) station values."), DisplayName("Station Format")>
	Public Property AliStaFmt As String
	<Category("Alignment"), Description("Format string for leader based labels."), DisplayName("Sta/Ofs Format")>
	Public Property AliLeaFmt As String
	<Category("Display"), Description("Display important drawing warnings."), DisplayName("Drawing Warnings")>
	Public Property DisDwgWrn As Boolean
	<Category("Display"), DisplayName("Field Display"), Description("Turn off FIELDDISPLAY when generating fields.")>
	Public Property DisFldOff As Boolean
	<Category("Display"), DisplayName("Glyth Display"), Description("Controls visibility of temporary graphic markers.")>
	Public Property DisGlyTog As Boolean
	<Category("Display"), Description("Overrule built-in generation allowing 3dPolylines to display linetypes."), DisplayName("Polyline3d Ltype")>
	Public Property DisPlnLtp As Boolean
	''' <summary>
	''' The FolderNameEditor attribute adds a browse button to the grid row that opens a folder
	''' picker, and the chosen path is stored as a plain string. The same editor is used on all four
	''' folder settings in this group.
	''' </summary>
	<Category("Folders"), Description("Data folder containing default blocks in various categories."), DisplayName("Data Folder"), Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
	Public Property GenDatFol As String
	<Category("Folders"), Description("Folder containing variations on survey point blocks."), DisplayName("Point Folder"), Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
	Public Property GenPntFol As String
	<Category("Folders"), Description("Default (root) folder for drawing symbols."), DisplayName("Symbol Folder"), Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
	Public Property GenSymFol As String
	<Category("Folders"), Description("Default folder for downloaded content such as slippy tile images."), DisplayName("Web Folder"), Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
	Public Property GenWebFol As String
	<Category("General"), Description("Character(s) to use a spacer between bearing letters and numbers (default is single space)."), DisplayName("Bearing Spacer")>
	Public Property GenBrgSpc As String
	<Category("General"), Description("Determines whether reports generate static or dynamic tables, requires updates on (below)."), DisplayName("Dynamic Tables")>
	Public Property GenDynTbl As Boolean
	<Category("General"), Description("Automatically update linked objects on change."), DisplayName("Dynamic Update")>
	Public Property GenDynUpd As Boolean
	''' <summary>
	''' A Double on the outside, kept as text in _GenMidOrd. CStr and CDbl both use the current
	''' culture, so a value written and read back under the same culture returns the same number.
	''' For example, 0.25 is stored as "0.25" and parsed back to 0.25 under a culture that uses a
	''' decimal point.
	''' </summary>
	<Category("General"), Description("Default value for curve approximation tools."), DisplayName("Middle Ordinate")>
	Public Property GenMidOrd As Double
		Get
			' Parses the stored text each time it is read; nothing is cached.
			Return CDbl(_GenMidOrd)
		End Get
		Set(value As Double)
			' Formats the incoming Double to text immediately, so the field never holds an
			' unparsed user string.
			_GenMidOrd = CStr(value)
		End Set
	End Property
	<Category("General"), Description("Use azimuths instead of bearings in entry and reports."), DisplayName("Use Azimuths")>
	Public Property GenUseAzi As Boolean
	<Category("Geotech"), Description("Default block name for boreholes."), DisplayName("Borehole Block")>
	Public Property GeoBorBlk As String
	<Category("Geotech"), Description("Default layer for new borehole inserts."), DisplayName("Borehole Layer")>
	Public Property GeoBorLay As String
	''' <summary>
	''' Single, not Double, so the grid accepts fractional scales but with single precision.
	''' </summary>
	<Category("Geotech"), Description("Default scale for new borehole inserts."), DisplayName("Borehole Scale")>
	Public Property GeoBorScl As Single
	<Category("Geotech"), Description("Block tag name for borehole identifier."), DisplayName("Borehole TagName")>
	Public Property GeoBorTag As String
	<Category("Geotech"), Description("Default strata definition path + file."), DisplayName("Strata File Name")>
	Public Property GeoCstFil As String
	<Category("HtmlParms"), Description("Background color for all html based reports."), DisplayName("Background Color")>
	Public Property HtmBakCol As String
	<Category("HtmlParms"), Description("Border color for all html based report tables."), DisplayName("Border Color")>
	Public Property HtmBdrCol As String
	<Category("HtmlParms"), Description("Border color for all html based report text."), DisplayName("Foreground Color")>
	Public Property HtmForCol As String
	<Category("HtmlParms"), Description("Font name for all html based report text."), DisplayName("Font Name")>
	Public Property HtmFntNam As String
	<Category("HtmlParms"), Description("Font name for all html based report text."), DisplayName("Font Name")>
	Public Property HtmFntSiz As String
	<Category("Labels"), Description("Template for area labels, use \P for new line."), DisplayName("Area Template")>
	Public Property LblAreTpl As String
	<Category("Labels"), Description("Template for top line of curve label."), DisplayName("Curve Top Line")>
	Public Property LblCrvTop As String
	<Category("Labels"), Description("Template for bottom line of curve label."), DisplayName("Curve Bottom Line")>
	Public Property LblCrvBot As String
	''' <summary>
	''' Although the description speaks of a length, the value is kept as a String, so the grid
	''' accepts any text here and no numeric check happens in this class. LblLinMin is held the same
	''' way.
	''' </summary>
	<Category("Labels"), Description("Curved segments less than this length are labeled with tags instead of labels."), DisplayName("Curve Minimum")>
	Public Property LblCrvMin As String
	<Category("Labels"), Description("Controls the looseness of characters around curve labels (default = 1.0, smaller number equals tighter text)."), DisplayName("Curve Spacing")>
	Public Property LblCrvSpc As String
	<Category("Labels"), Description("Block definition to use for linear labels (must reside in the data folder)."), DisplayName("Linear Block")>
	Public Property LblLinBlk As String
	<Category("Labels"), Description("Default block visibility parameter (dynamic block must be used)."), DisplayName("Linear Visibility")>
	Public Property LblLinVis As String
	<Category("Labels"), Description("Template for top line of linear label (like direction/distance)."), DisplayName("Linear Top Line")>
	Public Property LblLinTop As String
	<Category("Labels"), Description("Template for bottom line of linear label (like direction/distance)."), DisplayName("Linear Bottom Line")>
	Public Property LblLinBot As String
	<Category("Labels"), Description("Straight segments less than this length are labeled with tags instead of labels."), DisplayName("Linear Minimum")>
	Public Property LblLinMin As String
	<Category("Labels"), Description("Template for coordinate leader labels, use \P for new line."), DisplayName("Leader Coord")>
	Public Property LblLeaCrd As String
	<Category("Labels"), Description("Template for leader labels on curve segments, use \P for new line."), DisplayName("Leader Curve")>
	Public Property LblLeaCrv As String
	<Category("Labels"), Description("Template for leader labels on linear segments, use \P for new line."), DisplayName("Leader Linear")>
	Public Property LblLeaLin As String
	<Category("Labels"), Description("Default template for slope labels."), DisplayName("Slope Template")>
	Public Property LblSlpTpl As String
	<Category("Labels"), Description("Resize existing labels when the TextSize variable changes."), DisplayName("TextSize Update")>
	Public Property LblSizUpd As Boolean
	<Category("Labels"), Description("Orient labels to text readability (toward east) to avoid upside down labels."), DisplayName("Text Orientation")>
	Public Property LblTxtOri As Boolean
	<Category("Parcels"), Description("Included extended parcel information in reports."), DisplayName("Include Extended")>
	Public Property ParIncExt As Boolean
	<Category("Points"), Description("Attribute tags qualifying as point names (separate with commas)."), DisplayName("Attribute Name Tags")>
	Public Property PntAttNam As String
	<Category("Points"), Description("Attribute tags qualifying as point descriptions (separate with commas)."), DisplayName("Attribute Desc Tags")>
	Public Property PntAttDes As String
	<Category("Points"), Description("Attribute tags qualifying as point elevations (separate with commas)."), DisplayName("Attribute Elev Tags")>
	Public Property PntAttElv As String
	''' <summary>
	''' Plain Integer with no bounds, so the grid will accept zero or negative numbers as well.
	''' </summary>
	<Category("Points"), Description("The number of decimal place rounding for point coordinates to be considered equal."), DisplayName("Decimal Tolerance")>
	Public Property PntDecTol As Integer
	<Category("Points"), Description("Prompt for descriptions when creating points (command line tools)."), DisplayName("Description Prompts")>
	Public Property PntPmtDes As Boolean
	<Category("Points"), Description("Prompt for elevations when creating points (command line tools)."), DisplayName("Elevation Prompts")>
	Public Property PntPmtElv As Boolean
	''' <summary>
	''' The TypeConverter makes the grid offer a drop-down filled by PntSymCls instead of a free
	''' text box; the stored value is a file name without its extension.
	''' </summary>
	<Category("Points"), Description("Select the default point block for future placement."), DisplayName("Point Symbol")>
	<TypeConverter(GetType(PntSymCls))>
	Public Property PntSymNam As String
	<Category("Points"), Description("Resize existing points when the TextSize variable changes."), DisplayName("TextSize Update")>
	Public Property PntSizUpd As Boolean
	<Category("Points"), Description("Default format for point file operations such as read."), DisplayName("Text File Format")>
	Public Property PntTxtFmt As String
	''' <summary>
	''' The 1-254 range is stated only in the description text; the Integer property itself accepts
	''' any value, and so does SurColMin.
	''' </summary>
	<Category("Surface"), Description("Default color number (1-254) for major contours or major contour layers created."), DisplayName("Contour Color (Major)")>
	Public Property SurColMaj As Integer
	<Category("Surface"), Description("Default color number (1-254) for minor contours or minor contour layers created."), DisplayName("Contour Color (Minor)")>
	Public Property SurColMin As Integer
	<Category("Surface"), Description("When generating surfaces (stored in drawing), generate bounding corner geometry."), DisplayName("Draw Bounding Corners")>
	Public Property SurDrwBnd As Boolean
	<Category("Surface"), Description("When generating surfaces (stored in drawing), generate tin triangles geometry."), DisplayName("Draw TIN Geometry")>
	Public Property SurDrwTin As Boolean
	<Category("Surface"), Description("When generating surfaces (stored in drawing), the maximum number of triangles for SubDMesh."), DisplayName("Draw SubDMesh Maximum")>
	Public Property SurDrwMax As Integer
	<Category("Surface"), Description("When generating surfaces (stored in drawing), generate contour geometry."), DisplayName("Draw TIN Contours")>
	Public Property SurDrwCon As Boolean
	<Category("Surface"), Description("When generating contours, the minor interval to use (major = 5x)."), DisplayName("Draw Contour Interval")>
	Public Property SurDrwInt As Single
	<Category("Surface"), Description("Format string for spot elevations (foot mark must be escaped, use example 0.0\' for feet at one decimal place."), DisplayName("Spot Elevation Format")>
	Public Property SurSptFmt As String
	''' <summary>
	''' TinMthCls limits the grid's choices to its two listed names, so the stored string matches
	''' one of them exactly, spelling included, whenever it is set from the grid.
	''' </summary>
	<Category("Surface"), Description("Select the default triangulation method to use."), DisplayName("Tin Method")>
	<TypeConverter(GetType(TinMthCls))>
	Public Property SurTinMth As String
	<Category("Updates"), Description("Source location from which to pull the updated files.  Can be a shared network folder (like G:\AlreMex\TaltaZa) or the default (server.alremex.com)."), DisplayName("Update Source")>
	Public Property UpdDatSrc As String
	''' <summary>
	''' A Date property, so the grid shows its standard date editor for it.
	''' </summary>
	<Category("Updates"), Description("The last date the application attempted to update.  This field is generally not changed by the user!"), DisplayName("Last Update")>
	Public Property UpdLstDat As Date
	<Category("Updates"), Description("The number of days to wait between checking for updates.  Recommend value is 3 for three days between."), DisplayName("Number of Days")>
	Public Property UpdNumDay As Integer
	<Category("Updates"), Description("Check for updates when this CAD session closes (setting is not saved and reverts to false next session)."), DisplayName("Check on Close")>
	Public Property UpdChkNow As Boolean
End Class
''' <summary>
''' Supplies the list of allowed point-symbol names for PntSymNam by reading the folder contents
''' when the list is requested.
''' </summary>
Public Class PntSymCls
	Inherits StringConverter
	''' <summary>
	''' Lists the .dwg files directly inside the folder held in MapDefault.GenPntFol and returns
	''' their bare names. The list is rebuilt on every call, so files added to or removed from the
	''' folder show up the next time the drop-down opens.
	''' </summary>
	Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
		' Directory.GetFiles does not search subfolders with this overload, and it throws if the
		' folder does not exist, so the drop-down depends on GenPntFol pointing at a real
		' directory.
		Dim pntfils() As String = IO.Directory.GetFiles(MapDefault.GenPntFol, "*.dwg")
		' Rewrites each array slot in place: a file named Circle.dwg becomes Circle. That bare
		' name is what ends up stored in PntSymNam.
		For i = 0 To pntfils.Length - 1
			pntfils(i) = IO.Path.GetFileNameWithoutExtension(pntfils(i))
		Next
		' An empty folder yields an empty collection, which leaves the drop-down with no choices.
		Return New StandardValuesCollection(pntfils)
	End Function
	''' <summary>
	''' Returning True makes the grid show a drop-down for this property instead of a plain text
	''' field.
	''' </summary>
	Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
		Return True
	End Function
	''' <summary>
	''' Returning True makes the list exclusive: the grid accepts only one of the listed names and
	''' does not allow free typing.
	''' </summary>
	Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
		Return True
	End Function
End Class
''' <summary>
''' Supplies the fixed list of triangulation method names for SurTinMth.
''' </summary>
Public Class TinMthCls
	Inherits StringConverter
	''' <summary>
	''' A new collection is built on every call, but its contents never change.
	''' </summary>
	Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
		Return New StandardValuesCollection(New String() {"Delaunay", "Dwyer"})
	End Function
	Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
		Return True
	End Function
	''' <summary>
	''' Exclusive, so any other method name cannot be entered through the grid.
	''' </summary>
	Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
		Return True
	End Function
End Class
