' Holds one dot of artwork: a double-precision centre point, a radius, an application tag, a
' circle key and an integer key identifying the dot, together with a dirty flag for saving. Most
' setters raise the flag only when a value changes, but the Point setter always raises it.
' NeedsSaving also consults the point, and MarkAsSaved clears both flags. The key is hidden from
' XML and written as a string attribute, which is omitted when no key is assigned, and
' CADArtDotByKeyComparer orders dots by key.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Namespace SYMENIAArtWork
<Serializable()> _
Public Class CADArtDot
    ''' <summary>
    ''' Marks a dot with no assigned key; IsKeyValid and XMLKey check against it.
    ''' </summary>
    Const INVALID_KEY As Integer = -1

    ''' <summary>
    ''' Starts True, so new and copied dots need saving until MarkAsSaved; MemberCopy leaves it
    ''' alone.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _key As Integer = INVALID_KEY       ' Identification key.

    Private _appName As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL       ' Kind of Dot.
    Private _point As Vector3d = New Vector3d
    ''' <summary>
    ''' Unlike the arc, a new dot has a non-zero default radius of 0.5.
    ''' </summary>
    Private _radius As Double = 0.5
    ''' <summary>
    ''' Default circle key, kept unless a constructor taking circleKey or the CircleKey setter
    ''' replaces it.
    ''' </summary>
    Private _circleKey As Integer = 190

    Public Sub New()

    End Sub
    Public Sub New(ByVal key As Integer)
        _key = key
    End Sub
    ''' <summary>
    ''' Overloads take the position as x and y (z set to 0), as x, y and z, or as a ready Vector3d,
    ''' followed by the radius and an optional circle key; omitted values keep the field defaults.
    ''' </summary>
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Double, ByVal y As Double, ByVal radius As Double)
        _key = key
        _appName = appName
        _point = New Vector3d(x, y, 0.0)
        _radius = radius
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal radius As Double)
        _key = key
        _appName = appName
        _point = New Vector3d(x, y, z)
        _radius = radius
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point As Vector3d, ByVal radius As Double)
        _key = key
        _appName = appName
        _point = point
        _radius = radius
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Double, ByVal y As Double, ByVal radius As Double, ByVal circleKey As Integer)
        _key = key
        _appName = appName
        _point = New Vector3d(x, y, 0.0)
        _radius = radius
        _circleKey = circleKey
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal radius As Double, ByVal circleKey As Integer)
        _key = key
        _appName = appName
        _point = New Vector3d(x, y, z)
        _radius = radius
        _circleKey = circleKey
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point As Vector3d, ByVal radius As Double, ByVal circleKey As Integer)
        _key = key
        _appName = appName
        _point = point
        _radius = radius
        _circleKey = circleKey
    End Sub
    ''' <summary>
    ''' MemberCopy copies every data field from s but not the dirty flag, which stays True, so a
    ''' copy needs saving until MarkAsSaved.
    ''' </summary>
    Public Sub New(ByVal s As CADArtDot)
        Me.MemberCopy(s)
    End Sub
    ''' <summary>
    ''' Copies s, then replaces only the key, so New CADArtDot(9, s) is s's dot under key 9.
    ''' </summary>
    Public Sub New(ByVal key As Integer, s As CADArtDot)
        Me.MemberCopy(s)
        _key = key
    End Sub


    <XmlIgnore()>
    Public Property Key As Integer
        Get
            Return _key
        End Get
        Set(value As Integer)
            If _key <> value Then
                _key = value
                _notSaved = True
            End If
        End Set
    End Property
    ' Exist to make XML serial numbers easy to read
    <XmlAttribute("Key")>
    Public Property XMLKey As String
        Get
            ' Returning Nothing makes XmlSerializer omit the Key attribute for an unassigned dot.
            If _key = INVALID_KEY Then
                Return Nothing
            Else
                Return _key.ToString()
            End If
        End Get
        Set(value As String)
            Dim fake As Integer = INVALID_KEY
            ' A parseable value such as "7" becomes the key; unparseable text falls back to -1.
            ' The flag changes only if the key actually differs.
            If Integer.TryParse(value, fake) Then
                If _key <> fake Then
                    _key = fake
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
    Public Property AppName As GlobalSettings.SYMENIA_SOFTWARE
        Get
            Return _appName
        End Get
        Set(value As GlobalSettings.SYMENIA_SOFTWARE)
            If _appName <> value Then
                _appName = value
                _notSaved = True
            End If
        End Set
    End Property
    Public Property Point As Vector3d
        Get
            Return _point
        End Get
        Set(value As Vector3d)
            ' Always marks the dot dirty, even when the same point is assigned again.
            _point = value
            _notSaved = True
        End Set
    End Property
    Public Property Radius As Double
        Get
            Return _radius
        End Get
        Set(value As Double)
            If _radius <> value Then
                _radius = value
                _notSaved = True
            End If
        End Set
    End Property
    Public Property CircleKey As Integer
        Get
            Return _circleKey
        End Get
        Set(value As Integer)
            If _circleKey <> value Then
                _circleKey = value
                _notSaved = True
            End If
        End Set
    End Property
    Public Function IsKeyValid() As Boolean
        Return (_key <> INVALID_KEY)
    End Function
    Public Overridable Function NeedsSaving() As Boolean
        ' A dot counts as unsaved when its point reports unsaved, even if no dot setter ran.
        If _point.NeedsSaving() Then
            Return True
        End If
        Return _notSaved
    End Function
    Public Overridable Sub MarkAsSaved()
        ' Clearing the point's flag as well keeps NeedsSaving from returning True through the
        ' point.
        _point.MarkAsSaved()
        _notSaved = False
    End Sub
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        ' Copying onto itself does nothing; obj must be a non-null CADArtDot, or the cast or the
        ' first field read throws.
        If Not ReferenceEquals(Me, obj) Then
            Dim p As CADArtDot = CType(obj, CADArtDot)

            _key = p._key
            _appName = p._appName
            ' Copies the values into the existing point object through its MemberCopy rather than
            ' swapping the reference.
            _point.MemberCopy(p._point)
            _radius = p._radius
            _circleKey = p._circleKey
        End If
    End Sub
    ''' <summary>
    ''' Only the point is checked; radius and circle key pass through as they are.
    ''' </summary>
    Public Sub Validate()
        _point.Validate()
    End Sub
End Class
#Region "Comparer Class"
''' <summary>
''' Ascending order by Key, the order any binary search over dots by key depends on; -1 sorts before
''' 0 and up.
''' </summary>
Public Class CADArtDotByKeyComparer
    Implements System.Collections.IComparer
    Implements IComparer(Of CADArtDot)

    ''' <summary>
    ''' Casts both objects and forwards to the typed Compare, so other types throw
    ''' InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Dim pa1 As CADArtDot = CType(a, CADArtDot)
        Dim pa2 As CADArtDot = CType(b, CADArtDot)

        Return Compare(pa1, pa2)
    End Function
    Public Function Compare(ByVal a As CADArtDot, ByVal b As CADArtDot) As Integer Implements IComparer(Of CADArtDot).Compare
        Return a.Key.CompareTo(b.Key)
    End Function
End Class
#End Region
End Namespace
