' Holds the application's user-editable settings as simple properties, each backed by a private
' field. ComponentModel attributes let a property grid group them by Category, label them by
' DisplayName and explain them by Description. Every getter returns its field and every setter
' assigns it, with no checking, clamping or change notification, so limits stated in descriptions
' are not enforced here. Folder settings use FolderNameEditor so the grid opens a folder browser,
' and two StringConverter subclasses turn string settings into fixed drop-down lists. One list is
' built at display time from the drawing files in the folder held by MapDefault.GenPntFol; the
' other is a constant pair of triangulation method names.
Imports System.ComponentModel

''' <summary>
''' One instance carries the whole settings set. Because the attributes sit on the properties and
''' not on the fields, a grid bound to this object shows exactly the public properties below, under
''' their DisplayName text rather than their code names.
''' </summary>
Public Class AppSetClass
    ''' <summary>
    ''' Backing fields are grouped by prefix, and each prefix matches the Category of the property
    ''' that exposes it: Ali is Alignment, Dis is Display, Gen is General, Geo is Geotech, Htm is
    ''' HtmlParms, Lbl is Labels, Par is Parcels, Pnt is Points and Sur is Surface.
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
    Private _GenMidOrd As String
    Private _GenPntFol As String
    Private _GenSymFol As String
    Private _GenUseAzi As Boolean
    Private _GenWebFol As String

    Private _GeoBorBlk As String
    Private _GeoBorLay As String
    ''' <summary>
    ''' Kept as Single, so a scale typed in the grid is converted to a single-precision number; the
    ''' grid rejects text that does not convert.
    ''' </summary>
    Private _GeoBorScl As Single
    Private _GeoBorTag As String
    Private _GeoCstFil As String

    ''' <summary>
    ''' All HTML report styling values are free text; nothing here parses or checks a color, font
    ''' name or size.
    ''' </summary>
    Private _HtmBakCol As String
    Private _HtmBdrCol As String
    Private _HtmForCol As String
    Private _HtmFntNam As String
    Private _HtmFntSiz As String

    ''' <summary>
    ''' Label templates and minimum lengths are plain strings, so any numeric meaning must be parsed
    ''' by whoever reads them.
    ''' </summary>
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
    ''' Holds a count of decimal places, not a distance. Per its description, a value of 3 means
    ''' 1.2344 and 1.2341 both round to 1.234 and are treated as the same coordinate.
    ''' </summary>
    Private _PntDecTol As Integer
    Private _PntPmtDes As Boolean
    Private _PntPmtElv As Boolean
    Private _PntSizUpd As Boolean
    Private _PntTxtFmt As String


    ''' <summary>
    ''' Major and minor contour colors are stored as Integer; the 1-254 range named in their
    ''' descriptions is not checked by the setters.
    ''' </summary>
    Private _SurColMaj As Integer
    Private _SurColMin As Integer
    Private _SurDrwCon As Boolean
    ''' <summary>
    ''' Minor contour interval; by its description the major interval is five times this, so 2 gives
    ''' majors every 10 units.
    ''' </summary>
    Private _SurDrwInt As Single
    Private _SurDrwMax As Integer
    Private _SurDrwBnd As Boolean
    Private _SurDrwTin As Boolean
    Private _SurSptFmt As String
    Private _SurTinMth As String


    ''' <summary>
    ''' The station format is stored exactly as entered; it is not parsed or validated when set.
    ''' </summary>
    <Description("Format string for alignment (and other) station values."),
    DisplayName("Station Format"), Category("Alignment")>
    Public Property AliStaFmt As String
        Get
            Return _AliStaFmt
        End Get
        Set(value As String)
            _AliStaFmt = value
        End Set
    End Property


    <DisplayName("Sta/Ofs Format"),
    Description("Format string for leader based labels."),
    Category("Alignment")>
    Public Property AliLeaFmt As String
        Get
            Return _AliLeaFmt
        End Get
        Set(value As String)
            _AliLeaFmt = value
        End Set
    End Property


    <Description("Controls visibility of temporary graphic markers."),
    DisplayName("Glyth Display"), Category("Display")>
    Public Property DisGlyTog As Boolean
        Get
            Return _DisGlyTog
        End Get
        Set(value As Boolean)
            _DisGlyTog = value
        End Set
    End Property

    <Description("Turn off FIELDDISPLAY when generating fields."),
    DisplayName("Field Display"), Category("Display")>
    Public Property DisFldOff As Boolean
        Get
            Return _DisFldOff
        End Get
        Set(value As Boolean)
            _DisFldOff = value
        End Set
    End Property


    <DisplayName("Drawing Warnings"),
    Description("Display important drawing warnings."),
    Category("Display")>
    Public Property DisDwgWrn As Boolean
        Get
            Return _DisDwgWrn
        End Get
        Set(value As Boolean)
            _DisDwgWrn = value
        End Set
    End Property

    <Description("Overrule built-in generation allowing 3dPolylines to display linetypes."),
    DisplayName("Polyline3d Ltype"), Category("Display")>
    Public Property DisPlnLtp As Boolean
        Get
            Return _DisPlnLtp
        End Get
        Set(value As Boolean)
            _DisPlnLtp = value
        End Set
    End Property


    <DisplayName("Bearing Spacer"),
    Description("Character(s) to use a spacer between bearing letters and numbers (default is single space)."),
    Category("General")>
    Public Property GenBrgSpc As String
        Get
            Return _GenBrgSpc
        End Get
        Set(value As String)
            _GenBrgSpc = value
        End Set
    End Property

    ''' <summary>
    ''' FolderNameEditor only changes how the value is entered in the grid; the stored path is not
    ''' checked for existence.
    ''' </summary>
    <DisplayName("Data Folder"),
    Description("Data folder containing default blocks in various categories."),
    Category("General"), Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property GenDatFol As String
        Get
            Return _GenDatFol
        End Get
        Set(value As String)
            _GenDatFol = value
        End Set
    End Property

    <DisplayName("Dynamic Update"),
    Description("Automatically update linked objects on change."),
    Category("General")>
    Public Property GenDynUpd As Boolean
        Get
            Return _GenDynUpd
        End Get
        Set(value As Boolean)
            _GenDynUpd = value
        End Set
    End Property

    ''' <summary>
    ''' The grid edits this as a Double because the property type, not the field type, decides what
    ''' the grid shows and converts.
    ''' </summary>
    <DisplayName("Middle Ordinate"),
    Description("Default value for curve approximation tools."),
    Category("General")>
    Public Property GenMidOrd As Double
        Get
            Return Me._GenMidOrd
        End Get
        Set(value As Double)
            Me._GenMidOrd = value
        End Set
    End Property

    ''' <summary>
    ''' PntSymCls builds the Point Symbol drop-down from MapDefault.GenPntFol, not from this
    ''' property on the instance being edited. Changing this value therefore alters that list only
    ''' when MapDefault refers to the same settings object.
    ''' </summary>
    <DisplayName("Point Folder"), Category("General"),
    Description("Folder containing variations on survey point blocks."),
    Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property GenPntFol As String
        Get
            Return _GenPntFol
        End Get
        Set(value As String)
            _GenPntFol = value
        End Set
    End Property

    <DisplayName("Symbol Folder"),
    Description("Default (root) folder for drawing symbols."),
    Category("General"), Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property GenSymFol As String
        Get
            Return _GenSymFol
        End Get
        Set(value As String)
            _GenSymFol = value
        End Set
    End Property

    <DisplayName("Use Azimuths"),
    Description("Use azimuths instead of bearings in entry and reports."),
    Category("General")>
    Public Property GenUseAzi As Boolean
        Get
            Return _GenUseAzi
        End Get
        Set(value As Boolean)
            _GenUseAzi = value
        End Set
    End Property


    <DisplayName("Web Folder"),
    Description("Default folder for downloaded content such as slippy tile images."),
    Category("General"), Editor(GetType(System.Windows.Forms.Design.FolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property GenWebFol As String
        Get
            Return _GenWebFol
        End Get
        Set(value As String)
            _GenWebFol = value
        End Set
    End Property


    <DisplayName("Borehole Block"),
    Description("Default block name for boreholes."),
    Category("Geotech")>
    Public Property GeoBorBlk As String
        Get
            Return _GeoBorBlk
        End Get
        Set(value As String)
            _GeoBorBlk = value
        End Set
    End Property

    <Description("Default layer for new borehole inserts."),
    DisplayName("Borehole Layer"), Category("Geotech")>
    Public Property GeoBorLay As String
        Get
            Return _GeoBorLay
        End Get
        Set(value As String)
            _GeoBorLay = value
        End Set
    End Property

    <Description("Default scale for new borehole inserts."),
    DisplayName("Borehole Scale"), Category("Geotech")>
    Public Property GeoBorScl As Single
        Get
            Return _GeoBorScl
        End Get
        Set(value As Single)
            _GeoBorScl = value
        End Set
    End Property

    <DisplayName("Borehole TagName"),
    Description("Block tag name for borehole identifier."),
    Category("Geotech")>
    Public Property GeoBorTag As String
        Get
            Return _GeoBorTag
        End Get
        Set(value As String)
            _GeoBorTag = value
        End Set
    End Property

    <Description("Default strata definition path + file."),
    DisplayName("Strata File Name"), Category("Geotech")>
    Public Property GeoCstFil As String
        Get
            Return _GeoCstFil
        End Get
        Set(value As String)
            _GeoCstFil = value
        End Set
    End Property

    <DisplayName("Background Color"),
    Description("Background color for all html based reports."),
    Category("HtmlParms")>
    Public Property HtmBakCol As String
        Get
            Return _HtmBakCol
        End Get
        Set(value As String)
            _HtmBakCol = value
        End Set
    End Property

    <DisplayName("Border Color"),
    Description("Border color for all html based report tables."),
    Category("HtmlParms")>
    Public Property HtmBdrCol As String
        Get
            Return _HtmBdrCol
        End Get
        Set(value As String)
            _HtmBdrCol = value
        End Set
    End Property


    <DisplayName("Foreground Color"),
    Description("Border color for all html based report text."),
    Category("HtmlParms")>
    Public Property HtmForCol As String
        Get
            Return _HtmForCol
        End Get
        Set(value As String)
            _HtmForCol = value
        End Set
    End Property


    <DisplayName("Font Name"),
    Description("Font name for all html based report text."),
    Category("HtmlParms")>
    Public Property HtmFntNam As String
        Get
            Return _HtmFntNam
        End Get
        Set(value As String)
            _HtmFntNam = value
        End Set
    End Property

    <DisplayName("Font Name"),
    Description("Font name for all html based report text."),
    Category("HtmlParms")>
    Public Property HtmFntSiz As String
        Get
            Return _HtmFntSiz
        End Get
        Set(value As String)
            _HtmFntSiz = value
        End Set
    End Property


    ''' <summary>
    ''' From here on the Labels, Parcels-free Points and Surface properties carry a Value suffix
    ''' that users never see, because the grid shows DisplayName. Any code that reads or writes
    ''' settings by property name must use the suffixed names.
    ''' </summary>
    <DisplayName("Area Template"),
    Description("Template for area labels, use \P for new line."),
    Category("Labels")>
    Public Property LblAreTplValue As String
        Get
            Return _LblAreTpl
        End Get
        Set(value As String)
            _LblAreTpl = value
        End Set
    End Property


    <DisplayName("Leader Coord"),
    Description("Template for coordinate leader labels, use \P for new line."),
    Category("Labels")>
    Public Property LblLeaCrdValue As String
        Get
            Return _LblLeaCrd
        End Get
        Set(value As String)
            _LblLeaCrd = value
        End Set
    End Property

    <DisplayName("Curve Top Line"),
    Description("Template for top line of curve label."),
    Category("Labels")>
    Public Property LblCrvTopValue As String
        Get
            Return _LblCrvTop
        End Get
        Set(value As String)
            _LblCrvTop = value
        End Set
    End Property

    <DisplayName("Curve Bottom Line"),
    Description("Template for bottom line of curve label."),
    Category("Labels")>
    Public Property LblCrvBotValue As String
        Get
            Return _LblCrvBot
        End Get
        Set(value As String)
            _LblCrvBot = value
        End Set
    End Property

    ''' <summary>
    ''' Although this describes a length, it is kept as a string; an empty or non-numeric entry is
    ''' accepted here and must be handled where it is compared.
    ''' </summary>
    <DisplayName("Curve Minimum"),
    Description("Curved segments less than this length are labeled with tags instead of labels."),
    Category("Labels")>
    Public Property LblCrvMinValue As String
        Get
            Return _LblCrvMin
        End Get
        Set(value As String)
            _LblCrvMin = value
        End Set
    End Property

    ''' <summary>
    ''' Spacing factor kept as text; per its description 1.0 is the default and smaller values pack
    ''' characters more tightly.
    ''' </summary>
    <DisplayName("Curve Spacing"),
    Description("Controls the looseness of characters around curve labels (default = 1.0, smaller number equals tighter text)."),
    Category("Labels")>
    Public Property LblCrvSpcValue As String
        Get
            Return _LblCrvSpc
        End Get
        Set(value As String)
            _LblCrvSpc = value
        End Set
    End Property


    <DisplayName("Leader Curve"),
    Description("Template for leader labels on curve segments, use \P for new line."),
    Category("Labels")>
    Public Property LblLeaCrvValue As String
        Get
            Return _LblLeaCrv
        End Get
        Set(value As String)
            _LblLeaCrv = value
        End Set
    End Property


    <DisplayName("Leader Linear"), Description("Template for leader labels on linear segments, use \P for new line."), Category("Labels")>
    Public Property LblLeaLinValue As String
        Get
            Return _LblLeaLin
        End Get
        Set(value As String)
            _LblLeaLin = value
        End Set
    End Property

    <Description("Default template for slope labels."),
    DisplayName("Slope Template"), Category("Labels")>
    Public Property LblSlpTplValue As String
        Get
            Return _LblSlpTpl
        End Get
        Set(value As String)
            _LblSlpTpl = value
        End Set
    End Property


    ''' <summary>
    ''' Labels and points each have their own TextSize Update switch, so the two can be turned on or
    ''' off independently.
    ''' </summary>
    <DisplayName("TextSize Update"),
    Description("Resize existing labels when the TextSize variable changes."),
    Category("Labels")>
    Public Property LblSizUpdValue As Boolean
        Get
            Return _LblSizUpd
        End Get
        Set(value As Boolean)
            _LblSizUpd = value
        End Set
    End Property

    <Description("Orient labels to text readability (toward east) to avoid upside down labels."),
    DisplayName("Text Orientation"),
    Category("Labels")>
    Public Property LblTxtOriValue As Boolean
        Get
            Return _LblTxtOri
        End Get
        Set(value As Boolean)
            _LblTxtOri = value
        End Set
    End Property

    <Description("Default block visibility parameter (dynamic block must be used)."),
    DisplayName("Linear Visibility"),
    Category("Labels")>
    Public Property LblLinVisValue As String
        Get
            Return _LblLinVis
        End Get
        Set(value As String)
            _LblLinVis = value
        End Set
    End Property

    <Description("Template for top line of linear label (like direction/distance)."),
    DisplayName("Linear Top Line"),
    Category("Labels")>
    Public Property LblLinTopValue As String
        Get
            Return _LblLinTop
        End Get
        Set(value As String)
            _LblLinTop = value
        End Set
    End Property

    <Description("Template for bottom line of linear label (like direction/distance)."),
    DisplayName("Linear Bottom Line"),
    Category("Labels")>
    Public Property LblLinBotValue As String
        Get
            Return _LblLinBot
        End Get
        Set(value As String)
            _LblLinBot = value
        End Set
    End Property

    <DisplayName("Linear Minimum"),
    Description("Straight segments less than this length are labeled with tags instead of labels."),
    Category("Labels")>
    Public Property LblLinMinValue As String
        Get
            Return _LblLinMin
        End Get
        Set(value As String)
            _LblLinMin = value
        End Set
    End Property

    ''' <summary>
    ''' Only the block name is stored; its description requires the block to be in the data folder,
    ''' but that is not checked when set.
    ''' </summary>
    <DisplayName("Linear Block"),
    Description("Block definition to use for linear labels (must reside in the data folder)."),
    Category("Labels")>
    Public Property LblLinBlkValue As String
        Get
            Return _LblLinBlk
        End Get
        Set(value As String)
            _LblLinBlk = value
        End Set
    End Property


    <DisplayName("Include Extended"),
    Description("Included extended parcel information in reports."),
    Category("Parcels")>
    Public Property ParIncExt As Boolean
        Get
            Return _ParIncExt
        End Get
        Set(value As Boolean)
            _ParIncExt = value
        End Set
    End Property

    ''' <summary>
    ''' One string holds a comma-separated list, so "PT,NAME" names two qualifying tags; splitting
    ''' is left to the reader.
    ''' </summary>
    <DisplayName("Attribute Name Tags"),
    Description("Attribute tags qualifying as point names (separate with commas)."),
    Category("Points")>
    Public Property PntAttNamValue As String
        Get
            Return _PntAttNam
        End Get
        Set(value As String)
            _PntAttNam = value
        End Set
    End Property


    <Description("Attribute tags qualifying as point descriptions (separate with commas)."),
    DisplayName("Attribute Desc Tags"),
    Category("Points")>
    Public Property PntAttDesValue As String
        Get
            Return _PntAttDes
        End Get
        Set(value As String)
            _PntAttDes = value
        End Set
    End Property


    <DisplayName("Attribute Elev Tags"),
    Description("Attribute tags qualifying as point elevations (separate with commas)."),
    Category("Points")>
    Public Property PntAttElvValue As String
        Get
            Return _PntAttElv
        End Get
        Set(value As String)
            _PntAttElv = value
        End Set
    End Property

    ''' <summary>
    ''' Integer count of decimal places used for coordinate equality; negative or very large values
    ''' are not rejected here.
    ''' </summary>
    <DisplayName("Decimal Tolerance"),
    Description("The number of decimal place rounding for point coordinates to be considered equal."),
    Category("Points")>
    Public Property PntDecTolValue As Integer
        Get
            Return _PntDecTol
        End Get
        Set(value As Integer)
            _PntDecTol = value
        End Set
    End Property

    <DisplayName("Description Prompts"),
    Description("Prompt for descriptions when creating points (command line tools)."),
    Category("Points")>
    Public Property PntPmtDesValue As Boolean
        Get
            Return _PntPmtDes
        End Get
        Set(value As Boolean)
            _PntPmtDes = value
        End Set
    End Property


    <DisplayName("Elevation Prompts"),
    Description("Prompt for elevations when creating points (command line tools)."),
    Category("Points")>
    Public Property PntPmtElvValue As Boolean
        Get
            Return _PntPmtElv
        End Get
        Set(value As Boolean)
            _PntPmtElv = value
        End Set
    End Property

    ''' <summary>
    ''' PntSymCls supplies the drop-down list for this string. Since that converter marks its list
    ''' exclusive, the grid only offers names of drawing files found in the point folder.
    ''' </summary>
    <TypeConverter(GetType(PntSymCls)),
    DisplayName("Point Symbol"),
    Description("Select the default point block for future placement."),
    Category("Points")>
    Public Property PntSymNamValue As String
        Get
            Return _PntSymNam
        End Get
        Set(value As String)
            _PntSymNam = value
        End Set
    End Property


    <DisplayName("TextSize Update"),
    Description("Resize existing points when the TextSize variable changes."),
    Category("Points")>
    Public Property PntSizUpdValue As Boolean
        Get
            Return _PntSizUpd
        End Get
        Set(value As Boolean)
            _PntSizUpd = value
        End Set
    End Property

    <DisplayName("Text File Format"),
    Description("Default format for point file operations such as read."),
    Category("Points")>
    Public Property PntTxtFmtValue As String
        Get
            Return _PntTxtFmt
        End Get
        Set(value As String)
            _PntTxtFmt = value
        End Set
    End Property

    <DisplayName("Contour Color (Major)"),
    Description("Default color number (1-254) for major contours or major contour layers created."),
    Category("Surface")>
    Public Property SurColMajValue As Integer
        Get
            Return _SurColMaj
        End Get
        Set(value As Integer)
            _SurColMaj = value
        End Set
    End Property

    <DisplayName("Contour Color (Minor)"),
    Description("Default color number (1-254) for minor contours or minor contour layers created."),
    Category("Surface")>
    Public Property SurColMinValue As Integer
        Get
            Return _SurColMin
        End Get
        Set(value As Integer)
            _SurColMin = value
        End Set
    End Property

    <DisplayName("Draw Bounding Corners"),
    Description("When generating surfaces (stored in drawing), generate bounding corner geometry."),
    Category("Surface")>
    Public Property SurDrwBndValue As Boolean
        Get
            Return _SurDrwBnd
        End Get
        Set(value As Boolean)
            _SurDrwBnd = value
        End Set
    End Property

    <DisplayName("Draw TIN Geometry"),
    Description("When generating surfaces (stored in drawing), generate tin triangles geometry."),
    Category("Surface")>
    Public Property SurDrwTinValue As Boolean
        Get
            Return _SurDrwTin
        End Get
        Set(value As Boolean)
            _SurDrwTin = value
        End Set
    End Property

    ''' <summary>
    ''' Integer upper limit on SubDMesh triangles; zero or negative values are stored as given.
    ''' </summary>
    <DisplayName("Draw SubDMesh Maximum"),
    Description("When generating surfaces (stored in drawing), the maximum number of triangles for SubDMesh."),
    Category("Surface")>
    Public Property SurDrwMaxValue As Integer
        Get
            Return _SurDrwMax
        End Get
        Set(value As Integer)
            _SurDrwMax = value
        End Set
    End Property

    <DisplayName("Draw TIN Contours"),
    Description("When generating surfaces (stored in drawing), generate contour geometry."),
    Category("Surface")>
    Public Property SurDrwConValue As Boolean
        Get
            Return _SurDrwCon
        End Get
        Set(value As Boolean)
            _SurDrwCon = value
        End Set
    End Property

    ''' <summary>
    ''' Single, so values such as 0.5 or 2.5 are allowed for the minor interval.
    ''' </summary>
    <DisplayName("Draw Contour Interval"),
    Description("When generating contours, the minor interval to use (major = 5x)."),
    Category("Surface")>
    Public Property SurDrwIntValue As Single
        Get
            Return _SurDrwInt
        End Get
        Set(value As Single)
            _SurDrwInt = value
        End Set
    End Property

    ''' <summary>
    ''' In .NET custom numeric format strings a single quote starts a literal run, so the foot mark
    ''' needs the backslash. With 0.0\' the value 12.34 formats as 12.3'.
    ''' </summary>
    <DisplayName("Spot Elevation Format"),
    Description("Format string for spot elevations (foot mark must be escaped, use example 0.0\' for feet at one decimal place."),
    Category("Surface")>
    Public Property SurSptFmtValue As String
        Get
            Return _SurSptFmt
        End Get
        Set(value As String)
            _SurSptFmt = value
        End Set
    End Property

    ''' <summary>
    ''' TinMthCls limits the grid to the two method names it lists; a value set from code is stored
    ''' even if it is not one of them.
    ''' </summary>
    <DisplayName("Tin Method"),
       Description("Select the default triangulation method to use."),
       TypeConverter(GetType(TinMthCls)),
       Category("Surface")>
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
''' Turns a string property into a grid drop-down whose entries are the drawing files in the point
''' folder, shown without path or extension.
''' </summary>
Public Class PntSymCls
    Inherits StringConverter

    ''' <summary>
    ''' Rebuilt on every call, so files added to or removed from the folder show up the next time
    ''' the list opens. Directory.GetFiles reads only the top level of the folder and throws when
    ''' the path is empty or the folder does not exist. This means MapDefault.GenPntFol must name an
    ''' existing folder before the grid opens the list.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
        Dim values As String()
        values = System.IO.Directory.GetFiles(MapDefault.GenPntFol, "*.dwg")

        ' Each full path is replaced in place by its bare name; for example C:\Pts\Circle.dwg
        ' becomes Circle. That bare name is what gets stored in PntSymNamValue.
        For J = 0 To values.Length - 1
            values(J) = System.IO.Path.GetFileNameWithoutExtension(values(J))
        Next

        Return New StandardValuesCollection(values)
    End Function
    ''' <summary>
    ''' Returning True makes the grid show a drop-down button for the property instead of only a
    ''' text box.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returning True marks the list as the complete set of valid values, so the grid offers a pick
    ''' list rather than free typing.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class
''' <summary>
''' Offers a constant pair of triangulation method names as a drop-down. Editing these literals
''' changes the only values the Tin Method setting can be given from the grid.
''' </summary>
Public Class TinMthCls
    Inherits StringConverter

    Public Overloads Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
        ' A new array is built on each call, so the returned collection never shares state between
        ' grid sessions.
        Dim values() As String = {"Delaunay", "Dwyer"}
        Return New StandardValuesCollection(values)
    End Function
    ''' <summary>
    ''' True tells the grid that standard values exist, which is what makes it show the drop-down.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' True restricts grid entry to the two listed names; other text cannot be chosen there.
    ''' </summary>
    Public Overloads Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class
