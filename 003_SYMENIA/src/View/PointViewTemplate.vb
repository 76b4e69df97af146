' Holds the display style of a point (size, weight, color, palette index and symbol) on top of the
' key and name kept by TemplateBase. Property setters report changes through MarkAsNeedingSaving.
' For XML the color travels as a string through XmlColor, and the Color property itself is
' ignored. Copy constructors and MemberCopy duplicate the state field by field. The equality
' operators compare only style values, and a separate comparer orders templates by Key.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace View

<Serializable()>
Public Class PointViewTemplate
       Inherits TemplateBase

#Region " Declarations "

    Private Const DEFAULT_SIZE As Integer = 6
    Private Const DEFAULT_WEIGHT As Integer = 1
    ''' <summary>
    ''' Color is a structure and cannot be declared Const, so the default color is kept as an
    ''' instance field instead.
    ''' </summary>
    Private DEFAULT_COLOR As Color = Color.Black
    Private Const DEFAULT_SYMBOL As POINT_SYMBOL = POINT_SYMBOL.NO_SYMBOL

    Private _size As Integer = DEFAULT_SIZE
    Private _weight As Integer = DEFAULT_WEIGHT
    Private _color As Color = DEFAULT_COLOR
    Private _colorPalette As Integer = -1
    Private _symbol As POINT_SYMBOL = DEFAULT_SYMBOL

#End Region

#Region " Public Subs "

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor; the fields keep their initializer
    ''' defaults until deserialization sets them.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer)
        MyBase.New(product, pointKey)
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String)
        MyBase.New(product, pointKey, name)
    End Sub

    ''' <summary>
    ''' Any style value not passed to these overloads keeps its default from the field initializers,
    ''' for example weight 1 and Color.Black here.
    ''' </summary>
    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String,
                   ByVal symbol As POINT_SYMBOL)
        MyBase.New(product, pointKey, name)
        _symbol = symbol
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String,
                   ByVal symbol As POINT_SYMBOL, ByVal size As Integer)
        MyBase.New(product, pointKey, name)
        _symbol = symbol
        _size = size
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String,
                    ByVal symbol As POINT_SYMBOL, ByVal size As Integer, ByVal weight As Integer)
        MyBase.New(product, pointKey, name)
        _symbol = symbol
        _size = size
        _weight = weight
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String,
                   ByVal symbol As POINT_SYMBOL, ByVal size As Integer, ByVal color As Color)
        MyBase.New(product, pointKey, name)
        _symbol = symbol
        _size = size
        _color = color
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String,
                   ByVal symbol As POINT_SYMBOL, ByVal size As Integer, ByVal weight As Integer, ByVal color As Color)
        MyBase.New(product, pointKey, name)
        _symbol = symbol
        _size = size
        _color = color
        _weight = weight
    End Sub

    Public Sub New(ByVal s As PointViewTemplate)
        MemberCopy(s)
    End Sub

    ''' <summary>
    ''' MemberCopy runs first, so the key copied from the source is then replaced by pointKey.
    ''' </summary>
    Public Sub New(ByVal pointKey As Integer, ByVal s As PointViewTemplate)
        MemberCopy(s)
        Me.Key = pointKey
    End Sub

    Public Sub New(ByVal pointKey As Integer, ByVal name As String, ByVal s As PointViewTemplate)
        MemberCopy(s)
        Me.Key = pointKey
        Me.Name = name
    End Sub

    ''' <summary>
    ''' For name "Pt", key 5 and default values, this gives "Pt" 5, 6px Color [Black] 1w NO_SYMBOL.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"""{Name}"" {Key}, {_size}px {_color} {_weight}w {_symbol.ToString}"
    End Function

#End Region

#Region " Public Properties "

    Public Property Size() As Integer
        Get
            Return _size
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value changes nothing and does not mark the template, so
            ' repeated UI updates stay clean.
            If _size <> value Then
                _size = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property Weight() As Integer
        Get
            Return _weight
        End Get
        Set(ByVal value As Integer)
            If _weight <> value Then
                _weight = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Color is kept out of XML because the serializer cannot write a Color directly; XmlColor
    ''' carries it under the element name "Color".
    ''' </summary>
    <XmlIgnore>
    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(ByVal value As Color)
            _color = value
            MarkAsNeedingSaving()
        End Set
    End Property

    <XmlElement("Color")>
    Public Property XmlColor() As String
        Get
            Return Conversion.ColorToString(_color)
        End Get
        Set(ByVal Value As String)
            ' This writes the field directly, so reading a template from XML does not mark it as
            ' needing saving.
            _color = Conversion.StringToColor(Value)
        End Set
    End Property

    Public Property ColorPalette() As Integer
        Get
            Return _colorPalette
        End Get
        Set(ByVal value As Integer)
            If _colorPalette <> value Then
                _colorPalette = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property Symbol() As POINT_SYMBOL
        Get
            Return _symbol
        End Get
        Set(ByVal value As POINT_SYMBOL)
            If _symbol <> value Then
                _symbol = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Compares against the constants; a template at size 6, Color.Black and NO_SYMBOL returns
    ''' True.
    ''' </summary>
    Public Function HasDefaultSettings() As Boolean
        Return _size = DEFAULT_SIZE AndAlso _color = DEFAULT_COLOR AndAlso
               _symbol = DEFAULT_SYMBOL
    End Function

    ''' <summary>
    ''' The fields are set directly, then the template is marked as needing saving.
    ''' </summary>
    Public Sub ApplyDefaultSettings()
        _size = DEFAULT_SIZE
        _color = DEFAULT_COLOR
        _symbol = DEFAULT_SYMBOL
        MarkAsNeedingSaving()
    End Sub

    ''' <summary>
    ''' Compares only size, weight, symbol and the string form of the color; Key, Name and
    ''' ColorPalette take no part, so templates for different points can be equal. If both sides are
    ''' Nothing, the Is test returns True before any field is read.
    ''' </summary>
    Public Shared Operator =(ByVal l As PointViewTemplate, ByVal r As PointViewTemplate) As Boolean
        If l Is r Then
            'they point to the same object
            Return True
        ElseIf l Is Nothing OrElse r Is Nothing Then
            Return False
        ElseIf l._size <> r._size Then
            Return False
        ElseIf l._weight <> r._weight Then
            Return False
        ElseIf l.XmlColor <> r.XmlColor Then
            Return False
        ElseIf l._symbol <> r._symbol Then
            Return False
        End If
        Return True
    End Operator

    ''' <summary>
    ''' This negates =, so two Nothing operands give False and one Nothing operand gives True.
    ''' </summary>
    Public Shared Operator <>(ByVal val1 As PointViewTemplate, ByVal val2 As PointViewTemplate) As Boolean
        Return Not val1 = val2
    End Operator

    ''' <summary>
    ''' Copies values straight into the fields without calling MarkAsNeedingSaving. The base copy
    ''' runs before the cast, so the base fields are copied first.
    ''' </summary>
    Public Overrides Sub MemberCopy(ByVal obj As Object)
        ' Copying an object onto itself is skipped, which leaves its state unchanged.
        If Object.ReferenceEquals(Me, obj) Then Return
        MyBase.MemberCopy(obj)
        Dim val = CType(obj, PointViewTemplate)

        _size = val._size
        _weight = val._weight
        _color = val._color
        _colorPalette = val._colorPalette
        _symbol = val._symbol
    End Sub

    Public Overridable Sub Validate()
    End Sub

#End Region

End Class

''' <summary>
''' Sorts templates by Key in ascending order. The non-generic Compare casts both arguments and
''' forwards to the typed overload.
''' </summary>
Public Class PointViewTemplateByKeyComparer
    Implements IComparer, IComparer(Of PointViewTemplate)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer _
        Implements IComparer.Compare

        Dim ua As PointViewTemplate = CType(a, PointViewTemplate)
        Dim ub As PointViewTemplate = CType(b, PointViewTemplate)
        Return Compare(ua, ub)
    End Function

    Public Function Compare(ByVal a As PointViewTemplate, ByVal b As PointViewTemplate) As Integer _
        Implements IComparer(Of PointViewTemplate).Compare

        ' Integer.CompareTo gives a negative result for keys 3 and 7, zero for equal keys and a
        ' positive result for 7 and 3.
        Return a.Key.CompareTo(b.Key)
    End Function

End Class

End Namespace
