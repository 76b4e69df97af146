' Gathers shared artwork definitions inside CADArtDEF: named integer codes for entity kinds, the
' ART_TEXT structure describing a text item, the ANCHOR_LOCATION enum and a time-stamped 3D point.
' XmlSerializer cannot write the font and colors directly, so those fields are marked XmlIgnore.
' They are exposed instead through proxy properties that convert them with SerializeFont,
' DeserializeFont, SerializeColor and DeserializeColor from SVSXMLHelper.
Imports System.Drawing
Imports Newtonsoft.Json
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities.SVSXMLHelper
Namespace SYMENIAArtWork
<Serializable()> _
Public Class CADArtDEF
    ''' <summary>
    ''' Entity kind codes. The numbering has gaps, so code that checks a kind must compare against
    ''' these constants rather than assume a continuous range.
    ''' </summary>
    Public Const ENT_LINE As Integer = 1
    Public Const ENT_CIRCLE As Integer = 3
    Public Const ENT_SHAPE As Integer = 4
    Public Const ENT_SPLINE As Integer = 6
    Public Const ENT_TEXT As Integer = 7
    Public Const ENT_ARC As Integer = 8
    Public Const ENT_TRACE As Integer = 9
    Public Const ENT_REGION As Integer = 10
    Public Const ENT_BLOCK As Integer = 12
    Public Const ENT_ENDBLK As Integer = 13
    Public Const ENT_INSERT As Integer = 14
    Public Const ENT_ATTDEF As Integer = 15
    Public Const ENT_ATTRIB As Integer = 16
    Public Const ENT_SEQEND As Integer = 17
    Public Const ENT_VERTEX As Integer = 20
    Public Const ENT_LINE3D As Integer = 21
    Public Const ENT_DIMENSION As Integer = 23
    Public Const ENT_VIEWPORT As Integer = 24
    Public Const ENT_SOLID3D As Integer = 25
    Public Const ENT_RAY As Integer = 26
    Public Const ENT_XLINE As Integer = 27
    Public Const ENT_MTEXT As Integer = 28
    Public Const ENT_LEADER As Integer = 29
    Public Const ENT_TOLERANCE As Integer = 30
    Public Const ENT_MLINE As Integer = 31
    Public Const ENT_BODY As Integer = 32
    Public Const ENT_POLYGON As Integer = 33
    ' ----------------------------- Art Text ----------------------------------------------------------------
    <Serializable()>
    Public Structure ART_TEXT
        Public id As Integer                            ' Used to identify this text.
        Public appName As GlobalSettings.SYMENIA_SOFTWARE
        Public layerName As String                       ' Text like contamination, path or os_path.
        ''' <summary>
        ''' XmlElement sets the stored element names apart from the field names: renaming the field
        ''' leaves the XML unchanged, but changing these strings changes what is written and
        ''' expected when reading.
        ''' </summary>
        <XmlElement("caption")>
        Public strText As String
        <XmlElement("Position")>
        Public Point0 As SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_D               ' position on screen
        <XmlElement("Position_World")>
        Public Point_W0 As SIMPLE_3D_POINT_D
        <XmlIgnore>
        Public theFont As Font
        ''' <summary>
        ''' Stands in for theFont in XML: the getter converts the current font for writing, and the
        ''' setter rebuilds theFont from the stored value during deserialization.
        ''' </summary>
        <XmlElement("Font")>
        Public Property XmlFontObject() As XmlFont
            Get
                Return SerializeFont(theFont)
            End Get
            Set(ByVal Value As XmlFont)
                theFont = DeserializeFont(Value)
            End Set
        End Property
#Region "Varibles Defined as in CAD Sytle"
        Public height As Single                            ' Size of the
        Public width As Single                            ' bounding box that limits the size of the text.
        Public border As Boolean                            ' Is the box displayed
        Public isBackColorTransparent As Boolean           ' Default= using transparent brush instead of solid.
        ''' <summary>
        ''' The two Color fields are ignored by XmlSerializer and travel as strings through these
        ''' proxy properties instead.
        ''' </summary>
        <XmlElement("backColor")>
        Public Property XmlBackColorType As String
            Get
                Return SerializeColor(backColor)
            End Get
            Set(ByVal Value As String)
                backColor = DeserializeColor(Value)
            End Set
        End Property
        <XmlElement("fontColor")>
        Public Property XmlFontColorType As String
            Get
                Return SerializeColor(fontColor)
            End Get
            Set(ByVal Value As String)
                fontColor = DeserializeColor(Value)
            End Set
        End Property
        <XmlIgnore>
        Public backColor As Color
        <XmlIgnore>
        Public fontColor As Color
        ''' <summary>
        ''' Fields from here through justification are XmlIgnore, so they are not written and come
        ''' back with their default values after loading.
        ''' </summary>
        <XmlIgnore>
        Public rotationAngle As Single
        <XmlIgnore>
        Public widthFactor As Single
        <XmlIgnore>
        Public oblique As Single
        <XmlIgnore>
        Public generationFlag As Char
        <XmlIgnore>
        Public justification As Short
#End Region
        ''' <summary>
        ''' Not marked XmlIgnore, so this field and fileName are written and read with the rest of
        ''' the text.
        ''' </summary>
        Public firstTime As Boolean                        ' To tell the display routine to check for overlaps
        Public fileName As String                          ' In the case this came from an import.
    End Structure

    ''' <summary>
    ''' Members take the implicit values 0 to 9, listed as bottom row, middle row and top row, each
    ''' from left to right, then AUTO; inserting a member in the middle shifts the value of every
    ''' member after it.
    ''' </summary>
    <Serializable>
    Public Enum ANCHOR_LOCATION
        BOTTOM_LEFT
        BOTTOM_MIDDLE
        BOTTOM_RIGHT
        MIDDLE_LEFT
        CENTER
        MIDDLE_RIGHT
        TOP_LEFT
        TOP_MIDDLE
        TOP_RIGHT
        AUTO
    End Enum
    ''' <summary>
    ''' Time and coordinates are written as XML attributes; SELECTED is left out and reads back as
    ''' False.
    ''' </summary>
    <Serializable>
    Public Structure POINT_3D_Time
        <XmlAttribute("time")>
        Public time As Double
        <XmlAttribute("x")>
        Public x As Double
        <XmlAttribute("y")>
        Public y As Double
        <XmlAttribute("z")>
        Public z As Double
        <XmlIgnore>
        Public SELECTED As Boolean
    End Structure

End Class
End Namespace
