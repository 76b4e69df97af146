Imports System.Xml.Serialization
Imports System.Drawing
Imports System.IO
Imports SYMENIA.CalroTec.Utilities, SYMENIA.CalroTec.Utilities.Conversion
Namespace View
    ''' <summary>
    ''' Describes all of the variables that go into creating and using a color palette...
    ''' </summary>
    <Serializable()> Public Class ColorPaletteViewTemplate
        Inherits TemplateBase

        ''' <summary>
        ''' Enumerates the various types of color palettes, if there end up being more than one.
        ''' </summary>
        <Serializable()> Public Enum COLOR_PALETTE_TYPE
            COLOR_16
            SPECIAL
        End Enum
        ''' <summary>
        ''' Declared before _colors because field initialisers run in order. Moved after it, the
        ''' initial palette would hold default Color values instead of blue.
        ''' </summary>
        Private DEFAULT_COLOR As Color = Drawing.Color.Blue


        ' Color palette variables ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Holds the color palette defined for this palette
        ''' </summary>
        Private _type As COLOR_PALETTE_TYPE = COLOR_PALETTE_TYPE.COLOR_16
        ''' <summary>
        ''' Sixteen entries to match the default COLOR_16 type.
        ''' </summary>
        Private _colors() As Color = {DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, _
                                DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR, DEFAULT_COLOR}

        ''' <summary>
        ''' Create a new, default color object.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Create a new color object.
        ''' </summary>
        ''' <param name="product">Specify the products that can use this palette.</param>
        ''' <param name="colorPaletteKey">Key number that identifies the color palette.</param>
        Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal colorPaletteKey As Integer)
            MyBase.New(product, colorPaletteKey)
        End Sub

        ''' <summary>
        ''' Create a new color object.
        ''' </summary>
        ''' <param name="product">Specify the products that can use this palette.</param>
        ''' <param name="colorPaletteKey">Key number that identifies the color palette.</param>
        ''' <param name="name">Full name of the palette.</param>
        ''' <param name="type">The type of color palette.</param>
        ''' <param name="numColors">Number of colors in the palette.</param>
        Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal colorPaletteKey As Integer, ByVal name As String, ByVal type As COLOR_PALETTE_TYPE, ByVal numColors As Integer)
            MyBase.New(product, colorPaletteKey, name)
            _type = type
            ' No size check in this constructor. Entries start as the default Color value, not
            ' DEFAULT_COLOR, and 0 gives an empty palette.
            ReDim _colors(numColors - 1)
        End Sub

        ''' <summary>
        ''' Create a color Palette object, specified by its array of colors that control its appearance.
        ''' </summary>
        ''' <param name="product">Specify the products that can use this palette.</param>
        ''' <param name="colorPaletteKey">Key number that identifies the color palette.</param>
        ''' <param name="name">Full name of the palette.</param>
        ''' <param name="type">The type of color palette.</param>
        ''' <param name="colors">Array of colors used to build this palette.</param>
        Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal colorPaletteKey As Integer, ByVal name As String, ByVal type As COLOR_PALETTE_TYPE, ByVal colors() As Color)
            MyBase.New(product, colorPaletteKey, name)
            _type = type
            ' Checked before ReDim so an empty array raises InvalidDataException instead of
            ' producing a palette with no colours.
            ValidateColorListSize(colors.Length)
            ReDim _colors(colors.Length - 1)
            ' Copied element by element, so later changes to the caller's array do not reach this
            ' palette.
            For i As Integer = 0 To _colors.Length - 1
                _colors(i) = colors(i)
            Next
        End Sub

        ''' <summary>
        ''' Create a color Palette object, specified by its collection of colors that control its appearance.
        ''' </summary>
        ''' <param name="product">Specify the products that can use this palette.</param>
        ''' <param name="colorPaletteKey">Key number that identifies the color palette.</param>
        ''' <param name="name">Full name of the palette.</param>
        ''' <param name="type">The type of color palette.</param>
        ''' <param name="colors">Collection of colors that build this palette.</param>
        Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal colorPaletteKey As Integer, ByVal name As String, ByVal type As COLOR_PALETTE_TYPE, ByVal colors As List(Of Color))
            MyBase.New(product, colorPaletteKey, name)
            _type = type
            ValidateColorListSize(colors.Count)
            ReDim _colors(colors.Count - 1)
            For i As Integer = 0 To _colors.Length - 1
                _colors(i) = colors(i)
            Next
        End Sub

        ''' <summary>
        ''' Copy constructor
        ''' </summary>
        ''' <param name="s">the color palette to copy from</param>
        Public Sub New(ByVal s As ColorPaletteViewTemplate)
            MyBase.New()
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' Copy constructor with key
        ''' </summary>
        ''' <param name="colorPaletteKey">the key to use for the new palette</param>
        ''' <param name="s">the palette to copy from</param>
        Public Sub New(ByVal colorPaletteKey As Integer, ByVal s As ColorPaletteViewTemplate)
            MyBase.New()
            MemberCopy(s)
            ' Set after MemberCopy so the given key is the one kept.
            Me.Key = colorPaletteKey
        End Sub

        ''' <summary>
        ''' Copy constructor with Key and Name
        ''' </summary>
        ''' <param name="colorPaletteKey">the key to use for the new palette</param>
        ''' <param name="name">the name to use for the new palette</param>
        ''' <param name="s">the palette to copy from</param>
        Public Sub New(ByVal colorPaletteKey As Integer, ByVal name As String, ByVal s As ColorPaletteViewTemplate)
            MyBase.New()
            MemberCopy(s)
            Me.Key = colorPaletteKey
            Me.Name = name
        End Sub

        ''' <summary>
        ''' Manages the palette's type of palette
        ''' </summary>
        ''' <value>the color palette type </value>
        ''' <returns>the color palette type</returns>
        Public Property Type As COLOR_PALETTE_TYPE
            Get
                Return _type
            End Get
            Set(ByVal value As COLOR_PALETTE_TYPE)
                ' Assigning the current type leaves the save state untouched.
                If _type = value Then Exit Property
                _type = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Provide indexed access to color in list
        ''' </summary>
        ''' <param name="index">the index of the color, starting at zeero</param>
        ''' <value>the color to set at the given index</value>
        ''' <returns>the color at the given index</returns>
        ''' <exception cref="InvalidDataException">if the index isn't with range</exception>
        ''' <exclude/>
        <XmlIgnore()> Default Public Property Color(ByVal index As Integer) As Color
            Get
                ' Out-of-range indexes raise InvalidDataException, not the array's own exception.
                ValidateColorIndex(index)
                Return _colors(index)
            End Get
            Set(ByVal value As Color)
                ValidateColorIndex(index)
                If (_colors(index) <> value) Then
                    _colors(index) = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Saved as ColorToString values, each followed by a space. Three colours give "a b c "
        ''' with a trailing space, and the setter drops the empty entry this leaves.
        ''' </summary>
        <XmlElement("Colors")> Public Property XmlColors As String
            Get
                Dim strColors As New System.Text.StringBuilder(_colors.Length * 20)
                For i As Integer = 0 To _colors.Length - 1
                    strColors.Append(ColorToString(_colors(i)))
                    strColors.Append(" ")
                Next
                Return strColors.ToString()
            End Get
            Set(ByVal value As String)
                If Not String.IsNullOrEmpty(value) Then
                    Dim colorList() As String = value.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                    ' An all-space string gives zero entries and throws here, before the existing
                    ' colours are replaced.
                    ValidateColorListSize(colorList.Length)
                    ' ReDim without Preserve resets every entry to the default Color before the
                    ' comparison below.
                    ReDim _colors(colorList.Length - 1)
                    For i As Integer = 0 To _colors.Length - 1
                        Dim parsedColor As Color = StringToColor(colorList(i))
                        If (_colors(i) <> parsedColor) Then
                            _colors(i) = parsedColor
                            MarkAsNeedingSaving()
                        End If
                    Next
                End If
                ' Any assignment marks the palette as needing saving, including Nothing or empty,
                ' which leaves the colours as they were.
                MarkAsNeedingSaving()
            End Set
        End Property

        <XmlIgnore()> Public ReadOnly Property NumColors As Integer
            Get
                Return _colors.Length
            End Get
        End Property


        Private Sub ValidateColorIndex(ByVal index As Integer)
            If (index < 0 OrElse index >= _colors.Length) Then
                Throw New InvalidDataException(String.Format("Color index must be between 0 and {0}", _colors.Length - 1))
            End If
        End Sub

        Private Sub ValidateColorListSize(ByVal size As Integer)
            If (size <= 0) Then
                Throw New InvalidDataException("Color array must contain at least one color")
            End If
        End Sub

        ''' <summary>
        ''' Implements an equality operator for use in list search and sort functions 
        ''' </summary>
        ''' <param name="l">The expression on the left of the operator.</param>
        ''' <param name="r">The expression on the right of the operator.</param>
        Public Shared Operator =(ByVal l As ColorPaletteViewTemplate, ByVal r As ColorPaletteViewTemplate) As Boolean
            ' Base fields are compared first, then type, count and each colour in order. Equal
            ' colours in a different order are unequal.
            If DirectCast(l, TemplateBase) <> DirectCast(r, TemplateBase) Then Return False
            If l._type <> r._type Then Return False
            If l._colors.Length <> r._colors.Length Then Return False
            For i = 0 To l._colors.Length - 1
                If l._colors(i) <> r._colors(i) Then Return False
            Next
            Return True
        End Operator

        Public Shared Operator <>(ByVal val1 As ColorPaletteViewTemplate, ByVal val2 As ColorPaletteViewTemplate) As Boolean
            Return Not (val1 = val2)
        End Operator

        ''' <summary>
        ''' Copy member data
        ''' </summary>
        ''' <param name="obj">the color palette to copy from</param>
        ''' <exclude/>
        Public Overrides Sub MemberCopy(obj As Object)
            ' Copying from itself would ReDim the shared array before reading it, losing the
            ' colours.
            If Me Is obj Then Exit Sub
            MyBase.MemberCopy(obj)
            Dim palette As ColorPaletteViewTemplate = obj

            Me._type = palette._type
            ' A new array, so the copy and the source never share colour storage.
            ReDim Me._colors(palette._colors.Length - 1)
            For i As Integer = 0 To palette._colors.Length - 1
                Me._colors(i) = palette._colors(i)
            Next
        End Sub

        ''' <summary>
        ''' check the object for bad data, called prior to file save
        ''' </summary>
        ''' <exclude/>
        Public Overridable Sub Validate()

        End Sub

    End Class

    ''' <summary>
    ''' Allows comparisons of two color palettes
    ''' </summary>
    ''' <exclude/>
    Public Class ColorPaletteViewTemplateByKeyComparer
        Implements System.Collections.IComparer, Collections.Generic.IComparer(Of ColorPaletteViewTemplate)

        Public Sub New()
        End Sub

        Public Overloads Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim p1 As ColorPaletteViewTemplate = a
            Dim p2 As ColorPaletteViewTemplate = b
            Return Compare(p1, p2)
        End Function

        ''' <summary>
        ''' Orders by Key only, so palettes with the same key compare as equal whatever their
        ''' colours. A Nothing argument throws.
        ''' </summary>
        Public Overloads Function Compare(ByVal a As ColorPaletteViewTemplate, ByVal b As ColorPaletteViewTemplate) As Integer Implements IComparer(Of ColorPaletteViewTemplate).Compare
            Return a.Key.CompareTo(b.Key)
        End Function
    End Class

End Namespace
