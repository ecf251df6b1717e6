' Holds the application's settings as one object whose properties carry ComponentModel attributes,
' so a property grid can show them grouped by Category, labelled by DisplayName and explained by
' Description. Each property reads and writes its own private field with no checks or side
' effects, except GenMidOrd, which keeps its value as text and converts it on every access. Two
' StringConverter subclasses plug into the grid through TypeConverterAttribute: PntSymCls builds a
' dropdown from the drawing files in a point folder at the moment the list is asked for, and
' TinMthCls offers a fixed pair of triangulation names. The four folder settings use
' FolderNameEditor so the grid can open a folder browser.
Imports System.ComponentModel
Imports System.ComponentModel.TypeConverter
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' The grid finds public properties through reflection, so it shows only the properties, not the
''' fields. Adding a setting means adding both a field and an attributed property.
''' </summary>
Public Class AppSetClass
    ''' <summary>
    ''' Each field's three-letter prefix matches the Category of the property that exposes it: Ali
    ''' Alignment, Dis Display, Gen General, Geo Geotech, Htm HtmlParms, Lbl Labels, Par Parcels,
    ''' Pnt Points and Sur Surface.
    ''' </summary>
    Private _AliStaFmt As String
    Private _AliLeaFmt As String
    Private _DisDwgWrn As Boolean
    Private _DisGlyTog As Boolean
    Private _DisFldOff As Boolean
    Private _DisPlnLtp As Boolean
    Private _GenBrgSpc As String
    Private _GenDatFol As String
    Private _GenDynUpd As Boolean
    ''' <summary>
    ''' Kept as text even though its property is Double, so every read and write of GenMidOrd goes
    ''' through a conversion.
    ''' </summary>
    Private _GenMidOrd As String
    Private _GenPntFol As String
    Private _GenSymFol As String
    Private _GenUseAzi As Boolean
    Private _GenWebFol As String
    Private _GeoBorBlk As String
    Private _GeoBorLay As String
    Private _GeoBorScl As Single
    Private _GeoBorTag As String
    Private _GeoCstFil As String
    Private _HtmBakCol As String
    Private _HtmBdrCol As String
    Private _HtmForCol As String
    Private _HtmFntNam As String
    Private _HtmFntSiz As String
    Private _LblAreTpl As String
    Private _LblLeaCrd As String
    Private _LblCrvTop As String
    Private _LblCrvBot As String
    Private _LblCrvMin As String
    Private _LblCrvSpc As String
    Private _LblLinBlk As String
    Private _LblLinVis As String
    Private _LblLinTop As String
    Private _LblLinBot As String
    Private _LblLinMin As String
    Private _LblLeaCrv As String
    Private _LblLeaLin As String
    Private _LblSlpTpl As String
    Private _LblSclFac As String
    Private _LblSizUpd As Boolean
    Private _LblTxtOri As Boolean
    Private _ParIncExt As Boolean
    Private _PntAttNam As String
    Private _PntAttDes As String
    Private _PntAttElv As String
    Private _PntSymNam As String
    ''' <summary>
    ''' Count of decimal places, held as an Integer so the grid edits it as a whole number.
    ''' </summary>
    Private _PntDecTol As Integer
    Private _PntPmtDes As Boolean
    Private _PntPmtElv As Boolean
    Private _PntSizUpd As Boolean
    Private _PntTxtFmt As String
    ''' <summary>
    ''' Contour colors are stored as Integer color numbers, not Color values.
    ''' </summary>
    Private _SurColMaj As Integer
    Private _SurColMin As Integer
    Private _SurDrwCon As Boolean
    Private _SurDrwInt As Single
    Private _SurDrwMax As Integer
    Private _SurDrwBnd As Boolean
    Private _SurDrwTin As Boolean
    Private _SurSptFmt As String
    Private _SurTinMth As String
    ''' <summary>
    ''' Calls only the base Object constructor and sets no field, so a new instance holds type
    ''' defaults: strings are Nothing, Booleans False and numbers 0 until a setter runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Station formats are stored as raw format strings; nothing here checks that they are valid
    ''' patterns.
    ''' </summary>
    <Category("Alignment"),
    DisplayName("Station Format"),
    Description("Format string for alignment (and other) station values.")>
    Public Property AliStaFmt As String
        Get
            Return _AliStaFmt
        End Get
        Set(value As String)
            _AliStaFmt = value
        End Set
    End Property
    <Category("Alignment"),
    DisplayName("Sta/Ofs Format"),
    Description("Format string for leader based labels.")>
    Public Property AliLeaFmt As String
        Get
            Return _AliLeaFmt
        End Get
        Set(value As String)
            _AliLeaFmt = value
        End Set
    End Property
    ''' <summary>
    ''' Boolean settings get the grid's built-in True/False dropdown without any converter
    ''' attribute.
    ''' </summary>
    <Category("Display"),
    DisplayName("Drawing Warnings"),
    Description("Display important drawing warnings.")>
    Public Property DisDwgWrn As Boolean
        Get
            Return _DisDwgWrn
        End Get
        Set(value As Boolean)
            _DisDwgWrn = value
        End Set
    End Property
    <Category("Display"),
    DisplayName("Field Display"),
    Description("Turn off FIELDDISPLAY when generating fields.")>
    Public Property DisFldOff As Boolean
        Get
            Return _DisFldOff
        End Get
        Set(value As Boolean)
            _DisFldOff = value
        End Set
    End Property
    <Category("Display"),
    DisplayName("Glyth Display"),
    Description("Controls visibility of temporary graphic markers.")>
    Public Property DisGlyTog As Boolean
        Get
            Return _DisGlyTog
        End Get
        Set(value As Boolean)
            _DisGlyTog = value
        End Set
    End Property
    <Category("Display"),
    DisplayName("Polyline3d Ltype"),
    Description("Overrule built-in generation allowing 3dPolylines to display linetypes.")>
    Public Property DisPlnLtp As Boolean
        Get
            Return _DisPlnLtp
        End Get
        Set(value As Boolean)
            _DisPlnLtp = value
        End Set
    End Property
    ''' <summary>
    ''' The spacer is stored verbatim, whitespace included, and the setter accepts an empty string
    ''' or Nothing just as readily as text.
    ''' </summary>
    <Category("General"),
    DisplayName("Bearing Spacer"),
    Description("Character(s) to use a spacer between bearing letters and numbers (default is single space).")>
    Public Property GenBrgSpc As String
        Get
            Return _GenBrgSpc
        End Get
        Set(value As String)
            _GenBrgSpc = value
        End Set
    End Property
    ''' <summary>
    ''' FolderNameEditor adds a browse button that fills in the chosen folder path. The text can
    ''' still be typed directly, and nothing here checks that the folder exists.
    ''' </summary>
    <Category("General"),
    DisplayName("Data Folder"),
    Editor(GetType(FolderNameEditor), GetType(UITypeEditor)),
    Description("Data folder containing default blocks in various categories.")>
    Public Property GenDatFol As String
        Get
            Return _GenDatFol
        End Get
        Set(value As String)
            _GenDatFol = value
        End Set
    End Property
    <Category("General"),
    DisplayName("Dynamic Update"),
    Description("Automatically update linked objects on change.")>
    Public Property GenDynUpd As Boolean
        Get
            Return _GenDynUpd
        End Get
        Set(value As Boolean)
            _GenDynUpd = value
        End Set
    End Property
    ''' <summary>
    ''' The getter and setter convert on each access. Setting 0.25 stores CStr(0.25), which is
    ''' "0.25" under a culture with a period decimal separator, and the getter parses that text back
    ''' with CDbl. Both conversions follow the current culture, so the text parses back reliably
    ''' only under the same culture settings. If the field holds text that is not numeric, CDbl
    ''' throws an InvalidCastException when the getter runs.
    ''' </summary>
    <Category("General"),
    DisplayName("Middle Ordinate"),
    Description("Default value for curve approximation tools.")>
    Public Property GenMidOrd As Double
        Get
            Return CDbl(_GenMidOrd)
        End Get
        Set(value As Double)
            _GenMidOrd = CStr(value)
        End Set
    End Property
    ''' <summary>
    ''' PntSymCls lists the .dwg files of MapDefault.GenPntFol, a property with this same name, when
    ''' it builds the Point Symbol dropdown. The drawings offered there come from that folder.
    ''' </summary>
    <Category("General"),
    DisplayName("Point Folder"),
    Editor(GetType(FolderNameEditor), GetType(UITypeEditor)),
    Description("Folder containing variations on survey point blocks.")>
    Public Property GenPntFol As String
        Get
            Return _GenPntFol
        End Get
        Set(value As String)
            _GenPntFol = value
        End Set
    End Property
    <Category("General"),
    DisplayName("Symbol Folder"),
    Editor(GetType(FolderNameEditor), GetType(UITypeEditor)),
    Description("Default (root) folder for drawing symbols.")>
    Public Property GenSymFol As String
        Get
            Return _GenSymFol
        End Get
        Set(value As String)
            _GenSymFol = value
        End Set
    End Property
    <Category("General"),
    DisplayName("Use Azimuths"),
    Description("Use azimuths instead of bearings in entry and reports.")>
    Public Property GenUseAzi As Boolean
        Get
            Return _GenUseAzi
        End Get
        Set(value As Boolean)
            _GenUseAzi = value
        End Set
    End Property
    ''' <summary>
    ''' Like the other folder settings, the path is stored exactly as browsed or typed, with no
    ''' trailing-separator handling.
    ''' </summary>
    <Category("General"),
    DisplayName("Web Folder"),
    Editor(GetType(FolderNameEditor), GetType(UITypeEditor)),
    Description("Default folder for downloaded content such as slippy tile images.")>
    Public Property GenWebFol As String
        Get
            Return _GenWebFol
        End Get
        Set(value As String)
            _GenWebFol = value
        End Set
    End Property
    ''' <summary>
    ''' The Geotech defaults are plain values; the setters do not look up whether the block, layer
    ''' or tag exists.
    ''' </summary>
    <Category("Geotech"),
    DisplayName("Borehole Block"),
    Description("Default block name for boreholes.")>
    Public Property GeoBorBlk As String
        Get
            Return _GeoBorBlk
        End Get
        Set(value As String)
            _GeoBorBlk = value
        End Set
    End Property
    <Category("Geotech"),
    DisplayName("Borehole Layer"),
    Description("Default layer for new borehole inserts.")>
    Public Property GeoBorLay As String
        Get
            Return _GeoBorLay
        End Get
        Set(value As String)
            _GeoBorLay = value
        End Set
    End Property
    ''' <summary>
    ''' Single precision keeps about seven significant digits. The setter stores zero or negative
    ''' scales unchanged.
    ''' </summary>
    <Category("Geotech"),
    DisplayName("Borehole Scale"),
    Description("Default scale for new borehole inserts.")>
    Public Property GeoBorScl As Single
        Get
            Return _GeoBorScl
        End Get
        Set(value As Single)
            _GeoBorScl = value
        End Set
    End Property
    <Category("Geotech"),
    DisplayName("Borehole TagName"),
    Description("Block tag name for borehole identifier.")>
    Public Property GeoBorTag As String
        Get
            Return _GeoBorTag
        End Get
        Set(value As String)
            _GeoBorTag = value
        End Set
    End Property
    ''' <summary>
    ''' Path and file name share one string. Unlike the folder settings it has no Editor, so the
    ''' grid offers only text entry.
    ''' </summary>
    <Category("Geotech"),
    DisplayName("Strata File Name"),
    Description("Default strata definition path + file.")>
    Public Property GeoCstFil As String
        Get
            Return _GeoCstFil
        End Get
        Set(value As String)
            _GeoCstFil = value
        End Set
    End Property
    ''' <summary>
    ''' Report colors are kept as strings rather than Color values, so the grid edits them as text
    ''' with no color picker or format check.
    ''' </summary>
    <Category("HtmlParms"),
    DisplayName("Background Color"),
    Description("Background color for all html based reports.")>
    Public Property HtmBakCol As String
        Get
            Return _HtmBakCol
        End Get
        Set(value As String)
            _HtmBakCol = value
        End Set
    End Property
    <Category("HtmlParms"),
    DisplayName("Border Color"),
    Description("Border color for all html based report tables.")>
    Public Property HtmBdrCol As String
        Get
            Return _HtmBdrCol
        End Get
        Set(value As String)
            _HtmBdrCol = value
        End Set
    End Property
    <Category("HtmlParms"),
    DisplayName("Foreground Color"),
    Description("Border color for all html based report text.")>
    Public Property HtmForCol As String
        Get
            Return _HtmForCol
        End Get
        Set(value As String)
            _HtmForCol = value
        End Set
    End Property
    <Category("HtmlParms"),
    DisplayName("Font Name"),
    Description("Font name for all html based report text.")>
    Public Property HtmFntNam As String
        Get
            Return _HtmFntNam
        End Get
        Set(value As String)
            _HtmFntNam = value
        End Set
    End Property
    ''' <summary>
    ''' Font size is a string as well, so units or keywords typed in the grid are stored unchanged.
    ''' </summary>
    <Category("HtmlParms"),
    DisplayName("Font Name"),
    Description("Font name for all html based report text.")>
    Public Property HtmFntSiz As String
        Get
            Return _HtmFntSiz
        End Get
        Set(value As String)
            _HtmFntSiz = value
        End Set
    End Property
    ''' <summary>
    ''' From here on the property names add a Value suffix to the field code, so LblAreTplValue
    ''' backs _LblAreTpl. The grid shows DisplayName, so the suffix matters only to code that names
    ''' the property. VB string literals have no backslash escapes, so a \P typed here is kept as
    ''' the two literal characters.
    ''' </summary>
    <Category("Labels"),
    DisplayName("Area Template"),
    Description("Template for area labels, use \P for new line.")>
    Public Property LblAreTplValue As String
        Get
            Return _LblAreTpl
        End Get
        Set(value As String)
            _LblAreTpl = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Curve Top Line"),
    Description("Template for top line of curve label.")>
    Public Property LblCrvTopValue As String
        Get
            Return _LblCrvTop
        End Get
        Set(value As String)
            _LblCrvTop = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Curve Bottom Line"),
    Description("Template for bottom line of curve label.")>
    Public Property LblCrvBotValue As String
        Get
            Return _LblCrvBot
        End Get
        Set(value As String)
            _LblCrvBot = value
        End Set
    End Property
    ''' <summary>
    ''' The curve minimum is a length held as a String, so it is not checked as a number when set.
    ''' Any comparison against segment lengths has to parse it first.
    ''' </summary>
    <Category("Labels"),
    DisplayName("Curve Minimum"),
    Description("Curved segments less than this length are labeled with tags instead of labels.")>
    Public Property LblCrvMinValue As String
        Get
            Return _LblCrvMin
        End Get
        Set(value As String)
            _LblCrvMin = value
        End Set
    End Property
    ''' <summary>
    ''' Spacing is a multiplier kept as text. Per its description, 0.8 would pack the characters
    ''' tighter than 1.0.
    ''' </summary>
    <Category("Labels"),
    DisplayName("Curve Spacing"),
    Description("Controls the looseness of characters around curve labels (default = 1.0, smaller number equals tighter text).")>
    Public Property LblCrvSpcValue As String
        Get
            Return _LblCrvSpc
        End Get
        Set(value As String)
            _LblCrvSpc = value
        End Set
    End Property
    ''' <summary>
    ''' Only a block name is stored. The rule that the block sits in the data folder is stated in
    ''' the description and is not checked here.
    ''' </summary>
    <Category("Labels"),
    DisplayName("Linear Block"),
    Description("Block definition to use for linear labels (must reside in the data folder).")>
    Public Property LblLinBlkValue As String
        Get
            Return _LblLinBlk
        End Get
        Set(value As String)
            _LblLinBlk = value
        End Set
    End Property
    ''' <summary>
    ''' The visibility name is stored as free text, with no dropdown of the block's actual
    ''' visibility states.
    ''' </summary>
    <Category("Labels"),
    DisplayName("Linear Visibility"),
    Description("Default block visibility parameter (dynamic block must be used).")>
    Public Property LblLinVisValue As String
        Get
            Return _LblLinVis
        End Get
        Set(value As String)
            _LblLinVis = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Linear Top Line"),
    Description("Template for top line of linear label (like direction/distance).")>
    Public Property LblLinTopValue As String
        Get
            Return _LblLinTop
        End Get
        Set(value As String)
            _LblLinTop = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Linear Bottom Line"),
    Description("Template for bottom line of linear label (like direction/distance).")>
    Public Property LblLinBotValue As String
        Get
            Return _LblLinBot
        End Get
        Set(value As String)
            _LblLinBot = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Linear Minimum"),
    Description("Straight segments less than this length are labeled with tags instead of labels.")>
    Public Property LblLinMinValue As String
        Get
            Return _LblLinMin
        End Get
        Set(value As String)
            _LblLinMin = value
        End Set
    End Property
    ''' <summary>
    ''' The three leader templates follow the same \P convention as the area template and are stored
    ''' exactly as entered.
    ''' </summary>
    <Category("Labels"),
    DisplayName("Leader Coord"),
    Description("Template for coordinate leader labels, use \P for new line.")>
    Public Property LblLeaCrdValue As String
        Get
            Return _LblLeaCrd
        End Get
        Set(value As String)
            _LblLeaCrd = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Leader Curve"),
    Description("Template for leader labels on curve segments, use \P for new line.")>
    Public Property LblLeaCrvValue As String
        Get
            Return _LblLeaCrv
        End Get
        Set(value As String)
            _LblLeaCrv = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Leader Linear"),
    Description("Template for leader labels on linear segments, use \P for new line.")>
    Public Property LblLeaLinValue As String
        Get
            Return _LblLeaLin
        End Get
        Set(value As String)
            _LblLeaLin = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Slope Template"),
    Description("Default template for slope labels.")>
    Public Property LblSlpTplValue As String
        Get
            Return _LblSlpTpl
        End Get
        Set(value As String)
            _LblSlpTpl = value
        End Set
    End Property
    ''' <summary>
    ''' The label and point TextSize Update flags share a DisplayName but sit in different
    ''' categories, so the grid shows them apart.
    ''' </summary>
    <Category("Labels"),
    DisplayName("TextSize Update"),
    Description("Resize existing labels when the TextSize variable changes.")>
    Public Property LblSizUpdValue As Boolean
        Get
            Return _LblSizUpd
        End Get
        Set(value As Boolean)
            _LblSizUpd = value
        End Set
    End Property
    <Category("Labels"),
    DisplayName("Text Orientation"),
    Description("Orient labels to text readability (toward east) to avoid upside down labels.")>
    Public Property LblTxtOriValue As Boolean
        Get
            Return _LblTxtOri
        End Get
        Set(value As Boolean)
            _LblTxtOri = value
        End Set
    End Property
    ''' <summary>
    ''' This is the only setting in the Parcels category, so that category shows a single row in the
    ''' grid.
    ''' </summary>
    <Category("Parcels"),
    DisplayName("Include Extended"),
    Description("Included extended parcel information in reports.")>
    Public Property ParIncExt As Boolean
        Get
            Return _ParIncExt
        End Get
        Set(value As Boolean)
            _ParIncExt = value
        End Set
    End Property
    ''' <summary>
    ''' The comma-separated tag lists are each kept as one string. Splitting, trimming and empty
    ''' entries are not handled here.
    ''' </summary>
    <Category("Points"),
    DisplayName("Attribute Name Tags"),
    Description("Attribute tags qualifying as point names (separate with commas).")>
    Public Property PntAttNamValue As String
        Get
            Return _PntAttNam
        End Get
        Set(value As String)
            _PntAttNam = value
        End Set
    End Property
    <Category("Points"),
    DisplayName("Attribute Desc Tags"),
    Description("Attribute tags qualifying as point descriptions (separate with commas).")>
    Public Property PntAttDesValue As String
        Get
            Return _PntAttDes
        End Get
        Set(value As String)
            _PntAttDes = value
        End Set
    End Property
    <Category("Points"),
    DisplayName("Attribute Elev Tags"),
    Description("Attribute tags qualifying as point elevations (separate with commas).")>
    Public Property PntAttElvValue As String
        Get
            Return _PntAttElv
        End Get
        Set(value As String)
            _PntAttElv = value
        End Set
    End Property
    ''' <summary>
    ''' Per its description, a value of 3 would round 100.0004 and 100.0001 both to 100.000 and
    ''' treat them as equal. The setter accepts any Integer, including negative ones.
    ''' </summary>
    <Category("Points"),
    DisplayName("Decimal Tolerance"),
    Description("The number of decimal place rounding for point coordinates to be considered equal.")>
    Public Property PntDecTolValue As Integer
        Get
            Return _PntDecTol
        End Get
        Set(value As Integer)
            _PntDecTol = value
        End Set
    End Property
    <Category("Points"),
    DisplayName("Description Prompts"),
    Description("Prompt for descriptions when creating points (command line tools).")>
    Public Property PntPmtDesValue As Boolean
        Get
            Return _PntPmtDes
        End Get
        Set(value As Boolean)
            _PntPmtDes = value
        End Set
    End Property
    <Category("Points"),
    DisplayName("Elevation Prompts"),
    Description("Prompt for elevations when creating points (command line tools).")>
    Public Property PntPmtElvValue As Boolean
        Get
            Return _PntPmtElv
        End Get
        Set(value As Boolean)
            _PntPmtElv = value
        End Set
    End Property
    ''' <summary>
    ''' TypeConverterAttribute routes the grid to PntSymCls, which turns this setting into a
    ''' pick-list of the drawing names in the point folder. The stored value is a file name with no
    ''' path and no .dwg extension. Assigning the property in code bypasses that list.
    ''' </summary>
    <Category("Points"),
    TypeConverterAttribute(GetType(PntSymCls)),
    DisplayName("Point Symbol"),
    Description("Select the default point block for future placement.")>
    Public Property PntSymNamValue As String
        Get
            Return _PntSymNam
        End Get
        Set(value As String)
            _PntSymNam = value
        End Set
    End Property
    <Category("Points"),
    DisplayName("TextSize Update"),
    Description("Resize existing points when the TextSize variable changes.")>
    Public Property PntSizUpdValue As Boolean
        Get
            Return _PntSizUpd
        End Get
        Set(value As Boolean)
            _PntSizUpd = value
        End Set
    End Property
    ''' <summary>
    ''' The point file format is free text; unlike the Tin Method setting it has no list of allowed
    ''' values.
    ''' </summary>
    <Category("Points"),
    DisplayName("Text File Format"),
    Description("Default format for point file operations such as read.")>
    Public Property PntTxtFmtValue As String
        Get
            Return _PntTxtFmt
        End Get
        Set(value As String)
            _PntTxtFmt = value
        End Set
    End Property
    ''' <summary>
    ''' The 1-254 range named in the description is not enforced; the setter stores any Integer.
    ''' </summary>
    <Category("Surface"),
    DisplayName("Contour Color (Major)"),
    Description("Default color number (1-254) for major contours or major contour layers created.")>
    Public Property SurColMajValue As Integer
        Get
            Return _SurColMaj
        End Get
        Set(value As Integer)
            _SurColMaj = value
        End Set
    End Property
    <Category("Surface"),
    DisplayName("Contour Color (Minor)"),
    Description("Default color number (1-254) for minor contours or minor contour layers created.")>
    Public Property SurColMinValue As Integer
        Get
            Return _SurColMin
        End Get
        Set(value As Integer)
            _SurColMin = value
        End Set
    End Property
    ''' <summary>
    ''' The three surface geometry flags are independent Booleans, so any combination, including all
    ''' False, can be stored.
    ''' </summary>
    <Category("Surface"),
    DisplayName("Draw Bounding Corners"),
    Description("When generating surfaces (stored in drawing), generate bounding corner geometry.")>
    Public Property SurDrwBndValue As Boolean
        Get
            Return _SurDrwBnd
        End Get
        Set(value As Boolean)
            _SurDrwBnd = value
        End Set
    End Property
    <Category("Surface"),
    DisplayName("Draw TIN Geometry"),
    Description("When generating surfaces (stored in drawing), generate tin triangles geometry.")>
    Public Property SurDrwTinValue As Boolean
        Get
            Return _SurDrwTin
        End Get
        Set(value As Boolean)
            _SurDrwTin = value
        End Set
    End Property
    ''' <summary>
    ''' The triangle limit is an Integer with no lower bound applied, so zero or a negative count is
    ''' stored as given.
    ''' </summary>
    <Category("Surface"),
    DisplayName("Draw SubDMesh Maximum"),
    Description("When generating surfaces (stored in drawing), the maximum number of triangles for SubDMesh.")>
    Public Property SurDrwMaxValue As Integer
        Get
            Return _SurDrwMax
        End Get
        Set(value As Integer)
            _SurDrwMax = value
        End Set
    End Property
    <Category("Surface"),
    DisplayName("Draw TIN Contours"),
    Description("When generating surfaces (stored in drawing), generate contour geometry.")>
    Public Property SurDrwConValue As Boolean
        Get
            Return _SurDrwCon
        End Get
        Set(value As Boolean)
            _SurDrwCon = value
        End Set
    End Property
    ''' <summary>
    ''' Only the minor interval is stored. The major interval at five times it, so 2.5 for a minor
    ''' of 0.5, is not computed in this class.
    ''' </summary>
    <Category("Surface"),
    DisplayName("Draw Contour Interval"),
    Description("When generating contours, the minor interval to use (major = 5x).")>
    Public Property SurDrwIntValue As Single
        Get
            Return _SurDrwInt
        End Get
        Set(value As Single)
            _SurDrwInt = value
        End Set
    End Property
    ''' <summary>
    ''' The backslash in the example is kept literally, because VB string literals treat it as an
    ''' ordinary character. The escaping in the description matters only to whatever routine applies
    ''' the format.
    ''' </summary>
    <Category("Surface"),
    DisplayName("Spot Elevation Format"),
    Description("Format string for spot elevations (foot mark must be escaped, use example 0.0\' for feet at one decimal place.")>
    Public Property SurSptFmtValue As String
        Get
            Return _SurSptFmt
        End Get
        Set(value As String)
            _SurSptFmt = value
        End Set
    End Property
    ''' <summary>
    ''' TinMthCls limits the grid's choices to "Delaunay" and "Dwyer", so comparisons against this
    ''' value should use those exact spellings. The setter itself still accepts any string.
    ''' </summary>
    <Category("Surface"),
    TypeConverterAttribute(GetType(TinMthCls)),
    DisplayName("Tin Method"),
    Description("Select the default triangulation method to use.")>
    Public Property SurTinMthValue As String
        Get
            Return _SurTinMth
        End Get
        Set(value As String)
            _SurTinMth = value
        End Set
    End Property
End Class

''' <summary>
''' The standard values come from the file system each time the grid asks for the list, so drawings
''' added to or removed from the folder show up without a restart.
''' </summary>
Public Class PntSymCls
    Inherits StringConverter
    ''' <summary>
    ''' Lists each .dwg file directly inside MapDefault.GenPntFol, because GetFiles without a
    ''' SearchOption searches only the top level. Each path is stripped to its bare name, so
    ''' Survey.dwg becomes Survey. The context argument is ignored, so the folder never comes from
    ''' the object being edited. If the folder value is empty, Nothing or a missing directory,
    ''' GetFiles throws instead of returning a list. An existing folder with no drawings gives an
    ''' empty dropdown.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
        Dim f() As String = IO.Directory.GetFiles(MapDefault.GenPntFol, "*.dwg")
        ' The loop overwrites the paths in place, so the array handed to StandardValuesCollection
        ' holds only names. They stay in the order GetFiles returned them, with no sorting.
        For i As Integer = 0 To f.Length - 1
            f(i) = IO.Path.GetFileNameWithoutExtension(f(i))
        Next
        Return New StandardValuesCollection(f)
    End Function
    ''' <summary>
    ''' Returning True tells the grid this converter has a value list, so the grid shows a dropdown
    ''' for the property.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return (True)
    End Function
    ''' <summary>
    ''' Returning True makes the list exclusive, so the grid lets the user pick only from it rather
    ''' than type a value.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        Return (True)
    End Function
End Class

''' <summary>
''' A fixed list of two triangulation method names. Unlike PntSymCls it reads no files, so opening
''' its dropdown cannot fail on a missing folder.
''' </summary>
Public Class TinMthCls
    Inherits StringConverter
    Public Overloads Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
        ' Dim f(1) allocates two slots, indexes 0 and 1, because a VB array bound is the upper
        ' index, not the length. Adding a third method means raising the bound and filling f(2).
        Dim f(1) As String
        f(0) = "Delaunay"
        f(1) = "Dwyer"
        Return New StandardValuesCollection(f)
    End Function
    ''' <summary>
    ''' Returning True makes the grid show the two names as a dropdown.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return (True)
    End Function
    ''' <summary>
    ''' Returning True keeps the grid from accepting typed text outside "Delaunay" and "Dwyer".
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        Return (True)
    End Function
End Class
