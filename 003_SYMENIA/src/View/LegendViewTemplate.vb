' Holds the layout and styling settings for a legend box as a TemplateBase-derived template:
' per-side padding, title spacing and indent, line spacing, border and background colors, opacity,
' the keys of the title and text font templates, and limits on which legend items are listed.
' Instances come from the constructor overloads, from MemberCopy, or from XML serialization. For
' XML, the four paddings and the two title values each travel as one space-separated string, and
' colors go through ColorToString and StringToColor. Setters report edits through
' MarkAsNeedingSaving. After import, FixInvalidKeyReferences repoints font keys that are missing
' from a font template list, and a companion comparer orders templates by Key.
Imports SYMENIA.CalroTec.Utilities.Conversion

Namespace View

    <Serializable()>
    Public Class LegendViewTemplate
        Inherits TemplateBase

        ''' <summary>
        ''' These defaults apply whenever a constructor or the XML input leaves a side unset, for
        ''' example the parameterless constructor.
        ''' </summary>
        Private _paddingLeft As Integer = 7
        Private _paddingTop As Integer = 5
        Private _paddingRight As Integer = 7
        Private _paddingBottom As Integer = 5
        Private _titleSpacing As Integer = 5
        Private _titleIndent As Integer = 0
        Private _lineSpacing As Integer = 7
        Private _showBorder As Boolean = True
        Private _borderColor As Color = Color.DarkGray
        Private _backColor As Color = Color.White
        ''' <summary>
        ''' Opacity of the legend; the Byte type limits it to 0–255, and the default of 255 is the
        ''' top of that range.
        ''' </summary>
        Private _alpha As Byte = 255
        ''' <summary>
        ''' Each of these two fields holds the Key of a FontViewTemplate; FixInvalidKeyReferences
        ''' checks both against a FontViewTemplateList.
        ''' </summary>
        Private _titleFontKey As Integer = 184
        Private _textFontKey As Integer = 183
        Private _maxItems As Integer = 20 'legend items to show for a layer (bigger get blended)
        Private _firstItem As Integer = 1 'allows starting at a certain value in the sorted list of present legend items
        Private _showAllLegendItems As Boolean = True
        Private _showWaterParameters As Boolean = True


        ''' <summary>
        ''' XmlSerializer needs a parameterless constructor to build the object before it applies
        ''' the serialized properties; all fields keep their declared defaults.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, legendKey As Integer)
            MyBase.New(product, legendKey)
        End Sub

        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, legendKey As Integer, name As String)
            MyBase.New(product, legendKey, name)
        End Sub

        ''' <summary>
        ''' A single padding value is applied to all four sides.
        ''' </summary>
        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal legendKey As Integer, ByVal name As String, ByVal padding As Integer)
            MyBase.New(product, legendKey, name)
            _paddingLeft = padding
            _paddingTop = padding
            _paddingRight = padding
            _paddingBottom = padding
        End Sub

        ''' <summary>
        ''' The first padding argument sets top and bottom, and the second sets right and left, for
        ''' example (…, 4, 10) gives top = bottom = 4 and left = right = 10.
        ''' </summary>
        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal legendKey As Integer, ByVal name As String, ByVal paddingTopBottom As Integer, ByVal paddingRightLeft As Integer)
            MyBase.New(product, legendKey, name)
            _paddingLeft = paddingRightLeft
            _paddingTop = paddingTopBottom
            _paddingRight = paddingRightLeft
            _paddingBottom = paddingTopBottom
        End Sub

        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal legendKey As Integer, ByVal name As String, ByVal padding As Integer, ByVal borderColor As Color, ByVal backColor As Color, ByVal titleFontKey As Integer, ByVal textFontKey As Integer)
            MyBase.New(product, legendKey, name)
            _paddingLeft = padding
            _paddingTop = padding
            _paddingRight = padding
            _paddingBottom = padding
            _borderColor = borderColor
            _backColor = backColor
            _titleFontKey = titleFontKey
            _textFontKey = textFontKey
        End Sub

        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal legendKey As Integer, ByVal name As String, ByVal paddingTopBottom As Integer, ByVal paddingRightLeft As Integer, ByVal borderColor As Color, ByVal backColor As Color, ByVal titleFontKey As Integer, ByVal textFontKey As Integer)
            MyBase.New(product, legendKey, name)
            _paddingLeft = paddingRightLeft
            _paddingTop = paddingTopBottom
            _paddingRight = paddingRightLeft
            _paddingBottom = paddingTopBottom
            _borderColor = borderColor
            _backColor = backColor
            _titleFontKey = titleFontKey
            _textFontKey = textFontKey
        End Sub

        ''' <summary>
        ''' Like the uniform-padding overload with colors and fonts, but it also sets whether the
        ''' border is drawn and the alpha.
        ''' </summary>
        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal legendKey As Integer, ByVal name As String, ByVal padding As Integer, ByVal showBorder As Boolean, ByVal alpha As Byte, ByVal borderColor As Color, ByVal backColor As Color, ByVal titleFontKey As Integer, ByVal textFontKey As Integer)
            MyBase.New(product, legendKey, name)
            _paddingLeft = padding
            _paddingTop = padding
            _paddingRight = padding
            _paddingBottom = padding
            _showBorder = showBorder
            _alpha = alpha
            _borderColor = borderColor
            _backColor = backColor
            _titleFontKey = titleFontKey
            _textFontKey = textFontKey
        End Sub

        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal legendKey As Integer, ByVal name As String, ByVal paddingTopBottom As Integer, ByVal paddingRightLeft As Integer, ByVal showBorder As Boolean, ByVal alpha As Byte, ByVal borderColor As Color, ByVal backColor As Color, ByVal titleFontKey As Integer, ByVal textFontKey As Integer)
            MyBase.New(product, legendKey, name)
            _paddingLeft = paddingRightLeft
            _paddingTop = paddingTopBottom
            _paddingRight = paddingRightLeft
            _paddingBottom = paddingTopBottom
            _showBorder = showBorder
            _alpha = alpha
            _borderColor = borderColor
            _backColor = backColor
            _titleFontKey = titleFontKey
            _textFontKey = textFontKey
        End Sub


        ''' <summary>
        ''' This is a copy constructor: every field, including the base members handled by
        ''' MemberCopy, comes from t.
        ''' </summary>
        Public Sub New(ByVal t As LegendViewTemplate)
            MemberCopy(t)
        End Sub

        ''' <summary>
        ''' Key is assigned after MemberCopy, so the given key is the one kept, whatever the copy
        ''' wrote.
        ''' </summary>
        Public Sub New(legendKey As Integer, ByVal t As LegendViewTemplate)
            MemberCopy(t)
            Key = legendKey
        End Sub
        ''' <summary>
        ''' Key and Name are set after the copy so that they win over the values taken from t.
        ''' </summary>
        Public Sub New(legendKey As Integer, name As String, ByVal t As LegendViewTemplate)
            MyBase.New()
            MemberCopy(t)
            Key = legendKey
            Me.Name = name
        End Sub


        Public Overrides Function ToString() As String
            ' Produces the quoted name, the key, then the title and text font keys; for example
            ' Name "Main", Key 3 and the default fonts give "Main" 3, 184 183 with the name in
            ' double quotes.
            Return $"""{Name}"" {Key}, {_titleFontKey.ToString()} {_textFontKey.ToString()}"
        End Function

        ''' <summary>
        ''' The four side properties are excluded from XML because all four are written and read
        ''' together through XMLPadding.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore>
        Public Property PaddingLeft As Integer
            Get
                Return _paddingLeft
            End Get
            Set(value As Integer)
                ' The save flag is raised only when the value actually changes, so assigning the
                ' same number leaves the template clean.
                If (_paddingLeft <> value) Then
                    _paddingLeft = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore>
        Public Property PaddingTop As Integer
            Get
                Return _paddingTop
            End Get
            Set(value As Integer)
                If (_paddingTop <> value) Then
                    _paddingTop = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore>
        Public Property PaddingRight As Integer
            Get
                Return _paddingRight
            End Get
            Set(value As Integer)
                If (_paddingRight <> value) Then
                    _paddingRight = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore>
        Public Property PaddingBottom As Integer
            Get
                Return _paddingBottom
            End Get
            Set(value As Integer)
                If (_paddingBottom <> value) Then
                    _paddingBottom = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("Padding")>
        Public Property XMLPadding As String
            Get
                ' The serialized order is top, right, bottom, left; the defaults give "5 7 5 7".
                Return $"{_paddingTop:D} {_paddingRight:D} {_paddingBottom:D} {_paddingLeft:D}"
            End Get
            Set(value As String)
                ' The string is split on single spaces only, so two spaces in a row produce an
                ' empty entry, and parsing that entry fails.
                Dim values() As String = value.Split(" "c)
                Select Case values.Length
                    Case 1
                        ' One value sets all four sides, for example "6" gives 6 everywhere; if
                        ' parsing fails, TryParse writes 0 to the top padding only and the other
                        ' sides keep their old values.
                        If Integer.TryParse(values(0), _paddingTop) Then
                            _paddingRight = _paddingTop
                            _paddingBottom = _paddingTop
                            _paddingLeft = _paddingTop
                        End If
                    Case 2
                        ' Two values mean top/bottom and then right/left, for example "3 8" gives
                        ' top = bottom = 3 and right = left = 8.
                        If Integer.TryParse(values(0), _paddingTop) Then
                            _paddingBottom = _paddingTop
                        End If
                        If Integer.TryParse(values(1), _paddingRight) Then
                            _paddingLeft = _paddingRight
                        End If
                    ' Three values mean top, then right/left, then bottom, for example "1 2 3"
                    ' gives top 1, right = left 2 and bottom 3; each unparsable entry becomes 0
                    ' for the side it targets.
                    Case 3
                        Integer.TryParse(values(0), _paddingTop)
                        If Integer.TryParse(values(1), _paddingRight) Then
                            _paddingLeft = _paddingRight
                        End If
                        Integer.TryParse(values(2), _paddingBottom)
                    Case 0
                    ' Four or more values are read positionally as top, right, bottom and left,
                    ' and anything after the fourth is ignored.
                    Case Else
                        If values.Length > 0 Then
                            Integer.TryParse(values(0), _paddingTop)
                        End If
                        If values.Length > 1 Then
                            Integer.TryParse(values(1), _paddingRight)
                        End If
                        If values.Length > 2 Then
                            Integer.TryParse(values(2), _paddingBottom)
                        End If
                        If values.Length > 3 Then
                            Integer.TryParse(values(3), _paddingLeft)
                        End If
                End Select
                ' Unlike the typed setters, this marks the template as needing saving even when
                ' the parsed values equal the old ones.
                MarkAsNeedingSaving()
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore>
        Public Property TitleSpacing As Integer
            Get
                Return _titleSpacing
            End Get
            Set(value As Integer)
                If (_titleSpacing <> value) Then
                    _titleSpacing = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnore>
        Public Property TitleIndent As Integer
            Get
                Return _titleIndent
            End Get
            Set(value As Integer)
                If (_titleIndent <> value) Then
                    _titleIndent = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Serialized as "spacing indent", for example "5 0" with the defaults.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("TitlePadding")>
        Public Property XMLTitlePadding As String
            Get
                Return $"{_titleSpacing:D} {_titleIndent:D}"
            End Get
            Set(value As String)
                ' Each value that is present is parsed on its own, so "9" updates only the spacing
                ' and keeps the indent; an unparsable entry becomes 0.
                Dim values() As String = value.Split(" "c)
                If values.Length > 0 Then
                    Integer.TryParse(values(0), _titleSpacing)
                End If
                If values.Length > 1 Then
                    Integer.TryParse(values(1), _titleIndent)
                End If
                MarkAsNeedingSaving()
            End Set
        End Property


        ''' <summary>
        ''' This property has no XmlIgnore and no XML string counterpart, so XmlSerializer writes it
        ''' directly as a public property, as it does for the other plain properties below.
        ''' </summary>
        Public Property LineSpacing As Integer
            Get
                Return _lineSpacing
            End Get
            Set(value As Integer)
                If (_lineSpacing <> value) Then
                    _lineSpacing = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property ShowBorder As Boolean
            Get
                Return _showBorder
            End Get
            Set(value As Boolean)
                If (_showBorder <> value) Then
                    _showBorder = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Color is excluded from XML and persisted through XMLBorderColor as a string.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore>
        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(value As Color)
                ' The color setters mark the template on every assignment, with no check for an
                ' unchanged value.
                _borderColor = value
                MarkAsNeedingSaving()
            End Set
        End Property
        <System.Xml.Serialization.XmlElement("BorderColor")>
        Public Property XMLBorderColor As String
            Get
                Return ColorToString(_borderColor)
            End Get
            Set(value As String)
                ' Whatever StringToColor returns for the stored text becomes the border color.
                _borderColor = StringToColor(value)
                MarkAsNeedingSaving()
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore>
        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' The background color is persisted as a string in the same way as the border color.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("BackColor")>
        Public Property XMLBackColor As String
            Get
                Return ColorToString(_backColor)
            End Get
            Set(value As String)
                _backColor = StringToColor(value)
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Byte assignment from wider numeric values is range-checked by the language, so values
        ''' outside 0–255 cannot be stored.
        ''' </summary>
        Public Property Alpha As Byte
            Get
                Return _alpha
            End Get
            Set(value As Byte)
                If (_alpha <> value) Then
                    _alpha = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Set this to the Key of an existing font template; FixInvalidKeyReferences replaces keys
        ''' that are not found.
        ''' </summary>
        Public Property TitleFontKey As Integer
            Get
                Return _titleFontKey
            End Get
            Set(value As Integer)
                If _titleFontKey <> value Then
                    _titleFontKey = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property TextFontKey As Integer
            Get
                Return _textFontKey
            End Get
            Set(value As Integer)
                If _textFontKey <> value Then
                    _textFontKey = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property ShowAllLegendItems As Boolean
            Get
                Return _showAllLegendItems
            End Get
            Set(value As Boolean)
                If (_showAllLegendItems <> value) Then
                    _showAllLegendItems = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property ShowWaterParameters As Boolean
            Get
                Return _showWaterParameters
            End Get
            Set(value As Boolean)
                If (_showWaterParameters <> value) Then
                    _showWaterParameters = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property MaxItems As Integer
            Get
                Return _maxItems
            End Get
            Set(value As Integer)
                If _maxItems <> value Then
                    _maxItems = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The default is 1, and it selects where to begin within the sorted list of present legend
        ''' items.
        ''' </summary>
        Public Property FirstItem As Integer
            Get
                Return _firstItem
            End Get
            Set(value As Integer)
                If _firstItem <> value Then
                    _firstItem = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property DefaultMaxItems As Integer
            Get
                Return _firstItem
            End Get
            Set(value As Integer)
                If _firstItem <> value Then
                    _firstItem = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Compares by value: the base part is compared first through the TemplateBase operator,
        ''' then every field of this class, and the first difference returns False.
        ''' </summary>
        Public Shared Operator =(ByVal l As LegendViewTemplate, ByVal r As LegendViewTemplate) As Boolean
            If CType(l, TemplateBase) <> CType(r, TemplateBase) Then
                Return False
            End If
            If l._paddingLeft <> r._paddingLeft Then
                Return False
            End If
            If l._paddingTop <> r._paddingTop Then
                Return False
            End If
            If l._paddingRight <> r._paddingRight Then
                Return False
            End If
            If l._paddingBottom <> r._paddingBottom Then
                Return False
            End If
            If l._titleSpacing <> r._titleSpacing Then
                Return False
            End If
            If l._titleIndent <> r._titleIndent Then
                Return False
            End If
            If l._lineSpacing <> r._lineSpacing Then
                Return False
            End If
            If l._alpha <> r._alpha Then
                Return False
            End If
            If l._showBorder <> r._showBorder Then
                Return False
            End If
            ' Color equality compares the full Color structure, not only its ARGB value.
            If l._borderColor <> r._borderColor Then
                Return False
            End If
            If l._backColor <> r._backColor Then
                Return False
            End If
            If l._titleFontKey <> r._titleFontKey Then
                Return False
            End If
            If l._textFontKey <> r._textFontKey Then
                Return False
            End If
            If l._maxItems <> r._maxItems Then
                Return False
            End If
            If l._firstItem <> r._firstItem Then
                Return False
            End If
            If l._showAllLegendItems <> r._showAllLegendItems Then
                Return False
            End If
            If l._showWaterParameters <> r._showWaterParameters Then
                Return False
            End If
            Return True
        End Operator
        ''' <summary>
        ''' Defined as the exact negation of =, so the two operators always agree.
        ''' </summary>
        Public Shared Operator <>(ByVal val1 As LegendViewTemplate, ByVal val2 As LegendViewTemplate) As Boolean
            Return Not (val1 = val2)
        End Operator

        ''' <summary>
        ''' Copies all members from the object param. ("Copy Constructor")
        ''' </summary>
        ''' <param name="obj">the object to copy from</param>
        ''' <remarks>ReadOnly members will not be changed</remarks>
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            ' Copying an object onto itself is skipped.
            If Not Object.ReferenceEquals(Me, obj) Then
                'protect again infinite recursion for calling superclasses
                MyBase.MemberCopy(obj)

                ' A non-LegendViewTemplate argument makes this cast throw, after the base members
                ' have already been copied.
                Dim l As LegendViewTemplate = CType(obj, LegendViewTemplate)
                _paddingLeft = l._paddingLeft
                _paddingTop = l._paddingTop
                _paddingRight = l._paddingRight
                _paddingBottom = l._paddingBottom
                _titleSpacing = l._titleSpacing
                _titleIndent = l._titleIndent
                _lineSpacing = l._lineSpacing
                _alpha = l._alpha
                _showBorder = l._showBorder
                _borderColor = l._borderColor
                _backColor = l._backColor
                _titleFontKey = l._titleFontKey
                _textFontKey = l._textFontKey
                _maxItems = l._maxItems
                _firstItem = l._firstItem
                _showAllLegendItems = l._showAllLegendItems
                _showWaterParameters = l._showWaterParameters
            End If
        End Sub

        ''' <summary>
        ''' if imported keys are wrong, try to fix them
        ''' </summary>
        Public Sub FixInvalidKeyReferences(allFontViewTemplates As FontViewTemplateList, defaultTemplate As LegendViewTemplate)
            ' For each font key, the fallback order is: keep the key if the list knows it, else
            ' take the default template's key (or the fixed key when no default is given), else
            ' take the key of the list's first entry.
            If Not allFontViewTemplates.ExistsByKey(_titleFontKey) Then
                If defaultTemplate Is Nothing Then
                    _titleFontKey = 184
                Else
                    _titleFontKey = defaultTemplate.TitleFontKey
                End If
                If Not allFontViewTemplates.ExistsByKey(_titleFontKey) Then
                    ' This step needs at least one font template in the list, since Item(0) on an
                    ' empty list throws; it also assumes FontViewTemplateList is a List(Of
                    ' FontViewTemplate), or the cast fails.
                    _titleFontKey = CType(allFontViewTemplates, List(Of FontViewTemplate)).Item(0).Key
                End If
            End If
            ' The text font key is repaired independently of the title key, using the same
            ' fallback order.
            If Not allFontViewTemplates.ExistsByKey(_textFontKey) Then
                If defaultTemplate Is Nothing Then
                    _textFontKey = 183
                Else
                    _textFontKey = defaultTemplate.TextFontKey
                End If
                If Not allFontViewTemplates.ExistsByKey(_textFontKey) Then
                    _textFontKey = CType(allFontViewTemplates, List(Of FontViewTemplate)).Item(0).Key
                End If
            End If
        End Sub


        ''' <summary>
        ''' This does nothing here, and subclasses may override it to add their own checks.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub

    End Class

    ''' <summary>
    ''' Sorts legend templates by ascending Key for both the non-generic and the generic sorting
    ''' APIs.
    ''' </summary>
    Public Class LegendViewTemplateByKeyComparer
        Implements IComparer, IComparer(Of LegendViewTemplate)

        ''' <summary>
        ''' The non-generic overload casts both arguments and forwards to the typed overload, so
        ''' objects of any other type make the cast throw.
        ''' </summary>
        Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
            Dim t1 As LegendViewTemplate = CType(a, LegendViewTemplate)
            Dim t2 As LegendViewTemplate = CType(b, LegendViewTemplate)
            Return Compare(t1, t2)
        End Function

        Public Function Compare(a As LegendViewTemplate, b As LegendViewTemplate) As Integer Implements IComparer(Of LegendViewTemplate).Compare
            ' Integer.CompareTo gives a negative, zero or positive result, for example keys 2 and
            ' 5 return a negative value so key 2 sorts first; a Nothing argument throws when Key
            ' is read.
            Return a.Key.CompareTo(b.Key)
        End Function
    End Class

End Namespace
