' Holds the model editor's display and snapping options: the arc snap angle, which object data is
' labeled, the BC display flags and sizes, the water symbol size, and a nested node label format.
' Most properties are plain getters and setters over private fields, with the defaults set where
' the fields are declared. Only the snap angle and the BC graphics size apply rules of their own.
' NODE_FORMAT keeps its Color and Font values out of XML and exposes string and XmlFont mirror
' properties that convert through SVSXMLHelper on every read and write.
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports SYMENIACryptoRedux
Imports SYMENIA.SYMENIADataTables

Namespace SVSFEModels
<Serializable()>
Public Class SYMENIAModelOptions
    ''' <summary>
    ''' Degree setting in order to loop through all horizontal links in order to match to that azimuth
    ''' </summary>
    Public Property ArcSnapDegreeSetting() As Integer
        Set(value As Integer)
            ' Out-of-range values are not rejected but reset to the default of 5, and Exit
            ' Property skips the store below. For example, 400 or -1 is stored as 5, while 0 and
            ' 360 are kept as given.
            If value < 0 OrElse value > 360 Then _ArcSnapDegreeSetting = 5 : Exit Property
            _ArcSnapDegreeSetting = value
        End Set
        Get
            Return _ArcSnapDegreeSetting
        End Get
    End Property : Private _ArcSnapDegreeSetting As Integer = 5
    ''' <summary>
    ''' Element's format for extended format
    ''' </summary>
    Public Property NodeFormat() As NODE_FORMAT
        Get
            Return _NodeFormat
        End Get
        Set(ByVal value As NODE_FORMAT)
            ' Stores the reference passed in, so the caller and this object share one NODE_FORMAT
            ' instance. Use Clone when an independent copy is needed.
            _NodeFormat = value
        End Set
    End Property : Private _NodeFormat As New NODE_FORMAT
    ''' <summary>
    '''  Object data to be displayed on
    ''' </summary>
    <Serializable()>
    Public Enum OBJECT_DATA_DISPLAY
        ''' <summary>
        ''' TYPE is the first member, so it is the enum's zero value and also the default chosen for
        ''' the backing field.
        ''' </summary>
        TYPE
        LENGTH
        ANGLE
        SLOPE
    End Enum

    ''' <summary>
    '''  Object data to be displayed on
    ''' </summary>
    Public Property ObjectDataDisplay() As SYMENIAModelOptions.OBJECT_DATA_DISPLAY
        Get
            Return _objData
        End Get
        Set(ByVal value As SYMENIAModelOptions.OBJECT_DATA_DISPLAY)
            _objData = value
        End Set
    End Property : Private _objData As SYMENIAModelOptions.OBJECT_DATA_DISPLAY = OBJECT_DATA_DISPLAY.TYPE
    ''' <summary>
    ''' Holder for snap settings during model editing
    ''' </summary>
    Public Property StickyPoint() As Boolean
        Get
            ' Defaults to True, so snapping is on for a newly created options object.
            Return blnStickyPoint
        End Get
        Set(ByVal value As Boolean)
            blnStickyPoint = value
        End Set
    End Property : Private blnStickyPoint As Boolean = True
    Public Property DisplayBC() As Boolean
        Get
            Return blnDisplayBC
        End Get
        Set(ByVal value As Boolean)
            blnDisplayBC = value
        End Set
    End Property : Private blnDisplayBC As Boolean = True
    Public Property BoldBCLines() As Boolean
        Get
            Return blnBoldBCLines
        End Get
        Set(ByVal value As Boolean)
            blnBoldBCLines = value
        End Set
    End Property : Private blnBoldBCLines As Boolean = True
    Public Property DisplayBCAtEndpoints() As Boolean
        Get
            Return blnBCAtEndpoints
        End Get
        Set(ByVal value As Boolean)
            blnBCAtEndpoints = value
        End Set
    End Property : Private blnBCAtEndpoints As Boolean = False
    Public Property DisplayBCSymbolPerSegment() As Boolean
        Get
            Return blnBCSymbolPerSegment
        End Get
        Set(ByVal value As Boolean)
            blnBCSymbolPerSegment = value
        End Set
    End Property : Private blnBCSymbolPerSegment As Boolean = False
    ''' <summary>
    ''' The setter does no range checking, so zero or negative separations are stored as given.
    ''' </summary>
    Public Property BCSymbolSeparation() As Double
        Get
            Return dblSymbolSeparation
        End Get
        Set(ByVal value As Double)
            dblSymbolSeparation = value
        End Set
    End Property : Private dblSymbolSeparation As Double = 10.0
    Public Property BCGraphicsSize() As Integer
        Get
            ' A stored 0 is replaced with 15 on read and written back to the field. The field's
            ' initial 7 is returned until it is set, and setting 0 makes the next read return 15.
            ' Negative values pass through unchanged.
            If intBCSize = 0 Then intBCSize = 15
            Return intBCSize
        End Get
        Set(value As Integer)
            intBCSize = value
        End Set
    End Property : Private intBCSize As Integer = 7
    ''' <summary>
    ''' Symbol size for water features
    ''' </summary>
    Public Property WaterSymbolSize() As Integer
        Get
            ' Unlike BCGraphicsSize, this getter has no fallback, so 0 is returned as stored.
            Return intWaterSymbolSize
        End Get
        Set(value As Integer)
            intWaterSymbolSize = value
        End Set
    End Property : Private intWaterSymbolSize As Integer = 10

    <Serializable()>
    Public Class NODE_FORMAT
        Implements ICloneable
        Public Property ShowDimension() As Boolean
            Get
                Return blnShowDimension
            End Get
            Set(ByVal value As Boolean)
                blnShowDimension = value
            End Set
        End Property : Private blnShowDimension As Boolean = False
        Public Property DimensionBoundingBox() As Boolean
            Get
                Return _DimensionBoundingBox
            End Get
            Set(ByVal value As Boolean)
                _DimensionBoundingBox = value
            End Set
        End Property : Private _DimensionBoundingBox As Boolean = False
        ''' <summary>
        ''' The Color and Font properties are left out of XML. The Xml-prefixed properties below
        ''' carry these values under the element names DimensionFont, DimensionColor and
        ''' DimensionFillColor instead.
        ''' </summary>
        <XmlIgnore>
        Public Property DimensionFillColor() As Color
            Get
                Return _DimensionFillColor
            End Get
            Set(ByVal value As Color)
                _DimensionFillColor = value
            End Set
        End Property : Private _DimensionFillColor As Color = Color.White
        <XmlIgnore>
        Public Property DimensionColor() As Color
            Get
                Return _DimensionColor
            End Get
            Set(ByVal value As Color)
                _DimensionColor = value
            End Set
        End Property : Private _DimensionColor As Color = Color.Black
        <XmlIgnore>
        Public Property DimensionFont() As Font
            Get
                Return _DimensionFont
            End Get
            Set(ByVal value As Font)
                _DimensionFont = value
            End Set
        End Property : Private _DimensionFont As Font = New Drawing.Font("Arial", 8, FontStyle.Italic)

        <XmlElement("DimensionFont")>
        Public Property XmlDimensionFont() As SYMENIAUtilities.SVSXMLHelper.XmlFont
            Get
                ' Builds a new XmlFont from the current font on every read. Assigning this
                ' property replaces DimensionFont with the font rebuilt by DeserializeFont.
                Return SYMENIAUtilities.SVSXMLHelper.SerializeFont(Me.DimensionFont)
            End Get
            Set(ByVal value As SYMENIAUtilities.SVSXMLHelper.XmlFont)
                Me.DimensionFont = SYMENIAUtilities.SVSXMLHelper.DeserializeFont(value)
            End Set
        End Property
        <XmlElement("DimensionColor")>
        Public Property XmlDimensionColor() As String
            Get
                ' Converts the color to a string on each read. On write, the parsed color goes
                ' through the DimensionColor setter, so both views stay in step.
                Return SYMENIAUtilities.SVSXMLHelper.SerializeColor(Me.DimensionColor)
            End Get
            Set(ByVal value As String)
                Me.DimensionColor = SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property
        <XmlElement("DimensionFillColor")>
        Public Property XmlDimensionFillColor() As String
            Get
                Return SYMENIAUtilities.SVSXMLHelper.SerializeColor(Me.DimensionFillColor)
            End Get
            Set(ByVal value As String)
                Me.DimensionFillColor = SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

        ''' <summary>
        ''' Starts from a freshly constructed NODE_FORMAT, then overwrites its backing fields from
        ''' this instance through MemberCopy.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim x As New NODE_FORMAT
            x.MemberCopy(Me)
            Return x
        End Function
        Private Sub MemberCopy(ByVal obj As Object)
            ' The cast throws if obj is not a NODE_FORMAT; Clone only ever passes an instance of
            ' this class.
            Dim Source As NODE_FORMAT = CType(obj, NODE_FORMAT)
            Me.blnShowDimension = Source.blnShowDimension
            ' Builds a separate Font object with the same family, size and style, so disposing or
            ' replacing the source's font leaves the clone's font intact. The two Color fields are
            ' structures, so plain assignment copies them.
            Me._DimensionFont = New Font(Source._DimensionFont, Source._DimensionFont.Style)
            Me._DimensionColor = Source._DimensionColor
            Me._DimensionFillColor = Source._DimensionFillColor
            Me._DimensionBoundingBox = Source._DimensionBoundingBox
        End Sub

    End Class
End Class
End Namespace
