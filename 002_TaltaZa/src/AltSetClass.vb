' Holds the user-editable drawing options: which sides get coordinate labels, whether top and
' bottom labels rotate, the geometry color, tic marks versus lines and their size, the label text
' size, and the target layer and its lock. Each option is a backing field behind a property with
' no checks, so a value that is set is returned unchanged. The System.ComponentModel attributes
' put every property under "Settings" and give the caption and help text a property grid shows, so
' the displayed name can differ from the short property name.
Imports System.Data.OleDb
Imports System.ComponentModel

''' <summary>
''' There is no constructor, so until values are assigned the Booleans start False, the numbers
''' start 0 and LayNam starts Nothing.
''' </summary>
Class AltSetClass
    Private _CrdLft As Boolean
    <Category("Settings"), Description("Label Coordinates on Left Side."), DisplayName("Coordinates Left")>
    Public Property CrdLft() As Boolean
        Get
            Return _CrdLft
        End Get
        Set(ByVal Value As Boolean)
            _CrdLft = Value
        End Set
    End Property
    Private _CrdRgt As Boolean
    <Category("Settings"), Description("Label Coordinates on Right Side."), DisplayName("Coordinates Right")>
    Public Property CrdRgt() As Boolean
        Get
            Return _CrdRgt
        End Get
        Set(ByVal Value As Boolean)
            _CrdRgt = Value
        End Set
    End Property
    Private _CrdTop As Boolean
    <Category("Settings"), Description("Label Coordinates on Top Side."), DisplayName("Coordinates Top")>
    Public Property CrdTop() As Boolean
        Get
            Return _CrdTop
        End Get
        Set(ByVal Value As Boolean)
            _CrdTop = Value
        End Set
    End Property
    Private _CrdBot As Boolean
    <Category("Settings"), Description("Label Coordinates on Bottom Side."), DisplayName("Coordinates Bottom")>
    Public Property CrdBot() As Boolean
        Get
            Return _CrdBot
        End Get
        Set(ByVal Value As Boolean)
            _CrdBot = Value
        End Set
    End Property
    ''' <summary>
    ''' The backing field for CrdRot is named _CorRot, so look for that name when tracing where the
    ''' value is stored.
    ''' </summary>
    Private _CorRot As Boolean
    <Category("Settings"), Description("Rotate Labels on Top/Bottom."), DisplayName("Coordinates Rotate")>
    Public Property CrdRot() As Boolean
        Get
            Return _CorRot
        End Get
        Set(ByVal Value As Boolean)
            _CorRot = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter takes any Integer; 0 and 256 are special only by the description text, and no
    ''' range is enforced here.
    ''' </summary>
    Private _DrwCol As Integer
    <Category("Settings"), Description("Draw Color Number (0=ByBlock, 256=ByLayer)."), DisplayName("Draw Geometry Color")>
    Public Property DrwCol() As Integer
        Get
            Return _DrwCol
        End Get
        Set(ByVal Value As Integer)
            _DrwCol = Value
        End Set
    End Property
    Private _DrwTic As Boolean
    <Category("Settings"), Description("Draw Tic Marks (Instead of Lines)."), DisplayName("Draw Tic Marks")>
    Public Property DrwTic() As Boolean
        Get
            Return _DrwTic
        End Get
        Set(ByVal Value As Boolean)
            _DrwTic = Value
        End Set
    End Property
    ''' <summary>
    ''' Like TxtSiz below, this accepts zero or negative sizes without complaint.
    ''' </summary>
    Private _TicSiz As Double
    <Category("Settings"), Description("Tic Leg Size."), DisplayName("Draw Tic Size")>
    Public Property TicSiz() As Double
        Get
            Return _TicSiz
        End Get
        Set(ByVal Value As Double)
            _TicSiz = Value
        End Set
    End Property
    Private _TxtSiz As Double
    <Category("Settings"), Description("Label Text Size."), DisplayName("Label Text Size")>
    Public Property TxtSiz() As Double
        Get
            Return _TxtSiz
        End Get
        Set(ByVal Value As Double)
            _TxtSiz = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads return Nothing until a name is assigned.
    ''' </summary>
    Private _LayNam As String
    <Category("Settings"), Description("Layer for Geometry."), DisplayName("Draw Layer Name")>
    Public Property LayNam() As String
        Get
            Return _LayNam
        End Get
        Set(ByVal Value As String)
            _LayNam = Value
        End Set
    End Property
    Private _LayLok As Boolean
    <Category("Settings"), Description("Lock Layer to Protect."), DisplayName("Draw Layer Lock")>
    Public Property LayLok() As Boolean
        Get
            Return _LayLok
        End Get
        Set(ByVal Value As Boolean)
            _LayLok = Value
        End Set
    End Property
End Class
