' Keeps the remembered placement of one window under a key: whether it is shown, its left, top,
' width and height, and whether it is maximized, in a form XmlSerializer writes as attributes.
' Changes made through a property setter or SetLocation raise a private dirty flag. Callers read
' that flag with NeedsSaving and clear it with MarkAsSaved once the state is persisted. MemberCopy
' and the copy constructors transfer the placement but not the flag, so a fresh copy reports that
' it needs saving.
Namespace SYMENIABaseClass
<Serializable()> _
 Public Class SYMENIAWindowState

  ''' <summary>
  ''' The dirty flag starts True, so a newly built or newly deserialized instance counts as unsaved
  ''' until MarkAsSaved is called.
  ''' </summary>
  Private _notSaved As Boolean = True

  Private _key As String = ""
  Private _visible As Boolean = True
  ''' <summary>
  ''' These are the fallback bounds for instances built without any: a 100 by 100 window at 10,10.
  ''' </summary>
  Private _left As Integer = 10
  Private _top As Integer = 10
  Private _width As Integer = 100
  Private _height As Integer = 100
  Private _maximized As Boolean = False

  Public Sub New()
  End Sub

#Region " Different Constructors "
  Public Sub New(key As String)
    _key = key
  End Sub

  ''' <summary>
  ''' Overloads that take bounds route them through SetLocation, which also raises the dirty flag;
  ''' the flag is already True from its initializer, so this changes nothing at construction.
  ''' </summary>
  Public Sub New(key As String, left As Integer, top As Integer, width As Integer, height As Integer)
    _key = key
    Me.SetLocation(left, top, width, height)
  End Sub
  Public Sub New(key As String, visible As Boolean, left As Integer, top As Integer, width As Integer, height As Integer)
    _key = key
    _visible = visible
    Me.SetLocation(left, top, width, height)
  End Sub

  Public Sub New(key As String, left As Integer, top As Integer, width As Integer, height As Integer, maximized As Boolean)
    _key = key
    Me.SetLocation(left, top, width, height)
    _maximized = maximized
  End Sub

  Public Sub New(key As String, visible As Boolean, left As Integer, top As Integer, width As Integer, height As Integer, maximized As Boolean)
    _key = key
    _visible = visible
    Me.SetLocation(left, top, width, height)
    _maximized = maximized
  End Sub

  Public Sub New(key As String, location As Point, size As Size)
    _key = key
    Me.SetLocation(location, size)
  End Sub

  Public Sub New(key As String, visible As Boolean, location As Point, size As Size)
    _key = key
    _visible = visible
    Me.SetLocation(location, size)
  End Sub

  Public Sub New(key As String, location As Point, size As Size, maximized As Boolean)
    _key = key
    Me.SetLocation(location, size)
    _maximized = maximized
  End Sub

  Public Sub New(key As String, visible As Boolean, location As Point, size As Size, maximized As Boolean)
    _key = key
    _visible = visible
    Me.SetLocation(location, size)
    _maximized = maximized
  End Sub

  Public Sub New(key As String, rect As Rectangle)
    _key = key
    Me.SetLocation(rect)
  End Sub

  Public Sub New(key As String, visible As Boolean, rect As Rectangle)
    _key = key
    _visible = visible
    Me.SetLocation(rect)
  End Sub

  Public Sub New(key As String, rect As Rectangle, maximized As Boolean)
    _key = key
    Me.SetLocation(rect)
    _maximized = maximized
  End Sub

  Public Sub New(key As String, visible As Boolean, rect As Rectangle, maximized As Boolean)
    _key = key
    _visible = visible
    Me.SetLocation(rect)
    _maximized = maximized
  End Sub

  Public Sub New(s As SYMENIAWindowState)
    Me.MemberCopy(s)
  End Sub

  ''' <summary>
  ''' MemberCopy overwrites _key with the source's key, so the new key must be assigned afterwards
  ''' or it would be lost.
  ''' </summary>
  Public Sub New(key As String, s As SYMENIAWindowState)
    Me.MemberCopy(s)
    _key = key
  End Sub

#End Region

  ''' <summary>
  ''' Each public property is serialized as an XML attribute rather than a child element.
  ''' </summary>
  <Xml.Serialization.XmlAttribute()> _
     Public Property Key() As String
    Get
      Return _key
    End Get
    Set(value As String)
      ' Setters mark the state dirty only when the value really changes, so setting Left = 10 when
      ' Left is already 10 leaves NeedsSaving as it was.
      If _key <> value Then
        _key = value
        _notSaved = True
      End If
    End Set
  End Property

  <Xml.Serialization.XmlAttribute()> _
     Public Property Visible() As Boolean
    Get
      Return _visible
    End Get
    Set(value As Boolean)
      If _visible <> value Then
        _visible = value
        _notSaved = True
      End If
    End Set
  End Property

  <Xml.Serialization.XmlAttribute()> _
  Public Property Left() As Integer
    Get
      Return _left
    End Get
    Set(value As Integer)
      If _left <> value Then
        _left = value
        _notSaved = True
      End If
    End Set
  End Property

  <Xml.Serialization.XmlAttribute()> _
      Public Property Top() As Integer
    Get
      Return _top
    End Get
    Set(value As Integer)
      If _top <> value Then
        _top = value
        _notSaved = True
      End If
    End Set
  End Property

  <Xml.Serialization.XmlAttribute()> _
      Public Property Width() As Integer
    Get
      Return _width
    End Get
    Set(value As Integer)
      If _width <> value Then
        _width = value
        _notSaved = True
      End If
    End Set
  End Property

  <Xml.Serialization.XmlAttribute()> _
      Public Property Height() As Integer
    Get
      Return _height
    End Get
    Set(value As Integer)
      If _height <> value Then
        _height = value
        _notSaved = True
      End If
    End Set
  End Property

  <Xml.Serialization.XmlAttribute()> _
      Public Property Maximized() As Boolean
    Get
      Return _maximized
    End Get
    Set(value As Boolean)
      If _maximized <> value Then
        _maximized = value
        _notSaved = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Unlike the property setters, the SetLocation overloads raise the dirty flag unconditionally,
  ''' even when the new bounds equal the old ones.
  ''' </summary>
  Public Overloads Sub SetLocation(left As Integer, top As Integer, width As Integer, height As Integer)
    _left = left
    _top = top
    _width = width
    _height = height
    _notSaved = True
  End Sub

  Public Overloads Sub SetLocation(location As Point, size As Size)
    _left = location.X
    _top = location.Y
    _width = size.Width
    _height = size.Height
    _notSaved = True
  End Sub

  Public Overloads Sub SetLocation(rect As Rectangle)
    _left = rect.X
    _top = rect.Y
    _width = rect.Width
    _height = rect.Height
    _notSaved = True
  End Sub

  ''' <summary>
  ''' This method is Overridable, so subclasses carrying extra state can extend the dirty check.
  ''' </summary>
  Public Overridable Function NeedsSaving() As Boolean
    Return _notSaved
  End Function

  Public Overridable Sub MarkAsSaved()
    _notSaved = False
  End Sub

  ''' <summary>
  ''' Copy the user changed member properties to keep
  ''' the neccesary information.
  ''' </summary>
  Public Overridable Sub MemberCopy(obj As Object)
    ' Copying onto itself is skipped. Every field except the dirty flag is copied, so the target
    ' keeps its own saved status. obj must be a SYMENIAWindowState or a subclass: another type
    ' makes CType throw InvalidCastException, and Nothing makes the field reads throw
    ' NullReferenceException.
    If Not ReferenceEquals(Me, obj) Then
      Dim o As SYMENIAWindowState = CType(obj, SYMENIAWindowState)
      _key = o._key
      _visible = o._visible
      _left = o._left
      _top = o._top
      _width = o._width
      _height = o._height
      _maximized = o._maximized
    End If
  End Sub

  ''' <summary>
  ''' Empty here; subclasses can override it.
  ''' </summary>
  Public Overridable Sub Validate()
  End Sub


End Class
End Namespace
