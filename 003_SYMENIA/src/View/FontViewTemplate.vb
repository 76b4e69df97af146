' Stores a keyed, named font style on top of TemplateBase: a font, a text color, a back color and
' a border flag. Edits are tracked through MarkAsNeedingSaving. Constructors and MemberCopy build
' a fresh Font from the source, while the Font setter stores the reference it is given. XML
' serialization skips the Font and Color properties and writes the XMLFont, XMLFontColor and
' XMLBackColor forms through Utilities.Conversion instead. HasDefaultSettings and
' ApplyDefaultSettings test and restore the Arial 7, black-on-white, no-border defaults. The
' equality operators compare the base fields first and then the style fields.
Imports System.Drawing
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Utilities

Namespace View
<Serializable()>
Public Class FontViewTemplate
    Inherits TemplateBase

    Public Sub New()
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal fontKey As Integer)
        MyBase.New(product, fontKey)
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal fontKey As Integer, ByVal name As String)
        MyBase.New(product, fontKey, name)
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal fontKey As Integer, ByVal font As Drawing.Font)
        MyBase.New(product, fontKey)
        ' New Font(font, style) creates a separate Font object with the same family, size and
        ' style, so disposing the caller's font does not affect this template.
        _font = New Drawing.Font(font, font.Style) 'This sets the base style of new to the original font used
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal fontKey As Integer, ByVal name As String, ByVal font As Drawing.Font)
        MyBase.New(product, fontKey, name)
        _font = New Drawing.Font(font, font.Style)
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal fontKey As Integer, ByVal font As Drawing.Font, ByVal fontColor As Drawing.Color, ByVal backColor As Drawing.Color)
        MyBase.New(product, fontKey)
        _font = New Drawing.Font(font, font.Style)
        _fontColor = fontColor
        _backColor = backColor
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal fontKey As Integer, ByVal name As String, ByVal font As Drawing.Font, ByVal fontColor As Color, ByVal backColor As Color)
        MyBase.New(product, fontKey, name)
        _font = New Drawing.Font(font, font.Style)
        _fontColor = fontColor
        _backColor = backColor
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal fontKey As Integer, ByVal font As Drawing.Font, ByVal fontColor As Drawing.Color, ByVal backColor As Drawing.Color, ByVal border As Boolean)
        MyBase.New(product, fontKey)
        _font = New Drawing.Font(font, font.Style)
        _fontColor = fontColor
        _backColor = backColor
        _border = border
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal fontKey As Integer, ByVal name As String, ByVal font As Drawing.Font, ByVal fontColor As Drawing.Color, ByVal backColor As Drawing.Color, ByVal border As Boolean)
        MyBase.New(product, fontKey, name)
        _font = New Drawing.Font(font, font.Style)
        _fontColor = fontColor
        _backColor = backColor
        _border = border
    End Sub

    ''' <summary>
    ''' Base and style fields are copied through MemberCopy. The overloads below then replace Key
    ''' and, where given, Name after the copy.
    ''' </summary>
    Public Sub New(ByVal t As FontViewTemplate)
        MemberCopy(t)
    End Sub

    Public Sub New(ByVal fontKey As Integer, ByVal t As FontViewTemplate)
        MemberCopy(t)
        Key = fontKey
    End Sub

    Public Sub New(ByVal fontKey As Integer, ByVal name As String, ByVal t As FontViewTemplate)
        MemberCopy(t)
        Key = fontKey
        Me.Name = name
    End Sub

    Private Const DEFAULT_FONT_NAME As String = "Arial"
    Private Const DEFAULT_FONT_SIZE As Integer = 7
    ''' <summary>
    ''' Color cannot be a Const, so these defaults are fields. They are declared above _fontColor
    ''' and _backColor because field initializers run in textual order.
    ''' </summary>
    Private DEFAULT_FONT_COLOR As Color = Color.Black
    Private DEFAULT_BACK_COLOR As Color = Color.White
    Private Const DEFAULT_BORDER As Boolean = False

    ''' <summary>
    ''' These initializers run before each constructor body, so constructors that take a font
    ''' replace this default Font.
    ''' </summary>
    Private _font As New Drawing.Font(DEFAULT_FONT_NAME, DEFAULT_FONT_SIZE)
    Private _fontColor As Color = DEFAULT_FONT_COLOR
    Private _backColor As Color = DEFAULT_BACK_COLOR
    Private _border As Boolean = DEFAULT_BORDER

    ''' <summary>
    ''' Border is not part of the text, and Font.ToString supplies the font description.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("""{0}"" {1}, {2} {3} {4}",
                             Name,
                             Key,
                             _font.ToString,
                             _fontColor,
                             _backColor)
    End Function

    <Xml.Serialization.XmlIgnore()> Public Property Font() As System.Drawing.Font
        Get
            Return _font
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' Unlike the constructors, this setter keeps the given reference. It also marks the
            ' template as changed even when the value is the same.
            _font = value
            MarkAsNeedingSaving()
        End Set
    End Property
    ''' <summary>
    ''' This is the serialized form of _font. Deserialization goes through this setter, so loading
    ''' also calls MarkAsNeedingSaving.
    ''' </summary>
    <Xml.Serialization.XmlElement("Font")> Public Property XMLFont() As Utilities.Conversion.XMLFont
        Get
            Return Utilities.Conversion.FontToXMLFont(_font)
        End Get
        Set(ByVal x As Utilities.Conversion.XMLFont)
            _font = Utilities.Conversion.XMLFontToFont(x)
            MarkAsNeedingSaving()
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> Public Property FontColor() As Drawing.Color
        Get
            Return _fontColor
        End Get
        Set(ByVal value As Drawing.Color)
            _fontColor = value
            MarkAsNeedingSaving()
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("FontColor")> Public Property XMLFontColor() As String
        Get
            Return Utilities.Conversion.ColorToString(_fontColor)
        End Get
        Set(ByVal value As String)
            _fontColor = Utilities.Conversion.StringToColor(value)
            MarkAsNeedingSaving()
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> Public Property BackColor() As Drawing.Color
        Get
            Return _backColor
        End Get
        Set(ByVal value As Drawing.Color)
            _backColor = value
            MarkAsNeedingSaving()
        End Set
    End Property
    <System.Xml.Serialization.XmlElement("BackColor")> Public Property XMLBackColor() As String
        Get
            Return Utilities.Conversion.ColorToString(_backColor)
        End Get
        Set(ByVal value As String)
            _backColor = Utilities.Conversion.StringToColor(value)
            MarkAsNeedingSaving()
        End Set
    End Property

    Public Property Border() As Boolean
        Get
            Return _border
        End Get
        Set(ByVal value As Boolean)
            ' Only Border skips MarkAsNeedingSaving when the value is unchanged.
            If _border = value Then Exit Property

            _border = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Public Function HasDefaultSettings() As Boolean
        ' Size is a Single compared with 7. Color equality also checks known-color identity, so a
        ' black built from ARGB values does not match Color.Black.
        Return _font.Name = DEFAULT_FONT_NAME AndAlso
            _font.Size = DEFAULT_FONT_SIZE AndAlso
            _font.Style = FontStyle.Regular AndAlso
            _fontColor = DEFAULT_FONT_COLOR AndAlso
            _backColor = DEFAULT_BACK_COLOR AndAlso
            Not _border
    End Function

    ''' <summary>
    ''' Like the property setters, this calls MarkAsNeedingSaving.
    ''' </summary>
    Public Sub ApplyDefaultSettings()
        ' Font(name, size) measures the size in points, which matches the default field
        ' initializer.
        _font = New Drawing.Font(DEFAULT_FONT_NAME, DEFAULT_FONT_SIZE)
        _fontColor = DEFAULT_FONT_COLOR
        _backColor = DEFAULT_BACK_COLOR
        _border = DEFAULT_BORDER
        MarkAsNeedingSaving()
    End Sub

    Public Shared Operator =(ByVal l As FontViewTemplate, ByVal r As FontViewTemplate) As Boolean
        ' The TemplateBase comparison runs first. The font is then matched by family, size and
        ' style rather than by Font reference, so two separate Font objects with equal settings
        ' compare equal.
        If DirectCast(l, TemplateBase) <> DirectCast(r, TemplateBase) Then Return False

        If Not l._font.FontFamily.Equals(r._font.FontFamily) Then Return False
        If l._font.Size <> r._font.Size Then Return False
        If l._font.Style <> r._font.Style Then Return False
        If l._fontColor <> r._fontColor Then Return False
        If l._backColor <> r._backColor Then Return False
        If l._border <> r._border Then Return False

        Return True
    End Operator
    Public Shared Operator <>(ByVal val1 As FontViewTemplate, ByVal val2 As FontViewTemplate) As Boolean
        Return Not (val1 = val2)
    End Operator

    Public Overrides Sub MemberCopy(ByVal obj As Object)
        ' Copying from itself returns at once. obj must be a FontViewTemplate, or the DirectCast
        ' fails after the base copy has already run.
        If Object.ReferenceEquals(Me, obj) Then Exit Sub

        MyBase.MemberCopy(obj)

        Dim t As FontViewTemplate
        t = DirectCast(obj, FontViewTemplate)

        ' A new Font is built from the source's font so that the two templates do not share one
        ' Font instance.
        _font = New Drawing.Font(t._font, t._font.Style)
        _fontColor = t._fontColor
        _backColor = t._backColor
        _border = t._border
    End Sub

    ''' <summary>
    ''' The body is empty here, so calling it on a FontViewTemplate does nothing.
    ''' </summary>
    Public Overridable Sub Validate()
    End Sub

End Class
End Namespace
