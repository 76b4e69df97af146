' Holds one line segment between two 3D points, with flags for arrowheads at either end and two
' integer style keys, and tracks whether it has changed since the last save. Every setter can
' raise a private unsaved flag, and NeedsSaving also asks both points, so callers edit, persist,
' then call MarkAsSaved to clear the line and its points together. MemberCopy underlies the copy
' constructors, and CADArtLineByKeyComparer orders lines by Key for sorting and binary search.
Namespace SYMENIAArtWork
<Serializable()>
Public Class CADArtLine
#Region "Private Members"
  Private Const INVALID_KEY As Integer = -1
        ''' <summary>
        ''' Starts True, so a new line reports NeedsSaving until MarkAsSaved runs; no constructor
        ''' and not MemberCopy ever clears it.
        ''' </summary>
        Private _notSaved As Boolean = True

  ''' <summary>
  ''' -1 marks a line with no key yet; IsKeyValid and XMLKey test against it, and the comparer sorts
  ''' such lines before any with a non-negative key.
  ''' </summary>
  Private _key As Integer = INVALID_KEY
  Private _appName As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL

        Private _point0 As New SVCommon.Geometry.Vector3f()
        Private _point1 As New SVCommon.Geometry.Vector3f()

        Private _showArrowStart As Boolean = False
        Private _showArrowEnd As Boolean = True

        Private _lineKey As Integer = 192
        Private _arrowHeadKey As Integer = 188
#End Region
#Region "Public Constructors"
  Public Sub New()
  End Sub
  Public Sub New(ByVal key As Integer)
    _key = key
  End Sub
            ''' <summary>
            ''' These overloads only assign what they are given: the point arguments are assigned
            ''' directly rather than copied through MemberCopy, and anything not passed keeps its
            ''' field default.
            ''' </summary>
            Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point0 As SVCommon.Geometry.Vector3f, ByVal point1 As SVCommon.Geometry.Vector3f)
    _key = key
    _appName = appName
    _point0 = point0
    _point1 = point1
  End Sub
  Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point0 As SVCommon.Geometry.Vector3f, ByVal point1 As SVCommon.Geometry.Vector3f, ByVal lineKey As Integer)
    _key = key
    _appName = appName
    _point0 = point0
    _point1 = point1
    _lineKey = lineKey
            End Sub
            Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point0 As SVCommon.Geometry.Vector3f, ByVal point1 As SVCommon.Geometry.Vector3f, ByVal lineKey As Integer, ByVal arrowHeadKey As Integer)
                _key = key
                _appName = appName
                _point0 = point0
                _point1 = point1
                _lineKey = lineKey
                _arrowHeadKey = arrowHeadKey
            End Sub
        Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point0 As SVCommon.Geometry.Vector3f, ByVal point1 As SVCommon.Geometry.Vector3f, ByVal showArrowStart As Boolean, ByVal showArrowEnd As Boolean)
            _key = key
            _appName = appName
            _point0 = point0
            _point1 = point1
            _showArrowStart = showArrowStart
            _showArrowEnd = showArrowEnd
        End Sub
        Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point0 As SVCommon.Geometry.Vector3f, ByVal point1 As SVCommon.Geometry.Vector3f, ByVal showArrowStart As Boolean, ByVal showArrowEnd As Boolean, ByVal lineKey As Integer)
            _key = key
            _appName = appName
            _point0 = point0
            _point1 = point1
            _showArrowStart = showArrowStart
            _showArrowEnd = showArrowEnd
            _lineKey = lineKey
        End Sub
        Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point0 As SVCommon.Geometry.Vector3f, ByVal point1 As SVCommon.Geometry.Vector3f, ByVal showArrowStart As Boolean, ByVal showArrowEnd As Boolean, ByVal lineKey As Integer, ByVal arrowHeadKey As Integer)
            _key = key
            _appName = appName
            _point0 = point0
            _point1 = point1
            _showArrowStart = showArrowStart
            _showArrowEnd = showArrowEnd
            _lineKey = lineKey
            _arrowHeadKey = arrowHeadKey
        End Sub
        ''' <summary>
        ''' Fills this instance's own default points through MemberCopy; the unsaved flag is not
        ''' copied, so the new line starts out needing a save.
        ''' </summary>
        Public Sub New(ByVal s As CADArtLine)
    MemberCopy(s)
  End Sub
  ''' <summary>
  ''' Key is set after MemberCopy because MemberCopy also copies the source key, which would
  ''' otherwise overwrite it.
  ''' </summary>
  Public Sub New(ByVal key As Integer, ByVal s As CADArtLine)
    MemberCopy(s)
    _key = key
  End Sub
#End Region
#Region "Public Properties"
  ''' <summary>
  ''' Hidden from XML so the key is written once, through XMLKey as the Key attribute.
  ''' </summary>
  <Xml.Serialization.XmlIgnore()>
  Public Property Key() As Integer
    Get
      Return _key
    End Get
    Set(ByVal Value As Integer)
      If _key <> Value Then
        _key = Value
        _notSaved = True
      End If
    End Set
  End Property
  <Xml.Serialization.XmlAttribute("Key")>
  Public Property XMLKey() As String
    Get
      ' Returning Nothing makes XmlSerializer leave the attribute out, so a line without a key is
      ' written with no Key attribute.
      If _key = INVALID_KEY Then Return Nothing
      Return _key.ToString
    End Get
    Set(ByVal Value As String)
      ' Text that does not parse as an integer resets the key to INVALID_KEY: "12" gives 12, "abc"
      ' gives -1. The flag is raised only when the stored key actually changes.
      Dim tryKey As Integer = INVALID_KEY
      If Integer.TryParse(Value, tryKey) Then
        If _key <> tryKey Then
          _key = tryKey
          _notSaved = True
        End If
      Else
        If _key <> INVALID_KEY Then
          _key = INVALID_KEY
          _notSaved = True
        End If
      End If
    End Set
  End Property
  Public Property AppName() As GlobalSettings.SYMENIA_SOFTWARE
    Get
      Return _appName
    End Get
    Set(ByVal Value As GlobalSettings.SYMENIA_SOFTWARE)
      If _appName <> Value Then
        _appName = Value
        _notSaved = True
      End If
    End Set
  End Property
        Public Property Point0() As SVCommon.Geometry.Vector3f
            Get
                Return _point0
            End Get
            Set(ByVal Value As SVCommon.Geometry.Vector3f)
                ' Unlike the other setters, the point setters do not compare first, so assigning
                ' any point, even an equal one, marks the line unsaved.
                _point0 = Value
                _notSaved = True
            End Set
        End Property
        Public Property Point1() As SVCommon.Geometry.Vector3f
            Get
                Return _point1
            End Get
            Set(ByVal Value As SVCommon.Geometry.Vector3f)
                _point1 = Value
                _notSaved = True
            End Set
        End Property
  Public Property ShowArrowStart() As Boolean
    Get
      Return _showArrowStart
    End Get
    Set(ByVal Value As Boolean)
      If _showArrowStart <> Value Then
        _showArrowStart = Value
        _notSaved = True
      End If
    End Set
  End Property
  Public Property ShowArrowEnd() As Boolean
    Get
      Return _showArrowEnd
    End Get
    Set(ByVal Value As Boolean)
      If _showArrowEnd <> Value Then
        _showArrowEnd = Value
        _notSaved = True
      End If
    End Set
  End Property
  Public Property LineKey() As Integer
    Get
      Return _lineKey
    End Get
    Set(ByVal Value As Integer)
      If _lineKey <> Value Then
        _lineKey = Value
        _notSaved = True
      End If
    End Set
  End Property
  Public Property ArrowHeadKey() As Integer
    Get
      Return _arrowHeadKey
    End Get
    Set(ByVal Value As Integer)
      If _arrowHeadKey <> Value Then
        _arrowHeadKey = Value
        _notSaved = True
      End If
    End Set
  End Property
#End Region
#Region "Public Shared Methods"
#End Region
#Region "Public Methods"
  Public Function IsKeyValid() As Boolean
    Return _key <> INVALID_KEY
  End Function

  ''' <summary>
  ''' True when either point reports its own pending change or a setter here raised the flag, so
  ''' changes the points track themselves also count.
  ''' </summary>
  Public Overridable Function NeedsSaving() As Boolean
    If _point0.NeedsSaving Then Return True
    If _point1.NeedsSaving Then Return True

    Return _notSaved
  End Function
  ''' <summary>
  ''' Clears both points as well, so NeedsSaving returns False until the next change.
  ''' </summary>
  Public Overridable Sub MarkAsSaved()
    _point0.MarkAsSaved()
    _point1.MarkAsSaved()

    _notSaved = False
  End Sub
  ''' <summary>
  ''' Copies every data field but not the unsaved flag; the points are filled through their own
  ''' MemberCopy, so this line keeps its existing point objects. Copying onto itself is skipped, and
  ''' an argument that is not a CADArtLine makes CType throw.
  ''' </summary>
  Public Overridable Sub MemberCopy(ByVal obj As Object)
    If Object.ReferenceEquals(Me, obj) Then Exit Sub

    Dim o As CADArtLine = CType(obj, CADArtLine)

    _key = o._key
    _appName = o._appName

    _point0.MemberCopy(o._point0)
    _point1.MemberCopy(o._point1)

    _showArrowStart = o._showArrowStart
    _showArrowEnd = o._showArrowEnd

    _lineKey = o._lineKey
    _arrowHeadKey = o._arrowHeadKey
  End Sub
  ''' <summary>
  ''' Delegates to both points; the line has no checks of its own.
  ''' </summary>
  Public Sub Validate()
    _point0.Validate()
    _point1.Validate()
  End Sub
#End Region
End Class
Public Class CADArtLineByKeyComparer
  Implements IComparer, IComparer(Of CADArtLine)

  Public Sub New()
  End Sub
  Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
    Dim _a As CADArtLine = CType(a, CADArtLine)
    Dim _b As CADArtLine = CType(b, CADArtLine)

    Return Compare(_a, _b)
  End Function
  ''' <summary>
  ''' Ascending by Key; a Nothing argument throws when Key is read.
  ''' </summary>
  Public Function Compare(ByVal a As CADArtLine, ByVal b As CADArtLine) As Integer Implements IComparer(Of CADArtLine).Compare
    Return a.Key.CompareTo(b.Key)
  End Function
End Class
End Namespace
