' Holds the application's settings as one object whose properties a property grid shows and edits,
' with labels, help text and groups supplied by attributes on each property. Each property is a
' plain get/set pair over a private field, with no validation and no change notification, so the
' grid or any caller can store any value its type allows. Two string converters at the end feed
' drop-down lists for two string properties. One scans the point folder read from MapDefault for
' drawing files, and the other offers a fixed pair of triangulation method names.
Option Explicit On
Imports System.ComponentModel

'Namespace to encapsulate object class definition
''' <summary>
''' Defines a list of all available application options.
''' </summary>
Public Class AppSetClass

    'declare variables to hold current values
    Private _AliStaFmt As String
    ''' <summary>
    ''' Backing fields for the properties below. None has an initializer and the constructor assigns
    ''' nothing, so until a setter runs, strings hold Nothing, Booleans False, Integer and Single
    ''' zero, and the Date field Date.MinValue.
    ''' </summary>
    Private _AliLeaFmt As String
    Private _DisDwgWrn As Boolean
    Private _DisGlyTog As Boolean
    Private _DisFldOff As Boolean
    Private _DisPlnLtp As Boolean
    Private _GenDatFol As String
    Private _GenPntFol As String
    Private _GenSymFol As String
    Private _GenWebFol As String
    Private _GenBrgSpc As String
    Private _GenDynTbl As Boolean
    Private _GenDynUpd As Boolean
    Private _GenMidOrd As String
    Private _GenUseAzi As Boolean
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
    Private _PntDecTol As Integer
    Private _PntPmtDes As Boolean
    Private _PntPmtElv As Boolean
    Private _PntSizUpd As Boolean
    Private _PntTxtFmt As String
    Private _SurColMaj As Integer
    Private _SurColMin As Integer
    Private _SurDrwCon As Boolean
    Private _SurDrwInt As Single
    Private _SurDrwMax As Integer
    Private _SurDrwBnd As Boolean
    Private _SurDrwTin As Boolean
    Private _SurSptFmt As String
    Private _SurTinMth As String
    Private _UpdDatSrc As String
    ''' <summary>
    ''' Until assigned, this holds Date.MinValue, the earliest date the type can represent, rather
    ''' than any real update date.
    ''' </summary>
    Private _UpdLstDat As Date
    Private _UpdNumDay As Integer
    Private _UpdChkNow As Boolean

    ''' <summary>
    ''' The constructor is empty, so a new instance carries only type defaults; every meaningful
    ''' value has to arrive through the property setters.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' DisplayName sets the label a property grid shows, Description the help text under the grid,
    ''' and Category the group the row sorts into. The same three attributes sit on every property
    ''' in this class.
    ''' </summary>
    <DisplayNameAttribute("Station Format"), DescriptionAttribute("Format string for alignment (and other) station values."), CategoryAttribute("Alignment")>
    Public Property AliStaFmt() As String
        Get
            Return Me._AliStaFmt
        End Get
        Set(value As String)
            Me._AliStaFmt = value
        End Set
    End Property

    ''' <summary>
    ''' The format is kept as free text with no converter, so the grid accepts any characters and
    ''' nothing here checks that the string is a usable format.
    ''' </summary>
    <DisplayNameAttribute("Sta/Ofs Format"), DescriptionAttribute("Format string for leader based labels."), CategoryAttribute("Alignment")>
    Public Property AliLeaFmt() As String
        Get
            Return Me._AliLeaFmt
        End Get
        Set(value As String)
            Me._AliLeaFmt = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean settings like this one appear in a property grid as a True/False drop-down through
    ''' the standard Boolean converter, and read False until set.
    ''' </summary>
    <DisplayNameAttribute("Drawing Warnings"), DescriptionAttribute("Display important drawing warnings."), CategoryAttribute("Display")>
    Public Property DisDwgWrn() As Boolean
        Get
            Return Me._DisDwgWrn
        End Get
        Set(value As Boolean)
            Me._DisDwgWrn = value
        End Set
    End Property

    ''' <summary>
    ''' Only the switch is stored here; acting on FIELDDISPLAY when fields are generated is up to
    ''' whatever code reads this flag.
    ''' </summary>
    <DisplayNameAttribute("Field Display"), DescriptionAttribute("Turn off FIELDDISPLAY when generating fields."), CategoryAttribute("Display")>
    Public Property DisFldOff() As Boolean
        Get
            Return Me._DisFldOff
        End Get
        Set(value As Boolean)
            Me._DisFldOff = value
        End Set
    End Property

    <DisplayNameAttribute("Glyth Display"), DescriptionAttribute("Controls visibility of temporary graphic markers."), CategoryAttribute("Display")>
    Public Property DisGlyTog() As Boolean
        Get
            Return Me._DisGlyTog
        End Get
        Set(value As Boolean)
            Me._DisGlyTog = value
        End Set
    End Property

    <DisplayNameAttribute("Polyline3d Ltype"), DescriptionAttribute("Overrule built-in generation allowing 3dPolylines to display linetypes."), CategoryAttribute("Display")>
    Public Property DisPlnLtp() As Boolean
        Get
            Return Me._DisPlnLtp
        End Get
        Set(value As Boolean)
            Me._DisPlnLtp = value
        End Set
    End Property

    ''' <summary>
    ''' The Editor attribute adds a browse button that opens the Windows Forms folder picker in
    ''' place of plain typing. The chosen path is stored as an ordinary string, and the setter does
    ''' not check that the folder exists.
    ''' </summary>
    <DisplayNameAttribute("Data Folder"), DescriptionAttribute("Data folder containing default blocks in various categories."), CategoryAttribute("Folders"),
        Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property GenDatFol() As String
        Get
            Return Me._GenDatFol
        End Get
        Set(value As String)
            Me._GenDatFol = value
        End Set
    End Property

    ''' <summary>
    ''' The Point Symbol drop-down is built from MapDefault.GenPntFol, not from this instance, so
    ''' editing this value changes that list only if MapDefault reflects the change.
    ''' </summary>
    <DisplayNameAttribute("Point Folder"), DescriptionAttribute("Folder containing variations on survey point blocks."), CategoryAttribute("Folders"),
        Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property GenPntFol() As String
        Get
            Return Me._GenPntFol
        End Get
        Set(value As String)
            Me._GenPntFol = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same folder-picker editor as the other Folders entries; the value stays a plain
    ''' path string.
    ''' </summary>
    <DisplayNameAttribute("Symbol Folder"), DescriptionAttribute("Default (root) folder for drawing symbols."), CategoryAttribute("Folders"),
        Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property GenSymFol() As String
        Get
            Return Me._GenSymFol
        End Get
        Set(value As String)
            Me._GenSymFol = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same folder-picker editor as the other Folders entries; the value stays a plain
    ''' path string.
    ''' </summary>
    <DisplayNameAttribute("Web Folder"), DescriptionAttribute("Default folder for downloaded content such as slippy tile images."), CategoryAttribute("Folders"),
        Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property GenWebFol() As String
        Get
            Return Me._GenWebFol
        End Get
        Set(value As String)
            Me._GenWebFol = value
        End Set
    End Property

    ''' <summary>
    ''' Text typed here is kept exactly, including leading or trailing spaces, because the setter
    ''' does no trimming.
    ''' </summary>
    <DisplayNameAttribute("Bearing Spacer"), DescriptionAttribute("Character(s) to use a spacer between bearing letters and numbers (default is single space)."), CategoryAttribute("General")>
    Public Property GenBrgSpc() As String
        Get
            Return Me._GenBrgSpc
        End Get
        Set(value As String)
            Me._GenBrgSpc = value
        End Set
    End Property

    ''' <summary>
    ''' The dependency on Dynamic Update named in the description is not enforced; this Boolean and
    ''' GenDynUpd are set independently of each other.
    ''' </summary>
    <DisplayNameAttribute("Dynamic Tables"), DescriptionAttribute("Determines whether reports generate static or dynamic tables, requires updates on (below)."), CategoryAttribute("General")>
    Public Property GenDynTbl() As Boolean
        Get
            Return Me._GenDynTbl
        End Get
        Set(value As Boolean)
            Me._GenDynTbl = value
        End Set
    End Property

    <DisplayNameAttribute("Dynamic Update"), DescriptionAttribute("Automatically update linked objects on change."), CategoryAttribute("General")>
    Public Property GenDynUpd() As Boolean
        Get
            Return Me._GenDynUpd
        End Get
        Set(value As Boolean)
            Me._GenDynUpd = value
        End Set
    End Property

    <DisplayNameAttribute("Middle Ordinate"), DescriptionAttribute("Default value for curve approximation tools."), CategoryAttribute("General")>
    Public Property GenMidOrd() As Double
        Get
            Return Me._GenMidOrd
        End Get
        Set(value As Double)
            Me._GenMidOrd = value
        End Set
    End Property

    ''' <summary>
    ''' Only a flag is kept; choosing between bearing and azimuth output is left to the code that
    ''' reads it.
    ''' </summary>
    <DisplayNameAttribute("Use Azimuths"), DescriptionAttribute("Use azimuths instead of bearings in entry and reports."), CategoryAttribute("General")>
    Public Property GenUseAzi() As Boolean
        Get
            Return Me._GenUseAzi
        End Get
        Set(value As Boolean)
            Me._GenUseAzi = value
        End Set
    End Property

    ''' <summary>
    ''' Block and layer names are stored as typed, with no check that the block or layer exists in
    ''' any drawing.
    ''' </summary>
    <DisplayNameAttribute("Borehole Block"), DescriptionAttribute("Default block name for boreholes."), CategoryAttribute("Geotech")>
    Public Property GeoBorBlk() As String
        Get
            Return Me._GeoBorBlk
        End Get
        Set(value As String)
            Me._GeoBorBlk = value
        End Set
    End Property

    <DisplayNameAttribute("Borehole Layer"), DescriptionAttribute("Default layer for new borehole inserts."), CategoryAttribute("Geotech")>
    Public Property GeoBorLay() As String
        Get
            Return Me._GeoBorLay
        End Get
        Set(value As String)
            Me._GeoBorLay = value
        End Set
    End Property

    ''' <summary>
    ''' As a Single, typed text passes through the standard numeric converter when edited in a grid,
    ''' so text that will not parse is rejected before the setter runs; zero and negative scales are
    ''' not excluded.
    ''' </summary>
    <DisplayNameAttribute("Borehole Scale"), DescriptionAttribute("Default scale for new borehole inserts."), CategoryAttribute("Geotech")>
    Public Property GeoBorScl() As Single
        Get
            Return Me._GeoBorScl
        End Get
        Set(value As Single)
            Me._GeoBorScl = value
        End Set
    End Property

    ''' <summary>
    ''' The tag name is matched against block attributes by whatever code reads it; it is held here
    ''' as plain text.
    ''' </summary>
    <DisplayNameAttribute("Borehole TagName"), DescriptionAttribute("Block tag name for borehole identifier."), CategoryAttribute("Geotech")>
    Public Property GeoBorTag() As String
        Get
            Return Me._GeoBorTag
        End Get
        Set(value As String)
            Me._GeoBorTag = value
        End Set
    End Property

    ''' <summary>
    ''' Holds a full path and file name in one string. Unlike the Folders entries it has no browse
    ''' editor, so the value is typed in by hand.
    ''' </summary>
    <DisplayNameAttribute("Strata File Name"), DescriptionAttribute("Default strata definition path + file."), CategoryAttribute("Geotech")>
    Public Property GeoCstFil() As String
        Get
            Return Me._GeoCstFil
        End Get
        Set(value As String)
            Me._GeoCstFil = value
        End Set
    End Property

    ''' <summary>
    ''' Colour values are free text with no converter or colour editor, so the format the report
    ''' writer expects must be typed exactly; nothing checks it here.
    ''' </summary>
    <DisplayNameAttribute("Background Color"), DescriptionAttribute("Background color for all html based reports."), CategoryAttribute("HtmlParms")>
    Public Property HtmBakCol() As String
        Get
            Return Me._HtmBakCol
        End Get
        Set(value As String)
            Me._HtmBakCol = value
        End Set
    End Property

    <DisplayNameAttribute("Border Color"), DescriptionAttribute("Border color for all html based report tables."), CategoryAttribute("HtmlParms")>
    Public Property HtmBdrCol() As String
        Get
            Return Me._HtmBdrCol
        End Get
        Set(value As String)
            Me._HtmBdrCol = value
        End Set
    End Property

    <DisplayNameAttribute("Foreground Color"), DescriptionAttribute("Border color for all html based report text."), CategoryAttribute("HtmlParms")>
    Public Property HtmForCol() As String
        Get
            Return Me._HtmForCol
        End Get
        Set(value As String)
            Me._HtmForCol = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as free text; the grid offers no font picker for this entry.
    ''' </summary>
    <DisplayNameAttribute("Font Name"), DescriptionAttribute("Font name for all html based report text."), CategoryAttribute("HtmlParms")>
    Public Property HtmFntNam() As String
        Get
            Return Me._HtmFntNam
        End Get
        Set(value As String)
            Me._HtmFntNam = value
        End Set
    End Property

    <DisplayNameAttribute("Font Name"), DescriptionAttribute("Font name for all html based report text."), CategoryAttribute("HtmlParms")>
    Public Property HtmFntSiz() As String
        Get
            Return Me._HtmFntSiz
        End Get
        Set(value As String)
            Me._HtmFntSiz = value
        End Set
    End Property

    ''' <summary>
    ''' The backslash-P marker is kept literally in the string, because Visual Basic string literals
    ''' have no escape sequences and the setter converts nothing.
    ''' </summary>
    <DisplayNameAttribute("Area Template"), DescriptionAttribute("Template for area labels, use \P for new line."), CategoryAttribute("Labels")>
    Public Property LblAreTpl() As String
        Get
            Return Me._LblAreTpl
        End Get
        Set(value As String)
            Me._LblAreTpl = value
        End Set
    End Property

    ''' <summary>
    ''' The curve and linear label templates below are plain strings; any placeholder syntax inside
    ''' them is read by the label code, not by this class.
    ''' </summary>
    <DisplayNameAttribute("Curve Top Line"), DescriptionAttribute("Template for top line of curve label."), CategoryAttribute("Labels")>
    Public Property LblCrvTop() As String
        Get
            Return Me._LblCrvTop
        End Get
        Set(value As String)
            Me._LblCrvTop = value
        End Set
    End Property

    <DisplayNameAttribute("Curve Bottom Line"), DescriptionAttribute("Template for bottom line of curve label."), CategoryAttribute("Labels")>
    Public Property LblCrvBot() As String
        Get
            Return Me._LblCrvBot
        End Get
        Set(value As String)
            Me._LblCrvBot = value
        End Set
    End Property

    ''' <summary>
    ''' Although it describes a length, the value is kept as text, so a grid accepts any characters
    ''' and whatever reads it must parse it into a number.
    ''' </summary>
    <DisplayNameAttribute("Curve Minimum"), DescriptionAttribute("Curved segments less than this length are labeled with tags instead of labels."), CategoryAttribute("Labels")>
    Public Property LblCrvMin() As String
        Get
            Return Me._LblCrvMin
        End Get
        Set(value As String)
            Me._LblCrvMin = value
        End Set
    End Property

    ''' <summary>
    ''' The default of 1.0 named in the description is not set by this class; the field starts as
    ''' Nothing and stays so until assigned.
    ''' </summary>
    <DisplayNameAttribute("Curve Spacing"), DescriptionAttribute("Controls the looseness of characters around curve labels (default = 1.0, smaller number equals tighter text)."), CategoryAttribute("Labels")>
    Public Property LblCrvSpc() As String
        Get
            Return Me._LblCrvSpc
        End Get
        Set(value As String)
            Me._LblCrvSpc = value
        End Set
    End Property

    ''' <summary>
    ''' Stores just the block name; the rule that the block must sit in the data folder is not
    ''' checked here.
    ''' </summary>
    <DisplayNameAttribute("Linear Block"), DescriptionAttribute("Block definition to use for linear labels (must reside in the data folder)."), CategoryAttribute("Labels")>
    Public Property LblLinBlk() As String
        Get
            Return Me._LblLinBlk
        End Get
        Set(value As String)
            Me._LblLinBlk = value
        End Set
    End Property

    ''' <summary>
    ''' The visibility state name is free text, and nothing here confirms that the chosen block is
    ''' dynamic or has that state.
    ''' </summary>
    <DisplayNameAttribute("Linear Visibility"), DescriptionAttribute("Default block visibility parameter (dynamic block must be used)."), CategoryAttribute("Labels")>
    Public Property LblLinVis() As String
        Get
            Return Me._LblLinVis
        End Get
        Set(value As String)
            Me._LblLinVis = value
        End Set
    End Property

    <DisplayNameAttribute("Linear Top Line"), DescriptionAttribute("Template for top line of linear label (like direction/distance)."), CategoryAttribute("Labels")>
    Public Property LblLinTop() As String
        Get
            Return Me._LblLinTop
        End Get
        Set(value As String)
            Me._LblLinTop = value
        End Set
    End Property

    <DisplayNameAttribute("Linear Bottom Line"), DescriptionAttribute("Template for bottom line of linear label (like direction/distance)."), CategoryAttribute("Labels")>
    Public Property LblLinBot() As String
        Get
            Return Me._LblLinBot
        End Get
        Set(value As String)
            Me._LblLinBot = value
        End Set
    End Property

    ''' <summary>
    ''' Like Curve Minimum, this length is stored as text and has to be parsed by the code that
    ''' reads it.
    ''' </summary>
    <DisplayNameAttribute("Linear Minimum"), DescriptionAttribute("Straight segments less than this length are labeled with tags instead of labels."), CategoryAttribute("Labels")>
    Public Property LblLinMin() As String
        Get
            Return Me._LblLinMin
        End Get
        Set(value As String)
            Me._LblLinMin = value
        End Set
    End Property

    ''' <summary>
    ''' Leader templates share the literal backslash-P line-break marker described for Area
    ''' Template.
    ''' </summary>
    <DisplayNameAttribute("Leader Coord"), DescriptionAttribute("Template for coordinate leader labels, use \P for new line."), CategoryAttribute("Labels")>
    Public Property LblLeaCrd() As String
        Get
            Return Me._LblLeaCrd
        End Get
        Set(value As String)
            Me._LblLeaCrd = value
        End Set
    End Property

    <DisplayNameAttribute("Leader Curve"), DescriptionAttribute("Template for leader labels on curve segments, use \P for new line."), CategoryAttribute("Labels")>
    Public Property LblLeaCrv() As String
        Get
            Return Me._LblLeaCrv
        End Get
        Set(value As String)
            Me._LblLeaCrv = value
        End Set
    End Property

    <DisplayNameAttribute("Leader Linear"), DescriptionAttribute("Template for leader labels on linear segments, use \P for new line."), CategoryAttribute("Labels")>
    Public Property LblLeaLin() As String
        Get
            Return Me._LblLeaLin
        End Get
        Set(value As String)
            Me._LblLeaLin = value
        End Set
    End Property

    <DisplayNameAttribute("Slope Template"), DescriptionAttribute("Default template for slope labels."), CategoryAttribute("Labels")>
    Public Property LblSlpTpl() As String
        Get
            Return Me._LblSlpTpl
        End Get
        Set(value As String)
            Me._LblSlpTpl = value
        End Set
    End Property

    ''' <summary>
    ''' Shares the display name of PntSizUpd; the grid tells the two rows apart only by their
    ''' categories, Labels and Points.
    ''' </summary>
    <DisplayNameAttribute("TextSize Update"), DescriptionAttribute("Resize existing labels when the TextSize variable changes."), CategoryAttribute("Labels")>
    Public Property LblSizUpd() As Boolean
        Get
            Return Me._LblSizUpd
        End Get
        Set(value As Boolean)
            Me._LblSizUpd = value
        End Set
    End Property

    ''' <summary>
    ''' Only the flag is stored; flipping label text to read toward east is done by the code that
    ''' reads it.
    ''' </summary>
    <DisplayNameAttribute("Text Orientation"), DescriptionAttribute("Orient labels to text readability (toward east) to avoid upside down labels."), CategoryAttribute("Labels")>
    Public Property LblTxtOri() As Boolean
        Get
            Return Me._LblTxtOri
        End Get
        Set(value As Boolean)
            Me._LblTxtOri = value
        End Set
    End Property

    ''' <summary>
    ''' Only the flag is kept; adding extended parcel data to reports is done by the code that reads
    ''' it.
    ''' </summary>
    <DisplayNameAttribute("Include Extended"), DescriptionAttribute("Included extended parcel information in reports."), CategoryAttribute("Parcels")>
    Public Property ParIncExt() As Boolean
        Get
            Return Me._ParIncExt
        End Get
        Set(value As Boolean)
            Me._ParIncExt = value
        End Set
    End Property

    ''' <summary>
    ''' Several tags are packed into one string separated by commas. For example, NAME,PT names two
    ''' candidate tags, and splitting and trimming are left to the code that reads it.
    ''' </summary>
    <DisplayNameAttribute("Attribute Name Tags"), DescriptionAttribute("Attribute tags qualifying as point names (separate with commas)."), CategoryAttribute("Points")>
    Public Property PntAttNam() As String
        Get
            Return Me._PntAttNam
        End Get
        Set(value As String)
            Me._PntAttNam = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same comma-separated packing as Attribute Name Tags.
    ''' </summary>
    <DisplayNameAttribute("Attribute Desc Tags"), DescriptionAttribute("Attribute tags qualifying as point descriptions (separate with commas)."), CategoryAttribute("Points")>
    Public Property PntAttDes() As String
        Get
            Return Me._PntAttDes
        End Get
        Set(value As String)
            Me._PntAttDes = value
        End Set
    End Property

    <DisplayNameAttribute("Attribute Elev Tags"), DescriptionAttribute("Attribute tags qualifying as point elevations (separate with commas)."), CategoryAttribute("Points")>
    Public Property PntAttElv() As String
        Get
            Return Me._PntAttElv
        End Get
        Set(value As String)
            Me._PntAttElv = value
        End Set
    End Property

    ''' <summary>
    ''' A count of decimal places. With 3, two coordinates that agree when rounded to 0.001 would
    ''' count as equal; the setter accepts zero and negative values as well.
    ''' </summary>
    <DisplayNameAttribute("Decimal Tolerance"), DescriptionAttribute("The number of decimal place rounding for point coordinates to be considered equal."), CategoryAttribute("Points")>
    Public Property PntDecTol() As Integer
        Get
            Return Me._PntDecTol
        End Get
        Set(value As Integer)
            Me._PntDecTol = value
        End Set
    End Property

    ''' <summary>
    ''' The two prompt flags are independent, so description and elevation prompting can be switched
    ''' on or off separately.
    ''' </summary>
    <DisplayNameAttribute("Description Prompts"), DescriptionAttribute("Prompt for descriptions when creating points (command line tools)."), CategoryAttribute("Points")>
    Public Property PntPmtDes() As Boolean
        Get
            Return Me._PntPmtDes
        End Get
        Set(value As Boolean)
            Me._PntPmtDes = value
        End Set
    End Property

    <DisplayNameAttribute("Elevation Prompts"), DescriptionAttribute("Prompt for elevations when creating points (command line tools)."), CategoryAttribute("Points")>
    Public Property PntPmtElv() As Boolean
        Get
            Return Me._PntPmtElv
        End Get
        Set(value As Boolean)
            Me._PntPmtElv = value
        End Set
    End Property

    ''' <summary>
    ''' Links the property to PntSymCls, which replaces free typing with a drop-down of drawing
    ''' names, without the .dwg extension, found in the point folder.
    ''' </summary>
    <DisplayNameAttribute("Point Symbol"), DescriptionAttribute("Select the default point block for future placement."), CategoryAttribute("Points")>
    <TypeConverter(GetType(TaltaZa.PntSymCls))>
    Public Property PntSymNam() As String
        Get
            Return Me._PntSymNam
        End Get
        Set(value As String)
            Me._PntSymNam = value
        End Set
    End Property

    <DisplayNameAttribute("TextSize Update"), DescriptionAttribute("Resize existing points when the TextSize variable changes."), CategoryAttribute("Points")>
    Public Property PntSizUpd() As Boolean
        Get
            Return Me._PntSizUpd
        End Get
        Set(value As Boolean)
            Me._PntSizUpd = value
        End Set
    End Property

    ''' <summary>
    ''' The format name is free text with no list or converter, unlike Point Symbol and Tin Method.
    ''' </summary>
    <DisplayNameAttribute("Text File Format"), DescriptionAttribute("Default format for point file operations such as read."), CategoryAttribute("Points")>
    Public Property PntTxtFmt() As String
        Get
            Return Me._PntTxtFmt
        End Get
        Set(value As String)
            Me._PntTxtFmt = value
        End Set
    End Property

    ''' <summary>
    ''' The 1-254 range in the description is advisory only; the setter stores any Integer it
    ''' receives.
    ''' </summary>
    <DisplayNameAttribute("Contour Color (Major)"), DescriptionAttribute("Default color number (1-254) for major contours or major contour layers created."), CategoryAttribute("Surface")>
    Public Property SurColMaj() As Integer
        Get
            Return Me._SurColMaj
        End Get
        Set(value As Integer)
            Me._SurColMaj = value
        End Set
    End Property

    ''' <summary>
    ''' Same unenforced 1-254 range as the major contour colour.
    ''' </summary>
    <DisplayNameAttribute("Contour Color (Minor)"), DescriptionAttribute("Default color number (1-254) for minor contours or minor contour layers created."), CategoryAttribute("Surface")>
    Public Property SurColMin() As Integer
        Get
            Return Me._SurColMin
        End Get
        Set(value As Integer)
            Me._SurColMin = value
        End Set
    End Property

    ''' <summary>
    ''' The three Draw flags in this category are independent Booleans, and each reads False on a
    ''' new instance.
    ''' </summary>
    <DisplayNameAttribute("Draw Bounding Corners"), DescriptionAttribute("When generating surfaces (stored in drawing), generate bounding corner geometry."), CategoryAttribute("Surface")>
    Public Property SurDrwBnd() As Boolean
        Get
            Return Me._SurDrwBnd
        End Get
        Set(value As Boolean)
            Me._SurDrwBnd = value
        End Set
    End Property

    <DisplayNameAttribute("Draw TIN Geometry"), DescriptionAttribute("When generating surfaces (stored in drawing), generate tin triangles geometry."), CategoryAttribute("Surface")>
    Public Property SurDrwTin() As Boolean
        Get
            Return Me._SurDrwTin
        End Get
        Set(value As Boolean)
            Me._SurDrwTin = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer count of triangles; zero, which is also the value before assignment, and negative
    ''' numbers pass through the setter unchanged.
    ''' </summary>
    <DisplayNameAttribute("Draw SubDMesh Maximum"), DescriptionAttribute("When generating surfaces (stored in drawing), the maximum number of triangles for SubDMesh."), CategoryAttribute("Surface")>
    Public Property SurDrwMax() As Integer
        Get
            Return Me._SurDrwMax
        End Get
        Set(value As Integer)
            Me._SurDrwMax = value
        End Set
    End Property

    <DisplayNameAttribute("Draw TIN Contours"), DescriptionAttribute("When generating surfaces (stored in drawing), generate contour geometry."), CategoryAttribute("Surface")>
    Public Property SurDrwCon() As Boolean
        Get
            Return Me._SurDrwCon
        End Get
        Set(value As Boolean)
            Me._SurDrwCon = value
        End Set
    End Property

    ''' <summary>
    ''' Only the minor interval is stored; the major interval is not kept as its own setting. As a
    ''' Single, grid input must parse as a number.
    ''' </summary>
    <DisplayNameAttribute("Draw Contour Interval"), DescriptionAttribute("When generating contours, the minor interval to use (major = 5x)."), CategoryAttribute("Surface")>
    Public Property SurDrwInt() As Single
        Get
            Return Me._SurDrwInt
        End Get
        Set(value As Single)
            Me._SurDrwInt = value
        End Set
    End Property

    ''' <summary>
    ''' In .NET custom numeric format strings an apostrophe opens a quoted literal, which is why the
    ''' foot mark needs the backslash. With the pattern 0.0\' the value 12.34 formats as 12.3
    ''' followed by a foot mark.
    ''' </summary>
    <DisplayNameAttribute("Spot Elevation Format"), DescriptionAttribute("Format string for spot elevations (foot mark must be escaped, use example 0.0\' for feet at one decimal place."), CategoryAttribute("Surface")>
    Public Property SurSptFmt() As String
        Get
            Return Me._SurSptFmt
        End Get
        Set(value As String)
            Me._SurSptFmt = value
        End Set
    End Property

    ''' <summary>
    ''' Links the property to TinMthCls, so a grid offers only the two fixed method names in a
    ''' drop-down.
    ''' </summary>
    <DisplayNameAttribute("Tin Method"), DescriptionAttribute("Select the default triangulation method to use."), CategoryAttribute("Surface")>
    <TypeConverter(GetType(TaltaZa.TinMthCls))>
    Public Property SurTinMth() As String
        Get
            Return Me._SurTinMth
        End Get
        Set(value As String)
            Me._SurTinMth = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as plain text with no folder editor, because the value may be either a folder path or
    ''' a server name.
    ''' </summary>
    <DisplayNameAttribute("Update Source"), DescriptionAttribute("Source location from which to pull the updated files.  Can be a shared network folder (like G:\AlreMex\TaltaZa) or the default (server.example)."), CategoryAttribute("Updates")>
    Public Property UpdDatSrc() As String
        Get
            Return Me._UpdDatSrc
        End Get
        Set(value As String)
            Me._UpdDatSrc = value
        End Set
    End Property

    ''' <summary>
    ''' The grid still lets the user edit this date; the description text is the only guard against
    ''' changing it.
    ''' </summary>
    <DisplayNameAttribute("Last Update"), DescriptionAttribute("The last date the application attempted to update.  This field is generally not changed by the user!"), CategoryAttribute("Updates")>
    Public Property UpdLstDat() As Date
        Get
            Return Me._UpdLstDat
        End Get
        Set(value As Date)
            Me._UpdLstDat = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer count of days; the setter accepts zero and negative values, and nothing in this
    ''' class relates it to UpdLstDat.
    ''' </summary>
    <DisplayNameAttribute("Number of Days"), DescriptionAttribute("The number of days to wait between checking for updates.  Recommend value is 3 for three days between."), CategoryAttribute("Updates")>
    Public Property UpdNumDay() As Integer
        Get
            Return Me._UpdNumDay
        End Get
        Set(value As Integer)
            Me._UpdNumDay = value
        End Set
    End Property

    ''' <summary>
    ''' Held like any other Boolean; whether it persists between sessions is decided by the code
    ''' that saves these settings, not by this property.
    ''' </summary>
    <DisplayNameAttribute("Check on Close"), DescriptionAttribute("Check for updates when this CAD session closes (setting is not saved and reverts to false next session)."), CategoryAttribute("Updates")>
    Public Property UpdChkNow() As Boolean
        Get
            Return Me._UpdChkNow
        End Get
        Set(value As Boolean)
            Me._UpdChkNow = value
        End Set
    End Property

End Class

''' <summary>
''' String converter class that enumerates point symbols in the point folder.
''' </summary>
Public Class PntSymCls : Inherits StringConverter

    ''' <summary>
    ''' Called when a property grid asks for the Point Symbol values. The folder is scanned again on
    ''' each call, so drawings added to it show up the next time the list is requested.
    ''' </summary>
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' Only the top folder is searched, not subfolders. If MapDefault.GenPntFol is Nothing,
        ' empty, or names a missing folder, the list is empty. A folder with no drawings gives
        ' an empty list. The order of the returned files is not guaranteed to be sorted.
        Dim syms As String() = If(IO.Directory.Exists(MapDefault.GenPntFol), IO.Directory.GetFiles(MapDefault.GenPntFol, "*.dwg"), New String() {})
        ' Rewrites each entry in place from a full path to the bare file name. For example, a path
        ' ending in Circle.dwg becomes Circle, the form stored in PntSymNam.
        For i = 0 To syms.Length - 1
            syms(i) = IO.Path.GetFileNameWithoutExtension(syms(i))
        Next
        Return New StandardValuesCollection(syms) 'fixed list size doesn't let you always add your own
    End Function

    ''' <summary>
    ''' Returning True tells the grid that this converter supplies a list, which turns the property
    ''' row into a drop-down.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returning True makes the list exclusive: the grid shows a drop-down without an editable text
    ''' box, so only listed names can be picked.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

End Class

''' <summary>
''' String converter class that enumerates triangulation methods.
''' </summary>
Public Class TinMthCls : Inherits StringConverter

    ''' <summary>
    ''' Returns the same two names on every call. Once a value is picked from the grid, SurTinMth
    ''' holds one of these exact spellings, but the field itself starts as Nothing until then.
    ''' </summary>
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Dim mths As String() = {"Delaunay", "Dwyer"}
        Return New StandardValuesCollection(mths) 'fixed list size doesn't let you always add your own
    End Function

    ''' <summary>
    ''' Returning True turns the Tin Method row into a drop-down over the two names.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returning True keeps the user from typing a method other than the two listed.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

End Class
